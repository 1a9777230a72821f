' Fills a UCWPF_SuperListView with bill-of-materials rows for the article held in _Codice, reading
' them through a DBReader from Table_Details_DistintaBase or MA_DISTINTA_TC.
' UCWPF_SLV_DistintaBaseValorizzata lists the direct components with cost and value or location.
' It then hands each component code to the recursive helper, which walks deeper levels through
' Maga.DistintaBases up to MaxLiv and appends indented rows to the same table.
' UCWPF_SLV_DistintaBaseUsatoIn runs the reverse lookup and lists the parents that contain the
' article. Columns are defined before any row is added, and every row field written, including
' those from the helper, must name one of them.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Funzioni
Imports ClsB_Base.FunzioniForm
Imports ClsB_Base.FunzioniNumeriche
Imports ClsB_Base.FunzioniGrafiche
Imports ClsB_BaseUC.CustomToolBars
Imports ClsB_BaseUC
Imports System.Windows.Forms

Partial Public Class Maga
    Inherits DBClass

#Region "DistintaBase"

  ''' <summary>
  ''' Appends the components of CodArt one level below Livello and recurses into each one, so rows
  ''' come out depth first: each child is followed at once by its own subtree. With MaxLiv 3 and a
  ''' first call at Livello 1, children are written at level 2 and grandchildren at 3, and the call
  ''' for level 4 returns at once. With MaxLiv 1 the first call adds nothing.
  ''' </summary>
  Private Sub UCWPF_SLV_DistintaBaseValorizzata_EsplodiComponente(ByVal ListView1 As UCWPF_SuperListView, ByRef DT As DataTable, ByVal MaxLiv As Integer, ByVal CodArt As String, _
                                                                  ByVal Livello As Integer, Optional ByVal TIPOESTR As Integer = 0)
    Dim i As Integer
    Dim ldtrROW As DataRow
    Dim lclsMaga As Maga
    Dim liExist As Boolean
    Dim lclsMagaDistintaBase As Maga_DistintaBase

    ' Livello is ByVal, so the increment is local to this call, and siblings in the loop all
    ' recurse from the same level.
    Livello = Livello + 1
    If Livello > MaxLiv Then Exit Sub

    ' Unlike the per-child loads, which pass False, this load passes True as the second argument;
    ' HasDistintaBase and DistintaBases are read from this instance.
    lclsMaga = New Maga(CodArt, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
    If lclsMaga.HasDistintaBase = True Then
      liExist = True
      '--------------------------------------------------------------
      For Each lclsMagaDistintaBase In lclsMaga.DistintaBases

        Dim lCodFiglio As String = lclsMagaDistintaBase.CodFiglio
        Dim lDescri As String = lclsMagaDistintaBase.Descri
        ' Depth is shown by one leading space per level on both code and description, so at level
        ' 2 "A1" becomes "  A1". Top-level rows written by the caller carry no spaces, so nested
        ' rows are offset by at least two.
        For i = 1 To Livello
          lCodFiglio = " " & lCodFiglio
          lDescri = " " & lDescri
        Next
        ldtrROW = ListView1.table.NewRow()
        ldtrROW("CodComp") = Conv(lCodFiglio, VariantType.String, "")
        ldtrROW("Comp") = Conv(lDescri, VariantType.String, "")
        ldtrROW("QTA") = Conv(lclsMagaDistintaBase.Qta, VariantType.Single, "")
        ' Nested rows get no cost or value even when TIPOESTR is 0. Only the location case loads
        ' the child article to read Ubicazione, and any other TIPOESTR adds just the common
        ' fields.
        Select Case TIPOESTR
          Case 0  'Costi
          Case 1  'Ubicazioni
            Dim lclsMagaFiglio As New Maga(lclsMagaDistintaBase.CodFiglio, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
            ldtrROW("Ubicazione") = Conv(lclsMagaFiglio.Ubicazione, VariantType.String, "")
        End Select
        ldtrROW("Note") = Conv(lclsMagaDistintaBase.Note, VariantType.String, "")
        ' Drawing position is always blank for nested rows.
        ldtrROW("Posiz") = Conv("", VariantType.String, "")

        ' The row is added before recursing so that it appears above its own subtree.
        ListView1.table.Rows.Add(ldtrROW)
        '--------------------------------------------------------------
        UCWPF_SLV_DistintaBaseValorizzata_EsplodiComponente(ListView1, Nothing, MaxLiv, CStr(Conv(lclsMagaDistintaBase.CodFiglio, VariantType.String, "")), Livello, TIPOESTR)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Lists the direct components of _Codice in MA_PROGR order, each with its quantity and either
  ''' current cost and value (TIPOESTR 0) or location (TIPOESTR 1). Each component is then expanded
  ''' through the helper down to MaxLiv levels. When ListView1 is Nothing, no columns or top-level
  ''' rows are built.
  ''' </summary>
  <CLSCompliant(False)>
   Public Sub UCWPF_SLV_DistintaBaseValorizzata(ByVal ListView1 As UCWPF_SuperListView, Optional ByRef DT As DataTable = Nothing, Optional ByVal MaxLiv As Integer = 1, Optional ByVal TIPOESTR As Integer = 0)
    Dim ssql As String = ""

    ssql = ssql & "SELECT * FROM " & Table_Details_DistintaBase
    ssql = ssql & " WHERE MA_COD = " & CSQL(_Codice, ConvSQL.Text, False)
    ssql = ssql & " ORDER BY MA_PROGR"

    If Not ListView1 Is Nothing Then
      ListView1.SetControl(Nothing, False, False, "", "", Nothing, 24)
      ListView1.AddColumn("CodComp", 120, "Cod.Componente", GetType(String), True, "", Nothing, Nothing, "", True)
      ListView1.AddColumn("Comp", 160, "Componente", GetType(String), True, "", Nothing, Nothing, "", True)
      ListView1.AddColumn("QTA", 70, "Quantità", GetType(Single), True, "", Nothing, Nothing, "", True)
      ' Column layout follows TIPOESTR: 0 adds CostoUnit and Valore, 1 adds Ubicazione, and any
      ' other value adds neither. The row code below and in the helper writes only the columns for
      ' the same TIPOESTR.
      Select Case TIPOESTR
        Case 0
          ListView1.AddColumn("CostoUnit", 90, "Costo Unitario", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S, True)
          ListView1.AddColumn("Valore", 90, "Valore", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S, True)
        Case 1
          ListView1.AddColumn("Ubicazione", 180, "Ubicazione", GetType(String), True, "", Nothing, Nothing, "", True)
      End Select
      ListView1.AddColumn("Note", 100, "Note", GetType(String), True, "", Nothing, Nothing, "", True)
      ListView1.AddColumn("Posiz", 110, "Posizione Disegno", GetType(String), True, "", Nothing, Nothing, "", True)
    End If

    If Not DT Is Nothing Then
    End If

    Dim l_log As Log
    Dim mydb As DBReader = Nothing


    Try
      ' mydb is declared outside the Try so the Finally block can still close it if reading fails
      ' partway.
      mydb = New DBReader(Nothing, Nothing, ssql, False, Nothing, True)
      Dim _CodComp As String
      Dim _QTA As Double, _Valore As Double
      Dim _CostoUnitario As Double


      ' Each component has its own Try, so a failure while loading, costing or expanding it drops
      ' only that component, and the loop moves on to the next record.
      While mydb.Read()
        Try

          _CodComp = CStr(Conv(mydb.FieldValue("MA_CODFIGLIO"), VariantType.String, ""))
          Dim lclma As New Maga(_CodComp, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
          _QTA = CDbl(Conv(mydb.FieldValue("MA_QTA"), VariantType.Double, ""))

          ' Unit cost is the CostoCorrente valuation over a period that starts the day after the
          ' Gea.GetGBL_DATACH_MAGAZ date and ends at the fixed 2100 date, with the
          ' Gea.ArrotondamentoPrezzi setting passed along. It is computed for every TIPOESTR but
          ' shown only for 0.
          _CostoUnitario = lclma.GetValore(GEA_TipoValorizzazione.CostoCorrente, Gea.GetGBL_DATACH_MAGAZ().Date.AddDays(1), #12/31/2100#, "", "", 1.0F, 0, Gea.ArrotondamentoPrezzi(), Nothing, False, False)
          ' Value is unit cost times quantity, rounded with the same setting: a cost of 2.5 and a
          ' quantity of 3 give 7.5 before rounding.
          _Valore = Arrotonda(_CostoUnitario * _QTA, Gea.ArrotondamentoPrezzi(), False)

          If Not ListView1 Is Nothing Then
            Dim _Row As DataRow
            _Row = ListView1.table.NewRow
            _Row.Item("CodComp") = Conv(_CodComp, VariantType.String, "")
            _Row.Item("Comp") = Conv(mydb.FieldValue("MA_DESCRI"), VariantType.String, "")
            ' Quantity is read as Double for the value calculation but stored as Single to match
            ' the column type declared above.
            _Row.Item("QTA") = Conv(_QTA, VariantType.Single, "")

            Select Case TIPOESTR
              Case 0
                _Row.Item("CostoUnit") = Conv(_CostoUnitario, VariantType.Double, "")
                _Row.Item("Valore") = Conv(_Valore, VariantType.Double, "")
              Case 1
                _Row.Item("Ubicazione") = Conv(lclma.Ubicazione, VariantType.String, "")
            End Select

            _Row.Item("Note") = Conv(mydb.FieldValue("MA_NOTE"), VariantType.String, "")
            _Row.Item("Posiz") = Conv(mydb.FieldValue("MA_POSDIS"), VariantType.String, "")
            ListView1.table.Rows.Add(_Row)
          End If


          If Not DT Is Nothing Then
            Dim _Row As DataRow
            _Row = DT.NewRow
            DT.Rows.Add(_Row)
          End If

          ' The helper is started at Livello 1 and raises it to 2 before checking MaxLiv, so
          ' MaxLiv must be at least 2 for any sub-component to appear.
          UCWPF_SLV_DistintaBaseValorizzata_EsplodiComponente(ListView1, DT, MaxLiv, CStr(Conv(_CodComp, VariantType.String, "")), 1, TIPOESTR)

        Catch ex As Exception

        End Try

      End While
      ' Setting mydb to Nothing after closing stops the Finally block from closing the reader a
      ' second time.
      mydb.Close()
      mydb = Nothing
    Catch ex As Exception

    Finally
      If Not mydb Is Nothing Then mydb.Close()
    End Try

    ' A log entry naming the runtime type is written whether or not the reading succeeded.
    l_log = New Log("Caricata Distinta Base. Oggetto " & Me.GetType.ToString, Log.LogType.MODIFICA_IN_ANAGRAFICA, "", #1/1/1900#, "")

  End Sub

  ''' <summary>
  ''' Reverse lookup that lists every detail row whose MA_CODFIGLIO is _Codice, meaning the parent
  ''' articles that use this one, with quantity, notes and drawing position from that row. It goes
  ''' one level only, and columns are added without a Nothing check on ListView1.
  ''' </summary>
  <CLSCompliant(False)>
  Public Sub UCWPF_SLV_DistintaBaseUsatoIn(ByVal ListView1 As UCWPF_SuperListView)
    Dim ssql As String = ""

    ssql = ssql & "SELECT * FROM " & Table_Details_DistintaBase
    ssql = ssql & " WHERE MA_CODFIGLIO = " & CSQL(_Codice, ConvSQL.Text, False)
    ssql = ssql & " ORDER BY MA_PROGR"

    ListView1.SetControl(Nothing, False, False, "", "", Nothing, 24)
    ListView1.AddColumn("CodPadre", 120, "Cod.Padre", GetType(String), True, "", Nothing, Nothing, "", True)
    ListView1.AddColumn("Padre", 160, "Componente", GetType(String), True, "", Nothing, Nothing, "", True)
    ListView1.AddColumn("QTA", 70, "Quantità", GetType(Single), True, "", Nothing, Nothing, "", True)
    ListView1.AddColumn("Note", 100, "Note", GetType(String), True, "", Nothing, Nothing, "", True)
    ListView1.AddColumn("Posiz", 110, "Posizione Disegno", GetType(String), True, "", Nothing, Nothing, "", True)

    Dim l_log As Log
    Dim mydb As DBReader = Nothing

    Try
      mydb = New DBReader(Nothing, Nothing, ssql, False, Nothing, True)
      Dim _CodPadre As String
      Dim _QTA As Double


      While mydb.Read()
        Try
          _CodPadre = CStr(Conv(mydb.FieldValue("MA_COD"), VariantType.String, ""))
          ' The parent description comes from a MagaRead load because, as the forward list shows,
          ' MA_DESCRI on a detail row describes the component.
          Dim lclma As New MagaRead(_CodPadre, "*", GlobalLanguage.Italiano)
          _QTA = CDbl(Conv(mydb.FieldValue("MA_QTA"), VariantType.Double, ""))
          Dim _Row As DataRow
          _Row = ListView1.table.NewRow
          _Row.Item("CodPadre") = Conv(_CodPadre, VariantType.String, "")
          _Row.Item("Padre") = Conv(lclma.Descri, VariantType.String, "")
          _Row.Item("QTA") = Conv(_QTA, VariantType.Single, "")
          _Row.Item("Note") = Conv(mydb.FieldValue("MA_NOTE"), VariantType.String, "")
          _Row.Item("Posiz") = Conv(mydb.FieldValue("MA_POSDIS"), VariantType.String, "")
          ListView1.table.Rows.Add(_Row)

        Catch ex As Exception

        End Try

      End While
      mydb.Close()
      mydb = Nothing
    Catch ex As Exception
      ' A failure opening or reading the table is shown with Messaggio and ends the method early.
      ' The Finally block still closes the reader, but the log entry below is skipped.
      Messaggio(ex.Message)
      Exit Sub
    Finally
      If Not mydb Is Nothing Then mydb.Close()
    End Try

    l_log = New Log("Caricata Distinta Base. Oggetto " & Me.GetType.ToString, Log.LogType.MODIFICA_IN_ANAGRAFICA, "", #1/1/1900#, "")

  End Sub

  ''' <summary>
  ''' Single-level list read from MA_DISTINTA_TC, filtered by the article plus MA_VAR, MA_TAGLIA and
  ''' MA_COLORE matching iVar, iTag and iCol. It always fills cost, value and location together and
  ''' never expands sub-components.
  ''' </summary>
  <CLSCompliant(False)>
  Public Sub OLD_UCWPF_SLV_DistintaBase_TC(ByVal ListView1 As UCWPF_SuperListView, ByRef DT As DataTable, ByVal iVar As String, ByVal iTag As Integer, ByVal iCol As Integer)
    Dim ssql As String = ""

    ssql = ssql & "SELECT * FROM MA_DISTINTA_TC" & " WHERE MA_COD = " & CSQL(_Codice, ConvSQL.Text, False)
    ssql = ssql & " AND MA_VAR = " & CSQL(iVar, ConvSQL.Text, False)
    ssql = ssql & " AND MA_TAGLIA = " & CSQL(iTag, ConvSQL.Int, False)
    ssql = ssql & " AND MA_COLORE = " & CSQL(iCol, ConvSQL.Int, False)

    ssql = ssql & " ORDER BY MA_PROGR"

    If Not ListView1 Is Nothing Then
      ListView1.SetControl(Nothing, False, False, "", "", Nothing, 24)
      ListView1.AddColumn("CodComp", 120, "Cod.Componente", GetType(String), True, "", Nothing, Nothing, "", True)
      ListView1.AddColumn("Comp", 160, "Componente", GetType(String), True, "", Nothing, Nothing, "", True)
      ListView1.AddColumn("QTA", 70, "Quantità", GetType(Single), True, "", Nothing, Nothing, "", True)
      ListView1.AddColumn("CostoUnit", 90, "Costo Unitario", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S, True)
      ListView1.AddColumn("Valore", 90, "Valore", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S, True)
      ListView1.AddColumn("Ubicazione", 80, "Ubicazione", GetType(String), True, "", Nothing, Nothing, "", True)
      ListView1.AddColumn("Note", 100, "Note", GetType(String), True, "", Nothing, Nothing, "", True)
      ListView1.AddColumn("Posiz", 110, "Posizione Disegno", GetType(String), True, "", Nothing, Nothing, "", True)
    End If

    If Not DT Is Nothing Then
    End If

    Dim l_log As Log
    Dim mydb As DBReader = Nothing

    Try
      mydb = New DBReader(Nothing, Nothing, ssql, False, Nothing, True)
      Dim _CodComp As String
      Dim _QTA As Double, _Valore As Double
      Dim _CostoUnitario As Double


      ' Uses the same per-row Try as the costed list, so one failing component is skipped without
      ' ending the loop.
      While mydb.Read()
        Try

          _CodComp = CStr(Conv(mydb.FieldValue("MA_CODFIGLIO"), VariantType.String, ""))
          Dim lclma As New Maga(_CodComp, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
          _QTA = CDbl(Conv(mydb.FieldValue("MA_QTA"), VariantType.Double, ""))

          ' Cost and value are derived exactly as in UCWPF_SLV_DistintaBaseValorizzata, so both
          ' lists agree only while the costing period and rounding stay the same in both places.
          _CostoUnitario = lclma.GetValore(GEA_TipoValorizzazione.CostoCorrente, Gea.GetGBL_DATACH_MAGAZ().Date.AddDays(1), #12/31/2100#, "", "", 1.0F, 0, Gea.ArrotondamentoPrezzi(), Nothing, False, False)
          _Valore = Arrotonda(_CostoUnitario * _QTA, Gea.ArrotondamentoPrezzi(), False)

          If Not ListView1 Is Nothing Then
            Dim _Row As DataRow
            _Row = ListView1.table.NewRow
            _Row.Item("CodComp") = Conv(_CodComp, VariantType.String, "")
            _Row.Item("Comp") = Conv(mydb.FieldValue("MA_DESCRI"), VariantType.String, "")
            _Row.Item("QTA") = Conv(_QTA, VariantType.Single, "")
            _Row.Item("CostoUnit") = Conv(_CostoUnitario, VariantType.Double, "")
            _Row.Item("Valore") = Conv(_Valore, VariantType.Double, "")
            _Row.Item("Ubicazione") = Conv(lclma.Ubicazione, VariantType.String, "")
            _Row.Item("Note") = Conv(mydb.FieldValue("MA_NOTE"), VariantType.String, "")
            _Row.Item("Posiz") = Conv(mydb.FieldValue("MA_POSDIS"), VariantType.String, "")
            ListView1.table.Rows.Add(_Row)
          End If

          If Not DT Is Nothing Then
            Dim _Row As DataRow
            _Row = DT.NewRow
            DT.Rows.Add(_Row)
          End If

        Catch ex As Exception

        End Try

      End While
      mydb.Close()
      mydb = Nothing
    Catch ex As Exception

    Finally
      If Not mydb Is Nothing Then mydb.Close()
    End Try

    ' Uses the same log text as the other two methods, so the entry does not show which list was
    ' loaded.
    l_log = New Log("Caricata Distinta Base. Oggetto " & Me.GetType.ToString, Log.LogType.MODIFICA_IN_ANAGRAFICA, "", #1/1/1900#, "")
  End Sub

#End Region

End Class
