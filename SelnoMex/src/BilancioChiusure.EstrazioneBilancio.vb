' Rebuilds the MC_BILANCIO balance table from the detailed postings in MC_DMOV, then hands off to
' EstraiBilancioCEE for the CEE statement. The table is emptied and filled with per-account debit
' and credit totals for the date range. When accounts with per-posting DALRIVIK allocations exist
' and SaltaRipartizionePerAnno is False, a second pass covers chart accounts still lacking a row.
' Each account can be rescaled for one DALRIVIK, checked for a CEE destination, folded into a
' group code and added to its row. Collected messages decide whether the CEE step runs, failed
' accounts raise Chiusura_REGSALTATE, and TA_PRCONT is written on either outcome.
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports LormeTo

Partial Public Class BilancioChiusure
    Inherits ClsB_Base.DBClass


#Region " Public Methods "


#Region " Globale "


    ''' <summary>
    ''' Rebuilds MC_BILANCIO from MC_DMOV and then generates the CEE statement. It returns 0 when
    ''' the run completes and 213 when an unexpected error, one in the CEE statement included,
    ''' reaches the outer Catch.
    ''' Chiusura_REGSALTATE counts accounts that could not be calculated or written, and it can be
    ''' above 0 even when the return value is 0.
    ''' </summary>
    Public Function EstrazioneBilancio(ByVal CODPC_IN As String, ByVal CODPC_FI As String,
                                            ByVal DATA_IN As Date, ByVal DATA_FI As Date,
                                            Optional ByVal DALRIVIK As String = "", Optional ByVal RAGGRCONTI As String = "",
                                            Optional ByVal SALTAAPERTURA As Boolean = False, Optional ByVal SALTACHIUSURA As Boolean = False,
                                            Optional ByVal SaltaRipartizionePerAnno As Boolean = True, Optional ByVal MovAnnoPrecXPatrimoniali As Boolean = False,
                                            Optional ByVal RipartizioneSuCDCxTuttiConti As Boolean = False, Optional ByVal ProgressBar As Object = Nothing) As Integer
        ' ------------------------------------------
        ' Estrae in BILANCIO da MOVIMENTI DETTAGLIO 
        ' partendo dalla Voce DESTINAZIONE
        ' ------------------------------------------
        Chiusura_REGSALTATE = 0

        ' Any exception not caught by an inner Try reaches the final Catch, which makes the
        ' function return 213. Per-account errors are caught lower down, so one bad account does
        ' not stop the run.
        Try

            Call ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, 0)


            ' controllo.
            ' Continua = False se si è verificato qualche errore
            Dim Continua As Boolean
            ' Continua is lowered only by the parameter checks below. Later CEE problems add to
            ' Msg but leave it True, so every account is still checked and all messages are
            ' gathered for the one report at the end.
            Continua = True

            Dim Msg As String
            Msg = ""
            Dim MsgCEE As String
            MsgCEE = ""

            ' Only the full default account range and an empty DALRIVIK are accepted. Any other value
            ' adds a message, which disables the CEE link checks and blocks CEE generation.
            ' MC_BILANCIO is still rebuilt with the values given.
            If Conv(CODPC_IN, VariantType.String) <> "" Then _
               Msg = Msg & Traduci("- Il Conto Iniziale non deve essere impostato") & vbCrLf
            If CODPC_FI <> "zzzzzzzzz" Then _
               Msg = Msg & Traduci("- Il Conto Finale non deve essere impostato") & vbCrLf
            If Conv(DALRIVIK, VariantType.String) <> "" Then _
               Msg = Msg & Traduci("- Il Centro Di Costo non deve essere impostato") & vbCrLf

            If Msg <> "" Then
                Continua = False
            End If

            ' inizializza array raggruppamento
            Dim NR_RGP As Integer
            ' Each grouping entry is nine characters long. Assigning the Double quotient to an
            ' Integer rounds it: length 18 gives 2 entries and 13 gives 1, while 14 rounds to 2,
            ' so the second slot holds characters 10 to 14. The array has NR_RGP + 1 slots; slot 0
            ' stays unused.
            NR_RGP = Len(RAGGRCONTI) / 9
            Dim RAGGRCONTI_ARR(NR_RGP) As String

            Dim i As Integer
            For i = 1 To NR_RGP
                RAGGRCONTI_ARR(i) = Conv(Mid(RAGGRCONTI, i * 9 - 8, 9), VariantType.String)
            Next

            Dim RipartUnici As Single
            Dim Rip As Integer
            RipartUnici = 1
            Rip = 0

            ' AN_DALRIVIK is counted only when a DALRIVIK is requested, because the resulting
            ' factor is used only in that case.
            If DALRIVIK <> "" Then
                Try
                    Dim Rip_dbDALRIVIK As New ClsB_Base.DBReader(Nothing, Nothing, "SELECT COUNT(*) AS TOTROWS FROM AN_DALRIVIK")
                    If Rip_dbDALRIVIK.Read Then
                        Rip = Conv(Rip_dbDALRIVIK.FieldValue("TOTROWS"), VariantType.String)
                    End If
                    Rip_dbDALRIVIK.Close()
                    Rip_dbDALRIVIK = Nothing
                Catch ex As Exception

                End Try

                If Rip > 0 Then
                    ' Even spread over all cost centres: 4 rows in AN_DALRIVIK give 0.25 each. A failed
                    ' or empty count leaves Rip at 0 and the factor at 1.
                    RipartUnici = 1 / Rip
                End If
            End If

            ' With the default False, an account that has no PC_CONTIXCDC row at all is multiplied
            ' by 0 further down and so drops out of a DALRIVIK balance. True lets such accounts
            ' carry the even share.
            If RipartizioneSuCDCxTuttiConti = False Then
                ' Se il bilancio deve essere ripartito su centri di costo 
                ' impostiamo l'importo sui conti CON CONTI ASSOCIATI ai SS al 100%,
                ' altrimenti prendiamo la percentuale specifica del conto (o 0% se non associato)
                RipartUnici = 0
            End If


            Dim strSQL As String

            ' Svuota il Bilancio 
            strSQL = "DELETE FROM MC_BILANCIO"
            Dim EsitoDelete As Integer
            ' The write step below adds to any row already present for a code, and pass 2 selects
            ' accounts by the absence of a row. Leftover rows from an earlier run would therefore
            ' be summed in and would hide accounts from pass 2. The result of the delete is not
            ' checked.
            EsitoDelete = ClsB_Base.DBFunct.ExecuteSQL(strSQL)


            ' estrai Bilancio
            strSQL = "SELECT DM_CODPC, PC_DESCR, PC_CODCEE_D, PC_CODCEE_A, SUM(DM_IMPDARE) AS IMPDARE, SUM(DM_IMPAVERE) AS IMPAVERE FROM MC_DMOV"
            ' The INNER JOIN keeps only postings whose account exists in PC_PIANOCONTI and brings
            ' in both CEE codes, one for a debit balance and one for a credit balance. Grouping
            ' and ordering by account give one row per account in code order, which the cached
            ' Conti lookups and the MsgCEE check rely on.
            strSQL = strSQL & " INNER JOIN PC_PIANOCONTI ON MC_DMOV.DM_CODPC = PC_PIANOCONTI.PC_COD "
            ' 0 = 0 lets every filter after it start with AND.
            strSQL = strSQL & " WHERE 0 = 0"

            ' Date
            Dim strDataIN As String
            Dim strDataFI As String
            strDataIN = CSQL(DATA_IN, ClsB_Base.ConvSQL.DateNoTime)
            strDataFI = CSQL(DATA_FI, ClsB_Base.ConvSQL.DateNoTime)
            ' Between includes both bounds, so postings dated on DATA_IN and on DATA_FI are both
            ' counted.
            strSQL = strSQL & " AND (DM_DATACOMP Between " & strDataIN & " And " & strDataFI & ") "

            ' codice Conto
            Dim strCODICEIN As String
            Dim strCODICEFI As String
            strCODICEIN = CSQL(CODPC_IN, ClsB_Base.ConvSQL.CHAR_CV)
            strCODICEFI = CSQL(CODPC_FI, ClsB_Base.ConvSQL.CHAR_CV)
            ' strCODICEIN and strCODICEFI are kept for the pass 2 query, which filters the chart
            ' of accounts by the same range.
            strSQL = strSQL & " AND (DM_CODPC Between " & strCODICEIN & " And " & strCODICEFI & ") "

            ' SaltaCausaleDiApertura
            If SALTAAPERTURA Then
                ' The per-posting query further down repeats these causale filters, so the
                ' adjustment loop leaves out the same postings the grouped totals did.
                strSQL = strSQL & " AND DM_CAUSALE <> " & CSQL(Gea.GetGBL_CAUSCONT_APERTURA(), ClsB_Base.ConvSQL.CHAR_CV)
            End If

            ' SaltaCausaleDiChiusura
            If SALTACHIUSURA Then
                strSQL = strSQL & " AND DM_CAUSALE <> " & CSQL(Gea.GetGBL_CAUSCONT_CHIUSURA(), ClsB_Base.ConvSQL.CHAR_CV)
            End If

            strSQL = strSQL & " GROUP BY DM_CODPC, PC_DESCR, PC_CODCEE_D, PC_CODCEE_A"
            strSQL = strSQL & " ORDER BY DM_CODPC, PC_DESCR, PC_CODCEE_D, PC_CODCEE_A"


            Dim NrTotalItem As Integer
            ' NrTotalItem scales the progress bar, and 100 is used if counting PC_PIANOCONTI
            ' fails. It counts every chart account, not only those with postings, so pass 1 can
            ' finish below its 30 share.
            NrTotalItem = 100

            Try
                Dim Item_dbDALRIVIK As New ClsB_Base.DBReader(Nothing, Nothing, "SELECT COUNT(*) AS TOTROWS FROM PC_PIANOCONTI")
                If Item_dbDALRIVIK.Read Then
                    NrTotalItem = Conv(Item_dbDALRIVIK.FieldValue("TOTROWS"), VariantType.String)
                End If
                Item_dbDALRIVIK.Close()
                Item_dbDALRIVIK = Nothing
            Catch ex As Exception

            End Try

            ' **************************************************************
            ' FILTRO CON CENTRI DI COSTO IMPOSTATI
            ' **************************************************************
            Dim ListaConti_DALRIVIK As New Collection
            Call ClsB_Base.Global.ClearCollection(ListaConti_DALRIVIK)
            Dim strSQL_DALRIVIK As String
            ' Lists each account, once thanks to GROUP BY, that has at least one posting with a
            ' DM_DALRIVIK_IMPO value. No date or account range is applied, so an account qualifies
            ' even when its allocated postings fall outside DATA_IN to DATA_FI.
            strSQL_DALRIVIK = "SELECT DM_CODPC FROM MC_DMOV WHERE DM_DALRIVIK_IMPO <> " & ClsB_Base.DBFunct.CSQL("", ClsB_Base.ConvSQL.CHAR_CV)
            strSQL_DALRIVIK = strSQL_DALRIVIK & " GROUP BY DM_CODPC"
            Try
                Dim CntItem_DALRIVIK As Integer
                CntItem_DALRIVIK = 0
                Dim strError As String
                ' The reader is opened only when this call reports rows in CntItem_DALRIVIK. An
                ' error here is swallowed, and if it comes before any account is added the run
                ' falls back to one pass without per-posting adjustments.
                strError = ClsB_Base.DBFunct.ExecuteSQL(strSQL_DALRIVIK, Nothing, "", Nothing, True, False, CntItem_DALRIVIK)
                If CntItem_DALRIVIK > 0 Then
                    Dim rd_DALRIVIK As New ClsB_Base.DBReader(Nothing, Nothing, strSQL_DALRIVIK)
                    Do While rd_DALRIVIK.Read
                        ' salva il conto
                        ListaConti_DALRIVIK.Add("SI", ClsB_Base.Global.Conv(rd_DALRIVIK.FieldValue("DM_CODPC"), VariantType.String))
                    Loop
                    rd_DALRIVIK.Close()
                    rd_DALRIVIK = Nothing
                End If
            Catch ex As Exception

            End Try

            Dim NrPass As Integer
            Dim iPass As Integer
            ' Two passes run only when allocated accounts exist and SaltaRipartizionePerAnno is
            ' False. With the default True the list is also cleared, so ContoImpostatoDALRIVIK
            ' stays False for every account and pass 1 makes no per-posting adjustment either.
            NrPass = 2
            If ListaConti_DALRIVIK.Count = 0 Then
                NrPass = 1
            End If

            If SaltaRipartizionePerAnno = True Then
                Call ClsB_Base.Global.ClearCollection(ListaConti_DALRIVIK)
                NrPass = 1
            End If

            For iPass = 1 To NrPass

                ' cProPre and cAltro hold the last Conti built for a four- and a two-character
                ' prefix. Because rows come in code order, consecutive accounts with the same
                ' prefix reuse one object. Both are reset at the start of each pass.
                Dim cProPre As LormeTo.Conti = Nothing
                Dim cAltro As LormeTo.Conti = Nothing


                If iPass = 2 Then
                    ' Trova tutti i conti della collection
                    strSQL = ""

                    ' Pass 2 lists chart accounts in the range that have no MC_BILANCIO row yet,
                    ' with zero totals. Only accounts in ListaConti_DALRIVIK are processed, so their
                    ' amounts come entirely from the per-posting adjustments, where the causale
                    ' filters and the dates of the spread lines are applied.
                    strSQL = strSQL & "SELECT PC_PIANOCONTI.PC_COD AS DM_CODPC, PC_DESCR, PC_CODCEE_D, PC_CODCEE_A, 0 AS IMPDARE, 0 AS IMPAVERE "
                    ' The LEFT JOIN with IS NULL depends on pass 1 having written MC_BILANCIO. It
                    ' picks accounts without a posting in range, accounts whose pass 1 totals
                    ' rounded to zero, and accounts written under a four-character group code,
                    ' since those have no row under their own code.
                    strSQL = strSQL & "FROM PC_PIANOCONTI LEFT JOIN MC_BILANCIO ON PC_PIANOCONTI.PC_COD = MC_BILANCIO.BI_CODPC "
                    strSQL = strSQL & "WHERE MC_BILANCIO.BI_CODPC IS NULL "

                    strSQL = strSQL & " AND (PC_PIANOCONTI.PC_COD Between " & strCODICEIN & " And " & strCODICEFI & ") "
                End If
                
                Dim dbBI As New ClsB_Base.DBReader
                ' strSQL is the grouped query in pass 1 and the chart query in pass 2. Both expose
                ' the same column names, so the loop reads them the same way.
                dbBI.Open("", Nothing, strSQL)

                Dim progrCount As Integer
                progrCount = 0
                Do While dbBI.Read
                    ' Lets a desktop UI repaint and handle input between accounts. This is skipped
                    ' in a web project.
                    If Not ClsB_Base.Global.IsWebProject Then System.Windows.Forms.Application.DoEvents()

                    Dim CodPianoDeiConti As String
                    Dim CODCEE_D As String
                    Dim CODCEE_A As String
                    CodPianoDeiConti = Conv(dbBI.FieldValue("DM_CODPC"), VariantType.String)
                    CODCEE_D = Conv(dbBI.FieldValue("PC_CODCEE_D"), VariantType.String)
                    CODCEE_A = Conv(dbBI.FieldValue("PC_CODCEE_A"), VariantType.String)

                    Dim ContoImpostatoDALRIVIK As Boolean
                    ContoImpostatoDALRIVIK = False
                    Try
                        ' Item raises an error for a key not in the collection, and the empty
                        ' Catch turns that into False. When the list has been cleared, every
                        ' lookup takes this path.
                        If ListaConti_DALRIVIK.Item(CodPianoDeiConti) <> "" Then
                            ContoImpostatoDALRIVIK = True
                        End If
                    Catch ex As Exception

                    End Try

                    ' non interessano i conti non impostati con il DALRIVIK
                    If iPass = 2 Then
                        ' Blanking the code makes the If below skip the account, while the
                        ' progress update at the end of the loop still runs.
                        If ContoImpostatoDALRIVIK = False Then CodPianoDeiConti = ""
                    End If

                    If Conv(CodPianoDeiConti, VariantType.String) <> "" Then
                        Try
                            Dim DARE As Double
                            Dim AVERE As Double
                            DARE = ClsB_Base.Global.Conv(dbBI.FieldValue("IMPDARE"), VariantType.Double, "")
                            AVERE = ClsB_Base.Global.Conv(dbBI.FieldValue("IMPAVERE"), VariantType.Double, "")


                            ' scala da importo DARE e AVERE
                            ' gli importi delle Partite Aperte e Chiuse vengono 
                            ' prese in considerazione solo se rientrano nell'intervallo richiesto.
                            Dim DARE_APECH As Double
                            Dim AVERE_APECH As Double
                            Dim APECH_STR As String
                            DARE_APECH = DARE
                            AVERE_APECH = AVERE
                            APECH_STR = ""

                            If ContoImpostatoDALRIVIK = True Then
                                ' This query has no date filter, so every allocated posting of the
                                ' account is read. The date test below decides which ones are
                                ' subtracted from the totals.
                                APECH_STR = "SELECT DM_IMPDARE, DM_IMPAVERE, DM_DATACOMP, DM_DALRIVIK_IMPO FROM MC_DMOV"
                                APECH_STR = APECH_STR & " WHERE DM_CODPC = " & ClsB_Base.DBFunct.CSQL(CodPianoDeiConti, ClsB_Base.ConvSQL.CHAR_CV)
                                APECH_STR = APECH_STR & " AND DM_DALRIVIK_IMPO <> " & ClsB_Base.DBFunct.CSQL("", ClsB_Base.ConvSQL.CHAR_CV)
                                APECH_STR = APECH_STR & " AND (DM_CODPC = " & ClsB_Base.DBFunct.CSQL(CodPianoDeiConti, ClsB_Base.ConvSQL.CHAR_CV) & ") "
                                ' SaltaCausaleDiApertura
                                If SALTAAPERTURA Then
                                    APECH_STR = APECH_STR & " AND DM_CAUSALE <> " & CSQL(Gea.GetGBL_CAUSCONT_APERTURA(), ClsB_Base.ConvSQL.CHAR_CV)
                                End If
                                ' SaltaCausaleDiChiusura
                                If SALTACHIUSURA Then
                                    APECH_STR = APECH_STR & " AND DM_CAUSALE <> " & CSQL(Gea.GetGBL_CAUSCONT_CHIUSURA(), ClsB_Base.ConvSQL.CHAR_CV)
                                End If

                                Dim dbAPECH_STR As New ClsB_Base.DBReader
                                dbAPECH_STR.Open("", Nothing, APECH_STR)
                                Do While dbAPECH_STR.Read
                                    Dim DARE_SINGLE As Double
                                    Dim AVERE_SINGLE As Double
                                    DARE_SINGLE = ClsB_Base.Global.Conv(dbAPECH_STR.FieldValue("DM_IMPDARE"), VariantType.Double, "")
                                    AVERE_SINGLE = ClsB_Base.Global.Conv(dbAPECH_STR.FieldValue("DM_IMPAVERE"), VariantType.Double, "")

                                    ' Both bounds are inclusive, matching the Between of the
                                    ' totals query. So the postings subtracted here are those the
                                    ' grouped totals included.
                                    If ClsB_Base.Global.Conv(dbAPECH_STR.FieldValue("DM_DATACOMP"), VariantType.Date) >= ClsB_Base.Global.Conv(DATA_IN, VariantType.Date) And _
                                       ClsB_Base.Global.Conv(dbAPECH_STR.FieldValue("DM_DATACOMP"), VariantType.Date) <= ClsB_Base.Global.Conv(DATA_FI, VariantType.Date) _
                                        Then

                                        DARE = DARE - DARE_SINGLE
                                        AVERE = AVERE - AVERE_SINGLE

                                    End If


                                    Dim IMPSTR As String
                                    Dim ImportoMovSTR As Double
                                    IMPSTR = "D"
                                    ' Each posting is reduced to one net side. It is a debit when
                                    ' DM_IMPDARE is at least DM_IMPAVERE, and equal amounts give
                                    ' "D" with 0. Otherwise it is a credit for the positive
                                    ' difference, so debit 20 and credit 50 give "A" and 30.
                                    ImportoMovSTR = DARE_SINGLE - AVERE_SINGLE
                                    If DARE_SINGLE < AVERE_SINGLE Then
                                        IMPSTR = "A"
                                        ImportoMovSTR = AVERE_SINGLE - DARE_SINGLE
                                    End If


                                    ' Controllo il Conto DALRIVIK associato al conto
                                    ' ricevendo in ritorno le verifiche
                                    ' restituisce in ritorno il valore corretto
                                    Dim DARE_STORNO_SUBTOT As Double
                                    ' Each cost-centre posting is first taken out of the totals at
                                    ' face value and then put back as the amount
                                    ' CalcolaImportoMovContxDALRIVIK returns for its net side. Example:
                                    ' debit 100 and credit 30 removes 100 from DARE and 30 from
                                    ' AVERE, then adds the helper's value for "D", 70 to DARE
                                    ' only. The amount is put back even when the date test above
                                    ' fails.
                                    DARE_STORNO_SUBTOT = Gea.CalcolaImportoMovContxDALRIVIK(IMPSTR, ImportoMovSTR, ClsB_Base.Global.Conv(dbAPECH_STR.FieldValue("DM_DALRIVIK_IMPO"), VariantType.String), DATA_IN, DATA_FI, "", 1)

                                    If IMPSTR = "D" Then
                                        DARE = DARE + DARE_STORNO_SUBTOT
                                    Else
                                        AVERE = AVERE + DARE_STORNO_SUBTOT
                                    End If

                                Loop

                                dbAPECH_STR.Close()
                                dbAPECH_STR = Nothing
                            End If

                            ' PERCENTUALE SU CENTRO DI COSTO
                            ' se richiesto l'estrazione di un bilancio passando uno specifico DALRIVIK 
                            ' -> recupero la percentuale associata al conto
                            ' e se è associata a quel conto la percentuale aumenta o diminuisce

                            If DALRIVIK <> "" Then

                                Dim RipartUnici_Conto As Single
                                ' Starts from the run-wide factor. That factor is 0 when
                                ' RipartizioneSuCDCxTuttiConti is False, and otherwise 1/Rip, or 1
                                ' when AN_DALRIVIK gave no count.
                                RipartUnici_Conto = RipartUnici

                                Dim strSQL_PERC As String
                                strSQL_PERC = "SELECT * FROM PC_CONTIXCDC WHERE PC_COD = " & ClsB_Base.DBFunct.CSQL(CodPianoDeiConti, ClsB_Base.ConvSQL.CHAR_CV)
                                Dim dbDALRIVIK As New ClsB_Base.DBReader(Nothing, Nothing, strSQL_PERC)
                                ' Any PC_CONTIXCDC row for the account, for whatever DALRIVIK,
                                ' means the account has its own split, so the run-wide factor no
                                ' longer applies. The share starts from 0, and only a row for the
                                ' requested DALRIVIK raises it.
                                If dbDALRIVIK.Read Then
                                    ' il Conto è associato ad almeno UN Centro di Costo
                                    RipartUnici_Conto = 0


                                    ' verifico se il Conto è associato al DALRIVIK passato
                                    strSQL_PERC = "SELECT * FROM PC_CONTIXCDC WHERE PC_COD = " & ClsB_Base.DBFunct.CSQL(CodPianoDeiConti, ClsB_Base.ConvSQL.CHAR_CV) & " AND PC_CDL = " & ClsB_Base.DBFunct.CSQL(DALRIVIK, ClsB_Base.ConvSQL.CHAR_CV)
                                    dbDALRIVIK = New ClsB_Base.DBReader(Nothing, Nothing, strSQL_PERC)
                                    If dbDALRIVIK.Read Then
                                        ' The account's own share for DALRIVIK: PC_PERC 40 gives 0.4.
                                        ' An account linked only to other cost centres stays at 0
                                        ' and drops out. An account with no links keeps
                                        ' RipartUnici.
                                        RipartUnici_Conto = ClsB_Base.Global.Conv(dbDALRIVIK.FieldValue("PC_PERC") / 100, VariantType.Single)
                                    End If
                                End If
                                dbDALRIVIK.Close()
                                dbDALRIVIK = Nothing

                                ' Example: DARE 1000 and AVERE 250 with PC_PERC 40 give 400 and
                                ' 100, rounded with GBL_ARROTONDAMENTO_EURO. With a factor of 0
                                ' the account ends at zero unless the loop below adds DALRIVIK
                                ' amounts back.
                                DARE = ClsB_Base.Global.Arrotonda(DARE * RipartUnici_Conto, Gea.GBL_ARROTONDAMENTO_EURO)
                                AVERE = ClsB_Base.Global.Arrotonda(AVERE * RipartUnici_Conto, Gea.GBL_ARROTONDAMENTO_EURO)


                                If ContoImpostatoDALRIVIK = True Then

                                    Dim dbAPECH_STR_IDMOV As New ClsB_Base.DBReader
                                    ' APECH_STR was built above under the same ContoImpostatoDALRIVIK
                                    ' condition, so it is always set when this runs.
                                    dbAPECH_STR_IDMOV.Open("", Nothing, APECH_STR)
                                    Do While dbAPECH_STR_IDMOV.Read
                                        Dim DARE_SINGLE As Double
                                        Dim AVERE_SINGLE As Double
                                        DARE_SINGLE = ClsB_Base.Global.Conv(dbAPECH_STR_IDMOV.FieldValue("DM_IMPDARE"), VariantType.Double, "")
                                        AVERE_SINGLE = ClsB_Base.Global.Conv(dbAPECH_STR_IDMOV.FieldValue("DM_IMPAVERE"), VariantType.Double, "")

                                        Dim IMPSTR As String
                                        Dim ImportoMovSTR As Double
                                        IMPSTR = "D"
                                        ImportoMovSTR = DARE_SINGLE - AVERE_SINGLE
                                        If DARE_SINGLE < AVERE_SINGLE Then
                                            IMPSTR = "A"
                                            ImportoMovSTR = AVERE_SINGLE - DARE_SINGLE
                                        End If

                                        ' Ripartizione del valore immutato sul totale del bilancio
                                        Dim IMPORTO_X_CODICE As Double
                                        ' The generic value is computed as in the first loop, with
                                        ' no DALRIVIK and a factor of 1. It therefore matches what
                                        ' that loop put back into the total before the account was
                                        ' scaled.
                                        IMPORTO_X_CODICE = Gea.CalcolaImportoMovContxDALRIVIK(IMPSTR, ImportoMovSTR, ClsB_Base.Global.Conv(dbAPECH_STR_IDMOV.FieldValue("DM_DALRIVIK_IMPO"), VariantType.String), DATA_IN, DATA_FI, "", 1)

                                        ' Ripartizione del valore sul DALRIVIK indicato
                                        Dim IMPORTO_X_CODICE_DALRIVIK As Double
                                        ' This call passes the requested DALRIVIK and the account
                                        ' factor. Example: with factor 0.4 and a generic value of
                                        ' 100 for a debit posting, 40 comes off DARE and whatever
                                        ' this call returns is added instead.
                                        IMPORTO_X_CODICE_DALRIVIK = Gea.CalcolaImportoMovContxDALRIVIK(IMPSTR, ImportoMovSTR, ClsB_Base.Global.Conv(dbAPECH_STR_IDMOV.FieldValue("DM_DALRIVIK_IMPO"), VariantType.String), DATA_IN, DATA_FI, DALRIVIK, RipartUnici_Conto)

                                        If IMPSTR = "D" Then
                                            ' Replaces each posting's generic amount, scaled by
                                            ' the account factor, with the amount the helper
                                            ' returns for DALRIVIK. This way cost-centre postings
                                            ' follow their own split instead of the account
                                            ' percentage.
                                            DARE = DARE - IMPORTO_X_CODICE * RipartUnici_Conto
                                            DARE = DARE + IMPORTO_X_CODICE_DALRIVIK
                                        Else
                                            AVERE = AVERE - IMPORTO_X_CODICE * RipartUnici_Conto
                                            AVERE = AVERE + IMPORTO_X_CODICE_DALRIVIK
                                        End If
                                    Loop

                                    dbAPECH_STR_IDMOV.Close()
                                    dbAPECH_STR_IDMOV = Nothing

                                End If

                            End If


                            ' The posting loop adds and subtracts unrounded helper values, so the
                            ' totals are rounded again. When no DALRIVIK is passed, this is the
                            ' only rounding they get. An account whose rounded totals are both 0
                            ' gets no MC_BILANCIO row.
                            DARE = ClsB_Base.Global.Arrotonda(DARE, Gea.GBL_ARROTONDAMENTO_EURO)
                            AVERE = ClsB_Base.Global.Arrotonda(AVERE, Gea.GBL_ARROTONDAMENTO_EURO)

                            ' Solo se almeno uno dei due importi è diverso da 0 si procede
                            If DARE <> 0 Or AVERE <> 0 Then

                                ' determina la destinazione avanzo/disavanzo
                                Dim DestinazioneConto As String
                                DestinazioneConto = ""
                                ' A debit balance takes the debit CEE code, and anything else,
                                ' equal totals included, takes the credit one. DARE 80 and AVERE
                                ' 120 use PC_CODCEE_A, and so do 50 and 50.
                                If DARE > AVERE Then
                                    DestinazioneConto = Conv(CODCEE_D, VariantType.String)
                                Else
                                    DestinazioneConto = Conv(CODCEE_A, VariantType.String)
                                End If


                                ' Verifica che ogni Conto Patrimonial\Economico sia associato ad un CEE
                                If Continua Then
                                    ' Verifica che ogni Conto Patrimonial\Economico sia associato ad un CEE
                                    ' Prima cerco il CEE sul Conto dettaglio...
                                    If Conv(DestinazioneConto, VariantType.String) = "" Then
                                        Try

                                            Dim pcDett As String
                                            ' The first fallback reads the CEE codes of the Conti
                                            ' built from the first four characters of the code,
                                            ' choosing debit or credit by the same rule. An error
                                            ' from Conti is swallowed and leaves the destination
                                            ' empty for the next fallback.
                                            pcDett = Left(CodPianoDeiConti, 4)

                                            If cProPre Is Nothing Then
                                                cProPre = New Conti(pcDett)
                                            Else
                                                If Conv(cProPre.Codice, VariantType.String) <> Conv(pcDett, VariantType.String) Then
                                                    cProPre = New Conti(pcDett)
                                                End If
                                            End If

                                            If DARE > AVERE Then
                                                DestinazioneConto = Conv(cProPre.CODCEE_D, VariantType.String)
                                            Else
                                                DestinazioneConto = Conv(cProPre.CODCEE_A, VariantType.String)
                                            End If

                                        Catch ex As Exception
                                            ' mancato conto CEE sul Piano de Conti dettaglio... verrà poi verificato più sotto
                                            Dim pcConto As String
                                            pcConto = ""
                                        End Try
                                    End If

                                    ' Se manca il CEE sul dettaglio proviamo sul mastro
                                    If Conv(DestinazioneConto, VariantType.String) = "" Then
                                        Try

                                            Dim pcMastro As String
                                            ' The second fallback does the same lookup on the
                                            ' first two characters.
                                            pcMastro = Left(CodPianoDeiConti, 2)

                                            If cAltro Is Nothing Then
                                                cAltro = New Conti(pcMastro)
                                            Else
                                                If Conv(cAltro.Codice, VariantType.String) <> Conv(pcMastro, VariantType.String) Then
                                                    cAltro = New Conti(pcMastro)
                                                End If
                                            End If

                                            If DARE > AVERE Then
                                                DestinazioneConto = Conv(cAltro.CODCEE_D, VariantType.String)
                                            Else
                                                DestinazioneConto = Conv(cAltro.CODCEE_A, VariantType.String)
                                            End If

                                        Catch ex As Exception
                                            ' mancato conto CEE... verrà poi verificato più sotto
                                            Dim pcConto As String
                                            pcConto = ""
                                        End Try
                                    End If

                                    ' Se manca il CEE sul Dettaglio e sul Mastro
                                    If Conv(DestinazioneConto, VariantType.String) = "" Then
                                        Dim xCodPianoDeiConti As String
                                        xCodPianoDeiConti = CodPianoDeiConti

                                        ' These three global accounts may lack a CEE code without
                                        ' a message. For any other account, MsgCEE keeps the last
                                        ' reported two-character prefix, so consecutive accounts
                                        ' with that prefix give one line. The account is still
                                        ' written, with an empty BI_CODCEE.
                                        Select Case xCodPianoDeiConti
                                            Case Gea.GBL_CONTOPROFPERD, Gea.GBL_CONTOBILAPERT, Gea.GBL_CONTOBILCHIUS
                                                ' Conti che possono rimanere senza CEE
                                            Case Else
                                                If MsgCEE <> Left(CodPianoDeiConti, 2) Then
                                                    Msg = Msg & Traduci("- Manca Conto CEE su almeno un conto del mastro : ") & Left(CodPianoDeiConti, 2) & vbCrLf
                                                    MsgCEE = Left(CodPianoDeiConti, 2)
                                                End If
                                        End Select

                                    Else
                                        ' A non-empty destination must name a PianoCEE entry that
                                        ' exists and is not a mastro. Either failure adds a line
                                        ' naming the account, which stops EstraiBilancioCEE from
                                        ' running, yet MC_BILANCIO is still filled.
                                        Dim cCEE As New PianoCEE(DestinazioneConto)

                                        If cCEE.Exist Then
                                            If cCEE.IsMastro Then
                                                Msg = Msg + Traduci("- Conto CEE non valido (conto mastro) su ") + Conv(CodPianoDeiConti, VariantType.String) + vbCrLf
                                            End If
                                        Else
                                            Msg = Msg + Traduci("- Conto CEE non valido su ") + Conv(CodPianoDeiConti, VariantType.String) + vbCrLf
                                        End If

                                    End If
                                End If

                                ' se è impostato un raggruppamento conti
                                ' allora i conti devono essere quelli del raggruppamento 
                                Dim CntConto As String
                                Dim SottoCodice_4 As String
                                Dim SottoCodice_6 As String
                                CntConto = Conv(CodPianoDeiConti, VariantType.String)
                                SottoCodice_4 = Left(CntConto, 4)
                                SottoCodice_6 = Left(CntConto, 2)
                                Dim iDEC As Integer
                                ' When grouping entries exist, an account whose first four
                                ' characters match the first four of any entry is written under
                                ' that four-character code instead of its own. Only four of each
                                ' entry's nine characters are compared, so every account starting
                                ' with 0101 lands in one row "0101".
                                For iDEC = 1 To NR_RGP
                                    Dim CntLen As Integer
                                    CntLen = 4
                                    If Left(CodPianoDeiConti, CntLen) = Left(RAGGRCONTI_ARR(iDEC), CntLen) Then
                                        CntConto = Left(CodPianoDeiConti, CntLen)
                                        Exit For
                                    End If
                                Next

                                Dim strSQL_UPD As String
                                Try
                                    ' Rows are keyed by CntConto, so several accounts sharing a
                                    ' group code add up in one row. Example: the first account
                                    ' inserts DARE 100, and a second one in the same group updates
                                    ' it to 150. The update keeps the BI_CODCEE of the first
                                    ' account written.
                                    strSQL_UPD = "SELECT * FROM MC_BILANCIO WHERE BI_CODPC = " & ClsB_Base.DBFunct.CSQL(CntConto, ClsB_Base.ConvSQL.CHAR_CV)
                                    Dim dbUPDBI As New ClsB_Base.DBReader(Nothing, Nothing, strSQL_UPD)
                                    If dbUPDBI.Read = False Then
                                        strSQL_UPD = "INSERT INTO MC_BILANCIO (BI_CODPC,  BI_CODCEE, BI_IMPDARE, BI_IMPAVERE) VALUES ("
                                        strSQL_UPD = strSQL_UPD & ClsB_Base.DBFunct.CSQL(CntConto, ClsB_Base.ConvSQL.CHAR_CV) & ", "
                                        strSQL_UPD = strSQL_UPD & ClsB_Base.DBFunct.CSQL(DestinazioneConto, ClsB_Base.ConvSQL.CHAR_CV) & ", "
                                        strSQL_UPD = strSQL_UPD & ClsB_Base.DBFunct.CSQL(DARE, ClsB_Base.ConvSQL.Numero) & ", "
                                        strSQL_UPD = strSQL_UPD & ClsB_Base.DBFunct.CSQL(AVERE, ClsB_Base.ConvSQL.Numero) & ") "
                                        ClsB_Base.DBFunct.ExecuteSQL(strSQL_UPD, Nothing, "Fallita Insert Codice Piano dei conti " & CodPianoDeiConti)

                                    Else
                                        DARE = ClsB_Base.Global.Conv(dbUPDBI.FieldValue("BI_IMPDARE"), VariantType.Double) + DARE
                                        AVERE = ClsB_Base.Global.Conv(dbUPDBI.FieldValue("BI_IMPAVERE"), VariantType.Double) + AVERE
                                        strSQL_UPD = ""
                                        strSQL_UPD = "UPDATE MC_BILANCIO SET BI_IMPDARE = " & ClsB_Base.DBFunct.CSQL(DARE, ClsB_Base.ConvSQL.Numero) & ", BI_IMPAVERE = " & ClsB_Base.DBFunct.CSQL(AVERE, ClsB_Base.ConvSQL.Numero)
                                        strSQL_UPD = strSQL_UPD & " WHERE BI_CODPC = " & ClsB_Base.DBFunct.CSQL(CntConto, ClsB_Base.ConvSQL.CHAR_CV)

                                        ClsB_Base.DBFunct.ExecuteSQL(strSQL_UPD, Nothing, "Fallita Update Codice Piano dei conti " & CodPianoDeiConti & ". Verificare se esistono i campi BI_CODPC_MMCC e BI_CODPC_MM sulla tabella MC_BILANCIO.")

                                    End If
                                    dbUPDBI.Close()
                                    dbUPDBI = Nothing

                                Catch ex As Exception
                                    ' A failed read or write is reported and counted in
                                    ' Chiusura_REGSALTATE, and the loop moves on to the next
                                    ' account.
                                    ClsB_Base.Global.ErroreImprevisto(ErrInt.DbInsertFailed, "Fallita scrittura del Codice " & CodPianoDeiConti)
                                    Chiusura_REGSALTATE = Chiusura_REGSALTATE + 1
                                End Try

                            End If

                        Catch ex As Exception
                            ' Errors while computing an account, such as lookups, helper calls or
                            ' CEE checks, are reported and counted the same way, and the loop
                            ' continues.
                            ClsB_Base.Global.ErroreImprevisto(ErrInt.DbInsertFailed, "Fallito calcolo del Codice " & CodPianoDeiConti)
                            Chiusura_REGSALTATE = Chiusura_REGSALTATE + 1
                        End Try


                    End If


                    Try
                        ' Pass 1 moves the bar from 0 toward 30 and pass 2 from 30 toward 90.
                        ' Example: with NrTotalItem 200, the 50th row gives Int(50/200*30) = 7 in
                        ' pass 1 and 30 + Int(50/200*60) = 45 in pass 2. Any error from the update
                        ' is ignored.
                        If iPass = 1 Then
                            progrCount = progrCount + 1
                            Call ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, (Int(progrCount / NrTotalItem * 30)))
                        Else
                            progrCount = progrCount + 1
                            Call ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, 30 + (Int(progrCount / NrTotalItem * 60)))
                        End If
                    Catch ex As Exception

                    End Try

                Loop
                ' Each pass closes its reader before the next pass runs its query against the
                ' MC_BILANCIO rows just written.
                dbBI.Close()
                dbBI = Nothing

            Next iPass

            ' Per quel che riguarda i movimenti anno precedente
            If MovAnnoPrecXPatrimoniali = True Then
                Dim strDataIN_AnnoPrec As Date
                Dim strDataFI_AnnoPrec As Date

                ' The previous year comes from DATA_IN alone: 1 January to the last day of
                ' December of DATA_IN.Year - 1, whatever DATA_FI is. RipartUnici is passed as
                ' computed above, so it can be 0, 1 or 1/Rip.
                strDataIN_AnnoPrec = ClsB_Base.Global.Conv("01/01/" + ClsB_Base.Global.Conv(DATA_IN.Year - 1, VariantType.String), VariantType.Date)
                strDataFI_AnnoPrec = ClsB_Base.Global.UltimoDelMese(12, DATA_IN.Year - 1)

                Call EstrazioneBilancio_MovimAnnoPrec(CODPC_IN, CODPC_FI, strDataIN_AnnoPrec, strDataFI_AnnoPrec, RipartUnici, DALRIVIK, RAGGRCONTI)
            End If

            Call ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, 90)

            Try
                ' The CEE statement is generated for the year of DATA_FI only when no message was
                ' collected. Otherwise the messages are shown, and the run still returns 0 and
                ' saves the dates below. An exception from EstraiBilancioCEE is rethrown to the
                ' outer Catch, giving 213.
                If Msg = "" Then
                    EstraiBilancioCEE(ClsB_Base.Global.Conv(DATA_FI.Year, VariantType.Integer))
                Else
                    Msg = ClsB_Base.Global.Traduci("Il Bilancio CEE non può essere estratto.") & vbCrLf & Msg
                    ClsB_Base.Global.Messaggio(Msg, "")
                End If
            Catch ex As Exception
                Throw
            End Try


            ' Salva data\ora fine generazione Bilancio CEE
            Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BI", 0, ClsB_Base.Global.Conv(DATA_IN, VariantType.String))
            ' Together with BI just above, TA_PRCONT stores DATA_IN, DATA_FI and today's date
            ' under BI, BF and BE. This happens after the CEE step runs or its message is shown.
            Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BF", 0, ClsB_Base.Global.Conv(DATA_FI, VariantType.String))
            Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BE", 0, ClsB_Base.Global.Conv(Now.Date, VariantType.String))
            Call ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, 0, False)

            Return 0

        Catch ex As Exception
            ' The counter is raised here as well, so a run that ends in this Catch always leaves
            ' Chiusura_REGSALTATE above 0.
            Call ClsB_Base.Global.ErroreGestito("", "Estrazione Bilancio", ErrInt.DbInsertFailed, "Estrazione Bilancio fallita.")

            Chiusura_REGSALTATE = Chiusura_REGSALTATE + 1

            ' Salva data\ora fine generazione Bilancio CEE
            Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BI", 0, ClsB_Base.Global.Conv("01/01/2000", VariantType.String))
            ' On failure BI, BF and BE are all overwritten with one fixed date value instead of
            ' the run's dates. The range of an earlier successful extraction is therefore no
            ' longer kept in TA_PRCONT.
            Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BF", 0, ClsB_Base.Global.Conv("01/01/2000", VariantType.String))
            Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BE", 0, ClsB_Base.Global.Conv("01/01/2000", VariantType.String))

            ' 213 is the only failure code this function returns; all other paths return 0.
            Return 213
        End Try
    End Function

#End Region

#End Region

End Class
