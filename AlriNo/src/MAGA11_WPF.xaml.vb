Imports System.Windows.Input
Imports ClsB_Base
Imports GarroNor
Imports ClsB_Base.Global
Imports ClsB_Base.Form
Imports ClsB_Base.DBFunct
Imports LormeTo

Partial Public Class ArticleListWindow : Inherits System.Windows.Window

    Dim TextOut = Nothing
    ''' <summary>
    ''' Field list passed to LoadGridWpf and LoadGridWpf_ReloadDataSet as the columns to load. The
    ''' Loaded handler replaces it with code, description and barcode when purchase prices may not
    ''' be shown, which drops MA_COSTO and AN_ANAG.AN_RAGSOC.
    ''' </summary>
    Dim SoloCampi() As String = {"MA_COD", "MA_DESCRI", "MA_CODBAR", "MA_COSTO", "AN_ANAG.AN_RAGSOC"}
    ''' <summary>
    ''' Set the first time the new-user help is shown, so later activations of the same window
    ''' instance do not show it again.
    ''' </summary>
    Dim bVisualizzatoAiutoNuovoUtente As Boolean = False


    ''' <summary>
    ''' The menu bar controls and the selection panel stay hidden until the Loaded handler has wired
    ''' them up; PanelSel is made visible again near the end of that handler.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()

        PanelSel.Visibility = Windows.Visibility.Hidden

    End Sub

    ''' <summary>
    ''' Order matters here: SoloCampi is narrowed and the date filter gets its default before the
    ''' first FGo call, because both are read when the grid is built.
    ''' </summary>
    Private Sub MAGA11_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Elenco Articoli")
        GeaForm.VerificaCodiceIdentificazione(False)

        'Dati di Magazzino:
        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Manager)
        ' Menu bar commands reach this window only through these three handlers.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord


        ' Activating a row in the list opens that article for editing through LV_SelectionChanged.
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_SelectionChanged

        Gea.SetComboBox_TipoArt(ComboTipoArt)
        Gea.SetComboBox_Famiglia(ComboFamiglia)
        Gea.SetComboBox_Categoria(ComboCategoria)
        ' ComponiSELEZ reads the supplier code from this link table's TxtCod to filter on MA_FORN.
        GarroNor.ALRINO.SetLinkTables(LinkTableForn, GEA_SetLinkTable.Anag, "Fornitore Abituale")

        ' Unchecking as well as hiding the box keeps FGo from building the price-list join when
        ' sale prices are not to be shown.
        If Not Gea.VisualizzaPrezziVendita() Then
            CheckBoxPrezzo.Visibility = Windows.Visibility.Hidden
            CheckBoxPrezzo.IsChecked = False
        End If

        If Not Gea.VisualizzaPrezziAcquisto() Then
            'solo Prezzi di Vendita
            Dim MyString() As String = {"MA_COD", "MA_DESCRI", "MA_CODBAR"}
            SoloCampi = MyString
        End If


        ' 1/1/2000 acts as "no date filter": ComponiSELEZ adds the DATAULTMOD condition only for a
        ' date strictly later than that.
        DateTimeDaDataUltMod.DateValue = CDate(Conv("01/01/2000", VariantType.Date))
        CreaBarraMenu()


        ' Tooltips are set only when the global tooltip setting is on.
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            ' The same explanation is shared by all three stock checkboxes.
            Dim VLIRC = Traduci("Mostra la giacenza dei prodotti con l'opzione di") & vbCrLf & Traduci("Conteggiare solo i prodotti finiti o anche quelli che sono in lavorazione (fasi o varianti)") & vbCrLf & Traduci("Conteggiare solo i prodotti presenti nel magazzino principale o anche su altri magazzini") & vbCrLf & Traduci("Per maggiori info sulle disponibilità consultare 'Giacenze e Valorizzazioni'")
            CheckBoxGiac.ToolTip = VLIRC
            CheckBoxGiac_Finito.ToolTip = VLIRC
            CheckBoxGiac_MAGAZ.ToolTip = VLIRC
            CheckBoxPrezzo.ToolTip = Traduci("Mostra il prezzo di vendita associati al listino base 1") & vbCrLf & Traduci("Per maggiori info sui prezzi consultare i 'Listini'")
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & vbCrLf & Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If

        ' The text typed in this box is read through TextBase by ComponiSELEZ and appended to the
        ' WHERE clause as a condition.
        SuperTextComandoSQL.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.ComandoSQL, "", ClsB_Base.Global.GlobalFileType.Maga, New LormeTo.Maga)


        PanelSel.Visibility = Windows.Visibility.Visible

        ' With the auto-load setting the grid is filled at once through the Maga loader with
        ' LoadCollectionManager False; otherwise it is left in a waiting state until the user runs
        ' the search.
        If ClsB_Base.Global.APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            FGo(False, False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    Private Sub MAGA11_WPF_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        'si puo mettere Activated invece di load, se c'e un msg box rilanciato piu volte di seguito
        If Gea.IsNewUserAlriNo() Then
            ' Help is shown only when Gea.IsNewUserAlriNo is true and GBL_TOTALI_NUMMAGA is below
            ' 2.
            If Gea.GBL_TOTALI_NUMMAGA < 2 Then
                If bVisualizzatoAiutoNuovoUtente Then Exit Sub
                bVisualizzatoAiutoNuovoUtente = True
                ShowInfoHTML("MAGA11_I.HTM", "Per inserire una nuova registrazione premi 'Ctrl-N'" + vbCrLf + "oppure fai click sull'icona qui sopra", True, 3, UC_MenuBar.Btn_New)
            End If
        End If

    End Sub

    ''' <summary>
    ''' An empty code together with IsInsert True opens the editor for a new article.
    ''' </summary>
    Public Sub FNewRecord()
        GestioneRecord("", True)
    End Sub

    ''' <summary>
    ''' Only SelectedItem is used, so when several rows are selected just that one is opened; with
    ''' nothing selected the user gets a message instead.
    ''' </summary>
    Public Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As System.Data.DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_SelectionChanged(DRV)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub

    ''' <summary>
    ''' The inner Try swallows a missing MA_COD column and leaves Cod empty, so one message covers
    ''' both an absent column and an empty code. The outer Try turns any error from the editor into
    ''' a message.
    ''' </summary>
    Public Sub LV_SelectionChanged(ByVal DRV As System.Data.DataRowView)
        'prende il valore della chiave primaria e lo passa 
        'alla routine per la gestione del record
        Dim Cod = ""
        Try
            Try
                Cod = Conv(DRV("MA_COD"), VariantType.String)
            Catch ex As Exception
            End Try
            If Cod = "" Then
                Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
                Exit Sub
            End If
            GestioneRecord(Cod, False)
        Catch ex As Exception
            Messaggio(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The editor is modal. Only when ShowDialog returns True is the list refreshed with FGo(False,
    ''' True), which uses LoadGridWpf_ReloadDataSet; if a stock or price box is ticked, FGo rebuilds
    ''' its own query instead.
    ''' </summary>
    Public Sub GestioneRecord(Cod As String, IsInsert As Boolean)
        Dim MyForm As New ArticleEditWindow(Cod, IsInsert)
        MyForm.Owner = Me
        If MyForm.ShowDialog Then
            FGo(False, True)
        End If
    End Sub


    ''' <summary>
    ''' Returns the WHERE clause, plus ORDER BY when asked, built from the filter controls. FGo,
    ''' EsportaXML, EsportaMagazVerticale, RicalcolaValore and SostituisciComponente all use it, so
    ''' they act on the rows the current filters select. FGo passes False when it must put GROUP BY
    ''' before the ordering.
    ''' </summary>
    Function ComponiSELEZ(Optional OrderBY As Boolean = True) As String
        'Cerca lo stesso campo sia nella tabella maga sia nell'altra tabella, 
        'CIO' DEVE ESSERE FATTO DA TUTTI I JOIN
        'ES.: 'MA_ANAG.MA_CODICE = MM_MAGA.MA_CODICE' 
        'IN COMMENTI NOMI CAMPI MA_CODICE OCCORRE PRECEDERLI SEMPRE DA 'MA_ANAG' O 'MM_MAGA'


        Dim SQL = ""
        ' "0 = 0" is always true, so every filter can simply be appended with AND. With no filters
        ' set, the result is "WHERE 0 = 0 AND MA_ANAG.MA_NONATTIVO = ... ORDER BY
        ' MA_ANAG.MA_DESCRI".
        SQL += "WHERE 0 = 0"

        ' Inactive articles are excluded unless the user asks to see them.
        If Not CheckNonAttivi.IsChecked Then
            SQL += " AND MA_ANAG.MA_NONATTIVO = " & CSQL(False, ConvSQL.Boolean)
        End If

        ' With both codes filled the range is inclusive, for example A100 to A199 with BETWEEN.
        ' With only the From code, CSQL builds a LIKE pattern through its third argument. A To
        ' code on its own is ignored.
        If Conv(txtDaCod.Text, VariantType.String) <> "" Then
            If Conv(txtACod.Text, VariantType.String) <> "" Then
                SQL += " AND MA_ANAG.MA_COD BETWEEN " & CSQL(Conv(txtDaCod.Text, VariantType.String))
                SQL += " AND " & CSQL(Conv(txtACod.Text, VariantType.String))
            Else
                SQL += " AND MA_ANAG.MA_COD LIKE " & CSQL(Conv(txtDaCod.Text, VariantType.String), , True)
            End If
        End If

        ' With only the From text, the text is searched in four description fields. The OR group
        ' is wrapped in parentheses so it stays a single AND term.
        If Conv(TxtDaRagSoc.Text, VariantType.String) <> "" Then
            If Conv(TxtARagSoc.Text, VariantType.String) <> "" Then
                SQL += " AND MA_ANAG.MA_DESCRI BETWEEN " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String))
                SQL += " AND " & CSQL(Conv(TxtARagSoc.Text, VariantType.String))
            Else
                SQL += " AND (MA_ANAG.MA_DESCRI LIKE " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String), , True)
                SQL += " OR MA_ANAG.MA_DESAGG LIKE " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String), , True)
                SQL += " OR MA_ANAG.MA_DESCRBREVE LIKE " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String), , True)
                SQL += " OR MA_ANAG.MA_NOTE LIKE " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String), , True)
                SQL += ") "
            End If
        End If


        ' Matches either the main barcode or an entry in the alternate EAN list. The LIKE pattern
        ' wraps the code in angle brackets, for example 8001234 becomes <8001234>, so it matches
        ' only an entry written between those delimiters.
        Dim COD As String = Conv(TxtCodBar.Text, VariantType.String)
        If COD <> "" Then
            SQL += " AND (MA_ANAG.MA_CODBAR = " & CSQL(COD)
            Dim CampoOr As String = CastNomeCampoMemo("MA_ANAG.MA_LISTA_EAN_ALT")
            SQL += " OR " & CampoOr & " LIKE " & CSQL("<" + Conv(COD, VariantType.String) + ">", , True) & ")"
        End If


        ' An empty combo value means no filter. The family and category combos below work the same
        ' way.
        COD = GetComboBox_Value(ComboTipoArt, True)
        If COD <> "" Then
            SQL += " AND MA_ANAG.MA_TIPO = " & CSQL(COD)
        End If

        COD = GetComboBox_Value(ComboFamiglia, True)
        If COD <> "" Then
            SQL += " AND MA_ANAG.MA_FAMIGLIA = " & CSQL(COD)
        End If


        COD = GetComboBox_Value(ComboCategoria, True)
        If COD <> "" Then
            SQL += " AND MA_ANAG.MA_CATEG = " & CSQL(COD)
        End If


        ' The supplier code is taken as typed in the link table, without conversion.
        COD = LinkTableForn.TxtCod.Text
        If COD <> "" Then
            SQL += " AND MA_ANAG.MA_FORN = " & CSQL(COD)
        End If

        ' The date must be strictly later than the default set in Loaded, so leaving the default
        ' turns this filter off.
        If Conv(DateTimeDaDataUltMod.DateValue, VariantType.Date) > #1/1/2000# Then
            SQL += " AND MA_ANAG.DATAULTMOD >= " & CSQL(Conv(DateTimeDaDataUltMod.DateValue, VariantType.Date), ConvSQL.Date)
        End If


        ' The user's condition is wrapped in parentheses so that an OR inside it cannot escape the
        ' surrounding AND chain.
        COD = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If COD <> "" Then
            SQL += " AND (" & COD & ")"
        End If


        If OrderBY Then SQL += " ORDER BY MA_ANAG.MA_DESCRI"
        Return SQL

    End Function


    ''' <summary>
    ''' Has two paths. When a stock or price box is ticked, it writes its own grouped SELECT, binds
    ''' it straight to the grid and returns, without using either parameter or SoloCampi. Otherwise
    ''' it hands the WHERE clause and SoloCampi to a Maga loader, chosen by ReloadDataSetOnly.
    ''' </summary>
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        Dim [MyClass] As New Maga
        Dim SELEZ = ComponiSELEZ()

        If (CheckBoxGiac.IsChecked = True Or CheckBoxPrezzo.IsChecked = True) Then
            Dim FROMM = ""
            ' The WHERE clause is rebuilt without ORDER BY because GROUP BY has to come first.
            SELEZ = ComponiSELEZ(False)

            If CheckBoxGiac.IsChecked Then
                ' Only movements dated after GetGBL_DATACH_MAGAZ plus one day are counted. Each
                ' "is null" alternative lets rows with no joined movement values through.
                SELEZ += " AND (MM_MOV.MM_DATAMOV is null or MM_MOV.MM_DATAMOV >= " & CSQL(Gea.GetGBL_DATACH_MAGAZ().AddDays(1)) & ") "
                ' The optional sub-filters limit the count to the warehouse GBL_MAGAZ and to rows
                ' with an empty MM_VAR.
                If CheckBoxGiac_MAGAZ.IsChecked Then SELEZ += " AND (MM_MOV.MM_MAGAZ is null or MM_MOV.MM_MAGAZ = " & CSQL(Gea.GBL_MAGAZ) & " ) "
                If CheckBoxGiac_Finito.IsChecked Then SELEZ += " AND (MM_MOV.MM_VAR is null or MM_MOV.MM_VAR = " & CSQL("") & " ) "
            End If

            'prezzi = solo vendita
            If CheckBoxPrezzo.IsChecked Then
                ' Price rows are limited to LS_TIPO 0, an empty variant, currency GBL_EURO and
                ' list number 1. As with stock, "is null" keeps rows that have no joined price
                ' values.
                SELEZ += " AND (LS_LIST.LS_TIPO is null or LS_LIST.LS_TIPO = " & CSQL(0, ConvSQL.Bit) & " ) "
                SELEZ += " AND (LS_LIST.LS_VAR is null or LS_LIST.LS_VAR = " & CSQL("") & " ) "
                SELEZ += " AND (LS_LIST.LS_VALUTA is null or LS_LIST.LS_VALUTA = " & CSQL(Gea.GBL_EURO) & " ) "
                SELEZ += " AND (LS_LIST.LS_NUMLIS is null or LS_LIST.LS_NUMLIS = " & CSQL(1, ConvSQL.Bit) & " ) "
            End If


            ' GROUP BY is required by the Sum aggregates. The price columns are added to it only
            ' when they are selected, so an article with several matching price rows gives one
            ' line per distinct price.
            SELEZ &= " GROUP BY MA_ANAG.MA_COD, MA_ANAG.MA_DESCRI, MA_ANAG.MA_COSTO, MA_ANAG.MA_CODBAR"
            If CheckBoxPrezzo.IsChecked Then
                SELEZ &= ", LS_PREZZO, LS_SC1, LS_SC2, LS_SC3"
            End If
            SELEZ &= " ORDER BY MA_ANAG.MA_DESCRI"
            Dim SELEZ_FIELD As String = "MA_COD, MA_DESCRI, "

            If CheckBoxGiac.IsChecked Then
                Dim QtaCarCampo = "Sum(MM_MOV.MM_QTACAR)"
                Dim QtaScaCampo = "Sum(MM_MOV.MM_QTASCAR)"
                Dim QC = QtaCarCampo & " AS QC "
                Dim QS = QtaScaCampo & " AS QS "
                ' Stock is loaded quantity minus unloaded quantity per article group. For example
                ' QC 50 and QS 20 give GIAC 30.
                Dim GIAC = "(" & QtaCarCampo & " - " & QtaScaCampo & ") AS GIAC"
                SELEZ_FIELD += QC & ", " & QS & ", " & GIAC & ", "
            End If

            If CheckBoxPrezzo.IsChecked Then
                Dim LS_PREZZO = "LS_PREZZO"
                Dim LS_SC1 = "LS_SC1"
                Dim LS_SC2 = "LS_SC2"
                Dim LS_SC3 = "LS_SC3"
                SELEZ_FIELD += LS_PREZZO & ", " & LS_SC1 & ", " & LS_SC2 & ", " & LS_SC3 & ", "
            End If

            SELEZ_FIELD = Mid(SELEZ_FIELD, 1, Len(SELEZ_FIELD) - 2)
            ' The FROM part starts at MA_ANAG. DBCreaJoin adds movements on MM_CODART and the
            ' price list on LS_CODART, each only when its box is ticked.
            FROMM = "MA_ANAG"
            If CheckBoxGiac.IsChecked Then
                FROMM = DBCreaJoin(FROMM, "MM_MOV", "MM_MOV.MM_CODART = MA_ANAG.MA_COD")
            End If
            If CheckBoxPrezzo.IsChecked Then
                Dim ON_LS_LIST = ""
                ON_LS_LIST += "LS_LIST.LS_CODART = MA_ANAG.MA_COD"
                FROMM = DBCreaJoin(FROMM, "LS_LIST", ON_LS_LIST)
            End If

            ' The final statement has the form "SELECT fields FROM joins WHERE ... GROUP BY ...
            ' ORDER BY MA_ANAG.MA_DESCRI".
            FROMM = "SELECT " & SELEZ_FIELD & " FROM " & FROMM & " " & SELEZ
            Dim MM As New DBMaster
            ' The data set is handed to the grid before the connection object is closed; the
            ' columns are defined afterwards by AddColumn.
            MM.Open("", Nothing, FROMM)
            UC_ListWiew.SetControl(MM.DS, False)
            MM.Close()
            MM = Nothing

            ' Column names must match the SELECT aliases (QC, QS, GIAC, LS_*). MA_COD is always
            ' included, so opening a record and printing labels still find the code.
            UC_ListWiew.AddColumn("MA_COD", 180, "Codice", GetType(String), True)
            UC_ListWiew.AddColumn("MA_DESCRI", 300, "Descrizione", GetType(String), True)
            If CheckBoxGiac.IsChecked Then
                UC_ListWiew.AddColumn("QC", 130, "Qta Caricata", GetType(Single), True)
                UC_ListWiew.AddColumn("QS", 130, "Qta Scaricata", GetType(Single), True)
                UC_ListWiew.AddColumn("GIAC", 130, "Giacenza", GetType(Single), True)
            End If
            If CheckBoxPrezzo.IsChecked Then
                UC_ListWiew.AddColumn("LS_PREZZO", 130, "Prezzo", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S)
                UC_ListWiew.AddColumn("LS_SC1", 60, "Sc.1", GetType(Single), True)
                UC_ListWiew.AddColumn("LS_SC2", 60, "Sc.2", GetType(Single), True)
                UC_ListWiew.AddColumn("LS_SC3", 60, "Sc.3", GetType(Single), True)
            End If

            ' Returning here keeps the Maga loaders below from replacing the grouped result.
            UC_ListWiew.SetGrigliaAttiva()
            Exit Sub
        End If

        If ReloadDataSetOnly Then
            [MyClass].LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi)
        Else
            [MyClass].LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager)
        End If
    End Sub


    ''' <summary>
    ''' Each item calls a handler in this class or in GarroNor.ALRINO. The Etichette item has no
    ''' handler of its own and only holds its two sub-items.
    ''' </summary>
    Sub CreaBarraMenu()
        Dim Mnu = GlobalF35.Wpf_SetMenuItem("Importa/Esporta")
        Mnu.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Articoli", AddressOf Importa, "Import.png"))
        Mnu.Items.Add(New System.Windows.Controls.Separator)
        Mnu.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta XML", AddressOf EsportaXML, "ExpXML.png"))
        Mnu.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta a Magazzino Verticale", AddressOf EsportaMagazVerticale, "LW_CSV.gif"))
        UC_MenuBar.AddMenu(Mnu)

        Mnu = GlobalF35.Wpf_SetMenuItem("Produzione")
        Mnu.Items.Add(GlobalF35.Wpf_SetMenuItem("Ricalcola valore", AddressOf RicalcolaValore, "MineRel.png"))
        Mnu.Items.Add(GlobalF35.Wpf_SetMenuItem("Sostituisci Componente su Distinta Base", AddressOf SostituisciComponente, "Convert.png"))
        UC_MenuBar.AddMenu(Mnu)

        Mnu = GlobalF35.Wpf_SetMenuItem("Stampe")

        Mnu.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa Elenco Codici a Barre", AddressOf StampaListaBarCode, "barcode.png"))
        Dim BtnConfigPosizioneEtic = GlobalF35.Wpf_SetMenuItem("Etichette", Nothing, "barcode.png")
        BtnConfigPosizioneEtic.Items.Add(GlobalF35.Wpf_SetMenuItem("Configurazione Formato Etichette", AddressOf GarroNor.ALRINO.Configurazione_Etichette_FromWindow, "iService.png"))
        BtnConfigPosizioneEtic.Items.Add(GlobalF35.Wpf_SetMenuItem(GetLabel_StampaEtichetteArticolo(), AddressOf NewStampaEtic, "barcode.png"))

        Mnu.Items.Add(BtnConfigPosizioneEtic)

        UC_MenuBar.AddMenu(Mnu)
    End Sub

    ''' <summary>
    ''' Runs the same full reload as the automatic load in Loaded.
    ''' </summary>
    Sub RicercaVeloce()
        FGo(False, False)
    End Sub

    ''' <summary>
    ''' Builds one "code;-1;0;" entry per selected row and passes the collection to StampaEtichette.
    ''' If the MA_COD column is missing, the loop stops after the message, but the entries already
    ''' collected are still printed.
    ''' </summary>
    Public Sub NewStampaEtic(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.Wait

        Dim Collec As New Collection
        ' SelectedItems is copied into a list before the loop, because DoEvents lets the interface
        ' run, and the selection could change, while the loop is going.
        For Each DRV As System.Data.DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
            DoEvents()

            Dim COD = ""
            Try
                COD = Conv(DRV("MA_COD"), VariantType.String)
            Catch ex As Exception
                Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
                Exit For
            End Try
            'Poiche 'NewStampaEtic' viene chiamata solo dal Menu Etichette della riga, ho impostato direttamente la riga di default = "-1"
            Collec.Add(Conv(COD, VariantType.String) + ";-1;0;")

        Next
        Dim [MyClass] As New Maga
        [MyClass].StampaEtichette("", Collec)
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Collects "code;description;barcode;" for each selected row that has a barcode and hands the
    ''' list to the Maga built from the first entry's code. Rows without a barcode are skipped. A
    ''' missing column aborts the whole method before anything is printed.
    ''' </summary>
    Public Sub StampaListaBarCode(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim Collec As New Collection
        ClearCollection(Collec)
        Dim SEL As String = ""


        For Each DRV As System.Data.DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
            DoEvents()

            Try
                Dim MA_COD As String = Conv(DRV("MA_COD"), VariantType.String)
                Dim MA_DESCRI As String = Conv(DRV("MA_DESCRI"), VariantType.String)
                ' Semicolons are removed because they separate the fields of each entry; one left
                ' in the text would shift the barcode into the wrong field.
                MA_DESCRI = MA_DESCRI.Replace(";", "")

                Dim MA_CODBAR As String = Conv(DRV("MA_CODBAR"), VariantType.String)
                MA_CODBAR = MA_CODBAR.Replace(";", "")

                If Conv(MA_CODBAR, VariantType.String) <> "" Then
                    SEL = ""
                    SEL = SEL + Conv(MA_COD, VariantType.String) + ";"
                    SEL = SEL + Conv(MA_DESCRI, VariantType.String) + ";"
                    SEL = SEL + Conv(MA_CODBAR, VariantType.String) + ";"
                    Collec.Add(SEL)
                End If

            Catch ex As Exception
                Messaggio(Traduci("Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui") & vbCrLf & Traduci("il codice, la descrizione, il codice a barre"))
                Exit Sub
            End Try

        Next

        If Collec.Count > 0 Then

            SEL = Collec.Item(1)

            ' Takes the first semicolon field of the first entry, for example "A100;Bolt;800123;"
            ' gives "A100".
            Dim MyCod As String = Conv(ClsB_Base.Global.CampoMemoRigaColonna(SEL, 1, 1, ";"), VariantType.String)
            Dim [MyClass] As New Maga(MyCod, True, True)

            'Stampa in directory Bartender
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "Stampa in corso")
            [MyClass].StampaListaBarCode(Collec, False, "")
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "")

        Else

            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe ) con barcode")
        End If

    End Sub

    Public Sub Importa(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GarroNor.ALRINO.FormGestioneToolsImportaDati()
    End Sub

    ''' <summary>
    ''' Runs the checks in order: the premium-version check, a refusal on cloud connections, and a
    ''' notice. Only then does it ask for a file. An empty file name from the dialog cancels the
    ''' export. The export covers every row matching the current filters.
    ''' </summary>
    Public Sub EsportaXML(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not GeaPRM.IsPremiumVersion(False, True, "MAGA11.EsportaXML") Then Exit Sub

        If IsCloudConnection() Then
            Messaggio(Traduci("Questa funzione serve per inviare dati dalle sedi distaccate (periferia) verso il database centrale.") & vbCrLf & Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud)."))
            Exit Sub
        End If

        Messaggio(Traduci("Stanno per essere esportate tutte le righe visualizzate.") & vbCrLf & vbCrLf & _
                  Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).") & vbCrLf & _
                  Traduci("Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli"))

        Dim FILE = GlobForm.SaveDialog(GetPath_Export() & "\MAGA.XML", "Esporta XML", ClsB_Base.Global.GlobalFileType.XML)
        If FILE <> "" Then
            Dim [MyClass] As New Maga
            [MyClass].EsportaXML(FILE, ComponiSELEZ())
        End If
    End Sub

    ''' <summary>
    ''' Only an explicit No cancels. The export then uses the current filter clause, so only the
    ''' articles shown in the list are written.
    ''' </summary>
    Private Sub EsportaMagazVerticale(sender As Object, e As System.EventArgs)
        Dim StrTMP As String = ""

        StrTMP += Traduci("Sta per essere creato il File Articoli per popolare il Magazzino Verticale") + vbCrLf + vbCrLf
        StrTMP += Traduci("Si vuole procedere ?") + vbCrLf

        If GlobalF35.Wpf_MessageBox(StrTMP, Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait
        DoEvents()

        Dim [MyClass] As New Maga
        Dim SEL = ComponiSELEZ()

        [MyClass].ExportMagazVerticale(SEL)

        Me.Cursor = Nothing
    End Sub


    ''' <summary>
    ''' The number typed in the input box chooses the method: 1 current cost, 2 average cost, 3
    ''' LIFO, 4 FIFO. Any other value ends the method without recalculating. The current filter
    ''' clause and the menu bar label are passed on, so progress can be shown there.
    ''' </summary>
    Private Sub RicalcolaValore(sender As Object, e As System.EventArgs)
        Dim StrTMP As String = ""

        StrTMP += Traduci("Verranno rivalorizzati tutti gli articoli visualizzati") + vbCrLf
        StrTMP += Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") + vbCrLf
        StrTMP += Traduci("L'operazione potrebbe durare alcuni minuti") + vbCrLf
        StrTMP += Traduci("Tipo Valorizzazione") + " :" + vbCrLf
        StrTMP += "1 - " + Traduci("Costo Corrente") + vbCrLf
        StrTMP += "2 - " + Traduci("Costo Medio") + vbCrLf
        StrTMP += "3 - " + Traduci("LIFO") + vbCrLf
        StrTMP += "4 - " + Traduci("FIFO") + vbCrLf

        Dim Tipo As Integer = Conv(GlobalF35.Wpf_InputBox(StrTMP, Traduci("Tipo Valorizzazione"), "1"), VariantType.Integer)

        If Tipo >= 1 And Tipo <= 4 Then

            Me.Cursor = Cursors.Wait

            Dim [MyClass] As New Maga
            Dim SEL = ComponiSELEZ()

            [MyClass].RicalcolaValoriArticoli(SEL, Tipo, UC_MenuBar.LabelEstr)

            Me.Cursor = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Needs a first confirmation, both codes (an empty entry cancels) and a final confirmation
    ''' naming the two codes. Only then does it pass the current filter clause and the codes to
    ''' Maga.SostituisciComponente.
    ''' </summary>
    Private Sub SostituisciComponente(sender As Object, e As System.EventArgs)
        Dim StrTMP As String = ""

        StrTMP += Traduci("Sarà sostituito un codice componente con un altro codice componente sulle distinte base di TUTTI gli articoli.") + vbCrLf
        StrTMP += Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") + vbCrLf
        StrTMP += Traduci("L'operazione potrebbe durare alcuni minuti") + vbCrLf
        StrTMP += Traduci("Si vuole procedere ?") + vbCrLf

        If GlobalF35.Wpf_MessageBox(StrTMP, Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        Dim old_cod As String = ""
        Dim new_cod As String = ""

        StrTMP = ""
        StrTMP += Traduci("Codice Vecchio Componente.")
        old_cod = GlobalF35.Wpf_InputBox(StrTMP, "Sostituzione Componente", "")

        If old_cod = "" Then Exit Sub

        StrTMP = ""
        StrTMP += Traduci("Codice Nuovo Componente.")
        new_cod = GlobalF35.Wpf_InputBox(StrTMP, "Sostituzione Componente", "")

        If new_cod = "" Then Exit Sub

        StrTMP = Traduci("Sostituire " + old_cod + " con " + new_cod + " ?")
        If GlobalF35.Wpf_MessageBox(StrTMP, Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.Yes Then
        Else
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait

        Dim [MyClass] As New Maga
        Dim SEL = ComponiSELEZ()

        [MyClass].SostituisciComponente(SEL, old_cod, new_cod)

        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' When the family changes, the category combo is refilled for that family and its previous
    ''' text is put back. If the selected value has no text, the error is swallowed and an empty
    ''' family code is passed.
    ''' </summary>
    Private Sub ComboFamiglia_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        Dim COD_Cat As String = Conv(ComboCategoria.Text, VariantType.String)

        Dim COD As String = ""

        Try
            COD = Conv(ComboFamiglia.SelectedValue.text, VariantType.String)
        Catch ex As Exception

        End Try

        Gea.SetComboBox_Categoria(ComboCategoria, COD)
        ComboCategoria.Text = COD_Cat
    End Sub


    Private Sub txtDaCod_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        Dim testo As String = txtDaCod.Text
    End Sub

    ''' <summary>
    ''' Ticking the stock box clears both sub-options, so the stock count starts from all warehouses
    ''' and all variants until the user narrows it.
    ''' </summary>
    Private Sub CheckBoxGiac_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxGiac.Checked
        CheckBoxGiac_Finito.IsChecked = False
        CheckBoxGiac_MAGAZ.IsChecked = False
    End Sub

End Class
