' A WPF window that lists the rows of one database table in a grid and lets the user open, add,
' import and export rows through a linked DBClass object. The caller passes the description, table
' name and DBClass through SetWindows before the window loads. On Loaded the window sets its
' title, connects the menu bar and list events to its own handlers, builds the Import/Export menu
' and fills the grid through Fgo. Editing a row, adding one or importing XML each ends with a call
' to Fgo that reloads only the data set.
Imports ClsB_BaseUC
Imports ClsB_Base
Imports ClsB_Base.Global
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input


''' <summary>
''' Logica di interazione per TABE_GenericTable.xaml
''' </summary>
Partial Public Class TableEditorWindow
    Dim TableDescription As String = ""
    Dim TableName As String = ""
    ''' <summary>
    ''' Every grid, edit, import and export operation goes through this object. Only Importa and
    ''' EsportaXML check it for Nothing before using it.
    ''' </summary>
    Dim DbClassLnk As ClsB_Base.DBClass = Nothing
    Dim XMLFile As String = ""
    Dim ListFields() As ClsB_Base.FieldDataGrid = Nothing
    Dim TypeSave As String = ""

    Public DataAdapter As Object
    Dim DBR As DBMaster
    Dim NTab As Integer = 0

    Sub New()

        ' La chiamata è richiesta dalla finestra Progettazione.
        InitializeComponent()

        'Valori di default
        UC_MenuBar.Loading_HideControls()


    End Sub

    ''' <summary>
    ''' Only stores the values. It must run before the window's Loaded event, because the title and
    ''' the first grid load read these fields.
    ''' </summary>
    Public Sub SetWindows(iTableDescription As String,
                          iTableName As String,
                          Optional iDbClassLnk As ClsB_Base.DBClass = Nothing,
                          Optional iXMLFile As String = "",
                          Optional iListFields() As ClsB_Base.FieldDataGrid = Nothing,
                          Optional iTypeSave As String = "")

        Me.TableDescription = iTableDescription
        Me.TableName = iTableName
        Me.DbClassLnk = iDbClassLnk
        Me.XMLFile = iXMLFile
        Me.ListFields = iListFields
        Me.TypeSave = iTypeSave
    End Sub
    Public Sub CreaBarraMenu()
        'ADDMenu
        Dim ITMenuEx As MenuItem
        Dim FreeBar As Boolean = True

        ' Builds one "Importa/Esporta" submenu with the import item, a separator and the XML
        ' export item, then adds it to the shared menu bar.
        ITMenuEx = Wpf_SetMenuItem("Importa/Esporta")
        ITMenuEx.Items.Add(Wpf_SetMenuItem("Importa Tabella", AddressOf Importa, "Import.png"))
        ITMenuEx.Items.Add(New Separator)
        ITMenuEx.Items.Add(Wpf_SetMenuItem("Esporta XML", AddressOf EsportaXML, "ExpXML.png"))
        UC_MenuBar.AddMenu(ITMenuEx)

    End Sub

    Public Sub Importa(Sender As Object, e As System.EventArgs)

        If DbClassLnk Is Nothing Then
            Messaggio("Operazione non consentita")
            Exit Sub
        End If

        'Scarica tabella comune produttore


        Dim NomeFile As String = Conv(TableName) + ".XML"
        Dim vFileScelto As String
        Dim VMessage As String
        'SCARICA TABELLA DALLA SOFTWARE HOUSE
        Try
            Dim vFileTo As String = ""
            Dim vFileFrom As String = VENDOR_SITE + "/" + NomeFile
            ' A size above zero is treated as proof that the vendor has published a copy of this
            ' table, so the download is offered only in that case.
            Dim FileSize As Long = WebDownloadFile_GetDownloadSize(vFileFrom)
            If FileSize > 0 Then
                VMessage = Traduci("Il produttore ha reso disponibile una tabella comune ed è possibile scaricarla") + vbCrLf
                VMessage += Traduci("Si vuole procedere ?") + vbCrLf
                ' The second button (No) is the default. Answering No skips the download, and the
                ' import steps below still run.
                If Wpf_MessageBox(VMessage, Traduci("Conferma"), Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Else
                    ' The file is saved in the export folder under the same name that the open
                    ' dialog proposes below, so a fresh download is preselected.
                    vFileTo = GetPath_Export() + "\" + NomeFile
                    If WebDownloadFile(vFileFrom, vFileTo, "Download tabella ...") Then
                    Else
                        Messaggio(Traduci("Non è stato possibile scaricare") & " " & vFileFrom & vbCrLf & Traduci("Contattare l'assistenza") & " " & VENDOR_EMAIL)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        ' The dialog that follows runs whether or not the download step succeeded, because the
        ' Catch above is empty.
        VMessage = "Sta per essere importata la tabella" & vbCrLf
        VMessage += Traduci("Le righe presenti sulla tabella attuale potrebbero essere ricoperte") & vbCrLf
        VMessage += Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf
        Messaggio(VMessage)
        vFileScelto = OpenDialog(GetPath_Export() + "\" + NomeFile,
                                 "Importa XML",
                                 GlobalFileType.XML)
        If vFileScelto <> "" Then
            Me.Cursor = Cursors.Wait
            UC_MenuBar.LabelEstr.Visibility = Visibility.Visible
            ' The wait cursor and the label stay up for the whole import. The third argument is
            ' True, as in the export call.
            DbClassLnk.ImportaXML(vFileScelto, UC_MenuBar.LabelEstr, True)
            UC_MenuBar.LabelEstr.Visibility = Visibility.Hidden
            Me.Cursor = Nothing
            ' Reloads only the data set so the grid shows the imported rows.
            Fgo(False, True)
        End If
    End Sub

    Public Sub EsportaXML(Sender As Object, e As System.EventArgs)

        If DbClassLnk Is Nothing Then
            Messaggio("Operazione non consentita")
            Exit Sub
        End If

        Messaggio(Traduci("Stanno per essere esportate tutte le righe visualizzate.") & vbCrLf & vbCrLf &
                  Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService.") & vbCrLf &
                  Traduci("Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli"))
        ' The file name proposed is the table name with an .XML extension in the export folder. An
        ' empty result means the user cancelled.
        Dim FileNameScelto As String = SaveDialog(GetPath_Export() + "\" + Conv(TableName) + ".XML",
                                                   "Esporta XML",
                                                   GlobalFileType.XML)
        If FileNameScelto <> "" Then
            DbClassLnk.EsportaXML(FileNameScelto, "", True)
        End If


    End Sub

    Public Sub DisableClose()
        UC_MenuBar.DisableClose = True
        ' WindowStyle.None removes the title bar and its close button, together with the menu
        ' bar's own close option.
        Me.WindowStyle = Windows.WindowStyle.None
    End Sub
    Private Sub TABE02_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim vTitle As String = Conv(TableDescription)
        ' Falls back to a fixed title when no description was given.
        If vTitle = "" Then vTitle = "Gestione Tabella"
        GlobalF35.SetWindow(Me, vTitle, True)
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager)

        AddHandler UC_MenuBar.FGo, AddressOf Fgo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord

        AddHandler UC_ListWiew_Table.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler UC_ListWiew_Table.Selection_Click, AddressOf LV_SelectionChanged

        CreaBarraMenu()

        'Adatto la dimensione della finestra allo schermo
        If Me.Width > APPLICATION_SCREEN_WIDTH Then Me.Width = APPLICATION_SCREEN_WIDTH

        ' GESTIONE ###############################################################################################
        Fgo(False)

    End Sub

    Public Sub FNewRecord()


        ' Nothing asks the edit window for a new record. The grid is reloaded only when the call
        ' returns True.
        If DbClassLnk.WindowGestione_Esegui(Nothing) Then
            Fgo(False, True)
        End If


    End Sub
    Public Sub FOpenRecord()
        ' SelectedIndex is -1 when no row is selected, so the user is asked to pick one.
        If UC_ListWiew_Table.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = UC_ListWiew_Table.ListView1.SelectedItem
            LV_SelectionChanged(DRV)
        Else
            Wpf_MessageBox("Selezionare la riga da gestire")
        End If
    End Sub

    Public Sub LV_SelectionChanged(DRV As DataRowView)

        ' Opens the edit window on the clicked row and refreshes the grid only when it reports
        ' True.
        If DbClassLnk.WindowGestione_Esegui(DRV.Row) Then
            Fgo(False, True)
        End If

    End Sub

    ''' <summary>
    ''' Registered on Loaded so the list has a handler. A row-number click does nothing, and records
    ''' open through LV_SelectionChanged.
    ''' </summary>
    Public Sub LV_Selection_Click_NRiga(NRiga As Integer)
        'Do nothing
    End Sub

    Public Sub Fgo(Optional LoadCollectionManager As Boolean = True,
                   Optional ReloadDataSetOnly As Boolean = False)

        ' The always-true filter is used when no grid order is configured. With an order set, the
        ' string becomes only an ORDER BY clause, for example "ORDER BY Code".
        Dim SQLWhere As String = "WHERE 0 = 0"
        If DbClassLnk.WindowGestione_OrderByGriglia <> "" Then SQLWhere = "ORDER BY " & DbClassLnk.WindowGestione_OrderByGriglia


        ' True refreshes only the rows and is used after edits and imports. False runs the full
        ' grid load, which Loaded does with LoadCollectionManager set to False.
        If ReloadDataSetOnly Then
            DbClassLnk.LoadGridWpf_ReloadDataSet(UC_ListWiew_Table, SQLWhere, DbClassLnk.WindowGestione_SoloCampiInGriglia)
        Else
            DbClassLnk.LoadGridWpf(UC_ListWiew_Table, SQLWhere, DbClassLnk.WindowGestione_SoloCampiInGriglia, LoadCollectionManager)
        End If


    End Sub

End Class
