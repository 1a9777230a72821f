' Drives a customer card window where the user picks a customer, optionally one of its alternate
' sites, a date range, an article, a serial and the document types to show. The Go action fills a
' list of that customer's documents and activities and a tree of its installed equipment. Choosing
' a customer code runs CodDestChanged, which fills ComboDest. GetCodSedeOp later reads the chosen
' site back, so both the list built by FGo and the tree query in CaricaTreeView are narrowed to
' that site. Selecting a list row or a tree node opens a matching editor window, and each editor
' that closes with a true DialogResult calls FGo again to rebuild list and tree.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base.Global
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC


Partial Public Class CustomerCard

    Private SoloCampi() As String = {"CRM_CODCLI",
                                              "AN_ANAG.AN_RAGSOC",
                                              "CRM_DATAORA_IN",
                                              "CRM_DATAORA_FIN",
                                              "CRM_DIPENDENTE",
                                              "CRM_NOMECONTATTO",
                                              "CRM_NOTE_PRE",
                                              "CRM_NOTE_POST"}
    ''' <summary>
    ''' Gates CodDestChanged: while True, each customer change rebuilds the alternate-site combo.
    ''' </summary>
    Dim _GestioneIndAlt As Boolean = True
    ''' <summary>
    ''' Alternate addresses of the customer last read by CodDestChanged. IndAlt holds the address
    ''' data of the entry being formatted inside its loop.
    ''' </summary>
    Dim ElencoIndAlt As Collection
    Dim IndAlt As Global_DatiAnag

    Public Sub New()
        InitializeComponent()
        ' PanelSel is shown again only at the very end of the Loaded handler, after its controls
        ' have their defaults and event handlers.
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
        PanelAttrezzatura.Visibility = Windows.Visibility.Hidden
    End Sub

    '*** Form
    'Inizializzazione
    Private Sub CRM00_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        GlobalF35.SetWindow(Me, "Scheda Clienti", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        'BARRA MENU
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' The menu bar's Go action calls FGo with its default arguments, reloading both the list
        ' and the equipment tree.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        'LISTVIEW
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click
        'LINKTABLES
        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        ' Every change of customer code refreshes the alternate-site combo through CodDestChanged,
        ' before any Go.
        AddHandler LinkTableCliFor.CodChanged, AddressOf CodDestChanged
        ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)
        'SEL:Date
        DateTimeDaData.DateValue = Conv(Now.AddDays(-120), VariantType.Date, "")
        If Month(Now) > 4 Then DateTimeDaData.DateValue = Conv("01/01/" & Year(Now), VariantType.Date, "")
        ' The end date is ten days ahead, so items dated shortly after today still fall inside the
        ' range.
        DateTimeAData.DateValue = Conv(Now.AddDays(10), VariantType.Date, "")

        'Checklist
        CheckOrdini.IsChecked = True
        CheckDDT.IsChecked = True
        CheckFatture.IsChecked = True
        CheckContAssist.IsChecked = True
        CheckContatti.IsChecked = True
        CheckChiamate.IsChecked = True
        CheckDifetti.IsChecked = True
        CheckRiparazioni.IsChecked = True

        'TreeView
        TreeView_Equipment.Style = Application.Current.Resources("SimpleTreeStyle")
        ' The hint tooltip is added only when the global tooltip setting is on, and its text
        ' passes through the translator.
        If GetGBL_MSG_TOOLTIP_SHOW() Then PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.Corrente, True, True, False)


        LabelElenco.FontWeight = FontWeights.Bold
        PanelAttrezzatura.Visibility = Windows.Visibility.Hidden
        ' The list stays hidden until FGo has filled it for an existing customer.
        UC_ListWiew.Visibility = Windows.Visibility.Hidden

        CreaBarraMenu()
        PanelSel.Visibility = Windows.Visibility.Visible
    End Sub

    Sub CreaBarraMenu()
        ' The Funzioni menu, with its single new-ticket entry, is added only when the permission
        ' check for this window's name passes. Otherwise the menu bar has no extra menu.
        If Form.IsFormPermit(Name, "", FormPermit_Verify.PermitionType) Then
            Dim MenuItem_Funzioni As Controls.MenuItem
            MenuItem_Funzioni = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
            MenuItem_Funzioni.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea Nuovo Ticket Chiamata", AddressOf NewChiamata, "save.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            UC_MenuBar.AddMenu(MenuItem_Funzioni)
        End If
    End Sub

    '*** LISTVIEW
    ' SELEZIONE RECORD
    Public Sub LV_Selection_Click(DRV As DataRowView)
        ' Row selection from the list control goes straight to SelezionaRiga, which decides which
        ' editor to open.
        SelezionaRiga(DRV)
    End Sub

    '*** CONTENT
    ' AGGIORNA CONTENT
    Public Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        Dim CodCli As String = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        ' Go needs a customer code. With an empty code only a message is shown, and neither list
        ' nor tree changes.
        If Conv(CodCli, VariantType.String, "") = "" Then Messaggio("Inserire il Codice Cliente", "", True, False, False) : Exit Sub
        Dim Anagx As Anag = New Anag(CodCli, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        ' A code that does not match an existing customer record shows a message and leaves the
        ' previous list and tree in place.
        If Anagx.Exist Then
            Cursor = Cursors.Wait
            ' The list is filled by the customer object. It gets the site from GetCodSedeOp (empty
            ' when none is chosen), the date range, article code and serial filters, and one flag
            ' per document type, with orders, DDTs and invoices also taking a detail flag.
            Anagx.UCWPF_SLV_SchedaCliente(UC_ListWiew,
                                         Nothing,
                                         GetCodSedeOp, DateTimeDaData.DateValue, DateTimeAData.DateValue,
                                         LinkTableCodArt.TxtCod.Text,
                                         TxtMatricola.Text,
                                         CheckOrdini.IsChecked, CheckOrdiniDtl.IsChecked,
                                         CheckDDT.IsChecked, CheckDDTDtl.IsChecked,
                                         CheckFatture.IsChecked, CheckFattureDtl.IsChecked,
                                         CheckContAssist.IsChecked, CheckContatti.IsChecked, CheckChiamate.IsChecked, CheckDifetti.IsChecked, CheckRiparazioni.IsChecked)
            ' The equipment tree is rebuilt with the same customer code and the same site filter
            ' used for the list.
            CaricaTreeView(Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, ""))
            Cursor = Nothing
            UC_ListWiew.Visibility = Windows.Visibility.Visible
        Else
            Messaggio("Nessuna registrazione trovata", "", True, False, False)
        End If
    End Sub


    '*** LINEA SELEZIONATA
    Private Sub SelezionaRiga(DRV As DataRowView)
        Dim TagRiga As String = ""
        Dim PrimaryKey As String = ""
        Try
            ' The row's PrimaryKey value packs a two-letter type tag before the key. For example,
            ' "OR12345" gives the tag "OR" and the key "12345", which is converted to Long for the
            ' order editor.
            TagRiga = Conv(DRV("PrimaryKey"), VariantType.String, "")
            PrimaryKey = Mid(TagRiga, 3)
            TagRiga = Mid(TagRiga, 1, 2)
        Catch ex As Exception
            ' This path is taken when the row or its PrimaryKey column can't be read, for example
            ' when no row is passed.
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
            Exit Sub
        End Try
        ' An unknown tag matches no case, so nothing opens.
        Select Case TagRiga
            Case "OR" 'ORDINE
                If PrimaryKey <> "" Then ALRINO.FormGestioneOrdiniCliente(Conv(PrimaryKey, VariantType.Long, ""), "A")
            Case "IN" 'INTERVENTO
                If PrimaryKey <> "" Then ALRINO.FormGestioneInterventi(Conv(PrimaryKey, VariantType.Long, ""))
            Case "DT" 'DDT
                If PrimaryKey <> "" Then ALRINO.FormGestioneDDTCliente(Conv(PrimaryKey, VariantType.Long, ""))
            Case "FA" 'FATTURE
                If PrimaryKey <> "" Then ALRINO.FormGestioneFattureCliente(Conv(PrimaryKey, VariantType.Long, ""))
            Case "AS" 'DDT
                If PrimaryKey <> "" Then StartFormFromAssembly("MelviRo.DLL", "DDT06", "")
            Case "CN" ' CONTATTO
                Dim Chiave As CRM_Contatti_Chiave, Form As ContactWindow
                ' For contacts the key part is a semicolon-separated record: customer, contact
                ' name, date, time. Each field is read as column 1..4 of the first line.
                Chiave.CliFor = CampoMemoRigaColonna(PrimaryKey, 1, 1, ";")
                Chiave.NomeContatto = CampoMemoRigaColonna(PrimaryKey, 1, 2, ";")
                Chiave.Data = Conv(CampoMemoRigaColonna(PrimaryKey, 1, 3, ";"), VariantType.Date, "")
                Chiave.Ora = CampoMemoRigaColonna(PrimaryKey, 1, 4, ";")
                Form = New ContactWindow(Chiave, False)
                Form.Owner = Me
                Form.ShowDialog()
                ' A true DialogResult means the editor saved something, so the list and tree are
                ' reloaded. A false or empty result leaves them unchanged.
                If Form.DialogResult Then FGo(False)

            Case "CH" ' CHIAMATA
                Dim Chiave As CRM_Assistenze_Chiave, Form As ServiceTicketWindow
                Chiave.CliFor = CampoMemoRigaColonna(PrimaryKey, 1, 1, ";")
                ' Service calls are keyed by customer plus start date-time, taken from the first
                ' two semicolon fields of the key part.
                Chiave.DataOraIn = Conv(CampoMemoRigaColonna(PrimaryKey, 1, 2, ";"), VariantType.Date, "")
                Form = New ServiceTicketWindow(Chiave, False)
                Form.Owner = Me
                Form.ShowDialog()
                If Form.DialogResult Then FGo(False)
            Case "DP" ' DIFETTI
                ' The defect editor receives only the first semicolon field of the key part.
                Dim Mode = CampoMemoRigaColonna(PrimaryKey, 1, 1, ";")
                Dim Form As DefectManagementWindow = New DefectManagementWindow(Mode, False)
                Form.Owner = Me
                Form.ShowDialog()
                If Form.DialogResult Then FGo(False)
            Case "RP" ' ORE DI LAVORO
                Dim Chiave As CRM_Lavorazioni_Chiave, Form As RepairTicketWindow
                Chiave.CliFor = CampoMemoRigaColonna(PrimaryKey, 1, 1, ";")
                ' Repair records use the same customer plus start date-time layout as service
                ' calls.
                Chiave.DataOraIn = Conv(CampoMemoRigaColonna(PrimaryKey, 1, 2, ";"), VariantType.Date, "")
                Form = New RepairTicketWindow(Chiave, False)
                Form.Owner = Me
                Form.ShowDialog()
                If Form.DialogResult Then FGo(False)
        End Select
    End Sub


    ' --------------------- LISTVIEW -------------------------

    '*** AGGIUNGI RECORD
    Private Sub NewChiamata(sender As Object, e As RoutedEventArgs)
        ' INSERISCO

        Dim PK As CRM_Assistenze_Chiave = Nothing
        ' The key starts from its default values, and then only the customer is set, so the ticket
        ' window opens in insert mode for the customer shown in the link table.
        PK = PK.GetKeyDefaultValue
        PK.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        Dim FormX As ServiceTicketWindow
        FormX = New ServiceTicketWindow(PK, True)
        FormX.Owner = Me
        FormX.ShowDialog()
        ' After a saved insert FGo is called with ReloadDataSetOnly set to True.
        If FormX.DialogResult Then FGo(False, True)

    End Sub

    Sub GestioneRecord(PK As CRM_Equipment_Chiave, IsInsert As Boolean)
        ' INSERISCO
        If IsInsert Then PK.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        Dim FormX As EquipmentWindow
        FormX = New EquipmentWindow(PK, IsInsert)
        FormX.Owner = Me
        FormX.ShowDialog()
        ' A saved equipment record triggers a reload, so the tree shows the new or changed node.
        If FormX.DialogResult Then FGo(False, True)

    End Sub


    ' --------------------------- PANEL ---------------------------


    Function GetCodSedeOp() As String
        Dim Results As String = ""
        Try
            ' Index 0 is the blank entry added by CodDestChanged, so choosing it, or having
            ' nothing selected, yields an empty site code.
            If ComboDest.SelectedIndex > 0 Then
                Results = ComboDest.SelectedItem
                ' Combo entries start with the site code fixed to three characters followed by " :
                ' ". For example, "001 : ..." gives "001".
                Results = Mid(Results, 1, 3)
            End If
        Catch ex As Exception

        End Try
        ' Any failure reading the combo is swallowed and an empty string is returned, which means
        ' no site filter.
        Return Results
    End Function

    Sub CaricaTreeView(CodCli As String)
        'reset tree
        PanelAttrezzatura.Visibility = Windows.Visibility.Visible
        ' The panel is shown and the old nodes are cleared before the code check, so an empty code
        ' leaves a visible but empty tree.
        TreeView_Equipment.Items.Clear()
        If Conv(CodCli, VariantType.String, "") = "" Then Exit Sub
        '
        Dim CodSedeOp As String = GetCodSedeOp()
        ' Creo collezione menu
        Dim MyTMP As String
        ' Root labels collected while reading rows. Their children are added later from the
        ' in-memory table.
        Dim ElencoPadri As New Collection
        ClearCollection(ElencoPadri)
        ' Creo Datatable
        Dim Table1x As New DataTable("Tabella")
        Try
            ' Creo Datatable
            Dim colName As DataColumn
            ' The in-memory table keeps every equipment row so child nodes can be found without
            ' further queries. A failure building it leaves the tree empty.
            colName = New DataColumn("MATRICOLA")
            colName.DataType = System.Type.GetType("System.String")
            Table1x.Columns.Add(colName)

            colName = New DataColumn("MATRICOLA_PADRE")
            colName.DataType = System.Type.GetType("System.String")
            Table1x.Columns.Add(colName)

            colName = New DataColumn("CODART")
            colName.DataType = System.Type.GetType("System.String")
            Table1x.Columns.Add(colName)

            colName = New DataColumn("DESCRART")
            colName.DataType = System.Type.GetType("System.String")
            Table1x.Columns.Add(colName)

        Catch ex As Exception
            Exit Sub
        End Try

        ' LEGGO
        Dim SQLExp As String

        SQLExp = ""
        SQLExp = "SELECT CRM_EQUIPMENT.*, MA_DESCRI " &
                 "FROM CRM_EQUIPMENT " &
                 "LEFT JOIN MA_ANAG ON MA_ANAG.MA_COD = CRM_EQUIPMENT.CRM_CODART "
        ' Customer and optional site values are passed through CSQL as string literals. With no
        ' site chosen, all of the customer's equipment is read.
        SQLExp = SQLExp & " WHERE CRM_CODCLI = " & CSQL(CodCli, ConvSQL.Stringa, False)
        If Conv(CodSedeOp, VariantType.String, "") <> "" Then SQLExp = SQLExp & " AND CRM_CODSEDEOP = " & CSQL(CodSedeOp, ConvSQL.Stringa, False)
        ' Rows come in installation-date order, so root nodes appear in that order in the tree.
        SQLExp = SQLExp & " ORDER BY CRM_DATA_INST"

        Dim IndexRow As Long = 0
        Dim Reader As New DBReader(Nothing, Nothing, SQLExp, False, Nothing, True)
        While Reader.Read
            Dim Codart As String = Conv(Reader.FieldValue("CRM_CODART"), VariantType.String, "")
            Dim DescrArt As String = Conv(Reader.FieldValue("MA_DESCRI"), VariantType.String, "")
            Dim Matricola As String = Conv(Reader.FieldValue("CRM_MATRICOLA"), VariantType.String, "")
            Dim MatricolaPa As String = Conv(Reader.FieldValue("CRM_MATRICOLA_PADRE"), VariantType.String, "")
            ' A row that names itself as parent is stored with an empty parent, which makes it a
            ' root. Otherwise the child search would find it as its own child.
            If MatricolaPa = Matricola Then MatricolaPa = ""
            Dim dr As DataRow = Table1x.NewRow
            dr.Item("CODART") = Conv(Codart, VariantType.String, "")
            dr.Item("DESCRART") = Conv(DescrArt, VariantType.String, "")
            dr.Item("MATRICOLA") = Conv(Matricola, VariantType.String, "")
            dr.Item("MATRICOLA_PADRE") = Conv(MatricolaPa, VariantType.String, "")
            Table1x.Rows.Add(dr)
            If MatricolaPa = "" Or MatricolaPa = Matricola Then
                ' The root label has the form "Description (Code) (Matr.:Serial)", with the code
                ' part left out when empty. RicavaMatricola later depends on the serial being
                ' last.
                MyTMP = DescrArt
                If Conv(Codart, VariantType.String, "") <> "" Then MyTMP = MyTMP & " (" & Codart & ")"
                MyTMP = MyTMP & " (Matr.:" & Matricola & ")"
                ElencoPadri.Add(MyTMP)
            End If
        End While
        Reader.Close()
        Reader = Nothing
        'Devo Verifica i padri principali
        For Each MyTMP In ElencoPadri
            CaricaTreeView_AggiungiPadre(MyTMP, Table1x)
        Next
        ' A translated "Nuovo" node is always added last. Its label has no serial, so it gets no
        ' children, and ClickTree recognises it by its header text.
        CaricaTreeView_AggiungiPadre(Traduci("Nuovo", GlobalLanguage.Corrente, True, True, False), Table1x)
    End Sub

    Sub CaricaTreeView_AggiungiPadre(LabelMenu As String, Table1 As DataTable)
        '*** GESTIONE PADRE
        Dim ItemPadre As New Controls.TreeViewItem, StackPanel1 As New Controls.StackPanel
        StackPanel1.Orientation = Controls.Orientation.Horizontal
        StackPanel1.Margin = New Thickness(2, 0, 0, 0)
        AddHandler StackPanel1.MouseEnter, AddressOf MouseEnter_TreeViewItem
        AddHandler StackPanel1.MouseLeave, AddressOf MouseLeave_TreeViewItem

        AddHandler StackPanel1.KeyDown, AddressOf PreClickTree
        AddHandler StackPanel1.MouseLeftButtonUp, AddressOf ClickTree

        '      PRIMA ICONA 
        Dim ImageFullPath As String = APPLICATION_PATH & "\NONUSATO.png"
        ' The icon is added only when the file exists and the image loads.
        If ClsB_Base.IO.IOExist(ImageFullPath) Then
            Dim Image1 = GlobalF35.Wpf_CreaImagine(ImageFullPath, 32, 32)
            If Image1 IsNot Nothing Then
                StackPanel1.Children.Add(Image1)
            End If
        End If

        '      SECONDA LABEL
        Dim LabelMenuX As New TextBlock
        LabelMenuX.TextWrapping = TextWrapping.Wrap
        LabelMenuX.Margin = New Thickness(10, 8, 10, 8)
        LabelMenuX.Text = LabelMenu
        StackPanel1.Children.Add(LabelMenuX)

        '      ASSEGNO DESIGN E AGGIUNGO
        ItemPadre.Header = LabelMenu
        ItemPadre.IsExpanded = True
        ItemPadre.Style = Application.Current.Resources("SimpleTreeItemStyle")
        ItemPadre.FontWeight = FontWeights.Bold
        AddHandler ItemPadre.KeyDown, AddressOf PreClickTree
        AddHandler ItemPadre.MouseLeftButtonUp, AddressOf ClickTree
        AddHandler ItemPadre.MouseEnter, AddressOf MouseEnter_TreeViewItem
        AddHandler ItemPadre.MouseLeave, AddressOf MouseLeave_TreeViewItem
        '*** PADRE AGGIUNGI CHILD
        ItemPadre = CaricaTreeView_AggiungiNodi(ItemPadre, LabelMenu, Table1)

        If ItemPadre IsNot Nothing Then TreeView_Equipment.Items.Add(ItemPadre)
    End Sub

    Private Sub MouseEnter_TreeViewItem(sender As Object, e As System.Windows.RoutedEventArgs)
        GlobalF35.Wpf_MouseEnter_TreeViewItem(sender, Nothing)
    End Sub
    Private Sub MouseLeave_TreeViewItem(sender As Object, e As System.Windows.RoutedEventArgs)
        GlobalF35.Wpf_MouseLeave_TreeViewItem(sender)
    End Sub

    '       RICAVO MATRICOLA NUMERICA
    Function RicavaMatricola(LabelMenu As String) As String
        Dim MyMatr As String = "", MyIn As Integer
        ' Worked example: for "Pump (P1) (Matr.:123)" the marker is found, the text after its 8
        ' characters is "123)", and dropping the last character gives "123". A label without the
        ' marker gives "".
        MyIn = InStr(LabelMenu, " (Matr.:")
        If MyIn = 0 Then Return ""
        MyMatr = Mid(LabelMenu, MyIn + 8)
        MyMatr = Mid(MyMatr, 1, Len(MyMatr) - 1)
        Return MyMatr
    End Function

    Function CaricaTreeView_AggiungiNodi(TV1 As System.Windows.Controls.TreeViewItem, LabelMenu As String, Table1 As DataTable) As System.Windows.Controls.TreeViewItem
        Dim Results As System.Windows.Controls.TreeViewItem = TV1

        ' RIDOTTA
        Dim MyMatr As String = RicavaMatricola(LabelMenu)
        ' Labels without a serial, such as the "Nuovo" node, return the node unchanged with no
        ' children.
        If MyMatr = "" Then Return Results

        Dim ElencoFigli As New Collection, MyTMP As String
        ClearCollection(ElencoFigli)

        '*** CORPO FUNZIONE
        For Each Dr As DataRow In Table1.Rows
            ' A row is a child when its parent serial exactly equals this node's serial. Rows
            ' whose parent equals their own serial are skipped by the next check.
            If Conv(Dr.Item("MATRICOLA_PADRE"), VariantType.String, "") = Conv(MyMatr, VariantType.String, "") Then
                Dim CodArt As String = Conv(Dr.Item("CODART"), VariantType.String, "")
                Dim DescrArt As String = Conv(Dr.Item("DESCRART"), VariantType.String, "")
                Dim Matricola As String = Conv(Dr.Item("MATRICOLA"), VariantType.String, "")
                If Conv(Dr.Item("MATRICOLA_PADRE"), VariantType.String, "") <> Matricola Then
                    MyTMP = DescrArt
                    If Conv(CodArt, VariantType.String, "") <> "" Then MyTMP = MyTMP & " (" & CodArt & ")"
                    MyTMP = MyTMP & " (Matr.:" & Matricola & ")"
                    ElencoFigli.Add(MyTMP)
                End If
            End If
        Next
        ' Labels are gathered first and nodes built afterwards, so each child is made with the
        ' same label format that RicavaMatricola parses.
        If ElencoFigli.Count > 0 Then        '     SE PRESENTI ALTRI FIGLI, IN QUESTO MODO IL CONTROLLO DELLE EQUIPARIEZIE E' SOLO MATRICOLA ALLINEATA CON MATRICOLAPADRE
            Dim childItem As System.Windows.Controls.TreeViewItem
            For Each MyTMP In ElencoFigli
                '*** CREA NODO
                ' RECORD CHE VERRA' AGGIUNTO COME NODO
                childItem = New System.Windows.Controls.TreeViewItem()
                childItem.Header = MyTMP
                ' Each child is expanded by a recursive call with its own label, so the tree depth
                ' follows the chain of parent serials in the table.
                childItem.IsExpanded = True

                '*** RICHIAMO MODULO
                childItem = CaricaTreeView_AggiungiNodi(childItem, MyTMP, Table1)

                '*** AGGIUNGO RECORD AD OGGETTO PADRE
                Results.Items.Add(childItem)
            Next

        End If
        ' The same node object that was passed in is returned, now holding its children.
        Return Results
    End Function

    Private Sub PreClickTree(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' Pressing Enter on a node behaves like a click.
        If e.Key = Key.Enter Then ClickTree(sender, e)
    End Sub
    Private Sub ClickTree(sender As Object, e As System.Windows.RoutedEventArgs)
        '*** APERTURA WINDOW GESTIONE EQUIPMENT
        Try
            ' With nothing selected the cast yields Nothing, the header access throws, and the
            ' empty catch means nothing opens.
            Dim Riga = CType(TreeView_Equipment.SelectedItem, System.Windows.Controls.TreeViewItem)
            ' The translated "Nuovo" header means insert: a default key with only the customer
            ' set.
            If Conv(Riga.Header, VariantType.String, "") = Traduci("Nuovo", GlobalLanguage.Corrente, True, True, False) Then
                ' INSERISCO NUOVA RIGA IN EQUIPMENT
                Dim PK As CRM_Equipment_Chiave = Nothing
                PK = PK.GetKeyDefaultValue
                PK.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
                GestioneRecord(PK, True)
            Else
                ' Any other node means edit, keyed by customer plus the serial parsed from the
                ' header.
                Dim Matricola As String = RicavaMatricola(Conv(Riga.Header, VariantType.String, ""))
                Dim PK As CRM_Equipment_Chiave = Nothing
                PK = PK.GetKeyDefaultValue
                PK.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
                PK.Matricola = Conv(Matricola, VariantType.String, "")
                GestioneRecord(PK, False)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' --------------------- LINKTABLE E DEST -------------------------

    Public Sub CodDestChanged(Cod As String, DR As DataRow)


        ' GESTIONE IND ALT
        If Gea.GBL_MINCAR_ANAG > 0 And Cod.Length < Gea.GBL_MINCAR_ANAG Then Exit Sub
        'Lettura DAtitario Articolo
        Dim CodDest As String = ""
        ' Reached only when no minimum length is configured or the typed code meets it, so partial
        ' codes don't trigger a customer lookup.
        CodDest = Cod
        Try
            If _GestioneIndAlt Then
                ' Label and combo are hidden first and shown again only if the customer has at
                ' least one alternate address.
                LabelDest.Visibility = Windows.Visibility.Hidden
                ComboDest.Visibility = Windows.Visibility.Hidden
                Dim AnagX As New Anag(CodDest, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                ElencoIndAlt = AnagX.IndAlts
                ComboDest.Items.Clear()
                ' A blank first entry lets the user choose "no site". GetCodSedeOp treats index 0
                ' as no filter.
                ComboDest.Items.Add("")
                For I As Integer = 1 To ElencoIndAlt.Count
                    IndAlt = ElencoIndAlt.Item(I).DatiAnag
                    ' Addresses without a site code are left out of the combo. The code is fixed
                    ' to three characters so GetCodSedeOp can take it back with the first three
                    ' characters.
                    If Conv(ElencoIndAlt.Item(I).CodSedeOp, VariantType.String, "") <> "" Then ComboDest.Items.Add(ConvSSFixedLength(ElencoIndAlt.Item(I).CodSedeOp, 3, False) & " : " & IndAlt.RagSoc & " " & IndAlt.Indi & " " & IndAlt.Com & " (" & IndAlt.Prov & ")")
                    ' These run inside the loop, so the controls become visible as soon as any
                    ' address exists, even one with no site code.
                    LabelDest.Visibility = Windows.Visibility.Visible
                    ComboDest.Visibility = Windows.Visibility.Visible
                Next
            End If
        Catch ex As Exception
            ' A failure while reading addresses is only logged. The combo may stay hidden or
            ' partly filled.
            Dim LG = New Log("Errore su Gestione Indirizzi Alternativi", Log.LogType.Errore, "", #1/1/1900#, "")
        End Try
    End Sub

End Class
