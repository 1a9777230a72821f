Imports ClsB_Base

Partial Public Class Scadenzario
    Inherits ClsB_Base.DBClass

    ''' <summary>Reason printed on a slip: the document of the instalment ("Rif.Doc.N.F123 del 10/01/2026").</summary>
    Private Function Stampa_Bollettino_Causale() As String
        Return "Rif.Doc.N." + _Chiave.TipoDoc + Conv(_Chiave.NumDoc, VariantType.String) + " del " + Conv(_Chiave.DataDoc, VariantType.String)
    End Function

    ''' <summary>Prints (PDF) the postal slip of this instalment, to the company's postal account, paid by its customer.</summary>
    Public Sub Stampa_BollettinoPostale()
        Dim PR As New PrinterDoc(Printer.TypePrint.PDF)
        Gea.StampaBollettinoPostale(PR, Me.Importo, Stampa_Bollettino_Causale(), Gea.GetAnag(_Chiave.CliFor).DatiAnag, _Chiave.DataScad, Gea.GetGBL_CCPOSTALE())
        PR.PrintDoc_Office()
    End Sub

    ''' <summary>Prints (PDF) the MAV slip of this instalment with its MAV code and the bank of its account.</summary>
    Public Sub Stampa_BollettinoMAV()
        Dim PR As New PrinterDoc(Printer.TypePrint.PDF)
        Gea.StampaBollettinoMAV(PR, Me.Importo, _Chiave.DataScad, Stampa_Bollettino_Causale(), Conv(Me.CodiceMAV, VariantType.String), Gea.GetAnag(_Chiave.CliFor).DatiAnag, "", Gea.GetContoCorrente(Me.ContoCorrente).CC.Banca)
        PR.PrintDoc_Office()
    End Sub

    ''' <summary>
    ''' Closes the open active instalments paid as a CSV file of collections says (a heading line,
    ''' then ';' columns: C invoice date, D invoice number, E collection date, F amount, G payment
    ''' description): each line whose invoice number, date and amount match an open instalment
    ''' pays it on ContoCorrente at the collection date (PagamentoMultiplo). The lines that match
    ''' none are shown at the end. Returns the number of instalments closed.
    ''' </summary>
    Public Function ImportaDaCSV_ChiudiScadAttive(ByVal FileCSV As String, Optional ByVal LabelEstr As Object = Nothing, Optional ByVal ContoCorrente As String = "") As Integer
        Dim Chiuse As Integer = 0
        Dim NonTrovate As String = ""
        Dim Righe As ArrayList = ClsB_Base.IO.IOReadTextFile_ArrayList(FileCSV)
        For i As Integer = 1 To Righe.Count - 1
            Dim Riga As String = Conv(Righe(i), VariantType.String, "")
            If Trim(Riga) = "" Then Continue For
            ClsB_Base.LabelEstr_SetText(LabelEstr, "Incasso " & i & " / " & Righe.Count - 1)
            DoEvents()
            Dim DataFatt As Date = Conv(GetValueFromColumn(Riga, 3, ";"), VariantType.Date, "")
            Dim NumFatt As Long = Conv(GetValueFromColumn(Riga, 4, ";"), VariantType.Long, "")
            Dim DataInc As Date = Conv(GetValueFromColumn(Riga, 5, ";"), VariantType.Date, "")
            Dim Importo As Double = Conv(GetValueFromColumn(Riga, 6, ";"), VariantType.Double, "")

            Dim DT As New DataTable
            Dim CN As Object = ApriConnection("")
            Try
                Dim CMD As Object = ApriCommand("SELECT SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC, SC_DATADOC FROM SC_SCADENZIARIO WHERE SC_TIPO = @p0 AND SC_PAGATO = @p1 AND SC_NUMDOC = @p2 AND SC_DATADOC = @p3 AND ABS(SC_IMPORTO - @p4) < 0.005 ORDER BY SC_DATASCAD", CN)
                Gea.Gea_AddParametro(CMD, "@p0", CInt(GEA_TipoScadenze.Attive))
                Gea.Gea_AddParametro(CMD, "@p1", False)
                Gea.Gea_AddParametro(CMD, "@p2", NumFatt)
                Gea.Gea_AddParametro(CMD, "@p3", DataFatt)
                Gea.Gea_AddParametro(CMD, "@p4", Importo)
                DT.Load(CMD.ExecuteReader())
            Finally
                ChiudiConnection(CN)
            End Try

            If DT.Rows.Count = 0 Or DataInc = Nothing Then
                NonTrovate &= Riga & vbCrLf
                Continue For
            End If
            ' Two instalments of the same invoice and amount: the first one due is closed.
            While DT.Rows.Count > 1
                DT.Rows.RemoveAt(1)
            End While
            Me.DescriPagam = GetValueFromColumn(Riga, 7, ";")
            PagamentoMultiplo(DT, GEA_TipoScadenze.Attive, "", ContoCorrente, DataInc)
            Chiuse += 1
        Next
        ClsB_Base.LabelEstr_SetText(LabelEstr, "")
        If NonTrovate <> "" Then Messaggio(Traduci("Incassi non accoppiati a scadenze aperte") & " :" & vbCrLf & NonTrovate)
        Return Chiuse
    End Function

End Class
