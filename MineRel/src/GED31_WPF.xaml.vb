Imports System.Windows
Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC
Imports GarroNor

''' <summary>
''' Shows a filtered list of electronic document records and opens them for viewing, insertion or
''' editing. On load it connects the menu bar's Go, New and Open events and the list's row click,
''' sets default filter values, builds the Functions menu, and then either fills the grid or leaves
''' it waiting. ComponiSELEZ turns the filters into WHERE and ORDER BY text, which FGo passes with
''' SoloCampi to a GED_Documenti object that loads the grid. A picked row becomes a key made from
''' its type and file name. New records take the type from the combo and a file from a dialog. Both
''' paths open a modal GedDocumentWindow, and a confirmed result reloads only the data set.
''' </summary>
Class DocumentManagerWindow


    ''' <summary>
    ''' Columns passed to every grid load. GetPKLotto reads GED_TIPODOC and GED_NOMEFILE from the
    ''' rows, so those two must stay in this list.
    ''' </summary>
    Private SoloCampi() As String = {"GED_TIPODOC", "GED_NOMEFILE", "GED_TIPO", "GED_NUMERO", "GED_DATADOC", "GED_CLIFOR", "AN_ANAG.AN_RAGSOC", "GED_ATTIVO", "GED_NOTE"}
    ''' <summary>
    ''' Reset to the default key in FGo before each load. MostraDoc, FNewRecord and
    ''' LV_Selection_Click declare their own local LottoKey, which hides this field.
    ''' </summary>
    Private LottoKey As GED_Documenti_Chiave

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    Private Sub GED31_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Gestione Elettronica Documentale (GED)")

        GeaForm.VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager)

        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord


        '----------------------------------------------------------------------------------------------
        ' GESTIONE LISTA
        '----------------------------------------------------------------------------------------------
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        Gea.SetComboBox_GED_TIPODOC(ComboTipoDoc)
        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag)
        ' Default range runs from 1 January of last year to the last day of the current month. For
        ' example, in month 3 of year Y it runs from 1/1 of Y-1 to the end of month 3 of Y.
        DateTimeDaDataOrdine.DateValue = [Global].Conv("01/01/" & Year(Now) - 1, VariantType.Date)
        DateTimeADataOrdine.DateValue = [Global].Conv(UltimoDelMese(Month(Now), Year(Now)), VariantType.Date)
        LottoKey = LottoKey.GetKeyDefaultValue
        RBTutti.IsChecked = True
        ' Whatever is typed in this box is appended by ComponiSELEZ as an extra AND condition.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, , , New GED_Documenti(Nothing))

        CreaBarraMenu()

        '----------------------------------------------------------------------------------------------
        ' CARICA GRIGLIA
        '----------------------------------------------------------------------------------------------
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            ' The first automatic load passes False for LoadCollectionManager.
            FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    Public Sub CreaBarraMenu()
        Dim AbilitaModuliOpzionaliFIDO_ As Boolean = True
        Dim myMenuItem As Controls.MenuItem

        '----------------------------------------------------------------------------------------------
        'CREA I MENU
        '----------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------
        'MENU FUNZIONI
        '----------------------------------------------------------------------------------------------
        myMenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni")

        myMenuItem.Items.Add(GlobalF35.Wpf_SetMenuItem("Mostra Documento", Sub() MostraDoc()))
        UC_MenuBar.AddMenu(myMenuItem)

    End Sub

    Sub TestWhatsApp()


    End Sub

    Sub MostraDoc()
        Dim DRV As System.Data.DataRowView

        If UC_ListWiew.ListView1.SelectedIndex < 0 Then
            [Global].Messaggio("Selezionare la riga da gestire",, True)
            Exit Sub
        End If

        DRV = UC_ListWiew.ListView1.SelectedItem
        ' The key comes from the selected row's columns, not from the filter fields.
        Dim LottoKey As GED_Documenti_Chiave = GetPKLotto(DRV)

        Dim G_Doc As New GED_Documenti(LottoKey)
        G_Doc.ViewFile()
    End Sub

    '----------------------------------------------------------------------------------------------
    ' FUNZIONI PER GESTIRE LA LISTA
    '----------------------------------------------------------------------------------------------
    Function GetPKLotto(ByVal DRV As System.Data.DataRowView) As GED_Documenti_Chiave
        Dim Chiave As New GED_Documenti_Chiave

        Try
            ' The combo value is overwritten at once by the row's GED_TIPODOC. If reading that
            ' column throws, the exception is swallowed and the combo value remains as the type.
            Chiave.TipoDoc = Form.GetComboBox_Value(ComboTipoDoc, True)
            Chiave.TipoDoc = Conv(DRV("GED_TIPODOC"), VariantType.String)
        Catch ex As Exception

        End Try

        ' A separate Try means a failure here does not discard the type already read. On failure
        ' the key keeps its initial file name.
        Try
            Chiave.NomeFile = Conv(DRV("GED_NOMEFILE"), VariantType.String)
        Catch ex As Exception

        End Try

        Return Chiave
    End Function

    Sub FNewRecord()
        Dim LottoKey As GED_Documenti_Chiave

        LottoKey = LottoKey.GetKeyDefaultValue

        ' Passing True sends GestioneRecord down the insert path, which asks for a file before
        ' opening the editor.
        GestioneRecord(LottoKey, True)
    End Sub

    Sub FOpenRecord()
        Dim DRV As System.Data.DataRowView

        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            DRV = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            [Global].Messaggio("Selezionare la riga da gestire",, True)
        End If
    End Sub

    Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
        Dim LottoKey As GED_Documenti_Chiave

        LottoKey = GetPKLotto(DRV)

        GestioneRecord(LottoKey, False)
    End Sub

    Sub GestioneRecord(ByVal PK As GED_Documenti_Chiave, ByVal IsInsert As Boolean)
        Dim NomeFile_Orig As String = ""
        Dim G As GedDocumentWindow


        ' Insert path. The type comes from the current combo filter. An empty path from the
        ' dialog, meaning it was cancelled, exits without opening the editor.
        If IsInsert Then
            PK.TipoDoc = Form.GetComboBox_Value(ComboTipoDoc, True)
            Dim NomeFile As String = ""

            If NomeFile = "" Then
                NomeFile = GlobForm.OpenDialog("", Traduci("File di Origine", GlobalLanguage.Database), GlobalFileType.Documents)
                NomeFile_Orig = NomeFile
                If NomeFile <> "" Then
                    ' Only the file name goes into the key, while the full path chosen is handed
                    ' to the editor through NomeFile_Orig. When editing, NomeFile_Orig stays
                    ' empty.
                    NomeFile = IOFileProperty_Name(NomeFile)
                Else
                    Exit Sub
                End If
            End If

            PK.NomeFile = NomeFile
        End If

        G = New GedDocumentWindow(PK, IsInsert)
        G.NomeFile_Orig = NomeFile_Orig

        G.Owner = Me
        G.ShowDialog()
        ' DialogResult is a nullable Boolean, so closing without confirming (Nothing or False)
        ' skips the reload. True reloads only the data set, with no collection manager load.
        If G.DialogResult = True Then
            FGo(False, True)
        End If
    End Sub

    '----------------------------------------------------------------------------------------------
    ' CARICA GRIGLIA
    '----------------------------------------------------------------------------------------------
    Function ComponiSELEZ() As String
        Dim rVal As String
        Dim ComandoSql As String
        Dim Where As String

        ' Starting from an always-true condition lets every filter below be appended uniformly as
        ' " AND ...".
        rVal = "WHERE 0 = 0"

        Where = Form.GetComboBox_Value(ComboTipoDoc, True)
        If Where <> "" Then rVal = rVal & " AND GED_TIPODOC = " & CSQL(Where, ConvSQL.Stringa)

        Where = LinkTableCliFor.TxtCod.Text
        If Where <> "" Then rVal = rVal & " AND GED_CLIFOR = " & CSQL(Where, ConvSQL.Stringa)

        Where = TxtNOrdine.Text
        If Where <> "" Then rVal = rVal & " AND GED_NUMERO = " & CSQL(Where, ConvSQL.Numero)

        ' The date range is always applied. Adding 23 hours to the end date also takes in rows of
        ' that last day stamped up to 23:00.
        rVal = rVal & " AND GED_DATADOC BETWEEN " & CSQL([Global].Conv(DateTimeDaDataOrdine.DateValue, VariantType.Date), ConvSQL.Data) & " AND " & CSQL([Global].Conv(DateTimeADataOrdine.DateValue.AddHours(23), VariantType.Date), ConvSQL.Data)

        ' When RBTutti is checked, neither branch runs and no GED_ATTIVO condition is added.
        If RBAttivi.IsChecked Then
            rVal = rVal & " AND GED_ATTIVO = " & CSQL(True, ConvSQL.Booleano)
        End If
        If RBPassivi.IsChecked Then
            rVal = rVal & " AND GED_ATTIVO = " & CSQL(False, ConvSQL.Booleano)
        End If

        Where = [Global].Conv(TxtNote.Text, VariantType.String)
        If Where <> "" Then rVal = rVal & " AND GED_NOTE LIKE " & CSQL(Where, ConvSQL.Stringa, True)

        ComandoSql = [Global].Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If ComandoSql <> "" Then
            rVal = rVal & " AND " & ComandoSql
        End If

        ' Example: type filter set and RBAttivi checked gives WHERE 0 = 0 AND GED_TIPODOC = … AND
        ' GED_DATADOC BETWEEN … AND … AND GED_ATTIVO = … ORDER BY GED_DATADOC DESC.
        rVal = rVal & " ORDER BY GED_DATADOC DESC"

        Return rVal
    End Function

    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim ComandoSql As String
        Dim G_Doc As GED_Documenti

        ' Each load uses a fresh default key, so the GED_Documenti object is not tied to any
        ' earlier selected record.
        LottoKey = LottoKey.GetKeyDefaultValue


        ComandoSql = ComponiSELEZ()

        If ComandoSql = "" Then Exit Sub

        G_Doc = New GED_Documenti(LottoKey)

        ' This branch is taken after an editor save, refreshing the rows only. Otherwise the full
        ' grid load runs, with the LoadCollectionManager flag passed through.
        If ReloadDataSetOnly Then
            G_Doc.LoadGridWpf_ReloadDataSet(UC_ListWiew, ComandoSql, SoloCampi)
        Else
            G_Doc.LoadGridWpf(UC_ListWiew, ComandoSql, SoloCampi, LoadCollectionManager)
        End If


    End Sub

End Class
