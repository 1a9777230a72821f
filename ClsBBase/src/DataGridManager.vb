' Binds a WinForms DataGridView to a DataSet loaded through DBMaster, driven by FieldDataGrid
' definitions. Callers register fields, then SetMaster builds the master SELECT from them, can
' rewrite it for GROUP BY totals or DISTINCT, stores the result in the ODG_ fields and calls
' VisuaGriglia. VisuaGriglia reloads DBMaster from those stored values, and OpenDataGrid and
' GeneraStileGriglia bind and style the columns in collection order. RefreshDataGrid reruns the
' load while keeping sizes, WriteMaster saves changes, and the other members export, copy and
' paste grid contents.
Imports System.Text
Imports System.Windows.Forms
Imports System.Drawing
Partial Public Class DataGridManager
    'DEFINIZIONE DI UNA GRIGLIA
    'MASTER
    Private _DG As DataGridView
    ''' <summary>
    ''' Connection object handed unchanged to every DBMaster created in VisuaGriglia.
    ''' </summary>
    Private _DG_CN = Nothing
    ''' <summary>
    ''' The grid's parent, captured on first use and accessed at run time for GoToCell and the
    ''' event-enable flags.
    ''' </summary>
    Private _DG_Parent = Nothing
    Private NomePagina As String
    Private _DBM As DBMaster
    Private _MasterTable As String, _MasterWhere As String = ""
    ''' <summary>
    ''' Also becomes the DataSet table name, the grid's DataMember and, for the master, the grid's
    ''' Name, so these three must stay equal.
    ''' </summary>
    Private _CaptMaster As String = "TESTATA" 'CAPTION DELLA TAB MASTER nel DataGrid
    Public Master_TipoSelezione As String = "" 'FUTURO USO SU INTERROGAZIONI
    Public QueryStringMaster As String 'QUERY STRING DATA TABLE MASTER
    Private QueryStringMaster_Total As String 'TOTAL : QUERY STRING DATA TABLE MASTER
    ''' <summary>
    ''' Holds the master query text before its ORDER BY, recomputed at the end of each SetMaster.
    ''' </summary>
    Private QueryStringMaster_NoOrderBy As String 'STESSA QUERY SENZA L'ORDER BY STABILITO SUL DATA GRID
    Private FieldAutoIncrMaster As String = "" 'CAMPO PK AUTOINCREMENTO IN INSERT TABELLA MASTER (SQSERVER o. AC.) 
    Private MasterUpdatable As Boolean = False, MasterUpdatable_AllowDelete As Boolean = True, _
            MasterUpdatable_AllowSorting As Boolean = True
    Private MasterSelectable As Boolean = False  '<--FUTURO USO SU INTERROGAZIONI
    Public MasterRedirect As String = ""     'FORM DI ANDATA IN VARIAZIONE
    ''' <summary>
    ''' Default link object for GestioneRiga; its members are resolved at run time.
    ''' </summary>
    Public ClsDbClass = Nothing 'COLLECTION DELLE CLASSI *DB DEL DB DI RIFERIMENTO 0-...
    ' COLLECTION DEI CAMPI PER LA GESTIONE DEL PRIMARY KEY nella 
    ' GESTIONE AUTOMATICA DELLA TABELLA MASTER (DataGrid 'GESTIONE RIGA()')
    Public FieldsDataGridsMaster As New Microsoft.VisualBasic.Collection 
    'FIELDs DEL DB VISUALIZZATI NEL DATAGRID 
    Public Visible_FieldsDataGrid As New Microsoft.VisualBasic.Collection '<----------
    ' COLLECTION DEI CAMPI SU CUI EFFETTUARE UN GROUP BY
    Public FieldsDataGridsTotal_GroupBy As New Microsoft.VisualBasic.Collection
    'DA UTILIZZARE SU INTERROGAZIONI
    Public FieldsDataGridsTotal As New Microsoft.VisualBasic.Collection '<---------
    Private Const ColonnaAsteriscoInsert As Long = 3 'SU QUALE COLONNA HA TESTO ***INSERIMENTO***
    'DETAILs
    Private _DetailsTable As String '<-------
    Private _CaptDetails As String = "DETTAGLI" 'nome nel DG modificabile con la SetDetailTitle
    Private QueryStringDetails As String
    ''' <summary>
    ''' In grouped mode SetMaster fills this with the original master field definitions, and the
    ''' grid then shows the grouped fields.
    ''' </summary>
    Public FieldsDataGridsDetails As New Microsoft.VisualBasic.Collection '<--------
    'POSIZIONAMENTO SCROLLs
    Private bGestioneRigaNulla As Boolean 'RIGA VUOTA DATASET ULTIMA RIGA MOSTRATA PER INSERIMENTO
    Private ColonneScrollUpdatable As Integer = 0, ColonneScrollSelectable As Integer = 0 'COL. TOTALI SCROLLABILI
    'VARIABILI DA CONSERVARE PER LA GESTIONE DEL FLAG EventCellValueChangedEnabled
    'una variabile per ogni oggetto che può avere il focus e modificare la tabella master
    Private ODG_QM As String = "", ODG_StoredProcedure As String = "", ODG_Parameters() As StoredProcedureParameters = Nothing
    ''' <summary>
    ''' FROM and WHERE text exactly as passed to SetMaster, reused for the details load in grouped
    ''' mode.
    ''' </summary>
    Private ODG_SalvaFromOption As String = ""
    Private ODG_SalvaWhereOption As String = ""
#Region "DataGridManager PROPRIETA"
    ''' <summary>
    ''' Increased each time a details grid is styled. It is then used as the DataSet table index
    ''' _DBM.IT.
    ''' </summary>
    Private _N_TAB_DETAILS As Integer 'Indice del Dataset delle tabelle DETTAGLI
    ''' <summary>
    ''' Field names of the group-by entries, passed to SetDetails as both master and detail join
    ''' columns.
    ''' </summary>
    Private ODG_ColsJoin() As String
    Private ODG_bTOTAL As Boolean = False
    ''' <summary>
    ''' True only while RefreshDataGrid is waiting for the form given to it.
    ''' </summary>
    Public RefreshDataGrid_WAITING As Boolean = False
    ''' <summary>
    ''' The grid is accepted as Object. Its columns are cleared first, with errors ignored, so the
    ''' binding later starts from an empty column list.
    ''' </summary>
    Sub New(ByVal DG As Object, Optional ByVal Updatable As Boolean = False, Optional ByVal Selectable As Boolean = False, _
                Optional ByVal Updatable_AllowSorting As Boolean = False)
        Try
            DG.Columns.Clear()
        Catch EA As Exception
        End Try
        _DG = DG
        MasterUpdatable = Updatable
        MasterSelectable = Selectable
        MasterUpdatable_AllowSorting = Updatable_AllowSorting
    End Sub
