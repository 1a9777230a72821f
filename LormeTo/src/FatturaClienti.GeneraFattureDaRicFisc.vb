' Turns receipts in FA_TFAT that are flagged to be invoiced but not yet invoiced into customer
' invoices, up to a cut-off date. GeneraFattureDaRicFisc first logs receipts that were never
' printed and, on desktop, asks whether to continue. It then walks the printed ones in a fixed
' sort order and compares each row with the previous one to decide whether to open a new invoice
' or append to the last. The Last* variables carry that state from row to row, so the sort order
' is what makes the grouping work. After an invoice is saved with a receipt's rows,
' GeneraFatture_MarcaRicFiscComeFatturata flags that receipt as invoiced; every failure goes to a
' log file that is opened at the end.
Imports ClsB_Base
Imports ClsB_Base.Global

Partial Public Class FatturaClienti
    Inherits Documenti


    ''' <summary>
    ''' An empty TipoFatturaGenerata falls back to the global default invoice type. DataFattura
    ''' becomes the number, registration, competence and VAT-settlement date of every invoice
    ''' created. A non-empty CliFat limits both queries to that customer and also turns off the
    ''' manual-invoice skip below. With SetTransaction False, no per-receipt transaction is opened.
    ''' </summary>
    Public Sub GeneraFattureDaRicFisc(ByVal TipoFatturaGenerata As String, ByVal ADataDDT As DateTime _
                                      , ByVal DataFattura As DateTime _
                                      , Optional ByVal NOT_USED As String = "" _
                                      , Optional ByVal CliFat As String = "" _
                                      , Optional ByVal FileLogDDT As String = "" _
                                      , Optional ByVal ProgressBar As Object = Nothing _
                                      , Optional ByVal SetTransaction As Boolean = True _
                                    )
        'Genera Fatture da DDT --------------------------------------------------


        If TipoFatturaGenerata = "" Then TipoFatturaGenerata = GetGBL_TIPOFATTURA_FATTURA()

        ' The file is deleted only when its name is built here, so a run with the default name
        ' starts from an empty daily log. A path supplied by the caller is left as it is.
        If FileLogDDT = "" Then
            FileLogDDT = GetPath_Log() & "\GeneraFatture_RicFisc_" & ConvD_AAAAMMGG(Now) + ".txt"
            IOKill(FileLogDDT)
        End If

        Dim SQLString As String = ""

        'Controllo se tutte le Ricevute fiscali sono state stampate
        Dim Errore As String = ""
        Dim LastCliFat As String
        Dim MessageErrore As String
        Dim RicFiscNonStampate As Boolean = False
        Dim rowsaffected As Integer = 0
        Try
            'Verifica che tutte le ritevute fiscali siano state stampate (FattureCliente_Ric_Fisc_Stampe)
            SQLString = ""
            ' Checks the window from 1 January of ADataDDT's year up to ADataDDT, e.g. ADataDDT
            ' 15/03 gives 01/01 to 15/03 of the same year. "0 = 0" lets every filter be appended
            ' as an AND clause.
            SQLString = SQLString & "SELECT * FROM FA_TFAT WHERE 0 = 0"
            SQLString = SQLString & " AND TF_DATAFAT_ES >= " & CSQL(Conv("01/01/" & Year(ADataDDT), VariantType.Date))
            SQLString = SQLString & " AND TF_DATAFAT_ES <= " & CSQL(Conv(ADataDDT, VariantType.Date))
            SQLString = SQLString & " AND TF_STAMPATA = " & CSQL(False, ConvSQL.Boolean) 'Non e' ancora stata stampata (variano tra fattura, lettera d'accompagnamento e Foglio-BC
            SQLString = SQLString & " AND TF_DAFATTURARE = " & CSQL(True, ConvSQL.Boolean)
            SQLString = SQLString & " AND TF_FATTURATA = " & CSQL(False, ConvSQL.Boolean)

            LastCliFat = CliFat
            ' The same customer filter is applied to the generation query further down, so the
            ' check and the run cover the same customer.
            If LastCliFat <> "" Then
                SQLString = SQLString & " AND TF_CLIFAT = " & CSQL(LastCliFat, ConvSQL.AANag)
            End If

            SQLString = SQLString & " ORDER BY TF_CLIFAT, TF_PAGAM, TF_RAGGRBOLLE, TF_CLISPED, TF_PROGETTO, TF_DATAFAT_ES, TF_NUMERO_ES"

            Dim f As New DBReader(Nothing, Nothing, SQLString, False, Nothing, True)
            ' Each unprinted receipt adds one log line and sets RicFiscNonStampate. The same flag
            ' later decides whether the log is shown at the end, so these warnings alone are
            ' enough to open it.
            While f.Read
                Errore = "Data:" + Conv(f.FieldValue("TF_DATAFAT_ES"), VariantType.String) + ", Numero:"
                Errore = Errore & Conv(f.FieldValue("TF_TIPO_ES"), VariantType.String)
                Errore = Errore & Conv(f.FieldValue("TF_NUMERO_ES"), VariantType.String)
                Errore = Errore & ", Cod.Cliente:" & Conv(f.FieldValue("TF_CLIFAT"), VariantType.String)
                Errore = Errore & ", Errore: "

                Errore = Errore + "La Ricevuta Fiscale non è stata stampata."
                Dim X As New Log(Errore, Log.LogType.ERR, FileLogDDT)
                RicFiscNonStampate = True
            End While
            f.Close()
            f = Nothing

            ' Web projects never prompt and always go on to generation. On desktop, answering No
            ' opens the log and leaves before any invoice is created. Any exception in this check
            ' is swallowed and generation proceeds.
            If IsWebProject() Then
            Else
                'Controlla se qualcosa è andato in errore
                If RicFiscNonStampate Then
                    MessageErrore = ""
                    MessageErrore = MessageErrore + Traduci("Alcune Ricevute Fiscali non risultano stampate") + vbNewLine
                    MessageErrore = MessageErrore + Traduci("Procedere comunque alla fatturazione ?") + vbNewLine

                    If GlobalF35.Wpf_MessageBox(MessageErrore, Traduci("Ricevute Fiscali non stampate"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.No Then
                        ExecuteWinCmd(FileLogDDT)
                        Exit Sub
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

        ' Shows that the check phase is over before the per-row percentages start.
        ProgressBar_SetValue(ProgressBar, 1)

        'Prende tutti gli ID delle Ricevute fiscali da ciclare 
        SQLString = ""
        ' Unlike the check, there is no lower date bound: every printed, uninvoiced receipt up to
        ' ADataDDT is taken, including earlier years. The ORDER BY must keep customer, payment,
        ' grouping, destination and project together, because grouping only compares a row with
        ' the one before it.
        SQLString = SQLString & "SELECT * FROM FA_TFAT WHERE 0 = 0"
        SQLString = SQLString & " AND TF_DATAFAT_ES <= " & CSQL(Conv(ADataDDT, VariantType.Date))
        SQLString = SQLString & " AND TF_STAMPATA = " & CSQL(True, ConvSQL.Boolean) 'Deve essere stata stampata
        SQLString = SQLString & " AND TF_DAFATTURARE = " & CSQL(True, ConvSQL.Boolean)
        SQLString = SQLString & " AND TF_FATTURATA = " & CSQL(False, ConvSQL.Boolean)

        LastCliFat = CliFat
        If LastCliFat <> "" Then
            SQLString = SQLString & " AND TF_CLIFAT = " & CSQL(LastCliFat, ConvSQL.AANag)
        End If

        SQLString = SQLString & " ORDER BY TF_CLIFAT, TF_PAGAM, TF_RAGGRBOLLE, TF_CLISPED, TF_PROGETTO, TF_DATAFAT_ES, TF_NUMERO_ES"

        ' These hold the previous receipt's values. LastRagg starts at UnaFatturaPerUnDDT, so the
        ' first receipt always opens an invoice: it either has that mode, which forces one, or a
        ' different mode, which also forces one. LastFatturaNumero 0 means there is no invoice to
        ' append to.
        Dim LastCliForFat As String = ""
        Dim LastCliForDest As String = ""
        Dim LastProgetto As String = ""
        Dim LastPagam As String = ""
        Dim LastRagg As GEA_TipoRaggruppamentoDDT = GEA_TipoRaggruppamentoDDT.UnaFatturaPerUnDDT
        Dim LastFatturaNumero As Long = 0

        ' Rows are read by index up to MaxRows and advanced with MoveNextRow at the end of each
        ' pass. With zero rows the loop body never runs.
        Dim DBDDT As New DBMaster(Nothing, Nothing, SQLString, False, Nothing, True)


        rowsaffected = 0
        For righe = 1 To DBDDT.MaxRows
            rowsaffected = rowsaffected + 1

            'Progress bar 
            Try
                ' For example, row 3 of 8 gives Int(37.5) = 37. Any failure while updating the
                ' progress bar is ignored.
                Dim perc As Integer = CInt(Int(rowsaffected / DBDDT.MaxRows * 100))
                ProgressBar_SetValue(ProgressBar, perc)
            Catch ex As Exception
            End Try


            Dim NumeroRF As String = ""

            Dim SkipRFC As Boolean = False
            ' The manual-invoice option is honoured only when no single customer was requested. A
            ' skipped receipt does not update the Last* values, so the next row is compared with
            ' the row before it.
            If Conv(CliFat, VariantType.String) = "" Then
                Dim AnagRFC As Anag = GetAnag(Conv(DBDDT.FieldValue("TF_CLIFAT"), VariantType.String))
                If AnagRFC.FATTMANUALE = True Then SkipRFC = True
            End If

            If SkipRFC = False Then 'Skippa se è una RFC e il cliente ha l'opzione "Inserire la fattura manualmente"
                Dim c As New DBClass
                ' Each receipt runs in its own transaction, so a failure rolls back only that
                ' receipt's invoice work and earlier receipts stay committed.
                If SetTransaction = True Then
                    c.BeginTrans()
                Else
                    c = Nothing
                End If

                'Begin Transaction

                Try
                    ' This prefix identifies the receipt in every log line and in the
                    ' unexpected-error message for this row.
                    NumeroRF = "Data:" + Conv(DBDDT.FieldValue("TF_DATAFAT_ES"), VariantType.String) + ", Numero:"
                    NumeroRF = NumeroRF & Conv(DBDDT.FieldValue("TF_TIPO_ES"), VariantType.String)
                    NumeroRF = NumeroRF & Conv(DBDDT.FieldValue("TF_NUMERO_ES"), VariantType.String)
                    NumeroRF = NumeroRF & ", Cod.Cliente:" & Conv(DBDDT.FieldValue("TF_CLIFAT"), VariantType.String)
                    NumeroRF = NumeroRF & ", Errore: "

                    Dim TrasferisciBollaInFattura_LetturaBolla As FatturaClienti = Nothing
                    Dim TrasferisciBollaInFattura_Fattura As FatturaClienti = Nothing

                    'Apre il DDT
                    TrasferisciBollaInFattura_LetturaBolla = New FatturaClienti(DBDDT.FieldValue("TF_NUMERO"), True, , c)

                    ' A receipt that cannot be reopened by TF_NUMERO is logged, and
                    ' LastFatturaNumero is cleared so the next row cannot append to an invoice it
                    ' might not belong with. The Last* values are left unchanged.
                    If TrasferisciBollaInFattura_LetturaBolla.EOF = True Or TrasferisciBollaInFattura_LetturaBolla.BOF = True Then
                        Errore = NumeroRF & Traduci("Il documento non è stato trovato")
                        Dim X As New Log(Errore, Log.LogType.ERR, FileLogDDT)
                        RicFiscNonStampate = True

                        LastFatturaNumero = 0
                        TrasferisciBollaInFattura_Fattura = Nothing
                    Else
                        Dim CreaFattura As Boolean = False

                        ' Any change of billed customer starts a new invoice. Under
                        ' FatturaAdAziendaCapofila, codes whose first four characters match stay
                        ' together; e.g. "00121" after "00125" shares "0012". Later checks can
                        ' still force a new invoice.
                        If Conv(TrasferisciBollaInFattura_LetturaBolla.CliForFat, VariantType.String, "UCASE") <> Conv(LastCliForFat, VariantType.String, "UCASE") Then
                            CreaFattura = True

                            If Conv(TrasferisciBollaInFattura_LetturaBolla.RAGGRBOLLE, VariantType.Integer) = GEA_TipoRaggruppamentoDDT.FatturaAdAziendaCapofila Then
                                If Mid(Conv(TrasferisciBollaInFattura_LetturaBolla.CliForFat, VariantType.String, "UCASE"), 1, 4) = Mid(Conv(LastCliForFat, VariantType.String, "UCASE"), 1, 4) Then
                                    CreaFattura = False
                                End If
                            End If
                        End If

                        ' A change of payment terms always starts a new invoice.
                        If Conv(TrasferisciBollaInFattura_LetturaBolla.Pagam, VariantType.String, "UCASE") <> Conv(LastPagam, VariantType.String, "UCASE") Then
                            CreaFattura = True
                        End If

                        ' A change of grouping mode from the previous receipt always starts a new
                        ' invoice.
                        If Conv(Not TrasferisciBollaInFattura_LetturaBolla.RAGGRBOLLE = LastRagg, VariantType.Empty) Then
                            CreaFattura = True
                        End If

                        ' With UnaFatturaPerUnDDT, every receipt gets its own invoice whatever the
                        ' other fields say.
                        If TrasferisciBollaInFattura_LetturaBolla.RAGGRBOLLE = GEA_TipoRaggruppamentoDDT.UnaFatturaPerUnDDT Then
                            CreaFattura = True
                        End If

                        ' With UnaFatturaPerCliDest, a change of destination (compared
                        ' case-insensitively) starts a new invoice.
                        If TrasferisciBollaInFattura_LetturaBolla.RAGGRBOLLE = GEA_TipoRaggruppamentoDDT.UnaFatturaPerCliDest Then
                            Dim LastDestDDT As String = Conv(TrasferisciBollaInFattura_LetturaBolla.CliForDest, VariantType.String, "UCASE")
                            Dim LastDestDDTGenerata As String = Conv(LastCliForDest, VariantType.String, "UCASE")
                            If LastDestDDT <> LastDestDDTGenerata Then
                                CreaFattura = True
                            End If
                        End If

                        ' With UnaFatturaPerProgetto, a change of project starts a new invoice.
                        If TrasferisciBollaInFattura_LetturaBolla.RAGGRBOLLE = GEA_TipoRaggruppamentoDDT.UnaFatturaPerProgetto And Conv(TrasferisciBollaInFattura_LetturaBolla.Progetto, VariantType.String, "UCASE") <> Conv(LastProgetto, VariantType.String, "UCASE") Then
                            CreaFattura = True
                        End If

                        ' The new invoice header is built from the receipt that opens the group.
                        ' Every date comes from DataFattura, not from the receipt.
                        If CreaFattura Then
                            'Genera la nuova fattura
                            Dim TrasferisciBollaInFattura_G_Fattura As New FatturaClienti(0, , , c)
                            TrasferisciBollaInFattura_G_Fattura.TipoDocumento = TipoFatturaGenerata
                            TrasferisciBollaInFattura_G_Fattura.Num_Es.Data = DataFattura
                            TrasferisciBollaInFattura_G_Fattura.DataReg = DataFattura
                            TrasferisciBollaInFattura_G_Fattura.DataComp = DataFattura
                            TrasferisciBollaInFattura_G_Fattura.DataLiqIVA = DataFattura

                            TrasferisciBollaInFattura_G_Fattura.CliForFat = TrasferisciBollaInFattura_LetturaBolla.CliForFat
                            ' Under FatturaAdAziendaCapofila, the billed code becomes its first
                            ' four characters in upper case plus "0"; e.g. "00125" becomes
                            ' "00120". All receipts sharing that prefix are billed to one code.
                            If Conv(TrasferisciBollaInFattura_LetturaBolla.RAGGRBOLLE, VariantType.Integer) = GEA_TipoRaggruppamentoDDT.FatturaAdAziendaCapofila Then
                                TrasferisciBollaInFattura_G_Fattura.CliForFat = (Mid(Conv(TrasferisciBollaInFattura_G_Fattura.CliForFat, VariantType.String, "UCASE"), 1, 4) & "0")
                            End If

                            ' The shipping data and operating site assigned after this call take
                            ' the receipt's values, whatever the call itself changed.
                            TrasferisciBollaInFattura_G_Fattura.CambioCliForFat(TrasferisciBollaInFattura_G_Fattura.CliForFat)
                            TrasferisciBollaInFattura_G_Fattura.DatiAnagSped = TrasferisciBollaInFattura_LetturaBolla.DatiAnagSped
                            TrasferisciBollaInFattura_G_Fattura.CodSedeOp = TrasferisciBollaInFattura_LetturaBolla.CodSedeOp

                            TrasferisciBollaInFattura_G_Fattura.CliForDest = TrasferisciBollaInFattura_LetturaBolla.CliForDest
                            TrasferisciBollaInFattura_G_Fattura.CambioCliForDest(TrasferisciBollaInFattura_LetturaBolla.CliForDest)
                            ' For UnaFatturaPerTuttiDDT and FatturaAdAziendaCapofila, the
                            ' receipt's destination is replaced by the billed customer. The
                            ' capofila case therefore uses the rewritten code.
                            If TrasferisciBollaInFattura_LetturaBolla.RAGGRBOLLE = GEA_TipoRaggruppamentoDDT.UnaFatturaPerTuttiDDT Or TrasferisciBollaInFattura_LetturaBolla.RAGGRBOLLE = GEA_TipoRaggruppamentoDDT.FatturaAdAziendaCapofila Then
                                TrasferisciBollaInFattura_G_Fattura.CliForDest = TrasferisciBollaInFattura_G_Fattura.CliForFat
                                TrasferisciBollaInFattura_G_Fattura.CambioCliForDest(TrasferisciBollaInFattura_G_Fattura.CliForFat)
                            End If

                            'Prende il pagamento del DDT
                            TrasferisciBollaInFattura_G_Fattura.Pagam = TrasferisciBollaInFattura_LetturaBolla.Pagam

                            ' The customer record is read for the billed code, which may be the
                            ' capofila code. Bank account, VAT, split payment and the
                            ' always-invoiced item come from it, not from the receipt.
                            Dim AnagCliForFat_DDT As Anag = GetAnag(Conv(TrasferisciBollaInFattura_G_Fattura.CliForFat, VariantType.String))

                            Dim DefaultBancaApp1_DDT = AnagCliForFat_DDT.ContoCorrente
                            TrasferisciBollaInFattura_G_Fattura.ContoCorrente = DefaultBancaApp1_DDT
                            TrasferisciBollaInFattura_G_Fattura.BancaAppoggio = CaricaBancaAppoggio(TrasferisciBollaInFattura_G_Fattura.CliForFat, TrasferisciBollaInFattura_G_Fattura.Pagam, TrasferisciBollaInFattura_G_Fattura.ContoCorrente)

                            TrasferisciBollaInFattura_G_Fattura.Iva.PercIVA = AnagCliForFat_DDT.PercIva
                            TrasferisciBollaInFattura_G_Fattura.Iva.Esenz = AnagCliForFat_DDT.Esenz
                            TrasferisciBollaInFattura_G_Fattura.Lingua = TrasferisciBollaInFattura_LetturaBolla.Lingua
                            TrasferisciBollaInFattura_G_Fattura.AnticipoPagato = TrasferisciBollaInFattura_LetturaBolla.AnticipoPagato

                            TrasferisciBollaInFattura_G_Fattura.ScontoAgg = TrasferisciBollaInFattura_LetturaBolla.ScontoAgg
                            TrasferisciBollaInFattura_G_Fattura.SpIncasso = TrasferisciBollaInFattura_LetturaBolla.SpIncasso

                            ' The payment-terms defaults apply only when both the receipt's
                            ' collection charge and its extra discount are zero. If either is
                            ' non-zero, both are kept from the receipt.
                            If TrasferisciBollaInFattura_G_Fattura.SpIncasso = 0 And TrasferisciBollaInFattura_G_Fattura.ScontoAgg = 0 Then
                                Dim AnagPagam As Pagamento = GetPagam(Conv(TrasferisciBollaInFattura_G_Fattura.Pagam, VariantType.String))
                                TrasferisciBollaInFattura_G_Fattura.ScontoAgg = Conv(AnagPagam.ScontoCassa, VariantType.String)
                                TrasferisciBollaInFattura_G_Fattura.SpIncasso = Conv(AnagPagam.SpIncasso, VariantType.String)

                            End If

                            ' These charges start from the opening receipt. Each later receipt
                            ' appended to the same invoice adds its own amounts in the append
                            ' branch.
                            TrasferisciBollaInFattura_G_Fattura.SpImb = TrasferisciBollaInFattura_LetturaBolla.SpImb
                            TrasferisciBollaInFattura_G_Fattura.SpMontaggio = TrasferisciBollaInFattura_LetturaBolla.SpMontaggio
                            TrasferisciBollaInFattura_G_Fattura.SpTrasp = TrasferisciBollaInFattura_LetturaBolla.SpTrasp
                            TrasferisciBollaInFattura_G_Fattura.Magaz = TrasferisciBollaInFattura_LetturaBolla.Magaz
                            TrasferisciBollaInFattura_G_Fattura.Valuta = TrasferisciBollaInFattura_LetturaBolla.Valuta
                            TrasferisciBollaInFattura_G_Fattura.Agente = TrasferisciBollaInFattura_LetturaBolla.Agente
                            TrasferisciBollaInFattura_G_Fattura.SubAgente = TrasferisciBollaInFattura_LetturaBolla.SubAgente
                            TrasferisciBollaInFattura_G_Fattura.Progetto = TrasferisciBollaInFattura_LetturaBolla.Progetto
                            TrasferisciBollaInFattura_G_Fattura.SplitPayment = AnagCliForFat_DDT.SplitPayment
                            TrasferisciBollaInFattura_G_Fattura.FattServizi = False
                            TrasferisciBollaInFattura_G_Fattura.CLERK_TARGA = TrasferisciBollaInFattura_LetturaBolla.CLERK_TARGA
                            TrasferisciBollaInFattura_G_Fattura.CLERK_KM = TrasferisciBollaInFattura_LetturaBolla.CLERK_KM


                            'Aggiunge l'articolo sempre in fattura
                            TrasferisciBollaInFattura_G_Fattura.AggiungiRiga_ArticoloSempreInFattura(AnagCliForFat_DDT.ArticoloSempreInFattura)

                            'Setta il rifrimento  dell'ordine d'acquisto
                            TrasferisciBollaInFattura_G_Fattura.SetRiferimentoOrdineAcquisto()

                            'Salva la fattura
                            If TrasferisciBollaInFattura_G_Fattura.Salva(True, , , , , , True) > 0 Then
                                ' A result above zero from Salva counts as failure.
                                ' LastFatturaNumero is cleared, so later receipts of the same
                                ' group log "not identified" until some receipt opens a new
                                ' invoice.
                                Errore = (NumeroRF & Traduci("Non è stata generata la fattura"))
                                Dim Z As New Log(Errore, Log.LogType.ERR, FileLogDDT)
                                RicFiscNonStampate = True
                                LastFatturaNumero = 0
                                TrasferisciBollaInFattura_Fattura = Nothing
                            Else
                                ' The saved number lets later receipts of the same group reopen
                                ' this invoice.
                                LastFatturaNumero = TrasferisciBollaInFattura_G_Fattura.Numero
                                TrasferisciBollaInFattura_Fattura = TrasferisciBollaInFattura_G_Fattura
                            End If

                        End If

                        ' On the append path the last invoice is reopened by number inside this
                        ' row's transaction. The receipt's advance and charges are added to it;
                        ' e.g. transport 10 on the invoice plus 5 on the receipt gives 15.
                        If TrasferisciBollaInFattura_Fattura Is Nothing Then
                            'Non ha generato una fattura adesso ------
                            If LastFatturaNumero > 0 Then
                                TrasferisciBollaInFattura_Fattura = New FatturaClienti(LastFatturaNumero, True, , c)
                                If CreaFattura = False Then
                                    TrasferisciBollaInFattura_Fattura.AnticipoPagato = TrasferisciBollaInFattura_Fattura.AnticipoPagato + TrasferisciBollaInFattura_LetturaBolla.AnticipoPagato
                                    TrasferisciBollaInFattura_Fattura.SpImb = TrasferisciBollaInFattura_Fattura.SpImb + TrasferisciBollaInFattura_LetturaBolla.SpImb
                                    TrasferisciBollaInFattura_Fattura.SpMontaggio = TrasferisciBollaInFattura_Fattura.SpMontaggio + TrasferisciBollaInFattura_LetturaBolla.SpMontaggio
                                    TrasferisciBollaInFattura_Fattura.SpTrasp = TrasferisciBollaInFattura_Fattura.SpTrasp + TrasferisciBollaInFattura_LetturaBolla.SpTrasp
                                End If
                            End If
                        End If

                        ' With no invoice, the receipt is logged and stays uninvoiced, so a later
                        ' run picks it up again.
                        If TrasferisciBollaInFattura_Fattura Is Nothing Then
                            Errore = (NumeroRF & "Non è stata identificata la fattura.")
                            Dim Z As New Log(Errore, Log.LogType.ERR, FileLogDDT)
                            RicFiscNonStampate = True
                        Else

                            'Apre le rige e le riporta in fattura ----------------------------------------------------- 
                            Dim NumeroRigheFattura As Integer = TrasferisciBollaInFattura_Fattura.GetNumeroRigheFatture

                            'riporta il conto in fattura
                            For Each rigaddt As FattureCliente_Riga In TrasferisciBollaInFattura_LetturaBolla.FattureCliente_Righe

                                'Recupera il conto dalla riga del DDT e la mette in fattura
                                Dim rigDDT As FattureCliente_Riga = rigaddt

                                ' Each receipt row is marked with RifRicFisc = 1 and stamped with
                                ' the receipt's series, number, extension and date before it is
                                ' added to the invoice's rows.
                                rigDDT.RifRicFisc = 1
                                rigDDT.RifBol.Tipo = TrasferisciBollaInFattura_LetturaBolla.Num_Es.Serie
                                rigDDT.RifBol.Num = TrasferisciBollaInFattura_LetturaBolla.Num_Es.Numero
                                rigDDT.RifBol.TipoBolExt = TrasferisciBollaInFattura_LetturaBolla.Num_Es.Ext
                                rigDDT.RifBol.Data = TrasferisciBollaInFattura_LetturaBolla.Num_Es.Data

                                TrasferisciBollaInFattura_Fattura.FattureCliente_Righe.Add(rigDDT)
                            Next


                            'Salva la fattura CON TUTTE LE RGIHE -----------------------------------------------------------------------
                            Dim NumeroRigheFattura_Dopo As Integer = TrasferisciBollaInFattura_Fattura.GetNumeroRigheFatture
                            ' When the save fails, this flag stops the receipt from being marked,
                            ' so it stays open for another run.
                            Dim ToSalva As Boolean = True

                            ' The row count taken before the receipt's rows were added is passed
                            ' to Salva.
                            If TrasferisciBollaInFattura_Fattura.Salva(True, , , , True, NumeroRigheFattura, True) > 0 Then
                                Errore = (NumeroRF & "Non sono stati fatturate i prodotti presenti.")
                                Dim Z As New Log(Errore, Log.LogType.ERR, FileLogDDT)
                                RicFiscNonStampate = True
                                ToSalva = False
                            End If


                            If ToSalva Then
                                'Marca Ric.Fisc come fatturata
                                GeneraFatture_MarcaRicFiscComeFatturata(TrasferisciBollaInFattura_LetturaBolla.Numero)
                            End If

                        End If

                        'Passa al DDT prossimo
                        LastCliForFat = TrasferisciBollaInFattura_LetturaBolla.CliForFat
                        ' The Last* values are updated whenever the receipt was found, even if
                        ' invoicing it failed, so the next row is grouped against this one.
                        LastCliForDest = TrasferisciBollaInFattura_LetturaBolla.CliForDest
                        LastProgetto = TrasferisciBollaInFattura_LetturaBolla.Progetto
                        LastPagam = TrasferisciBollaInFattura_LetturaBolla.Pagam
                        LastRagg = TrasferisciBollaInFattura_LetturaBolla.RAGGRBOLLE
                    End If

                    ' The receipt and the invoice objects are closed on every path that reaches
                    ' here, before the commit.
                    TrasferisciBollaInFattura_LetturaBolla.Close()
                    If TrasferisciBollaInFattura_Fattura IsNot Nothing Then TrasferisciBollaInFattura_Fattura.Close()

                    ' The commit happens only after the receipt was marked as invoiced, so the
                    ' invoice and the flag are stored together.
                    If SetTransaction Then c.Commit()

                    'End Transaction 
                Catch ex As Exception
                    ' An unexpected error is reported with code 103 and rolls back this receipt
                    ' only. The loop goes on to the next row, with the Last* values left from the
                    ' previous receipt.
                    Dim err As New ClsB_Base.Errore
                    err.UnExpectedError(103, NumeroRF & "DDT non fatturato.", , True)

                    If SetTransaction Then c.Rollback()
                End Try

                ' The connection is closed after either the commit or the rollback.
                If SetTransaction Then c.Close()
            End If
            ' The cursor moves forward even for skipped or failed receipts, so each row is visited
            ' exactly once.
            DBDDT.MoveNextRow()
        Next
        DBDDT.Close()
        DBDDT = Nothing

        ' On desktop the log opens if anything was flagged, including the unprinted receipts from
        ' the check phase, even when the user chose to go on.
        If IsWebProject() Then
        Else
            'Controlla se qualcosa è andato in errore
            If RicFiscNonStampate Then
                ExecuteWinCmd(FileLogDDT)
            End If

        End If


        'Fine 
        ProgressBar_SetValue(ProgressBar, 0, False) 'Reset della progress bar
    End Sub


    ''' <summary>
    ''' Sets TF_FATTURATA for the row whose TF_NUMERO equals NumInt in this class's Table.
    ''' </summary>
    Public Sub GeneraFatture_MarcaRicFiscComeFatturata(ByVal NumInt As Long)
        Dim strSQL As String = ""

        strSQL = "UPDATE " & Table & " SET TF_FATTURATA = " & CSQL(True, ConvSQL.Boolean)
        strSQL = strSQL & " WHERE TF_NUMERO = " & CSQL(NumInt, ConvSQL.AANumerico)

        Dim ValueReturned As Integer = 0
        ' The same message is passed to ExecuteSQL and used for the log entry below.
        Dim ErrorMsg As String = "Fallita chiusura Ric.Fisc. n. " + _
                                 Conv(NumInt, VariantType.String) + _
                                     " come fatturato"

        ExecuteSQL(strSQL, , ErrorMsg, , , , ValueReturned)
        ' An error is logged only when more than one row was updated. An update that matches no
        ' row writes nothing to the log.
        If ValueReturned > 1 Then
            Dim X As New Log(ErrorMsg, Log.LogType.ERR)
        End If

    End Sub

End Class
