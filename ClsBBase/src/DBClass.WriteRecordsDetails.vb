' Validates and saves detail rows, manages the class's own connection and transaction, records
' validation errors, and loads query results into a WinForms ListView or a WPF grid control.
' WriteRecordsDetails checks every detail object first, then builds one INSERT per row from the
' key list plus the row's field list, and passes them to WriteRecordsDetails_WriteDetails. That
' method runs a DELETE followed by the INSERTs as a single batch. It opens and closes its own
' transaction only when no connection is already open. State is shared through fields:
' DBCLASS_ULTERR, ErroreSullaRiga, ValidateError, DBC_CN/DBC_Trans/DBC_Command and the LoadGrid_*
' settings.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class DBClass



    '******Per poter conoscere errori di validazione, dopo aver chiesto la validazione


    '***** Definizione oggetti per lanciare LoadListview

    Protected Function WriteRecordsDetails(ByRef CollDett As Collection, ByVal CurrentObject As Object, ByVal ListaChiaviDettagli As Microsoft.VisualBasic.Collection, ByVal Tabella As String, ByVal sWhere As String, Optional ByVal LabelValidate As Object = Nothing) As Integer
        ' A nonzero stored error code from an earlier step stops the save before anything is
        ' validated or written.
        If DBCLASS_ULTERR > 0 Then
            Return DBCLASS_ULTERR
        End If
        ' The label is kept in Error_LabelValidate only when one is passed, so an earlier one
        ' stays in place otherwise.
        If Not LabelValidate Is Nothing Then
            Error_LabelValidate = LabelValidate
        End If

        Dim sSql As String
        Dim CurrentSQL As String = ""

        Dim CurrentValue As String = ""
        Dim CurrentValueType As String = ""

        Dim I As Integer
        Dim k As Integer
        Dim CurrentField As String = ""


        ' Clears the row marker and the list of failing row numbers, so errors from a previous
        ' save are not attributed to this one.
        ErroreSullaRiga = ""

        Salva_ValidaClasseDettagli_ErroriRiga.Clear()

        '****Prima fase validazione.
        Try
            Dim OneOrMoreErrors As Boolean = False
            Dim CurrentErr As String = ""

            ' Phase one visits every row even after a failure, so that errors from all rows are
            ' collected into CurrentErr before the single NoValidate return.
            For I = 1 To CollDett.Count
                ClearCollection(ListFields_Details)
                CurrentObject = CollDett(I)

                ' ErroreSullaRiga tags the next message that ErroreValidazione records with this
                ' row, e.g. "Riga 3".
                ErroreSullaRiga = "Riga " & I

                DBCLASS_ULTERR = Salva_SettaProprietaClasseDettagli(Tabella, I, CurrentObject)

                If DBCLASS_ULTERR > 0 Then
                    CurrentErr = CurrentErr & ValidateError
                    OneOrMoreErrors = True
                End If


                ' Property setting and the row methods always run, but validation of the row only
                ' runs when the Validate flag is on.
                If Validate = True Then
                    DBCLASS_ULTERR = Salva_ValidaClasseDettagli(Tabella, I, CurrentObject)
                    If DBCLASS_ULTERR > 0 Then
                        CurrentErr = CurrentErr & ValidateError
                        OneOrMoreErrors = True
                    End If
                End If
                DBCLASS_ULTERR = Salva_EseguiMetodiClasseDettagli(Tabella, I, CurrentObject, CollDett)
                If DBCLASS_ULTERR > 0 Then
                    CurrentErr = CurrentErr & ValidateError
                    OneOrMoreErrors = True
                End If
            Next
            If OneOrMoreErrors Then
                ValidateError = CurrentErr
                Return DBClassErrore(ErrInt.NoValidate)
            End If
        Catch ex As Exception
            ErroreValidazione("Non è stato possibile verificare i dati sulla riga di dettaglio n. " & Conv(I, VariantType.String, "") & ", campo " & Conv(CurrentField, VariantType.String, ""))
            Return DBClassErrore(ErrInt.NoValidate)
        End Try

        ' Clears the marker so that errors raised while building SQL are not tagged with the last
        ' validated row.
        ErroreSullaRiga = ""

        '***Seconda fase, inserimento.

        Dim iDetailsSQL(CollDett.Count) As String

        Dim CurrentSQLMulti(1) As String
        Dim CurrentObjMulti(1) As String

        Try

            ' iDetailsSQL has slots 0..Count; only slots 1..Count are filled, and slot 0 stays
            ' unset.
            For I = 1 To CollDett.Count

                sSql = "INSERT INTO " & Tabella & " ("
                Dim sSqlVal As String = ") VALUES ("

                Dim cListFields As Cls_ListFields

                ' Key columns come first in each INSERT. A key whose value is the marker *PROGR*
                ' has that value replaced with the loop index I.
                For k = 1 To ListaChiaviDettagli.Count
                    cListFields = ListaChiaviDettagli.Item(k)
                    If Conv(cListFields.FieldObject, VariantType.String, "") = "*PROGR*" Then cListFields.FieldObject = I

                    CurrentValueType = ""

                    ' A Nothing value is converted as a String, so ConvertSQL receives a type name
                    ' even for nulls.
                    If Not cListFields.FieldObject Is Nothing Then
                        CurrentValueType = cListFields.FieldObject.GetType.ToString()
                    Else
                        CurrentValueType = "System.String" 'Usata per convertire eventuali valori null.
                    End If

                    CurrentValue = DBFunct.ConvertSQL(cListFields.FieldObject, CurrentValueType, False)
                    ' An empty text literal (two quotes) is written as a quoted single space
                    ' instead.
                    If CurrentValue = "''" Then CurrentValue = "' '"
                    sSql = sSql & cListFields.FieldName & ", "
                    sSqlVal = sSqlVal & CurrentValue & ", "
                Next

                ' ListFields_Details is emptied and then refilled with this row's columns by the
                ' CopyToDB pass, so no fields carry over from the previous row.
                ClearCollection(ListFields_Details)

                CurrentObject = CollDett(I)

                Me.TrattaDettagliListaCampi(TipoTrattaCampi.CopyToDB, CurrentObject, "")

                For Each cListFields In ListFields_Details


                    ' CurrentField tracks the column being converted, so a failure message can
                    ' name it.
                    CurrentField = cListFields.FieldName


                    CurrentValueType = ""
                    If Not cListFields.FieldObject Is Nothing Then
                        CurrentValueType = cListFields.FieldObject.GetType.ToString()
                    Else
                        CurrentValueType = "System.String" 'Usata per convertire eventuali valori null.
                    End If

                    CurrentValue = DBFunct.ConvertSQL(cListFields.FieldObject, CurrentValueType, False)
                    If CurrentValue = "''" Then CurrentValue = "' '"
                    sSql = sSql & cListFields.FieldName & ", "
                    sSqlVal = sSqlVal & CurrentValue & ", "
                Next

                CurrentField = ""

                ' Cuts the trailing ", " from both halves. For example, "INSERT INTO T (A, B, "
                ' and ") VALUES (1, 'x', " become "INSERT INTO T (A, B) VALUES (1, 'x')".
                iDetailsSQL(I) = sSql.Substring(0, sSql.Length - 2) & sSqlVal.Substring(0, sSqlVal.Length - 2) & ")"

                ' Also builds a multi-row VALUES form. For rows after the first, ") VALUES (2,
                ' 'y'" becomes "(2, 'y')" and is appended after ", ". Any exception here is caught
                ' and the loop continues.
                Try
                    If I = 1 Then
                        CurrentSQLMulti(1) = sSql.Substring(0, sSql.Length - 2) & sSqlVal.Substring(0, sSqlVal.Length - 2) & ")"
                        CurrentObjMulti(1) = iDetailsSQL(I)
                    Else
                        Dim CurrentSQLRI As String = sSqlVal.Substring(0, sSqlVal.Length - 2)
                        CurrentSQLRI = CurrentSQLRI.Replace(") VALUES (", "(")
                        CurrentSQLRI = CurrentSQLRI & ")"
                        CurrentSQLMulti(1) = CurrentSQLMulti(1) & ", " & CurrentSQLRI

                        CurrentObjMulti(1) = CurrentObjMulti(1) & "; " & iDetailsSQL(I)
                    End If

                Catch ex As Exception

                End Try


            Next
        Catch ex As Exception
            ' A failure while building SQL reports the row, the column and the possible causes
            ' through ErroreValidazione, and returns DbTransactionInsertFailed.
            Dim Errore As String = "Errore in scrittura sulla riga di dettaglio n. " & Conv(I, VariantType.String, "") & ", campo " & Conv(CurrentField, VariantType.String, "") & vbCrLf
            Errore = Errore & "Le cause possibili sono : " & vbCrLf
            Errore = Errore & "- Danneggiamento del database " & vbCrLf
            Errore = Errore & "- Campo della tabella in formato errato o non abilitato alla gestione dei valori NULL " & vbCrLf
            Errore = Errore & "- Gestione delle transazioni non consentita " & vbCrLf

            ErroreValidazione(Errore)
            Return DBClassErrore(ErrInt.DbTransactionInsertFailed)
        End Try


        ' Runs the DELETE together with all INSERTs. When this succeeds, no Return is reached, so
        ' the function yields 0.
        DBCLASS_ULTERR = WriteRecordsDetails_WriteDetails(Tabella, sWhere, iDetailsSQL)

        If DBCLASS_ULTERR > 0 Then


            Dim Errore As String = "Errore in scrittura sulla riga di dettaglio n. " & Conv(I, VariantType.String, "") & ", campo " & Conv(CurrentField, VariantType.String, "") & vbCrLf
            Errore = Errore & "Le cause possibili sono : " & vbCrLf
            Errore = Errore & "- Servizio di accesso al database negato o scrittura sul database non consentita (verificare i permessi di UAC)" & vbCrLf
            Errore = Errore & "- Danneggiamento del database " & vbCrLf
            Errore = Errore & "- Campo della tabella in formato errato o non abilitato alla gestione dei valori NULL " & vbCrLf
            Errore = Errore & "- Gestione delle transazioni non consentita " & vbCrLf
            Errore = Errore & "Si consiglia di terminare l'applicazione e ritentare." & vbCrLf
            Errore = Errore & "E' possibile verificare sul log i comandi che hanno generato questo errore." & vbCrLf

            ' ValidateError receives the message before the commands are appended. The longer text
            ' with every command goes only to the unexpected-error log.
            ErroreValidazione(Errore)

            Dim ix As String = ""
            Dim cx As Integer = 0

            ' Walks every slot, including the unset slot 0.
            For Each Comm As String In iDetailsSQL
                ix = Comm
                cx += 1
                If cx = 1 Then Errore = Errore & "I comandi che si è tentato di eseguire sono : " & vbCrLf
                Errore = Errore & Conv(ix, VariantType.String, "") & vbCrLf
            Next

            Dim Log As New Errore
            Log.UnExpectedError(ErrInt.DbCommandFailed, Errore, Nothing, True, False)

            Return DBClassErrore(ErrInt.DbTransactionInsertFailed)
        End If


    End Function


    ''' <summary>
    ''' Opens a connection only when the class does not inherit a transaction and DBC_CN is Nothing,
    ''' so repeated calls reuse the open connection. Each step is traced in GBL_WORKING_MONITOR.
    ''' </summary>
    Public Sub BeginTrans()

        If DisableTransaction Then Exit Sub
        If DB_USETRANSACTION = False Then Exit Sub
        GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "   DbClass.BeginTrans Starting" & vbCrLf
        If Me.InheritsTransaction = False Then

            If DBC_CN Is Nothing Then
                GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "   DbClass.BeginTrans Opening Connection" & vbCrLf

                DBC_CN = ApriConnection("")

                ' On MySQL-, PostgreSQL- or Oracle-like backends no transaction is started, and
                ' the command is created with whatever DBC_Trans already holds.
                If DB_USETRANSACTION = False Or GetTipo_IsMySqlLike() Or GetTipo_IsPostGRELike() Or GetTipo_IsOracleLike() Then
                    '***Per Compatibilità con MySQL****
                Else
                    GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "   DbClass.BeginTrans Beginning Transaction" & vbCrLf

                    ' The transaction is opened at ReadUncommitted isolation.
                    DBC_Trans = DBC_CN.BeginTransaction(IsolationLevel.ReadUncommitted)

                End If
                GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "   DbClass.BeginTrans Opening Command" & vbCrLf
                DBC_Command = ApriCommand("", DBC_CN, DBC_Trans)
            End If
        End If
        GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "   DbClass.BeginTrans Closing" & vbCrLf
    End Sub
    Public Sub Rollback()

        If DisableTransaction Then Exit Sub

        If DB_USETRANSACTION = False Then Exit Sub

        If Me.InheritsTransaction = True Then
            Exit Sub
        End If

        ' Acts only when both a connection and a transaction exist. Without a transaction, the
        ' connection is not closed here.
        If Not DBC_CN Is Nothing And Not DBC_Trans Is Nothing Then
            Try
                DBC_Trans.Rollback()
            Catch Ex As Exception
            End Try
            CloseTrans()
        End If

    End Sub

    Public Sub Commit()

        If DisableTransaction Then Exit Sub
        If DB_USETRANSACTION = False Then Exit Sub
        If Me.InheritsTransaction = True Then
            Exit Sub
        End If

        ' As in Rollback, the commit and the close happen only when a transaction was started.
        ' Errors from the commit are caught and not reported.
        If Not DBC_CN Is Nothing And Not DBC_Trans Is Nothing Then
            Try
                DBC_Trans.Commit()
            Catch ex As Exception
            End Try
            CloseTrans()
        End If

    End Sub
    ''' <summary>
    ''' Releases the connection and clears all three fields, so DBC_CN Is Nothing again signals that
    ''' no unit of work is open and BeginTrans will open a new one.
    ''' </summary>
    Private Sub CloseTrans()
        If DisableTransaction Then Exit Sub
        If DB_USETRANSACTION = False Then Exit Sub
        If Me.InheritsTransaction = True Then
            Exit Sub
        End If


        Try
            DBC_CN.Dispose()

            DBC_CN.Close()
        Catch ex As Exception
        Finally
        End Try
        DBC_Command = Nothing
        DBC_Trans = Nothing
        DBC_CN = Nothing


    End Sub


    Protected Function WriteRecordsDetails_WriteDetails(ByVal Tabella As String, ByVal WhereOption As String, ByVal InsertCommands() As String) As Integer

        Dim RetVal As Integer = 0

        Dim DBU_USETRANSACTION As Boolean


        ' The transaction setting is saved here and restored before returning.
        DBU_USETRANSACTION = DB_USETRANSACTION

        Dim WE_APRONO As Boolean

        Dim Point As String

        ' A Nothing command array becomes one empty slot, so only the DELETE runs.
        If InsertCommands Is Nothing Then ReDim InsertCommands(0)

        WE_APRONO = False

        ' WE_APRONO records that this method opened the connection. Only in that case does it
        ' commit or roll back and close; a caller's open connection and transaction are left to
        ' the caller.
        If DBC_CN Is Nothing Then
            BeginTrans()
            WE_APRONO = True
        End If

        Point = ""

        Try

            Dim CommandsResult As Integer
            Dim CheckDataReader As Boolean = True

            Dim DeleteCommand(0) As String


            ' Element 0 is always the DELETE. With an empty WhereOption it removes every row of
            ' the table.
            DeleteCommand(0) = "DELETE FROM " & Tabella & " " & WhereOption

            Dim Comm As String = ""
            Dim ContaCmd As Integer = 0
            ' Non-empty commands are appended after the DELETE. For example, {unset, "INSERT A",
            ' "INSERT B"} becomes {"DELETE FROM T WHERE …", "INSERT A", "INSERT B"}.
            For Each Comm In InsertCommands
                If Conv(Comm, VariantType.String, "") <> "" Then
                    ContaCmd = ContaCmd + 1

                    Dim ix As Integer = UBound(DeleteCommand) + 1

                    ReDim Preserve DeleteCommand(ix)

                    DeleteCommand(ix) = Comm
                End If
            Next

            CommandsResult = ExecuteSQL_MultipleRows(DeleteCommand, DBC_Command, "", DBC_CN, True, CheckDataReader)


            ' A positive result from ExecuteSQL_MultipleRows counts as failure. Exit Try jumps to
            ' the closing step below, after the rollback.
            If CommandsResult > 0 Then
                ErroreValidazione("Fallito inserimento righe di dettaglio")
                RetVal = ErrInt.DbTransactionInsertFailed
                If WE_APRONO = True Then Rollback()
                Exit Try
            Else
                If WE_APRONO = True Then Commit()
            End If

        Catch ex As Exception '<<--- Se avviene qualche altro errore lo tratteremo qui
            ' Any exception is logged as an internal error and rolls back when this method owns
            ' the transaction.
            RetVal = ErrInt.DbTransactionInsertFailed
            If WE_APRONO = True Then Rollback()


            Dim L As New Errore
            L.ManagedInternalError("WriteRecordsDetails_WriteDetails", Me.GetType.ToString, ErrInt.Generic, "Si è verificato un errore durante il salvataggio delle righe" & vbCrLf & "Point : " & Point & vbCrLf & ex.Message, Nothing, False)
        Finally
        End Try

        ' The close also runs when Commit or Rollback skipped it because no transaction was
        ' started.
        If WE_APRONO = True Then
            Try
                CloseTrans()
            Catch ex As Exception
            End Try
        End If

        DB_USETRANSACTION = DBU_USETRANSACTION

        Return RetVal

    End Function


    Protected Sub ErroreValidazione(ByVal MsgErr As String, Optional ByVal MsgErrorPlus As String = "")
        ' The message is translated first, so both ValidateError and the log carry the translated
        ' text.
        MsgErr = Traduci(MsgErr, GlobalLanguage.Unknown, True, True, False)
        Me.ValidateOnError = True
        ' When a row marker is set, the row number is added to
        ' Salva_ValidaClasseDettagli_ErroriRiga and the marker line goes before the message. The
        ' marker is then cleared, so only the first message after it is tagged.
        If ErroreSullaRiga <> "" Then
            Dim ErrSalvataggio As Integer = Conv(ErroreSullaRiga, VariantType.Integer, "")
            Salva_ValidaClasseDettagli_ErroriRiga.Add(ErrSalvataggio)
            Me.ValidateError = Me.ValidateError & ErroreSullaRiga & vbCrLf
        End If
        Me.ValidateError = Me.ValidateError & MsgErr & vbCrLf

        If MsgErrorPlus <> "" Then
            Me.ValidateError = Me.ValidateError & "   " & MsgErrorPlus & vbCrLf
        End If
        ErroreSullaRiga = ""

        Dim CurrentInfoTextLog As String = Traduci("Validazione non superata", GlobalLanguage.Unknown, True, True, False) & " : " & Me.DescrizioneOggettoDBClass & " " & MsgErr

        ' Creates an info-type Log entry with the translated prefix, the object description and
        ' the message.
        Dim LL As New Log(CurrentInfoTextLog, Log.LogType.LTInfo, "", #1/1/1900#, "")


    End Sub

    '******************************************************

    Private Sub LoadListField(ByVal FIELDNAME As String, Optional ByVal DGMLinkTable As String = "", Optional ByVal Description As String = "", Optional ByVal MaxLen As Integer = 0, Optional ByVal iVarType As VariantType = VariantType.String)

        Dim CurrentField As String

        ' Descriptions are filed under DGMLinkTable when one is given, otherwise under Table.
        Dim CurrentTable As String = Table

        If DGMLinkTable <> "" Then
            CurrentTable = DGMLinkTable
        End If

        Dim UseOrigField As Boolean = True

        Try
            ' A name qualified with a table other than Table gets an alias with "." replaced by
            ' "_". With Table "ORD", "CLI.NOME" becomes "CLI.NOME AS CLI_NOME, ", while "ORD.NUM"
            ' is added unchanged.
            Dim iPosPunto As Integer = InStr(FIELDNAME, ".")

            If iPosPunto > 0 Then
                If UCase(Table) & "." <> UCase(Mid(FIELDNAME, 1, iPosPunto)) Then
                    UseOrigField = False
                End If
            End If
        Catch ex As Exception

        End Try


        If UseOrigField Then
            ListaCampiSelect = ListaCampiSelect & FIELDNAME & ", "
        Else
            Dim NewField As String = FIELDNAME.Replace(".", "_")
            ListaCampiSelect = ListaCampiSelect & FIELDNAME & " AS " & NewField & ", "
        End If


        ' Only descriptions other than empty and "?" are recorded.
        If Description <> "" And Description <> "?" Then

            Dim Ultimo As Integer = -1
            Try
                ' UBound fails on an unallocated array, leaving Ultimo at -1, so the first
                ' description goes into slot 0.
                Ultimo = UBound(ListaCampi_Desc)
            Catch ex As Exception

            End Try

            Ultimo += 1
            ReDim Preserve ListaCampi_Desc(Ultimo)

            ListaCampi_Desc(Ultimo).TabName = CurrentTable
            ListaCampi_Desc(Ultimo).FieldName = FIELDNAME
            ListaCampi_Desc(Ultimo).Description = Description
            ListaCampi_Desc(Ultimo).MaxLength = MaxLen
            ListaCampi_Desc(Ultimo).VarType = iVarType
        End If

    End Sub


    Public Sub LoadListView(ByVal ListView1 As ListView, Optional ByVal WhereClause As String = "", Optional ByVal ViewOnly() As String = Nothing, Optional ByVal FormSelectField As Boolean = True, Optional ByVal AllowCheck As Boolean = True)

        Dim CurrentSQL As String


        ' The SQL is passed to the parent control through late binding. If the parent cannot take
        ' it, the method returns without touching the list.
        CurrentSQL = GeneraSelez(WhereClause)

        Try
            With CObj(ListView1.Parent)
                .SetListView(CurrentSQL)
            End With

        Catch ex As Exception
            Return
        End Try

        ' The control, filter and options are stored in the LoadGrid_* fields before the caption
        ' and row passes run.
        LoadGrid_Control = ListView1

        LoadGridWhereClause = WhereClause
        LoadGridIsDetails = False
        If Not ViewOnly Is Nothing Then LoadGridViewOnly = ViewOnly
        LoadGridTable = Table
        LoadGridFormSelectField = FormSelectField

        TrattaListaChiavi(TipoTrattaCampi.LoadListViewCaption)
        TrattaListaCampi(TipoTrattaCampi.LoadListViewCaption)

        ListView1.Items.Clear()

        Dim I As Integer = 0

        Dim DBR As DBReader = New DBReader(Nothing, Nothing, CurrentSQL, False, Nothing, True)
        LoadGrid_DataReader = DBR


        While DBR.Read

            ' DoEvents lets the window process messages while rows are read.
            System.Windows.Forms.Application.DoEvents()

            I = I + 1


            Dim L As New ListViewItem("", 0)
            L.ForeColor = Color.Black
            L.BackColor = Color.White
            L.Checked = False
            ' The item's text is the row's key string. The item is exposed through
            ' LoadGrid_ListViewItem so the row passes can fill it before it is added.
            L.Text = GetStringKeyValue()
            LoadGrid_ListViewItem = L

            TrattaListaChiavi(TipoTrattaCampi.LoadListViewRows)
            TrattaListaCampi(TipoTrattaCampi.LoadListViewRows)
            ListView1.Items.AddRange(New System.Windows.Forms.ListViewItem() {L})

        End While

        DBR.Close()
        DBR = Nothing

        Dim CurrentInfoTextLog As String = "Caricata ListView " & Me.DescrizioneOggettoDBClass & ". Oggetto " & Me.GetType().ToString()

        Dim CL As New Log(CurrentInfoTextLog, Log.LogType.LTInfo, "", #1/1/1900#, "")

    End Sub

    Public Function LoadGridWpf(ByVal UC_ListWiew As Object, ByVal WhereClause As String, Optional ByRef ViewOnly() As String = Nothing, Optional ByVal bLoadCollectionManager As Boolean = True, Optional ByVal bLoadCollectionManagerFalse_RefreshQuery As Boolean = False, Optional ByVal StruttDetail As Object = Nothing, Optional ByVal NomeTabPrincipale As String = "") As Long

        ' The global disable flag overrides the caller's request for the collection manager.
        If APPLICATION_COLLECTION_MANAGER_DISABLE = True Then
            bLoadCollectionManager = False
        End If

        Dim bLoadGridWpf_LoadDataGrid As Boolean = False

        ' Passing StruttDetail switches the settings to data-grid mode.
        If Not StruttDetail Is Nothing Then
            bLoadGridWpf_LoadDataGrid = True
        End If

        ' Reads as "not empty": the main tab name is replaced only when one is given.
        If NomeTabPrincipale = "" = False Then
            LoadGridWpf_NomeTabPrincipale = NomeTabPrincipale
        End If

        LoadGridWpf_Setting(ViewOnly, bLoadGridWpf_LoadDataGrid, UC_ListWiew)

        Dim CurrentWindow As System.Windows.Window
        CurrentWindow = Nothing

        CurrentWindow = GetWindow(UC_ListWiew)

        ' A failed collection-manager load returns WpfLoadGridError before anything is shown.
        ' Otherwise the caller's ByRef ViewOnly receives LoadGridViewOnly.
        If bLoadCollectionManager = True Then
            If LoadGridWpf_LoadCollectionManager(CurrentWindow, StruttDetail) = False Then
                Return ErrInt.WpfLoadGridError
            End If
            ViewOnly = LoadGridViewOnly
        End If

        Try
            ' The wait cursor is set and DoEvents is called so the cursor appears before the load.
            ' A missing window is caught and ignored.
            CurrentWindow.Cursor = System.Windows.Input.Cursors.Wait
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception

        End Try

        LoadGridWpf_Run(UC_ListWiew, WhereClause, , bLoadCollectionManager, bLoadCollectionManagerFalse_RefreshQuery, StruttDetail)

        ' The stored sort column is applied to the control after the data is loaded.
        If LoadGridViewOnly_SortColumn Is Nothing = False Then
            With UC_ListWiew
                .SortColumn_From_aIntestazioni(LoadGridViewOnly_SortColumn)
            End With
        End If

        Try
            CurrentWindow.Cursor = Nothing
        Catch ex As Exception

        End Try

        Return 0

    End Function

    Public Function LoadGridWpf_ReloadDataSet(ByVal UC_ListWiew As Object, ByVal WhereClause As String, ByVal ViewOnly() As String, Optional ByVal StruttDetail As Object = Nothing, Optional ByVal NomeTabPrincipale As String = "") As Long

        Try
            ' When automatic grid loading is off and the control is hidden, the reload is skipped
            ' and the default 0 is returned. A control without Visibility falls through to the
            ' reload.
            If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = False Then
                If UC_ListWiew.Visibility = Windows.Visibility.Hidden Then
                    Exit Function
                End If
            End If

        Catch ex As Exception

        End Try

        Dim CurrentWindow As System.Windows.Window
        CurrentWindow = Nothing

        Try
            CurrentWindow = GetWindow(UC_ListWiew)
            CurrentWindow.Cursor = System.Windows.Input.Cursors.Wait
        Catch ex As Exception

        End Try


        Dim bLoadGridWpf_LoadDataGrid As Boolean = False

        If Not StruttDetail Is Nothing Then
            bLoadGridWpf_LoadDataGrid = True
        End If

        If NomeTabPrincipale = "" = False Then
            LoadGridWpf_NomeTabPrincipale = NomeTabPrincipale
        End If

        ' Unlike LoadGridWpf, no control is passed to the settings and the collection manager is
        ' not loaded.
        LoadGridWpf_Setting(ViewOnly, bLoadGridWpf_LoadDataGrid, Nothing)

        LoadGridWpf_Run(UC_ListWiew, WhereClause, True, False, False, StruttDetail)

        Try
            CurrentWindow.Cursor = Nothing
        Catch ex As Exception

        End Try

        Return 0


    End Function
End Class
