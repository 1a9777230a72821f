' Dumps the OLE DB schema of the active database, and optionally every table's rows, to XML files,
' then replays that schema as DDL against a database. UDB_Export writes LIST_TABLES.XML and
' LIST_COLUMNS.XML under APPLICATION_PATH. UDB_Export_VerLight and UDB_RedefineStruct read those
' files back, so the export has to run first. The two UDB_Import procedures run fixed DDL: one
' drops indexes and widens text columns, the other drops legacy columns and records GBL_VDB in
' TA_CONFIG. Every routine except UDB_Export_VerLight reconfigures the global database type
' through ConvConnString and SetTIPODB, and the export and redefine routines set it back to the
' basic connection when they finish.
Imports System.Data.OleDb
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.DBFunct
Imports ClsB_Base.IO
Imports ClsB_Base.Form
Imports LormeTo
Imports LormeTo.Gea
Imports LormeTo.GeaPRM

''' <summary>
''' Declares no fields of its own, so all shared state lives in globals such as APPLICATION_PATH,
''' CN_GlobalConnection and the database type set by SetTIPODB.
''' </summary>
Module ALRINO_TOOLS

  ''' <summary>
  ''' Opens its own OleDbConnection, writes the three schema lists, derives the light lists from
  ''' them and, when AncheDati is True, writes one XML file per table. Label may be a WPF or
  ''' WinForms label and only receives progress text. Both the success path and the failure path
  ''' restore the basic connection settings before showing a message.
  ''' </summary>
  Public Sub UDB_Export(Optional ByVal AncheDati As Boolean = False, Optional ByVal Label As Object = Nothing, Optional ByVal ConnectionString As String = "")
    Dim cn1 As System.Data.OleDb.OleDbConnection = Nothing
    Try
      ' An empty argument falls back to the basic connection string. ConvConnString is called here
      ' with True, while every other call in this module passes False; the True form is what gets
      ' opened as an OleDbConnection.
      If ConnectionString = "" Then ConnectionString = FindBasicConnectionString()
      ConnectionString = ConvConnString(ConnectionString, True)
      SetTIPODB(ConnectionString)
      '
      cn1 = New System.Data.OleDb.OleDbConnection(ConnectionString)
      cn1.Open()
      '
      'LISTA TABELLE DB DEFAULT
      Dim db1 As System.Data.DataTable = cn1.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
      ' The restriction array fills only its fourth slot, TABLE_TYPE, so views and system tables
      ' are left out. WriteSchema embeds the XSD, which lets DataTable.ReadXml in
      ' UDB_RedefineStruct reload the file with typed columns such as IS_NULLABLE and DATA_TYPE.
      db1.WriteXml(APPLICATION_PATH & "\LIST_TABLES.XML", XmlWriteMode.WriteSchema)

      'LISTA COLONNE DB DEFAULT
      Dim db2 As System.Data.DataTable = cn1.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, Nothing, Nothing})
      ' No restrictions are set, so every column of every object is listed. UDB_Export_VerLight
      ' parses this file as plain text, line by line, while UDB_RedefineStruct reads it as a
      ' DataTable.
      db2.WriteXml(APPLICATION_PATH & "\LIST_COLUMNS.XML", XmlWriteMode.WriteSchema)

      'LISTA indexes DB DEFAULT
      Dim db3 As System.Data.DataTable = cn1.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Indexes, New Object() {Nothing, Nothing, Nothing, Nothing})
      ' No routine in this module reads the index list back. The UDB_Export_VerLight call that
      ' follows reads the table and column files just written, so it must stay after these writes.
      db3.WriteXml(APPLICATION_PATH & "\LIST_INDEXES.XML", XmlWriteMode.WriteSchema)
      '
      UDB_Export_VerLight()
      '
      If AncheDati Then
        'Scarica tutte tabelle
        For Each dRiga As DataRow In db1.Rows
          ' db1 holds only base tables, so the data export covers exactly the tables listed in
          ' LIST_TABLES.XML.
          Dim NOMETabella As String = dRiga("TABLE_NAME")
          Try
            ' Late binding picks the property by runtime type: a WPF Label exposes Content, while
            ' any other object is assumed to have Text. A failure here is swallowed so that a
            ' wrong control never stops the export.
            If Label IsNot Nothing Then
              Dim XLabel As String = Label.GetType.ToString()
              Select Case XLabel
                Case "System.Windows.Controls.Label"
                  Label.Content = "Esportazione in corso : " & NOMETabella
                Case Else
                  Label.Text = "Esportazione in corso : " & NOMETabella
              End Select
            End If
          Catch ex As Exception
          End Try
          ' Lets the UI repaint the label between tables, since the whole export runs on the
          ' calling thread.
          DoEvents()
          Try
            ' A closing bracket in a name is doubled so it stays inside the quoted identifier; for
            ' example, table a]b becomes SELECT * FROM [a]]b].
            Dim QUERY As String = "SELECT * FROM [" & NOMETabella.Replace("]", "]]") & "]"
            Dim RS As System.Data.OleDb.OleDbDataAdapter = Nothing
            RS = New System.Data.OleDb.OleDbDataAdapter(QUERY, cn1)
            Dim ds As New DataSet
            RS.Fill(ds)
            Dim db11 As System.Data.DataTable = ds.Tables(0)
            ' One file per table, named after the table, is written under the export path;
            ' WriteSchema keeps column types so the rows can be reloaded later.
            db11.WriteXml(GetPath_Export("TABLE") & "\" & NOMETabella & ".XML", XmlWriteMode.WriteSchema)
          Catch ex As Exception
            ' A failure on one table only reports that table, and the loop continues with the next
            ' one.
            Messaggio("Si è verificato un errore durante l'Esportazione della tabella " & NOMETabella)
          End Try
        Next
      End If
      ' The export connection is closed before the global settings are switched back to the basic
      ' connection in the False form.
      cn1.Close()
      '
      ConnectionString = FindBasicConnectionString()
      ConnectionString = ConvConnString(ConnectionString, False)
      SetTIPODB(ConnectionString)
      '
      Messaggio("Operazione eseguita correttamente")
    Catch ex As Exception
      ' The failure path mirrors the success path: it closes the connection if it was created and
      ' restores the basic settings, ignoring any error from that restore so the original
      ' exception message is still shown.
      If cn1 IsNot Nothing Then cn1.Close()
      Try
        ConnectionString = FindBasicConnectionString()
        ConnectionString = ConvConnString(ConnectionString, False)
        SetTIPODB(ConnectionString)
      Catch ex2 As Exception
      End Try
      Messaggio("Esportazione Impossibile." & vbNewLine & ex.Message & vbNewLine & _
                "L'esportazione è possibile solo da un database SQLServer o Access in configurazione locale." & vbNewLine & _
                "L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService.")
    End Try
  End Sub

  ''' <summary>
  ''' Builds LIST_COLUMNS_LIGHT.XML and LIST_TABLES_LIGHT.XML from the full lists by keeping only
  ''' column rows whose DESCRIPTION starts with NUOVO, plus the table rows of the tables that own
  ''' those columns. It works on the raw text and relies on each row element and each field tag
  ''' sitting on its own line.
  ''' </summary>
  Public Sub UDB_Export_VerLight()
    Dim ListTableName As New Collection
    ClearCollection(ListTableName)
    '####################################################################
    Dim LETTURA_TAB_COLONNE As Boolean = False
    Dim COLONNA_NUOVA As Boolean = False
    Dim TABELLA_NUOVA As String = ""
    '
    Dim DatiTabella As New Collection
    ' Buffers every line of the current row until its closing tag decides whether the row is kept.
    ClearCollection(DatiTabella)
    '
    Dim ColumnTag As New ArrayList
    ' Collects the output lines: everything outside row elements, such as the XML declaration, the
    ' schema and the root tags, plus the kept rows.
    ColumnTag.Clear()
    '
    Dim Riga As String = ""
    Dim LETTURA_XML() As String = ClsB_Base.IO.IOReadTextFile(APPLICATION_PATH & "\LIST_COLUMNS.XML") 'LISTA COLONNE DB DEFAULT
    For Each Riga In LETTURA_XML
      ' A line containing <Columns> opens a row, which resets the flags and the buffer. The schema
      ' part uses xs:element name="Columns", which does not match this text.
      Dim IStart As Integer = InStr(Riga, "<Columns>")
      If IStart > 0 Then
        LETTURA_TAB_COLONNE = True
        COLONNA_NUOVA = False
        TABELLA_NUOVA = ""
        ClearCollection(DatiTabella)
      End If
      ' The marker is matched only as a prefix of the DESCRIPTION text, so a description such as
      ' NUOVO campo qualifies the whole row.
      Dim IIdxNuovo As Integer = InStr(Riga, "<DESCRIPTION>NUOVO")
      If IIdxNuovo > 0 Then COLONNA_NUOVA = True

      '          <Columns>
      '<TABLE_CATALOG>Gea_Archivi</TABLE_CATALOG>
      '<TABLE_SCHEMA></TABLE_SCHEMA>
      '<TABLE_NAME>AB_TESFORMTRIB</TABLE_NAME>
      '<COLUMN_NAME>TI_COMPENTE_IN_UTENTE</COLUMN_NAME>
      '<COLUMN_GUID>{00000000-0000-0000-0000-000000000000}</COLUMN_GUID>
      '<COLUMN_PROPID>0</COLUMN_PROPID>
      '<ORDINAL_POSITION>3</ORDINAL_POSITION>
      '<COLUMN_HASDEFAULT>false</COLUMN_HASDEFAULT>
      '<COLUMN_FLAGS>114</COLUMN_FLAGS>
      '<IS_NULLABLE>false</IS_NULLABLE>
      '<DATA_TYPE>11</DATA_TYPE>
      '<TYPE_GUID>{00000000-0000-0000-0000-000000000000}</TYPE_GUID>
      '<COLUMN_MAYDEFER>false</COLUMN_MAYDEFER>
      '<IS_LONG>false</IS_LONG>
      '<IS_FIXEDLENGTH>true</IS_FIXEDLENGTH>
      '<IS_SEARCHABLE>true</IS_SEARCHABLE>
      '<COLUMN_HASDEFAULT>false</COLUMN_HASDEFAULT>
      '<TYPE_NAME>BIT</TYPE_NAME>
      '<IS_NULLABLE>0</IS_NULLABLE>
      '          </Columns>

      '###### RIGHE DELLA TABELLA CORRENTE ###################
      If LETTURA_TAB_COLONNE Then
        ' The opening and closing tag lines are buffered too, because the flag is set before this
        ' point and cleared only after the end check, so a kept row is written complete.
        DatiTabella.Add(Riga)
        '
        Dim NOMETABELLA As String = GetStringBetween(Riga, "<TABLE_NAME>", "</TABLE_NAME>")
        If NOMETABELLA <> "" Then TABELLA_NUOVA = NOMETABELLA
        '
      Else
        ' Lines outside any row are copied straight through, which keeps the schema and root
        ' element and leaves the light file readable by ReadXml.
        ColumnTag.Add(Riga)
      End If

      '###### SEGNALO FINE TABELLA ############################
      Dim IEnd As Integer = InStr(Riga, "</Columns>")
      ' At </Columns> the buffered row is flushed only if it carried the marker. Its table name is
      ' recorded once per kept column, so ListTableName can hold duplicates.
      If IEnd > 0 Then
        If COLONNA_NUOVA Then
          For Each RigaMemorizzata As String In DatiTabella
            ColumnTag.Add(RigaMemorizzata)
          Next
          '
          If Conv(TABELLA_NUOVA, vbString) <> "" Then ListTableName.Add(TABELLA_NUOVA)
          '
        End If
        LETTURA_TAB_COLONNE = False
        ClearCollection(DatiTabella)
      End If

    Next
    '######################################
    ClsB_Base.IO.IOWriteTextFile(APPLICATION_PATH & "\LIST_COLUMNS_LIGHT.XML", ColumnTag)


    '####################################################################
    LETTURA_TAB_COLONNE = False
    COLONNA_NUOVA = False
    ClearCollection(DatiTabella)
    ColumnTag.Clear()
    Riga = ""
    ' The second pass applies the same buffering to LIST_TABLES.XML with <Tables> rows, keeping a
    ' table row when its TABLE_NAME matches a name collected in the first pass.
    LETTURA_XML = ClsB_Base.IO.IOReadTextFile(APPLICATION_PATH & "\LIST_TABLES.XML") 'LISTA TABELLE DB DEFAULT
    For Each Riga In LETTURA_XML
      Dim IStart As Integer = InStr(Riga, "<Tables>")
      If IStart > 0 Then
        LETTURA_TAB_COLONNE = True
        COLONNA_NUOVA = False
        ClearCollection(DatiTabella)
      End If

      '###### RIGHE DELLA TABELLA CORRENTE ###################
      If LETTURA_TAB_COLONNE Then
        DatiTabella.Add(Riga)
        '
        TABELLA_NUOVA = GetStringBetween(Riga, "<TABLE_NAME>", "</TABLE_NAME>")
        ' The comparison goes through Conv to strings and is exact and case-sensitive. For
        ' example, AN_UTENTE matches only if a NUOVO column of AN_UTENTE was found.
        If Conv(TABELLA_NUOVA, vbString) <> "" Then
          For Each itm1 As String In ListTableName
            If Conv(TABELLA_NUOVA, vbString) = Conv(itm1, vbString) Then
              COLONNA_NUOVA = True
              Exit For
            End If
          Next
          ListTableName.Add(TABELLA_NUOVA)
        End If
      Else
        ColumnTag.Add(Riga)
      End If

      '###### SEGNALO FINE TABELLA ############################
      Dim IEnd As Integer = InStr(Riga, "</Tables>")
      If IEnd > 0 Then
        ' The table row is written only when it matched. Otherwise its buffered lines are dropped,
        ' and only the lines outside rows reach the light file.
        If COLONNA_NUOVA Then
          For Each RigaMemorizzata As String In DatiTabella
            ColumnTag.Add(RigaMemorizzata)
          Next
        End If
        LETTURA_TAB_COLONNE = False
        ClearCollection(DatiTabella)
      End If

    Next
    '######################################
    ClsB_Base.IO.IOWriteTextFile(APPLICATION_PATH & "\LIST_TABLES_LIGHT.XML", ColumnTag)

  End Sub

  ''' <summary>
  ''' Runs a fixed sequence of index drops and text-column widenings on the global connection. The
  ''' value returned by each ExecuteSQL is stored in nRecAff but never inspected, so the sequence
  ''' continues whatever each statement returns.
  ''' </summary>
  Public Sub UDB_Import_PrimaDellaConversioneDatabase(ByVal ConnectionString As String)
    Dim StrSQL As String = ""
    Dim nRecAff As Long = 0

    If ConnectionString = "" Then ConnectionString = FindBasicConnectionString()
    ConnectionString = ConvConnString(ConnectionString, False)
    SetTIPODB(ConnectionString)
    '
    DoEvents()

    ' All statements share the connection object held in CN_GlobalConnection after SetTIPODB has
    ' set the database type.
    Dim cn As Object = CN_GlobalConnection
    ' Each of the five indexes is dropped twice, first in the table.index form here and later in
    ' the index ON table form, so that both spellings are attempted.
    StrSQL = "DROP INDEX MA_LOTTI_VENDITA_T.MA_LOTTO"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "DROP INDEX AN_UTENTE.AN_IND1"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "DROP INDEX AN_UTENTE.AN_IND2"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "DROP INDEX MA_ANAG.MA_IND3"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "DROP INDEX BO_TESTATA.TB_IND5"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "DROP INDEX MA_LOTTO ON MA_LOTTI_VENDITA_T"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "DROP INDEX AN_IND1 ON AN_UTENTE"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "DROP INDEX AN_IND2 ON AN_UTENTE"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "DROP INDEX MA_IND3 ON MA_ANAG"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "DROP INDEX TB_IND5 ON BO_TESTATA"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    Dim NVARCHAR As String = "NVARCHAR"
    ' Access-like databases take TEXT(n) for a sized string column, and the other engines take
    ' NVARCHAR(n).
    If GetTipo_IsAccessLike() Then NVARCHAR = "TEXT"
    '
    StrSQL = "ALTER TABLE AN_UTENTE ALTER COLUMN AN_OPER" & vbTab & NVARCHAR & "(50)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    StrSQL = "ALTER TABLE AN_UTENTE ALTER COLUMN AN_NOME" & vbTab & NVARCHAR & "(50)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    StrSQL = "ALTER TABLE AN_UTENTE ALTER COLUMN AN_PASSWORD" & vbTab & NVARCHAR & "(50)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "ALTER TABLE AN_ANAG ALTER COLUMN AN_BANCAAPP" & vbTab & NVARCHAR & "(70)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    StrSQL = "ALTER TABLE AN_MARKETING ALTER COLUMN AN_EMAIL" & vbTab & NVARCHAR & "(90)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "ALTER TABLE MA_ANAG ALTER COLUMN MA_CODBAR" & vbTab & NVARCHAR & "(18)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "ALTER TABLE OR_TESTATA ALTER COLUMN TO_BANCAAPP " & NVARCHAR & "(70)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    StrSQL = "ALTER TABLE OR_TESTATA ALTER COLUMN TO_VSRIF " & NVARCHAR & "(50)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "ALTER TABLE BO_TESTATA" & vbTab & "ALTER COLUMN TB_TIPOEXT_ES " & NVARCHAR & "(50)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    StrSQL = "ALTER TABLE BO_TESTATA ALTER COLUMN TB_BANCAAPP " & NVARCHAR & "(70)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    StrSQL = "ALTER TABLE BO_TESTATA ALTER COLUMN TB_VSRIF " & NVARCHAR & "(50)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "ALTER TABLE FA_TFAT ALTER COLUMN TF_BANCAAPP " & NVARCHAR & "(70)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    StrSQL = "ALTER TABLE FA_TFAT ALTER COLUMN TF_VSRIF " & NVARCHAR & "(50)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
    StrSQL = "ALTER TABLE FF_TFAT ALTER COLUMN TF_BANCAAPP " & NVARCHAR & "(70)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    StrSQL = "ALTER TABLE FF_TFAT ALTER COLUMN TF_VSRIF " & NVARCHAR & "(50)"
    nRecAff = ExecuteSQL(StrSQL, , "", cn)
    '
  End Sub

  ''' <summary>
  ''' Resolves the connection string and sets the database type, then declares per-engine type
  ''' keywords; it sends no SQL.
  ''' </summary>
  Public Sub UDB_Import_CampiPersonalizzati(ByVal ConnectionString As String)
    Dim StrSQL As String = ""
    Dim nRecAff As Long = 0
    '
    If ConnectionString = "" Then ConnectionString = FindBasicConnectionString()
    ConnectionString = ConvConnString(ConnectionString, False)
    SetTIPODB(ConnectionString)

    Dim NVARCHAR As String = "NVARCHAR"
    Dim INTEGER_ As String = "INTEGER"
    Dim REAL_ As String = "REAL"
    Dim FLOAT_ As String = "FLOAT"
    Dim date_ As String = "DATETIME"
    Dim BOOLEAN_ As String = "BIT"
    Dim TEXT_ As String = "TEXT"

  End Sub

  ''' <summary>
  ''' Drops legacy detail and registry columns only on Access-like, non-web-service databases whose
  ''' company is not in the exclusion list. It then always records GBL_VDB in TA_CONFIG and calls
  ''' UDB_ValorizzaNull. These statements pass no connection, so ExecuteSQL uses its own default.
  ''' </summary>
  Public Sub UDB_Import_DopoLaConversioneDatabase(ByVal ConnectionString As String)
    Dim StrSQL As String = ""
    Dim nRecAff As Long = 0
    '
    If ConnectionString = "" Then ConnectionString = FindBasicConnectionString()
    ConnectionString = ConvConnString(ConnectionString, False)
    SetTIPODB(ConnectionString)

    '
    Dim FlagRedefineAllStruct As Boolean = True
    ' The column drops are limited to Access-like databases; every other engine, and a web service
    ' connection on the next line, keeps its columns.
    If Not GetTipo_IsAccessLike() Then FlagRedefineAllStruct = False
    If WS_IsWebService Then FlagRedefineAllStruct = False


    ' The company checks are case-insensitive substring tests on COMPANY_NAME, so a company whose
    ' name merely contains one of the six listed names also keeps its columns.
    If InStr(UCase(COMPANY_NAME), "CLIENTE ALFA") > 0 Then FlagRedefineAllStruct = False
    If InStr(UCase(COMPANY_NAME), "CLIENTE BETA") > 0 Then FlagRedefineAllStruct = False
    If InStr(UCase(COMPANY_NAME), "CLIENTE GAMMA") > 0 Then FlagRedefineAllStruct = False
    If InStr(UCase(COMPANY_NAME), "CLIENTE DELTA") > 0 Then FlagRedefineAllStruct = False
    If InStr(UCase(COMPANY_NAME), "CLIENTE EPSILON") > 0 Then FlagRedefineAllStruct = False
    If InStr(UCase(COMPANY_NAME), "CLIENTE ZETA") > 0 Then FlagRedefineAllStruct = False

    If FlagRedefineAllStruct Then
      If IsDeveloperStation() Then
        Dim txtMSG As String = "Questo è un PC di servizio (IsDeveloperStation)" & vbNewLine & "Si vogliono MANTENERE le vecchie colonne di tabelle non più usate dalla ver. 5.2 e successive ?"
        ' Only on a developer station does the user get to keep the old columns. The default
        ' button is No, and answering Yes clears the flag.
        If Wpf_MessageBox(txtMSG, "Richiesta", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.No) = System.Windows.Forms.DialogResult.Yes Then FlagRedefineAllStruct = False
      End If
    End If

    If FlagRedefineAllStruct Then
      ' Each drop is independent, and its result is not checked, so a column that is already
      ' missing does not stop the remaining drops.
      StrSQL = "ALTER TABLE AN_ANAG DROP COLUMN AN_INTENTI"
      nRecAff = ExecuteSQL(StrSQL, , "")
      '
      StrSQL = "ALTER TABLE AN_ANAG DROP COLUMN AN_CODDOG"
      nRecAff = ExecuteSQL(StrSQL, , "")
      '
      StrSQL = "ALTER TABLE AN_ANAG DROP COLUMN AN_CODEUR"
      nRecAff = ExecuteSQL(StrSQL, , "")
      '
      StrSQL = "ALTER TABLE MA_ANAG DROP COLUMN MA_GD_CODLEGAMEARTICOLO"
      nRecAff = ExecuteSQL(StrSQL, , "")
      '
      StrSQL = "ALTER TABLE OR_DETTAGLIO DROP COLUMN DO_TOGLIEREDAPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE OR_DETTAGLIO DROP COLUMN DO_NUMPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE OR_DETTAGLIO DROP COLUMN DO_PROGRPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE OR_DETTAGLIO DROP COLUMN DO_CODARTPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE OR_DETTAGLIO DROP COLUMN DO_VARPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      '
      StrSQL = "ALTER TABLE BO_DETTAGLIO DROP COLUMN DB_PROGRORD"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE BO_DETTAGLIO DROP COLUMN DB_CODARTORD"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE BO_DETTAGLIO DROP COLUMN DB_VARORD"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE BO_DETTAGLIO DROP COLUMN DB_NUMPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE BO_DETTAGLIO DROP COLUMN DB_PROGRPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE BO_DETTAGLIO DROP COLUMN DB_CODARTPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE BO_DETTAGLIO DROP COLUMN DB_VARPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      '
      StrSQL = "ALTER TABLE FA_DFAT DROP COLUMN DF_PROGRORD"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE FA_DFAT DROP COLUMN DF_CODARTORD"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE FA_DFAT DROP COLUMN DF_VARORD"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE FA_DFAT DROP COLUMN DF_NUMPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE FA_DFAT DROP COLUMN DF_PROGRPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE FA_DFAT DROP COLUMN DF_CODARTPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE FA_DFAT DROP COLUMN DF_VARPRE"
      nRecAff = ExecuteSQL(StrSQL, , "")
      '
      StrSQL = "ALTER TABLE FF_DFAT DROP COLUMN DF_PROGRORD"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE FF_DFAT DROP COLUMN DF_CODARTORD"
      nRecAff = ExecuteSQL(StrSQL, , "")
      StrSQL = "ALTER TABLE FF_DFAT DROP COLUMN DF_VARORD"
      nRecAff = ExecuteSQL(StrSQL, , "")
      '
    End If

    '
    StrSQL = "INSERT INTO TA_CONFIG (FIELDNAME, DESCFIELDNAME) VALUES ('COMPANY_VDB', 'COMPANY_VDB')"
    ' The INSERT adds the COMPANY_VDB key, and the UPDATE that follows writes GBL_VDB, formatted
    ' by CSQL, into VALORE. The stored value therefore comes from the UPDATE.
    nRecAff = ExecuteSQL(StrSQL, , "")
    '
    StrSQL = "UPDATE TA_CONFIG SET " & _
             "VALORE = " & CSQL(GBL_VDB) & _
             " WHERE FIELDNAME = 'COMPANY_VDB'"
    nRecAff = ExecuteSQL(StrSQL, , "")
    '
    UDB_ValorizzaNull()

  End Sub

  ''' <summary>
  ''' Replays LIST_TABLES.XML and LIST_COLUMNS.XML as ALTER COLUMN statements on the given database
  ''' and logs each statement that fails to REDEF_STRUCT_&lt;NOMEAZIENDA&gt;.LOG. It returns True
  ''' when the pass completes without an exception, even if some statements failed, and False on a
  ''' missing file, a failed licence check or an exception.
  ''' </summary>
  Public Function UDB_RedefineStruct(Optional ByVal Label As Object = Nothing, Optional ByVal ConnectionString As String = "", Optional ByVal NOMEAZIENDA As String = "") As Boolean
    Dim ListTableName As String = APPLICATION_PATH & "\LIST_TABLES.XML"
    Dim ListColumnsName As String = APPLICATION_PATH & "\LIST_COLUMNS.XML"
    If Not IOExist(ListTableName) Then
      Messaggio("File LIST_TABLES non trovato, " & Traduci("Operazione fallita"))
      Return False
    End If
    If Not IOExist(ListColumnsName) Then
      ' When only LIST_COLUMNS.XML.OK exists, it is copied to LIST_COLUMNS.XML. ListColumnsName
      ' keeps pointing at the .OK file, so the date check and every later read use that file.
      ListColumnsName &= ".OK"
      If Not IOExist(ListColumnsName) Then
        Messaggio("Files LIST_COLUMNS non trovato, " & Traduci("Operazione fallita"))
        Return False
      Else
        IOFileCopy(ListColumnsName, APPLICATION_PATH & "\LIST_COLUMNS.XML", True)
      End If
    End If
    '
    If Not IsPremiumVersion(False, True, "UDB_RedefineStruct") Then
      Messaggio("Funzione disponibile solo per utenti PREMIUM registrati" & vbNewLine & "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno")
      Return False
    End If
    ' The last-write time of the columns file is what IsValidDateFunction validates, so rewriting
    ' or copying that file changes the outcome.
    Dim DateLastVer As Date = ClsB_Base.IO.IOFileProperty_DateLastWrite(ListColumnsName)
    If Not LormeTo.GeaPRM.IsValidDateFunction(DateLastVer) Then
      Messaggio("Funzione di aggiornamento struttura DB non disponibile (codice funzioni PREMIUM non valido)")
      Return False
    End If
    '
    Dim RESULT As Boolean = False
    '
    If ConnectionString = "" Then ConnectionString = FindBasicConnectionString()
    ConnectionString = ConvConnString(ConnectionString, False)
    SetTIPODB(ConnectionString)
    '
    Dim LOGREDEFINE As String = GetPath_Log("") & "\REDEF_STRUCT_" & NOMEAZIENDA & ".LOG"
    ' Any previous log for the same company is deleted first, so each run's log holds only that
    ' run's failures under the header line.
    IOKill(LOGREDEFINE)
    Dim arrSQLLOG(0) As String
    arrSQLLOG(0) = "**** Elenco modifiche struttura non riuscite ****"
    '
    Dim cmdB As Object = Nothing
    Try
      ' cmdB comes from ApriConnection and is a separate connection, closed through
      ' ChiudiConnection on both the normal path and the exception path.
      cmdB = ApriConnection(ConnectionString)
      Dim LETTURA_XML_TABELLE As New System.Data.DataTable()
      LETTURA_XML_TABELLE.ReadXml(ListTableName) 'LISTA TABELLE DB DEFAULT
      For Each RigaTabella As DataRow In LETTURA_XML_TABELLE.Rows
        Dim NOMETABELLA As String = RigaTabella("TABLE_NAME")
        System.Diagnostics.Debug.Print(NOMETABELLA)
        ' Names starting with MSYS or SYS, in any case, are skipped. The test is a prefix check,
        ' so a user table named, say, SYSTEMI is skipped as well.
        If Mid(UCase(NOMETABELLA), 1, 4) <> "MSYS" And Mid(UCase(NOMETABELLA), 1, 3) <> "SYS" Then
          Try
            If Label IsNot Nothing Then
              Dim XLabel As String = Label.GetType.ToString()
              Select Case XLabel
                Case "System.Windows.Controls.Label"
                  Label.Content = "Ridefinizione struttura " & NOMEAZIENDA & " in corso : " & NOMETABELLA
                Case Else
                  Label.Text = "Ridefinizione struttura " & NOMEAZIENDA & " in corso : " & NOMETABELLA
              End Select
            End If
          Catch ex As Exception
          End Try
          DoEvents()

          Dim LETTURA_XML_COLONNE As New System.Data.DataTable()
          ' The whole column list is reloaded for every table and then scanned for rows whose
          ' TABLE_NAME equals the current table.
          LETTURA_XML_COLONNE.ReadXml(ListColumnsName) 'LISTA COLONNE DB DEFAULT

          Dim NrColonne As Integer = 0
          For Each RigaColonna As DataRow In LETTURA_XML_COLONNE.Rows
            DoEvents()
            If RigaColonna("TABLE_NAME") = NOMETABELLA Then
              NrColonne += 1
              Dim NOMECOLONNA As String = RigaColonna("COLUMN_NAME")
              System.Diagnostics.Debug.Print(NOMETABELLA & " " & NOMECOLONNA)
              ' CAMPO starts as INT and is replaced by the engine-specific type chosen from
              ' DATA_TYPE, an OleDbType value. LENGTH is CHARACTER_MAXIMUM_LENGTH as text, and
              ' NULLABLE follows IS_NULLABLE unless a type branch forces NULL.
              Dim CAMPO As String = "INT"
              Dim LENGTH As String = Conv(RigaColonna("CHARACTER_MAXIMUM_LENGTH"), vbString)
              Dim NULLABLE As String = "NULL"
              If RigaColonna("IS_NULLABLE") = False Then NULLABLE = "NOT NULL"
              '
              Select Case CInt(Conv(RigaColonna("DATA_TYPE"), vbInteger))
                Case OleDbType.SmallInt    '2
                  '16-bit integer
                  Select Case ClsB_Base.DBFunct.Get_oTipoComandiSQL
                    Case TipoComandiSQL.ComandiSQLServer '2
                      CAMPO = "SMALLINT"
                    Case TipoComandiSQL.ComandiAccessDAO2007  '1
                      CAMPO = "SHORT"
                    Case TipoComandiSQL.ComandiMySQL  '3
                      CAMPO = "SMALLINT (6)"
                    Case Else
                      CAMPO = "SHORT"
                  End Select
                Case OleDbType.Integer    '3
                  '32-bit integer
                  Select Case ClsB_Base.DBFunct.Get_oTipoComandiSQL
                    Case TipoComandiSQL.ComandiSQLServer '2
                      CAMPO = "INTEGER"
                      ' An integer column whose name contains CONTATORE becomes TIMESTAMP on SQL
                      ' Server, INT(10) UNSIGNED on MySQL and COUNTER elsewhere.
                      If InStr(UCase(NOMECOLONNA), "CONTATORE") > 0 Then
                        CAMPO = "TIMESTAMP"
                      End If
                    Case TipoComandiSQL.ComandiMySQL  '3
                      CAMPO = "INT(11)"
                      If InStr(UCase(NOMECOLONNA), "CONTATORE") > 0 Then
                        CAMPO = "INT(10) UNSIGNED"
                      End If
                    Case Else
                      CAMPO = "INTEGER"
                      If InStr(UCase(NOMECOLONNA), "CONTATORE") > 0 Then
                        CAMPO = "COUNTER"
                      End If
                  End Select
                Case OleDbType.Single   '4
                  '" 32-bit floating point


                  Select Case ClsB_Base.DBFunct.Get_oTipoComandiSQL
                    Case TipoComandiSQL.ComandiSQLServer '2
                      CAMPO = "REAL"
                    Case TipoComandiSQL.ComandiAccessDAO2007  '1
                      CAMPO = "SINGLE"
                    Case TipoComandiSQL.ComandiMySQL  '3
                      CAMPO = "FLOAT"
                    Case Else
                      CAMPO = "SINGLE"
                  End Select


                Case OleDbType.Double, OleDbType.Numeric    '5 - 131
                  '" 64-bit floating point


                  Select Case ClsB_Base.DBFunct.Get_oTipoComandiSQL
                    Case TipoComandiSQL.ComandiSQLServer '2
                      CAMPO = "FLOAT"
                    Case TipoComandiSQL.ComandiAccessDAO2007  '1
                      CAMPO = "DOUBLE"
                    Case TipoComandiSQL.ComandiMySQL  '3
                      CAMPO = "FLOAT"
                    Case Else
                      CAMPO = "DOUBLE"
                  End Select

                Case OleDbType.Date, OleDbType.DBTimeStamp '7 - 135
                  '" 64-bit date

                  Select Case ClsB_Base.DBFunct.Get_oTipoComandiSQL
                    Case TipoComandiSQL.ComandiSQLServer '2
                      CAMPO = "DATETIME"
                    Case TipoComandiSQL.ComandiAccessDAO2007  '1
                      CAMPO = "DATETIME"
                    Case TipoComandiSQL.ComandiMySQL  '3
                      CAMPO = "DATETIME"
                    Case TipoComandiSQL.ComandiOracleStringConnection '4
                      CAMPO = "DATE"
                    Case TipoComandiSQL.ComandiOracleTNSConnection  '5
                      CAMPO = "DATE"
                    Case Else
                      CAMPO = "DATETIME"
                  End Select

                Case OleDbType.Boolean  '11
                  ' Boolean columns are always declared NULL, whatever IS_NULLABLE says. On MySQL
                  ' the type becomes ENUM('True','False'), which gives, for example, ALTER COLUMN
                  ' [X] ENUM('True','False') NULL.
                  NULLABLE = "NULL"
                  Select Case ClsB_Base.DBFunct.Get_oTipoComandiSQL
                    Case TipoComandiSQL.ComandiSQLServer '2
                      CAMPO = "BIT"
                    Case TipoComandiSQL.ComandiAccessDAO2007  '1
                      CAMPO = "BIT"
                    Case TipoComandiSQL.ComandiMySQL  '3
                      CAMPO = "ENUM('True','False')"
                    Case TipoComandiSQL.ComandiOracleTNSConnection  '5
                      CAMPO = "NUMBER"
                    Case Else
                      CAMPO = "BOOLEAN"
                  End Select

                Case OleDbType.UnsignedTinyInt '17
                  '8-bit integer 
                  Select Case ClsB_Base.DBFunct.Get_oTipoComandiSQL
                    Case TipoComandiSQL.ComandiSQLServer '2
                      CAMPO = "TINYINT"
                    Case TipoComandiSQL.ComandiAccessDAO2007  '1
                      CAMPO = "SHORT"
                    Case TipoComandiSQL.ComandiMySQL  '3
                      CAMPO = "SMALLINT (6)"
                    Case Else
                      CAMPO = "SHORT"
                  End Select

                Case OleDbType.Binary  '128
                  '" Binary data 
                  CAMPO = "IMAGE"

                Case OleDbType.Char, OleDbType.WChar  '129-130
                  ' " variable-length and fixed-length string "
                  Select Case ClsB_Base.DBFunct.Get_oTipoComandiSQL
                    Case TipoComandiSQL.ComandiSQLServer '2
                      CAMPO = "NVARCHAR (" & LENGTH & ")"
                    Case TipoComandiSQL.ComandiAccessDAO2007  '1
                      CAMPO = "TEXT (" & LENGTH & ")"
                    Case Else
                      CAMPO = "VARCHAR (" & LENGTH & ")"
                  End Select
                  ' LENGTH 0 or above 70000 switches to the engine's long text type. For example,
                  ' a WChar of length 50 that is not nullable becomes NVARCHAR (50) NOT NULL on
                  ' SQL Server, while a length of 0 becomes TEXT NOT NULL there and MEMO NULL on
                  ' Access.
                  If LENGTH = 0 Or LENGTH > 70000 Then
                    Select Case ClsB_Base.DBFunct.Get_oTipoComandiSQL
                      Case TipoComandiSQL.ComandiSQLServer '2
                        CAMPO = "TEXT"
                      Case TipoComandiSQL.ComandiAccessDAO2007  '1
                        CAMPO = "MEMO"
                      Case TipoComandiSQL.ComandiMySQL  '3
                        CAMPO = "TEXT"
                      Case TipoComandiSQL.ComandiOracleStringConnection  '4
                        CAMPO = "MEMO"
                      Case TipoComandiSQL.ComandiOracleTNSConnection   '5
                        CAMPO = "VARCHAR"
                      Case Else
                        CAMPO = "TEXT"
                    End Select
                  End If
                  ' Access string columns are always declared NULL, so the rebuilt column accepts
                  ' nulls even when the source column did not.
                  Select Case ClsB_Base.DBFunct.Get_oTipoComandiSQL
                    Case TipoComandiSQL.ComandiAccessDAO2007  '1
                      NULLABLE = "NULL"
                  End Select

                Case Else
                  ' An unmapped type is reported once per column. STRCMD stays empty for it, so no
                  ' statement is sent.
                  Messaggio("Tipo colonna non gestito. Tipo " & CStr(Conv(RigaColonna("DATA_TYPE"), vbString)) & " - Tabella " & NOMETABELLA & " - Colonna " & NOMECOLONNA)
              End Select

              Dim STRCMD As String = ""
              ' Only Boolean and Char/WChar columns produce an ALTER statement. The types mapped
              ' for the other data types are computed but never sent.
              Select Case CInt(Conv(RigaColonna("DATA_TYPE"), vbInteger))
                Case OleDbType.Boolean
                  STRCMD = "ALTER TABLE [" & NOMETABELLA.Replace("]", "]]") & "]"
                  STRCMD &= " ALTER COLUMN [" & NOMECOLONNA.Replace("]", "]]") & "] " & CAMPO & " " & NULLABLE
                Case OleDbType.Char, OleDbType.WChar
                  STRCMD = "ALTER TABLE [" & NOMETABELLA.Replace("]", "]]") & "]"
                  STRCMD &= " ALTER COLUMN [" & NOMECOLONNA.Replace("]", "]]") & "] " & CAMPO & " " & NULLABLE
              End Select

              If STRCMD <> "" Then
                If ExecuteSQL(STRCMD, , "", cmdB) = ErrInt.NoErr Then
                  Dim VALORE As String = ""
                Else
                  Dim VALORE As String = ""
                  ' The log array grows by one slot for each failed statement, keeping the header
                  ' at index 0.
                  Dim UBB As Integer = UBound(arrSQLLOG) + 1
                  ReDim Preserve arrSQLLOG(UBB)
                  arrSQLLOG(UBB) = STRCMD
                End If
              End If

            End If
          Next

        End If
      Next
      '
      ChiudiConnection(cmdB)
      ' The success message appears only when no company name was passed. With a company name, the
      ' caller gets only the return value.
      If Conv(NOMEAZIENDA, vbString) = "" Then
        Messaggio("Operazione eseguita correttamente")
      End If
      RESULT = True
    Catch ex As Exception
      If cmdB IsNot Nothing Then ChiudiConnection(cmdB)
      Messaggio("Operazione fallita")
    End Try
    '
    ClsB_Base.IO.IOWriteTextFile(LOGREDEFINE, arrSQLLOG)
    ClsB_Base.Global.ExecuteWinCmd(LOGREDEFINE, "", False, True)
    '
    Try
      ' Clearing CN_GlobalConnection drops the shared connection object, and the basic settings
      ' are then restored. If that fails, the user is told to restart the application.
      CN_GlobalConnection = Nothing
      ConnectionString = FindBasicConnectionString()
      ConnectionString = ConvConnString(ConnectionString, False)
      SetTIPODB(ConnectionString)
    Catch ex As Exception
      Messaggio("Riavviare " & APPLICATION_NAME)
    End Try
    '
    Return RESULT
  End Function

End Module
