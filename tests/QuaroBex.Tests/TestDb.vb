Imports MySqlConnector

''' <summary>
''' The test database erp_quarobex on the MariaDB of this machine, made from the part's schema file,
''' and the program's globals pointed at it.
''' </summary>
Module TestDb

    Public Const ConnString As String = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=127.0.0.1;PORT=3306;DATABASE=erp_quarobex;USER=erp;PASSWORD=erp;OPTION=3"

    Public Sub NewDatabase()
        ' WPF is not on this runtime: the first reference to a method taking a WPF list view fails once
        ' while the assembly is looked for, later ones go on without it.
        Try
            TouchWpfTypes()
        Catch ex As Exception
        End Try
        Dim Schema As String = System.IO.File.ReadAllText(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LormeTo_schema.sql"))
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp;AllowUserVariables=true")
            cn.Open()
            Using cmd As New MySqlCommand("DROP DATABASE IF EXISTS erp_quarobex; CREATE DATABASE erp_quarobex; USE erp_quarobex; " & Schema & ProductionTables, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")   ' dates as the program writes them
        ClsB_Base.Global.APPLICATION_ISWEBSERVICE = True   ' messages go to the working monitor, not to a window
        ClsB_Base.Global.APPLICATION_DBCONNSTRING = ConnString
        ClsB_Base.DBFunct.SetTIPODB(ConnString)
    End Sub

    ' Production tables, as the part's classes read and write them.
    Private Const ProductionTables As String =
        "ALTER TABLE OR_TESTATA ADD TO_NUMERO BIGINT NOT NULL DEFAULT 0 FIRST, ADD PRIMARY KEY (TO_NUMERO); " &
        "CREATE TABLE MM_TLAV (TM_MACCHINA VARCHAR(4) NOT NULL, TM_CODART VARCHAR(18) NOT NULL, TM_DATAMOV DATETIME NOT NULL, TM_MAGAZ VARCHAR(5), TM_INIZIOLAV DATETIME NULL, TM_FINELAV DATETIME NULL, TM_NOTE TEXT, TM_OPERATORE VARCHAR(2), TM_RIFMOVMAG BIGINT DEFAULT 0, DATAULTMOD DATETIME NULL, PRIMARY KEY (TM_MACCHINA, TM_CODART, TM_DATAMOV)); " &
        "CREATE TABLE MM_DLAV (DM_MACCHINA VARCHAR(4) NOT NULL, DM_CODART VARCHAR(18) NOT NULL, DM_DATAMOV DATETIME NOT NULL, DM_PROGR INT DEFAULT 0, DM_MINLAV INT DEFAULT 0, DM_PROGRAMMA VARCHAR(20), DM_LUNGH DOUBLE DEFAULT 0, DM_LARGH DOUBLE DEFAULT 0, DM_ALT DOUBLE DEFAULT 0, DM_PESO DOUBLE DEFAULT 0, DM_NOTE TEXT, DM_CODPROD VARCHAR(18), DM_VARPROD VARCHAR(4), DM_UNMIS VARCHAR(3), DM_QTA DOUBLE DEFAULT 0, DM_QTA_TC TEXT); " &
        "CREATE TABLE MM_IMPEGNATO (MM_TIPO VARCHAR(2) NOT NULL, MM_NUMERO BIGINT NOT NULL, MM_DATA DATETIME NULL, MM_MAGAZ VARCHAR(5) DEFAULT '', MM_CODART VARCHAR(18) DEFAULT '', MM_VAR VARCHAR(4) DEFAULT '', MM_QTA DOUBLE DEFAULT 0, MM_QTA_TC TEXT, MM_CODART_PADRE VARCHAR(18) DEFAULT '', MM_VAR_PADRE VARCHAR(4) DEFAULT '', MM_QTA_PADRE DOUBLE DEFAULT 0, MM_RIFORD BIGINT DEFAULT 0); " &
        "CREATE TABLE OR_SCORTE (OR_NUMERO BIGINT NOT NULL, OR_CLIDEST VARCHAR(5) NOT NULL, OR_ART VARCHAR(18) NOT NULL, OR_VAR VARCHAR(4) NOT NULL DEFAULT '', OR_NUMORDCLI BIGINT NOT NULL, OR_QTA DOUBLE DEFAULT 0, OR_QTA_TC TEXT, OR_DATAULT DATETIME NULL, PRIMARY KEY (OR_NUMERO, OR_CLIDEST, OR_ART, OR_VAR, OR_NUMORDCLI)); " &
        "CREATE TABLE MM_PPROD_T (TM_NUMERO BIGINT NOT NULL PRIMARY KEY, TM_DATA DATETIME NULL, TM_MAGAZ VARCHAR(5) DEFAULT '', TM_PROGETTO VARCHAR(10) DEFAULT '', TM_DESCRI VARCHAR(50) DEFAULT '', TM_NOTE TEXT, TM_ESEGUITO TINYINT(1) DEFAULT 0, TM_OPERATORE VARCHAR(2) DEFAULT '', DATAULTMOD DATETIME NULL); " &
        "CREATE TABLE MM_PPROD_D (MM_NUMERO BIGINT NOT NULL, MM_PROGR INT NOT NULL, MM_CAUSALE_LAVORAZIONE VARCHAR(50) DEFAULT '', MM_TIPO_LAVORAZIONE VARCHAR(50) DEFAULT '', MM_CODART VARCHAR(50) DEFAULT '', MM_VAR VARCHAR(50) DEFAULT '', MM_UNMIS VARCHAR(50) DEFAULT '', MM_PRIORITA VARCHAR(50) DEFAULT '', MM_DALRIVIK VARCHAR(50) DEFAULT '', MM_TERZISTA VARCHAR(50) DEFAULT '', MM_OPERATORE VARCHAR(50) DEFAULT '', MM_COD_PART_PROGRAM VARCHAR(50) DEFAULT '', MM_LOTTO1_ORDCLI VARCHAR(50) DEFAULT '', MM_CQ_DESCRI VARCHAR(50) DEFAULT '', MM_CQ_CONTROLLORE VARCHAR(50) DEFAULT '', MM_CQ_TIPODIFETTO VARCHAR(50) DEFAULT '', MM_QTA DOUBLE DEFAULT 0, MM_AGGQTAPRO_QTAGIAINLAV DOUBLE DEFAULT 0, MM_AGGQTAPRO_QTATOTORD DOUBLE DEFAULT 0, MM_CQ_QTAOK DOUBLE DEFAULT 0, MM_CQ_QTASCARTATA DOUBLE DEFAULT 0, MM_QTA_TC TEXT, MM_ARTICOLI_ACCESSORI TEXT, MM_NOTE TEXT, MM_AGGQTAPRO_QTAGIAINLAV_TC TEXT, MM_AGGQTAPRO_QTATOTORD_TC TEXT, MM_CQ_QTAOK_TC TEXT, MM_CQ_QTASCARTATA_TC TEXT, MM_CQ_NOTE TEXT, MM_RIFORD BIGINT DEFAULT 0, MM_RIFMOVMAG BIGINT DEFAULT 0, MM_DATA_PIANIFICAZIONE DATETIME NULL, MM_DATA_PRODUZIONE DATETIME NULL, MM_DATAPCONS_ORDCLI DATETIME NULL, MM_CQ_DATAVERIFICA DATETIME NULL, MM_ORDINE_TERZISTA TINYINT(1) DEFAULT 0, MM_DDT_TERZISTA TINYINT(1) DEFAULT 0, MM_ESEGUITO TINYINT(1) DEFAULT 0, MM_AGGIORNARE_QTAPRONTA_SUORDINE TINYINT(1) DEFAULT 0, PRIMARY KEY (MM_NUMERO, MM_PROGR)); "

    Private Sub TouchWpfTypes()
        TakesWpfListView(Nothing)
    End Sub

    Private Sub TakesWpfListView(ByVal L As ClsB_BaseUC.UCWPF_SuperListView)
    End Sub

    Public Function Scalar(ByVal Sql As String, ByVal ParamArray Values() As Object) As Object
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=erp_quarobex;User ID=erp;Password=erp")
            cn.Open()
            Using cmd As New MySqlCommand(Sql, cn)
                For i As Integer = 0 To Values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
