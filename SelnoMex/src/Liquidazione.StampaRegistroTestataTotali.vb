' Builds the heading and the closing totals block of a printed VAT register, choosing titles and
' columns by TipoRegistro (sales, purchases or Corrispettivi) and sending each row to
' PrinterRegistri. StampaRegistro_Testata writes six heading rows and advances a page counter.
' That counter is NUltPagReg when SEZIONALE is empty, or otherwise a stored per-section counter
' read and rewritten through NumeroPagineSezionali_Leggi and NumeroPagineSezionali_Scrivi.
' StampaRegistro_Totali prints TOTIMPON and TOTIMPOSTA under the same column layout, or a
' no-documents notice when both are zero, then calls AddAfterPage.
Imports ClsB_Base.Global
Partial Public Class Liquidazione
    Inherits ClsB_Base.DBClass


    Private Sub StampaRegistro_Testata()

        ' Column heading row; in both layouts the width arguments add up to 132, the length of the
        ' dash rule: 10+7+10+7+26+15+4+15+3+3+32 for sales and purchases,
        ' 10+7+10+1+32+15+4+15+14+24 for Corrispettivi.
        Dim VLINEA As String

        VLINEA = ""
        VLINEA = VLINEA & ConvSSFixedLength("Data Reg.", 10)
        VLINEA = VLINEA & ConvSSFixedLength("N.Prot.", 7)
        VLINEA = VLINEA & ConvSSFixedLength("Data Doc.", 10)
        ' Corrispettivi has no document number or customer name, so those 33 positions become a
        ' 1-wide gap and a 32-wide description.
        If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
            VLINEA = VLINEA & ConvSSFixedLength(" ", 1)
            VLINEA = VLINEA & ConvSSFixedLength("Descrizione", 32)
        Else
            VLINEA = VLINEA & ConvSSFixedLength("Num.Doc.", 7)
            VLINEA = VLINEA & ConvSSFixedLength("Ragione Sociale", 26)
        End If
        VLINEA = VLINEA & ConvSSFixedLength("    Imponibile ", 15)
        VLINEA = VLINEA & ConvSSFixedLength("%IVA", 4)
        VLINEA = VLINEA & ConvSSFixedLength("       Imposta ", 15)
        ' Corrispettivi adds a 14-wide total column in place of the two 3-wide flag columns, and
        ' its notes column shrinks from 32 to 24 to keep the 132 width.
        If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
            VLINEA = VLINEA & ConvSSFixedLength("       Totale ", 14)
            VLINEA = VLINEA & ConvSSFixedLength("Note", 24)
        Else
            VLINEA = VLINEA & ConvSSFixedLength("UE", 3)
            VLINEA = VLINEA & ConvSSFixedLength("Ex", 3)
            VLINEA = VLINEA & ConvSSFixedLength("Note", 32)
        End If

        Dim VRIGA2 As String
        VRIGA2 = "".PadLeft(132, "-")

        ' If TipoRegistro matches none of the three blocks below, the title and company strings
        ' stay empty and blank rows are printed in their place.
        Dim VRIGA1 As String
        VRIGA1 = ""

        Dim VCOMPANY_NAME As String
        VCOMPANY_NAME = ""

        Dim VCOMPANY_ADDRESS As String
        VCOMPANY_ADDRESS = ""

        If TipoRegistro = TipoRegistroIVA.Vendite Then
            VRIGA1 = "REGISTRO DELLE VENDITE DAL " & Conv(Sta_DaData, VariantType.String) & " AL " & Conv(Sta_AData, VariantType.String)
            Select Case CStr(Conv(SEZIONALE, VariantType.String))
                ' Empty case does nothing on purpose, so an unsectioned register gets no section
                ' text instead of falling into Case Else.
                Case ""
                Case "AF" & Gea.GBL_SERIEPROTACQINTRA_BENI
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI BENI INTRACOMUNITARI"
                Case "AF" & Gea.GBL_SERIEPROTACQINTRA_SERVIZI
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI SERVIZI INTRACOMUNITARI"
                Case "AF" & Gea.GBL_SERIEPROTACQEXTRA_SERVIZI
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI SERVIZI EXTRACOMUNITARI"
                Case "AF" & Gea.GBL_SERIEPROT_REVERSE_CHARGE
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI REVERSE CHARGE"
                Case "AFALTRE"
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI DIVERSI _______________"
                Case Else
                    VRIGA1 = VRIGA1 & " SEZIONALE '" & SEZIONALE & "'"
            End Select

            Select Case CStr(Conv(SEZIONALE, VariantType.String))
                ' Each call to the header consumes one page number. The suffix is the year of
                ' Sta_DaData, so a range crossing the year end still shows the start year.
                Case ""
                    NUltPagReg = NUltPagReg + 1
                    VRIGA1 = VRIGA1 + " - Pag. " + Conv(NUltPagReg, VariantType.String) + "/" + Conv(Year(Sta_DaData), VariantType.String)
                Case Else
                    ' The counter key is "W" plus the last character of SEZIONALE, so sections
                    ' whose codes end in the same character share one counter. For example, "AF2"
                    ' gives "W2"; if 4 is stored, the header shows "Pag. 5/" plus the year, and 5
                    ' is written back.
                    Dim VSez As String = "W" & Microsoft.VisualBasic.Right(SEZIONALE, 1)
                    Dim VNumPag As Integer = NumeroPagineSezionali_Leggi(VSez)
                    VNumPag = VNumPag + 1
                    VRIGA1 = VRIGA1 + " - Pag. " + Conv(VNumPag, VariantType.String) + "/" + Conv(Year(Sta_DaData), VariantType.String)
                    NumeroPagineSezionali_Scrivi(VSez, VNumPag)
            End Select

            VCOMPANY_NAME = GetCOMPANY_NAME() + " - P.IVA " + GetCOMPANY_PIVA()
            VCOMPANY_ADDRESS = GetCOMPANY_ADDRESS() + " - " + GetCOMPANY_CAP() + " " + GetCOMPANY_CITY() + " " + GetCOMPANY_PROV()

        End If

        If TipoRegistro = TipoRegistroIVA.Acquisti Then
            VRIGA1 = "REGISTRO DEGLI ACQUISTI DAL " & Conv(Sta_DaData, VariantType.String) & " AL " & Conv(Sta_AData, VariantType.String)
            Select Case CStr(Conv(SEZIONALE, VariantType.String))
                Case ""
                Case "AF" & Gea.GBL_SERIEPROTACQINTRA_BENI
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI BENI INTRACOMUNITARI"
                Case "AF" & Gea.GBL_SERIEPROTACQINTRA_SERVIZI
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI SERVIZI INTRACOMUNITARI"
                Case "AF" & Gea.GBL_SERIEPROTACQEXTRA_SERVIZI
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI SERVIZI EXTRACOMUNITARI"
                Case "AF" & Gea.GBL_SERIEPROT_REVERSE_CHARGE
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI REVERSE CHARGE"
                ' This case compares the constant with no "AF" prefix, unlike the cases around it.
                Case Gea.GBL_SERIEPROTACQEXTRA_BENI
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI BENI EXTRACOMUNITARI"
                Case "AFALTRE"
                    VRIGA1 = VRIGA1 & " SEZIONALE ACQUISTI DIVERSI _______________"
                Case Else
                    VRIGA1 = VRIGA1 & " SEZIONALE '" & SEZIONALE & "'"
            End Select

            Select Case CStr(Conv(SEZIONALE, VariantType.String))
                Case ""
                    NUltPagReg = NUltPagReg + 1
                    VRIGA1 = VRIGA1 + " - Pag. " + Conv(NUltPagReg, VariantType.String) + "/" + Conv(Year(Sta_DaData), VariantType.String)
                Case Else
                    ' Purchases use the "X" prefix, so a sales section and a purchase section with
                    ' the same final character keep separate page counts.
                    Dim VSez As String = "X" & Microsoft.VisualBasic.Right(SEZIONALE, 1)
                    Dim VNumPag As Integer = NumeroPagineSezionali_Leggi(VSez)
                    VNumPag = VNumPag + 1
                    VRIGA1 = VRIGA1 + " - Pag. " + Conv(VNumPag, VariantType.String) + "/" + Conv(Year(Sta_DaData), VariantType.String)
                    NumeroPagineSezionali_Scrivi(VSez, VNumPag)
            End Select

            VCOMPANY_NAME = GetCOMPANY_NAME() + " - P.IVA " + GetCOMPANY_PIVA()
            VCOMPANY_ADDRESS = GetCOMPANY_ADDRESS() + " - " + GetCOMPANY_CAP() + " " + GetCOMPANY_CITY() + " " + GetCOMPANY_PROV()

        End If

        If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
            VRIGA1 = "REGISTRO DEI CORRISPETTIVI DAL " & Conv(Sta_DaData, VariantType.String) & " AL " & Conv(Sta_AData, VariantType.String)
            ' Corrispettivi sections have no named descriptions; any non-empty code is printed in
            ' quotes.
            Select Case CStr(Conv(SEZIONALE, VariantType.String))
                Case ""
                Case Else
                    VRIGA1 = VRIGA1 & " SEZIONALE '" & SEZIONALE & "'"
            End Select

            Select Case CStr(Conv(SEZIONALE, VariantType.String))
                Case ""
                    NUltPagReg = NUltPagReg + 1
                    VRIGA1 = VRIGA1 + " - Pag. " + Conv(NUltPagReg, VariantType.String) + "/" + Conv(Year(Sta_DaData), VariantType.String)
                Case Else
                    ' The "Y" prefix keeps the Corrispettivi page counters apart from the "W"
                    ' sales and "X" purchase counters.
                    Dim VSez As String = "Y" & Microsoft.VisualBasic.Right(SEZIONALE, 1)
                    Dim VNumPag As Integer = NumeroPagineSezionali_Leggi(VSez)
                    VNumPag = VNumPag + 1
                    VRIGA1 = VRIGA1 + " - Pag. " + Conv(VNumPag, VariantType.String) + "/" + Conv(Year(Sta_DaData), VariantType.String)
                    NumeroPagineSezionali_Scrivi(VSez, VNumPag)
            End Select

            VCOMPANY_NAME = GetCOMPANY_NAME() + " - P.IVA " + GetCOMPANY_PIVA()
            VCOMPANY_ADDRESS = GetCOMPANY_ADDRESS() + " - " + GetCOMPANY_CAP() + " " + GetCOMPANY_CITY() + " " + GetCOMPANY_PROV()

        End If


        ' Row order: company name, address, title with page number, blank line, column headings,
        ' rule.
        PrinterRegistri.AddRow(VCOMPANY_NAME)
        PrinterRegistri.AddRow(VCOMPANY_ADDRESS)

        PrinterRegistri.AddRow(VRIGA1)
        PrinterRegistri.AddRow("")
        PrinterRegistri.AddRow(VLINEA)
        PrinterRegistri.AddRow(VRIGA2)
        ' Records the six rows just added to PrinterRegistri.
        RigheStampate = 6

    End Sub

    Private Sub StampaRegistro_Totali()

        Dim VRIGA2 As String
        VRIGA2 = "".PadLeft(132, "-")

        Dim VRIGA1 As String
        VRIGA1 = ""
        ' The empty fields mirror the first heading columns (10+7+10+7) so that "TOTALI" falls in
        ' the 26-wide name column, at the same offset in both layouts.
        VRIGA1 = VRIGA1 & ConvSSFixedLength("", 10)
        VRIGA1 = VRIGA1 & ConvSSFixedLength("", 7)
        VRIGA1 = VRIGA1 & ConvSSFixedLength("", 10)
        VRIGA1 = VRIGA1 & ConvSSFixedLength("", 7)
        VRIGA1 = VRIGA1 & ConvSSFixedLength("TOTALI", 26)
        ' Width 14 plus the appended space fills the 15 positions of the Imponibile heading; the
        ' tax amount below lines up the same way.
        VRIGA1 = VRIGA1 & ConvNSFormat(TOTIMPON, 2, 14, True, True, False) & " "
        VRIGA1 = VRIGA1 & ConvSSFixedLength("", 4)
        VRIGA1 = VRIGA1 & ConvNSFormat(TOTIMPOSTA, 2, 14, True, True, False) & " "
        If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
            ' Corrispettivi also prints a grand total as taxable plus tax. For example, 1000.00 +
            ' 220.00 prints 1220.00 in 13 positions plus a space, matching the 14-wide Totale
            ' heading.
            VRIGA1 = VRIGA1 & ConvNSFormat(TOTIMPON + TOTIMPOSTA, 2, 13, True, True, False) & " "
            VRIGA1 = VRIGA1 & ConvSSFixedLength("", 24)
        Else
            ' Fills the two flag columns (3+3) and the 32-wide notes column, 4+34 in all, so the
            ' row still reaches 132.
            VRIGA1 = VRIGA1 & ConvSSFixedLength("", 4)
            VRIGA1 = VRIGA1 & ConvSSFixedLength("", 34)
        End If

        ' The notice replaces the totals only when both sums are exactly zero. Any non-zero
        ' imponibile or imposta prints the totals row.
        If TOTIMPON = 0 And TOTIMPOSTA = 0 Then
            Dim VSTR As String
            VSTR = " *** NESSUN DOCUMENTO EMESSO AI FINI I.V.A. NEL PERIODO *** "
            PrinterRegistri.AddRow(VRIGA2)
            PrinterRegistri.AddRow(VSTR)
            PrinterRegistri.AddRow(VRIGA2)
        Else
            PrinterRegistri.AddRow(VRIGA2)
            PrinterRegistri.AddRow(VRIGA1)
            PrinterRegistri.AddRow(VRIGA2)
        End If
        ' Runs after either branch, so the totals block or the notice always closes with
        ' AddAfterPage.
        PrinterRegistri.AddAfterPage()
    End Sub

End Class
