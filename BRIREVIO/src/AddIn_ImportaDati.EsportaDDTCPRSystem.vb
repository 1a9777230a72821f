' Builds a semicolon-separated text export of the delivery notes dated within a range. It writes a
' "T" header record, then one "D" record for each filled container slot on each row of each note
' whose shipping customer has a non-empty AN_JOLLY1 code, then an "F" trailer. Lines build up in
' an ArrayList and are written to the application folder only at the end, after which a message
' shows the file path. The same run suffix appears in both the file name and the header.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports LormeTo
Imports LormeTo.Gea

Partial Public Module AddIn_ImportaDati

#Region " EsportDdt_CprSystem "

  Public Sub EsportaDDT_CPRSystem(ByVal Dadata As Date, ByVal AData As Date)

    Dim Mittente As String = "XXX"
    ' The sender code stays "XXX" unless the uppercased first six characters of the company name
    ' match the fixed prefix.
    If UCase(Mid(GetCOMPANY_NAME(), 1, 6)) = "ORTOMA" Then Mittente = "00083"

    ' The suffix is today's Julian day formatted to width 3 by ConvNSConZero, followed by a
    ' literal "0". It is reused in the header record so the file name and the content identify the
    ' same run.
    Dim SuffFile As String = ConvNSConZero(ConvD_Julian(Now.Date), 3) & "0"

    Dim NomeFile As String = APPLICATION_PATH & "\MOV" & Mittente & "" & ConvD_AAAAMMGG(Now.Date, False) & SuffFile & ".TXT"
    Dim TextFile As New ArrayList
    TextFile.Clear()

    Dim XRec As String
    XRec = "T;"
    XRec &= SuffFile & ";"
    XRec += Conv(Mittente, VariantType.String, "") & ";"
    XRec += Conv(Now.Date, VariantType.String, "") & ";"
    XRec += ";"
    XRec += "N;"
    TextFile.Add(XRec)

    Dim SQL As String
    SQL = "SELECT * FROM BO_TESTATA INNER JOIN AN_ANAG ON BO_TESTATA.TB_CLISPED = AN_ANAG.AN_COD "
    SQL += " WHERE ( TB_DATABOL_ES BETWEEN " & CSQL(Dadata, ConvSQL.Data, False)
    SQL += " AND " & CSQL(AData, ConvSQL.Data, False) & " ) "
    ' AN_JOLLY1 becomes the customer field of each D record, so customers with an empty value are
    ' left out entirely.
    SQL += " AND AN_ANAG.AN_JOLLY1 <> " & CSQL("", ConvSQL.Stringa, False)
    SQL += " ORDER BY TB_DATABOL_ES"
    Dim RsDdt As New DBReader(Nothing, Nothing, SQL, False, Nothing, True)
    Do Until RsDdt.Read = False
      Dim XCliente As String
      XCliente = Conv(RsDdt.FieldValue("AN_ANAG.AN_JOLLY1"), VariantType.String, "")
      Dim XNumeroDdt As Long
      XNumeroDdt = RsDdt.FieldValue("TB_NUMERO")
      ' Each note is reloaded by number as a full object, because its rows, container assignments
      ' and shipping name and town come from it rather than from the query.
      Dim BDdt As New DDTClienti(XNumeroDdt, True, Nothing, Nothing, Nothing, Nothing)
      Dim BRigaDdt As DDTCliente_Riga

      For Each BRiga As DDTCliente_Riga In BDdt.DDTCliente_Righe

        BRigaDdt = BRiga
        ' The five container slots are checked in order. The container code depends on the slot
        ' and the note's destination, and the quantity comes from the row's product.
        For IndexCnt As Integer = 1 To 5
          Dim XQtaCnt As Integer = 0
          Dim XCnt As String = ""
          Select Case IndexCnt
            Case 1
              XCnt = GetGBL_CONTENITORE(1, BDdt.CliForDest)
              XQtaCnt = BRigaDdt.Prodotto.QtaContenitore1
            Case 2
              XCnt = GetGBL_CONTENITORE(2, BDdt.CliForDest)
              XQtaCnt = BRigaDdt.Prodotto.QtaContenitore2
            Case 3
              XCnt = GetGBL_CONTENITORE(3, BDdt.CliForDest)
              XQtaCnt = BRigaDdt.Prodotto.QtaContenitore3
            Case 4
              XCnt = GetGBL_CONTENITORE(4, BDdt.CliForDest)
              XQtaCnt = BRigaDdt.Prodotto.QtaContenitore4
            Case 5
              XCnt = GetGBL_CONTENITORE(5, BDdt.CliForDest)
              XQtaCnt = BRigaDdt.Prodotto.QtaContenitore5
          End Select

          ' Slots with no container code or a quantity of zero are skipped, so a row can yield
          ' zero to five D records.
          If XCnt <> "" And XQtaCnt > 0 Then
            Dim XArtCont As String = Conv(XCnt, VariantType.String, "")
            ' Known container codes are mapped to export article codes, for example "6416" becomes
            ' "CPR6416". Any other code passes through unchanged.
            Select Case XArtCont
              Case "PT8120"
                XArtCont = "PT8120"
              Case "6416"
                XArtCont = "CPR6416"
              Case "6410"
                XArtCont = "CPR6410"
              Case "3416"
                XArtCont = "CPR3416"
              Case "BINS"
                XArtCont = "M8012"
            End Select

            XRec = ""
            XRec += "D;"
            XRec += Conv(XCliente, VariantType.String, "") & ";"
            XRec += Conv(XArtCont, VariantType.String, "") & ";"
            XRec += Conv(BDdt.Num_Es.Data, VariantType.String, "") & ";"
            XRec += Conv(XQtaCnt, VariantType.String, "") & ";"
            XRec += Conv(0, VariantType.String, "") & ";"
            XRec += Conv(BDdt.Num_Es.Numero, VariantType.String, "") & ";"
            XRec += Conv(BDdt.Num_Es.Data, VariantType.String, "") & ";"
            XRec += Conv(BRigaDdt.Prodotto.Art, VariantType.String, "") & ";"
            XRec += "CM;"
            XRec += "N;"
            XRec += Conv(BDdt.DatiAnagSped.RagSoc, VariantType.String, "") & ";"
            XRec += Conv(BDdt.DatiAnagSped.Com, VariantType.String, "") & ";"
            XRec += ";"
            TextFile.Add(XRec)

          End If
        Next

      Next
    Loop
    RsDdt.Close()
    RsDdt = Nothing

    ' The trailer is always written. A range with no matching notes still produces a file with
    ' just the header and the trailer.
    XRec = "F;;"
    TextFile.Add(XRec)

    ClsB_Base.IO.IOWriteTextFile(NomeFile, TextFile, False, False)
    Messaggio("Generato " & NomeFile, "", True, False, False)
  End Sub

#End Region

End Module