#End Region
#Region "DataGridManager METODI"
    ''' <summary>
    ''' Reloads the grid from the stored query while keeping row heights, column widths and the
    ''' selection mode.
    ''' </summary>
    Public Sub RefreshDataGrid(Optional ByVal DG As Object = Nothing, Optional ByVal Waiting_GestForm As Object = Nothing)
        Dim I As Integer
        Dim Lock As DataGridViewSelectionMode

        If DG IsNot Nothing Then _DG = DG

        ' GeneraStileGriglia overwrites SelectionMode, so the caller's mode is saved here and
        ' restored both at the end and on failure.
        Lock = _DG.SelectionMode

        RefreshDataGrid_WAITING = True
        Dim SH As Date
        ' Outside WPF apps this loop pumps messages every 0.3 seconds until the form closes or is
        ' disposed (for an MDI child) or is hidden (otherwise), or until 2 minutes have passed.
        If Waiting_GestForm IsNot Nothing And Not GBL_IsWpfApp Then
            SH = Now()
            Do

                Form.DoEvents()
                If Now() > SH.AddMinutes(2) Then
                    Exit Do
                End If
                Wait(0.3)
                If Waiting_GestForm.IsMdiChild Then
                    If Waiting_GestForm.IsDisposed Then
                        Exit Do
                    End If
                    If Waiting_GestForm.IsClosing Then
                        Exit Do
                    End If
                Else
                    If Waiting_GestForm.Visible = False Then
                        Exit Do
                    End If
                End If
            Loop
        End If
        RefreshDataGrid_WAITING = False
        If _DG_Parent Is Nothing Then
            _DG_Parent = _DG.Parent
        End If
        ' The grid is hidden during the reload so that rebinding and restyling are not drawn step
        ' by step.
        _DG.Visible = False
        'MEMORIZZA ALTEZZA E LARGHEZZA POSIZIONE E COLONNE DEL DATAGRID
        Dim lngH(_DG.Rows.Count - 1) As Single
        ' The sizes are captured by index. With no rows, the array has upper bound -1 and its
        ' loops do nothing.
        Dim lngW(_DG.Columns.Count - 1) As Single
        Try
            For I = 0 To UBound(lngH)
                lngH(I) = _DG.Rows(I).Height
            Next I
            For I = 0 To UBound(lngW)
                lngW(I) = _DG.Columns(I).Width
            Next I
        Catch EA As Exception

        End Try

        'RICARICA IL DATAGRID
        Try
            ' On failure, visibility and selection mode are restored before the exception is
            ' rethrown to the caller.
            VisuaGriglia()
        Catch
            _DG.Visible = True
            _DG.SelectionMode = Lock
            Throw
        End Try
        'RIPOSIZIONA ALTEZZA E LARGHEZZA POSIZIONE E COLONNE DEL DATAGRID 
        For I = 0 To UBound(lngH)
            ' Sizes are reapplied by position. Rows or columns that no longer exist throw and are
            ' skipped, and new ones keep their freshly styled sizes.
            Try
                _DG.Rows(I).Height = lngH(I)
            Catch Ez As Exception
            End Try
        Next I
        For I = 0 To UBound(lngW)
            Try
                _DG.Columns(I).Width = lngW(I)
            Catch ER As Exception
            End Try
        Next I

        'CORREGGE LA POSIZIONE DELLA PARTE SCROLLABILE SULLO SCROLL DEL DATAGRID
        Try
            ' The parent's GoToCell, NRIGA_GESTIONE and NCOLO_GESTIONE are resolved at run time. A
            ' parent without them is ignored.
            With _DG_Parent
                .GoToCell(.NRIGA_GESTIONE, .NCOLO_GESTIONE)
            End With
        Catch EE As Exception
        End Try

        _DG.Visible = True
        _DG.SelectionMode = Lock
    End Sub


    Public Sub Close()
        Try
            _DBM.Close()
        Catch
        End Try
    End Sub

    Public Function GetCaption() As String
        GetCaption = _CaptMaster
    End Function
#End Region
#Region "DataGridManager PROPERTY"

    Public Property DBMaster() As DBMaster
        'Contiene: Strutture query, comandi query, tabelle dei query, dataset
        Get
            DBMaster = _DBM
        End Get
        Set(ByVal Value As DBMaster)
            _DBM = Value
        End Set
    End Property
    Public Property MasterTable() As String
        Get
            MasterTable = _MasterTable
        End Get
        Set(ByVal Value As String)
            _MasterTable = Value
        End Set
    End Property
    Public Property MasterWhere() As String
        Get
            MasterWhere = _MasterWhere
        End Get
        Set(ByVal Value As String)
            _MasterWhere = Value
        End Set
    End Property
    Public Property DetailsTable() As String
        Get
            DetailsTable = _DetailsTable
        End Get
        Set(ByVal Value As String)
            _DetailsTable = Value
        End Set
    End Property


