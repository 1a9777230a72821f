' Prints account ledger cards as fixed-width text. Each account gets a summary row with debit,
' credit and balance totals for the period. When details are requested, each summary row is
' followed by the account's opening balances and its movements, with a running balance.
' Stampa_Schede first gets a printer object and then runs one grouped query over MC_DMOV joined to
' PC_PIANOCONTI. For each account it may run up to three more queries: the earlier-year opening,
' the opening from 1 January, and the movements. All of them feed one running balance, and the
' rows collected are printed at the end.
Imports ClsB_Base.[Global]
Imports ClsB_Base.DBFunct

Partial Public Class Contab_StampeElenchi
    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' Returns 0 on every path, including when no printer is obtained. DaCod and ACod filter
    ''' account codes, and the two dates bound the competence period. SoloSaldoDiversoZero hides
    ''' accounts whose rounded balance is zero.
    ''' </summary>
    Public Function Stampa_Schede(ByVal DaCod As String, ByVal ACod As String, ByVal DaDataComp As Date, ByVal ADataComp As Date, ByVal Dettagli As Boolean, _
                                  ByVal AncheAnnoPrecedente As Boolean, Optional ByVal SoloSaldoDiversoZero As Boolean = False, Optional ByVal AncheMovDa1Gen As Boolean = True) As Integer

        ' The summary layout is 10+31+3×13 = 80 characters. The detail layout is
        ' 5+11+11+15+11+20+20+3×13 = 132 characters, which is why Dettagli widens the row.
        Dim MaxCol As Integer = 80
        If Dettagli Then MaxCol = 132
        Dim DataDaConsiderare As Date
        ' Starts from 1 January of the year of DaDataComp. The totals and the opening rows then
        ' cover the movements between that day and DaDataComp.
        DataDaConsiderare = Conv("01/01/" & DaDataComp.Year, VariantType.Date, "")

        'verifica variabile
        If AncheMovDa1Gen = False Then DataDaConsiderare = DaDataComp

        ' DaDataCompEffettiva is the earliest date read. It moves back exactly one year when
        ' AncheAnnoPrecedente is set, for example from 1 January of one year to 1 January of the
        ' year before.
        Dim DaDataCompEffettiva As Date = DataDaConsiderare
        If AncheAnnoPrecedente Then
            DaDataCompEffettiva = DaDataCompEffettiva.AddYears(-1)
        End If
        ' A Nothing result means no printer was set up, so the method returns before printing or
        ' querying anything.
        Dim PrinterObj As Object = Me.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Text, False, "", True, "ASK", "", False)
        If PrinterObj Is Nothing Then
            Return 0
        End If

        ' The title shows DaDataCompEffettiva, so it reports the widened start date rather than
        ' DaDataComp.
        PrinterObj.PDoc.DocumentName = Traduci("Stampa Schede", GlobalLanguage.Current, True, True, False) + " - " + Traduci("Periodo", GlobalLanguage.Current, True, True, False) + " : " + Conv(DaDataCompEffettiva, VariantType.String, "") + " - " + Conv(ADataComp, VariantType.String, "")

        PrinterObj.ChrPerRow = MaxCol
        Dim RigaStampa As String = ""

        ' Any exception in the queries or row building goes to the handler below. Printing still
        ' runs afterwards with whatever rows were already added.
        Try
            'Intestazione prima pagina
            RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Traduci("Codice", GlobalLanguage.Current, True, True, False), 10, False)
            RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Traduci("Descrizione", GlobalLanguage.Current, True, True, False), 31, False)
            RigaStampa += ClsB_Base.Global.ConvSSFixedLength("         Dare", 13, False)
            RigaStampa += ClsB_Base.Global.ConvSSFixedLength("        Avere", 13, False)
            RigaStampa += ClsB_Base.Global.ConvSSFixedLength("        Saldo", 13, False)
            PrinterObj.AddRow(RigaStampa, ClsB_Base.Printer.TypeOfRow.Body)


            Dim DaWhere As String = ""
            Dim AWhere As String = ""

            ' Accounts whose code sorts below GetGBL_PRIMOMASTROECO() are totalled from
            ' DaDataCompEffettiva, which may include the previous year. Codes at or above it are
            ' totalled only from DataDaConsiderare. Both ranges end at ADataComp, and the
            ' comparison is done by the database on the string values.
            DaWhere += "WHERE 0 = 0 AND ("
            DaWhere += " ( DM_CODPC < " & CSQL(Gea.GetGBL_PRIMOMASTROECO(), ClsB_Base.ConvSQL.TypeString, False)
            DaWhere += " AND DM_DATACOMP BETWEEN " & CSQL(Conv(DaDataCompEffettiva, VariantType.Date, ""), ClsB_Base.ConvSQL.TypeData, False)
            DaWhere += " AND " & CSQL(Conv(ADataComp, VariantType.Date, ""), ClsB_Base.ConvSQL.TypeData, False)
            DaWhere += " ) "
            DaWhere += " OR "
            DaWhere += " ( DM_CODPC >= " & CSQL(Gea.GetGBL_PRIMOMASTROECO(), ClsB_Base.ConvSQL.TypeString, False)
            DaWhere += " AND DM_DATACOMP BETWEEN " & CSQL(Conv(DataDaConsiderare, VariantType.Date, ""), ClsB_Base.ConvSQL.TypeData, False)
            DaWhere += " AND " & CSQL(Conv(ADataComp, VariantType.Date, ""), ClsB_Base.ConvSQL.TypeData, False)
            DaWhere += " ) "
            DaWhere += ") "

            ' Only DaCod given gives an open-ended lower bound. Only ACod given falls into BETWEEN
            ' with an empty lower bound. Both empty adds no code filter.
            Select Case True
                Case DaCod <> "" And ACod = ""
                    AWhere += " AND DM_CODPC >= " & CSQL(Conv(DaCod, VariantType.String, ""), ClsB_Base.ConvSQL.TypeString, False)
                Case DaCod <> "" Or ACod <> ""
                    AWhere += " AND DM_CODPC BETWEEN " & CSQL(Conv(DaCod, VariantType.String, ""), ClsB_Base.ConvSQL.TypeString, False)
                    AWhere += " AND " & CSQL(Conv(ACod, VariantType.String, ""), ClsB_Base.ConvSQL.TypeString, False)
            End Select

            Dim Join As String
            Join = DBCreaJoin("MC_DMOV", "PC_PIANOCONTI", "MC_DMOV.DM_CODPC = PC_PIANOCONTI.PC_COD")

            Dim SQL As String
            ' Grouping by code and description yields one summary row per account, in code order.
            SQL = "SELECT DM_CODPC, PC_DESCR, SUM(DM_IMPDARE) AS TOTDARE, SUM(DM_IMPAVERE) AS TOTAVERE FROM " & Join & " "
            SQL += DaWhere & AWhere
            SQL += " GROUP BY DM_CODPC, PC_DESCR"
            SQL += " ORDER BY DM_CODPC"
            Dim RdB As New ClsB_Base.DBReader(Nothing, Nothing, SQL, False, Nothing, True)
            While RdB.Read
                ' Outside web projects this lets the interface process events during a long read.
                If ClsB_Base.Global.IsWebProject = False Then ClsB_Base.Form.DoEvents()
                ' Each total is rounded with GBL_ARROTONDAMENTO_EURO, and the balance is rounded
                ' again. For example, 100.00 debit and 30.50 credit give a balance of 69.50.
                Dim TotDare As Double = Arrotonda(Conv(RdB.FieldValue("TOTDARE"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                Dim TotAvere As Double = Arrotonda(Conv(RdB.FieldValue("TOTAVERE"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                Dim TotSaldo As Double = Arrotonda(TotDare - TotAvere, Gea.GBL_ARROTONDAMENTO_EURO, False)
                Dim StampaMastro As Boolean = True
                ' The zero test uses the rounded balance, so tiny residues that round to zero are
                ' skipped too.
                If TotSaldo = 0 And SoloSaldoDiversoZero = True Then StampaMastro = False
                If StampaMastro Then
                    RigaStampa = ""
                    RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Conv(RdB.FieldValue("DM_CODPC"), VariantType.String, ""), 10, False)
                    RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Conv(RdB.FieldValue("PC_DESCR"), VariantType.String, ""), 31, False)
                    RigaStampa += ClsB_Base.Global.ConvNSFormat(TotDare, 2, 13, True, True, False, False)
                    RigaStampa += ClsB_Base.Global.ConvNSFormat(TotAvere, 2, 13, True, True, False, False)
                    RigaStampa += ClsB_Base.Global.ConvNSFormat(TotSaldo, 2, 13, True, True, False, False)
                    PrinterObj.AddRow(RigaStampa)

                    ' Errors while printing one account's details are swallowed, so the loop
                    ' carries on with the next account. Its summary row has already been added.
                    Try
                        If Dettagli Then

                            'Prima di tutto stampa (se c'è stato) il movimento dell'anno precedente
                            PrinterObj.AddRow("     " & "".PadLeft(MaxCol - 5, "-"c))
                            RigaStampa = ""
                            RigaStampa += ClsB_Base.Global.ConvSSFixedLength("", 5, False)
                            RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Traduci("Data Comp.", GlobalLanguage.Current, True, True, False), 11, False)
                            RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Traduci("Data Reg.", GlobalLanguage.Current, True, True, False), 11, False)
                            RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Traduci("N.Protocollo ", GlobalLanguage.Current, True, True, False), 15, False)
                            RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Traduci("Data Prot.", GlobalLanguage.Current, True, True, False), 11, False)
                            RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Traduci("Descrizione", GlobalLanguage.Current, True, True, False), 20, False)
                            RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Traduci("Contropartita", GlobalLanguage.Current, True, True, False), 20, False)
                            RigaStampa += ClsB_Base.Global.ConvSSFixedLength("         Dare", 13, False)
                            RigaStampa += ClsB_Base.Global.ConvSSFixedLength("        Avere", 13, False)
                            RigaStampa += ClsB_Base.Global.ConvSSFixedLength("        Saldo", 13, False)
                            PrinterObj.AddRow(RigaStampa)

                            ' CMastroDestro is the running balance for this account only. It
                            ' starts at zero and collects the opening sums first and then every
                            ' movement.
                            Dim CMastroDestro As Double = 0
                            Dim MastroDestro As String = Conv(RdB.FieldValue("DM_CODPC"), VariantType.String, "")
                            'Primo Saldo
                            Dim SQL1 As String
                            Dim RdB1 As ClsB_Base.DBReader
                            If AncheAnnoPrecedente Then
                                ' Only accounts below GetGBL_PRIMOMASTROECO() get the earlier-year
                                ' opening, which matches the first branch of DaWhere. The code
                                ' test here uses Visual Basic string comparison.
                                If MastroDestro < Gea.GetGBL_PRIMOMASTROECO() Then
                                    SQL1 = "SELECT DM_CODPC, SUM(DM_IMPDARE) AS IMPDARE, SUM(DM_IMPAVERE) AS IMPAVERE FROM MC_DMOV WHERE 0 = 0"
                                    Dim DaDataDB As String = CSQL(DaDataCompEffettiva, ClsB_Base.ConvSQL.TypeData, False)
                                    ' The range ends the day before DataDaConsiderare, so it does
                                    ' not overlap the opening row below or the detail query.
                                    Dim ADataDB As String = CSQL(DataDaConsiderare.AddDays(-1), ClsB_Base.ConvSQL.TypeData, False)
                                    SQL1 += " AND (DM_DATACOMP Between " & DaDataDB & " And " & ADataDB & ") "
                                    SQL1 += " AND (DM_CODPC = " & CSQL(MastroDestro, ClsB_Base.ConvSQL.TypeString, False) & ") "
                                    SQL1 += " GROUP BY DM_CODPC"
                                    SQL1 += " ORDER BY DM_CODPC"
                                    RdB1 = New ClsB_Base.DBReader(Nothing, Nothing, SQL1, False, Nothing, True)

                                    ' Grouping on a single code gives at most one row. With no
                                    ' row, nothing is printed and the running balance stays at
                                    ' zero.
                                    If RdB1.Read Then
                                        Dim MovSaldoPeriodoAP As String = "Periodo " + Conv(DaDataCompEffettiva, VariantType.String, "") + " - " + Conv(DataDaConsiderare.AddDays(-1), VariantType.String, "")
                                        Dim ImpDarePrec As Double = Arrotonda(Conv(RdB1.FieldValue("IMPDARE"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                                        Dim ImpAverePrec As Double = Arrotonda(Conv(RdB1.FieldValue("IMPAVERE"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                                        CMastroDestro += Arrotonda(ImpDarePrec - ImpAverePrec, Gea.GBL_ARROTONDAMENTO_EURO, False)
                                        RigaStampa = ""
                                        ' 53 blanks plus a 40-character period label line the
                                        ' amounts up under the Dare/Avere/Saldo columns, since
                                        ' 53+40+3×13 = 132.
                                        RigaStampa += ClsB_Base.Global.ConvSSFixedLength("", 53, False)
                                        RigaStampa += ClsB_Base.Global.ConvSSFixedLength(MovSaldoPeriodoAP, 40, False)
                                        RigaStampa += ClsB_Base.Global.ConvNSFormat(ImpDarePrec, 2, 13, True, True, False, False)
                                        RigaStampa += ClsB_Base.Global.ConvNSFormat(ImpAverePrec, 2, 13, True, True, False, False)
                                        RigaStampa += ClsB_Base.Global.ConvNSFormat(CMastroDestro, 2, 13, True, True, False, False)
                                        PrinterObj.AddRow(RigaStampa)
                                    End If

                                    RdB1.Close()
                                    RdB1 = Nothing
                                End If
                            End If
                            'end primo saldo

                            'se non legge dall'inizio dell'anno dovrò fare un movimento di apertura sul conto
                            If DataDaConsiderare <> DaDataComp Then
                                ' Runs only when the read starts on 1 January (AncheMovDa1Gen) and
                                ' DaDataComp is a later day. It covers every account code and sums
                                ' from DataDaConsiderare up to the day before DaDataComp.
                                SQL1 = "SELECT DM_CODPC, SUM(DM_IMPDARE) AS IMPDARE, SUM(DM_IMPAVERE) AS IMPAVERE FROM MC_DMOV WHERE 0 = 0"
                                Dim DaDataDB As String = CSQL(DataDaConsiderare, ClsB_Base.ConvSQL.TypeData, False)
                                Dim ADataDB As String = CSQL(DaDataComp.AddDays(-1), ClsB_Base.ConvSQL.TypeData, False)
                                SQL1 += " AND (DM_DATACOMP Between " & DaDataDB & " And " & ADataDB & ") "
                                SQL1 += " AND (DM_CODPC = " & CSQL(RdB.FieldValue("DM_CODPC"), ClsB_Base.ConvSQL.TypeString, False) & ") "
                                SQL1 += " GROUP BY DM_CODPC"
                                SQL1 += " ORDER BY DM_CODPC"
                                RdB1 = New ClsB_Base.DBReader(Nothing, Nothing, SQL1, False, Nothing, True)

                                If RdB1.Read Then
                                    Dim MovSaldoPeriodoAP As String = "Periodo " + Conv(DataDaConsiderare, VariantType.String, "") + " - " + Conv(DaDataComp.AddDays(-1), VariantType.String, "")
                                    Dim ImpDarePrec As Double = Arrotonda(Conv(RdB1.FieldValue("IMPDARE"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                                    Dim ImpAverePrec As Double = Arrotonda(Conv(RdB1.FieldValue("IMPAVERE"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                                    CMastroDestro += Arrotonda(ImpDarePrec - ImpAverePrec, Gea.GBL_ARROTONDAMENTO_EURO, False)
                                    RigaStampa = ""
                                    RigaStampa += ClsB_Base.Global.ConvSSFixedLength("", 53, False)
                                    RigaStampa += ClsB_Base.Global.ConvSSFixedLength(MovSaldoPeriodoAP, 40, False)
                                    RigaStampa += ClsB_Base.Global.ConvNSFormat(ImpDarePrec, 2, 13, True, True, False, False)
                                    RigaStampa += ClsB_Base.Global.ConvNSFormat(ImpAverePrec, 2, 13, True, True, False, False)
                                    RigaStampa += ClsB_Base.Global.ConvNSFormat(CMastroDestro, 2, 13, True, True, False, False)
                                    PrinterObj.AddRow(RigaStampa)
                                End If
                                RdB1.Close()
                                RdB1 = Nothing

                            End If
                            'end
                            'Dettaglio

                            Dim JoinI As String
                            ' Movement lines are joined to their header by number, to the header's
                            ' causal, and to the counterpart account. In this query PC_DESCR is
                            ' therefore the counterpart's description.
                            JoinI = DBCreaJoin("MC_DMOV", "MC_TMOV", "MC_DMOV.DM_NUMERO = MC_TMOV.TM_NUMERO")
                            JoinI = DBCreaJoin(JoinI, "TA_CAUSCONT", "MC_TMOV.TM_CAUSALE = TA_CAUSCONT.TA_COD")
                            JoinI = DBCreaJoin(JoinI, "PC_PIANOCONTI", "MC_DMOV.DM_CONTROP = PC_PIANOCONTI.PC_COD")

                            SQL1 = "SELECT * FROM " & JoinI & " "
                            ' The detail lists only DaDataComp..ADataComp, because the earlier
                            ' part is already in the opening rows. Apart from per-row rounding,
                            ' the last running balance therefore equals the summary balance
                            ' printed above.
                            SQL1 += " WHERE DM_DATACOMP BETWEEN " & CSQL(Conv(DaDataComp, VariantType.Date, ""), ClsB_Base.ConvSQL.TypeData, False)
                            SQL1 += " AND " & CSQL(Conv(ADataComp, VariantType.Date, ""), ClsB_Base.ConvSQL.TypeData, False)
                            SQL1 += " AND DM_CODPC = " & CSQL(RdB.FieldValue("DM_CODPC"), ClsB_Base.ConvSQL.TypeString, False)
                            ' Ordering by date and then number makes the running balance follow
                            ' the movements in time order.
                            SQL1 += " ORDER BY DM_DATACOMP, DM_NUMERO "
                            RdB1 = New ClsB_Base.DBReader(Nothing, Nothing, SQL1, False, Nothing, True)

                            While RdB1.Read
                                Dim ImpDare As Double = Arrotonda(Conv(RdB1.FieldValue("DM_IMPDARE"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                                Dim ImpAvere As Double = Arrotonda(Conv(RdB1.FieldValue("DM_IMPAVERE"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                                CMastroDestro += Arrotonda(ImpDare - ImpAvere, Gea.GBL_ARROTONDAMENTO_EURO, False)


                                ' The protocol is type and number run together, with "-" and the
                                ' extension appended only when one exists. For example, type A,
                                ' number 12 and extension B give "A12-B".
                                Dim NumProtocollo As String = ""
                                NumProtocollo += Conv(RdB1.FieldValue("TM_TIPOPROT"), VariantType.String, "")
                                NumProtocollo += Conv(RdB1.FieldValue("TM_NUMPROT"), VariantType.String, "")
                                If Conv(RdB1.FieldValue("TM_EXTPROT"), VariantType.String, "") <> "" Then
                                    NumProtocollo += "-" & Conv(RdB1.FieldValue("TM_EXTPROT"), VariantType.String, "")
                                End If

                                Dim DescrizetUno As String = ""
                                DescrizetUno += Conv(RdB1.FieldValue("DM_DESCRI"), VariantType.String, "")
                                ' The "#D#" marker is removed. If the line description is then
                                ' empty, the header description is used, and failing that the
                                ' causal code followed by the causal description.
                                DescrizetUno = DescrizetUno.Replace("#D#", "")
                                If Conv(DescrizetUno, VariantType.String, "") = "" Then
                                    DescrizetUno += Conv(RdB1.FieldValue("TM_DESCRI"), VariantType.String, "")
                                End If
                                If DescrizetUno = "" Then
                                    DescrizetUno += Conv(RdB1.FieldValue("TM_CAUSALE"), VariantType.String, "") & " "
                                    DescrizetUno += Conv(RdB1.FieldValue("TA_DESCRI"), VariantType.String, "")
                                End If

                                Dim DescrizetDue As String = ""
                                ' The counterpart code is padded to 9 characters plus a space, so
                                ' with the 20-character field below only 10 characters of its
                                ' description remain.
                                DescrizetDue += ClsB_Base.Global.ConvSSFixedLength(Conv(RdB1.FieldValue("DM_CONTROP"), VariantType.String, ""), 9, False) & " "
                                DescrizetDue += Conv(RdB1.FieldValue("PC_DESCR"), VariantType.String, "")

                                'StampaFissa
                                RigaStampa = ""
                                RigaStampa += ClsB_Base.Global.ConvSSFixedLength("", 5, False)
                                RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Conv(RdB1.FieldValue("DM_DATACOMP"), VariantType.String, ""), 11, False)
                                RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Conv(RdB1.FieldValue("TM_DATAREG"), VariantType.String, ""), 11, False)
                                ' The protocol is right-aligned in 12 characters and then padded
                                ' to its 15-character column.
                                RigaStampa += ClsB_Base.Global.ConvSSFixedLength(NumProtocollo.PadLeft(12), 15, False)
                                RigaStampa += ClsB_Base.Global.ConvSSFixedLength(Conv(RdB1.FieldValue("TM_DATAPROT"), VariantType.String, ""), 11, False)
                                ' 19 characters plus the explicit space keep this column at 20.
                                RigaStampa += ClsB_Base.Global.ConvSSFixedLength(DescrizetUno, 19, False) & " "
                                RigaStampa += ClsB_Base.Global.ConvSSFixedLength(DescrizetDue, 20, False)
                                RigaStampa += ClsB_Base.Global.ConvNSFormat(ImpDare, 2, 13, True, True, False, False)
                                RigaStampa += ClsB_Base.Global.ConvNSFormat(ImpAvere, 2, 13, True, True, False, False)
                                RigaStampa += ClsB_Base.Global.ConvNSFormat(CMastroDestro, 2, 13, True, True, False, False)
                                PrinterObj.AddRow(RigaStampa)
                            End While
                            RdB1.Close()
                            RdB1 = Nothing

                            ' A closing rule and a blank line separate one account's card from the
                            ' next.
                            PrinterObj.AddRow("     " & "".PadLeft(MaxCol - 5, "-"c))
                            PrinterObj.AddRow("")

                        End If

                    Catch ex As Exception
                    End Try
                End If
            End While
            ' Reached only when every account was read without an exception reaching the outer
            ' handler.
            RdB.Close()
            RdB = Nothing
        Catch ex As Exception
            ' The error is reported with the NoPrinter code and a fixed message, whatever actually
            ' failed.
            ClsB_Base.Global.ErroreGestito(NomePagina, "Stampa Schede", ErrInt.NoPrinter, "Errore di impostazione stampa", Nothing)
        End Try
        ' Runs after success and after a handled error alike, printing every row added so far.
        Me.Stampa_DbClassEseguiStampa(PrinterObj, False, True, False, True)
        Return 0

    End Function
End Class
