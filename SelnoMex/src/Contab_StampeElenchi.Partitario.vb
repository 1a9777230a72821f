' Prints a ledger of account movements by account, grouped by settlement document ("partita"),
' over a registration-date range. Stampa_Partitario reads movement rows joined to their headers,
' ordered by account. It turns each row into one fixed-width text line and collects the lines for
' the current account. When the account changes it hands them to Stampa_Partitario_Testata for the
' heading and to Stampa_Partitario_CliFor for the body. CliFor sorts the lines, splits them by
' partita, and prints them through Stampa_Partitario_Partita and the total through
' Stampa_Partitario_Coda. All output goes to one printer object opened at the start and executed
' at the end.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC

Partial Public Class Contab_StampeElenchi
    Inherits DBClass

    ''' <summary>
    ''' Returns 0 on every path; errors are reported through [Global].ErroreGestito rather than the
    ''' return value. SoloPartiteAperte hides accounts and partite whose total debits equal total
    ''' credits.
    ''' </summary>
    Public Function Stampa_Partitario(ByVal DaCod As String, ByVal ACod As String, ByVal DaDataComp As Date, ByVal ADataComp As Date, Optional ByVal SoloPartiteAperte As Boolean = True, Optional ByVal bClienti As Boolean = True, Optional ByVal bFornitori As Boolean = True) As Integer
        Dim ActPrinter As Object

        ' When no printer object comes back, nothing is queried or printed.
        ActPrinter = MyBase.Stampa_DbClassSetPrinter(Printer.TypePrint.Text, False, "", True, "ASK", "", False)
        If Not ActPrinter Is Nothing Then
            ActPrinter.PDoc.DocumentName = [Global].Traduci("Stampa Partitario", [Global].GlobalLanguage.GL_ITALIANO, True, True, False) & " - " & [Global].Traduci("Periodo", [Global].GlobalLanguage.GL_ITALIANO, True, True, False) & " : " & [Global].Conv(DaDataComp, VariantType.String, "") & " - " & [Global].Conv(ADataComp, VariantType.String, "")

            Dim StsSql As String
            Dim bPrimaPartita As Boolean

            bPrimaPartita = True
            Try
                Dim bCondQuery1 As String
                Dim bCondQuery2 As String

                bCondQuery1 = ""
                bCondQuery2 = ""

                bCondQuery1 += "WHERE 0 = 0 "
                ' The first WHERE part filters on the header registration date, inclusive at both
                ' ends through BETWEEN.
                bCondQuery1 += " AND TM_DATAREG BETWEEN " & DBFunct.CSQL([Global].Conv(DaDataComp, VariantType.Date, ""), ConvSQL.TIPO_DATA, False)
                bCondQuery1 += " AND " & DBFunct.CSQL([Global].Conv(ADataComp, VariantType.Date, ""), ConvSQL.TIPO_DATA, False)

                Dim bCodiceDa As String
                Dim bCodiceA As String

                bCodiceDa = DaCod
                bCodiceA = ACod
                ' An empty upper code becomes "zzzzzzzzz" so the range stays open at the top;
                ' DaCod "" and ACod "" give DM_CODPC BETWEEN '' AND 'zzzzzzzzz'.
                If bCodiceA = "" Then bCodiceA = "zzzzzzzzz"

                If bCodiceDa <> "" Or bCodiceA <> "" Then
                    bCondQuery2 += " AND DM_CODPC BETWEEN " & DBFunct.CSQL([Global].Conv(bCodiceDa, VariantType.String, ""), ConvSQL.CHAR_CV, False)
                    bCondQuery2 += " AND " & DBFunct.CSQL([Global].Conv(bCodiceA, VariantType.String, ""), ConvSQL.CHAR_CV, False)
                Else
                    ' The group opens with the false condition 0 = 1 so each enabled flag adds an
                    ' OR alternative; with neither flag set the group matches no row.
                    bCondQuery2 += " AND ( 0 = 1 "
                    If bClienti Then
                        Dim bCodGruppo As String
                        ' Only the first two characters of the master account code are used, so
                        ' the range spans that code followed by "zzzzzzz".
                        bCodGruppo = Mid([Global].Conv(Gea.GetGBL_MASTROCLIENTE(), VariantType.String, ""), 1, 2)
                        bCondQuery2 += " OR (DM_CODPC BETWEEN " & DBFunct.CSQL(bCodGruppo, ConvSQL.CHAR_CV, False)
                        bCondQuery2 += " AND " & DBFunct.CSQL(bCodGruppo & "zzzzzzz", ConvSQL.CHAR_CV, False) & ") "
                    End If
                    If bFornitori Then
                        Dim bCodiceGruppoForn As String
                        bCodiceGruppoForn = Mid([Global].Conv(Gea.GetGBL_MASTROFORNITORE(), VariantType.String, ""), 1, 2)
                        bCondQuery2 += " OR (DM_CODPC BETWEEN " & DBFunct.CSQL(bCodiceGruppoForn, ConvSQL.CHAR_CV, False)
                        bCondQuery2 += " AND " & DBFunct.CSQL(bCodiceGruppoForn & "zzzzzzz", ConvSQL.CHAR_CV, False) & ") "
                    End If
                    bCondQuery2 += " )"
                End If

                Dim bSqlJoin As String
                Dim bSqlFrom As String

                bSqlJoin = DBFunct.DBCreaJoin("MC_DMOV", "MC_TMOV", _
                                        "MC_DMOV.DM_NUMERO = MC_TMOV.TM_NUMERO")

                bSqlFrom = "SELECT MC_TMOV.*, MC_DMOV.* FROM " & bSqlJoin & " "

                bSqlFrom += bCondQuery1 & bCondQuery2
                ' Ordering by DM_CODPC first is required: the loop below detects account changes
                ' by comparing consecutive rows.
                bSqlFrom += " ORDER BY DM_CODPC, TM_DATAREG, DM_DATADOC, DM_NUMDOC"

                Dim bRecCodPC As String
                Dim bRecTipoDoc As String

                Dim bSaldoDare As Double
                Dim bSaldoAvere As Double
                Dim ColElenco As Collection


                bRecCodPC = ""
                bRecTipoDoc = ""

                bSaldoDare = 0
                bSaldoAvere = 0

                ColElenco = New Collection
                [Global].ClearCollection(ColElenco)

                Dim RsDetSpese As DBReader

                RsDetSpese = New DBReader(Nothing, Nothing, bSqlFrom, False, Nothing, True)

                Do While RsDetSpese.Read()


                    ' Lets a desktop UI process messages during a long read; skipped in a web
                    ' project.
                    If Not [Global].IsWebProject() Then Application.DoEvents()

                    Dim bCodPC As String
                    Dim bTipoDoc As String
                    Dim bDescrizione As String

                    bCodPC = [Global].Conv(RsDetSpese.FieldValue("DM_CODPC"), VariantType.String, "")
                    bTipoDoc = [Global].Conv(RsDetSpese.FieldValue("DM_TIPODOC"), VariantType.String, "") + [Global].Conv(RsDetSpese.FieldValue("DM_NUMDOC"), VariantType.String, "")

                    bDescrizione = [Global].Conv(RsDetSpese.FieldValue("DM_DESCRI"), VariantType.String, "")

                    ' Removes the "#D#" marker text from the description before it is laid out.
                    bDescrizione = bDescrizione.Replace("#D#", "")

                    ' Control break on account code; the first row only sets the current account
                    ' because bRecCodPC starts empty.
                    If bRecCodPC <> bCodPC Then

                        If bRecCodPC <> "" Then
                            ' An account is printed when all accounts are requested or its summed
                            ' debits and credits differ. An account with Dare 150.00 and Avere
                            ' 150.00 is skipped when SoloPartiteAperte is True.
                            If Not SoloPartiteAperte Or (Not (bSaldoDare = bSaldoAvere)) Then
                                ' bPrimaPartita keeps the first printed account from starting a
                                ' new page; every later one gets a page break in the heading
                                ' routine.
                                Stampa_Partitario_Testata(ActPrinter, bRecCodPC, bPrimaPartita)
                                Stampa_Partitario_CliFor(ActPrinter, ColElenco, bRecCodPC, SoloPartiteAperte)
                                bPrimaPartita = False
                            End If
                            ' The buffer is cleared whether or not the account was printed, so
                            ' lines never carry over to the next account.
                            [Global].ClearCollection(ColElenco)
                        End If

                        bRecCodPC = bCodPC
                        bRecTipoDoc = bTipoDoc

                        bSaldoDare = 0
                        bSaldoAvere = 0

                    End If


                    Dim bNumProtocollo As String

                    bNumProtocollo = ""
                    bNumProtocollo += [Global].Conv(RsDetSpese.FieldValue("TM_TIPOPROT"), VariantType.String, "")
                    bNumProtocollo += [Global].Conv(RsDetSpese.FieldValue("TM_NUMPROT"), VariantType.String, "")
                    ' Protocol text is type + number, plus "-" and the extension only when one is
                    ' present.
                    If [Global].Conv(RsDetSpese.FieldValue("TM_EXTPROT"), VariantType.String, "") <> "" Then bNumProtocollo += "-" & [Global].Conv(RsDetSpese.FieldValue("TM_EXTPROT"), VariantType.String, "")


                    Dim bValoreDare As Double, bValoreAvere As Double
                    ' Amounts are rounded before being summed, so the account totals used in the
                    ' open/closed test are sums of rounded values.
                    bValoreDare = [Global].Arrotonda([Global].Conv(RsDetSpese.FieldValue("DM_IMPDARE"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                    bValoreAvere = [Global].Arrotonda([Global].Conv(RsDetSpese.FieldValue("DM_IMPAVERE"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                    bSaldoDare += bValoreDare
                    bSaldoAvere += bValoreAvere

                    Dim bSaldo As Double


                    bSaldo = [Global].Arrotonda(bSaldoDare - bSaldoAvere, Gea.GBL_ARROTONDAMENTO_EURO, False)
                    If Mid(bCodPC, 1, 4) = Gea.GetGBL_MASTROFORNITORE() Then bSaldo = [Global].Arrotonda(bSaldoAvere - bSaldoDare, Gea.GBL_ARROTONDAMENTO_EURO, False)

                    Dim bNumDoc As String
                    bNumDoc = ""

                    ' The partita reference comes from the DM_*_PARTITA fields when that number is
                    ' positive, otherwise from the row's own document fields when that number is
                    ' positive.
                    If [Global].Conv(RsDetSpese.FieldValue("DM_NUMDOC_PARTITA"), VariantType.Long, "") > 0 Then
                        Dim bNumPartitaDoc As GEA_Numero_Esterno
                        bNumPartitaDoc.Data = [Global].Conv(RsDetSpese.FieldValue("DM_DATADOC_PARTITA"), VariantType.Date, "")
                        bNumPartitaDoc.Serie = [Global].Conv(RsDetSpese.FieldValue("DM_TIPODOC_PARTITA"), VariantType.String, "")
                        bNumPartitaDoc.Numero = [Global].Conv(RsDetSpese.FieldValue("DM_NUMDOC_PARTITA"), VariantType.Long, "")
                        bNumPartitaDoc.Ext = [Global].Conv(RsDetSpese.FieldValue("DM_TIPOEXT_PARTITA"), VariantType.Long, "")
                        bNumDoc = Gea.ConvertiNumDoc2Partita(bNumPartitaDoc)
                    Else
                        If [Global].Conv(RsDetSpese.FieldValue("DM_NUMDOC"), VariantType.Long, "") > 0 Then
                            Dim bNumPartitaDoc As GEA_Numero_Esterno
                            bNumPartitaDoc.Data = [Global].Conv(RsDetSpese.FieldValue("DM_DATADOC"), VariantType.Date, "")
                            bNumPartitaDoc.Serie = [Global].Conv(RsDetSpese.FieldValue("DM_TIPODOC"), VariantType.String, "")
                            bNumPartitaDoc.Numero = [Global].Conv(RsDetSpese.FieldValue("DM_NUMDOC"), VariantType.Long, "")
                            bNumPartitaDoc.Ext = [Global].Conv(RsDetSpese.FieldValue("DM_TIPOEXT"), VariantType.Long, "")
                            bNumDoc = Gea.ConvertiNumDoc2Partita(bNumPartitaDoc)
                        End If
                    End If


                    ' A row with no partita number adds no line, although its amounts were already
                    ' added to the account totals above.
                    If bNumDoc <> "" Then

                        StsSql = ""
                        ' The first 100 columns are a sort key, not printed text. They hold the
                        ' 50-wide partita number, the registration date as year-month-day, two
                        ' spaces and the zero-padded 10-digit movement number, then 30 spaces.
                        ' Ordering the lines as strings therefore groups them by partita and runs
                        ' them by date and movement.
                        StsSql += [Global].ConvSSFixedLength([Global].Conv(bNumDoc, VariantType.String, ""), 50, False)                         ' Num. Doc.
                        StsSql += [Global].ConvD_AAAAMMGG([Global].Conv(RsDetSpese.FieldValue("TM_DATAREG"), VariantType.String, ""), False)    ' Data Reg.
                        StsSql += "  "
                        StsSql += [Global].ConvNSConZero([Global].Conv(RsDetSpese.FieldValue("TM_NUMERO"), VariantType.Long, ""), 10)

                        StsSql += [Global].ConvSSFixedLength("", 30, False)
                        ' Printed part starts at column 101: type+number 11, document date 11,
                        ' movement 8, registration date 11, protocol 15, description 37. These
                        ' widths match the column headings.
                        StsSql += [Global].ConvSSFixedLength([Global].Conv(bTipoDoc, VariantType.String, ""), 10, True) & " "                           ' Tipo Doc.
                        StsSql += [Global].ConvSSFixedLength([Global].Conv(RsDetSpese.FieldValue("DM_DATADOC"), VariantType.String, ""), 11, False)     ' Data Doc.
                        StsSql += [Global].ConvSSFixedLength([Global].Conv(RsDetSpese.FieldValue("TM_NUMERO"), VariantType.String, ""), 7, True) & " "           ' Num. Mov.
                        StsSql += [Global].ConvSSFixedLength([Global].Conv(RsDetSpese.FieldValue("TM_DATAREG"), VariantType.String, ""), 10, False) & " "          ' Data Reg.
                        StsSql += [Global].ConvSSFixedLength(bNumProtocollo.PadLeft(12), 15, False)                                                           ' Num. Protocollo
                        StsSql += [Global].ConvSSFixedLength([Global].Conv(bDescrizione, VariantType.String, ""), 37, False)

                        ' Dare sits at columns 194-206 and Avere at 207-219;
                        ' Stampa_Partitario_CliFor reads the amounts back from exactly these
                        ' positions.
                        StsSql += [Global].ConvNSFormat(bValoreDare, 2, 13, True, True, False, False)                                                                   ' Dare
                        StsSql += [Global].ConvNSFormat(bValoreAvere, 2, 13, True, True, False, False)                                                                  ' Avere
                        ' A 13-blank saldo placeholder ends the line; CliFor drops it and appends
                        ' the running balance instead.
                        StsSql += [Global].ConvSSFixedLength("", 13, False)                                                                          ' Saldo

                        ColElenco.Add(StsSql)

                    End If

                Loop
                RsDetSpese.Close()
                RsDetSpese = Nothing

                ' Flushes the last account, which the in-loop break never reaches. With no rows
                ' and SoloPartiteAperte False it still prints a heading and total for an empty
                ' account code.
                If Not SoloPartiteAperte Or (Not (bSaldoDare = bSaldoAvere)) Then
                    Stampa_Partitario_Testata(ActPrinter, bRecCodPC, bPrimaPartita)
                    Stampa_Partitario_CliFor(ActPrinter, ColElenco, bRecCodPC, SoloPartiteAperte)
                End If

                [Global].ClearCollection(ColElenco)

            Catch ex As Exception
                ' A failure is reported, and execution still falls through to the print call with
                ' whatever rows were already added.
                [Global].ErroreGestito(NomePagina, "Stampa Partitario", ErrInt.NoPrinter, "Errore di impostazione stampa", Nothing)
            End Try


            Call MyBase.Stampa_DbClassEseguiStampa(ActPrinter, False, True, False, True)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Starts a new page unless this is the first account printed. It then prints the account code
    ''' with its description from Conti, a blank line and the column headings.
    ''' </summary>
    Public Sub Stampa_Partitario_Testata(ByVal Printer As Object, ByVal CodPC As String, Optional ByVal PRIMAPAG As Boolean = False)
        Dim StsSql As String


        If Not PRIMAPAG Then
            Printer.AddAfterPage()
        End If

        Dim Cl As Conti
        Cl = New Conti(CodPC, Nothing, False, Nothing, Nothing)

        StsSql = ""

        ' The label is "Fornitore" when the first four characters equal the supplier master code,
        ' and "Cliente" for any other account.
        If Left(CodPC, 4) = Gea.GetGBL_MASTROFORNITORE() Then
            StsSql += "Fornitore : "
        Else
            StsSql += "Cliente : "
        End If
        StsSql += CodPC & " " & Cl.Descr

        Printer.AddRow(StsSql)
        Printer.AddRow("")

        StsSql = ""
        StsSql += [Global].ConvSSFixedLength("  " & [Global].Traduci("Num.Doc.", [Global].GlobalLanguage.GL_ITALIANO, True, True, False), 11, False)
        StsSql += [Global].ConvSSFixedLength([Global].Traduci("Data Doc.", [Global].GlobalLanguage.GL_ITALIANO, True, True, False), 11, False)
        StsSql += [Global].ConvSSFixedLength([Global].Traduci("Num.Mov.", [Global].GlobalLanguage.GL_ITALIANO, True, True, False), 8, False)
        StsSql += [Global].ConvSSFixedLength([Global].Traduci("Data Reg.", [Global].GlobalLanguage.GL_ITALIANO, True, True, False), 11, False)
        StsSql += [Global].ConvSSFixedLength([Global].Traduci("N.Protocollo", [Global].GlobalLanguage.GL_ITALIANO, True, True, False), 15, False)
        StsSql += [Global].ConvSSFixedLength([Global].Traduci("Descrizione", [Global].GlobalLanguage.GL_ITALIANO, True, True, False), 37, False)
        ' The three amount headings are 13 wide; with the preceding widths the Saldo heading
        ' covers columns 120-132.
        StsSql += [Global].ConvSSFixedLength("         Dare", 13, False)
        StsSql += [Global].ConvSSFixedLength("        Avere", 13, False)
        StsSql += [Global].ConvSSFixedLength("        Saldo", 13, False)

        Printer.AddRow(StsSql)

    End Sub

    ''' <summary>
    ''' Prints one account's lines grouped by partita, with a running balance per partita, then a
    ''' total for the whole account. The lines must have the layout built in Stampa_Partitario.
    ''' </summary>
    Public Sub Stampa_Partitario_CliFor(ByVal Printer As Object, ByVal EleRighe As Collection, ByVal CodPC As String, Optional ByVal SoloPartiteAperte As Boolean = True)
        Dim Elemento As String
        Dim bSaldo As Double

        ' Sorting on the hidden key is what brings the lines of one partita together.
        Call [Global].Collection_SortXString(EleRighe)

        bSaldo = 0

        Dim bPartitaRef As String

        bPartitaRef = ""

        Dim ColPartita As Collection
        ColPartita = New Collection
        [Global].ClearCollection(ColPartita)

        Dim bSaldoDare As Double, bSaldoAvere As Double

        bSaldoDare = 0
        bSaldoAvere = 0

        For Each Elemento In EleRighe

            Dim bNumPartita As String
            ' The group key is the first 51 characters: the 50-wide partita number plus the first
            ' character of the registration date.
            bNumPartita = Mid(Elemento, 1, 51)

            If [Global].Conv(bNumPartita, VariantType.String, "") <> [Global].Conv(bPartitaRef, VariantType.String, "") Then
                ' On the first line the group is still empty with both totals zero. It is flushed
                ' only when SoloPartiteAperte is False, which prints just a blank line.
                If Not SoloPartiteAperte Or (Not (bSaldoDare = bSaldoAvere)) Then
                    Stampa_Partitario_Partita(Printer, ColPartita)

                    Printer.AddRow("")
                End If
                bPartitaRef = bNumPartita
                [Global].ClearCollection(ColPartita)
                bSaldoDare = 0
                bSaldoAvere = 0
            End If

            Dim bValoreDare As Double, bValoreAvere As Double
            ' Amounts are parsed back from the fixed-width text rather than passed separately.
            bValoreDare = [Global].Conv(Mid(Elemento, 194, 13), VariantType.Double, "")
            bValoreAvere = [Global].Conv(Mid(Elemento, 207, 13), VariantType.Double, "")

            bSaldoDare += [Global].Conv(bValoreDare, VariantType.Double, "")
            bSaldoAvere += [Global].Conv(bValoreAvere, VariantType.Double, "")

            ' bSaldo runs Dare minus Avere across all partite of the account, printed or not, and
            ' becomes the total.
            bSaldo += bValoreDare - bValoreAvere


            Dim Riga As String
            Dim bSaldoX As Double

            ' Columns 101-219 keep the printed fields through Avere and drop the sort key and the
            ' blank saldo column.
            Riga = Mid(Elemento, 101, 119)

            ' Running balance within the partita: Dare 100.00 then Avere 40.00 shows 100.00 and
            ' then 60.00.
            bSaldoX = bSaldoDare - bSaldoAvere
            Riga += [Global].ConvNSFormat(bSaldoX, 2, 13, True, True, False, False)

            ColPartita.Add(Riga)

        Next


        ' Flushes the last partita, which the key-change test inside the loop never reaches.
        If Not SoloPartiteAperte Or (Not (bSaldoDare = bSaldoAvere)) Then
            Stampa_Partitario_Partita(Printer, ColPartita)
        End If

        ' The total is printed for every account this routine is called for, even when all its
        ' partite were hidden.
        Stampa_Partitario_Coda(Printer, bSaldo)


    End Sub

    ''' <summary>
    ''' Prints the collected lines in collection order, one row each.
    ''' </summary>
    Public Sub Stampa_Partitario_Partita(ByVal Printer As Object, ByVal EleRighe As Collection)
        Dim Elemento As String

        For Each Elemento In EleRighe
            Printer.AddRow(Elemento)
        Next Elemento

    End Sub

    Public Sub Stampa_Partitario_Coda(ByVal Printer As Object, ByVal SaldoTotale As Double)
        Dim StsSql As String

        StsSql = ""
        ' The 112-space indent, plus "Totale " (7 characters), puts the 13-wide amount at columns
        ' 120-132, under the Saldo column. The 20 dashes cover columns 113-132.
        StsSql += [Global].ConvSSFixedLength("", 112, False)
        StsSql += "--------------------"
        Printer.AddRow(StsSql)

        StsSql = ""
        StsSql += [Global].ConvSSFixedLength("", 112, False)
        StsSql += "Totale "
        StsSql += [Global].ConvNSFormat(SaldoTotale, 2, 13, True, True, False, False)
        Printer.AddRow(StsSql)

    End Sub

End Class
