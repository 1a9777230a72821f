' Edits one warehouse movement line (Riga) in a WPF dialog. On load it sets up the window, the
' menu bar, the article lookup, the variant combo and the quantity controls from global settings
' and the chosen causale, then copies Riga's fields into the controls with AssociaControlli in
' Read mode. OK copies the controls back into Riga in Write mode, runs the under-stock check and
' closes with DialogResult True; Cancel closes with False. Changing the article code resets both
' quantity controls for that article's sizes and colours. Other buttons fill in serial numbers and
' lots, or open the referenced production plan.
Imports System.Windows
Imports ClsB_Base
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor
Imports GarroNor.ALRINO


Public Class MAGA02DT_WPF


    ''' <summary>
    ''' The line being edited. The caller must assign it before the window loads, because the Loaded
    ''' handler binds its fields at once.
    ''' </summary>
    Public Riga As MovimentiMagazzino_Riga
    ''' <summary>
    ''' Defaults come from globals, and the caller may override them before showing the window.
    ''' Causale decides which quantity controls stay visible and whether the lot search is limited
    ''' to Magaz.
    ''' </summary>
    Public Magaz As String = GBL_MAGAZ
    Public Causale As String = GBL_CAUSALI_ACQUISTO


#Region "PREZZO MODIFICATO"
    ''' <summary>
    ''' Set to True only after the first Read binding in the Loaded handler.
    ''' </summary>
    Private PrezzoModificato_EventEnabled As Boolean = False
#End Region


#Region "VARIABILI LOCALI"
    Dim PrezzoModificato As Boolean = False
#End Region


    '-------------------------------------------------------------------------------------------------------------------------------------------------
    'EVENTI  FORM
    '-------------------------------------------------------------------------------------------------------------------------------------------------

#Region "FORM LOAD/UNLOAD"
    ''' <summary>
    ''' The Read binding runs before the CodChanged handler is attached. Filling the code box from
    ''' Riga therefore does not run CodArtChanged, and the notes are left as stored.
    ''' </summary>
    Private Sub MAGA02DT_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "", True, True)

        UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", "", True, True, False)

        Gea.SetComboBox_Variante(ComboVariante)
        If GBL_VARIANTI = False Then
            PanelVariante.Visibility = Visibility.Hidden
        End If
        If Gea.VisualizzaPrezziAcquisto = False Then
            PanelCosto.Visibility = Visibility.Hidden
        End If

        AssociaControlli([Global].GlobalIOMode.Read)
        PrezzoModificato_EventEnabled = True
        AddHandler LinkTableCodArt.CodChanged, AddressOf Me.CodArtChanged
        LinkTableCodArt.TxtCod.Focus()

        ' Runs after the Read binding, so a hidden quantity overwrites whatever Riga held with 0.
        ' The next Write then stores 0 for the direction the causale does not allow.
        Dim CM As CausaleMagazzino = Gea.GetCausaleMagazzino(Causale)
        If CM.Carico = False Then
            UC_QtaCar.Visibility = Visibility.Hidden
            UC_QtaCar.Quantita = Gea.GEAQTA_SetQta(UC_QtaCar.Quantita, 0, "0")
        End If
        If CM.Scarico = False Then
            UC_QtaScar.Visibility = Visibility.Hidden
            UC_QtaScar.Quantita = Gea.GEAQTA_SetQta(UC_QtaScar.Quantita, 0, "0")
        End If

    End Sub
#End Region


