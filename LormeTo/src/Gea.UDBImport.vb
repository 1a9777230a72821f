' Rebuilds a database's structure, and optionally its rows, from three XML lists kept beside the
' application: tables, columns and indexes. For each non-system table it creates the table from
' its first listed column, then adds every listed column with ALTER TABLE, choosing type names by
' the SQL dialect that SetTIPODB sets from the connection string. Index rows for that table are
' then grouped into CREATE INDEX or primary-key statements, and the primary-key columns gathered
' there decide whether each exported data row is inserted or updated. Only statements for which
' ExecuteSQL returns ErrInt.NO_ERR go into the log. After the loop the log is written and opened,
' the column list is moved to its .OK copy, and the database type is set back from the basic
' connection.
Imports System.IO
Imports System.Security.Cryptography

Imports ClsB_Base
Imports ClsB_Base.Form
Imports ClsB_Base.Global
Imports ClsB_Base.IO
Imports ClsB_Base.DBFunct

Imports ClsB_Base.Comunicazione

Partial Public Module Gea
    ''' <summary>
    ''' AncheDati turns on the row import from GetPath_Export("TABLE"). Label may be a WPF Label,
    ''' which gets Content, or any object with a Text property. An empty ConnectionString means the
    ''' basic connection. NOMEAZIENDA appears in the log name and status text.
    ''' AncheDati_SoloInsertVeloce chooses plain INSERTs (True) or a key lookup followed by UPDATE
    ''' or INSERT (False). The result is True only if the whole table loop ends without an exception
    ''' reaching the outer Catch; failures caught per table do not make it False.
    ''' </summary>
    Public Function UDB_Import(Optional ByVal AncheDati As Boolean = False, Optional ByVal Label As Object = Nothing, Optional ByVal ConnectionString As String = "", Optional ByVal NOMEAZIENDA As String = "", Optional ByVal AncheDati_SoloInsertVeloce As Boolean = True) As Boolean
        ' All three lists are read from the application folder, and all three must exist before
        ' anything touches the database.
        Dim cFileTABLES As String = APPLICATION_PATH & "\LIST_TABLES.XML"
        Dim cFileCOLUMNS As String = APPLICATION_PATH & "\LIST_COLUMNS.XML"
        Dim cFileINDEXES As String = APPLICATION_PATH & "\LIST_INDEXES.XML"

        ' Pairs with the rename at the end of the function, which turns LIST_COLUMNS.XML into
        ' LIST_COLUMNS.XML.OK after every run. Without this copy-back, a second call would stop at
        ' the missing-file check below.
        If Not IOExist(cFileCOLUMNS) Then
            IOFileCopy(cFileCOLUMNS & ".OK", cFileCOLUMNS, True)
        End If

        ' These checks return False before any connection is opened, so a missing list leaves the
        ' database and the database-type setting untouched.
        If Not IOExist(cFileTABLES) Then
            Messaggio("LIST_TABLES : " & Traduci("File non trovato", GlobalLanguage.Corrente, True, True, False) & ", " & Traduci("Operazione fallita", GlobalLanguage.Corrente, True, True, False), "", True, False, False)
            Return False
        End If
        If Not IOExist(cFileCOLUMNS) Then
            Messaggio("LIST_COLUMN : " & Traduci("File non trovato", GlobalLanguage.Corrente, True, True, False) & ", " & Traduci("Operazione fallita", GlobalLanguage.Corrente, True, True, False), "", True, False, False)
            Return False
        End If
        If Not IOExist(cFileINDEXES) Then
            Messaggio("LIST_INDEXES : " & Traduci("File non trovato", GlobalLanguage.Corrente, True, True, False) & ", " & Traduci("Operazione fallita", GlobalLanguage.Corrente, True, True, False), "", True, False, False)
            Return False
        End If

        ' The premium check and the date check below also come before the connection, so a refused
        ' run still writes no log.
        If Not GeaPRM.IsPremiumVersion(False, True, "UDB_Import") Then
            Messaggio(GBL_MSG_FUNZIONEPREMIUM, "", True, False, False)
            Return False
        End If

        ' The date passed to the validity check is the last-write time of the columns list, not
        ' the current time.
        Dim LastDate As DateTime = IOFileProperty_DateLastWrite(cFileCOLUMNS)
        If Not GeaPRM.IsValidDateFunction(LastDate) Then
            Messaggio("Funzione di aggiornamento struttura DB non disponibile (codice funzioni PREMIUM non valido)", "", True, False, False)
            Return False
        End If

        ' Set to True only after the loop finishes and the connection is closed; it is the
        ' function's return value.
        Dim Eseguito As Boolean = False

        ' An empty string means the basic connection string; both kinds pass through
        ' ConvConnString before use.
        If ConnectionString = "" Then ConnectionString = FindBasicConnectionString()
        ConnectionString = ConvConnString(ConnectionString, False)
        ' Switches the database type to the target connection for the rest of the import. The type
        ' names chosen below come from Get_oTipoComandiSQL and GetTipo_IsSqliteLike, and the
        ' setting is restored after the log is written.
        SetTIPODB(ConnectionString)

        ' An empty NOMEAZIENDA gives IMPORT_STRUCT_.LOG. The old file is deleted so the log holds
        ' only this run.
        Dim cLOG As String = GetPath_Log("") & "\IMPORT_STRUCT_" & NOMEAZIENDA & ".LOG"
        IOKill(cLOG, True, False)

        ' LOG(0) stays empty, and each logged statement is appended at UBound + 1. After two
        ' successful statements, for example, LOG has three slots, and the first line written is
        ' blank.
        Dim LOG(0) As String

        ' Declared outside the Try so the outer Catch can close the connection if it was opened.
        Dim cn As Object = Nothing
        Try
            cn = ApriConnection(ConnectionString)

            '****************************************************************************
            '*************       GESTIONE STRUTTURA DATABASE        *********************
            '****************************************************************************
            Dim TABELLE = New DataTable
            ' Each row must carry TABLE_NAME, and the tables are processed in file order.
            TABELLE.ReadXml(cFileTABLES)

            For Each RTable As DataRow In TABELLE.Rows
                Dim NOME_TABELLA As String = RTable("TABLE_NAME")
                Debug.Print(NOME_TABELLA)
                ' Skips names that, upper-cased, start with MSYS or SYS. For example, MSysObjects
                ' and SysLog are both skipped, and so is any user table such as SYSTEMA.
                If Mid(UCase(NOME_TABELLA), 1, 4) <> "MSYS" And Mid(UCase(NOME_TABELLA), 1, 3) <> "SYS" Then
                    ' Label is late-bound. Anything that is not a WPF Label is assumed to have
                    ' Text, and any failure here is swallowed so status text can never stop the
                    ' import.
                    Try
                        If Label IsNot Nothing Then
                            Select Case Label.GetType().ToString
                                Case "System.Windows.Controls.Label"
                                    Label.Content = "Importazione struttura " & NOMEAZIENDA & " in corso : " & NOME_TABELLA
                                Case Else
                                    Label.Text = "Importazione struttura " & NOMEAZIENDA & " in corso : " & NOME_TABELLA
                            End Select
                            DoEvents()
                        End If
                    Catch Ex As Exception
                    End Try

                    DoEvents()
                    ' The whole columns list is read again for each table and filtered by
                    ' TABLE_NAME. The order of rows in the file decides which column is first and
                    ' so goes into CREATE TABLE.
                    Dim COLONNE As DataTable = New DataTable
                    COLONNE.ReadXml(cFileCOLUMNS)
                    ' Counts this table's columns as they are matched; only the value 1 triggers
                    ' CREATE TABLE.
                    Dim NumColonne As Integer = 0
                    For Each RColumn As DataRow In COLONNE.Rows
                        DoEvents()
                        If RColumn("TABLE_NAME") = NOME_TABELLA Then
                            NumColonne = NumColonne + 1
                            Dim NOME_CAMPO As String = RColumn("COLUMN_NAME")
                            Debug.Print(NOME_TABELLA & " " & NOME_CAMPO)

                            ' An unhandled DATA_TYPE only shows a message in the Case Else below, and the column
                            ' is still created with this INT default.
                            Dim TIPO_CAMPO As String = "INT"
                            ' Used only by the string types (129, 130) to size the column or to
                            ' switch to a long-text type.
                            Dim LUNGHEZZA_CAMPO As String = Conv(RColumn("CHARACTER_MAXIMUM_LENGTH"), VariantType.String, "")
                            Dim NULLABLE_CAMPO As String = "NULL"
                            ' A column marked not nullable gets NOT NULL, except on SQLite-like
                            ' targets. Further down, the Boolean case and SqlServer strings set
                            ' NULL again regardless.
                            If RColumn("IS_NULLABLE") = False Then
                                NULLABLE_CAMPO = "NOT NULL"
                                If GetTipo_IsSqliteLike() Then
                                    NULLABLE_CAMPO = "NULL"
                                End If
                            End If

                            ' Each labelled DATA_TYPE code picks a type name per dialect; a
                            ' dialect without its own Case takes the Case Else name of that block.
                            Select Case CInt(Conv(RColumn("DATA_TYPE"), VariantType.Integer, ""))
                                Case 2       ' Short
                                    Select Case Get_oTipoComandiSQL()
                                        Case TipoComandiSQL.SqlDeveloper
                                            TIPO_CAMPO = "SMALLINT"
                                        Case TipoComandiSQL.SqlServer
                                            TIPO_CAMPO = "SHORT"
                                        Case TipoComandiSQL.MySQL
                                            TIPO_CAMPO = "SMALLINT (6)"
                                        Case Else
                                            TIPO_CAMPO = "SHORT"
                                    End Select
                                ' This block has no SqlServer case, so SqlServer gets INTEGER, or
                                ' COUNTER when the name contains CONTATORE. On MySQL the same name
                                ' test gives INT(10) UNSIGNED instead of INT(11).
                                Case 3       ' Integer
                                    Select Case Get_oTipoComandiSQL()
                                        Case TipoComandiSQL.SqlDeveloper
                                            TIPO_CAMPO = "INTEGER"
                                            ' Any Integer column whose name contains CONTATORE, in
                                            ' any case, stays a plain integer, as on MySQL, so the
                                            ' explicit values the program writes into it are taken.
                                            ' The test is on a substring, so any name containing
                                            ' that word is affected.
                                            If InStr(UCase(NOME_CAMPO), "CONTATORE") > 0 Then TIPO_CAMPO = "INT"
                                        Case TipoComandiSQL.MySQL
                                            TIPO_CAMPO = "INT(11)"
                                            If InStr(UCase(NOME_CAMPO), "CONTATORE") > 0 Then TIPO_CAMPO = "INT(10) UNSIGNED"
                                        Case Else
                                            TIPO_CAMPO = "INTEGER"
                                            If InStr(UCase(NOME_CAMPO), "CONTATORE") > 0 Then TIPO_CAMPO = "COUNTER"
                                    End Select
                                Case 4       ' Single
                                    Select Case Get_oTipoComandiSQL()
                                        Case TipoComandiSQL.SqlDeveloper
                                            TIPO_CAMPO = "REAL"
                                        Case TipoComandiSQL.SqlServer
                                            TIPO_CAMPO = "SINGLE"
                                        Case TipoComandiSQL.MySQL
                                            TIPO_CAMPO = "FLOAT"
                                        Case Else
                                            TIPO_CAMPO = "SINGLE"
                                    End Select
                                ' Codes 5 and 131 share one mapping, so both become the same
                                ' floating type on each dialect.
                                Case 5, 131  ' Double
                                    Select Case Get_oTipoComandiSQL()
                                        Case TipoComandiSQL.SqlDeveloper
                                            TIPO_CAMPO = "FLOAT"
                                        Case TipoComandiSQL.SqlServer
                                            TIPO_CAMPO = "DOUBLE"
                                        Case TipoComandiSQL.MySQL
                                            TIPO_CAMPO = "FLOAT"
                                        Case Else
                                            TIPO_CAMPO = "DOUBLE"
                                    End Select
                                ' Only Access and OleDB get DATE; every other dialect, including
                                ' unknown ones, gets DATETIME.
                                Case 7, 135  ' Date
                                    Select Case Get_oTipoComandiSQL()
                                        Case TipoComandiSQL.SqlDeveloper
                                            TIPO_CAMPO = "DATETIME"
                                        Case TipoComandiSQL.SqlServer
                                            TIPO_CAMPO = "DATETIME"
                                        Case TipoComandiSQL.MySQL
                                            TIPO_CAMPO = "DATETIME"
                                        Case TipoComandiSQL.Access
                                            TIPO_CAMPO = "DATE"
                                        Case TipoComandiSQL.OleDB
                                            TIPO_CAMPO = "DATE"
                                        Case Else
                                            TIPO_CAMPO = "DATETIME"
                                    End Select
                                ' Boolean columns are made nullable whatever IS_NULLABLE says. On
                                ' MySQL they become a two-value ENUM of the strings True and
                                ' False.
                                Case 11       ' Boolean
                                    NULLABLE_CAMPO = "NULL"
                                    Select Case Get_oTipoComandiSQL()
                                        Case TipoComandiSQL.SqlDeveloper
                                            TIPO_CAMPO = "BIT"
                                        Case TipoComandiSQL.SqlServer
                                            TIPO_CAMPO = "BIT"
                                        Case TipoComandiSQL.MySQL
                                            TIPO_CAMPO = "ENUM('True','False')"
                                        Case TipoComandiSQL.OleDB
                                            TIPO_CAMPO = "NUMBER"
                                        Case Else
                                            TIPO_CAMPO = "BOOLEAN"
                                    End Select
                                Case 17      ' Byte
                                    Select Case Get_oTipoComandiSQL()
                                        Case TipoComandiSQL.SqlDeveloper
                                            TIPO_CAMPO = "TINYINT"
                                        Case TipoComandiSQL.SqlServer
                                            TIPO_CAMPO = "SHORT"
                                        Case TipoComandiSQL.MySQL
                                            TIPO_CAMPO = "SMALLINT (6)"
                                        Case Else
                                            TIPO_CAMPO = "SHORT"
                                    End Select
                                ' Code 128 gets IMAGE on every dialect, with no per-dialect
                                ' choice.
                                Case 128     ' Byte()
                                    TIPO_CAMPO = "IMAGE"
                                ' The length is put into the type first. For example, length 255
                                ' gives NVARCHAR (255) on SqlDeveloper, TEXT (255) on SqlServer
                                ' and VARCHAR (255) elsewhere.
                                Case 129, 130   ' String      129 = string variabile   130 = string fisso
                                    Select Case Get_oTipoComandiSQL()
                                        Case TipoComandiSQL.SqlDeveloper
                                            TIPO_CAMPO = "NVARCHAR (" & LUNGHEZZA_CAMPO & ")"
                                        Case TipoComandiSQL.SqlServer
                                            TIPO_CAMPO = "TEXT (" & LUNGHEZZA_CAMPO & ")"
                                        Case Else
                                            TIPO_CAMPO = "VARCHAR (" & LUNGHEZZA_CAMPO & ")"
                                    End Select
                                    ' A length of 0 or above 70000 replaces the sized type with
                                    ' the dialect's long-text type. For example, length 0 on MySQL
                                    ' gives TEXT, and on OleDB a VARCHAR with no size.
                                    If LUNGHEZZA_CAMPO = 0 Or LUNGHEZZA_CAMPO > 70000 Then
                                        Select Case Get_oTipoComandiSQL()
                                            Case TipoComandiSQL.SqlDeveloper
                                                TIPO_CAMPO = "TEXT"
                                            Case TipoComandiSQL.SqlServer
                                                TIPO_CAMPO = "MEMO"
                                            Case TipoComandiSQL.MySQL
                                                TIPO_CAMPO = "TEXT"
                                            Case TipoComandiSQL.Access
                                                TIPO_CAMPO = "MEMO"
                                            Case TipoComandiSQL.OleDB
                                                TIPO_CAMPO = "VARCHAR"
                                            Case Else
                                                TIPO_CAMPO = "TEXT"
                                        End Select
                                    End If
                                    ' SqlServer string columns are always nullable, whatever
                                    ' IS_NULLABLE said.
                                    Select Case Get_oTipoComandiSQL()
                                        Case TipoComandiSQL.SqlServer
                                            NULLABLE_CAMPO = "NULL"
                                    End Select
                                Case Else
                                    Messaggio("Tipo colonna non gestito : Tipo " & CStr(Conv(RColumn("DATA_TYPE"), VariantType.String, "")) & " - Tabella " & NOME_TABELLA & " - Colonna " & NOME_CAMPO, "", True, False, False)
                            End Select
                            ' CREATE TABLE carries only the first matched column, and its name is
                            ' written bare, while the ALTER below wraps names in square brackets.
                            ' On a table that already exists the CREATE does not return NO_ERR, so
                            ' it is not logged.
                            If NumColonne = 1 Then
                                Dim SqlCreateTable As String = "CREATE TABLE " & NOME_TABELLA
                                SqlCreateTable = SqlCreateTable & " (" & NOME_CAMPO & " " & TIPO_CAMPO & " " & NULLABLE_CAMPO & ")"
                                If ExecuteSQL(SqlCreateTable, Nothing, "", cn, False, False, 0, -1, False, Nothing, "", False, False) = ErrInt.NO_ERR Then
                                    Dim Ubd As Integer = UBound(LOG) + 1
                                    ReDim Preserve LOG(Ubd)
                                    LOG(Ubd) = SqlCreateTable
                                End If
                            End If
                            ' Runs for every column, including the first. For a column that
                            ' already exists, ExecuteSQL does not return NO_ERR and the statement
                            ' is left out of the log, so only columns that are really added are
                            ' logged. Example: ALTER TABLE CLIENTI ADD [CODICE] VARCHAR (20) NULL.
                            Dim SqlAddColum As String = "ALTER TABLE " & NOME_TABELLA
                            SqlAddColum = SqlAddColum & " ADD [" & NOME_CAMPO & "] " & TIPO_CAMPO & " " & NULLABLE_CAMPO
                            If ExecuteSQL(SqlAddColum, Nothing, "", cn, False, False, 0, -1, False, Nothing, "", False, False) = ErrInt.NO_ERR Then
                                Dim Ubd As Integer = UBound(LOG) + 1
                                ReDim Preserve LOG(Ubd)
                                LOG(Ubd) = SqlAddColum
                            End If
                        End If
                    Next
                    '****************************************************************************
                    '*************       GESTIONE INDICES                   *********************
                    '****************************************************************************
                    Dim LIST_INDEXES(0) As String
                    ' This Catch reports an index failure, but it also encloses the data import,
                    ' which has its own Catch below.
                    Try
                        Dim INDICI As DataTable = New DataTable
                        ' Like the columns list, the indexes list is read again for each table and
                        ' filtered by TABLE_NAME.
                        INDICI.ReadXml(cFileINDEXES)

                        '**************************************
                        '******    CREAZIONE INDICES    *******
                        '**************************************
                        Dim SqlIndice As String = ""
                        ' RTableINDEX holds text appended after the closing parenthesis (" WITH
                        ' PRIMARY" on the Case Else dialects). NOME_INDICE holds the name of the
                        ' last index started.
                        Dim RTableINDEX As String = ""
                        Dim NOME_INDICE As String = ""
                        NumColonne = 0
                        Dim RIndex As DataRow = Nothing
                        ' The rows of one index must be consecutive, with ORDINAL_POSITION 1
                        ' first, because a row at position 1 sends the statement built so far.
                        ' Example: rows (IX_A, COL1, 1), (IX_A, COL2, 2), (PK, ID, 1) send CREATE
                        ' INDEX IX_A on T (COL1, COL2) when the PK row arrives; the PK statement
                        ' is sent after the loop.
                        For Each RIndex In INDICI.Rows
                            DoEvents()
                            If RIndex("TABLE_NAME") = NOME_TABELLA Then
                                Dim NOME_CAMPO As String = RIndex("COLUMN_NAME")

                                If RIndex("ORDINAL_POSITION") = 1 Then
                                    If SqlIndice <> "" Then
                                        SqlIndice = SqlIndice & ") " & RTableINDEX
                                        If ExecuteSQL(SqlIndice, Nothing, "", cn, False, False, 0, -1, False, Nothing, "", False, False) = ErrInt.NO_ERR Then
                                            Dim Ubd As Integer = UBound(LOG) + 1
                                            ReDim Preserve LOG(Ubd)
                                            LOG(Ubd) = SqlIndice
                                        End If
                                    End If
                                    SqlIndice = "CREATE INDEX " + RIndex("INDEX_NAME") + " on " + NOME_TABELLA + " (" + NOME_CAMPO
                                    RTableINDEX = ""
                                    NOME_INDICE = RIndex("INDEX_NAME")
                                    ' Primary keys take one of three forms. SqlDeveloper gets an
                                    ' ALTER TABLE with constraint PK_<table>_<index>, clustered.
                                    ' Every TipoComandiSQL value from MySQL to SqlServerCE, in the
                                    ' enum's numeric order, gets a unique index. Any other dialect
                                    ' keeps CREATE INDEX and adds WITH PRIMARY.
                                    If RIndex("PRIMARY_KEY") Then
                                        Select Case Get_oTipoComandiSQL()
                                            Case TipoComandiSQL.SqlDeveloper
                                                SqlIndice = "ALTER TABLE " + NOME_TABELLA + " ADD CONSTRAINT PK_" + NOME_TABELLA + "_" + RIndex("INDEX_NAME") + " PRIMARY KEY CLUSTERED  (" + NOME_CAMPO
                                            Case TipoComandiSQL.MySQL To TipoComandiSQL.SqlServerCE
                                                SqlIndice = "CREATE UNIQUE INDEX " + RIndex("INDEX_NAME") + " on " + NOME_TABELLA + " (" + NOME_CAMPO
                                            Case Else
                                                RTableINDEX = " WITH PRIMARY"
                                        End Select
                                    End If
                                Else
                                    ' A row with a position other than 1 is appended to whatever
                                    ' statement is open; INDEX_NAME is not compared.
                                    SqlIndice = SqlIndice & ", " & NOME_CAMPO
                                End If
                                ' Every column of any primary-key index is collected here. In
                                ' update mode, further down, these columns form the WHERE clause and all
                                ' other columns form the SET list.
                                If RIndex("PRIMARY_KEY") Then
                                    ' LIST_INDEXES starts with one empty slot, and Length is the
                                    ' next free index. A key on (ID, ANNO), for example, gives
                                    ' {Nothing, "ID", "ANNO"}. The array is declared inside the
                                    ' table loop, so each table starts fresh.
                                    Dim xx As Integer = LIST_INDEXES.Length
                                    ReDim Preserve LIST_INDEXES(xx)
                                    LIST_INDEXES(xx) = NOME_CAMPO
                                End If
                            End If
                        Next
                        ' Sends the last index statement built for this table, which no later row
                        ' at position 1 would send.
                        If SqlIndice <> "" Then
                            SqlIndice = SqlIndice & ") " & RTableINDEX
                            If ExecuteSQL(SqlIndice, Nothing, "", cn, False, False, 0, -1, False, Nothing, "", False, False) = ErrInt.NO_ERR Then
                                Dim Ubd As Integer = UBound(LOG) + 1
                                ReDim Preserve LOG(Ubd)
                                LOG(Ubd) = SqlIndice
                            Else
                                ' NOME_INDICE holds the name of the index that just failed.
                                If NOME_INDICE = "OC_INDICE" Then
                                    Messaggio("Verificare se presente OC_INDICE sulle tabelle FC_COMMESSE e FC_DISPONIBILITA", "", True, False, False)
                                End If
                            End If
                        End If

                        '****************************************************************************
                        '*************       GESTIONE DATI TABELLA              *********************
                        '****************************************************************************
                        '*********    WHERE KEY    ***********
                        Try
                            ' Rows are imported only when AncheDati is set and <export
                            ' path>\<table>.XML exists; a missing file is skipped without a
                            ' message.
                            If AncheDati Then
                                Dim cFileDati As String = GetPath_Export("TABLE") & "\" & NOME_TABELLA & ".XML"

                                If IOExist(cFileDati) Then
                                    Dim Conta As Long = 0
                                    Dim DATI As DataTable = New DataTable
                                    DATI.ReadXml(cFileDati)

                                    '*********************************************************************************************************************
                                    '************************ INIZIO VALORIZZAZIONE DI CHECK PER OGNI CAMPO **********************************************
                                    Dim CtrlCampi As New ArrayList
                                    For Each CampoDATI As DataColumn In DATI.Columns
                                        Dim CAMPO As String = CampoDATI.ColumnName
                                        Dim TIPO As String = UCase(Conv(CampoDATI.DataType.Name, VariantType.String, ""))
                                        CtrlCampi.Add(CAMPO & ";" & TIPO)
                                    Next
                                    '************************ FINE VALORIZZAZIONE DI CHECK PER OGNI CAMPO ************************************************
                                    '*********************************************************************************************************************

                                    '***************************************************************************************************************
                                    '*********************************  SPOSTAMENTO DATI *************************************************************
                                    For Each RowDati As DataRow In DATI.Rows
                                        Conta = Conta + 1
                                        Dim SqlWhere As String = ""
                                        Dim SqlColumns As String = ""
                                        Dim SqlValues As String = ""
                                        Dim SqlUpdateSET As String = "UPDATE " + Conv(NOME_TABELLA, VariantType.String, "") + " SET "
                                        Dim SqlFields As String = ""
                                        Dim Sql As String = ""
                                        ' Each entry is split back at ";" into the field name and
                                        ' the type name, and every field goes into the INSERT
                                        ' lists.
                                        For Each Sql In CtrlCampi
                                            Dim CampoImportaz As String = CampoMemoRigaColonna(Sql, 1, 1, ";")
                                            Dim TipoCampoImportaz As String = CampoMemoRigaColonna(Sql, 1, 2, ";")
                                            ' Keeps only the first field name; the existence
                                            ' SELECT below reads just that column.
                                            If SqlFields = "" Then SqlFields = CampoImportaz
                                            Dim ValoreCampoImportaz As String = ""
                                            ' The .NET type name picks the conversion before CSQL
                                            ' formats the literal. INT16 is converted as Integer
                                            ' and INT32 as Long. Any type name not listed, such as
                                            ' BYTE, falls to the Double conversion.
                                            Select Case TipoCampoImportaz
                                                Case "INT", "INT16"
                                                    ValoreCampoImportaz = CSQL(Conv(RowDati(CampoImportaz), VariantType.Integer, ""), ConvSQL.Int, False)
                                                Case "LONG", "INT32", "INT64"
                                                    ValoreCampoImportaz = CSQL(Conv(RowDati(CampoImportaz), VariantType.Long, ""), ConvSQL.Long, False)
                                                Case "SINGLE", "SHORT"
                                                    ValoreCampoImportaz = CSQL(Conv(RowDati(CampoImportaz), VariantType.Single, ""), ConvSQL.Single, False)
                                                Case "DOUBLE", "FLOAT", "DECIMAL"
                                                    ValoreCampoImportaz = CSQL(Conv(RowDati(CampoImportaz), VariantType.Double, ""), ConvSQL.Double, False)
                                                Case "DATETIME"
                                                    ValoreCampoImportaz = CSQL(Conv(RowDati(CampoImportaz), VariantType.Date, ""), ConvSQL.Date, False)
                                                Case "BOOLEAN"
                                                    ValoreCampoImportaz = CSQL(Conv(RowDati(CampoImportaz), VariantType.Boolean, ""), ConvSQL.Boolean, False)
                                                Case "STRING"
                                                    ValoreCampoImportaz = CSQL(Conv(RowDati(CampoImportaz), VariantType.String, ""), ConvSQL.String, False)
                                                Case Else
                                                    ValoreCampoImportaz = CSQL(Conv(RowDati(CampoImportaz), VariantType.Double, ""), ConvSQL.Double, False)
                                            End Select

                                            Dim bKeyWhere As Boolean = False
                                            ' The WHERE and SET parts are built only in update
                                            ' mode. Fields found in LIST_INDEXES go to WHERE,
                                            ' joined with AND; all other fields go to SET.
                                            If Not AncheDati_SoloInsertVeloce Then
                                                For Each NomeChiave As String In LIST_INDEXES
                                                    If NomeChiave = CampoImportaz Then
                                                        bKeyWhere = True
                                                        Exit For
                                                    End If
                                                Next

                                                If bKeyWhere Then
                                                    If SqlWhere = "" Then
                                                        SqlWhere = SqlWhere & "WHERE [" & CampoImportaz & "] = " & ValoreCampoImportaz
                                                    Else
                                                        SqlWhere = SqlWhere & " AND [" & CampoImportaz & "] = " & ValoreCampoImportaz
                                                    End If
                                                Else
                                                    SqlUpdateSET = SqlUpdateSET & "[" & CampoImportaz & "] = " & ValoreCampoImportaz & ", "
                                                End If
                                            End If
                                            ' The INSERT column and value lists are built in both
                                            ' modes, each item followed by ", ".
                                            SqlColumns = SqlColumns & "[" & CampoImportaz & "]" & ", "
                                            SqlValues = SqlValues & ValoreCampoImportaz & ", "
                                        Next
                                        ' Cuts the trailing ", " from each list. For example,
                                        ' "[A], [B], " becomes "[A], [B]".
                                        SqlColumns = Mid(SqlColumns, 1, Len(SqlColumns) - 2)
                                        SqlValues = Mid(SqlValues, 1, Len(SqlValues) - 2)
                                        SqlUpdateSET = Mid(SqlUpdateSET, 1, Len(SqlUpdateSET) - 2)

                                        ' Gives UPDATE <table> SET [X] = ..., [Y] = ... WHERE [ID]
                                        ' = ..., and is used only when a matching row is found.
                                        SqlUpdateSET = SqlUpdateSET & " " & SqlWhere

                                        ' Fast mode inserts every row and ignores what ExecuteSQL
                                        ' returns, so rows the target refuses are dropped without
                                        ' a message or a log line.
                                        If AncheDati_SoloInsertVeloce Then
                                            Dim SqlInsert As String = "INSERT INTO " & NOME_TABELLA & " (" & SqlColumns & ") VALUES (" & SqlValues & ")"
                                            ExecuteSQL(SqlInsert, Nothing, "", cn, False, False, 0, -1, False, Nothing, "", False, False)
                                        Else
                                            ' SqlWhere is empty when the index list gave no
                                            ' primary-key columns for this table, or none of them
                                            ' appear in the export; then every row is inserted.
                                            If SqlWhere <> "" Then
                                                Dim bPresente As Boolean = False
                                                ' An existence check by key costs one extra SELECT
                                                ' per row. It reads only the first data column,
                                                ' the one SqlFields holds.
                                                Dim SqlSelect As String = "SELECT " & SqlFields & " FROM " & NOME_TABELLA & " " & SqlWhere
                                                ' A successful Read means at least one row already
                                                ' has this key, so the row is updated instead of
                                                ' inserted.
                                                Dim OBJ = New DBReader(Nothing, cn, SqlSelect, False, Nothing, True)
                                                If OBJ.Read Then
                                                    bPresente = True
                                                End If
                                                OBJ.Close()
                                                OBJ = Nothing
                                                If bPresente Then
                                                    ExecuteSQL(SqlUpdateSET, Nothing, "", cn, False, False, 0, -1, False, Nothing, "", False, False)
                                                Else
                                                    Dim SqlInsert As String = "INSERT INTO " & NOME_TABELLA & " (" & SqlColumns & ") VALUES (" & SqlValues & ")"
                                                    ExecuteSQL(SqlInsert, Nothing, "", cn, False, False, 0, -1, False, Nothing, "", False, False)
                                                End If
                                            Else
                                                Dim SqlInsert As String = "INSERT INTO " & NOME_TABELLA & " (" & SqlColumns & ") VALUES (" & SqlValues & ")"
                                                ExecuteSQL(SqlInsert, Nothing, "", cn, False, False, 0, -1, False, Nothing, "", False, False)
                                            End If
                                        End If

                                        Try
                                            ' In update mode the status text changes on every row.
                                            ' In fast mode it changes only when Conta / 10 gives
                                            ' the same value converted to Long and to Single, as
                                            ' for Conta = 10, 20, 30.
                                            Dim BooMod10 As Boolean = True
                                            If AncheDati_SoloInsertVeloce Then
                                                If Conv(Conta / 10, VariantType.Long, "") = Conv(Conta / 10, VariantType.Single, "") Then
                                                Else
                                                    BooMod10 = False
                                                End If
                                            End If
                                            If BooMod10 Then
                                                If Label IsNot Nothing Then
                                                    Select Case Label.GetType().ToString
                                                        Case "System.Windows.Controls.Label"
                                                            Label.Content = "Importazione " & NOMEAZIENDA & " in corso : " & NOME_TABELLA & ", record " & CStr(Conta)
                                                        Case Else
                                                            Label.Text = "Importazione " & NOMEAZIENDA & " in corso : " & NOME_TABELLA & ", record " & CStr(Conta)
                                                    End Select
                                                End If
                                            End If
                                        Catch Ex As Exception
                                        End Try
                                        ' Lets the interface process pending events after each
                                        ' row.
                                        DoEvents()
                                    Next
                                    '***************************************************************************************************************
                                End If
                            End If

                        Catch ex As Exception
                            ' An exception in the data part ends this table's rows at the failing
                            ' row, and the loop goes on with the next table.
                            Messaggio("Fallita importazione della tabella " & NOME_TABELLA, "", True, False, False)
                        End Try
                    Catch ex As Exception
                        ' Reached by errors outside the inner Try, such as an unreadable indexes
                        ' list; the loop goes on with the next table.
                        Messaggio("Fallita creazione indici della tabella " & NOME_TABELLA, "", True, False, False)
                    End Try
                End If
            Next

            ' The connection is closed before the success message, and again on the failure path
            ' in the Catch.
            ChiudiConnection(cn)
            cn = Nothing

            ' The success message appears only when no company name is given.
            If Conv(NOMEAZIENDA, VariantType.String, "") = "" Then
                Messaggio("Operazione eseguita correttamente", "", True, False, False)
            End If
            Eseguito = True
        Catch ex As Exception
            ' Eseguito stays False here. The log is still written and opened below, and the
            ' columns list is still renamed.
            If cn IsNot Nothing Then ChiudiConnection(cn)
            Messaggio("Operazione fallita", "", True, False, False)
        End Try

        ' The log is written and opened after success or failure, listing only the statements that
        ' returned NO_ERR.
        IOWriteTextFile(cLOG, LOG, False, False)
        ExecuteWinCmd(cLOG, "", False, True)
        ' Any older .OK copy is removed so the rename can take its name. The next call then
        ' restores the list at its start through the copy-back.
        IOKill(cFileCOLUMNS & ".OK", True, False)
        IOFileRename(cFileCOLUMNS, cFileCOLUMNS & ".OK")
        Try
            ' SetTIPODB was switched to the target connection above. It is set back from the basic
            ' connection string here, so code running after the import does not keep using the
            ' imported database's type.
            CN_GlobalConnection = Nothing
            ' The same steps as at the start of the function, applied to the basic connection
            ' string.
            ConnectionString = FindBasicConnectionString()
            ConnectionString = ConvConnString(ConnectionString, False)
            SetTIPODB(ConnectionString)
        Catch ex As Exception
            Messaggio("Riavviare " & APPLICATION_NAME, "", True, False, False)
        End Try

        ' Sent after every run that got past the opening checks, whatever Eseguito holds.
        GNWebService_WriteLog("UDB_Import", "AggiornoDB")

        ' False also covers the early returns for a missing list, a failed premium check or an
        ' invalid date.
        Return Eseguito
    End Function
End Module
