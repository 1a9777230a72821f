' Edits one production-plan row held in Riga, which the caller must assign before the window
' loads. On Loaded the combos and link tables are filled and AssociaControlli runs in Modify mode
' to push Riga's fields into the controls. Save or OK runs AssociaControlli in GetValue mode and
' then validates the row. The row is accepted only when the processing cause is A with a bill of
' materials, or C with a processing type and a cycle; otherwise a message is shown and the window
' stays open. Riga has already been updated by the read-back even when a check fails.
Option Strict Off
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC

Partial Public Class PROD01DT_WPF
    Inherits Window

    ''' <summary>
    ''' Shared with the caller: it is filled by the caller, read and written by AssociaControlli,
    ''' and holds the edited values after the dialog closes.
    ''' </summary>
    Public Riga As PianiProduzione_Riga
    ''' <summary>
    ''' Taken once from Gea.GBL_MAGAZ when the window is constructed.
    ''' </summary>
    Public Magaz As String = Gea.GBL_MAGAZ

    ''' <summary>
    ''' Lets the user drag the window by pressing anywhere on it; DragMove needs the left button
    ''' down, which this event guarantees.
    ''' </summary>
    Private Sub PROD01DT_WPF_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

    Private Sub PROD01DT_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The popup menu bar's Save and Exit events are routed to the same routines as the OK and
        ' Cancel buttons, so both paths run identical validation.
        GlobalF35.SetWindow(Me, "", True, True) : UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Gea.SetComboBox_Variante(ComboTIPO_LAVORAZIONE)

        ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", "", True, True, False)
        Gea.SetComboBox_Variante(ComboVariante)

        ' Hidden rather than Collapsed, so the variant panel keeps its layout space when variants
        ' are disabled.
        If Not Gea.GBL_VARIANTI Then PanelVariante.Visibility = Visibility.Hidden

        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK)

        ALRINO.SetLinkTables(LinkTableTerzista, GEA_SetLinkTable.Anag, "Lavorazione presso Terzista", "", True, True, False)

        Gea.SetComboBox_Dipendente(ComboControllore)
        Gea.SetComboBox_CRM_TIPODIFETTO(ComboTipoNC)

        ' The stock-movement reference is display-only here; BtnGoMovMag still navigates from its
        ' value.
        TextRifMovMag.IsEnabled = False

        ' Must run after the combos are filled, so the bound values can be matched to their items.
        AssociaControlli([Global].GlobalIOMode.Modify)

        ' Attached after AssociaControlli, which already calls SettaQtaTaglieColori for the row's
        ' article on its own.
        AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged
        TextCAUSALE_LAVORAZIONE.Focus()
    End Sub

    Private Sub btnCancel_Click()
        ' Setting DialogResult closes a window shown with ShowDialog and returns False to the
        ' caller.
        Me.DialogResult = False
    End Sub
    ''' <summary>
    ''' Public so code holding the window can select ItemCQ, which groups the CQ fields bound at the
    ''' end of AssociaControlli.
    ''' </summary>
    Public Sub PosizionaSuItemCQ()
        ItemCQ.IsSelected = True
    End Sub
    Private Sub btnOk_Click()
        ' Reads the controls back into Riga first, so every check below sees what the user typed.
        ' For example, a typed "a" is stored as "A" by the next line and passes.
        AssociaControlli([Global].GlobalIOMode.GetValue)
        Riga.CAUSALE_LAVORAZIONE = UCase(Riga.CAUSALE_LAVORAZIONE)

        ' An empty or any other value, such as "B", shows the list of allowed codes and leaves the
        ' window open.
        If Riga.CAUSALE_LAVORAZIONE <> "A" And Riga.CAUSALE_LAVORAZIONE <> "C" Then
            Dim S As String = [Global].Traduci("Tipo Lavorazione non valido. Indicare :", [Global].GlobalLanguage.Italiano, True, True, False) & vbCrLf
            S &= "A = Assemblaggio" & vbCrLf
            S &= "C = Ciclo di Lavorazione" & vbCrLf
            GlobalF35.Wpf_MessageBox(S, "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Exit Sub
        End If

        If Riga.CAUSALE_LAVORAZIONE = "C" Then
            ' A blank or missing processing type blocks a C row before the article's cycle is even
            ' looked up.
            If [Global].Conv(Riga.TIPO_LAVORAZIONE, VariantType.String, "") = "" Then
                Dim S As String = [Global].Traduci("Indicare la lavorazione da eseguire", [Global].GlobalLanguage.Italiano, True, True, False) & vbCrLf
                GlobalF35.Wpf_MessageBox(S, "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False) : Exit Sub
            End If
            ' In a single-line If, every statement after Then belongs to the If, so the message
            ' and Exit Sub run only when the article has no cycle.
            Dim M As New Maga(Riga.Art, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing) : If M.HasCiclo = False Then Dim S As String = [Global].Traduci("L'articolo non ha ciclo di lavorazione", [Global].GlobalLanguage.Italiano, True, True, False) & vbCrLf : GlobalF35.Wpf_MessageBox(S, "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False) : Exit Sub
        End If

        If Riga.CAUSALE_LAVORAZIONE = "A" Then
            ' Same single-line pattern: an A row is rejected only when the article lacks a bill of
            ' materials.
            Dim M As New Maga(Riga.Art, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing) : If M.HasDistintaBase = False Then Dim S As String = [Global].Traduci("L'articolo da assemblare non ha distinta base", [Global].GlobalLanguage.Italiano, True, True, False) & vbCrLf : GlobalF35.Wpf_MessageBox(S, "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False) : Exit Sub
        End If


        ' Reached only after all checks pass; the caller gets True and reads the values from Riga.
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' One list serves both directions: Modify copies Riga into the controls, and GetValue copies
    ''' them back. A new field needs one line here to work both ways.
    ''' </summary>
    Public Sub AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode)

        ClsB_Base.Global.BindControl(Direction, Riga.CAUSALE_LAVORAZIONE, TextCAUSALE_LAVORAZIONE, 1, "", "MM_CAUSALE_LAVORAZIONE")
        ClsB_Base.Global.BindControl(Direction, Riga.TIPO_LAVORAZIONE, ComboTIPO_LAVORAZIONE, 4, "", "MM_TIPO_LAVORAZIONE")
        ClsB_Base.Global.BindControl(Direction, Riga.Priorita, TextPriorità, 5, "", "MM_PRIORITA")

        ClsB_Base.Global.BindControl(Direction, Riga.RifOrd, TextRifOrd, 0, "", "MM_RIFORD")
        ClsB_Base.Global.BindControl(Direction, Riga.DALRIVIK, ComboDALRIVIK, 5, "", "MM_DALRIVIK")

        ClsB_Base.Global.BindControl(Direction, Riga.Terzista, LinkTableTerzista.TxtCod, 5, "", "MM_TERZISTA")

        ClsB_Base.Global.BindControl(Direction, Riga.Art, LinkTableCodArt.TxtCod, 18, "", "MM_CODART")

        ' Only when loading: configures the quantity controls for the article just bound, before
        ' their quantities are bound below.
        If Direction = [Global].GlobalIOMode.Modify Then
            Dim CodiceArticolo As String = [Global].Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            SettaQtaTaglieColori(CodiceArticolo)
        End If


        ClsB_Base.Global.BindControl(Direction, Riga.Var, ComboVariante, 4, "", "MM_VAR")

        ClsB_Base.Global.BindControl(Direction, Riga.QtaPP, UC_QtaPP.Quantita, 0, "UC", "MM_QTA")
        UC_QtaPP.ToolTip = "Quantità da assemblare o da lavorare"

        ClsB_Base.Global.BindControl(Direction, Riga.Data_Pianificazione, DateTimeDataPiano, 0, "", "MM_DATA_PIANIFICAZIONE")
        ClsB_Base.Global.BindControl(Direction, Riga.Data_Produzione, DateTimeDataProd, 0, "", "MM_DATA_PRODUZIONE")

        ClsB_Base.Global.BindControl(Direction, Riga.OperatoreAddettoProduzione, TxtOperatoreAddettoProduzione, 2, "", "MM_OPERATORE")

        ClsB_Base.Global.BindControl(Direction, Riga.Note, TxtNote, 0, "", "MM_NOTE")

        ClsB_Base.Global.BindControl(Direction, Riga.OrdineTerzista, CheckOrdineTerzista, 0, "", "MM_ORDINE_TERZISTA")
        ClsB_Base.Global.BindControl(Direction, Riga.DDTTerzista, CheckDDTTerzista, 0, "", "MM_DDT_TERZISTA")
        ClsB_Base.Global.BindControl(Direction, Riga.Eseguito, CheckEseguito, 0, "", "MM_ESEGUITO")
        ClsB_Base.Global.BindControl(Direction, Riga.AggiornareQtaPronta, CheckAggiornareQtaPronta, 0, "", "MM_AGGIORNARE_QTAPRONTA_SUORDINE")
        ClsB_Base.Global.BindControl(Direction, Riga.ComponentiAccessori, TextAccessori, 0, "", "MM_ARTICOLI_ACCESSORI")
        ClsB_Base.Global.BindControl(Direction, Riga.PartProgram, TxtPartProgram, 50, "", "MM_COD_PART_PROGRAM")

        ClsB_Base.Global.BindControl(Direction, Riga.QtaPP_GiaInLavorazione, UC_OrdQTAGIAINLAV.Quantita, 0, "UC", "MM_AGGQTAPRO_QTAGIAINLAV")
        ClsB_Base.Global.BindControl(Direction, Riga.QtaPP_TotaleOrdine, UC_OrdQTATOTORD.Quantita, 0, "UC", "MM_AGGQTAPRO_QTATOTORD")

        UC_OrdQTAGIAINLAV.ToolTip = "Quantità già pronta o in lavorazione al momento dell'acquisizione dell'Ordine" & vbCrLf & "oppure quantità già trattata in Lavorazioni Parziali precedenti"
        UC_OrdQTATOTORD.ToolTip = "Quantità totale indicata sulla riga dell'ordine trattata" & vbCrLf & "Serve per identificare la riga ordine trattata nel caso di più righe con lo stesso articolo"

        ClsB_Base.Global.BindControl(Direction, Riga.LottoOrdine, Text_OrdLotto, 30, "", "MM_LOTTO1_ORDCLI")
        ClsB_Base.Global.BindControl(Direction, Riga.DataConsegnaOrdine, DateTime_OrdDataConsegna, 0, "", "MM_DATAPCONS_ORDCLI")

        'CQ
        ClsB_Base.Global.BindControl(Direction, Riga.CQ_DATAVERIFICA, DateTimeCQ_DataVerifica, 0, "", "MM_CQ_DATAVERIFICA")
        ClsB_Base.Global.BindControl(Direction, Riga.CQ_Controllore, ComboControllore, 0, "", "MM_CQ_CONTROLLORE")
        ClsB_Base.Global.BindControl(Direction, Riga.CQ_QtaOK, UC_QtaOK.Quantita, 0, "UC", "MM_CQ_QTAOK")
        ClsB_Base.Global.BindControl(Direction, Riga.CQ_QtaScartata, UC_QtaSCARTATA.Quantita, 0, "UC", "MM_CQ_QTASCARTATA")
        UC_QtaOK.ToolTip = "Quantità conforme riscontrata dal controllo qualità"
        UC_QtaSCARTATA.ToolTip = "Quantità NON conforme e scartata dal controllo qualità"

        ClsB_Base.Global.BindControl(Direction, Riga.CQ_TipoNC, ComboTipoNC, 2, "", "MM_CQ_TIPODIFETTO")
        ClsB_Base.Global.BindControl(Direction, Riga.CQ_Descri, TextCQ_Descri, 50, "", "MM_CQ_DESCRI")


        ' The description is only read back from the link table, never pushed into it, because the
        ' control supplies it from the article code.
        If Direction = [Global].GlobalIOMode.GetValue Then
            ClsB_Base.Global.BindControl(Direction, Riga.Art_Desc, LinkTableCodArt.TxtDesc, 50, "", "")
        End If
    End Sub


    ''' <summary>
    ''' Ignores short codes when a minimum length is set. For example, with a minimum of 4, "AB1"
    ''' stops here while "AB12" passes. Unknown articles also stop, and the unit of measure goes
    ''' only to the planned, conforming and scrapped quantities.
    ''' </summary>
    Public Sub CodArtChanged(Cod As String, DR As DataRow)
        If Gea.GBL_MINCAR_MAGA > 0 And Cod.Length < Gea.GBL_MINCAR_MAGA Then Exit Sub
        Dim MA As New MagaRead(Cod, "*", [Global].GlobalLanguage.Nessuna)

        If MA.Exist = False Then Exit Sub

        SettaQtaTaglieColori(Cod)
        UC_QtaPP.SetUnMis(MA.UnMis1)
        UC_QtaOK.SetUnMis(MA.UnMis1)
        UC_QtaSCARTATA.SetUnMis(MA.UnMis1)

        SottoScorta()
    End Sub

    ''' <summary>
    ''' An empty selection makes SelectedValue.Value throw; the exception is swallowed, so Vr stays
    ''' "" and SottoScorta still runs. A non-empty code with no description in MA_VARIANTI returns
    ''' without calling it.
    ''' </summary>
    Private Sub ComboVariante_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboVariante.SelectionChanged
        Dim Vr As String = ""
        Try
            Vr = [Global].Conv(ComboVariante.SelectedValue.Value, VariantType.String, "")
        Catch ex As Exception
        End Try
        If Vr <> "" Then
            Dim Descri As String = ClsB_Base.DBFunct.LeggiTabella("MA_VARIANTI", "WHERE MA_COD = " & ClsB_Base.DBFunct.CSQL(Vr, ConvSQL.Stringa, False), "MA_DESCRI", Nothing, Nothing)
            If Descri = "" Then Exit Sub
        End If
        SottoScorta()
    End Sub
    Public Sub VarChanged_Blank()
        SottoScorta()
    End Sub
    Public Sub QtaDocChanged(V As Double, V_TC As String)
        SottoScorta()
    End Sub
    ''' <summary>
    ''' All five quantity controls get the same article code, each with its own label. This runs on
    ''' load and on every accepted article change.
    ''' </summary>
    Public Sub SettaQtaTaglieColori(CodiceArticolo As String)
        UC_QtaPP.SetControl("Quantità", True, CodiceArticolo, "", "")
        UC_OrdQTAGIAINLAV.SetControl("Qta già in Lav.", True, CodiceArticolo, "", "")
        UC_OrdQTATOTORD.SetControl("Qta in Ordine", True, CodiceArticolo, "", "")
        UC_QtaOK.SetControl("Qta Conforme", True, CodiceArticolo, "", "")
        UC_QtaSCARTATA.SetControl("Qta Scartata", True, CodiceArticolo, "", "")
    End Sub
    Public Sub SottoScorta()

    End Sub

    ''' <summary>
    ''' Opens the customer-order screen only when the reference converts to a number above zero;
    ''' otherwise it shows a message.
    ''' </summary>
    Private Sub BtnGoOrdine_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoOrdine.Click
        If [Global].Conv(TextRifOrd.Text, VariantType.Long, "") > 0 Then
            ALRINO.FormGestioneOrdiniCliente(CLng([Global].Conv(TextRifOrd.Text, VariantType.Long, "")), "A")
        Else
            [Global].Messaggio("Riferimento a Documento mancante", "", True, False, False)
        End If
    End Sub
    Private Sub BtnGoMovMag_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoMovMag.Click
        If [Global].Conv(TextRifMovMag.Text, VariantType.Long, "") > 0 Then
            ALRINO.FormGestioneMovMag(CLng([Global].Conv(TextRifMovMag.Text, VariantType.Long, "")))
        Else
            [Global].Messaggio("Riferimento a Movimento mancante", "", True, False, False)
        End If
    End Sub

    Private Sub BtnCreaAccessori_Click(sender As Object, e As RoutedEventArgs)
        GestioneArticoliAccessori()

    End Sub
    ''' <summary>
    ''' The child window receives this window's accessories and notes text boxes, so it works on
    ''' them directly. ShowDialog blocks until the child closes.
    ''' </summary>
    Public Sub GestioneArticoliAccessori()
        Try
            Me.Opacity = 1.0

            Dim frmAccessori As New DOC_01_ACC_WPF

            frmAccessori.Owner = Me
            frmAccessori.WND_PADRE = Me
            frmAccessori.TEXTBOX_Accessori = TextAccessori
            frmAccessori.TEXTBOX_Note = TxtNote

            frmAccessori.ShowDialog()

            Me.Opacity = 1.0
        Catch ex As Exception

        End Try
    End Sub

End Class
