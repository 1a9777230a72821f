Imports System.Windows
Imports System.Windows.Controls
Imports CLS = ClsB_Base
Imports CLS_WPF = GarroNor
Imports CTRL = System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base.Global
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo


Partial Public Class PurchaseLotWindow2

    ''' <summary>
    ''' Lists and filters purchase lots in a grid, and lets the user open or create one lot or
    ''' recompute used quantities for the selected rows. The Loaded handler sets default filters,
    ''' wires the menu bar and grid events, and optionally runs the first query through FGo. FGo
    ''' asks ComponiSELEZ for the WHERE clause built from the filter controls; as a side effect,
    ''' that call fills the LottoKey fields, which FGo resets first. Row actions rebuild a lot key
    ''' from the row's columns through GetPKLotto and pass it to GestioneRecord or to the
    ''' recalculation loop. SoloCampi is the column list handed to every grid load.
    ''' </summary>
    Private SoloCampi() As String = {"MA_CODART", "MA_ANAG.MA_DESCRI", "MA_CODFORN", "AN_ANAG.AN_RAGSOC", "MA_LOTTO", "MA_QTA", "MA_QTAUSATA", "MA_MAGAZ", "MA_DATA_INIZIO", "MA_DATA_FINE", "MA_DATA_SCADENZA"}

    Private LottoKey As LottiAcquisto_Chiave

    ''' <summary>
    ''' PanelSel stays hidden until the Loaded handler has set up the filters and menu.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub MAGA22_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        CLS.GlobalF35.SetWindow(Me, "Lotti Acquisto", True)
        CLS_WPF.GeaForm.VerificaCodiceIdentificazione(False)
         UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard)
        AddHandler UC_MenuBar.FGo, Sub() FGo()
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        CLS_WPF.ALRINO.SetLinkTables(LinkTableDaArt, GEA_SetLinkTable.Magaz)
        CLS_WPF.ALRINO.SetLinkTables(LinkTableForn, GEA_SetLinkTable.Anag, "Fornitore")

        ' Default filters cover lots active in the last 90 days, expiry dates from 2000 to 2100,
        ' and only open lots.
        Me.DateTimeDaDataEstr.DateValue = Conv(Now.Date.AddDays(-90), VariantType.Date)
        Me.DateTimeADataEstr.DateValue = Conv(Now.Date, VariantType.Date)
        DateTimeDaDataScad.DateValue = Conv("01/01/2000", VariantType.Date)
        DateTimeADataScad.DateValue = Conv("31/12/2100", VariantType.Date)
        Me.RBEvasiNonEvasi.IsChecked = True

        LottoKey = LottoKey.GetKeyDefaultValue

        ' With variants enabled, MA_VAR is appended to the column list. With the 11 entries shown,
        ' UBound is 10, so NewCount is 11 and the array grows to 12 elements with MA_VAR at index
        ' 11.
        If Gea.GBL_VARIANTI Then
            Dim NewCount As Int32 = UBound(SoloCampi) + 1
            ReDim Preserve SoloCampi(NewCount)
            SoloCampi(NewCount) = "MA_VAR"
        End If
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.TypeLottiAcquisto, New LottiAcquisto(Nothing))

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            Me.PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            Me.SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") &
                                     vbCrLf & Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If

        CreaBarraMenu()

        Me.PanelSel.Visibility = Windows.Visibility.Visible

        ' With automatic loading on, the first query runs as a full grid load without the
        ' collection manager; otherwise the grid is put into its waiting state.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            FGo(LoadCollectionManager:=False, ReloadDataSetOnly:=False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    Sub CreaBarraMenu()
        Dim Menu1 As MenuItem = CLS.GlobalF35.Wpf_SetMenuItem("Lotti")
        Menu1.Items.Add(CLS.GlobalF35.Wpf_SetMenuItem("Calcolo Quantità Usata", Sub() CalcolaQtaUsata(), "LW_TOTAL.gif"))
        UC_MenuBar.AddMenu(Menu1)

    End Sub


    Sub CalcolaQtaUsata()
        ' The first selected row is read before asking for confirmation. If the key columns are
        ' missing from the grid, GetPKLotto's row access fails here and the user is told to add
        ' the ID column.
        If UC_ListWiew.ListView1.SelectedItems.Count < 1 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        Dim DRV As System.Data.DataRowView
        Dim PK_Lotto As LottiAcquisto_Chiave
        Try
            DRV = UC_ListWiew.ListView1.SelectedItems.Item(0)
            PK_Lotto = New LottiAcquisto_Chiave
            PK_Lotto = GetPKLotto(DRV)
        Catch ex As Exception
            Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
            Exit Sub
        End Try

        Dim Continua As Boolean = True

        Dim ArtCorrente As String = ""
        Try
            Dim Msg As String = "Sta per essere eseguito il ricalcolo delle quantità usate delle righe selezionate." & vbCrLf
            Msg &= "In caso di DdT di Conto Lavorazione a terzisti, verrà anche modificato il magazzino in cui la merce risiede." & vbCrLf

            Msg &= Traduci("Si vuole procedere ?") & vbCrLf
            If CLS.GlobalF35.Wpf_MessageBox(Msg, Header:=Me.Title) = System.Windows.Forms.DialogResult.Yes Then
                Me.Cursor = Cursors.Wait

                ' The selection is copied to a list before the loop, so the grid rows can be
                ' updated while iterating. DoEvents lets the progress label repaint between lots.
                For Each DRV In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                    ClsB_Base.Form.DoEvents()
                    PK_Lotto = New LottiAcquisto_Chiave
                    PK_Lotto = GetPKLotto(DRV)

                    ArtCorrente = ""
                    ArtCorrente = ArtCorrente + " Art. " + Conv(PK_Lotto.CodArt, VariantType.String)
                    ArtCorrente = ArtCorrente + ", Lotto " + Conv(PK_Lotto.Lotto, VariantType.String)

                    LabelEstr_SetText(UC_MenuBar.LabelEstr, Traduci("Elaborazione in corso") & " : " & ArtCorrente, True)

                    ClsB_Base.Form.DoEvents()
                    ' Only lots that exist are recalculated and saved. The new used quantity and
                    ' warehouse are then written back into the visible row, and any failure there,
                    ' such as a column that is not shown, is ignored.
                    Dim Lotto As New LottiAcquisto(PK_Lotto)
                    If Lotto.Exist Then
                        Lotto.CalcolaQtaUsata(Nothing)
                        Lotto.Salva()

                        Try
                            DRV("MA_QTAUSATA") = Lotto.QtaUsata.Qta
                            DRV("MA_MAGAZ") = Lotto.Magaz
                        Catch ex As Exception
                        End Try
                    End If
                Next

                LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
                Me.Cursor = Nothing
            End If
        Catch ex As Exception
            ' ArtCorrente still holds the article and lot being processed, so the message names
            ' the lot that failed.
            Messaggio(Traduci("Operazione fallita") & " : " & ArtCorrente)
        End Try
    End Sub

    ''' <summary>
    ''' Each key part is first taken from the matching filter control and then overwritten from the
    ''' row. If the row lacks that column, the access throws, the catch swallows it, and the filter
    ''' value remains. For example, with supplier filter "F01" and no MA_CODFORN column, CliFor is
    ''' "F01".
    ''' </summary>
    Public Function GetPKLotto(ByVal DRV As DataRowView) As LottiAcquisto_Chiave
        Dim TmpKey As New LottiAcquisto_Chiave

        Try
            TmpKey.CodArt = Conv(Me.LinkTableDaArt.TxtCod.Text, VariantType.String)
            TmpKey.CodArt = Conv(DRV("MA_CODART"), VariantType.String)
        Catch ex As Exception
        End Try

        Try
            ' The variant has no filter control, so a missing MA_VAR column leaves it empty.
            TmpKey.Var = ""
            TmpKey.Var = Conv(DRV("MA_VAR"), VariantType.String)
        Catch ex As Exception
        End Try

        Try
            TmpKey.CliFor = Conv(Me.LinkTableForn.TxtCod.Text, VariantType.String)
            TmpKey.CliFor = Conv(DRV("MA_CODFORN"), VariantType.String)
        Catch ex As Exception
        End Try

        Try
            TmpKey.Lotto = Conv(Me.TxtLotto.Text, VariantType.String)
            TmpKey.Lotto = Conv(DRV("MA_LOTTO"), VariantType.String)
        Catch ex As Exception
        End Try

        Return TmpKey
    End Function

    Sub FNewRecord()
        ' A new lot starts from the default key; GestioneRecord then fills supplier and article
        ' from the filters.
        Dim TmpKey As New LottiAcquisto_Chiave
        TmpKey = TmpKey.GetKeyDefaultValue
        GestioneRecord(TmpKey, True)
    End Sub

    Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As System.Data.DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub

    Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
        Dim PK As New LottiAcquisto_Chiave
        PK = GetPKLotto(DRV)
        GestioneRecord(PK, False)
    End Sub

    ''' <summary>
    ''' For inserts, the article and supplier in the filter controls are copied into the key, so the
    ''' editor opens pre-filled.
    ''' </summary>
    Sub GestioneRecord(ByVal PK As LottiAcquisto_Chiave, ByVal IsInsert As Boolean)
        If IsInsert Then
            PK.CliFor = Conv(Me.LinkTableForn.TxtCod.Text, VariantType.String)
            PK.CodArt = Conv(LinkTableDaArt.TxtCod.Text, VariantType.String)
        End If

        Dim Gst As New PurchaseLotWindow(PK, IsInsert)
        Gst.Owner = Me
        Gst.ShowDialog()
        ' After the modal editor closes with a true result, only the dataset is reloaded with the
        ' current filters.
        If Gst.DialogResult Then FGo(LoadCollectionManager:=False, ReloadDataSetOnly:=True)
    End Sub

    Function ComponiSELEZ() As String
        ' Starting with "0 = 0" lets every condition be appended with AND, whether or not earlier
        ' filters were set.
        Dim strWHERE As String = "WHERE 0 = 0"
        Dim TMP As String

        TMP = Conv(TxtLotto.Text, VariantType.String)
        ' Each non-empty filter also records its value in LottoKey.
        If TMP <> "" Then strWHERE += " AND MA_LOTTO = " & CSQL(TMP, ConvSQL.Stringa) : LottoKey.Lotto = TMP

        TMP = Conv(LinkTableForn.TxtCod.Text, VariantType.String)
        If TMP <> "" Then strWHERE += " AND MA_CODFORN = " & CSQL(TMP, ConvSQL.Stringa) : LottoKey.CliFor = TMP

        TMP = Conv(LinkTableDaArt.TxtCod.Text, VariantType.String)
        If TMP <> "" Then strWHERE += " AND MA_CODART = " & CSQL(TMP, ConvSQL.Stringa) : LottoKey.CodArt = TMP

        ' A lot matches when its start/end interval overlaps the extraction range. With a range of
        ' 1 to 31 March, MA_DATA_INIZIO must be before 31 March 23:00 and MA_DATA_FINE after 28
        ' February 23:00.
        strWHERE += " AND (MA_DATA_INIZIO < " & CSQL(Conv(DateTimeADataEstr.DateValue.AddHours(23), VariantType.Date), ConvSQL.Data)
        strWHERE += " AND MA_DATA_FINE > " & CSQL(Conv(DateTimeDaDataEstr.DateValue.AddHours(-1), VariantType.Date), ConvSQL.Data) & ") "

        strWHERE += " AND MA_DATA_SCADENZA BETWEEN " & CSQL(Conv(DateTimeDaDataScad.DateValue, VariantType.Date), ConvSQL.Data)
        strWHERE += " AND " & CSQL(Conv(DateTimeADataScad.DateValue.AddHours(23), VariantType.Date), ConvSQL.Data)

        ' "Evasi" means fully used or already ended, and "Non evasi" is the exact opposite. If
        ' neither button is checked, no status condition is added.
        If RBEvasiEvasi.IsChecked Then
            strWHERE += " AND (MA_QTAUSATA >= MA_QTA OR MA_DATA_FINE < " & CSQL(Conv(Now.Date, VariantType.Date), ConvSQL.Data) & ") "
        End If

        If RBEvasiNonEvasi.IsChecked Then
            strWHERE += " AND (MA_QTAUSATA < MA_QTA AND MA_DATA_FINE >= " & CSQL(Conv(Now.Date, VariantType.Date), ConvSQL.Data) & ") "
        End If

        TMP = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        ' The custom SQL text is appended verbatim in parentheses, so it must be a valid boolean
        ' expression over the lot columns.
        If TMP <> "" Then strWHERE += " AND (" & TMP & ")"

        strWHERE &= " ORDER BY MA_CODART, MA_VAR, MA_CODFORN, MA_LOTTO"

        Return strWHERE
    End Function

    ''' <summary>
    ''' LoadCollectionManager is passed only to a full grid load; ReloadDataSetOnly refreshes the
    ''' existing grid's data.
    ''' </summary>
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        LottoKey = LottoKey.GetKeyDefaultValue

        Dim strWHERE As String = ComponiSELEZ()
        If strWHERE = "" Then Exit Sub

        Dim lotto As New LottiAcquisto(Nothing)

        If ReloadDataSetOnly Then
            lotto.LoadGridWpf_ReloadDataSet(UC_ListWiew, strWHERE, SoloCampi)
        Else
            lotto.LoadGridWpf(UC_ListWiew, strWHERE, SoloCampi, LoadCollectionManager)
        End If
        UC_ListWiew.Visibility = Windows.Visibility.Visible

        ' Only the first row is checked for the key columns. Without them, row actions cannot
        ' build a key, so the grid is hidden and the user is told which columns are required.
        If UC_ListWiew.ListView1.Items.Count >= 1 Then
            Dim DRV As DataRowView = UC_ListWiew.ListView1.Items(0)
            If VerificaPresenzaCampiChiave(DRV) = False Then
                Messaggio(Traduci("Le operazione di gestione sono possibili solo visualizzando tutte le colonne necessarie all'identificazione delle registrazioni (PK)") & vbCrLf & Traduci("Devono sempre essere selezionati Codice Articolo, Variante, Fornitore e Lotto"))
                UC_ListWiew.Visibility = Windows.Visibility.Hidden
            End If
        End If

    End Sub


    ''' <summary>
    ''' Reading a column that is not in the view throws, so success only proves that the article,
    ''' supplier and lot columns exist. MA_VAR is not required, because GetPKLotto falls back to an
    ''' empty variant.
    ''' </summary>
    Function VerificaPresenzaCampiChiave(ByVal DRV As System.Data.DataRowView) As Boolean
        Try
            Dim T As String = Conv(DRV("MA_CODART"), VariantType.String)
            T = Conv(DRV("MA_CODFORN"), VariantType.String)
            T = Conv(DRV("MA_LOTTO"), VariantType.String)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


End Class
