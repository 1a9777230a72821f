Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Imports System.IO.File
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Text

Imports System.ComponentModel
Imports System.Xml
Imports System.Web.Mail
Imports System.Net.Mail
Imports System.Web.UI.WebControls


Partial Public Class DBMaster

    Inherits ClsB_Base.DBReader

    ''' <summary>
    ''' Taken from the constructor's bTracciaErrori argument; the constructor is the only place in
    ''' this class that assigns it.
    ''' </summary>
    Dim TracciaGliErrori As Boolean = True
    ''' <summary>
    ''' Every navigation, read and write in this class addresses DS.Tables(IT).Rows(IR). NewQS and
    ''' the DataSet property replace DS with a new object, so a DataSet reference a caller took
    ''' earlier no longer follows this object afterwards.
    ''' </summary>
    Public DS As DataSet
    ''' <summary>
    ''' IT selects the table of DS that all members work on. TableIndex, NewQS_Posiziona and the
    ''' DataSet setter are the places that change it, and each of them leaves it at a table index
    ''' that exists.
    ''' </summary>
    Friend IT As Integer = 0
    ''' <summary>
    ''' IR is the current row of table IT and is exposed as RowIndex. It is -1 after a load or a
    ''' Read on an empty table. MoveFirstRow, MoveNextRow, MovePreviousRow and MoveLastRow keep it
    ''' between 0 and Rows.Count - 1.
    ''' </summary>
    Friend IR As Integer = 0

    ''' <summary>
    ''' Bindings between column names and UI controls, added by CreateControlField in call order and
    ''' emptied by ClearControlField. ShowRowControlField copies the current row into them,
    ''' WriteRowControlField builds SQL from them, and GetControl and CleanControls walk them. For
    ''' the show and write paths, each FieldName has to be a column of table IT.
    ''' </summary>
    Private _FieldControls As New Collection

    ''' <summary>
    ''' WriteRowControlField fills these on every call. UltimoRecordGestito gets one
    ''' Cls_FieldSQLCommand per bound control, and UltimoRecordGestito_PK gets only those of
    ''' primary-key controls. FindRecord_WinForm reads the full list back to pick key values.
    ''' </summary>
    Private UltimoRecordGestito_PK, UltimoRecordGestito As New Collection
    ''' <summary>
    ''' After a write, the primary-key values of the touched record are copied into the one list
    ''' that matches the statement run. Refresh reads LastRecordInsert and LastRecordDeleted to
    ''' decide when its reload loop can stop, and then clears all three.
    ''' </summary>
    Public LastRecordInsert, LastRecordUpdated, LastRecordDeleted As New Collection
    ''' <summary>
    ''' Message of the last exception caught in Execute. WriteDetails appends it to the text of the
    ''' exception it raises for a failed command.
    ''' </summary>
    Private LastError As String = ""

    ' ====================================================================

    ' ====================================================================
    Friend bSetControlField As Integer = 0
    ''' <summary>
    ''' Stores the flag as 1 or 0 in bSetControlField. Every navigation method calls it with False
    ''' before moving.
    ''' </summary>
    Private Sub SetControlField(ByVal Value As Boolean)
        bSetControlField = CInt(IIf(Value, 1, 0))
    End Sub

    ' Codici restituiti dalle scritture (0 = nessun errore)
    Private Const no_err As Integer = ErrInt.NoErr
    ''' <summary>
    ''' Some names share one code: no_err_01 and no_err_02 both give DbConnectionNotOpen, and
    ''' no_err_11 and no_err_13 both give DbUpdateFailed. A caller can tell these cases apart only
    ''' by which method it called.
    ''' </summary>
    Private Const no_err_01 As Integer = ErrInt.DbConnectionNotOpen
    Private Const no_err_02 As Integer = ErrInt.DbConnectionNotOpen
    Private Const no_err_03 As Integer = ErrInt.DbTableNotOpen
    Private Const no_err_04 As Integer = ErrInt.DbFieldNotFind
    Private Const no_err_11 As Integer = ErrInt.DbUpdateFailed
    Private Const no_err_12 As Integer = ErrInt.DbInsertFailed
    Private Const no_err_13 As Integer = ErrInt.DbUpdateFailed
    Private Const no_err_14 As Integer = ErrInt.DbDeleteFailed
    Private Const Error_DBMasterErrori As Integer = ErrInt.DbCommandFailed
    '==========================================

    Public RemoveRow_DGM As DataGridManager
    ''' <summary>
    ''' Row position in table IT that RemoveRow drops, and only when RemoveRow_DGM reports
    ''' IsInsertingLastRow. Both must be set before RemoveRow is called.
    ''' </summary>
    Public RemoveRow_Riga As Integer

    Public ElencoCampi_DGM As Collection

    ''' <summary>
    ''' When True, WriteRowControlField and WriteDetails return ModifyDBNotAllowed before touching
    ''' the database if DBFunct.IsDBUpdatable is False. Setting it to False skips that check.
    ''' </summary>
    Public VerifyAuthorization As Boolean = True

    ''' <summary>
    ''' Late-bound adapter that NewQS creates for the current query, kept here so UpdateDataset can
    ''' send changes through the same select. Until NewQS has run on the non-web-service path it
    ''' holds Nothing, and UpdateDataset with pending changes then ends in its Catch and returns
    ''' SaveDB.
    ''' </summary>
    Public DataAdapter
    ''' <summary>
    ''' NOT_USED is accepted but not read. DS starts as an empty DataSet with no tables, so members
    ''' that index DS.Tables(IT) need a query opened here or later, or a DataSet assigned, before
    ''' they are called.
    ''' </summary>
    Sub New(Optional ByVal NOT_USED As Object = Nothing, Optional ByVal CN As Object = Nothing, Optional ByVal QueryString As String = "", Optional ByVal StoredProcedure As Boolean = False, Optional ByVal Parameters As StoredProcedureParameters() = Nothing, Optional ByVal bTracciaErrori As Boolean = True)
        MyBase.New()
        TracciaGliErrori = bTracciaErrori


        DS = New DataSet()

        ' An empty QueryString skips Open, so constructing without a query does no database work.
        If QueryString <> "" Then
            Open("", CN, QueryString, StoredProcedure, Parameters)
        End If

    End Sub

    ''' <summary>
    ''' Setting ignores values past the last row, and any value on an empty table, leaving IR
    ''' unchanged. A value in range moves there and pushes the row into the bound controls. With 3
    ''' rows, setting 5 keeps the old IR, and setting 2 shows the third row.
    ''' </summary>
    Public Property RowIndex As Integer
        Get
            Return IR
        End Get
        Set(ByVal Val As Integer)
            SetControlField(False)
            If DS.Tables(IT).Rows.Count < 1 Then Exit Property
            If Val > DS.Tables(IT).Rows.Count - 1 Then Exit Property
            IR = Val
            PosizionaRiga()
        End Set
    End Property

    ''' <summary>
    ''' Switching table resets IR to 0 and clears EOF and BOF, but it does not call PosizionaRiga.
    ''' The bound controls therefore keep showing the previous table's row until the next navigation
    ''' call. Indexes past the last table are ignored.
    ''' </summary>
    Public Property TableIndex As Integer
        Get
            Return IT
        End Get
        Set(ByVal Val As Integer)
            If DS.Tables.Count < 1 Then Exit Property
            If Val > DS.Tables.Count - 1 Then Exit Property
            IT = Val
            IR = 0
            EOF = False : BOF = False
        End Set
    End Property

    ''' <summary>
    ''' Untyped, so any object can be assigned. The value must be a DataSet with at least one table,
    ''' because the setter resets IT to 0 and MoveFirstRow then reads Tables(0). MoveFirstRow also
    ''' refreshes the bound controls when that table has rows.
    ''' </summary>
    Public Property DataSet
        Get
            Return DS
        End Get
        Set(ByVal Val)
            DS = Val


            IT = 0

            MoveFirstRow()
        End Set
    End Property

    ''' <summary>
    ''' The connection the data was read through (as CN).
    ''' </summary>
    Public ReadOnly Property DB As Object
        Get
            Return CN
        End Get
    End Property

    ''' <summary>
    ''' Getting returns the live row at IT and IR, so edits made through it change DS directly.
    ''' Setting copies values column by column, matched by name, from a row that may belong to any
    ''' table. Each assignment has its own Try, so a column missing here, or a value the column
    ''' rejects, is skipped and the other columns are still copied.
    ''' </summary>
    Public Property DataRow As DataRow
        Get
            Return DS.Tables(IT).Rows(IR)
        End Get
        Set(ByVal oDataRow As DataRow)

            Try
                For Each col As DataColumn In oDataRow.Table.Columns

                    Dim colName As String = col.ColumnName
                    Try
                        Debug.WriteLine(colName)
                        DS.Tables(IT).Rows(IR)(colName) = oDataRow(colName)


                    Catch ex As Exception
                        Dim serr As String = ""
                    End Try


                Next
            Catch ex As Exception
                Dim serr As String = ""
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Reloads the data for the current query. CaricaQS runs first; DS is then replaced, either by
    ''' the web-service result or by filling through a fresh DataAdapter. NewQS_Posiziona then puts
    ''' the cursor on the first row of table 0. Any previous row position is lost, and Refresh
    ''' restores it afterwards.
    ''' </summary>
    Public Overrides Sub NewQS()
        CaricaQS()


        DS = New DataSet
        DS.Clear()


        ' In web-service mode no adapter is created, so DataAdapter keeps whatever an earlier call
        ' left in it.
        If DBFunct.WS_IsWebService = True Then
            DS = DBFunct.WS_ExecuteSelect(_QueryString)
            NewQS_Posiziona()
            Exit Sub
        End If


        DataAdapter = DBFunct.ApriDataAdapter(_QueryString, _CN)
        ' For stored procedures the select command switches type and its parameter list is cleared
        ' and rebuilt from SPPar on every load, so parameters from a previous load do not
        ' accumulate.
        If IsStoredProcedure Then
            DataAdapter.SelectCommand.CommandType = CommandType.StoredProcedure
            DataAdapter.SelectCommand.Parameters.Clear()

            Dim i As Integer
            Dim bPar As Boolean
            If Not SPPar Is Nothing Then
                For i = 0 To UBound(SPPar)
                    ' Entries whose ParName converts to an empty string are skipped. With three
                    ' entries where the second name is "", only the first and third are added,
                    ' each with its ParValue.
                    bPar = (Conv(SPPar(i).ParName, VariantType.String, "") <> "")
                    If bPar Then DataAdapter.SelectCommand.Parameters.Add(SPPar(i).ParName, SPPar(i).ParValue)
                Next
            End If
        Else
        End If

        Try
            ' Fill adds to DS the tables the command returns. A failure is logged through Errore
            ' together with the query text and does not propagate.
            DataAdapter.Fill(DS)

        Catch ex As Exception

            Dim err As New Errore

            err.ManagedInternalError("", Me.GetType.ToString, ErrInt.SaveDB, "Query failed : " & _QueryString & vbCrLf & vbCrLf & ex.Message)
            ' A failed fill can leave DS with no tables. Adding an empty one keeps NewQS_Posiziona
            ' and later members, which index Tables(0), from throwing; the cursor then ends at IR
            ' -1 with EOF and BOF set.
            If DS.Tables.Count = 0 Then DS.Tables.Add()
        End Try

        NewQS_Posiziona()


    End Sub

    ''' <summary>
    ''' Always returns to table 0. An empty table marks both ends as reached and sets IR to -1.
    ''' Otherwise the first row is shown and PrimaLettura is set, so the first Read returns this row
    ''' instead of skipping it.
    ''' </summary>
    Private Sub NewQS_Posiziona()
        IT = 0

        If DS.Tables(IT).Rows.Count = 0 Then

            EOF = True : BOF = True
            IR = -1
        Else
            IR = 0
            PosizionaRiga()
            PrimaLettura = True
        End If
    End Sub

    ''' <summary>
    ''' Same lookup as GetFieldValue, including its "???" result for a name that cannot be resolved.
    ''' </summary>
    Public Overrides Function FieldValue(FieldName)
        Return GetFieldValue(FieldName)
    End Function
    ''' <summary>
    ''' Unlike the DataRow property, an out-of-range position, such as IR -1 after an empty load,
    ''' gives Nothing instead of an exception.
    ''' </summary>
    Public Function GetDataRow() As DataRow

        Try
            Return DS.Tables(IT).Rows(IR)
        Catch ex As Exception

        Finally

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Tries up to four column names in turn and returns the first that exists in the current row:
    ''' the name as given, the name with dots replaced by underscores, the name
    ''' DB_NomeCampo_SenzaTable derives, and the name DB_NomeCampo_SenzaFormulaAS derives. For
    ''' "ORDINI.CODICE" the second try is "ORDINI_CODICE". When none resolves, or there is no
    ''' current row, the text "???" is returned instead of an error.
    ''' </summary>
    Public Overrides Function GetFieldValue(FieldName)
        Dim res
        Try
            res = DS.Tables(IT).Rows(IR).Item(FieldName)
            Return res
        Catch ex As Exception
        End Try

        ' Nome Campo con Tab.Campo
        Try
            ' Only names that contain a dot get the underscore retry. A plain name that failed
            ' above goes straight to the derived-name tries.
            If InStr(FieldName, ".") > 0 Then
                Dim tmp As String = Conv(FieldName, VariantType.String, "")
                tmp = tmp.Replace(".", "_")
                Return DS.Tables(IT).Rows(IR).Item(tmp)
            End If
        Catch ex As Exception
        End Try

        ' -----------------------------------------------------------------
        ' Prova Campo senza nome Tabella 
        ' -----------------------------------------------------------------
        Dim sCampo As String = DBFunct.DB_NomeCampo_SenzaTable(FieldName)
        ' A derived name equal to the input was already tried first, so the lookup is repeated
        ' only when the two differ.
        If FieldName <> sCampo Then
            Try
                Return DS.Tables(IT).Rows(IR).Item(sCampo)
            Catch ex As Exception
            End Try
        End If


        ' -----------------------------------------------------------------
        ' Prova Campo senza nome Formula AS 
        ' -----------------------------------------------------------------
        sCampo = DBFunct.DB_NomeCampo_SenzaFormulaAS(FieldName, False)
        If FieldName <> sCampo Then
            Try
                Return DS.Tables(IT).Rows(IR).Item(sCampo)
            Catch ex As Exception
            End Try
        End If

        Return "???"
    End Function

    ''' <summary>
    ''' Writes into the in-memory row only, which marks it Modified; nothing reaches the database
    ''' until UpdateDataset or UpdateDataset_Manual runs. Returns False when the column is unknown,
    ''' the value does not fit its type, or there is no current row. Controls are not refreshed
    ''' here; RefreshRow does that.
    ''' </summary>
    Public Function SetFieldValue(ByVal FieldName, ByVal FieldValue) As Boolean

        Try
            DS.Tables(IT).Rows(IR).Item(FieldName) = FieldValue
            Return True
        Catch ex As Exception

            Return False
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Reloads the query after a write and tries to land on the record just written; with no
    ''' current row the reload is skipped entirely. Each pass calls Wait(1), reloads, and restores
    ''' the old row index. It stops when an inserted record is found, when a deleted record is no
    ''' longer found in the database, or after one pass if neither list holds values. At most 15
    ''' passes run, and the three LastRecord lists are always cleared at the end.
    ''' </summary>
    Public Sub Refresh()

        If IR >= 0 Then
            Dim i As Integer
            For i = 1 To 15

                Wait(1)

                Dim VecchioIR As Integer = IR
                NewQS()
                ' The saved index is restored through RowIndex, which ignores it when the reloaded
                ' table is shorter. A successful FindRecordInterno then moves to the found row
                ' instead.
                RowIndex = VecchioIR
                If LastRecordInsert.Count > 0 Then
                    If FindRecordInterno(LastRecordInsert) = True Then Exit For
                ElseIf LastRecordDeleted.Count > 0 Then
                    ' FindRecordInterno returns False as soon as its database query finds no
                    ' match, which is the sign that the delete is visible.
                    If FindRecordInterno(LastRecordDeleted) = False Then Exit For
                Else
                    Exit For
                End If

            Next
        End If

        ClearCollection(LastRecordInsert)
        ClearCollection(LastRecordUpdated)
        ClearCollection(LastRecordDeleted)
    End Sub

    ''' <summary>
    ''' Shared final step of every move: clear both end flags and push the current row into the
    ''' bound controls.
    ''' </summary>
    Private Sub PosizionaRiga()
        EOF = False : BOF = False
        ShowRowControlField()
    End Sub

    ''' <summary>
    ''' Counts the rows of table IT, including rows marked Deleted. Assigning a value has no effect.
    ''' </summary>
    Public Property MaxRows As Integer
        Get
            Return DS.Tables(IT).Rows.Count
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    ''' <summary>
    ''' Column count of table IT; the setter ignores its value. UpdateDataset_Manual sizes its
    ''' per-row arrays and its column loops from this count.
    ''' </summary>
    Public Property MaxColumns As Integer
        Get
            Return DS.Tables(IT).Columns.Count
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    ''' <summary>
    ''' On an empty table nothing changes, including IR and the end flags.
    ''' </summary>
    Public Sub MoveFirstRow()
        SetControlField(False)
        If DS.Tables(IT).Rows.Count < 1 Then Exit Sub
        IR = 0
        PosizionaRiga()
    End Sub
    ''' <summary>
    ''' Re-displays the current row without moving, for example after SetFieldValue or a DataRow
    ''' assignment has changed it in memory.
    ''' </summary>
    Public Sub RefreshRow()
        SetControlField(False)
        If DS.Tables(IT).Rows.Count < 1 Then Exit Sub

        PosizionaRiga()
    End Sub


    Public Sub MoveLastRow()
        SetControlField(False)
        If DS.Tables(IT).Rows.Count < 1 Then Exit Sub
        IR = DS.Tables(IT).Rows.Count - 1
        PosizionaRiga()
    End Sub


    ''' <summary>
    ''' Finds the first binding whose FieldName matches and returns its name and control. The
    ''' special names "*PK*" and "*NOTPK*" are replaced by the name of the first primary-key
    ''' control, or the first non-key control, met in the loop, which then matches in the same pass.
    ''' With controls A (not key) and B (key), "*PK*" skips A and returns B. Returns Nothing when
    ''' nothing matches.
    ''' </summary>
    Public Function GetControl(ByVal FieldName As String) As Cls_ListFields

        For Each FC As FieldControl In _FieldControls
            If FieldName = "*PK*" Then
                If FC.PrimaryKey Then FieldName = FC.FieldName
            End If
            If FieldName = "*NOTPK*" Then
                If Not FC.PrimaryKey Then FieldName = FC.FieldName
            End If
            If FC.FieldName = FieldName Then
                Dim X As Cls_ListFields
                X.FieldName = FC.FieldName : X.FieldObject = FC.Control

                Return X
            End If
        Next
        Return Nothing
    End Function

    ' Richiede i controlli alla form e imposta 
    ' ===================================================================
    Public Function FindRecord_WinForm(Optional ByVal List() As Cls_FieldSQLCommand = Nothing) As Boolean
        ' Locates in DS the record whose key values are given. With no list, it uses the key
        ' values currently in the bound controls: WriteRowControlField in WRITECLASS mode reads
        ' every control into UltimoRecordGestito without running SQL, and each primary-key control
        ' whose value is neither empty nor "0" is appended. FindRecordInterno then queries the
        ' database and moves RowIndex. With no usable key the function returns False.
        Dim i As Integer = 0

        If List Is Nothing Then

            Dim res As Integer = WriteRowControlField("WRITECLASS")


            For Each RF As Cls_FieldSQLCommand In UltimoRecordGestito
                For Each FC As FieldControl In _FieldControls

                    If FC.FieldName = RF.FieldName Then
                        If FC.PrimaryKey Then

                            ' se sul campo è impostata la PrimaryKey 
                            Select Case Conv(RF.OriginalObject, VariantType.String, "")
                                Case "", "0"
                                    ' A key that is empty or "0" counts as not entered and is left
                                    ' out of the search. Exit For leaves only the inner loop over
                                    ' the controls.
                                    Exit For
                                Case Else
                                    ' i is raised before the ReDim, so the first key lands at
                                    ' index 1 and index 0 stays unfilled. The FieldName test below
                                    ' is what leaves such slots out of the search.
                                    i += 1
                                    ReDim Preserve List(i)
                                    List(i) = RF
                            End Select
                        End If
                        Exit For
                    End If
                Next
            Next
        End If

        Dim AL_ColPK As New Collection
        ClearCollection(AL_ColPK)

        If Not List Is Nothing Then
            For i = 0 To UBound(List)

                If Not List(i).FieldName Is Nothing Then

                    AL_ColPK.Add(List(i))
                End If

            Next
            ' Each usable entry becomes one AND condition in FindRecordInterno's WHERE clause.
            Return FindRecordInterno(AL_ColPK)
        End If
        Return False

    End Function

    ''' <summary>
    ''' At the last row this sets EOF and leaves IR where it is, which is how Read detects the end.
    ''' With 3 rows and IR 2, the call sets EOF and IR stays 2.
    ''' </summary>
    Public Sub MoveNextRow()
        SetControlField(False)
        If DS.Tables(IT).Rows.Count < 1 Then Exit Sub
        If IR >= DS.Tables(IT).Rows.Count - 1 Then EOF = True : Exit Sub
        IR += 1
        PosizionaRiga()
    End Sub

    ''' <summary>
    ''' At row 0 it sets BOF and does not move.
    ''' </summary>
    Public Sub MovePreviousRow()
        SetControlField(False)
        If DS.Tables(IT).Rows.Count < 1 Then Exit Sub
        If IR <= 0 Then BOF = True : Exit Sub
        IR -= 1
        PosizionaRiga()
    End Sub


    ''' <summary>
    ''' Stream is the path or URL given to DataSet.ReadXml. The data is read into the existing DS,
    ''' and IT, IR and the controls are left as they were.
    ''' </summary>
    Public Sub ReadXML(ByVal Stream As String)
        DS.ReadXml(Stream)
    End Sub
    ''' <summary>
    ''' Creates the target folder first, then writes the data with its schema so column types come
    ''' back on ReadXML. Any failure shows a message instead of raising.
    ''' </summary>
    Public Sub WriteXML(ByVal Stream As String)

        Try
            IOPathCreate(IOFileProperty_Path(Stream))
            DS.WriteXml(Stream, XmlWriteMode.WriteSchema)

        Catch ex As Exception
            Messaggio("File XML non generato", "", True, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' CreateControlField only appends, so calling this first is what keeps the same field from
    ''' being bound twice. A field bound twice would be listed twice in generated INSERT statements.
    ''' </summary>
    Public Sub ClearControlField()
        ClearCollection(_FieldControls)
    End Sub
    ' Costruisce l'array di controlli relativo alle relative tabelle
    Public Sub CreateControlField(ByVal FieldName As String, ByVal Control As Object, Optional ByVal Label As Object = Nothing, Optional ByVal Description As String = "", Optional ByVal PrimaryKey As Boolean = False, Optional ByVal MaxLength As Integer = 0, Optional ByVal LinkTabName As String = "", Optional ByVal LinkTabCodField As String = "", Optional ByVal LinkTabField As String = "", Optional ByVal LinkIsStoredProcedure As Boolean = False, Optional ByVal LinkStoredParameters As StoredProcedureParameters() = Nothing)
        ' Registers a binding and, when Description is given, uses it to caption the label, the
        ' tooltip and some control types. Controls are told apart by the exact string of their
        ' runtime type name, so a derived control class falls to the default branches elsewhere in
        ' the class.
        Dim FC As FieldControl
        FC.FieldName = FieldName
        FC.Control = Control
        FC.Label = Label
        FC.Description = Description
        FC.PrimaryKey = PrimaryKey
        FC.MaxLength = MaxLength
        FC.LinkTabName = LinkTabName : FC.LinkTabCodField = LinkTabCodField
        FC.LinkTabField = LinkTabField : FC.LinkIsStoredProcedure = LinkIsStoredProcedure
        FC.LinkStoredParameters = LinkStoredParameters

        _FieldControls.Add(FC)

        If Description <> "" Then


            ' On web projects, a Control that is itself a web Label is captioned through
            ' Form.SetWebLabel, not through the separate Label object. Every web control gets
            ' Description as its tooltip, and a web CheckBox also gets it through
            ' Form.SetWebCheckBox.
            If IsWebProject() = True Then

                If Not Label Is Nothing Then
                    Dim TE As String = Control.GetType.ToString
                    Select Case TE
                        Case "System.Web.UI.WebControls.Label"
                            Form.SetWebLabel(Control, Description, 0)
                        Case Else
                            Label.Text = Description
                    End Select

                End If
                Control.ToolTip = Description
                Dim TE2 As String = Control.GetType.ToString
                Select Case TE2

                    Case "System.Web.UI.WebControls.CheckBox"
                        Form.SetWebCheckBox(Control, Description, 0)

                End Select


            Else
                ' WINDOWS APPLICATION

                If Not Label Is Nothing Then Label.Text = Description

                ' Desktop controls get the tooltip "Inserire " followed by the description. A
                ' SuperRadioButton gets the description on its GBox, and a CheckBox gets it as its
                ' own text.
                Dim ToolTip1 As New System.Windows.Forms.ToolTip
                If ToolTip1 IsNot Nothing Then
                    ToolTip1.SetToolTip(Control, "Inserire " & Description)

                End If

                Dim TipoCtrl As String = Control.GetType.ToString

                Select Case TipoCtrl

                    Case "ClsB_BaseForm.SuperRadioButton"
                        Control.GBox.Text = Description

                    Case "System.Windows.Forms.CheckBox"
                        Dim rb As System.Windows.Forms.CheckBox
                        rb = Control
                        rb.Text = Description

                End Select

            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows values from a caller's collection of Cls_ListFields in the bound controls, matching
    ''' names compared as strings. For each binding the first matching entry is used, and bindings
    ''' with no entry keep their content. Nothing is returned, so callers get the Integer default 0.
    ''' </summary>
    Public Function ShowRecordFromClass(ByVal ClassFields As Collection) As Integer

        For Each FC As FieldControl In _FieldControls

            For Each CR As Cls_ListFields In ClassFields
                If Conv(CR.FieldName, VariantType.String, "") = Conv(FC.FieldName, VariantType.String, "") Then

                    ShowRowControlField_SingleField(FC, CR.FieldObject)
                    Exit For
                End If
            Next

        Next
    End Function
    ''' <summary>
    ''' Skips empty tables and rows marked Deleted, whose values cannot be read through Item. Every
    ''' binding's FieldName must be a column of table IT, or Item raises here.
    ''' </summary>
    Private Sub ShowRowControlField()

        If DS.Tables(IT).Rows.Count < 1 Then Exit Sub
        If DS.Tables(IT).Rows(IR).RowState = DataRowState.Deleted Then Exit Sub
        For Each FC As FieldControl In _FieldControls

            ShowRowControlField_SingleField(FC, DS.Tables(IT).Rows(IR).Item(FC.FieldName))
        Next
    End Sub

    ''' <summary>
    ''' Converts the value with Conv to the type the control expects, choosing the branch by the
    ''' exact type name of the control. Control types not listed fall to the last branch, which
    ''' assigns the raw value to a late-bound Text property.
    ''' </summary>
    Private Sub ShowRowControlField_SingleField(ByVal FC As FieldControl, ByVal FieldObject As Object)

        Dim TipoCtrl As String = FC.Control.GetType.ToString

        Select Case TipoCtrl

            ' ***************************************
            ' WINDOWS APPLICATION
            ' ***************************************
            Case "System.Windows.Forms.TextBox"
                Dim TB As System.Windows.Forms.TextBox
                TB = FC.Control

                FC.Control.Text = Conv(FieldObject, VariantType.String, "")


            Case "System.Windows.Forms.CheckBox"
                ' Checked receives a string, which the late-bound assignment converts to Boolean,
                ' so the stored value must read as a Boolean such as "True" or "False".
                FC.Control.Checked = Conv(FieldObject, VariantType.String, "")

            Case "System.Windows.Forms.ComboBox"
                Dim CB As System.Windows.Forms.ComboBox
                CB = FC.Control

                FC.Control.Text = Conv(FieldObject, VariantType.String, "")

            Case "System.Windows.Forms.DateTimePicker"
                ' Text is given a Date, which the late-bound property set converts to text.
                FC.Control.Text = Conv(FieldObject, VariantType.Date, "")

            Case "ClsB_BaseForm.LinkTable"
                FC.Control.TxtCodText = Conv(FieldObject, VariantType.String, "")


            Case "ClsB_BaseForm.SuperRadioButton"
                ' The stored integer is taken directly as the selected position.
                FC.Control.SelectedIndex = Conv(FieldObject, VariantType.Integer, "")
            Case "ClsB_BaseForm.SuperText"
                FC.Control.TextBase = Conv(FieldObject, VariantType.String, "")

                ' ***************************************
                ' WEB APPLICATION
                ' ***************************************

            Case "System.Web.UI.WebControls.TextBox"
                Dim webctrlTxt As System.Web.UI.WebControls.TextBox
                webctrlTxt = FC.Control
                webctrlTxt.Text = Conv(FieldObject, VariantType.String, "")

            ' Selects every item whose Value equals the field text and deselects all the others.
            ' When no item matches, nothing stays selected.
            Case "System.Web.UI.WebControls.DropDownList", "System.Web.UI.WebControls.ListBox"

                For Each LI As System.Web.UI.WebControls.ListItem In FC.Control.Items
                    If Conv(LI.Value, VariantType.String, "") = Conv(FieldObject, VariantType.String, "") Then
                        LI.Selected = True

                    Else
                        LI.Selected = False
                    End If
                Next

            Case "System.Web.UI.WebControls.RadioButtonList"
                Dim webctrlRadioB As System.Web.UI.WebControls.RadioButtonList = FC.Control
                webctrlRadioB.SelectedIndex = Conv(FieldObject, VariantType.Integer, "")

            Case "System.Web.UI.WebControls.CheckBox"
                Dim webctrlCheck As System.Web.UI.WebControls.CheckBox
                webctrlCheck = FC.Control
                FC.Control.Checked = Conv(FieldObject, VariantType.String, "")

            Case "System.Web.UI.WebControls.Calendar"
                Dim webctrlCalender As System.Web.UI.WebControls.Calendar
                webctrlCalender = FC.Control
                ' Both properties are set, so the calendar marks the date and also shows the month
                ' that contains it.
                webctrlCalender.SelectedDate = Conv(FieldObject, VariantType.Date, "")
                webctrlCalender.VisibleDate = Conv(FieldObject, VariantType.Date, "")

            Case "ASP.DataOra_ascx"
                FC.Control.dataora = Conv(FieldObject, VariantType.Date, "")

            Case "ASP.CodDescr_ascx"
                FC.Control.Codice = Conv(FieldObject, VariantType.String, "")

            Case Else

                ' Any other control type must expose a writable Text property, otherwise the
                ' late-bound call raises.
                FC.Control.Text = FieldObject

        End Select

    End Sub

    ''' <summary>
    ''' Sends the pending changes of table IT through the DataAdapter built by NewQS. GetChanges
    ''' copies only the changed rows, the adapter runs the matching statements, and the result is
    ''' merged back and accepted. With no changes it returns no_err without touching the database.
    ''' On failure DS keeps its pending changes and SaveDB is returned; the failure is reported only
    ''' when RaiseError is True.
    ''' </summary>
    Public Function UpdateDataset(Optional RaiseError As Boolean = True) As Integer

        Try
            Dim DataSetTemp As DataSet
            If DS.HasChanges Then
                DataSetTemp = DS.GetChanges()

                ' Non effettua controllo Update concorrente

                DataAdapter.Update(DataSetTemp.Tables(IT))
                ' Merge brings back the values the adapter updated in the copy. AcceptChanges
                ' marks the table unchanged so a later call does not send the same rows again.
                DS.Merge(DataSetTemp, False) : DS.Tables(IT).AcceptChanges()
            End If
            Return no_err
        Catch ex As Exception
            If RaiseError Then
                Dim err As New Errore
                err.ManagedInternalError("", Me.GetType.ToString, ErrInt.SaveDB, ex.Message, Nothing, False)
            End If
            Return ErrInt.SaveDB

        End Try

    End Function

    ' e' possibile esplicitare le PK se non esistono sul database 
    ' mastertable se la tabella da controllare se le tabelle sono piu'di una
    Public Function UpdateDataset_Manual_WebService(Optional ByVal MasterTable As String = "", Optional ByVal ColPK() As String = Nothing, Optional ByVal FieldsDataGridsMaster As Collection = Nothing, Optional ByVal FieldAutoIncrMaster As String = "") As Integer
        ' After the user confirms, saves every row of table IT by deleting all rows the original
        ' query selected and inserting the current rows. Unlike UpdateDataset_Manual it does not
        ' look at row state. Statements run one by one through DBFunct.ExecuteSQL, and failures
        ' are collected into a text file that is shown to the user.
        Dim bContinue As Boolean


        ' Controllo se i campi erano troncati e quindi NON possono essere aggiornabili
        ' In qusto caso memorizzo TUTTO il record e non solo le colonne modificate

        Dim s As String = Traduci("Saranno salvate tutte le righe presenti sulla griglia.", GlobalLanguage.Unknown, True, True, False) & vbCrLf
        s &= (Traduci("Scegliere SI solo se si è stata fatta qualche modifica.", GlobalLanguage.Unknown, True, True, False)) & vbCrLf
        s &= (Traduci("Questa operazione potrebbe richiedere diversi secondi", GlobalLanguage.Unknown, True, True, False)) & vbCrLf & (Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Unknown, True, True, False))
        bContinue = Wpf_MessageBox(s, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, CType(256, System.Windows.MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes


        ' Declining returns the Integer default 0 without changing anything.
        If bContinue = False Then Exit Function

        Dim whereQS As String = ""
        ' The WHERE clause runs from the first "WHERE" in the query text to its end. For "SELECT *
        ' FROM T WHERE A = 1" it is "WHERE A = 1", so the DELETE below removes the rows the query
        ' loaded. With no WHERE, the DELETE has no filter.
        Dim ctrl As Integer = InStr(UCase(_QueryString_NoOrderBy), "WHERE")
        If ctrl > 0 Then whereQS = Mid(_QueryString_NoOrderBy, ctrl)


        ' Sorgente codice originale per il SaveDB
        ' Non viene utilizzato Update (Dataset) ma viene inviato una serie di commandi SQL

        ' voglio cancellare e ricreare (filtrata con la select originale)
        Dim MT As String = MasterTable
        If MT = "" Then MT = DS.Tables(IT).TableName

        Try

            Dim listComand As New System.Collections.ArrayList

            ' The loop counter only counts rows; values are read through FieldValue at IR.
            ' MoveFirstRow here and MoveNextRow at the end of each pass keep the current row in
            ' step with the counter.
            MoveFirstRow()
            Dim ir_mas As Integer = 0

            Dim ColMas As Integer
            Dim NColMas As String
            Dim TipoColMas As String
            Dim ValCol As String

            Dim DoThis As Boolean

            Dim fdg As FieldDataGrid

            Dim FLI, ColIns, ColValIns As String
            Dim strFLI As String = ""

            ' la riga della tabella corrisponde alla riga su DataGrid
            For ir_mas = 1 To DS.Tables(IT).Rows.Count

                ColIns = ""
                ColValIns = ""
                FLI = "INSERT INTO " & MT & " ("
                ColValIns = ") VALUES ("

                ' Se la prima colonna e' RowNumber ...
                If FieldAutoIncrMaster <> "" Then
                    ' The auto-increment column gets the counter plus one, so the first row
                    ' (ir_mas 1) receives 2 and the third row receives 4.
                    FLI &= UpdateDataSet_AncheTabella(FieldAutoIncrMaster) & ", "
                    ColValIns &= CStr(ir_mas + 1) & ", "
                End If

                ' cicla e cicla sulle colonne ATTENZIONE: RIPARTE LA PRIMA TABELLA

                Dim PrimoCampoSET As Boolean = True
                Dim PrimoCampoWHERE As Boolean = True

                For ColMas = 1 To MaxColumns

                    ' Columns are walked from 1, hence the -1 into the zero-based Columns
                    ' collection.
                    NColMas = DS.Tables(IT).Columns(ColMas - 1).ColumnName.ToString ' il primo campo e' iProgressivoLocale
                    TipoColMas = DS.Tables(IT).Columns(ColMas - 1).DataType.ToString

                    ValCol = Conv(FieldValue(NColMas), VariantType.String, "")

                    DoThis = True

                    ' Gestione DataGrid (campi lunghi eventualmente troncati)

                    If Not FieldsDataGridsMaster Is Nothing Then
                        ' FieldsDataGridsMaster is a 1-based Collection read with the same ColMas,
                        ' so its entries must follow the table's column order one for one. A
                        ' shorter collection raises, and the outer Catch turns that into SaveDB.
                        If FieldsDataGridsMaster.Count > 0 Then
                            Console.WriteLine(FieldsDataGridsMaster(ColMas).GetType.ToString)

                            fdg = FieldsDataGridsMaster(ColMas)

                            ' Columns whose grid entry names another table are left out of the
                            ' INSERT. For this table, values are cut to the grid's MaxLength, so
                            ' with MaxLength 4 the text "ABCDEF" is written as "ABCD".
                            If Conv(fdg.TabName, VariantType.String, "") <> Conv(MT, VariantType.String, "") Then
                                DoThis = False
                            Else
                                ' Elimina parte della stringa che non e' visualizzata nella griglia
                                If fdg.MaxLength > 0 Then ValCol = Left(ValCol, fdg.MaxLength)
                            End If

                        End If
                    End If

                    If DoThis Then

                        Try
                            ' ConvertSQL renders the text as an SQL literal for the column's .NET
                            ' type name. If it throws, the literal '???' is written instead.
                            ValCol = DBFunct.ConvertSQL(ValCol, TipoColMas, False)
                        Catch ex As Exception
                            ValCol = "'???'"
                        End Try


                        ' se e' un INSERT
                        FLI &= UpdateDataSet_AncheTabella(NColMas) & ", "
                        ColValIns &= ValCol & ", "

                    End If

                Next

                ' Both lists end with ", ". Removing the last two characters of each gives, for
                ' example, "INSERT INTO T (A, B" plus ") VALUES (1, 2" plus ")".
                strFLI = FLI.Substring(0, FLI.Length - 2) & ColValIns.Substring(0, ColValIns.Length - 2) & ")"

                listComand.Add(strFLI)
                MoveNextRow()
            Next

            ' ================================================================================
            ' Adesso ho salvato tutte le colonne che mi interessa salvare
            ' ================================================================================

            Dim FileErrori As String = APPLICATION_PATH & "\ERRORI_CMDSQL_" & ConvD_AAAAMMGG(Now, False) & ".TXT"
            ' Failed statements are gathered here. They are later written to a file under
            ' APPLICATION_PATH whose name carries ConvD_AAAAMMGG of the current time.
            Dim strErrori As String = ""
            Dim nRes As Long = 0L


            ' The DELETE runs first and each INSERT after it, every one as its own ExecuteSQL
            ' call. A nonzero result counts as failure and only records the statement, so the
            ' remaining statements still run.
            Dim sSqlDelete As String = "DELETE FROM " & MT & " " & whereQS
            nRes = CLng(DBFunct.ExecuteSQL(sSqlDelete, Nothing, "", Nothing, False, False, 0, -1L, False, Nothing, "", True, False))
            If nRes <> 0L Then strErrori &= sSqlDelete & vbCrLf

            For Each strFLI In listComand ' Che sia un insert o un update restituisce 0 comunque.

                nRes = CLng(DBFunct.ExecuteSQL(strFLI, Nothing, "", Nothing, False, False, 0, -1L, False, Nothing, "", True, False))
                If nRes <> 0L Then strErrori &= strFLI & vbCrLf
            Next

            ' Se e' previsto un valore maggiore stampa errore.
            If strErrori <> "" Then

                ' The collected statements are written to the file, the user is told, and the file
                ' is opened with ExecuteWinCmd before Error_DBMasterErrori is returned.
                Dim AUX As New ArrayList
                AUX = ConvStringToArrayList(strErrori)
                IOWriteTextFile(FileErrori, AUX, True, False)
                Messaggio("Si sono verificati errori sulla connessione. Conservare il flusso che verrà mostrato ora.", "", True, False, False)
                ExecuteWinCmd(FileErrori, "", False, True)

                Return Error_DBMasterErrori

            End If

            Return no_err

        Catch ex As Exception

            Dim err As New Errore
            err.ManagedInternalError("", Me.GetType.ToString, ErrInt.SaveDB, ex.Message, Nothing, False)
            Return ErrInt.SaveDB

        End Try

    End Function

    ''' <summary>
    ''' Turns the row states of table IT into SQL and runs it as one batch through WriteDetails.
    ''' Added rows become an INSERT and Deleted rows a DELETE by their original key. Modified rows
    ''' become an UPDATE, or a DELETE plus an INSERT when a key column changed. In web-service mode
    ''' it hands over to UpdateDataset_Manual_WebService. With no pending changes it returns the
    ''' Integer default 0.
    ''' </summary>
    Public Function UpdateDataset_Manual(Optional ByVal MasterTable As String = "", Optional ByVal ColPK() As String = Nothing, Optional ByVal FieldsDataGridsMaster As Collection = Nothing, Optional ByVal FieldAutoIncrMaster As String = "") As Integer

        Try


            If DBFunct.WS_IsWebService = True Then Return UpdateDataset_Manual_WebService(MasterTable, ColPK, FieldsDataGridsMaster, FieldAutoIncrMaster)


            If DS.HasChanges = False Then Exit Function

            Dim MT As String = MasterTable
            If MT = "" Then MT = DS.Tables(IT).TableName


            Dim RowMas, ColMas As Integer
            If Not ColPK Is Nothing Then
                ' An empty array, whose UBound is -1, counts as no key given.
                Select Case UBound(ColPK)
                    Case Is < 0
                        ColPK = Nothing
                End Select
            End If

            ' Key columns come from ColPK, else from the DataTable's PrimaryKey, else from
            ' DBFunct.GetPrimaryKey on the database. If none of these yields columns, the save is
            ' refused with SaveDB.
            If ColPK Is Nothing Then
                Dim ColPKIdx As Integer = DS.Tables(IT).PrimaryKey.Length

                If ColPKIdx = 0 Then
                    ColPK = DBFunct.GetPrimaryKey(MT, _CN)
                    If ColPK Is Nothing Then

                        Dim msgerr As String = "Errore durante il salvataggio. " & vbCrLf
                        msgerr &= "Le cause possibili sono : " & vbCrLf
                        msgerr &= "- Primary Key non riconosciuta o valore obbligatorio mancante " & vbCrLf
                        msgerr &= "- Servizio di accesso al database negato o scrittura sul database non consentita (verificare i permessi di UAC)" & vbCrLf
                        msgerr &= "- Danneggiamento del database " & vbCrLf
                        msgerr &= "- Gestione delle transazioni non consentita " & vbCrLf
                        msgerr &= "Maggiori informazioni in DbMaster.vb." & vbCrLf

                        Dim errSave As New Errore
                        errSave.ManagedInternalError("", Me.GetType.ToString, ErrInt.SaveDB, msgerr, Nothing, False)
                        Return ErrInt.SaveDB

                    End If
                Else

                    ' With a two-column PrimaryKey, ColPK becomes an array with indexes 0 and 1
                    ' that hold both column names.
                    ReDim ColPK(ColPKIdx - 1)
                    For RowMas = 0 To ColPKIdx - 1
                        ColPK(RowMas) = DS.Tables(IT).PrimaryKey(RowMas).ColumnName
                    Next
                End If
            End If
            Dim NColMas As String
            Dim TipoColMas As String
            Dim ValCol As String


            ' 2007-05-16
            Dim ArrayComandiSQL() As String
            ' Slot 0 starts as an empty string, and each changed row adds slots after it.
            ' WriteDetails skips empty strings, so this placeholder is never executed.
            ReDim ArrayComandiSQL(0)
            ArrayComandiSQL(0) = ""

            ' As in the web-service version, FieldValue reads the row at IR. MoveFirstRow here and
            ' MoveNextRow at the end of each pass keep IR equal to RowMas - 1.
            MoveFirstRow()
            ' RILETTURA DELLA QUERY PER RENDERLA AGGIORNABILE a VALLE  

            Dim ir_mas As Integer = 0

            For RowMas = 1 To DS.Tables(IT).Rows.Count

                ' 2007-05-16
                Dim TipoModifica As String = ""

                ' Holds the original values of the row. VB sizes it to MaxColumns + 1, and indexes
                ' 0 to MaxColumns - 1 are used. For Added rows it stays empty.
                Dim vecchiovalore(MaxColumns) As Object

                Select Case DS.Tables(IT).Rows(RowMas - 1).RowState()
                    Case DataRowState.Added
                        TipoModifica = "A"
                    Case DataRowState.Modified
                        TipoModifica = "M"
                    Case DataRowState.Deleted
                        TipoModifica = "D"
                    Case Else
                        TipoModifica = ""
                End Select

                ' The original values of a changed row are read by undoing the change and then
                ' restoring it. For a Modified row the current values are saved, RejectChanges
                ' brings back the originals, those are copied, and the saved values are written
                ' back so the row is Modified again. A price changed from 10 to 12 gives 12 saved,
                ' 10 copied and 12 restored. A Deleted row is undeleted by RejectChanges, copied,
                ' and deleted again.
                If TipoModifica = "M" Or TipoModifica = "D" Then

                    Dim vecchiovalore1(MaxColumns) As Object

                    If TipoModifica = "M" Then
                        For ColMas = 1 To MaxColumns
                            vecchiovalore1(ColMas - 1) = DS.Tables(IT).Rows(RowMas - 1).Item(ColMas - 1)
                        Next
                    End If

                    ' ========================================================================
                    ' memorizza le vecchie colonne
                    ' ========================================================================
                    DS.Tables(IT).Rows(RowMas - 1).RejectChanges()

                    For ColMas = 1 To MaxColumns
                        vecchiovalore(ColMas - 1) = DS.Tables(IT).Rows(RowMas - 1).Item(ColMas - 1)
                    Next

                    If TipoModifica = "M" Then
                        For ColMas = 1 To MaxColumns
                            DS.Tables(IT).Rows(RowMas - 1).Item(ColMas - 1) = vecchiovalore1(ColMas - 1)
                        Next
                    End If

                    If TipoModifica = "D" Then
                        DS.Tables(IT).Rows(RowMas - 1).Delete()
                    End If

                End If

                ' For each changed row, one pass over the columns builds three statements. The
                ' INSERT carries the current values. The UPDATE sets the non-key columns to their
                ' current values, with a WHERE on the current key values (whereConv). The DELETE
                ' has a WHERE on the original key values (whereConvPK). TipoModifica picks which
                ' statement is used.
                If TipoModifica <> "" Then

                    Dim whereConv As String = ""
                    Dim whereConvPK As String = ""
                    Dim FLI As String = "INSERT INTO " & MT & " ("
                    Dim ColValIns As String = ") VALUES ("
                    Dim strFLI As String = ""
                    Dim FLU As String = "UPDATE " & MT & " SET "
                    Dim whereStrFLU As String = ""

                    ' Se la prima colonna e' RowNumber ...
                    If FieldAutoIncrMaster <> "" Then
                        ' Here the auto-increment value is RowMas plus one, so the first table row
                        ' gets 2.
                        FLI &= UpdateDataSet_AncheTabella(FieldAutoIncrMaster) & ", "
                        ColValIns &= CStr(RowMas + 1) & ", "
                    End If

                    ' cicla e cicla sulle colonne ATTENZIONE: RIPARTE LA PRIMA TABELLA

                    Dim PrimoCampoSET As Boolean = True
                    Dim PrimoCampoWHERE As Boolean = True

                    For ColMas = 1 To MaxColumns

                        NColMas = DS.Tables(IT).Columns(ColMas - 1).ColumnName.ToString ' il primo campo e' iProgressivoLocale
                        TipoColMas = DS.Tables(IT).Columns(ColMas - 1).DataType.ToString


                        ValCol = Conv(FieldValue(NColMas), VariantType.String, "")


                        Dim DoThis As Boolean = True

                        If Not FieldsDataGridsMaster Is Nothing Then
                            If FieldsDataGridsMaster.Count > 0 Then
                                Console.WriteLine(FieldsDataGridsMaster(ColMas).GetType.ToString)

                                Dim fdg As FieldDataGrid
                                fdg = FieldsDataGridsMaster(ColMas)

                                If Conv(fdg.TabName, VariantType.String, "") <> Conv(MT, VariantType.String, "") Then
                                    DoThis = False
                                Else
                                    ' Elimina parte della stringa che non e' visualizzata nella griglia
                                    If fdg.MaxLength > 0 Then ValCol = Left(ValCol, fdg.MaxLength)
                                End If

                            End If
                        End If

                        If DoThis Then

                            ' ===============================================================
                            ' Inserisce nella WHERE la PK 
                            ' ===============================================================

                            Dim ValColDataGrid As String

                            Try
                                ' ValColDataGrid is the current value, and ValCol is overwritten
                                ' with the original value; both are SQL literals. '???' replaces a
                                ' value ConvertSQL cannot render.
                                ValColDataGrid = DBFunct.ConvertSQL(ValCol, TipoColMas, False)

                            Catch ex As Exception
                                ValColDataGrid = "'???'"
                            End Try

                            Try
                                ValCol = DBFunct.ConvertSQL(vecchiovalore(ColMas - 1), TipoColMas, False)
                            Catch ex As Exception
                                ValCol = "'???'"
                            End Try

                            ' se e' un INSERT
                            FLI &= UpdateDataSet_AncheTabella(NColMas) & ", "
                            ColValIns &= ValColDataGrid & ", "

                            ' Added rows need only the INSERT lists, so the key and SET parts are
                            ' built just for Modified and Deleted rows.
                            If TipoModifica = "M" Or TipoModifica = "D" Then

                                ' Verifica se il campo e' contenuto della chiave primaria

                                Dim ControllaPK As Integer
                                Dim ControllaPKTrovato As Boolean = False

                                ' A column counts as a key when its name equals one of the ColPK
                                ' entries exactly as written.
                                For ControllaPK = 0 To UBound(ColPK)
                                    If ColPK(ControllaPK) = NColMas Then
                                        ControllaPKTrovato = True
                                    End If
                                Next


                                ' Key columns enter both WHERE clauses, joined with AND after the
                                ' first one. Non-key columns go into the SET list.
                                If ControllaPKTrovato Then

                                    'se e'contenuto costruisce la where in base ai valori letti
                                    If PrimoCampoWHERE Then
                                        whereConv &= " WHERE "
                                        whereConvPK &= " WHERE "
                                    Else
                                        whereConv &= " AND "
                                        whereConvPK &= " AND "
                                    End If

                                    ' riscrivo la stringa corretta del campo e valore
                                    whereConv &= UpdateDataSet_AncheTabella(NColMas) & " = " & ValColDataGrid


                                    ' whereConvPK uses the original value, so the DELETE finds the
                                    ' row as it is stored even when its key was edited.
                                    whereConvPK &= UpdateDataSet_AncheTabella(NColMas) & " = " & ValCol

                                    PrimoCampoWHERE = False

                                Else
                                    ' Se il campo non e' contenuto nella PK viene inserito nell'update
                                    ' privo però delle condizioni di verifica 

                                    ' se e' un UPDATE
                                    FLU &= UpdateDataSet_AncheTabella(NColMas) & " = " & ValColDataGrid & ", "

                                End If

                            End If

                        End If

                    Next


                    ' 2007-06-05
                    strFLI = FLI.Substring(0, FLI.Length - 2) & ColValIns.Substring(0, ColValIns.Length - 2) & ")"
                    ' The UPDATE loses its last ", " and gets the current-key WHERE. The DELETE
                    ' uses the original-key WHERE.
                    FLU = FLU.Substring(0, FLU.Length - 2) & whereConv
                    whereStrFLU = "DELETE FROM " & MT & " " & whereConvPK

                    ' One slot is added per changed row. A Modified row whose key changed adds a
                    ' second slot below.
                    ReDim Preserve ArrayComandiSQL(UBound(ArrayComandiSQL) + 1)

                    Select Case TipoModifica

                        Case "A"

                            ' ========================================================================
                            '      INSERIMENTO RECORD
                            ' ========================================================================
                            ArrayComandiSQL(UBound(ArrayComandiSQL)) = strFLI
                            ' Rows are accepted here, before WriteDetails runs, so after a failed
                            ' batch they no longer show as Added or Modified.
                            DS.Tables(IT).Rows(RowMas - 1).AcceptChanges()


                        Case "M"
                            ' ========================================================================
                            '      MODIFICA RECORD
                            ' ========================================================================
                            If whereConvPK = whereConv Then

                                ' caso in cui il filtro voluto e' lo stesso del filtro per errore

                                ArrayComandiSQL(UBound(ArrayComandiSQL)) = FLU

                            Else

                                ' The key values differ, so the stored row is removed by its
                                ' original key and inserted again with the new values. A code
                                ' edited from A to B yields a DELETE that matches A, followed by
                                ' the INSERT that carries B.
                                ArrayComandiSQL(UBound(ArrayComandiSQL)) = whereStrFLU

                                ReDim Preserve ArrayComandiSQL(UBound(ArrayComandiSQL) + 1)
                                ArrayComandiSQL(UBound(ArrayComandiSQL)) = strFLI

                            End If

                            DS.Tables(IT).Rows(RowMas - 1).AcceptChanges()

                        ' Deleted rows keep their Deleted state here. The table-wide AcceptChanges
                        ' after a successful batch removes them from DS.
                        Case "D"

                            ' ========================================================================
                            '      CANCELLAZIONE RECORD
                            ' ========================================================================
                            ArrayComandiSQL(UBound(ArrayComandiSQL)) = whereStrFLU

                    End Select
                End If


                MoveNextRow()
            Next

            ' 2007-05-16

            If WriteDetails(ArrayComandiSQL) > 0 Then
                ' Any result from WriteDetails above zero is reported as SaveDB. On success, the
                ' AcceptChanges that follows commits the whole table.
                Dim err As New Errore
                err.ManagedInternalError("", Me.GetType.ToString, ErrInt.SaveDB, "", Nothing, False)
                Return ErrInt.SaveDB

            End If


            ' Accetta le modifiche sulla tabella
            DS.Tables(IT).AcceptChanges()
        Catch ex As Exception

            ' Exceptions, such as a FieldsDataGridsMaster shorter than the column list, are
            ' reported and returned as SaveDB.
            Dim err As New Errore
            err.ManagedInternalError("", Me.GetType.ToString, ErrInt.SaveDB, ex.Message, Nothing, False)
            Return ErrInt.SaveDB

        End Try

    End Function

    ' 2007-05-15
    Private Function UpdateDataSet_AncheTabella(ByVal NomeCampo As String) As String

        ' Turns a column name into the form used in generated SQL. The text "TableName." is
        ' removed, so in table ORDINI the column "ORDINI.CODICE" becomes "CODICE", while
        ' "ORDINI_ID" stays as it is. The result is wrapped in square brackets unless one of
        ' DBFunct's GetTipo_IsMySqlLike, GetTipo_IsPostGRELike or GetTipo_IsOracleLike checks is
        ' True.
        Dim NomeTabella As String = DS.Tables(IT).TableName
        If InStr(NomeCampo, NomeTabella) > 0 Then

            '[#TABELLA] -> TABELLA
            '[#CAMPO] -> CAMPO
            '[#CAMPO]+[#TABELLA]"."+[#CAMPO] -> TABELLA.CAMPO

            NomeCampo = Strings.Replace(NomeCampo, NomeTabella & ".", "")

        End If

        If DBFunct.GetTipo_IsMySqlLike Or DBFunct.GetTipo_IsPostGRELike Or DBFunct.GetTipo_IsOracleLike Then
            Return NomeCampo
        Else
            Return "[" & NomeCampo & "]"
        End If

    End Function

    ''' <summary>
    ''' Drops the row at RemoveRow_Riga from table IT only while RemoveRow_DGM reports
    ''' IsInsertingLastRow. RemoveAt takes the row out of the table instead of marking it Deleted,
    ''' so no DELETE is generated for it later. Returns the Integer default 0.
    ''' </summary>
    Public Function RemoveRow() As Integer

        If RemoveRow_DGM.IsInsertingLastRow() Then DS.Tables(IT).Rows.RemoveAt(RemoveRow_Riga)

    End Function

    ''' <summary>
    ''' Writes the record shown in the bound controls: an UPDATE when its key exists in the table,
    ''' an INSERT otherwise.
    ''' </summary>
    Public Function WriteRecord() As Integer

        Return WriteRowControlField("WRITE")

    End Function

    ''' <summary>
    ''' Fills ClassFields, after clearing it, with the non-key values read from the controls. No SQL
    ''' runs.
    ''' </summary>
    Public Function WriteRecordToClass(ByVal ClassFields As Collection) As Integer
        Return WriteRowControlField("WRITECLASS", ClassFields)
    End Function

    ''' <summary>
    ''' Deletes the record whose key is in the key controls. A key not found in the table returns
    ''' SaveDB.
    ''' </summary>
    Public Function DeleteRecord() As Integer
        Return WriteRowControlField("DELETE")

    End Function

    ''' <summary>
    ''' Reads one control's value and returns it in two forms: FieldSQLValue as an SQL literal for
    ''' the column's type, and OriginalObject as a typed value that FindRecordInterno compares with
    ''' DS rows. The column type comes from table IT, so FieldName must be one of its columns. Text
    ''' boxes and combo boxes are cut to MaxLength first: with MaxLength 5, "ABCDEFG" becomes
    ''' "ABCDE".
    ''' </summary>
    Private Function WriteRowControlField_SingleField(ByVal FC As FieldControl) As Cls_FieldSQLCommand

        Dim TipoCtrl As String = FC.Control.GetType.ToString
        Dim TipoVar As String = DS.Tables(IT).Columns(FC.FieldName).DataType.ToString
        Dim ValOggetto, ValSQL As String
        Dim ValCL As Cls_FieldSQLCommand

        Select Case TipoCtrl
            Case "System.Windows.Forms.TextBox"
                ValSQL = FC.Control.Text
                If FC.MaxLength > 0 Then ValSQL = Left(ValSQL, FC.MaxLength)
                ValOggetto = ConvertStringToObject(ValSQL, TipoVar)
                ValSQL = DBFunct.ConvertSQL(ValSQL, TipoVar, False)

            Case "System.Windows.Forms.ComboBox"
                ValSQL = FC.Control.Text
                If FC.MaxLength > 0 Then ValSQL = Left(ValSQL, FC.MaxLength)
                ValOggetto = ConvertStringToObject(ValSQL, TipoVar)
                ValSQL = DBFunct.ConvertSQL(ValSQL, TipoVar, False)

                ' Tabella LEGAME ...
                If FC.LinkTabField <> "" And FC.LinkTabCodField <> "" And ValSQL <> "" Then
                    ' Applies when LinkTabField and LinkTabCodField are set and the value is not
                    ' empty. LinkTabName is searched for the value in LinkTabField, and if it is
                    ' absent a row holding just that value is inserted, so text typed freely into
                    ' the combo is added there. ValSQL is already formatted for the main column's
                    ' type and is used as it is in both statements.
                    Dim Link As New DBReader(Nothing, _CN, "SELECT * FROM " & FC.LinkTabName & " WHERE " & FC.LinkTabField & " = " & ValSQL, False, Nothing, True)
                    If Not Link.Read Then
                        Link.Close() : Link = Nothing
                        Execute("INSERT INTO " & FC.LinkTabName & " (" & FC.LinkTabField & ") VALUES (" & ValSQL & ") ")
                    Else
                        Link.Close() : Link = Nothing
                    End If

                End If
            Case "System.Windows.Forms.CheckBox"
                ValOggetto = ConvertStringToObject(FC.Control.Checked, TipoVar)
                ValSQL = DBFunct.ConvertSQL(FC.Control.Checked, TipoVar, False)
            Case "ClsB_BaseForm.LinkTable"

                ValOggetto = ConvertStringToObject(FC.Control.TxtCod.Text, TipoVar)
                ValSQL = DBFunct.ConvertSQL(FC.Control.TxtCod.Text, TipoVar, False)

            Case "ClsB_BaseForm.SuperRadioButton"
                ValOggetto = ConvertStringToObject(FC.Control.SelectedIndex, TipoVar)
                ValSQL = DBFunct.ConvertSQL(FC.Control.SelectedIndex, TipoVar, False)
            Case "ClsB_BaseForm.SuperText"
                ValOggetto = ConvertStringToObject(FC.Control.TextBase, TipoVar)
                ValSQL = DBFunct.ConvertSQL(FC.Control.TextBase, TipoVar, False)

            Case "System.Web.UI.WebControls.TextBox"
                ValSQL = FC.Control.Text
                If FC.MaxLength > 0 Then ValSQL = Left(ValSQL, FC.MaxLength)
                ValOggetto = ConvertStringToObject(ValSQL, TipoVar)
                ValSQL = DBFunct.ConvertSQL(ValSQL, TipoVar, False)

            Case "System.Web.UI.WebControls.DropDownList", "System.Web.UI.WebControls.ListBox"
                ' Web list controls are read through Form.GetComboBox_Value instead of through
                ' their Text.
                ValSQL = Form.GetComboBox_Value(FC.Control, True)
                ValOggetto = ConvertStringToObject(ValSQL, TipoVar)
                ValSQL = DBFunct.ConvertSQL(ValSQL, TipoVar, False)
            Case "System.Web.UI.WebControls.RadioButtonList"
                ValOggetto = ConvertStringToObject(FC.Control.SelectedIndex, TipoVar)
                ValSQL = DBFunct.ConvertSQL(FC.Control.SelectedIndex, TipoVar, False)

            Case "System.Web.UI.WebControls.CheckBox"
                ValOggetto = ConvertStringToObject(FC.Control.Checked, TipoVar)
                ValSQL = DBFunct.ConvertSQL(FC.Control.Checked, TipoVar, False)
            Case "System.Web.UI.WebControls.Calendar"
                ValOggetto = ConvertStringToObject(FC.Control.SelectedDate, TipoVar)
                ValSQL = DBFunct.ConvertSQL(FC.Control.SelectedDate, TipoVar, False)

            Case "ASP.DataOra_ascx"
                'Controllo e conversione data
                ValOggetto = ConvertStringToObject(FC.Control.DataOra, TipoVar)
                ValSQL = DBFunct.ConvertSQL(FC.Control.DataOra, TipoVar, False)

            Case "ASP.CodDescr_ascx"
                ValOggetto = ConvertStringToObject(FC.Control.Codice, TipoVar)
                ValSQL = DBFunct.ConvertSQL(FC.Control.Codice, TipoVar, False)

            Case Else
                ValOggetto = ConvertStringToObject(FC.Control.Text, TipoVar)
                ValSQL = DBFunct.ConvertSQL(FC.Control.Text, TipoVar, False)

        End Select

        ValCL.FieldName = FC.FieldName : ValCL.FieldSQLValue = ValSQL : ValCL.OriginalObject = ValOggetto

        Return ValCL
    End Function
    ''' <summary>
    ''' Core of WriteRecord, DeleteRecord, WriteRecordToClass and FindRecord_WinForm. It reads every
    ''' bound control and builds INSERT, UPDATE and DELETE texts for _TableName, with the key
    ''' controls forming the WHERE clause. For WRITE or DELETE it checks the key in the database
    ''' before running one statement. WRITECLASS only fills the tracking lists and ClassFields and
    ''' returns no_err.
    ''' </summary>
    Private Function WriteRowControlField(ByVal TIPO As String, Optional ByVal ClassFields As Collection = Nothing) As Integer
        ' TIPO = 
        ' WRITE
        ' DELETE
        ' WRITECLASS


        ' 20080128
        If VerifyAuthorization Then
            ' This check runs before the tracking lists are cleared, so a refused call leaves them
            ' as the previous call left them.
            If Not DBFunct.IsDBUpdatable Then Return ErrInt.ModifyDBNotAllowed
        End If

        ClearCollection(UltimoRecordGestito_PK)
        ClearCollection(UltimoRecordGestito)
        ClearCollection(LastRecordInsert)
        ClearCollection(LastRecordUpdated)
        ClearCollection(LastRecordDeleted)
        ' The caller's ClassFields is emptied so that it holds only this call's values.
        If TIPO = "WRITECLASS" And Not ClassFields Is Nothing Then ClearCollection(ClassFields)

        Dim whereStrFLU As String = ""
        Dim whereStrFLI As String = ""

        Dim strFLI As String = "INSERT INTO " & _TableName & " ("
        Dim strFLO As String = ") VALUES ("
        Dim strFLU As String = "UPDATE " & _TableName & " SET "
        Dim strFLD As String = ""


        ' Preconditions, checked in order: a connection, a table name, and at least one bound
        ' control.
        If _CN Is Nothing Then Return no_err_01 ' "Connessione al database non effettuata"
        If Conv(_TableName, VariantType.String, "") = "" Then Return no_err_03 ' "Tabella non specificata"

        If _FieldControls.Count = 0 Then Return no_err_04 ' "Controlli non settati" 

        ' ============================================================================
        ' Ciclo sui campi che devono essere inseriti nel database 
        ' Memorizza il FieldName con valore
        ' ============================================================================
        Dim ValSQL As String
        Dim FC As FieldControl
        Dim ValCL As Cls_FieldSQLCommand

        Dim bPrimoCampo As Boolean = True

        For Each FC In _FieldControls


            ValCL = WriteRowControlField_SingleField(FC)

            ' costruisco le stringhe per l'inserimento
            ' e l'aggiornamento

            ValSQL = ValCL.FieldSQLValue

            ' Key controls build the WHERE clause and are kept out of SET. With controls COD (key)
            ' and DESCR, the trimmed UPDATE reads "UPDATE T SET DESCR = value WHERE COD = value".
            ' Every control, key or not, is listed in the INSERT. Column names are used as given,
            ' without the brackets that UpdateDataSet_AncheTabella adds.
            If FC.PrimaryKey Then

                If bPrimoCampo Then
                    whereStrFLU &= " WHERE "
                    bPrimoCampo = False
                Else
                    whereStrFLU &= " AND "
                End If
                whereStrFLU &= FC.FieldName & " = " & ValSQL
                UltimoRecordGestito_PK.Add(ValCL)
            Else
                strFLU &= FC.FieldName & " = " & ValSQL & ", "
                If TIPO = "WRITECLASS" And Not ClassFields Is Nothing Then
                    ClassFields.Add(ValCL)
                End If
            End If

            UltimoRecordGestito.Add(ValCL)

            strFLI &= FC.FieldName & ", "
            strFLO &= ValSQL & ", "

        Next

        ' =========================================================
        ' DELETE o UPDATE : settati i campi della tabella
        ' =========================================================
        If TIPO = "WRITE" Or TIPO = "DELETE" Then

            ' WRITE and DELETE need at least one key control. Without one there is no WHERE, and
            ' no_err_03 is returned.
            If Conv(whereStrFLU, VariantType.String, "") = "" Then
                Return no_err_03
            End If

            Dim bTrovato As Boolean = False

            ' The key is looked up first. A second matching row returns no_err_11 with nothing
            ' written; one match sets bTrovato; no match leaves it False.
            Dim rUPD As New DBReader(Nothing, _CN, "SELECT * FROM " & _TableName & " " & whereStrFLU, False, Nothing, True)
            If rUPD.Read Then
                bTrovato = True
                If rUPD.Read Then rUPD.Close() : rUPD = Nothing : Return no_err_11
            End If
            rUPD.Close() : rUPD = Nothing

            strFLI = strFLI.Substring(0, strFLI.Length - 2) & strFLO.Substring(0, strFLO.Length - 2) & ")"
            strFLU = strFLU.Substring(0, strFLU.Length - 2) & whereStrFLU


            strFLD = "DELETE FROM " & _TableName & " " & whereStrFLU

            ' A DELETE of a missing key returns SaveDB. WRITE chooses UPDATE when the key exists
            ' and INSERT when it does not. Before executing, the key values are copied to the
            ' matching LastRecord list for Refresh.
            If TIPO = "DELETE" Then
                CopyCollection(UltimoRecordGestito_PK, LastRecordDeleted)
                If bTrovato Then
                    If Execute(strFLD) > 0 Then Return no_err_14
                Else
                    Return ErrInt.SaveDB
                End If

            ElseIf TIPO = "WRITE" Then
                If bTrovato Then
                    CopyCollection(UltimoRecordGestito_PK, LastRecordUpdated)
                    ' UPDATE
                    If Execute(strFLU) > 0 Then Return no_err_13
                Else
                    CopyCollection(UltimoRecordGestito_PK, LastRecordInsert)
                    ' INSERT
                    If Execute(strFLI) > 0 Then Return no_err_12
                End If

            Else
                Return ErrInt.SaveDB
            End If

            ' After a successful DELETE or WRITE the query is reloaded, and the cursor moves to
            ' the written record where possible.
            Refresh()

        ElseIf TIPO = "WRITECLASS" Then

        End If

        Return no_err

    End Function


    ' Totalmente slegato dai controlli (viene utilizzato in tabelle collegate)
    Private Function FindRecordInterno(ByVal FieldForLocate As Collection, Optional ByVal RefreshQuery As Boolean = False) As Boolean

        ' Searches the database for a row matching every entry (FieldName = FieldSQLValue, joined
        ' with AND). If one exists, it looks for the same values in table IT and moves RowIndex
        ' there. Returns False when the database has no match or when DS has no row with those
        ' values.
        Dim strWhere As String = ""
        Dim iWhere As Integer = 0
        Dim cl As Cls_FieldSQLCommand

        For Each cl In FieldForLocate
            iWhere += 1
            If iWhere = 1 Then strWhere &= " WHERE " Else strWhere &= " AND "
            strWhere &= cl.FieldName & " = " & cl.FieldSQLValue

        Next


        ' Apertura del puntatore con i valori INPUT
        Dim r As DBReader
        r = New DBReader(Nothing, _CN, "SELECT * FROM " & _TableName & " " & strWhere, False, Nothing, True)

        ' ================================================================================
        ' RICERCA PARZIALE
        ' ================================================================================
        If Not r.Read Then

            r.Close() : r = Nothing
            Return False
        Else

            r.Close() : r = Nothing
            iWhere = 0

            ' The scan runs from Rows.Count down to 0. The first pass, at Rows.Count, tests the
            ' current row IR, and the other passes test each index from the end. With 4 rows and
            ' IR 1 the order is 1, 3, 2, 1, 0.
            For iWhere = DS.Tables(IT).Rows.Count To 0 Step -1

                Dim VerificaIR As Integer = 0
                If iWhere = DS.Tables(IT).Rows.Count Then
                    VerificaIR = IR
                Else
                    VerificaIR = iWhere
                End If


                Dim OK As Boolean = True

                For Each cl In FieldForLocate

                    ' Values are compared as Conv renders them with VariantType.Empty, against
                    ' OriginalObject, so the typed value from the control and the DS value must
                    ' convert alike.
                    If Conv(DS.Tables(IT).Rows(VerificaIR).Item(cl.FieldName), VariantType.Empty, "") <> Conv(cl.OriginalObject, VariantType.Empty, "") Then

                        OK = False
                        Exit For
                    End If
                Next

                If OK Then
                    ' Moving through RowIndex also refreshes the bound controls.
                    RowIndex = VerificaIR
                    Return True
                End If

            Next

        End If
        Return False

    End Function

    ' NON CONSIDERA LO STATO DEL DBMASTER DS.xxxx , UTILIZZA SOLO LA LISTA DI COMANDI PASSATI
    Public Function WriteDetails(ByVal ExeCommands() As String) As Integer

        ' 20070224


        ' 20080128
        If VerifyAuthorization Then
            ' WriteDetails runs a list of SQL texts over a new connection opened from _CN's
            ' connection string. They run inside one transaction, except on databases reported by
            ' DBFunct's GetTipo_IsMySqlLike, GetTipo_IsPostGRELike or GetTipo_IsOracleLike checks.
            ' The first failing command stops the batch, rolls back any transaction, and returns
            ' RollBack. DS is neither read nor changed.
            If Not DBFunct.IsDBUpdatable Then Return ErrInt.ModifyDBNotAllowed
        End If

        Dim MsgErr As String

        If _CN Is Nothing Then Return no_err_02 ' "Connessione al database non effettuata"

        Dim C As Object = DBFunct.ApriConnection(_CN.ConnectionString)

        Dim tr As Object = Nothing
        ' On those database types tr stays Nothing, so commands run one by one and those before a
        ' failure are not rolled back here.
        If DBFunct.GetTipo_IsMySqlLike Or DBFunct.GetTipo_IsPostGRELike Or DBFunct.GetTipo_IsOracleLike Then
        Else
            tr = C.BeginTransaction

        End If

        ' One command object is reused for every statement. Execute only sets its CommandText, so
        ' each statement runs on this connection and transaction.
        Dim CMD As Object = DBFunct.ApriCommand(Nothing, Nothing, Nothing)
        CMD.Transaction = tr
        CMD.Connection = C

        Dim NumComandi As Integer = 0
        Dim sSQL As String

        Try

            For Each sSQL In ExeCommands

                NumComandi += 1

                ' Empty strings, such as slot 0 from UpdateDataset_Manual, are skipped but still
                ' counted in NumComandi.
                If sSQL <> "" Then

                    Dim res As Integer = Execute(sSQL, CMD)

                    If res > 0 Then

                        Dim err As New Errore
                        Dim MsgLocate As String = "Fallito Comando : " & sSQL
                        MsgLocate &= vbCrLf : MsgLocate &= vbCrLf : MsgLocate &= LastError & vbCrLf
                        ' NumComandi equal to the array length means the failing command was the
                        ' last one; the error is logged here only in the other case. Either way,
                        ' the exception that follows carries the command and LastError to the
                        ' Catch.
                        If NumComandi = UBound(ExeCommands) + 1 Then
                            ' Non ci sono stati errori

                        Else
                            ' Ci sono stati errori dopo !
                            err.ManagedInternalError("", Me.GetType.ToString, ErrInt.SaveDB, MsgLocate, Nothing, False)
                        End If
                        Throw New Exception(MsgLocate)

                    End If
                End If
            Next


            If Not tr Is Nothing Then tr.Commit()

        Catch ex As Exception

            If Not tr Is Nothing Then tr.Rollback()
            Return ErrInt.RollBack

        Finally

            ' The connection is disposed in Finally whether the batch commits, rolls back or
            ' fails.
            C.Dispose() : C.Close() : C = Nothing

        End Try

        Return no_err

    End Function
    ''' <summary>
    ''' Runs a statement that returns no result set. With no command object it builds one on _CN
    ''' through DBFunct.ApriCommand. With one, as WriteDetails passes, it only replaces the command
    ''' text, so that object's connection and transaction apply. Success returns no_err whatever the
    ''' affected row count, so an UPDATE that matches no rows still counts as written.
    ''' </summary>
    Public Function Execute(ByVal Command As String, Optional ByVal CommandObject As Object = Nothing) As Integer
        Try

            ' Verifica se deve aprire una connessione
            If CommandObject Is Nothing Then
                If _CN Is Nothing Then Return no_err_02
                CommandObject = DBFunct.ApriCommand(Command, _CN, Nothing)
            Else
                CommandObject.CommandText = Command
            End If

            Dim nRes As Long = CommandObject.ExecuteNonQuery()

            Dim LogText As String = ""
            LogText &= "Execute (" & nRes & ") " & Command

            Dim l As New Log("", Log.LogType.LTInfo, "", #1/1/1900#, "")


            Return no_err

        Catch ex As Exception
            Dim err As New Errore
            ' The message is kept in LastError for WriteDetails, and the code from UnExpectedError
            ' is returned. Callers in this class treat any result above zero as failure.
            LastError = Conv(ex.Message, VariantType.String, "")
            Return err.UnExpectedError(ErrInt.Generic, LastError, Nothing, True, False)

        Finally


        End Try


    End Function

    ''' <summary>
    ''' Reader-style loop over table IT. The first call after a load returns True on the row
    ''' NewQS_Posiziona already positioned, and later calls advance with MoveNextRow. With 2 rows,
    ''' the calls return True (row 0), True (row 1), then False once MoveNextRow sets EOF.
    ''' </summary>
    Public Overrides Function Read() As Boolean

        ' An empty table sets both flags and IR -1, and Read returns False on every call.
        If DS.Tables(IT).Rows.Count = 0 Then BOF = True : EOF = True : IR = -1 : Return False
        If Not PrimaLettura Then
            MoveNextRow()
        Else
            PrimaLettura = False
        End If
        If EOF Or BOF Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Disposes DS and closes the connection only when bChiudereConnessione is set. Errors from
    ''' either step are swallowed.
    ''' </summary>
    Public Overrides Sub Close()


        Try
            DS.Dispose()
        Catch ex As Exception
            Dim serr As String = ""
        End Try

        Try
            If bChiudereConnessione Then DBFunct.ChiudiConnection(_CN)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each bound control is cleared by Form.CleanControl; DS is untouched.
    ''' </summary>
    Public Sub CleanControls()
        For Each FC As FieldControl In _FieldControls
            Form.CleanControl(FC.Control)

        Next
    End Sub

    ''' <summary>
    ''' Exports table 0, whatever IT is. "CSV" writes a header line and one line per row, with each
    ''' value followed by Separatore. "HTML" or an empty format goes to WriteHtml, and any other
    ''' format does nothing. Errors are reported, not raised.
    ''' </summary>
    Public Sub WriteExcel(ByVal Stream As String, Optional ByVal XLSFormat As String = "", Optional ByVal Separatore As String = vbTab)

        Dim res(), strsep As String


        Try

            Select Case XLSFormat
                Case "CSV"

                    ' ReDim Preserve on the unset array creates it with one slot, for the header.
                    ReDim Preserve res(0)
                    Dim clm As Integer = 0
                    Dim str As String = ""
                    For clm = 0 To DS.Tables(0).Columns.Count - 1
                        Dim colname As String = Conv(DS.Tables(0).Columns(clm).ColumnName, VariantType.String, "")
                        str &= colname & Separatore
                    Next
                    res(0) = str

                    ' Each row fills the last slot and then adds a new one, so the array ends with
                    ' one empty entry: 2 rows give the header, two lines and an empty fourth
                    ' entry. With columns A and B and a tab separator, the row 1, 2 becomes 1,
                    ' tab, 2, tab.
                    ReDim Preserve res(UBound(res) + 1)
                    For Each row As DataRow In DS.Tables(0).Rows

                        ' WRITE CSV
                        strsep = ""
                        For Each col As DataColumn In DS.Tables(0).Columns

                            strsep &= Conv(row(col), VariantType.String, "") & Separatore
                        Next

                        res(UBound(res)) = strsep : ReDim Preserve res(UBound(res) + 1)

                    Next


                    ' Web projects write to DBMASTER.TXT when no path is given. Desktop runs write
                    ' the file and then open it with ExecuteWinCmd.
                    If IsWebProject() Then
                        If Stream = "" Then Stream = "DBMASTER.TXT"
                        IOWriteTextFile(Stream, res, False, True)
                    Else
                        IOWriteTextFile(Stream, res, False, False)
                        ExecuteWinCmd(Stream, "", False, True)
                    End If


                Case "HTML", ""
                    WriteHtml(Stream)

            End Select

        Catch ex As Exception

            ' LOG
            Dim IsWebPrj As Boolean = False
            If IsWebProject() = False Then IsWebPrj = True
            Dim err As New Errore
            err.UnExpectedError(ErrInt.Generic, "File Excel " & Stream & " non generato", Nothing, True, IsWebPrj)
        End Try

    End Sub

    ' 2007-10-23
    Public Function WriteHtml(Optional ByVal Stream As String = "") As System.Text.StringBuilder

        ' Builds an HTML table of table 0, with a grey header row of column captions and one row
        ' per data row; each value is rendered as a string by Conv. With a Stream path, the markup
        ' is written through ConvSByteArray and opened with ExecuteWinCmd. The StringBuilder is
        ' returned either way, or Nothing when an exception occurs.
        Try

            Dim Risultato As New StringBuilder("")


            ' =========================================================
            Dim TABLE_TagLine As String = "<table border='1'>"
            Dim TABLE_TagLineEND As String = "</table>"

            Dim TR_TagLine As String = "<tr>"
            Dim TR_TagLineEnd As String = "</tr>"

            Dim TD_TagLineColName As String = "<td align='center' bgcolor='#cccccc'><b>"
            Dim TD_TagLineColNameEnd As String = "</b></td>"

            Dim TD_TagLineCol As String = "<td align='center'>"
            Dim TD_TagLineColEnd As String = "</td>"
            ' =========================================================


            ' Prima riga... la prima questa volta puo'essere la colonna
            Risultato.Append(TABLE_TagLine.ToString)

            ' TR
            Risultato.Append(TR_TagLine.ToString)

            ' COLONNE
            For Each Colonna As DataColumn In DS.Tables(0).Columns
                Risultato.Append(TD_TagLineColName.ToString) : Risultato.Append(Conv(Colonna.Caption, VariantType.String, "")) : Risultato.Append(TD_TagLineColNameEnd.ToString)
            Next

            ' /TR
            Risultato.Append(TR_TagLineEnd.ToString)


            ' Le altre righe
            For Each Riga As DataRow In DS.Tables(0).Rows
                Risultato.Append(TR_TagLine.ToString)
                For Each Colonna2 As DataColumn In DS.Tables(0).Columns
                    Risultato.Append(TD_TagLineCol.ToString) : Risultato.Append(Conv(Riga(Colonna2), VariantType.String, "")) : Risultato.Append(TD_TagLineColEnd.ToString)
                Next
                Risultato.Append(TR_TagLineEnd.ToString)
            Next


            ' FOOTER
            Risultato.Append(TABLE_TagLineEND.ToString)

            If Stream <> "" Then
                IOWriteBinaryFile(Stream, ConvSByteArray(Risultato.ToString), False)
                ExecuteWinCmd(Stream, "", False, True)
            End If

            Return Risultato

        Catch ex As Exception

            ' LOG
            Dim IsWebPrj As Boolean = False
            If IsWebProject() = False Then IsWebPrj = True
            Dim err As New Errore
            err.UnExpectedError(ErrInt.Generic, "File Excel " & Stream & " non generato", Nothing, True, IsWebPrj)

        End Try


        Return Nothing

    End Function


End Class
