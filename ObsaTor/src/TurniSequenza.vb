' Stores shift rotations in TU_PROGRTURNI, one row per rotation code and day number, and builds a
' grid of forced shifts per employee and day. TurniSequenza plugs into the DBClass
' read/save/delete pipeline through its key and field overrides, which bind TU_COD and TU_PROGR as
' the primary key and the description, three shift codes and note as fields. When it is built with
' a code but no day number, it loads the whole rotation into cSEQUENZA and sets GGRotazione to its
' length. UCWPF_SLV_PianificaTurni reads employees and CA_CARTEL rows for a date range, then fills
' a list view, a DataTable or both with one row per employee and one column per day.
Imports System.Data.OleDb
Imports LormeTo
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global
Imports ClsB_Base.Form
Imports GarroNor.GeaForm
Imports ClsB_BaseUC
Imports ClsB_BaseUC.UCWPF
Imports ClsB_Base

Public Class TurniSequenza
  Inherits DBClass

  Private _Codice As String                             ' Codice Sequenza Turni
  Private _Progr As Integer

  Public Descri As String
  Public Orario1 As String
  Public Orario2 As String
  Public Orario3 As String

  Public Note As String
  Public GGRotazione As Integer = 0
  ''' <summary>
  ''' Keyed by day number as text ("1", "2", ...); each value is the three shift codes of that day
  ''' at width 3, each followed by a space, or "" for a day with no row.
  ''' </summary>
  Public cSEQUENZA As New Collection

  ''' <summary>
  ''' With both code and day given, a single row is read; with only a code, the full rotation is
  ''' loaded instead and nothing is read into the row fields.
  ''' </summary>
  Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal ProgrInput As Integer = 0)
    SetPropertiesDefault()

    If Gea.GBL_TABE00_GESTWND = True Then
      WindowGestione_DLL = "ObsaTor.dll"
      WindowGestione_Nome = "TABE08SEQ_WPF"

      WindowGestione_SoloCampiInGriglia = {"TU_COD", "TU_PROGR", "TU_DESCRI", "TU_ORARIO1", "TU_ORARIO2", "TU_ORARIO3", "TU_NOTE"}
      WindowGestione_OrderByGriglia = "TU_COD,TU_PROGR"
    End If

    Table = "TU_PROGRTURNI"

    _Codice = CodInput
    _Progr = ProgrInput
    DescrizioneOggettoDBClass = "Sequenza Turni Codice " & _Codice & "/" & Str(_Progr)     ' Importante !!!

    ' Reads only a fully specified key; the single-day case leaves cSEQUENZA empty and GGRotazione
    ' at 0.
    If _Codice <> "" And _Progr <> 0 Then ReadTable()

    Dim Progr As Integer = 0
    ClearCollection(cSEQUENZA)
    If _Codice <> "" And _Progr = 0 Then
      Dim SQL As String = ""
      SQL = "SELECT * "
      SQL = SQL & " FROM TU_PROGRTURNI "
      SQL = SQL & " WHERE TU_COD = " & CSQL(_Codice)
      SQL = SQL & " ORDER BY TU_PROGR"

      Dim TpTbl As New DBReader
      TpTbl.Open("", Nothing, SQL)
      Do While TpTbl.Read
        Progr = Progr + 1
        Dim TgtGG As Integer = Conv(TpTbl.FieldValue("TU_PROGR"), VariantType.String)
        ' Fills gaps in the day numbering with empty entries so collection position matches day
        ' number: rows for days 1 and 3 give "1", an empty "2", then "3", and GGRotazione 3.
        Do While Progr < TgtGG
          cSEQUENZA.Add("", CStr(Progr))
          Progr = Progr + 1
        Loop
        Dim Sequenza As String = ""
        Sequenza = Sequenza & ConvSSFixedLength(Conv(TpTbl.FieldValue("TU_ORARIO1"), VariantType.String), 3) & " "
        Sequenza = Sequenza & ConvSSFixedLength(Conv(TpTbl.FieldValue("TU_ORARIO2"), VariantType.String), 3) & " "
        Sequenza = Sequenza & ConvSSFixedLength(Conv(TpTbl.FieldValue("TU_ORARIO3"), VariantType.String), 3) & " "
        cSEQUENZA.Add(Sequenza, CStr(Progr))
      Loop
      TpTbl.Close()
      TpTbl = Nothing
    End If
    ' Ends as the highest day number reached, so it counts days including gap days.
    GGRotazione = Progr
  End Sub

  Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)
    Call TrattaCampi(TIPO, ListPrimaryKeys, "TU_COD", _Codice, "", 3, "Codice")
    ' The day number is accepted in the range 0 to 32000.
    Call TrattaCampi(TIPO, ListPrimaryKeys, "TU_PROGR", _Progr, 0, 32000, "Giorno")

    ' Grid key for the management window: the code at width 3 followed by the day number at width
    ' 2.
    WindowGestione_PKey = ConvSSFixedLength(_Codice, 3) & ConvNSConZero(_Progr, 2)
  End Sub

  Protected Overrides Sub TrattaListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi)
    Call TrattaCampi(TIPO, ListFields, "TU_DESCRI", Descri, "", 30, "Descrizione Attivita' Giornata" & vbCrLf & "Descrizione che identifica lo svolgimento dell'attivita' nel corso della giornata")
    Dim DescrInfo As String = "Turni che devono essere svolti dal collaboratore nella giornata"
    Call TrattaCampi(TIPO, ListFields, "TU_ORARIO1", Orario1, "", 3, "Turno 1" & vbCrLf & DescrInfo)
    Call TrattaCampi(TIPO, ListFields, "TU_ORARIO2", Orario2, "", 3, "Turno 2" & vbCrLf & DescrInfo)
    Call TrattaCampi(TIPO, ListFields, "TU_ORARIO3", Orario3, "", 3, "Turno 3" & vbCrLf & DescrInfo)

    Call TrattaCampi(TIPO, ListFields, "TU_NOTE", Note, "", 32000, "Note" & vbCrLf & "Note relativa allo svolgimento dei turni")

  End Sub

  Public Function Elimina(ByVal CodInput As String, ByVal ProgrInput As Integer, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
    ' The keys are set after Elimina_Start and before Elimina_Stop, so the delete acts on the code
    ' and day passed in.
    Call Elimina_Start(LabelValidate)
    _Codice = CodInput
    _Progr = ProgrInput
    Elimina = Elimina_Stop(DBCLASS_ULTERR)
  End Function

  Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "", Optional ByVal ProgrInput As Integer = 0) As Integer
    ' Empty or zero arguments keep the keys already loaded, so a read object can be saved without
    ' repeating its key.
    If CodInput <> "" Then _Codice = CodInput
    If ProgrInput <> 0 Then _Progr = ProgrInput
    Call Salva_Start(NoVerify, DBM, LabelValidate)
    Salva = Salva_Stop(DBCLASS_ULTERR)
  End Function

  ''' <summary>
  ''' Clears the validation state; with no class-specific checks it falls through and returns 0.
  ''' </summary>
  Protected Overrides Function Salva_ValidaClasse() As Integer
    ValidateOnError = False
    ValidateError = ""
    If ValidateOnError = True Then Return ErrInt.NoValidate
  End Function

  Protected Overrides Function Salva_SettaProprietaClasse() As Integer
    ' A row without a rotation code is refused before it is written.
    If _Codice = "" Then Return ErrInt.DbCommandFailed
  End Function

  ''' <summary>
  ''' Builds the planning grid; either UC_ListWiew or DT may be Nothing, and each target is filled
  ''' only when present.
  ''' </summary>
  <System.CLSCompliant(False)>
  Public Sub UCWPF_SLV_PianificaTurni(UC_ListWiew As UCWPF_SuperListView, ByRef DT As DataTable, DALRIVIK As String, DaData As Date, AData As Date, Optional Window As Object = Nothing)  ' L'UserControl lo carico qui !!!

    Try

      ' Window is late-bound, so reading ProcessNumber is wrapped in Try; the value is compared
      ' inside the employee loop to detect a newer run.
      Dim ProcessNumber As Integer = 0
      Try
        If Window IsNot Nothing Then ProcessNumber = Window.ProcessNumber    ' Aggiunta la possibilita di terminare il Thread !!!
      Catch ex As Exception
      End Try

      Dim ProcessNumber1 As String = "Pianificazione Turni"

      ' cSort holds employee codes in read order and drives the rows; cKey maps each code to
      ' "surname name".
      Dim cSort As New Collection
      Dim cKey As New Collection
      Dim cTurni As New Collection

      Dim CT As String


      '---------------------------------------------------- 
      ClearCollection(cSort)
      ClearCollection(cKey)
      ClearCollection(cTurni)
      Dim SQL As String
      SQL = "SELECT * "
      SQL = SQL & " FROM CA_ANAG "
      SQL = SQL & " WHERE AN_DALRIVIK = " & CSQL(DALRIVIK)
      Dim RDRx As New ClsB_Base.DBReader
      RDRx.Open("", Nothing, SQL)
      Dim D1, FIELD As String
      Do While RDRx.Read()
        D1 = Conv(RDRx.FieldValue("AN_COD"), VariantType.String)
        FIELD = Conv(RDRx.FieldValue("AN_COGNOME"), VariantType.String) + " " + Conv(RDRx.FieldValue("AN_NOME"), VariantType.String)
        cSort.Add(D1)
        ' Employee codes are used as collection keys, so each code must appear once.
        cKey.Add(FIELD, D1)
      Loop
      RDRx.Close()
      RDRx = Nothing


      '-------------------------------------------------------------------------------------------------
      '   Lettura dei turni forzati nel periodo : CA_TURNO_FORZ
      '-------------------------------------------------------------------------------------------------

      Dim RDR As ClsB_Base.DBReader
      ' Only employees of the requested group and days in the range are read; ordering by
      ' employee, date and progressive groups the rows of one day together.
      SQL = "SELECT CA_CARTEL.* "
      SQL = SQL & " FROM CA_CARTEL INNER JOIN CA_ANAG ON CA_CARTEL.CA_CODDIP = CA_ANAG.AN_COD"
      SQL = SQL & " WHERE AN_DALRIVIK = " & CSQL(DALRIVIK)
      SQL = SQL & " AND ( CA_DATA BETWEEN " & CSQL(DaData)
      SQL = SQL & " AND " & CSQL(AData) & " ) "
      SQL = SQL & " ORDER BY CA_CODDIP,CA_DATA,CA_PROGR  "
      RDR = New ClsB_Base.DBReader
      RDR.Open("", Nothing, SQL)
      Do While RDR.Read
        Dim AN_COD As String = Conv(RDR.FieldValue("CA_CODDIP"), VariantType.String)
        Dim CA_DATA As Date = Conv(RDR.FieldValue("CA_DATA"), VariantType.Date)
        Dim CA_PROGR As Integer = Conv(RDR.FieldValue("CA_PROGR"), VariantType.Integer)

        Dim CODK1 As String = Conv(RDR.FieldValue("CA_TURNO_FORZ"), VariantType.String)   ' Turno forzato
        ' The cell key is the employee code at width 7 plus the date as AAAAMMGG, and the same
        ' form is rebuilt when the rows are filled.
        Dim FIELD3 As String = ConvSSFixedLength(AN_COD, 7) & ConvD_AAAAMMGG(CA_DATA)
        Dim FIELD1 As String = ""
        Try
          ' Collection items cannot be changed in place, so the existing text is removed and
          ' re-added with the new shift appended; two rows on one day give two 3-wide codes, each
          ' followed by a space.
          If cTurni.Contains(FIELD3) Then
            FIELD1 = cTurni(FIELD3)
            cTurni.Remove(FIELD3)
          End If
        Catch ex As Exception
        End Try
        FIELD1 = FIELD1 & ConvSSFixedLength(CODK1, 3) & " "
        Try
          cTurni.Add(FIELD1, FIELD3)
        Catch ex As Exception
        End Try


      Loop
      RDR.Close()
      RDR = Nothing

      '    Preparo la tabella dei risultati
      Dim i As Integer = 0
      ' Day span of the period; the loops below run from 0 to it inclusive, so a span of 2 gives
      ' three day columns.
      Dim FIELD7 As Long = Date_DiffGiorni(DaData, AData)    ' Periodo Date
      If Not UC_ListWiew Is Nothing Then

        UC_ListWiew.SetControl(Nothing, , , , , , 24)

        UC_ListWiew.AddColumn("CODDIPE", 80, "Codice", GetType(String), True, , Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("NOMEDIPE", 200, "Cognome Nome", GetType(String), True, , Nothing, Nothing, "", True)

      End If
      If Not DT Is Nothing Then
        DT.Columns.Add(New DataColumn("CODDIPE", GetType(String)))
        DT.Columns.Add(New DataColumn("NOMEDIPE", GetType(String)))
      End If

      ' Day columns are named by the AAAAMMGG date, which is the key used to set cells, and
      ' captioned with ConvDS of the same date.
      For i = 0 To FIELD7
        Dim c1 As String = ConvD_AAAAMMGG(DaData.AddDays(i))
        Dim c2 As String = ConvDS(DaData.AddDays(i))

        If Not UC_ListWiew Is Nothing Then
          UC_ListWiew.AddColumn(c1, 80, c2, GetType(String), True)
        End If
        If Not DT Is Nothing Then
          DT.Columns.Add(New DataColumn(c1, GetType(String)))
        End If
      Next i

      CT = ""
      ' One row per employee in the order CA_ANAG returned them; a failure on one employee is
      ' caught so the other employees are still processed.
      For Each CT In cSort
        Try
          DoEvents()

          Try
            If Window IsNot Nothing Then
              ' A changed process number on the window stops the build at once, leaving the rows
              ' added so far and skipping the final log line.
              If ProcessNumber <> Window.ProcessNumber Then Exit Sub    ' Aggiunta la possibilita di terminare il Thread !!!
            End If
          Catch ex As Exception
            Dim sv As String = ""
          End Try

          Dim VR As DataRow = Nothing
          If Not UC_ListWiew Is Nothing Then
            VR = UC_ListWiew.table.NewRow

            VR.Item("CODDIPE") = Conv(CT, VariantType.String)
            VR.Item("NOMEDIPE") = Conv(cKey(CT), VariantType.String)
          End If

          Dim dr As DataRow = Nothing
          If Not DT Is Nothing Then
            dr = DT.NewRow

            dr.Item("CODDIPE") = Conv(CT, VariantType.String)
            dr.Item("NOMEDIPE") = Conv(cKey(CT), VariantType.String)
          End If

          Dim Colonna As Integer = 0
          For i = 0 To FIELD7
            Dim G1 As Date = DaData.AddDays(i)
            Dim c1 As String = ConvD_AAAAMMGG(G1)
            Dim c2 As String = ConvDS(G1)

            ' Days with no CA_CARTEL row get an empty cell.
            Dim FIELD11 As String = ConvSSFixedLength(CT, 7) & ConvD_AAAAMMGG(G1)
            Dim FIELD12 As String = ""
            Try
              If cTurni.Contains(FIELD11) = True Then
                FIELD12 = cTurni(FIELD11)
              End If
            Catch ex As Exception
            End Try
            If Not UC_ListWiew Is Nothing Then
              VR.Item(c1) = Conv(FIELD12, VariantType.String)
            End If
            If Not DT Is Nothing Then
              dr.Item(c1) = Conv(FIELD12, VariantType.String)
            End If

          Next i

          ' Rows are added only after every day column is set.
          If Not UC_ListWiew Is Nothing Then
            UC_ListWiew.table.Rows.Add(VR)
          End If
          If Not DT Is Nothing Then
            DT.Rows.Add(dr)
          End If

        Catch ex As Exception
          Dim sv As String = ""
        End Try
      Next
    Catch ex As Exception
    End Try

    ' Written only when the loop finishes or an exception is swallowed, not after an early exit.
    Dim LOG1 As New Log("Caricata ListView Pianificazione Turni.")
  End Sub


End Class
