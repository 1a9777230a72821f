' Turns a 1-based row position into insert, delete or modify operations on collections, fills WPF
' list views and delimited grid strings from class records or built SELECT statements, copies
' DataRows through the key and field passes to validate or save them, and prepares and runs
' printing. The list and grid loaders share instance fields (LoadGridWpfDetails_DataTable,
' LoadGridWpfDetails_DataRow, the LoadGridViewOnly settings), so the column pass must run before
' the row pass. Stampa_DbClassSetPrinter must come before Stampa_DbClassEseguiStampa: it stores
' the printer object in Stampa_DbClassEseguiStampa_PrinterObject and may set
' Stampa_DbClassEseguiStampa_DontAskIfPreview, and the second method reads both.
Option Explicit On


Imports System.Data.SqlClient
Imports System.Web
Imports itextsharp.text
Imports System.Configuration
Imports System.Data.OleDb
Partial Public Class DBClass



    ''' <summary>
    ''' Builds a new collection from CollOrig and leaves CollOrig unchanged. At the 1-based position
    ''' RigaPos, Insert puts CurrObj before the existing item, Delete leaves that item out, and
    ''' Modify puts CurrObj in its place. Example with A,B,C and RigaPos "2": Insert X gives
    ''' A,X,B,C, Delete gives A,C and Modify X gives A,X,C. A position outside 1..Count gives a
    ''' plain copy. Any exception returns Nothing.
    ''' </summary>
    Public Function LoadListView_RowManagement(ByVal Funct As GlobalManagementFunction, ByVal RigaPos As String, ByRef CollOrig As Collection, ByVal CurrObj As Object) As Collection
        Dim i As Integer
        Dim CollMovDett As Collection
        Dim PosAttuale As Integer
        Dim CurrObjTMPSave As Object
        '
        PosAttuale = Conv(RigaPos, VariantType.Integer, "")
        ' CurrObj is reused below as the For Each variable, so the incoming object has to be saved
        ' first.
        CurrObjTMPSave = CurrObj
        Try
            CollMovDett = New Collection
            '
            ClearCollection(CollMovDett)
            'QUI OCCORRE INSERIRE LA RIGA
            For Each CurrObj In CollOrig

                ' i starts at 0, so the first item counts as 1, which matches the 1-based RigaPos.
                i = i + 1
                If i = PosAttuale Then

                    If Funct = GlobalManagementFunction.Insert Then

                        ' The saved object goes in first and the existing item goes after it, so
                        ' the new row takes the requested position.
                        CollMovDett.Add(CurrObjTMPSave)
                        CollMovDett.Add(CurrObj)
                    ElseIf Funct = GlobalManagementFunction.Delete Then

                    ElseIf Funct = GlobalManagementFunction.Modify Then

                        CollMovDett.Add(CurrObjTMPSave)

                    End If

                Else
                    CollMovDett.Add(CurrObj)
                End If
            Next
            Return CollMovDett
        Catch ex As Exception
            Dim StrDebug As String
            StrDebug = ""
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does the same as LoadListView_RowManagement but also handles a position one or more past the
    ''' end. Example with A,B,C and RigaPos "4": nothing matches in the loop, so the check after it
    ''' appends X and gives A,B,C,X. Any exception returns Nothing.
    ''' </summary>
    Public Function Load_WpfListView_RowManagement(ByVal Funct As GlobalManagementFunction, ByVal RigaPos As String, ByRef CollOrig As Collection, ByVal CurrObj As Object) As Collection
        Dim i As Integer
        Dim CollMovDett As Collection
        Dim PosAttuale As Integer
        Dim CurrObjTMPSave As Object


        ' The flag is set on entry, before any work, so it is True even when the method then
        ' returns Nothing.
        LoadListView_RowManagement_Accesso_Avvenuto = True
        '
        PosAttuale = Conv(RigaPos, VariantType.Integer, "")
        CurrObjTMPSave = CurrObj
        Try
            CollMovDett = New Collection
            '
            ClearCollection(CollMovDett)
            'QUI OCCORRE INSERIRE LA RIGA
            For Each CurrObj In CollOrig

                i = i + 1
                If i = PosAttuale Then

                    If Funct = GlobalManagementFunction.Insert Then

                        CollMovDett.Add(CurrObjTMPSave)
                        CollMovDett.Add(CurrObj)
                    ElseIf Funct = GlobalManagementFunction.Delete Then

                    ElseIf Funct = GlobalManagementFunction.Modify Then

                        CollMovDett.Add(CurrObjTMPSave)

                    End If

                Else
                    CollMovDett.Add(CurrObj)
                End If
            Next

            ' This check does not test Funct, so Delete and Modify also append CurrObj when the
            ' position is past the end.
            If PosAttuale > CollOrig.Count Then
                'aggiunta 
                CollMovDett.Add(CurrObjTMPSave)
            End If

            Return CollMovDett
        Catch ex As Exception
            Dim StrDebug As String
            StrDebug = ""
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Wpf_ListView is typed Object, so ListView1, ReloadDataset, SetControl and
    ''' SortColumn_From_aFieldName are resolved at run time. The method hides the list, remembers
    ''' its selection, and builds a DataTable whose columns and rows come from the
    ''' TrattaDettagliListaCampi passes. It then either reloads only the data or sets up the control
    ''' and its columns, restores a clamped selection and shows the list again.
    ''' </summary>
    Public Sub LoadWPFListView_Details(ByVal Wpf_ListView As Object, ByVal CollList As Collection, ByVal StruttDetails As Object,
                                       ByVal ViewOnly() As String, Optional ByVal ReloadDataSetOnly As Boolean = False, Optional ByVal ModifierKeysListView As String = "",
                                       Optional ByVal OrdinaColonnePerViewOnly As Boolean = False)


        Dim Listview As System.Windows.Controls.ListView

        GBL_WORKING_MONITOR += "  DbClass.LoadWPFListView_Details is starting" & vbCrLf
        Listview = Wpf_ListView.ListView1

        ' The list stays hidden while its data is rebuilt and is made visible again in the last
        ' block.
        Listview.Visibility = Windows.Visibility.Hidden

        Dim SelectedIndex As Integer = 0
        Try
            ' Errors while reading the current selection are ignored, and the index stays 0.
            SelectedIndex = Conv(Listview.SelectedIndex, VariantType.Integer, "")
        Catch ex As Exception

        End Try

        GBL_WORKING_MONITOR += "  DbClass.LoadWPFListView_Details Setting ListView" & vbCrLf
        Me.CurrentWPF_ListView = Wpf_ListView
        Me.CurrentWPF_ListView.AllowSort = False

        ' Passing Nothing clears any field restriction left by an earlier call instead of keeping
        ' it.
        If ViewOnly Is Nothing = False Then

            Me.LoadGridViewOnly = ViewOnly
        Else
            Me.LoadGridViewOnly = Nothing
        End If
        Me.IgnoreLinkTableDetails = False


        GBL_WORKING_MONITOR += "  DbClass.LoadWPFListView_Details Loading DataTable" & vbCrLf
        ' A new table is created on each call. The AddDataColumn pass must define the columns
        ' before any row is created from the table.
        LoadGridWpfDetails_DataTable = New System.Data.DataTable("Table")

        GBL_WORKING_MONITOR += "  DbClass.LoadWPFListView_Details Loading Properties" & vbCrLf
        Me.TrattaDettagliListaCampi(TipoTrattaCampi.LoadGridWpf_AddDataColumn, StruttDetails, "")

        GBL_WORKING_MONITOR += "  DbClass.LoadWPFListView_Details Loading DataRows" & vbCrLf
        Try
            ' StruttDetails is reused as the loop variable. After the loop it holds the last item
            ' of CollList, or the original argument if CollList is empty, and that value is passed
            ' to the AddColumn pass further down.
            For Each StruttDetails In CollList
                ' NewRow gives a row with the table's columns that is not yet attached. The
                ' AddDataRow pass fills it through the shared field, and Rows.Add then attaches
                ' it.
                LoadGridWpfDetails_DataRow = LoadGridWpfDetails_DataTable.NewRow()
                Me.TrattaDettagliListaCampi(TipoTrattaCampi.LoadGridWpf_AddDataRow, StruttDetails, "")
                LoadGridWpfDetails_DataTable.Rows.Add(LoadGridWpfDetails_DataRow)
            Next
        Catch ex As Exception

        End Try

        GBL_WORKING_MONITOR += "  DbClass.LoadWPFListView_Details Loading DataSet" & vbCrLf
        'Cambiamento 1.0.2012.05.13
        Dim LoadGridWpfDetails_DataSet = New System.Data.DataSet

        LoadGridWpfDetails_DataSet = New System.Data.DataSet()
        LoadGridWpfDetails_DataSet.Tables.Add(LoadGridWpfDetails_DataTable)

        GBL_WORKING_MONITOR += "  DbClass.LoadWPFListView_Details adding DataTables" & vbCrLf
        ' A reload swaps only the data and keeps the columns already set up. Otherwise SetControl
        ' prepares the control and the AddColumn pass adds its columns.
        If ReloadDataSetOnly Then
            GBL_WORKING_MONITOR += "  DbClass.LoadWPFListView_Details reloading DataSet" & vbCrLf
            Wpf_ListView.ReloadDataset(LoadGridWpfDetails_DataSet)
        Else
            GBL_WORKING_MONITOR += "  DbClass.LoadWPFListView_Details Loading DataSet" & vbCrLf


            Wpf_ListView.SetControl(LoadGridWpfDetails_DataSet, , , "AllowPopup", ModifierKeysListView)

            Me.TrattaDettagliListaCampi(TipoTrattaCampi.LoadGridWpf_AddColumn, StruttDetails, "")


            Try
                If OrdinaColonnePerViewOnly Then
                    ViewOnly = Wpf_ListView.SortColumn_From_aFieldName(ViewOnly)
                End If
            Catch ex As Exception
                Dim StrDebug As String
                StrDebug = ""
            End Try
        End If

        Try
            Listview.SelectedItems.Clear()
            ' Clamps the remembered index to the new item count. Example: index 7 with 5 items
            ' becomes 4. With no items it becomes -1, which is not applied.
            If SelectedIndex > Listview.Items.Count - 1 Then
                SelectedIndex = Listview.Items.Count - 1
            End If
            ' After Clear, an index of 0 is not selected again, so the first row is left
            ' unselected.
            If SelectedIndex > 0 Then
                Listview.SelectedIndex = SelectedIndex
            End If
            GBL_WORKING_MONITOR += "  DbClass.LoadWPFListView_Details Bringing IntoView" & vbCrLf


            Listview.BringIntoView()
            Listview.Visibility = Windows.Visibility.Visible
            Listview.Focus()


        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Deletes every row of Table with a DELETE statement, so the table itself remains. This
    ''' happens only when the argument equals the literal in the check; any other value does
    ''' nothing.
    ''' </summary>
    Public Sub DROPTABLE(ByVal PASSWORD As String)
        If PASSWORD = "DROPOK" Then
            Dim SQL As String = "DELETE FROM " & Table
            DBFunct.ExecuteSQL(SQL, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", True, False)
        End If
    End Sub
    ''' <summary>
    ''' Binds the row to DataRow_Salva, sets default values on the keys and then the fields, and
    ''' copies both into the row. The DataRow is a reference, so the caller's row is changed in
    ''' place.
    ''' </summary>
    Public Sub DataRow_SetDefault(ByVal DR As DataRow)
        Me.DataRow_Salva = DR

        Me.TrattaListaChiavi(TipoTrattaCampi.SetDefault)
        Me.TrattaListaCampi(TipoTrattaCampi.SetDefault)
        Me.TrattaListaChiavi(TipoTrattaCampi.CopyToDataRow)
        Me.TrattaListaCampi(TipoTrattaCampi.CopyToDataRow)
        DR = Me.DataRow_Salva
    End Sub
    ''' <summary>
    ''' Copies the row into the class and back again, so the row holds what the class values hold,
    ''' then runs Salva_ValidaClasse. A positive code is returned and kept in DBCLASS_ULTERR.
    ''' Example: 3 returns 3, while -1 returns 0 but leaves -1 in DBCLASS_ULTERR.
    ''' </summary>
    Public Function DataRow_Verify(ByVal DR As DataRow) As Integer


        Me.DataRow_Salva = DR

        ' The keys are copied before the fields, in each direction.
        Me.TrattaListaChiavi(TipoTrattaCampi.CopyFromDataRow)
        Me.TrattaListaCampi(TipoTrattaCampi.CopyFromDataRow)

        Me.TrattaListaChiavi(TipoTrattaCampi.CopyToDataRow)
        Me.TrattaListaCampi(TipoTrattaCampi.CopyToDataRow)

        Me.DBCLASS_ULTERR = Me.Salva_ValidaClasse()

        If Me.DBCLASS_ULTERR > 0 Then
            Dim Strtmp As String = Me.ValidateError
            Return Me.DBCLASS_ULTERR
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Does the same round trip as DataRow_Verify but then stores the record with Salva(True,
    ''' Nothing, Nothing). A positive result is returned as the error code; anything else returns 0.
    ''' </summary>
    Public Function DataRow_Save(ByVal DR As DataRow) As Integer


        Me.DataRow_Salva = DR

        Me.TrattaListaChiavi(TipoTrattaCampi.CopyFromDataRow)
        Me.TrattaListaCampi(TipoTrattaCampi.CopyFromDataRow)

        Me.TrattaListaChiavi(TipoTrattaCampi.CopyToDataRow)
        Me.TrattaListaCampi(TipoTrattaCampi.CopyToDataRow)

        Me.DBCLASS_ULTERR = Me.Salva(True, Nothing, Nothing)

        If Me.DBCLASS_ULTERR > 0 Then
            Dim Strtmp As String = Me.ValidateError
            Return Me.DBCLASS_ULTERR
        End If
        Return 0

    End Function

    ''' <summary>
    ''' Builds a SELECT from the view settings and WhereClause, runs it through DBMaster, and
    ''' returns the result as a string with column headers from LoadGrid_DataSetString_GetHeader.
    ''' Any exception returns an empty string.
    ''' </summary>
    Public Function LoadGrid_DataSetString_Run(ByVal WhereClause As String, ByVal ViewOnly() As String,
                                               Optional ByVal ReloadDataSetOnly As Boolean = False) As String

        Try

            Dim SQL As String
            Dim Item As String
            Dim x As Object
            Dim DBM As DBMaster
            Dim aField As String

            GBL_WORKING_MONITOR += "  DbClass.LoadGrid_DataSetString_Run is starting" & vbCrLf

            ' This call comes before LoadGridViewOnly, its _Order, _Order_DESC, _GroupBy and
            ' _Total members are read below.
            Me.LoadGridWpf_Setting(ViewOnly, False, Nothing)
            'Sistemo eventuali ORDER BY del WhereClause
            GBL_WORKING_MONITOR += "  DbClass.LoadGrid_DataSetString_Run creating command" & vbCrLf
            If Me.LoadGridViewOnly_Order Is Nothing = False Then
                If Me.LoadGridViewOnly_Order.Count > 0 Then
                    ' UCase makes the search case-insensitive, and the position found is then
                    ' applied to the original text. Example: "WHERE A=1 ORDER BY B" with Order {C,
                    ' D} and DESC {True, False} becomes "WHERE A=1  ORDER BY C DESC , D".
                    x = InStr(UCase(WhereClause), "ORDER BY")
                    If x > 0 Then
                        'Lo Tolgo 
                        WhereClause = Mid(WhereClause, 1, x - 1)
                    End If
                    WhereClause = WhereClause & " ORDER BY "
                    Dim Idx As Integer = -1
                    For Each Item In Me.LoadGridViewOnly_Order
                        Idx = Idx + 1
                        WhereClause = WhereClause & Item
                        Try
                            ' An order field with no matching DESC entry raises an error here,
                            ' which is caught, so that field sorts ascending.
                            If Me.LoadGridViewOnly_Order_DESC(Idx) Then
                                WhereClause = WhereClause & " DESC "
                            End If
                        Catch ex As Exception

                        End Try

                        WhereClause = WhereClause & ", "
                    Next
                    ' Removes the last ", " that the loop appended.
                    WhereClause = Mid(WhereClause, 1, Len(WhereClause) - 2)

                End If
            Else

            End If

            SQL = "SELECT "
            ' Without a field list every column is selected. Otherwise each field name goes
            ' through LoadGridWpf_AggiungiASaNomeCampo.
            If Me.LoadGridViewOnly Is Nothing Then

                SQL = SQL & " * "
            Else
                For Each aField In Me.LoadGridViewOnly
                    aField = LoadGridWpf_AggiungiASaNomeCampo(aField)
                    SQL = SQL & aField & ", "
                Next
                SQL = Mid(SQL, 1, Len(SQL) - 2)

            End If

            ' WhereClause now ends with any ORDER BY built above, so this is the finished
            ' statement unless grouping replaces it.
            SQL = SQL & " " & Me.ComponiFromJoin() & " " & WhereClause


            ' Grouping rebuilds the statement from the start. The GROUP BY clause is placed
            ' between the WHERE part and the ORDER BY part. The ORDER BY part is kept only when
            ' order fields are set; with no ORDER BY in WhereClause, nothing follows GROUP BY.
            If Me.LoadGridViewOnly_GroupBy Is Nothing = False Then
                If Me.LoadGridViewOnly_GroupBy.Count > 0 Then




                    Dim BeforeGroupBy As String = ""

                    Dim GroupByClause As String = ""
                    Dim AfterGroupBy As String = ""


                    BeforeGroupBy = WhereClause
                    x = InStr(UCase(WhereClause), "ORDER BY")
                    If x > 0 Then
                        BeforeGroupBy = Mid(WhereClause, 1, x - 1)
                        AfterGroupBy = Mid(WhereClause, x)
                        'Controllo che non ci siano Campi Order BY
                        If Me.LoadGridViewOnly_Order Is Nothing Then
                            AfterGroupBy = ""
                        Else
                            If Me.LoadGridViewOnly_Order.Count > 0 Then
                            Else
                                AfterGroupBy = ""
                            End If
                        End If
                    End If




                    SQL = "SELECT "
                    GroupByClause = " GROUP BY "
                    Dim Item0 As String
                    Dim Item1 As String
                    ' GROUP BY lists the names as given, while the select list uses the form
                    ' returned by LoadGridWpf_AggiungiASaNomeCampo.
                    For Each Item0 In Me.LoadGridViewOnly_GroupBy
                        GroupByClause = GroupByClause & Item0 & ", "
                        Item1 = LoadGridWpf_AggiungiASaNomeCampo(Item0)
                        SQL = SQL & Item1 & ", "
                    Next

                    If Me.LoadGridViewOnly_Total Is Nothing = False Then
                        If Me.LoadGridViewOnly_Total.Count > 0 Then

                            Dim Item_X As String
                            For Each Item_X In Me.LoadGridViewOnly_Total
                                ' Any +, -, * or / marks the total as an expression. It is summed
                                ' after DB_NomeCampo_SenzaFormulaAS, and the text from " AS "
                                ' onward becomes its alias, or SCONOSCIUTO if there is none.
                                ' Example: "T.A*T.B AS TOT" ends in "AS TOT".
                                If InStr(Item_X, "+") > 0 Or InStr(Item_X, "-") > 0 Or InStr(Item_X, "*") > 0 Or InStr(Item_X, "/") > 0 Then
                                    SQL = SQL & "SUM(" & DBFunct.DB_NomeCampo_SenzaFormulaAS(Item_X, True) & ") "
                                    Dim XX As Integer
                                    XX = InStr(Item_X, " AS ")

                                    If XX > 0 Then
                                        ' XX points at the space before AS, so Mid from XX+1
                                        ' starts at "AS".
                                        SQL = SQL & Mid(Item_X, XX + 1)
                                    Else
                                        SQL = SQL & " AS SCONOSCIUTO"
                                    End If

                                    SQL = SQL & ", "
                                Else
                                    ' A plain column is aliased by the text after its first dot.
                                    ' Example: "T.QTA" gives "SUM(T.QTA)  AS QTA".
                                    SQL = SQL & "SUM(" & Item_X & ") "
                                    SQL = SQL & " AS "
                                    Dim aField0 As String

                                    aField0 = Item_X
                                    Dim X0 As Integer = InStr(aField0, ".")
                                    If X0 > 0 Then
                                        aField0 = Mid(aField0, X0 + 1)
                                    End If
                                    SQL = SQL & aField0
                                    SQL = SQL & ", "
                                End If
                            Next
                        End If
                    End If
                    ' With at least one group field, both strings end in ", ", and these two lines
                    ' remove it.
                    SQL = Mid(SQL, 1, Len(SQL) - 2)
                    GroupByClause = Mid(GroupByClause, 1, Len(GroupByClause) - 2)

                    SQL = SQL & " " & Me.ComponiFromJoin() & " " & BeforeGroupBy & " " & GroupByClause & " " & AfterGroupBy
                End If
            End If


            'Carico il datagrid

            GBL_WORKING_MONITOR += "  DbClass.LoadGrid_DataSetString_Run creating dataset " & SQL & vbCrLf


            Dim OutputDataSetString As String

            OutputDataSetString = ""


            ' The DataSet in DBM.DS is read after Open and before Close.
            DBM = New DBMaster(Nothing, Nothing, "", False, Nothing, True)
            DBM.Open("", Nothing, SQL, False, Nothing)

            GBL_WORKING_MONITOR += "  DbClass.LoadGrid_DataSetString_Run loading list field" & SQL & vbCrLf
            ' Loads the field descriptions in ListaCampi_Desc, which the header lookup on the next
            ' call depends on.
            Me.LoadListFields(False)

            'Collection
            Dim Collect As Collection
            Collect = Me.LoadGrid_DataSetString_GetHeader(DBM.DS)


            GBL_WORKING_MONITOR += "  DbClass.LoadGrid_DataSetString_Run converting Dataset to String" & SQL & vbCrLf

            OutputDataSetString = ConvDataSetToString(DBM.DS, Collect, "")
            DBM.Close()
            DBM = Nothing

            GBL_WORKING_MONITOR += "  DbClass.LoadGrid_DataSetString_Run finished" & SQL & vbCrLf
            Return OutputDataSetString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns a collection of descriptions keyed by column caption. It uses the first
    ''' ListaCampi_Desc entry whose FieldName matches the caption once dots become underscores, or
    ''' once the TabName prefix is also removed. Example: FieldName "ART.CODICE" with TabName "ART"
    ''' matches "ART_CODICE" and then "CODICE". Columns with no match get no entry. A duplicate key
    ''' makes Add throw, which ends both loops and returns the headers gathered so far.
    ''' </summary>
    Public Function LoadGrid_DataSetString_GetHeader(ByVal DS As System.Data.DataSet) As Collection
        Dim Col As New Collection

        ClearCollection(Col)

        Dim aDC As DataColumn
        Dim aSL As Cls_ListFields_Desc

        GBL_WORKING_MONITOR += "  DbClass.LoadGrid_DataSetString_Run loading collection"

        Try
            For Each aDC In DS.Tables(0).Columns
                For Each aSL In Me.ListaCampi_Desc



                    Dim aField As String = Conv(aSL.FieldName, VariantType.String, "")
                    aField = SOSTSTRINGA(aField, ".", "_", True)
                    If Conv(aField, VariantType.String, "") = Conv(aDC.Caption, VariantType.String, "") Then
                        Col.Add(aSL.Description, Conv(aDC.Caption, VariantType.String, ""))
                        Exit For
                    End If

                    aField = SOSTSTRINGA(aField, aSL.TabName & "_", "", True)
                    If Conv(aField, VariantType.String, "") = Conv(aDC.Caption, VariantType.String, "") Then
                        Col.Add(aSL.Description, Conv(aDC.Caption, VariantType.String, ""))
                        Exit For
                    End If

                Next
            Next


        Catch ex As Exception

        End Try

        Return Col
    End Function

    ' DEVONO FUNZIONARE SU ESEGUIBILE WPF E WEB CHIAMANTI (prendono lo stesso tipo di oggetto)


    Private Function Stampa_DbClassSetPrinter_WPF_SelectPrintType(Optional ByVal WPF_PrintType_Msg As String = "", Optional ByVal PDF_FileName_Default As String = "",
                                                                  Optional ByVal WPF_PrintType As String = "", Optional ByVal PrintType As Printer.TypePrint = Printer.TypePrint.Text) As String
        ' Shows a Wpf_SelectPrintType dialog modally. It returns "A" or "S", the chosen PDF file
        ' name, or an empty string when the dialog is cancelled or gives any other choice.
        Dim FR As New Wpf_SelectPrintType(WPF_PrintType_Msg, PDF_FileName_Default, WPF_PrintType)

        ' The bold-font check box is shown only for text printing.
        If PrintType = Printer.TypePrint.Text Then
            FR.Show_CheckBoxFontBoldStampa()
        End If
        ' GetValueOrDefault turns a Nothing dialog result into False, which counts as cancelled.
        Dim res As Boolean = FR.ShowDialog.GetValueOrDefault()
        '

        If res Then

            Select Case FR.SCELTA
                Case "A"
                    Return "A"
                Case "S"
                    Return "S"
                Case "P"
                    Return FR.NomeFilePDF
                Case Else
                    ' annullato
            End Select
        Else
            'annullata
            Return ""
        End If

        Return ""


    End Function

    ''' <summary>
    ''' Returns the printer object and stores it in Stampa_DbClassEseguiStampa_PrinterObject for
    ''' Stampa_DbClassEseguiStampa. It returns a PrinterDoc for PDF output or web callers and a
    ''' Printer otherwise. Returns Nothing when the print-type choice is cancelled or not
    ''' recognised.
    ''' </summary>
    Public Function Stampa_DbClassSetPrinter(Optional ByVal PrintType As Printer.TypePrint = Printer.TypePrint.Text, Optional ByVal PDF As Boolean = False,
                                             Optional ByVal PDF_FileName As String = "", Optional ByVal PDFViewFile As Boolean = True, Optional ByVal WPF_PrintType As String = "",
                                             Optional ByVal WPF_PrintType_Msg As String = "", Optional ByVal iLandScape As Boolean = False) As Object

        Dim obj
        obj = Nothing

        ' DEVONO FUNZIONARE SU ESEGUIBILE WPF E WEB CHIAMANTI (prendono lo stesso tipo di oggetto)

        If Not PDF Then
            If IsWebProject() Or IsWebService() Then
                ' non serve aprire la finestrea sta funzione
            Else
                '
                ' non serve aprire la finestrea sta funzione, la gestisce con due radiobutton il client


                If WPF_PrintType <> "" Then
                    ' The flag is set before any dialog and stays True even if the choice is then
                    ' cancelled. Stampa_DbClassEseguiStampa later reads it to skip asking.
                    Stampa_DbClassEseguiStampa_DontAskIfPreview = True
                    Dim WX As String = WPF_PrintType
                    ' Only "ASK" and "ASK_NOPDF" open the dialog. Any other non-empty value is
                    ' used directly as the choice.
                    If WX = "ASK" Or WX = "ASK_NOPDF" Then
                        WX = Stampa_DbClassSetPrinter_WPF_SelectPrintType(WPF_PrintType_Msg, PDF_FileName, WPF_PrintType, PrintType)
                    End If


                    If WX <> "" Then

                        Select Case WX
                            Case "A"
                                APPLICATION_PRINTPREVIEW = True
                            Case "S"
                                APPLICATION_PRINTPREVIEW = False
                            Case Else
                                ' A choice ending in "pdf", in any case, switches to PDF output
                                ' with that text as the file name. Example: "REPORT.PDF".
                                If UCase(Right(WX, 3)) = "PDF" Then
                                    PDF = True
                                    PDF_FileName = WX
                                Else
                                    ' NON VALORIZZATO
                                    Return Nothing
                                End If

                        End Select
                    Else
                        ' annullata
                        Return Nothing
                        '
                    End If
                End If

            End If
        End If

        Try
            If PDF Then
                obj = New PrinterDoc(PrintType, iLandScape)

                obj.FileName_PDF = PDF_FileName
                obj.ViewFile = PDFViewFile
            Else
                If IsWebProject() Or IsWebService() Then
                    obj = New PrinterDoc(PrintType, iLandScape)
                    ' Web callers always get a PrinterDoc, which is also registered through
                    ' SetPrinterOffice.
                    SetPrinterOffice(obj, False, "", Nothing, "", "", "")
                Else


                    obj = New Printer(PrintType, iLandScape)

                End If
            End If

        Catch ex As Exception
            Dim x1 As String
            x1 = ""
        End Try
        'Impostazione Nome Documento
        Try
            ' If no object was created, this line raises an error that is caught, so Nothing is
            ' neither stored nor named.
            obj.PDoc.DocumentName = "Stampa da DbClass"
            Me.Stampa_DbClassEseguiStampa_PrinterObject = obj
        Catch ex As Exception

        End Try

        Return obj

    End Function



    ''' <summary>
    ''' Finds a printer from the argument, then the stored object, then PrinterOffice. With none, it
    ''' reports a developer error through Errore. A PrinterDoc goes through PrintDoc_Office; any
    ''' other printer goes through Print_PrintDocument.
    ''' </summary>
    Public Sub Stampa_DbClassEseguiStampa(Optional ByVal Printer As Object = Nothing, Optional ByVal PDF As Boolean = False, Optional ByVal AskPrintOrPreview As Boolean = True,
                                          Optional ByVal Preview As Boolean = False, Optional ByVal PDFViewFile As Boolean = True)
        'Questa Routine Ha bisogno di amnettere 4 Opzioni
        'Stampa + PDF
        'Preview + PDF

        'Aggiunto 28.10.2014
        'Print



        If Printer Is Nothing Then
            If Stampa_DbClassEseguiStampa_PrinterObject Is Nothing = False Then
                Printer = Stampa_DbClassEseguiStampa_PrinterObject
            End If
        End If
        If Printer Is Nothing Then
            If Me.PrinterOffice Is Nothing = False Then
                Printer = Me.PrinterOffice
            End If
        End If
        If Printer Is Nothing Then
            Dim j As New Errore

            j.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, "Stampa_DbClassEseguiStampa fallita, deve essere specificato esplicitamente l'oggetto Printer", Nothing, False)
        Else

            '

            If InStr(Printer.GetType.ToString, "PrinterDoc") > 0 Then
                ' The type name decides the PDF path, whatever value was passed for PDF.
                PDF = True
            End If
            '

            If Me.Stampa_DbClassEseguiStampa_DontAskIfPreview Then
                AskPrintOrPreview = False
                Preview = APPLICATION_PRINTPREVIEW

            End If

            If PDF Then
                If PDFViewFile = False Then
                    Printer.ViewFile = False
                End If
                '
                Printer.PrintDoc_Office()
            Else
                ' When not asking, Preview is written into APPLICATION_PRINTPREVIEW because
                ' Print_PrintDocument reads it from there.
                If AskPrintOrPreview = False Then
                    If Preview Then
                        APPLICATION_PRINTPREVIEW = True
                    Else
                        APPLICATION_PRINTPREVIEW = False
                    End If

                End If
                Print_PrintDocument(Printer, "", AskPrintOrPreview)

                '
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prints the document prepared in Printer: asking print or preview, or with APPLICATION_PRINTPREVIEW.
    ''' </summary>
    Protected Sub Print_PrintDocument(ByVal Printer As Object, Optional ByVal NOT_USED As String = "", Optional ByVal AskPrintOrPreview As Boolean = False)
        ' Printer is late-bound, so PrintDoc gets the string "ASK" in one branch and a Boolean in
        ' the other, and the call is resolved at run time.
        If AskPrintOrPreview Then
            Printer.PrintDoc("ASK")
        Else
            Printer.PrintDoc(APPLICATION_PRINTPREVIEW)
        End If
    End Sub

End Class