#End Region
    ''' <summary>
    ''' Binds the grid to the DataSet table named by _CaptMaster. "M" styles it as the master, and
    ''' any other value styles it as details. Errors are reported through Errore and are not
    ''' rethrown.
    ''' </summary>
    Private Sub OpenDataGrid(ByVal TypeGrid As String)
        'APRE LA TABELLA MASTER (TESTATA) O DETAILS (DETTAGLI)
        'FieldsDataGrids e Master_TabCaption SONO STATI DEFINITI PRIMA
        Try
            'RIEMPIE LA GRIGLIA 
            _DG.DataSource = _DBM.DS
            'SE MASTER DETAILS O INTERROGAZIONE SI ANCORA AL DATASET TABLE 
            _DG.DataMember = _CaptMaster
            If TypeGrid = "M" Then
                _DG.Name = _CaptMaster
            End If
            _DG.Refresh()
            If TypeGrid = "M" Then
                GeneraStileGriglia(False)
            Else
                GeneraStileGriglia(True)
            End If
        Catch ex As Exception
            Dim EJ As New Errore
            Dim Desc As String = ""
            Desc &= "Oggetto : " & Me.GetType.ToString & ". " & "Errore durante OpenDataGrid. " & vbCrLf
            Desc &= "Vedere 'errore precedente per avere maggiori dettagli." & vbCrLf
            EJ.UnExpectedError(ErrInt.DbSelectFailed, Desc, Nothing, True, False)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Copies the given items into the group-by list. An item that is not a FieldDataGrid makes
    ''' CType throw to the caller.
    ''' </summary>
    Sub SetGroupBy(ByVal FDG_GroupBY As Collection)
        ClearCollection(FieldsDataGridsTotal_GroupBy)
        For Each FDG_GroupBY_Item As Object In FDG_GroupBY
            Dim temp As FieldDataGrid = CType(FDG_GroupBY_Item, FieldDataGrid)
            FieldsDataGridsTotal_GroupBy.Add(temp)
        Next
    End Sub
    ''' <summary>
    ''' Builds the master query from the registered fields, or takes it as a stored procedure name,
    ''' stores it and loads the grid. A non-empty group-by list turns on grouped mode: the grid
    ''' shows group-by and SUM columns, and the plain fields move to the details.
    ''' </summary>
    Public Sub SetMaster(Optional ByVal FromOption As String = "", Optional ByVal WhereOption As String = "", _
            Optional ByVal CN As Object = Nothing, Optional ByVal CaptionMaster As String = "", Optional ByVal AutoIncrField As String = "", _
            Optional ByVal StoredProcedure As Boolean = False, Optional ByVal Parameters() As StoredProcedureParameters = Nothing, _
            Optional ByVal DistinctRow As Boolean = False)
        Dim Lancia_GroupBy As Boolean
        Dim StrVisibleFields As String, IndexWhere As Integer
        Dim UnChanged_QueryString As String, TestInd As Integer
        Try
            _DG_CN = CN

            ' Saved unchanged so that VisuaGriglia can pass them to SetDetails in grouped mode.
            ODG_SalvaFromOption = FromOption
            ODG_SalvaWhereOption = WhereOption

            Lancia_GroupBy = False 'Non Lancia il secondo setmaster che recupera tutto il resto
            ' With no group-by entries the array gets an upper bound of -1, which is empty.
            ReDim ODG_ColsJoin(FieldsDataGridsTotal_GroupBy.Count() - 1)
            Dim SelectColons As String = "" 'NOME DELLE COLONNE ESTRATTE DALLA PRIMA 
            'INTERROGAZIONE DA RILANCIARE CON IL GROUP BY (secondo setmaster)

            If FieldsDataGridsTotal_GroupBy.Count >= 1 Then
                'NESSUN ORDER BY NEL SECONDO SETMASTER
                Lancia_GroupBy = True
                'VIENE CHIAMATO DUE VOLTE; PULISCO SOLO PER LA PRIMA VOLTA
                ClearCollection(FieldsDataGridsTotal)
                Dim I As Integer = 0
                For Each FDG_GroupBY_Item As Object In FieldsDataGridsTotal_GroupBy
                    Dim tempFDG As FieldDataGrid = CType(FDG_GroupBY_Item, FieldDataGrid)
                    ' A COUNT entry still becomes a join column but is left out of the GROUP BY
                    ' list, since it is an aggregate.
                    If tempFDG.FieldName = "COUNT" Then
                        ODG_ColsJoin(I) = tempFDG.FieldName
                    Else
                        SelectColons &= tempFDG.TabName & "." & tempFDG.FieldName & ","
                        ODG_ColsJoin(I) = tempFDG.FieldName
                    End If
                    FieldsDataGridsTotal.Add(tempFDG)
                    I = I + 1
                Next
            End If
            If SelectColons <> "" Then
                ' Drops the trailing comma, so "T.A,T.B," becomes "T.A,T.B".
                SelectColons = Mid(SelectColons, 1, Len(SelectColons) - 1)
            End If

            ' Web projects never run the grouped rewrite, although FieldsDataGridsTotal has
            ' already been refilled above.
            If IsWebProject() Then
                Lancia_GroupBy = False
            End If

            QueryStringMaster = ""
            FieldAutoIncrMaster = AutoIncrField

            ' Without FromOption, the master table is used as "FROM table".
            If Conv(FromOption, VariantType.String, "") = "" And Conv(_MasterTable, VariantType.String, "") <> "" Then FromOption = "FROM " & _MasterTable
            _MasterWhere = WhereOption
            ' _MasterWhere keeps only the text before ORDER BY, so "WHERE X=1 ORDER BY Y" becomes
            ' "WHERE X=1 ". WhereOption itself still goes to the query builders unchanged.
            TestInd = InStr(UCase(_MasterWhere), "ORDER BY")
            If TestInd > 0 Then
                _MasterWhere = _MasterWhere.Substring(0, (TestInd - 1))
            End If
            If StoredProcedure = False Then
                ' A complete SELECT is only rewritten when it contains "*"; see
                ' GeneraQueryString_FromFieldDataGrids. With no registered fields the query is
                ' "SELECT *" plus FROM and WHERE. Otherwise GeneraQueryString writes
                ' QueryStringMaster itself.
                If Left(FromOption, 6).ToUpper = "SELECT" Then
                    QueryStringMaster = GeneraQueryString_FromFieldDataGrids(False, FromOption, WhereOption)
                Else
                    If FieldsDataGridsMaster.Count = 0 Then
                        QueryStringMaster = "SELECT *" & " " & FromOption & " " & WhereOption
                    Else
                        'QUERY STRING MASTER DEVE COMPRENDERE NEL SELECT SOLO I CAMPI PER I QUALI E' STATO DEFINITO
                        'IL FIELDSDATAGRID
                        GeneraQueryString(False, FromOption, WhereOption)
                    End If

                End If
            Else
                ' For a stored procedure, FromOption is taken as the command text.
                QueryStringMaster = FromOption 'Dovrebbe essere il nome della stored procedure
            End If
            'QueryStringMaster SENZA ORDER BY : QueryStringMaster_NoOrderBy
            If QueryStringMaster = "" Then
                ' An empty query ends here, before any stored state or the grid is touched.
                Exit Sub
            End If

            ' GeneraQueryString has already added SUM entries to FieldsDataGridsTotal for fields
            ' with ComputeTotalString, after the group-by entries. Here the master fields move to
            ' details, and that combined list becomes the master field list.
            If Lancia_GroupBy Then 'QUERY STRING LANCIATA IN PIU' FASI
                'IL RECORDSET VIENE PRESO QUELLO DEL MASTER (DETTAGLIO) CHE E' DIVENTATO PRIMARECORSET

                ClearCollection(FieldsDataGridsDetails)
                For Each FDG_GroupBY_Item As Object In FieldsDataGridsMaster
                    Dim tempFDG As FieldDataGrid = CType(FDG_GroupBY_Item, FieldDataGrid)
                    FieldsDataGridsDetails.Add(tempFDG)
                Next
                ClearCollection(FieldsDataGridsMaster)
                For Each FDG_GroupBY_Item As Object In FieldsDataGridsTotal
                    Dim tempFDG As FieldDataGrid = CType(FDG_GroupBY_Item, FieldDataGrid)
                    FieldsDataGridsMaster.Add(tempFDG)
                Next

                ' Rebuilds the SELECT from the group-by and SUM entries. Any ORDER BY is then cut,
                ' because GROUP BY has to follow WHERE.
                GeneraQueryString(False, FromOption, WhereOption)

                IndexWhere = InStr(UCase(QueryStringMaster), "ORDER BY")
                If IndexWhere > 0 Then
                    QueryStringMaster_NoOrderBy = Mid(QueryStringMaster, 1, IndexWhere - 1)
                Else
                    QueryStringMaster_NoOrderBy = QueryStringMaster
                End If
                ' Result, for example: "SELECT ORDINI.CLIENTE, SUM(...) AS '...' FROM ORDINI WHERE
                ' ... GROUP BY ORDINI.CLIENTE".
                QueryStringMaster = QueryStringMaster_NoOrderBy & " GROUP BY " & SelectColons
            End If

            If DistinctRow = True Then
                Dim IndexFrom As Integer
                IndexFrom = InStr(UCase(QueryStringMaster), " FROM ")
                Dim TempStr As String
                ' Takes the select list between the leading SELECT and " FROM ". For "SELECT A, B
                ' FROM T" this gives " A, B".
                TempStr = Mid(QueryStringMaster, 7, IndexFrom - 7)
                ' Position 7 is just after "SELECT", so DISTINCT is placed in front of the
                ' existing select list.
                QueryStringMaster = "SELECT DISTINCT " & Mid(QueryStringMaster, 7)
                'PILOTA L'ORDER BY SUl PRIMO CAMPO DELLA SELECT, QUINDI SE QUESTO E' UN COUNT(*) ORDINA 
                'SUL COUNT(*) MODIFICANDO IL RISULTATO DELLA SELECT DISTINCT

                IndexFrom = InStr(UCase(QueryStringMaster), "ORDER BY")
                ' Any ORDER BY from the builders is dropped and replaced below.
                If IndexFrom > 0 Then
                    QueryStringMaster = Mid(QueryStringMaster, 1, IndexFrom - 1)
                End If
                Dim CampoOrder As String
                CampoOrder = TempStr
                ' The ORDER BY is the whole select list with COUNT(*) taken out. In " A, COUNT(*)
                ' AS X, B" the count starts at 5, leaving " A" and dropping B too. In " COUNT(*)
                ' AS X, A" it starts at 2, leaving " A".
                IndexFrom = InStr(UCase(CampoOrder), "COUNT(*)") 'SE TROVA QUESTA STRINGA LA ELIMINA
                If IndexFrom > 2 Then
                    CampoOrder = Mid(CampoOrder, 1, IndexFrom - 3)
                ElseIf IndexFrom > 0 Then
                    CampoOrder = Mid(CampoOrder, InStr(IndexFrom, CampoOrder, ",") + 1)
                End If
                QueryStringMaster = QueryStringMaster & " ORDER BY " & CampoOrder
            End If

            ' From here on, the final query, including any GROUP BY, DISTINCT and ORDER BY, is
            ' what gets stored and loaded.
            UnChanged_QueryString = QueryStringMaster

            IndexWhere = InStr(UCase(UnChanged_QueryString), "ORDER BY")
            If IndexWhere > 0 Then
                QueryStringMaster_NoOrderBy = Mid(UnChanged_QueryString, 1, IndexWhere - 1)
            Else
                QueryStringMaster_NoOrderBy = UnChanged_QueryString
            End If
            ' A non-empty caption replaces _CaptMaster after translation and character
            ' substitution. It is then used as the table name, DataMember and grid name.
            If CaptionMaster <> "" Then
                _CaptMaster = Traduci(CaptionMaster, GlobalLanguage.Unknown, True, True, False)
                'ALLINEATA CON IL TAB SELEZIONATO PER ESCLUDERE I CARATTERI
                _CaptMaster = DB_NomeCampo_SostCarSpeciali(_CaptMaster)
            End If

            ' These stored values are the only input VisuaGriglia uses, so later refreshes repeat
            ' exactly this query.
            ODG_QM = UnChanged_QueryString
            ODG_StoredProcedure = StoredProcedure
            ODG_Parameters = Parameters
            ODG_bTOTAL = Lancia_GroupBy


            ' After the load, the parent's cell-value-changed handling is switched back on.
            VisuaGriglia()
            SDG_Event_CellValueChanged(True)

        Catch ex As Exception
            ' Failures are reported with the query, FROM and WHERE text and are not rethrown, so
            ' the grid keeps its previous contents.
            Dim EJ As New Errore
            Dim Desc As String = ""
            Desc &= "Oggetto : " & Me.GetType.ToString & ". " & "Errore durante SetMaster. " & vbCrLf
            Desc &= "QueryStringMaster : " & QueryStringMaster & vbCrLf
            Desc &= "FromOption : " & FromOption & vbCrLf
            Desc &= "WhereOption : " & WhereOption & vbCrLf
            Desc &= "Probabilmente la query impostata non e' corretta." & vbCrLf
            Desc &= "Vedere 'errore precedente per avere maggiori dettagli." & vbCrLf

            EJ.UnExpectedError(ErrInt.DbSelectFailed, Desc, Nothing, True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Every call creates a new DBMaster from the stored ODG_ values and replaces the previous one.
    ''' </summary>
    Public Sub VisuaGriglia()
        _DBM = New DBMaster(Nothing, _DG_CN, ODG_QM, ODG_StoredProcedure, ODG_Parameters, True)
        ' Table 0 is renamed to the caption so that OpenDataGrid's DataMember binding finds it.
        _DBM.DS.Tables(0).TableName = _CaptMaster
        OpenDataGrid("M")
        ' Passes the current master field list to DBMaster after binding.
        _DBM.ElencoCampi_DGM = FieldsDataGridsMaster
        ' In grouped mode the details grid is loaded with the group-by field names as both join
        ' sides and the original FROM and WHERE text.
        If ODG_bTOTAL Then
            SetDetails(ODG_ColsJoin, ODG_ColsJoin, ODG_SalvaFromOption, ODG_SalvaWhereOption, "DETTAGLI")
        End If
    End Sub

    ''' <summary>
    ''' Sets a flag on the parent, resolved at run time. A parent without the property is ignored.
    ''' </summary>
    Public Sub SDG_Event_CellValueChanged(ByVal Enabled As Boolean)
        Try
            If _DG_Parent Is Nothing Then
                _DG_Parent = _DG.Parent
            End If
            _DG_Parent.EventCellValueChangedEnabled = Enabled
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as SDG_Event_CellValueChanged, for the current-cell-changed flag.
    ''' </summary>
    Public Sub SDG_Event_CurrentCellChanged(ByVal Enabled As Boolean)
        Try
            If _DG_Parent Is Nothing Then
                _DG_Parent = _DG.Parent
            End If
            _DG_Parent.EventCurrentCellChangedEnabled = Enabled
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the select list of a full SELECT with the registered fields, but only when the text
    ''' contains both "FROM" and "*". Otherwise it returns FromOption and WhereOption unchanged.
    ''' With no fields the two-space seed trims to empty, and FromOption is also returned as is.
    ''' </summary>
    Public Function GeneraQueryString_FromFieldDataGrids(ByVal IsDetail As Boolean, ByVal FromOption As String, ByVal WhereOption As String) As String
        Dim IF1 As Integer = InStr(UCase(FromOption), "FROM")
        Dim IN1 As Integer = InStr(FromOption, "*")
        If IN1 = 0 Or IF1 = 0 Then
            Return FromOption & " " & WhereOption
        End If
        Dim StrWhere As String
        StrWhere = "  "
        Dim Fields As New Microsoft.VisualBasic.Collection

        If IsDetail Then
            Fields = FieldsDataGridsDetails
        Else
            Fields = FieldsDataGridsMaster
        End If
        Dim FDG As FieldDataGrid
        For Each FDG In Fields
            If Conv(FDG.FieldName, VariantType.String, "") <> "" Then
                Dim IF2 As Integer = 0
                ' Matching is case-insensitive substring search. "TABLE.FIELD" is tried first,
                ' then the bare field name.
                IF2 = InStr(UCase(FromOption), UCase(FDG.TabName) & "." & UCase(FDG.FieldName))
                If IF2 = 0 Then
                    IF2 = InStr(UCase(FromOption), UCase(FDG.FieldName))
                End If
                ' A field not found in the original select list (found nowhere, or only after
                ' FROM) is added as TabName.FieldName.
                If IF2 = 0 Or IF2 > IF1 Then
                    StrWhere &= FDG.TabName & "." & FDG.FieldName & ", "
                Else
                    ' Otherwise the comma-separated item that contains the match is copied whole,
                    ' so expressions and aliases survive. The scan starts after "SELECT". In
                    ' "SELECT *, QTA*PREZZO AS TOT FROM R" a field TOT copies " QTA*PREZZO AS TOT
                    ' ".
                    Dim Iaux As Integer = 6
                    Dim Iaux1 As Integer
                    Do
                        Iaux1 = InStr(Iaux + 1, FromOption, ",")
                        If Iaux1 = 0 Then Iaux1 = IF1
                        If Iaux1 > IF2 Then
                            StrWhere &= Mid(FromOption, Iaux + 1, Iaux1 - (Iaux + 1)) & ", "
                            Exit Do
                        Else
                            If Iaux1 = IF1 Then
                                Exit Do
                            Else
                                Iaux = Iaux1
                            End If
                        End If
                    Loop
                End If

            End If
        Next FDG
        'Tolgo l'ultima ", "
        StrWhere = StrWhere.Substring(0, StrWhere.Length - 2)

        ' Keeps everything from FROM onward and puts the rebuilt list in front of it.
        If Conv(StrWhere, VariantType.String, "") <> "" Then
            FromOption = "SELECT " & StrWhere & " " & Mid(FromOption, IF1)
        End If

        Return FromOption & " " & WhereOption
    End Function

    ''' <summary>
    ''' Saves master changes. It returns ErrInt codes for three preconditions: no changes, no master
    ''' table, or a database that cannot be updated. Otherwise it returns the DBMaster result.
    ''' </summary>
    Public Function WriteMaster(Optional ByVal ColPK() As String = Nothing) As Integer
        'WRITEMASTER Se i campi che devono essere salvati appartengono tutti 
        '            alla tabella principale fa salvare automaticamente senza 
        '            bisogno di definire i campi; se, invece stanno anche su altre
        '            tabelle usa il salvataggio manuale con i campi definiti 
        '            nella DataDefinition e visibili.

        If _DBM.DS.HasChanges = False Then
            WriteMaster = ErrInt.DataGrid_NoWriteMaster 'NO DATASET CHANGES
            Exit Function
        End If
        If _MasterTable = "" Then
            WriteMaster = ErrInt.DataGrid_NoMasterTable 'MASTER TABLE NOT DEFINED
            Exit Function
        End If
        If IsDBUpdatable() = False Then
            WriteMaster = ErrInt.ModifyDBNotAllowed 'DATABASE NON AGGIORNABILE
            Exit Function
        End If
        'RESETTA CAMPI VUOTI DELL'ULTIMAINSERT PER NON FARLI SALVARE
        TogliUltimaRigaVuota()

        ' R stays 0 unless a primary key is given and one of the checked field definitions belongs
        ' to a table other than the master.
        Dim R As Integer = 0
        If Not ColPK Is Nothing Then

            'ATTENZIONE:
            'PER SEMPLIFICARE HO CONSIDERATO CHE SE IL PRIMARY KEY VIENE DEFINITO 
            'SOLO LA TABELLA PRINCIPALE DEVE PROVARE AD AGGIORNARE SOLO LA TABELLA PRINCIPALE
            Dim A As Integer = _DBM.MaxColumns
            'VERIFICA SE ESISTE UN CAMPO DEFINITO DA UNA TABELLA DIVERSA DALLA TABELLA MASTER
            For y As Integer = 1 To A
                Console.WriteLine(FieldsDataGridsMaster(y).GetType.ToString)
                With CType(FieldsDataGridsMaster(y), FieldDataGrid)
                    If Conv(.TabName, VariantType.String, "") <> Conv(_MasterTable, VariantType.String, "") Then
                        R = -1
                        Exit For
                    End If
                End With
            Next
        End If

        Try

            ' The automatic update is tried first. The manual update is used when that returns
            ' 210, or straight away when fields from other tables are involved.
            If R = 0 Then
                WriteMaster = _DBM.UpdateDataset(False)

                'NON RIESCO A MODIFICARE LA TABELLA PER QUALCHE CAMPO O A CAUSA DI PK MULTI TABELLA
                'RIPROVO CON QUELLO MANUALE
                If WriteMaster = 210 Then
                    WriteMaster = _DBM.UpdateDataset_Manual(_MasterTable, ColPK, FieldsDataGridsMaster, "")
                End If
            Else
                WriteMaster = _DBM.UpdateDataset_Manual(_MasterTable, ColPK, FieldsDataGridsMaster, "")
            End If
        Catch Ex As Exception
            ' Exceptions are logged and turned into DbCommandFailed instead of being rethrown.
            Dim EJ As New Errore
            EJ.ManagedInternalError("", Me.GetType.ToString, ErrInt.DbCommandFailed, Ex.Message, Nothing, False)
            WriteMaster = ErrInt.DbCommandFailed
        End Try


    End Function
    ''' <summary>
    ''' Removes every "MASTER." prefix, so "ORDINI.NUM" becomes "NUM" when the master table is
    ''' ORDINI.
    ''' </summary>
    Private Function WriteMaster_AncheTabella(ByVal NomeCampo As String) As String
        If InStr(NomeCampo, _MasterTable) > 0 Then
            NomeCampo = Replace(NomeCampo, _MasterTable & ".", "")
        End If
        Return NomeCampo
    End Function
    ''' <summary>
    ''' Builds a SELECT from the field collection and writes it to QueryStringMaster or
    ''' QueryStringDetails. With no fields the result is an empty string.
    ''' </summary>
    Private Sub GeneraQueryString(ByVal IsDetails As Boolean, ByVal sFrom As String, ByVal sWhere As String)
        Dim StrQuery As String = ""
        Dim Fields As New Microsoft.VisualBasic.Collection
        If IsDetails Then
            Fields = FieldsDataGridsDetails
        Else
            Fields = FieldsDataGridsMaster
        End If
        ' For updatable masters, a "WHERE 0 = 1" query reads only the table structure. Every
        ' column not yet defined (matched by name, ignoring case and table) is registered as
        ' hidden: width -1 and description ".". Those new entries join the master collection that
        ' the loop below reads.
        If MasterUpdatable Then
            'AGGIUNGE COME NASCOSTI I CAMPI DELLA TABELLA MASTER NON DEFINITI
            Dim StrStruttura As String = "SELECT * FROM " & MasterTable & " WHERE 0 = 1"
            Dim DBS As New DBMaster(Nothing, Nothing, StrStruttura, False, Nothing, True)
            For Each Colonna As DataColumn In DBS.DS.Tables(0).Columns
                Dim NomeColonna As String = Colonna.ColumnName
                For Each FDG As FieldDataGrid In Fields
                    If NomeColonna.ToUpper = FDG.FieldName.ToUpper Then
                        NomeColonna = ""
                        Exit For
                    End If
                Next
                If NomeColonna <> "" Then
                    CreateDataGridField(NomeColonna, "", ".", False, 0, -1)
                End If
            Next
            DBS.Close()
        End If
        If Fields.Count > 0 Then
            StrQuery = "SELECT "
            Dim N As Integer = 0
            For Each FDG As FieldDataGrid In Fields
                N = N + 1
                ' Formula fields are emitted verbatim. GeneraStileGriglia later turns them into
                ' DataColumn expressions.
                If FDG.IsFormula Then
                    StrQuery &= FDG.FieldName & ", "
                    ' Master fields with ComputeTotalString also add a SUM entry to
                    ' FieldsDataGridsTotal, which SetMaster uses in grouped mode.
                    If FDG.ComputeTotalString <> "" And Not IsDetails Then
                        Dim FDGTot As FieldDataGrid = FDG
                        FDGTot.FieldName = "SUM(" & DB_NomeCampo_SenzaFormulaAS(FDG.FieldName, True) & ") AS '" & DB_NomeCampo_SostCarSpeciali(FDG.Description) & "' "
                        FDGTot.ComputeTotalString = ""
                        FDGTot.IsFormula = False
                        FieldsDataGridsTotal.Add(FDGTot)
                    End If
                Else
                    ' Aggregates and the constant forms "(0)" and "('')" are copied as written;
                    ' every other field is qualified with its table.
                    If Left(FDG.FieldName, 4) = "SUM(" Then
                        StrQuery &= FDG.FieldName & ", "
                    ElseIf Conv(FDG.FieldName, VariantType.String, "") = "COUNT" Then
                        ' The COUNT name expands to COUNT(*), so fields ORDINI.NUM and COUNT give
                        ' "SELECT ORDINI.NUM, COUNT(*) AS 'Numero Righe' FROM ...".
                        StrQuery &= "COUNT(*) AS 'Numero Righe', "
                    ElseIf Left(FDG.FieldName, 3) = "(0)" Then
                        StrQuery &= FDG.FieldName & ", "
                    ElseIf Left(FDG.FieldName, 4) = "('')" Then
                        StrQuery &= FDG.FieldName & ", "
                    Else
                        StrQuery &= FDG.TabName & "." & FDG.FieldName & ", "
                    End If
                    If FDG.ComputeTotalString <> "" And Not IsDetails Then
                        Dim FDGTot As FieldDataGrid = FDG
                        FDGTot.FieldName = "SUM(" & DB_NomeCampo_SenzaFormulaAS(FDG.TabName & "." & FDG.FieldName, False) & ") AS '" & DB_NomeCampo_SostCarSpeciali(FDG.Description) & "' "
                        FDGTot.ComputeTotalString = ""
                        FieldsDataGridsTotal.Add(FDGTot)
                    End If
                End If
            Next
            'Tolgo l'ultima ", "
            StrQuery = StrQuery.Substring(0, StrQuery.Length - 2)
            ' The search ignores case. Text before "FROM" is dropped; with no "FROM" the
            ' prefix is added, so "T1 JOIN T2 ON ..." becomes "FROM T1 JOIN T2 ON ...".
            Dim PosFrom As Integer = InStr(UCase(sFrom), "FROM")
            If PosFrom > 0 Then
                sFrom = Mid(sFrom, PosFrom)
            Else
                sFrom = "FROM " & sFrom
            End If
            StrQuery = StrQuery & " " & sFrom & " " & sWhere
        End If
        ' Details queries go to QueryStringDetails; master queries overwrite QueryStringMaster.
        If IsDetails Then
            QueryStringDetails = StrQuery
        Else
            QueryStringMaster = StrQuery
        End If
    End Sub
    ''' <summary>
    ''' Styles the bound columns from the field list. Field n in the collection styles grid column
    ''' n-1, so collection order must match the SELECT order.
    ''' </summary>
    Private Sub GeneraStileGriglia(ByVal IsDetails As Boolean)
        'I TESTI DEI CAMPI DEVONO ESSERE UNA SINGOLA RIGA
        Dim Fields As New Microsoft.VisualBasic.Collection
        ' Details use the next DataSet table index. _DBM.IT is reset to 0 at the end.
        If IsDetails Then
            Fields = FieldsDataGridsDetails
            _N_TAB_DETAILS = _N_TAB_DETAILS + 1
            _DBM.IT = _N_TAB_DETAILS
        Else
            ' A master grid is read-only unless it was built as updatable.
            If MasterUpdatable Then
                _DG.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            End If
            _DG.ReadOnly = True
            If MasterUpdatable Then
                _DG.ReadOnly = False
            End If
            Fields = FieldsDataGridsMaster
        End If

        Try
        Catch ex As Exception
        End Try
        _DG.Font = New Font(_DG.Font, FontStyle.Bold)

        _DG.ColumnHeadersDefaultCellStyle.BackColor = GBL_COLOR_BUTTONB
        _DG.ColumnHeadersDefaultCellStyle.ForeColor = GBL_COLOR_BUTTONF
        _DG.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised
        _DG.CellBorderStyle = DataGridViewCellBorderStyle.Raised
        _DG.GridColor = Color.Black
        _DG.RowHeadersVisible = True
        _DG.RowHeadersWidth = 30
        _DG.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        _DG.MultiSelect = True
        _DG.DefaultCellStyle.WrapMode = DataGridViewTriState.False


        _DG.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText

        _DG.ScrollBars = System.Windows.Forms.ScrollBars.Both
        ' Only updatable grids let the user add and delete rows. Reordering columns is allowed
        ' only when the grid is not updatable.
        _DG.AllowUserToAddRows = MasterUpdatable
        _DG.AllowUserToDeleteRows = MasterUpdatable
        _DG.AllowUserToOrderColumns = Not (MasterUpdatable)

        If Fields.Count > 0 Then
            Dim K As Integer = 0, Col As DataGridViewTextBoxColumn
            Dim FieldDG As FieldDataGrid
            'NOTA BENE:
            'GLI INDICI DI COLONNA DEL DATAGRID SEGUONO L'ORDINE DEI CAMPI NELLA COLLECTION
            For Each FieldDG In Fields
                Try
                    Dim Campo As String = FieldDG.FieldName
                    ' For "expr AS name", the DataSet column is looked up by the name after " AS
                    ' ".
                    Dim I As Integer = InStr(UCase(FieldDG.FieldName), " AS ")
                    If I <> 0 Then
                        Campo = Mid(FieldDG.FieldName, I + 4)
                    End If
                    ' A formula's text before " AS " becomes the DataColumn Expression, so
                    ' "QTA*PREZZO AS TOT" makes column TOT compute QTA*PREZZO. A formula without "
                    ' AS " is reported as a developer error.
                    If FieldDG.IsFormula Then
                        If I = 0 Then
                            Dim Ez As New Errore
                            Ez.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, "Formato campo formula " & FieldDG.FieldName & " (" & FieldDG.Description & ") non valido. Deve essere nel formato '(formula) as nomecampo'", Nothing, False)
                        End If
                        Dim TCol As DataColumn
                        TCol = _DBM.DS.Tables(_DBM.IT).Columns(Campo)
                        Try
                            TCol.Expression = Mid(FieldDG.FieldName, 1, I - 1)
                        Catch ex As Exception
                            Dim Em As New Errore
                            Em.UnExpectedError(ErrInt.Developer, "Fallito caricamento Expression della formula " & FieldDG.FieldName & " (" & FieldDG.Description & ")", Nothing, True, False)
                        End Try
                    End If
                    ' An empty description leaves the bound column's name and header as
                    ' DataGridView generated them.
                    If FieldDG.Description <> "" Then
                        _DG.Columns(K).Name = FieldDG.FieldName
                        _DG.Columns(K).HeaderText = FieldDG.Description
                    End If
                    _DG.Columns(K).Visible = True
                    ' A width of -1 hides the column. A positive width is used as pixels. A width
                    ' of 0 means the width comes from MaxLength at 8 pixels per character.
                    If FieldDG.Width <> 0 Then
                        If FieldDG.Width = -1 Then
                            _DG.Columns(K).Width = 0
                            _DG.Columns(K).Visible = False
                        Else
                            _DG.Columns(K).Width = FieldDG.Width
                        End If
                    Else
                        ' MaxLength below 7 gives 56 pixels, and below 100 gives MaxLength times
                        ' 8: 20 gives 160. On read-only grids, values over 30 are capped at 240
                        ' pixels with wrapping, and values of 100 or more always are.
                        If FieldDG.MaxLength <> 0 Then
                            If FieldDG.MaxLength < 7 Then
                                _DG.Columns(K).Width = 7 * 8
                            ElseIf FieldDG.MaxLength < 100 Then
                                _DG.Columns(K).Width = FieldDG.MaxLength * 8
                                If IsMasterUpdatable() = False And FieldDG.MaxLength > 30 Then
                                    _DG.Columns(K).Width = 30 * 8
                                    'PER ANDARE A CAPO AUTOMATICAMENTE SULLE RIGHE LUNGHE
                                    _DG.Columns(K).DefaultCellStyle.WrapMode = DataGridViewTriState.True
                                End If
                            Else
                                _DG.Columns(K).Width = 30 * 8
                                'PER ANDARE A CAPO AUTOMATICAMENTE SULLE RIGHE LUNGHE
                                _DG.Columns(K).DefaultCellStyle.WrapMode = DataGridViewTriState.True
                            End If
                        End If
                    End If

                    _DG.Columns(K).SortMode = DataGridViewColumnSortMode.NotSortable

                    ' Sorting needs AllowSort, plus either a grid that is not updatable or the
                    ' sorting option passed to the constructor.
                    If FieldDG.AllowSort Then
                        If MasterUpdatable = False Or MasterUpdatable_AllowSorting Then
                            _DG.Columns(K).SortMode = DataGridViewColumnSortMode.Automatic
                        End If
                    End If

                    'PER ALLINEARE LA COLONNA IN CASO DI CAMPI INTEGER, DOUBLE ......

                    Dim Tipo As String
                    ' The type is read from DataSet column K, which assumes table columns and grid
                    ' columns are in the same order.
                    Tipo = _DBM.DS.Tables(_DBM.IT).Columns(K).DataType.ToString()
                    'CONTROLLA IL TIPO DI CAMPO PER ALLINEARE LA COLONNA AL MEGLIO
                    Select Case Tipo
                        Case "System.String"
                        Case "System.Decimal", "System.Double", "System.Single", "System.Integer", "System.Long", "System.Int16", "System.Int32", "System.Int64"
                            _DG.Columns(K).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            ' Numeric columns are right-aligned. A field Format wins. Otherwise
                            ' read-only grids use the global Single or Double format, and editable
                            ' grids keep raw values.
                            If FieldDG.Format <> "" Then
                                _DG.Columns(K).DefaultCellStyle.Format = FieldDG.Format
                            Else
                                If _DG.ReadOnly Then
                                    If Tipo = "System.Single" Then
                                        _DG.Columns(K).DefaultCellStyle.Format = GBL_FORMAT_SINGLE
                                    End If
                                    If Tipo = "System.Double" Or Tipo = "System.Decimal" Then
                                        _DG.Columns(K).DefaultCellStyle.Format = GBL_FORMAT_DOUBLE
                                    End If
                                End If
                            End If
                    End Select
                    K = K + 1
                Catch ex As Exception
                    Dim EK As New Errore
                    EK.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, "Column not found : " & FieldDG.FieldName & " (" & FieldDG.Description & ")" & vbCrLf & vbCrLf & ex.Message, Nothing, False)
                End Try
            Next
        End If
        If IsDetails Then
            _DBM.IT = 0 'PER INDICARE CHE SI è UTILIZZATO SU DETAILS
        End If
    End Sub


