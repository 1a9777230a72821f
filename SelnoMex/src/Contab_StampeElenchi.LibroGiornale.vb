' Prints the general journal for a range of registration dates and, on a final run, stores the
' updated running counters. Stampa_LibroGiornale loads the page, row, debit and credit counters
' from TA_PRCONT when the caller passes -1. It puts the range, the trial flag and the page counter
' into the shared StaLib_ fields, then calls Stampa_LibroGiornale_Testata for each page heading.
' Movement rows are read in registration order, rows with no amount are skipped, and each printed
' row advances the counters. After printing, a final run without errors writes the counters back,
' flags the movement heads as journaled and calls SalvaDataUltimoGiornale to persist a later
' last-journal date.
Imports ClsB_Base, ClsB_Base.DBFunct, ClsB_Base.Global
Imports LormeTo.Gea

Partial Public Class Contab_StampeElenchi
    Inherits ClsB_Base.DBClass

#Region "Libro Giornale"
    ''' <summary>
    ''' Any counter left at -1 is loaded from TA_PRCONT, so a caller can resume from stored totals
    ''' or force its own starting values. Every path returns 0, including an early exit when no
    ''' printer is obtained and a run that hit an error, so the result tells nothing about success.
    ''' </summary>
    Public Function Stampa_LibroGiornale(ByVal DaDataComp As Date, ByVal ADataComp As Date _
                                         , Optional ByVal ProgrRiga As Integer = -1 _
                                         , Optional ByVal ProgrDare As Double = -1 _
                                         , Optional ByVal ProgrAvere As Double = -1 _
                                         , Optional ByVal ProgrPag As Integer = -1 _
                                         , Optional ByVal MaxRigheDaStamparePerPagina As Integer = 90 _
                                         , Optional ByVal StampaProva As Boolean = False _
                                         , Optional ByVal PDF As Boolean = False _
                                         ) As Integer
        ' Holds the DM_DATAREG of the last row that had an amount. It stays Nothing when no such
        ' row is printed, and then no counters are saved at the end.
        Dim DataUltimoPrinc As Date = Nothing
        ' PrecedenteNumerate and PrecedenteProtocolli remember the description text and TM_NUMERO
        ' of the last printed row, so repeated descriptions within one movement can be left blank.
        Dim PrecedenteNumerate As String = ""
        Dim PrecedenteProtocolli As Long = 0
        ' Set only by the outer Catch, and it blocks every save after printing.
        Dim ErroreStampa As Boolean = False

        'se ProgrPag = -1 allora cerca nella tabella TA_PRCONT il prg pagina del libro giornale
        If ProgrPag = -1 Then
            ' Counters are read and saved under the year of DaDataComp, the year of the page
            ' headings, so a range from December into January is counted in full in the old year.
            ProgrPag = Conv(LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GP", Year(DaDataComp), ""), VariantType.String, "")
        End If
        ' The heading routine is called after this assignment. The page counter saved at the end
        ' is read back from this field, not from the local ProgrPag.
        StaLib_ProgrPag = ProgrPag

        'se ProgrRiga = -1 allora cerca nella tabella TA_PRCONT il prg riga del libro giornale
        If ProgrRiga = -1 Then
            ProgrRiga = Conv(LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GR", Year(DaDataComp), ""), VariantType.String, "")
        End If

        If ProgrDare = -1 Then
            ProgrDare = Conv(LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GD", Year(DaDataComp), ""), VariantType.String, "")
        End If
        If ProgrAvere = -1 Then
            ProgrAvere = Conv(LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GA", Year(DaDataComp), ""), VariantType.String, "")
        End If

        ' These StaLib_ fields must be set before the first call to Stampa_LibroGiornale_Testata
        ' below.
        StaLib_DaDataComp = DaDataComp
        StaLib_ADataComp = ADataComp

        StaLib_Prova = StampaProva

        Dim Prt As Object = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Text, PDF, "", True, "ASK", "", False)

        If Prt Is Nothing Then Exit Function

        Prt.PDoc.DocumentName = "Stampa Libro Giornale dal " + Conv(DaDataComp, VariantType.String, "") + " al " + Conv(ADataComp, VariantType.String, "")
        ' A trial run is titled as a draft first-entry book instead of the journal.
        If StaLib_Prova Then Prt.PDoc.DocumentName = "Stampa Brogliaccio di Prima Nota dal " + Conv(DaDataComp, VariantType.String, "") + " al " + Conv(ADataComp, VariantType.String, "")
        ' The same limit drives the page break check in the row loop.
        Prt.MaxRowsPerPage = MaxRigheDaStamparePerPagina
        Prt.SbarraUltimoFoglio = True
        Prt.StampaDataPiePagina = False
        Prt.StampaNPagPiePagina = False

        ' The first heading is printed before the carried-forward row, so that row sits on page
        ' one under the heading.
        Stampa_LibroGiornale_Testata(Prt)

        Try
            Dim line As String = ""
            line &= ConvSSFixedLength("", 7, False)
            line &= ConvSSFixedLength("", 11, False)
            line &= ConvSSFixedLength("RIPORTO PROGRESSIVI", 51, False)
            line &= ConvSSFixedLength("", 10, False)
            line &= ConvSSFixedLength("", 26, False)
            ' The opening row shows the debit and credit totals carried in, in the same two
            ' 13-wide columns as the movement amounts.
            line &= ConvNSFormat(ProgrDare, 2, 13, True, True, False, False)
            line &= ConvNSFormat(ProgrAvere, 2, 13, True, True, False, False)
            Prt.AddRow(line)
            Prt.AddRow("".PadLeft(132, "-"))
            ' The carried-forward row and its separator count as two lines toward the page limit.
            StaLib_RigheStampate = StaLib_RigheStampate + 2

            Dim sWhere As String = ""
            sWhere &= "WHERE 0 = 0 "
            ' Rows are filtered on the detail date DM_DATAREG, with both ends of the range
            ' included by BETWEEN.
            sWhere &= " AND DM_DATAREG BETWEEN " & CSQL(Conv(DaDataComp, VariantType.Date, ""), ConvSQL.Data, False)
            sWhere &= " AND " & CSQL(Conv(ADataComp, VariantType.Date, ""), ConvSQL.Data, False)

            ' Each detail row is joined to its head, its chart-of-accounts entry for PC_DESCR and
            ' the head's causal for TA_DESCRI.
            Dim sJoin As String = DBCreaJoin("MC_DMOV", "MC_TMOV", "MC_DMOV.DM_NUMERO = MC_TMOV.TM_NUMERO")
            sJoin = DBCreaJoin(sJoin, "PC_PIANOCONTI", "MC_DMOV.DM_CODPC = PC_PIANOCONTI.PC_COD")
            sJoin = DBCreaJoin(sJoin, "TA_CAUSCONT", "MC_TMOV.TM_CAUSALE = TA_CAUSCONT.TA_COD")

            Dim SSQL As String = "SELECT * FROM " & sJoin & " "
            SSQL &= sWhere
            ' The order groups rows by date, then protocol, then movement and row. This keeps the
            ' rows of one movement together, which the blanking of repeated descriptions relies
            ' on.
            SSQL &= " ORDER BY TM_DATAREG, TM_TIPOPROT, TM_NUMPROT, DM_NUMERO, DM_PROGR"

            Dim DbRead As New DBReader(Nothing, Nothing, SSQL, False, Nothing, True)
            ' Finally closes the reader even when the loop throws, before control passes to the
            ' outer Catch.
            Try
            While DbRead.Read()
                ' The check runs before every fetched record, including records later skipped for
                ' zero amounts. The comparison is strict, so a new page starts only once the count
                ' goes above the limit.
                If StaLib_RigheStampate > MaxRigheDaStamparePerPagina Then
                    Prt.AddAfterPage()
                    Stampa_LibroGiornale_Testata(Prt)
                End If
                ' Each amount is rounded with GBL_ARROTONDAMENTO_EURO before it is added, so the
                ' totals add up the same values that are printed.
                Dim ImpoDare As Double = Arrotonda(Conv(DbRead.FieldValue("DM_IMPDARE"), VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False)
                Dim ImpoAvere As Double = Arrotonda(Conv(DbRead.FieldValue("DM_IMPAVERE"), VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False)

                ' A row where both debit and credit are zero is not printed and does not advance
                ' the row number or the count of printed lines.
                If ImpoDare <> 0 Or ImpoAvere <> 0 Then
                    DataUltimoPrinc = Conv(DbRead.FieldValue("DM_DATAREG"), VariantType.Date, "")
                    ProgrRiga += 1
                    ProgrDare += ImpoDare
                    ProgrAvere += ImpoAvere

                    Dim TMNUMERO As Long = 0
                    Dim Numerate As String = ""
                    Dim TextDescr As String = ""
                    Dim GruppoRegi As String = ""
                    Dim DescrMovimento As String = ""
                    ' An error while reading fields is swallowed, and the row is built from
                    ' whatever values were set up to that point.
                    Try
                        TMNUMERO = Conv(DbRead.FieldValue("TM_NUMERO"), VariantType.Long, "")
                        TextDescr = Conv(DbRead.FieldValue("TA_DESCRI"), VariantType.String, "")
                        'se è valorizzato il doc allora scrivo la Descr della Tabella TA_CAUSCONT
                        If Conv(DbRead.FieldValue("TM_NUMDOC"), VariantType.Long, "") <> 0 Then
                            ' TextDescr goes through ConvSSFixedLength at width 12 only when a
                            ' document number or a description follows it. Otherwise the causal
                            ' description is passed through whole.
                            TextDescr = ConvSSFixedLength(TextDescr, 12, False)

                            'Tipo Doc
                            GruppoRegi += Conv(DbRead.FieldValue("TM_TIPODOC"), VariantType.String, "")
                            'Num Doc
                            GruppoRegi += Conv(DbRead.FieldValue("TM_NUMDOC"), VariantType.String, "")
                            ' For example, type "FT", number "125" and extension "A" give
                            ' "FT125A", and the date is then appended after a dash.
                            GruppoRegi += Conv(DbRead.FieldValue("TM_EXTDOC"), VariantType.String, "")
                            'Data Doc
                            GruppoRegi = GruppoRegi + "-" + Conv(DbRead.FieldValue("TM_DATADOC"), VariantType.String, "")
                        End If
                        ' These are string comparisons, so causal codes are checked character by
                        ' character against the two bounds.
                        If Conv(DbRead.FieldValue("TM_CAUSALE"), VariantType.String, "") >= GetGBL_PRIMACAUSCONTFATTFOR() And Conv(DbRead.FieldValue("TM_CAUSALE"), VariantType.String, "") <= GetGBL_ULTIMACAUSCONTFATTFOR() Then
                            If Conv(DbRead.FieldValue("TM_NUMPROT"), VariantType.Long, "") <> 0 Then
                                Dim st As String = ""
                                st += Conv(DbRead.FieldValue("TM_TIPOPROT"), VariantType.String, "")
                                st += Conv(DbRead.FieldValue("TM_NUMPROT"), VariantType.String, "")
                                st += Conv(DbRead.FieldValue("TM_EXTPROT"), VariantType.String, "")
                                GruppoRegi &= "(Prot." & st & ")"
                            End If
                        End If
                        ' The row's own description wins over the head's description.
                        If Conv(DbRead.FieldValue("DM_DESCRI"), VariantType.String, "") = "" Then
                            If Conv(DbRead.FieldValue("TM_DESCRI"), VariantType.String, "") = "" Then
                                DescrMovimento = ""
                            Else
                                TextDescr = ConvSSFixedLength(TextDescr, 12, False)
                                DescrMovimento = Conv(DbRead.FieldValue("TM_DESCRI"), VariantType.String, "")
                            End If
                        Else
                            TextDescr = ConvSSFixedLength(TextDescr, 12, False)
                            DescrMovimento = Conv(DbRead.FieldValue("DM_DESCRI"), VariantType.String, "")
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        'Build the Numerate string to show
                        Numerate = TextDescr & " " & GruppoRegi & " " & DescrMovimento

                        'if the actuals Numerate is equal to the precedent so I don't need to duplicate the Numerate string
                        If PrecedenteNumerate = Numerate And PrecedenteProtocolli = TMNUMERO Then
                            Numerate = ""
                        Else
                            PrecedenteNumerate = Numerate
                            PrecedenteProtocolli = TMNUMERO
                        End If
                    Catch ex As Exception
                    End Try

                    Try
                        line = ""
                        ' A 6-wide row number plus a space fills the 7-wide first column used by
                        ' the opening and closing rows.
                        line &= ConvNSFormat(ProgrRiga, 0, 6, True, True, False, False) & " " 'si inizia con una posizione libera
                        line &= ConvSSFixedLength(Conv(DbRead.FieldValue("TM_DATAREG"), VariantType.String, ""), 11, False)
                        line &= ConvSSFixedLength(Numerate, 51, False)
                        line &= ConvSSFixedLength(Conv(DbRead.FieldValue("DM_CODPC"), VariantType.String, ""), 10, False)
                        line &= ConvSSFixedLength(Conv(DbRead.FieldValue("PC_DESCR"), VariantType.String, ""), 26, False)
                        line &= ConvNSFormat(ImpoDare, 2, 13, True, True, False, False)
                        line &= ConvNSFormat(ImpoAvere, 2, 13, True, True, False, False)
                    Catch ex As Exception
                    End Try
                    ' If building the line fails, the previous content of line is added again.
                    Prt.AddRow(line)
                    StaLib_RigheStampate = StaLib_RigheStampate + 1
                End If
            End While
            Finally
                DbRead.Close()
            End Try
            DbRead = Nothing

            ' The closing row shows the totals carried in plus every printed amount.
            Prt.AddRow("".PadLeft(132, "-"))

            line = ""
            line &= ConvSSFixedLength("", 7, False)
            line &= ConvSSFixedLength("", 11, False)
            line &= ConvSSFixedLength("TOTALE PROGRESSIVI", 51, False)
            line &= ConvSSFixedLength("", 10, False)
            line &= ConvSSFixedLength("", 26, False)
            line &= ConvNSFormat(ProgrDare, 2, 13, True, True, False, False)
            line &= ConvNSFormat(ProgrAvere, 2, 13, True, True, False, False)
            Prt.AddRow(line)

        Catch ex As Exception
            ' After this error the partial document is still printed. In a final run, nothing
            ' is saved.
            ErroreStampa = True
            ErroreGestito(NomePagina, "Stampa Libro Giornale", ErrInt.NoPrinter, "Errore di impostazione stampa", Nothing)
        End Try

        'qua si esegue la stampa realmente
        Stampa_DbClassEseguiStampa(Prt, PDF, True, False, True)

        ' Counters are saved only on a final run with no error and at least one printed row.
        If Not StaLib_Prova AndAlso Not ErroreStampa Then
            If DataUltimoPrinc <> Nothing Then
                'salvo gli ultimi progressivi solo se siamo fuori dalla prova stampa
                ProgrDare = Arrotonda(ProgrDare, GBL_ARROTONDAMENTO_EURO, False)
                ProgrAvere = Arrotonda(ProgrAvere, GBL_ARROTONDAMENTO_EURO, False)
                ' The last journal date is stored under year 0, while the other counters are keyed
                ' by the year of DaDataComp.
                LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GG", 0, Conv(DataUltimoPrinc, VariantType.String, ""))
                LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GP", Year(DaDataComp), Conv(StaLib_ProgrPag, VariantType.String, ""))
                LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GR", Year(DaDataComp), Conv(ProgrRiga, VariantType.String, ""))
                LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GD", Year(DaDataComp), Conv(ProgrDare, VariantType.String, ""))
                LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GA", Year(DaDataComp), Conv(ProgrAvere, VariantType.String, ""))

                ' Heads are flagged by their own TM_DATAREG over the whole range. This includes
                ' heads whose rows were all zero and were not printed.
                Dim SQL As String = "UPDATE MC_TMOV SET TM_GIORNALE = " & CSQL(True, ConvSQL.NumberNoQuote, False)
                SQL &= " WHERE TM_DATAREG BETWEEN " & CSQL(Conv(DaDataComp, VariantType.Date, ""), ConvSQL.Data, False)
                SQL &= " AND " & CSQL(Conv(ADataComp, VariantType.Date, ""), ConvSQL.Data, False)

                ExecuteSQL(SQL, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", True, False)

                ' The global last-journal date only moves forward. Reprinting an earlier range
                ' does not move it back.
                If Conv(DataUltimoPrinc, VariantType.Date, "") > GetGBL_CONTAB_ULTDATA_GIORNALE() Then
                    GBL_CONTAB_ULTDATA_GIORNALE = Conv(DataUltimoPrinc, VariantType.Date, "")
                    SalvaDataUltimoGiornale()
                End If
            End If

        End If

        Return 0
    End Function

    ''' <summary>
    ''' Stores the current GBL_CONTAB_ULTDATA_GIORNALE under its own name. In a web project it also
    ''' goes into the session, and then it is always persisted with InsertTACONFIG.
    ''' </summary>
    Private Sub SalvaDataUltimoGiornale()
        Dim NomeVar As String = "GBL_CONTAB_ULTDATA_GIORNALE"

        If ClsB_Base.Global.IsWebProject Then
            System.Web.HttpContext.Current.Session(NomeVar) = GBL_CONTAB_ULTDATA_GIORNALE
        End If

        InsertTACONFIG(NomeVar, GBL_CONTAB_ULTDATA_GIORNALE)
    End Sub

#End Region

End Class