#Region "BUTTONS"

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' Riga is updated first, and the check then reads the controls directly. Nothing in this
    ''' method acts on the check's outcome, so an under-stock result does not stop the dialog
    ''' closing with True.
    ''' </summary>
    Private Sub btnOk_Click()
        AssociaControlli([Global].GlobalIOMode.Write)
        VerificaSottoScorta()
        Me.DialogResult = True
    End Sub


#End Region


    ''' <summary>
    ''' Read fills the controls from Riga and Write does the reverse. On Read the quantity controls
    ''' are set up for the loaded article right after their values are bound. DescrArt is only
    ''' copied from the description box on Write and is never loaded back.
    ''' </summary>
    Public Sub AssociaControlli(ByVal Direction As [Global].GlobalIOMode)

        BindControl(Direction, Riga.Art, LinkTableCodArt.TxtCod, 18, , "MM_CODART")

        BindControl(Direction, Riga.Var, ComboVariante, 4, , "MM_VAR")

        BindControl(Direction, Riga.QtaCar, UC_QtaCar.Quantita, 0, "UC")
        UC_QtaCar.ToolTip = "Quantità della compravendita e/o del carico/scarico" & vbCrLf &
                            "Indicare sia il valore che l'Unità di Misura (ove richiesta)"

        BindControl(Direction, Riga.QtaScar, UC_QtaScar.Quantita, 0, "UC")
        UC_QtaScar.ToolTip = "Quantità della compravendita e/o del carico/scarico" & vbCrLf &
                             "Indicare sia il valore che l'Unità di Misura (ove richiesta)"

        If Direction = [Global].GlobalIOMode.Read Then
            Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
            SettaQtaTaglieColori(CodArt)
        End If
        BindControl(Direction, Riga.CostoUnitario, TextCosto, 0, , "MM_COSTO")
        BindControl(Direction, Riga.NumPP, TextRifPP, 0, , "Rif. Piano Produzione")


        BindControl(Direction, Riga.Note, TxtNote, 0, , "MM_NOTE")
        BindControl(Direction, Riga.Matricole, TextMatricole, 0, , "MM_MATR")
        BindControl(Direction, Riga.Lotto, TextLotto, 0, , "MM_LOTTO")


        If Direction = [Global].GlobalIOMode.Write Then
            BindControl(Direction, Riga.DescrArt, LinkTableCodArt.TxtDesc, 50)
        End If


    End Sub



    ''' <summary>
    ''' When a minimum length is set, shorter codes are ignored; for example, with GBL_MINCAR_MAGA =
    ''' 3 the code "AB" changes nothing. For an inactive article the marker is added to the front of
    ''' the notes, and the InStr test stops it being added twice when the code is entered again.
    ''' </summary>
    Public Sub CodArtChanged(ByVal Cod As String, ByVal DR As DataRow)

        'Codice Articolo
        If GBL_MINCAR_MAGA > 0 And Cod.Length < GBL_MINCAR_MAGA Then Exit Sub

        Dim A As New MagaRead(Cod, "*", [Global].GlobalLanguage.Italiano)
        If A.Exist = False Then Exit Sub
        If A.NonAttivo = True Then
            If InStr(TxtNote.Text, CONST_NONATTIVO) = 0 Then
                TxtNote.Text = CONST_NONATTIVO & " " & TxtNote.Text
            End If
        End If

        SettaQtaTaglieColori(Cod)

    End Sub



#Region "SETTA QTA TAGLIE COLORI"
    ''' <summary>
    ''' Both controls get the article code, so the size/colour input matches the current article.
    ''' </summary>
    Sub SettaQtaTaglieColori(ByVal CodiceArticolo As String)

        UC_QtaCar.SetControl("Q.ta Carico", True, CodiceArticolo, "", "")
        UC_QtaScar.SetControl("Q.ta Scarico", True, CodiceArticolo, "", "")

    End Sub

#End Region


