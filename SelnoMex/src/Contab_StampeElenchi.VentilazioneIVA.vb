' Computes how taxable amounts split across VAT rates over a period, and prints the page header of
' the general journal. The percentage function queries the movement table twice with the same
' grouped query. The first pass finds the total and the row count, and the second pass turns each
' rate's amount into a share of that total. The header routine relies on class state shared with
' other printing code: the page counter, the draft flag, the start date and the printed-line
' count.
Imports ClsB_Base

Partial Public Class Contab_StampeElenchi
	Inherits ClsB_Base.DBClass

    '------------------------------------------------------------------------------
    '--- CALCOLO PERCENTUALE VENTILAZIONE IVA
    '------------------------------------------------------------------------------
    Public Function VentilazioneIVA_CalcolaPercentuale(ByVal DataIn As Date, ByVal DataFin As Date) As String
        Try

            ' Groups sales-invoice movements in the competence-date range by VAT rate, leaving out
            ' zero-rate rows, so each result row is one rate with its summed taxable amount and
            ' VAT.
            Dim SQL As String
            SQL = ""
            SQL += "SELECT DM_FA_PERCIVA AS PERCIVA, SUM(DM_FA_IMPON) AS IMPON, SUM(DM_FA_IVA) AS IVA "
            SQL += " FROM MC_DMOV "
            SQL += " WHERE (DM_CAUSALE = " & CSQL(Gea.GetGBL_CAUSCONT_VSFATT(), ClsB_Base.ConvSQL.Stringa, False) & " ) "
            SQL += " AND DM_DATACOMP BETWEEN " & CSQL(Conv(DataIn, VariantType.Date, ""), ClsB_Base.ConvSQL.Data, False) & " AND " & CSQL(Conv(DataFin, VariantType.Date, ""), ClsB_Base.ConvSQL.Data, False)
            SQL += " AND DM_FA_PERCIVA > 0 "
            SQL += " GROUP BY DM_FA_PERCIVA "

            '--- Recupero il valore totale, così poi calcolo le percentuali
            Dim VH_ImponTot As Double
            VH_ImponTot = 0
            Dim Count As Integer
            Count = 0
            Dim SaveStr As String
            SaveStr = ""

            ' The same reader is reopened for a second pass because the total and the row count
            ' must be known before any share can be computed.
            Dim RS As New ClsB_Base.DBReader(Nothing, Nothing, "", False, Nothing, True)
            RS.Open("", Nothing, SQL, False, Nothing)
            While RS.Read()
                VH_ImponTot += CDbl(Conv(RS.FieldValue("IMPON"), VariantType.Double, ""))
                Count += 1
            End While
            RS.Close()

            '--- Recupero la percentuale (dell'ultimo record sostituisco la percentuale in modo che la somma arrivi esattamente a 100.00
            Dim Imp_SommaPercetuale As Single
            Imp_SommaPercetuale = 0
            Dim CountLetti As Integer
            CountLetti = 0
            RS.Open("", Nothing, SQL, False, Nothing)
            While RS.Read()
                Dim VH_PercIVA As Single
                VH_PercIVA = Conv(RS.FieldValue("PERCIVA"), VariantType.Single, "")
                Dim VH_Impon As Double
                VH_Impon = Conv(RS.FieldValue("IMPON"), VariantType.Double, "")
                Dim VH_IVA As Double
                VH_IVA = Conv(RS.FieldValue("IVA"), VariantType.Double, "")
                Dim ImponPerc As Single
                ' Each row's share of the total taxable amount is rounded to 0.01.
                ImponPerc = Arrotonda(VH_Impon / VH_ImponTot * 100, 0.01F, False)

                CountLetti += 1
                ' The last row takes the remainder so the shares add up to exactly 100. For
                ' example, three equal amounts give 33.33 and 33.33, and then the last row gets
                ' 100 - 66.66 = 33.34.
                If CountLetti = Count Then
                    '--- Sono all'ultimo, sistemo la percentuale in modo che la somma delle aliquote sia 100.00
                    ImponPerc = Arrotonda(100 - Imp_SommaPercetuale, 0.01F, False)
                Else
                    '--- Accumulo le percentuali
                    Imp_SommaPercetuale += ImponPerc
                End If

                '--- Restituisco l'aliquota
                SaveStr &= VH_PercIVA & vbTab
                SaveStr &= ImponPerc & vbCrLf
            End While
            RS.Close()
            RS = Nothing

            '--- Termino 
            Return SaveStr

        Catch ex As Exception
            ' Any error is shown, so it is not mistaken for a range with no rows, and returns an
            ' empty string.
            Messaggio(ex.Message)
            Return ""
        End Try
    End Function


#Region "Private - LIBRO GIORNALE e MOVIMENTI PER CONTO"

    ''' <summary>
    ''' Advances the page number before printing it, so the first header shows page 1 when the
    ''' counter starts at zero.
    ''' </summary>
    Private Sub Stampa_LibroGiornale_Testata(ByVal Printer As Object)
        StaLib_ProgrPag += 1

        Dim RigaSeparatore As String
        RigaSeparatore = "".PadLeft(132, "-"c)

        Dim TestataAzienda1 As String
        TestataAzienda1 = GetCOMPANY_NAME() & " - P.IVA " & GetCOMPANY_PIVA()
        Dim TestataAzienda2 As String
        TestataAzienda2 = GetCOMPANY_ADDRESS() & " - " & GetCOMPANY_CAP() & " " & GetCOMPANY_CITY() & " " & GetCOMPANY_PROV()

        Dim Titolo1 As String
        Titolo1 = "STAMPA LIBRO GIORNALE"
        If StaLib_Prova Then
            Titolo1 = "STAMPA BROGLIACCIO DI PRIMA NOTA"
        End If
        ' The page label uses the year of the period start date, as in "Pag. 3/2024".
        Titolo1 = Titolo1 + " - Pag. " + Conv(StaLib_ProgrPag, VariantType.String, "") + "/" + Conv(Year(StaLib_DaDataComp), VariantType.String, "")


        Printer.AddRow(TestataAzienda1)
        Printer.AddRow(TestataAzienda2)

        Printer.AddRow(Titolo1)
        Printer.AddRow("")

        Dim Riga As String
        Riga = ""
        ' Fixed-width headings for each column, padded to 7, 11, 51, 10, 26, 13 and 13 characters.
        Riga &= ConvSSFixedLength("N.Riga", 7, False)
        Riga &= ConvSSFixedLength("Data Reg.", 11, False)
        Riga &= ConvSSFixedLength("Descrizione Movimento", 51, False)
        Riga &= ConvSSFixedLength("Cod.Conto", 10, False)
        Riga &= ConvSSFixedLength("Descrizione Conto", 26, False)
        Riga &= ConvSSFixedLength("         Dare", 13, False)
        Riga &= ConvSSFixedLength("        Avere", 13, False)

        Printer.AddRow(Riga)
        Printer.AddRow(RigaSeparatore)

        ' Six rows were just added (two company lines, the title, a blank line, the headings and
        ' the separator), so the line count starts from there.
        StaLib_RigheStampate = 6

    End Sub

#End Region

End Class