#Region "EXPORT HTML DATAGRID"
    ''' <summary>
    ''' Returns the grid as an HTML table with encoded text and, when a path is given, also writes
    ''' it there. Header widths come from the visible-column list, rebuilt with a 10000-character
    ''' limit.
    ''' </summary>
    Public Function ExportToHtml(Optional ByVal Stream As String = "") As StringBuilder
        'PASSA AL CONTAINER ESTERNO IL NOME DEL FILE IN OGNI CASO
        Dim DataGrid As DataGridView = _DG
        Dim HTMLCode As New StringBuilder("")
        Dim StartTableTag As String = "<table border='1'>"
        Dim EndTableTag As String = "</table>"
        Dim StartHeaderRowTag As String = "<tr>"
        Dim EndHeaderRowTag As String = "</tr>"
        Dim StartHeaderColumnTag As String = "<td align='center' bgcolor='#cccccc'><b>"
        Dim EndHeaderColumnTag As String = "</b></td>"
        Dim StartBodyCellTag As String = "<td align='center'>"
        Dim EndBodyCellTag As String = "</td>"

        'MAXCHAR ORIGINALE 131
        SetVisibleCol_FromDataGridColumnStyle(10000)

        HTMLCode.Append(StartTableTag.ToString)
        HTMLCode.Append(StartHeaderRowTag.ToString)
        Dim Dgd As FieldDataGrid = Nothing
        For Each Dgd In Visible_FieldsDataGrid
            HTMLCode.Append(StartHeaderColumnTag.ToString)
            HTMLCode.Append(System.Net.WebUtility.HtmlEncode(Dgd.Description))
            HTMLCode.Append(EndHeaderColumnTag.ToString)
        Next
        HTMLCode.Append(EndHeaderRowTag.ToString)

        '<--STAMPA INTESTAZIONE TABELLA  
        Dim MAX_righe, MAX_colonne, RIGA, COLONNA As Integer
        MAX_righe = CalcolaMaxRighe()
        MAX_colonne = CalcolaMaxColonne()
        Dim Str As String
        For RIGA = 0 To MAX_righe - 1
            HTMLCode.Append(StartHeaderRowTag.ToString)
            COLONNA = 0
            ' Without visible fields, every grid column is exported as raw text. Otherwise each
            ' visible field is formatted by its table column type.
            If Visible_FieldsDataGrid.Count = 0 Then
                For COLONNA = 0 To MAX_colonne - 1
                    Str = Conv(GetCellValue(RIGA, COLONNA), VariantType.String, "")
                    HTMLCode.Append(StartBodyCellTag.ToString)
                    HTMLCode.Append(System.Net.WebUtility.HtmlEncode(Str))
                    HTMLCode.Append(EndBodyCellTag.ToString)
                Next
            Else
                For Each Dgd In Visible_FieldsDataGrid
                    COLONNA = COLONNA + 1
                    Dim Num_car As Integer 'N° di caratteri della colonna
                    Dim SVal As String  'String Formattata
                    Num_car = Dgd.Width

                    Try
                        Select Case _DBM.DS.Tables(_DBM.IT).Columns(Dgd.FieldName).DataType.ToString()

                            Case "System.Single"
                                Dim ValoreNumerico As Double
                                ValoreNumerico = Conv(GetCellValue(RIGA, Dgd.MaxLength), VariantType.Single, "")
                                SVal = String.Format(GBL_FORMAT_SINGLE_S, ValoreNumerico)
                                SVal = SVal.PadLeft(Num_car) 'Allineo a destra
                            Case "System.Double"
                                Dim ValoreNumerico As Double
                                ValoreNumerico = Conv(GetCellValue(RIGA, Dgd.MaxLength), VariantType.Double, "")
                                SVal = String.Format(GBL_FORMAT_DOUBLE_S, ValoreNumerico)
                                SVal = SVal.PadLeft(Num_car) 'Allineo a destra
                            Case "System.DateTime"
                                SVal = Conv(GetCellValue(RIGA, Dgd.MaxLength), VariantType.String, "")
                                SVal = ConvSSFixedLength(SVal, Num_car, False)
                                ' For paths ending in "XLS", dates become dd-MMM-yy, and Italian
                                ' month abbreviations are swapped for English ones, so "mag"
                                ' becomes "may".
                                If UCase(Right(Stream, 3)) = "XLS" Then
                                    Dim DN As Date
                                    DN = (Conv(GetCellValue(RIGA, Dgd.MaxLength), VariantType.Date, ""))
                                    SVal = Format(DN, "dd-MMM-yy")
                                    SVal = SVal.Replace("gen", "jan")
                                    SVal = SVal.Replace("mag", "may")
                                    SVal = SVal.Replace("giu", "jun")
                                    SVal = SVal.Replace("lug", "jul")
                                    SVal = SVal.Replace("ago", "aug")
                                    SVal = SVal.Replace("set", "sep")
                                    SVal = SVal.Replace("ott", "oct")
                                    SVal = SVal.Replace("dic", "dec")
                                End If

                            Case Else
                                SVal = Conv(GetCellValue(RIGA, Dgd.MaxLength), VariantType.String, "")
                                SVal = ConvSSFixedLength(SVal, Num_car, False)
                        End Select

                    Catch ex As Exception
                        ' Any formatting error exports a blank cell of the column width.
                        SVal = ConvSSFixedLength("", Num_car, False)

                    End Try

                    HTMLCode.Append(StartBodyCellTag.ToString)
                    HTMLCode.Append(System.Net.WebUtility.HtmlEncode(SVal))
                    HTMLCode.Append(EndBodyCellTag.ToString)
                Next
            End If
            HTMLCode.Append(EndHeaderRowTag.ToString)
        Next

        HTMLCode.Append(EndTableTag.ToString)

        ' An empty path skips writing and only returns the markup.
        If Stream <> "" Then
            Dim S(0) As String
            S(0) = HTMLCode.ToString
            IOWriteTextFile(Stream, S, False, False)
            ExecuteWinCmd(Stream, "", False, True)
        End If
        Return HTMLCode
    End Function

#End Region
#Region "GESTIONE DI UN DATAGRID IN ASSOCIAZIONE A UN ALTRO DATAGRID"
    ''' <summary>
    ''' Builds a name from the grid's own name prefixed by each ancestor's name: "DG1" in panel "P1"
    ''' on form "F1" gives "F1_P1_DG1".
    ''' </summary>
    Function GetUniqueGridName() As String
        Dim DG As DataGridView = _DG
        Dim Nome As String = DG.Name
        Dim ctrlCorrente As Object = DG
        Try
            ' The loop has no exit test. It ends when the top parent is reached and reading a
            ' member of Nothing throws, which the empty catch absorbs.
            Do
                ctrlCorrente = ctrlCorrente.Parent
                Nome = ctrlCorrente.name & "_" & Nome
            Loop
        Catch EW As Exception
        End Try
        Return Nome
    End Function
    ''' <summary>
    ''' Writes every grid column, hidden ones included, as tab-separated lines. The file name comes
    ''' from GetUniqueGridName, which PasteGrid uses to find the same file.
    ''' </summary>
    Function CopyGrid() As String
        Dim DG As DataGridView = _DG
        Dim Stream As String = APPLICATION_PATH & "\" & GetUniqueGridName() & ".TXT"
        Dim CopyString As String = ""
        Dim MAX_righe, MAX_colonne, RIGA, COLONNA As Integer
        MAX_righe = CalcolaMaxRighe()
        MAX_colonne = CalcolaMaxColonne()
        For RIGA = 0 To MAX_righe - 1
            For COLONNA = 0 To MAX_colonne - 1
                Dim Str As String = Conv(GetCellValue(RIGA, COLONNA), VariantType.String, "")
                CopyString &= Str & vbTab
            Next
            CopyString &= vbCrLf
        Next
        If Stream <> "" Then
            Dim S(0) As String
            S(0) = CopyString.ToString
            IOWriteTextFile(Stream, S, False, False)
        End If
        Return CopyString
    End Function

    Sub PasteGrid()
        Dim Stream As String = APPLICATION_PATH & "\" & GetUniqueGridName() & ".TXT"
        If IOExist(Stream) = False Then
            Messaggio("Griglia non trovata.", "", True, False, False)
            Exit Sub
        End If
        Dim DG As DataGridView = _DG
        ' The table row count is taken before pasting, so new rows go after the existing data.
        Dim Num_table_rows As Integer = _DBM.DS.Tables(_DBM.IT).Rows.Count
        Try
            Dim PasteString() As String = IOReadTextFile(Stream, False)
            Dim MAX_rows As Integer = UBound(PasteString)
            Dim MAX_colonne, RIGA, COLONNA As Integer
            MAX_colonne = CalcolaMaxColonne()
            RIGA = 0
            COLONNA = 0

            For RIGA = 0 To MAX_rows - 1
                ' For each line a blank DataRow is inserted, and then each tab-separated field is
                ' written into the grid cell for that row. Per-cell failures are ignored.
                InserisciRigaVuota(Num_table_rows + RIGA + 1)
                For COLONNA = 0 To MAX_colonne - 1
                    Try
                        SetValueToCell(Num_table_rows + RIGA, COLONNA, CampoMemoRigaColonna(PasteString(RIGA), 1, COLONNA + 1, vbTab))
                    Catch ex As Exception

                    End Try
                Next
            Next
        Catch ex As Exception
            Dim EJ As New Errore
            EJ.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, ex.Message, Nothing, False)
        End Try

    End Sub

#End Region
    'DET
    Public Sub SetDetails(ByVal ColJoinMaster As String, ByVal ColJoinDetail As String, Optional ByVal FromOption As String = "", Optional ByVal WhereOption As String = "", Optional ByVal CaptionDetails As String = "DETTAGLI")
        ' Wraps single join columns in one-element arrays for the array overload.
        Dim JCM(0), JCD(0) As String
        JCM(0) = ColJoinMaster
        JCD(0) = ColJoinDetail

        SetDetails(JCM, JCD, FromOption, WhereOption, CaptionDetails)
    End Sub

    ''' <summary>
    ''' Prepares the details for a master/detail pair. The two join lists must have the same upper
    ''' bound, or a developer error is reported and nothing is changed.
    ''' </summary>
    Public Sub SetDetails(ByVal ColJoinMaster() As String, ByVal ColJoinDetail() As String, Optional ByVal FromOption As String = "", Optional ByVal WhereOption As String = "", Optional ByVal CaptionDetails As String = "DETTAGLI")

        Dim SELECTDETAILS1 As String, SELECTDETAILS As String, S As String
        Dim SELECTDETAILS_TOTAL As String = "" 'PER CAMPI TOTALI
        Dim CNT As Integer
        Dim X As Integer, I As Integer

        Dim DATSQN As String
        'CAMPI JOIN

        Dim MasterJoinStr As String = ""
        Dim DetailJoinStr As String = ""

        If UBound(ColJoinMaster) <> UBound(ColJoinDetail) Then
            Dim Em As New Errore
            Em.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, "Records join field number incorrect. This must be same", Nothing, False)
            Exit Sub
        End If

        'X INDICA IL NUMERO totale DI COLONNE INSERITE NELLA CLAUSOLA JOIN TRA I 
        'due DATASET MASTER E DETAIL
        X = -1


        If UBound(ColJoinMaster) >= 0 Then
            For CNT = 0 To UBound(ColJoinMaster)
                X = X + 1

            Next
        End If
        'SE NON DEFINITO, DETERMINA LA TABELLA DETTAGLI IN BASE AL NOME CAPTION
        If _MasterTable = "" Then
            ' Without a master table name, the master caption is used as the name.
            _MasterTable = _CaptMaster
        End If
        ' The default caption "DETTAGLI" leaves the details caption and table unchanged. Any other
        ' caption sets both, with the table named "T_" plus the caption.
        If CaptionDetails <> "DETTAGLI" Then 'PER NON CAMBIARE TROPPO REGISTRAZIONI GIA' FATTE
            'DETTAGLI NON DEFINITO
            If FromOption = "" Then
                _CaptDetails = CaptionDetails
                _DetailsTable = "T_" & CaptionDetails
            Else
                _CaptDetails = CaptionDetails
                _DetailsTable = "T_" & CaptionDetails
            End If
        End If


        'TABELLA MASTER & DETTAGLIO
        _CaptDetails = UCase(_CaptDetails)
        'CAMPI DETTAGLI INSERITI SULLA MASCHERA
        For I = 0 To FieldsDataGridsDetails.Count - 1
            ' The Collection is 1-based, hence I + 1.
            DATSQN = FieldsDataGridsDetails(I + 1).FieldName 'LEGGE IL NOME DEL CONTROLLO
            S = S & "," & DetailsTable & "." & DATSQN
            SELECTDETAILS_TOTAL = SELECTDETAILS_TOTAL & ",SUM(" & DetailsTable & "." & DATSQN & ")" & vbCrLf
        Next
        'CONSIDERARE TUTTI I CAMPI DELLA TABELLA MASTER
        If UBound(ColJoinMaster) >= 0 Then
            For I = 0 To UBound(ColJoinMaster)
                S = S & "," & MasterTable & "." & ColJoinMaster(I)
                'IN QUESTO CASO NON DEVO INSERIRE FUNZIONE SUM()
                SELECTDETAILS_TOTAL = SELECTDETAILS_TOTAL & "," & MasterTable & "." & ColJoinMaster(I) & vbCrLf
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the 0-based position of the field in the chosen collection, which matches the grid
    ''' column index set by GeneraStileGriglia. The name is translated first and compared with exact
    ''' case.
    ''' </summary>
    Public Function GetColumnNumber(ByVal ColumnName As String, Optional ByVal IsDetails As Boolean = False) As Integer

        'RESTITUISCE IL NUMERO DI COLONNA
        ColumnName = Traduci(ColumnName, GlobalLanguage.Unknown, True, True, False)
        Dim Fields As New Microsoft.VisualBasic.Collection
        If IsDetails Then
            Fields = FieldsDataGridsDetails
        Else
            Fields = FieldsDataGridsMaster
        End If
        Dim FieldDG As FieldDataGrid
        Dim index As Integer = 0
        For Each FieldDG In Fields
            If FieldDG.FieldName = ColumnName Then
                Return index
            End If
            index = index + 1
        Next
        ' An unknown name also returns 0, the same as the first column.
        Return 0
    End Function
End Class