#Region "VERIFICA SOTTOSCORTA"
    ''' <summary>
    ''' Only runs when the global under-stock option is on and the unload quantity is above zero. It
    ''' checks that quantity, with its size/colour, variant and warehouse, against the article's
    ''' stock.
    ''' </summary>
    Sub VerificaSottoScorta()


        If GetGBL_SOTTOSCORTA() = True Then


            Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
            Dim CodVar As String = Form.GetComboBox_Value(ComboVariante, True)


            Dim Giacenza As Single = Conv(UC_QtaScar.QuantityInput.Text, VariantType.Single)
            Dim GiacenzaTC As String = Conv(UC_QtaScar.SizeColorInput.Text, VariantType.String)

            If Giacenza > 0 Then
                Dim M As New Maga(CodArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                M.IsSottoScorta(Giacenza, GiacenzaTC, CodVar, Magaz, True, True)
            End If

        End If


    End Sub
#End Region


#Region "RICERCA MATRICOLE"
    Private Sub BtnRicercaMatricole_Click(sender As Object, e As RoutedEventArgs)

        Dim FF As New RICMATR
        FF.Owner = Me

        FF.Magaz = Magaz
        FF.CustomerCode = ""
        FF.ArticleCode = LinkTableCodArt.TxtCod.Text
        FF.CodVar = Form.GetComboBox_Value(ComboVariante, True)


        Dim Ris As Boolean = FF.ShowDialog().GetValueOrDefault()
        If Ris = True Then
            ' Selected serials are added to the end of the existing text, not put in its place.
            TextMatricole.Text &= FF.EleMatrSel
        End If

    End Sub
#End Region


#Region "GENERA MATRICOLE"
    Private Sub BtnMatricole_Click(sender As Object, e As RoutedEventArgs)

        Try

            ' Load quantity first, then unload as fallback; for example, load 0 and unload 5 gives
            ' 5 serials from the starting number. The result replaces the current serial text, and
            ' any exception is shown as a message.
            Dim Q As Single = Conv(UC_QtaCar.QuantityInput.Text, VariantType.Single)
            If Q <= 0 Then Q = Conv(UC_QtaScar.QuantityInput.Text, VariantType.Single)
            If Q <= 0 Then
                Messaggio("Inserire la quantità", "", True, False, False)
                Exit Sub
            End If


            Dim MatrStart As String = Wpf_InputBox("Inserire il primo numero di matricola", "", "", False)

            Dim TestoGenerato As String = Matricole_GeneraStringaMatricole(Q, MatrStart, "")

            TextMatricole.Text = TestoGenerato

        Catch ex As Exception
            Messaggio(ex.Message, "", True, False, False)
        End Try

    End Sub
#End Region

#Region "RICERCA LOTTI"
    Private Sub BtnLottiRicerca_Click(sender As Object, e As RoutedEventArgs)

        Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
        Dim CodVar As String = Form.GetComboBox_Value(ComboVariante, True)
        Dim Q As Single = Conv(UC_QtaCar.QuantityInput.Text, VariantType.Single)
        Dim TC As String = Conv(UC_QtaCar.SizeColorInput.Text, VariantType.String)
        ' Unlike serial generation, the fallback here happens only when the load is exactly 0, and
        ' the size/colour comes from the same control as the quantity.
        If Q = 0 Then
            Q = Conv(UC_QtaScar.QuantityInput.Text, VariantType.Single)
            TC = Conv(UC_QtaScar.SizeColorInput.Text, VariantType.String)
        End If


        Dim Qta As New GEA_Quantita
        Qta = Gea.GEAQTA_SetQta(Qta, Q, TC)

        Dim CodMagaz As String = ""
        ' The warehouse filter applies only to the lavorazione causale; otherwise an empty code is
        ' passed.
        If Causale = GBL_CAUSALI_LAVORAZIONE Then CodMagaz = Magaz

        Dim Ris As String = ALRINO.GestioneColonneLotti_Ricerca(CodArt, CodVar, Qta, CodMagaz)

        'MAGA03-MAGA02 Forced
        If Conv(Ris, VariantType.String) <> "" Then
            TextLotto.Text = Ris
        End If

    End Sub
#End Region


#Region "LOTTI PROGRESSIVI"
    Private Sub BtnLottiProgr_Click(sender As Object, e As RoutedEventArgs)

        Dim Ris As String = ALRINO.GestioneColonneLotti_AssegnaProgr()

        ' An empty result leaves the existing lot unchanged.
        If Conv(Ris, VariantType.String) <> "" Then
            TextLotto.Text = Ris
        End If

    End Sub
#End Region

#Region "GO PIANO PRODUZIONE"
    Private Sub BtnGoPP_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoPP.Click

        ' Opens the plan only for a positive reference; empty or zero text shows a message
        ' instead.
        If Conv(TextRifPP.Text, VariantType.Long) > 0 Then
            ALRINO.FormGestionePianoProduzione(Conv(TextRifPP.Text, VariantType.Long))
        Else
            Messaggio("Riferimento a Documento mancante", "", True, False, False)
        End If

    End Sub
#End Region


End Class
