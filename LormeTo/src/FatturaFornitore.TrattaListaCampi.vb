' Maps the supplier invoice's properties to TF_ columns and a few columns of other tables, through
' one long run of TrattaCampi calls. Every call receives the same TIPO mode and the shared
' ListFields list. Each call names a column or SQL expression, the property it binds, a default, a
' length and an optional title and help text; later optional arguments carry a table name, a flag
' and a display format. BIC, second file name, competence and VAT settlement dates and the payment
' schedule have no column of their own. They are packed into the TF_BLOB text: written into Blob
' before its TrattaCampi call in the SCARICADATI pass and read back after it in the CARICADATI
' pass. Totals and the amount still to pay are bound to computed SQL expressions rather than
' stored columns.
Imports ClsB_Base.DBFunct

Partial Public Class FatturaFornitore
    Inherits Documenti

#Region "Proprietà Specifiche del Documento"


  
    ''' <summary>
    ''' Runs with one TipoTrattaCampi value at a time and walks the same list of fields whatever the
    ''' mode, so a new column means one more TrattaCampi call here. The order of the blob steps
    ''' below must be kept. Defaults come from Now, fixed literals or Gea settings.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        ' TF_DATAFAT holds the registration date (DataReg), not the supplier's document date,
        ' which is TF_DATAFAT_ES below. DataReg is also the fallback for DataComp when the blob
        ' gives no usable date.
        TrattaCampi(TIPO, Me.ListFields, "TF_DATAFAT", Me.DataReg, Now.Date, 10, "Data Registrazione" & vbCrLf & _
       "Data in cui è avvenuta l'inserimento della fattura passiva e la conseguente registrazione della scrittura")

        'Numero di Protocollo ----------------------------------------------
        TrattaCampi(TIPO, Me.ListFields, "TM_DATAPROT", Me.Num_Prot.Data, Now.Date, 10, "Data Protocollo", "MC_TMOV", , True)
        TrattaCampi(TIPO, Me.ListFields, "TM_TIPOPROT", Me.Num_Prot.Serie, "", 1, "Serie Protocollo", "MC_TMOV", , True)
        TrattaCampi(TIPO, Me.ListFields, "TM_NUMPROT", Me.Num_Prot.Numero, 0, 5, "Numero Protocollo", "MC_TMOV", , True)

        'Numero e Data del Documento  ---------------------------------------
        TrattaCampi(TIPO, Me.ListFields, "TF_ANNO_ES", Me.Num_Es.Anno, Now.Year, 32000)
        TrattaCampi(TIPO, Me.ListFields, "TF_TIPO_ES", Me.Num_Es.Serie, "", 1, "Serie Documento" & vbCrLf & _
                                                "Serie di numerazione associata al tipo di documento emesso" & vbCrLf & _
                                                "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbCrLf & _
                                                "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbCrLf & _
                                                "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno")
        ' Number and extension are separate columns: TF_NUMERO_ES holds the numeric part,
        ' defaulting to 0, and TF_TIPOEXT_ES holds the suffix such as '/BIS'. Together with series
        ' TF_TIPO_ES and year TF_ANNO_ES they make up the supplier's numbering.
        TrattaCampi(TIPO, Me.ListFields, "TF_NUMERO_ES", Me.Num_Es.Numero, 0, 7, "Numero Documento" & vbCrLf & _
                                                                                 "Numero ed estensione del documento" & vbCrLf & _
                                                                                 "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, Me.ListFields, "TF_TIPOEXT_ES", Me.Num_Es.Ext, "", 50, "Estensione Documento" & vbCrLf & _
                                                                                "Numero ed estensione del documento" & vbCrLf & _
                                                                                 "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, Me.ListFields, "TF_DATAFAT_ES", Me.Num_Es.Data, Now.Date, 10, "Data Documento" & vbCrLf & _
       "Data in cui è stato emesso il documento")

        'Numero e Data del Partita  ---------------------------------------
        TrattaCampi(TIPO, Me.ListFields, "TF_TIPO_PARTITA", Me.Num_Partita.Serie, "", 1, "Serie Partita" & vbCrLf & _
                                        "Serie di numerazione associata al tipo di documento emesso" & vbCrLf & _
                                        "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbCrLf & _
                                        "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbCrLf & _
                                        "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno")
        TrattaCampi(TIPO, Me.ListFields, "TF_NUMERO_PARTITA", Me.Num_Partita.Numero, 0, 10, "Num.Partita" & vbCrLf & _
                                        "Numero ed estensione del documento" & vbCrLf & _
                                        "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, Me.ListFields, "TF_TIPOEXT_PARTITA", Me.Num_Partita.Ext, "", 50, "Estensione Partita" & vbCrLf & _
                                        "Numero ed estensione del documento" & vbCrLf & _
                                        "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        ' The partita series, number and extension follow the same layout as the document
        ' numbering. Its date, however, starts at the fixed #1/1/2000# instead of today.
        TrattaCampi(TIPO, Me.ListFields, "TF_DATAFAT_PARTITA", Me.Num_Partita.Data, #1/1/2000#, 10, "Data Partita" & vbCrLf & _
               "Data in cui è stato emesso il documento")


        ' Type and causal codes default to values read from Gea (GetGBL_TIPOFATTURA_FATTURA,
        ' GetGBL_CAUSALI_ACQUISTO), so a new record takes whatever the global configuration holds
        ' at that moment.
        TrattaCampi(TIPO, Me.ListFields, "TF_TIPO", Me.TipoDocumento, Gea.GetGBL_TIPOFATTURA_FATTURA, 2, "Tipo Documento" & vbCrLf & _
                                      "AlriNo riconosce e opera diversamente con le varie tipologie di documenti" & vbCrLf & _
                                      "La creazione e la gestione automatica saranno fatte con il codice del Tipo indicato qui" & vbCrLf & _
                                      "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella" & vbCrLf & _
                                      "che deve contenere anche i parametri per operare correttamente secondo la tipologia del documento stesso")

        TrattaCampi(TIPO, Me.ListFields, "TF_CAUSALE", Me.Causale, Gea.GetGBL_CAUSALI_ACQUISTO, 2, "Causale" & vbCrLf & _
                                       "Le causali determinano come deve essere movimentato il magazzino" & vbCrLf & _
                                       "Caratterizzano ogni movimento e sono anche associate ai tipi di documento emessi o ricevuti" & vbCrLf & _
                                       "E' fondamentale che esso sia presente e che nella apposita tabella ne sia stato definito correttamente il comportamento")

        ' The supplier is bound three ways. TF_FORN holds the code. AN_RAGSOC is the description,
        ' passed with table AN_ANAG. TF_RAGSOCFORN passes only a default and leaves length and
        ' title to the optional arguments.
        TrattaCampi(TIPO, Me.ListFields, "TF_FORN", Me.CliForFat, "", 5, "Cod.Fornitore" & vbCrLf & _
                                        "Cliente destinatario (o fornitore mittente) del documento")
        TrattaCampi(TIPO, Me.ListFields, "AN_RAGSOC", Me.CliForFat_Desc, "", 16, "Fornitore", "AN_ANAG", , True)
        TrattaCampi(TIPO, Me.ListFields, "TF_RAGSOCFORN", Me.RagSocForn, "")

        TrattaCampi(TIPO, Me.ListFields, "TF_MAGAZ", Me.Magaz, Gea.GetGBL_MAGAZ, 5, "Cod.Mag.Carico" & vbCrLf & _
                                       "Magazzino di destinazione della merce")


        TrattaCampi(TIPO, Me.ListFields, "TF_VSRIF", Me.VsRif, "", 50, "Vs.Riferimento" & vbCrLf & _
                                       "Codice Identificativo con cui il cliente/fornitore riconosce il documento" & vbCrLf & _
                                       "Informazione solitamente facoltativa che ha lo scopo di aiutare la controparte nella ricerca del documento")

        TrattaCampi(TIPO, Me.ListFields, "TF_PAGAM", Me.Pagam, "", 3, "Cod.Pagamento" & vbCrLf & _
                                       "Se nella lista non è prevista la scadenza è possibile usare la voce 'Come Convenuto'" & vbCrLf & _
                                       "In questo modo sarà possibile definire liberamente scadenze ed importi")
        ' TA_DESCRI is bound three times: for payment, project and exemption. The calls differ
        ' only in the bound property and the table argument (TA_PAGAM, TA_PROGETTI, TA_ESENZ), so
        ' that argument is what tells the three apart.
        TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.Pagam_Desc, "", 30, "Pagamento", "TA_PAGAM", , True)
        TrattaCampi(TIPO, Me.ListFields, "TF_PAGAMCONV", Me.PagamConv, "", 250, "Pagamento Convenuto" & vbCrLf & _
                                       "Se nella lista non è prevista la scadenza è possibile usare la voce 'Come Convenuto'" & vbCrLf & _
                                       "In questo modo sarà possibile definire liberamente scadenze ed importi")
        TrattaCampi(TIPO, Me.ListFields, "TF_CONTOCORRENTE", Me.ContoCorrente, "", 5, "Cod.Conto" & vbCrLf & _
                                       "Conto Corrente usato per impostazione predefinita" & vbCrLf & _
                                       "Il conto su cui viene proposto l'accredito/addebito può essere variato nella scadenza")
        ' Bank name and IBAN are columns. The BIC of the same BancaAppoggio object travels in the
        ' blob instead; see the SCARICADATI and CARICADATI steps below.
        TrattaCampi(TIPO, Me.ListFields, "TF_BANCAAPP", Me.BancaAppoggio.Banca, "", 70, "Banca d'Appoggio" & vbCrLf & _
                                       "Indicare la banca e le coordinate su cui si desidera " & _
                                       "ricevere l'addebito oppure la banca del fornitore se il pagamento avviene per Bonifico ")
        TrattaCampi(TIPO, Me.ListFields, "TF_IBAN", Me.BancaAppoggio.IBAN, "", 50, "Codice IBAN" & vbCrLf & _
                                       "Indicare la banca e le coordinate su cui si desidera " & _
                                       "ricevere l'addebito oppure la banca del fornitore se il pagamento avviene per Bonifico ")

        TrattaCampi(TIPO, Me.ListFields, "TF_PROGETTO", Me.Progetto, "", 10, "Cod.Progetto" & vbCrLf & _
                "Il progetto serve per collegare tra loro diversi documenti" & vbCrLf & _
                "Per un'impresa edile il progetto può essere un cantiere, per una società informatica un software, ecc." & vbCrLf & _
                "Serve anche per il raggruppamento di entrate e uscite al fine di determinare un budget" & vbCrLf & _
                "Può essere usato in modo differente in base alla metodologia adottata in azienda" & vbCrLf & _
                "E' liberamente gestibile dall'azienda utente secondo proprie regole commerciali")
        TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.Progetto_Desc, "", 30, "Progetto", "TA_PROGETTI", , True)

        TrattaCampi(TIPO, Me.ListFields, "TF_ESENZ", Me.Iva.Esenz, "", 3, "Cod.Esenzione" & vbCrLf & _
               "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbCrLf & _
               "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella")
        TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.Iva.Esenz_Desc, "", 30, "Esenzione", "TA_ESENZ", , True)

        ' The currency default comes from Gea.GetGBL_EURO.
        TrattaCampi(TIPO, Me.ListFields, "TF_VALUTA", Me.Valuta, Gea.GetGBL_EURO, 4, "Divisa" & vbCrLf & _
           "Codice della divisa usata per impostazione predefinita (EUR)")

        ' Shared help line for the four expense fields. Each passes "{0:n2}" as the twelfth
        ' argument, a .NET format with two decimals and group separators; for example 1234.5
        ' appears as 1,234.50 under an English culture.
        Dim Tit_Spese As String : Tit_Spese = "Spese addebitate dal fornitore"
        TrattaCampi(TIPO, Me.ListFields, "TF_SPTRASP", Me.SpTrasp, 0, 11, "S.Trasporto" & vbCrLf & _
                                       Tit_Spese, , , , , "{0:n2}")
        TrattaCampi(TIPO, Me.ListFields, "TF_SPIMB", Me.SpImb, 0, 11, "Sp.Imballo" & vbCrLf & _
                                       Tit_Spese, , , , , "{0:n2}")
        TrattaCampi(TIPO, Me.ListFields, "TF_SPMONTAGGIO", Me.SpMontaggio, 0, 11, "S.Montaggio" & vbCrLf & _
                                      Tit_Spese, , , , , "{0:n2}")
        TrattaCampi(TIPO, Me.ListFields, "TF_SPINCASSO", Me.SpIncasso, 0, 11, "Sp.Incasso" & vbCrLf & _
                                      Tit_Spese, , , , , "{0:n2}")

        ' The help texts ask for amounts, and both withholdings use the same two-decimal format.
        ' The column for RitCassaProf is TF_RITENASARCO.
        TrattaCampi(TIPO, Me.ListFields, "TF_RITACC", Me.RitAcc, 0, 11, "Ritenute Acconto" & vbCrLf & _
                                        "Indicare l'importo della Ritenuta d'Acconto", , , , , "{0:n2}")
        TrattaCampi(TIPO, Me.ListFields, "TF_RITENASARCO", Me.RitCassaProf, 0, 11, "Ritenute Cassa Professionisti" & vbCrLf & _
                                        "Indicare l'importo della Ritenuta Cassa Professionisti o altre Ritenute (come da Mod.770S)", , , , , "{0:n2}")


        ' ScontoAgg has length 5 and no display format, unlike the monetary fields around it.
        TrattaCampi(TIPO, Me.ListFields, "TF_SCONTOAGG", Me.ScontoAgg, 0, 5, "Sconto Aggiuntivo" & vbCrLf & _
               "Sconto aggiuntivo sul totale fattura" & vbCrLf & _
               "Negli altri documenti (offerte,ordini,DDT) questo valore non viene considerato ai fini del calcolo del documento" & vbCrLf & _
               "ma è presente nelle diverse schede affinchè, se valorizzato, possa essere riportato in fattura." & vbCrLf & _
               "Qualora la fattura fosse generata da diversi DDT/Ordini verrà considerato solo il valore presente nel primo DDT/Ordine")

        ' The cash-VAT flag takes its default from Gea.GetGBL_GESTIONE_IVAXCASSA, while the
        ' boolean options that follow default to False.
        TrattaCampi(TIPO, Me.ListFields, "TF_IVAXCASSA", Me.IVAxCassa, Gea.GetGBL_GESTIONE_IVAXCASSA, 32000, "IVA x Cassa" & vbCrLf & _
                    "Documento con IVA x Cassa o in Sospensione")


        TrattaCampi(TIPO, Me.ListFields, "TF_REVERSE_CHARGE", Me.FattReverseCharge, False, 32000, "Reverse Charge" & vbCrLf & _
                    "Documento acquisto con Reverse Charge" & vbCrLf & _
                    "L'autofattura non deve essere creata e la registrazione sul registro IVA vendite è automatica")

        TrattaCampi(TIPO, Me.ListFields, "TF_FATT_DI_SERVIZI", Me.FattServizi, False, 32000, "Fattura di Servizi" & vbCrLf & _
                                        "Documento relativo ad una fornitura di servizi" & vbCrLf & _
                                        "Se non spuntato si intende che il documento è relativo ad una fornitura di beni")

        TrattaCampi(TIPO, Me.ListFields, "TF_FATT_DI_NOLEGGIO", Me.FatturaDiNoleggio, False, 32000, "Fattura di Noleggio" & vbCrLf & _
                                    "Documento relativo ad un noleggio")

        TrattaCampi(TIPO, Me.ListFields, "TF_FATT_DI_TURISMO", Me.FatturaDiTurismo, False, 32000, "Turismo" & vbCrLf & _
                            "Documento relativo ad una fornitura di servizi legati al turismo")


        ' Include and exclude are separate columns, each defaulting to False. This method does not
        ' relate one to the other.
        TrattaCampi(TIPO, Me.ListFields, "TF_SPESOMETRO_INCLUDI_SEMPRE", Me.IncludiSempreInSpesometro, False, 32000, "Includi in Esterometro" & vbCrLf & _
                           "Determina se includere o escludere il documento nell'Esterometro" & vbCrLf & _
                           "Con priorità rispetto alle regole generali indicate")

        TrattaCampi(TIPO, Me.ListFields, "TF_SPESOMETRO_TOGLI_SEMPRE", Me.TogliSempreDaSpesometro, False, 32000, "Togli Da Esterometro" & vbCrLf & _
                          "Determina se includere o escludere il documento nell'Esterometro" & vbCrLf & _
                          "Con priorità rispetto alle regole generali indicate")

        ' Omaggi sets the tenth argument to True without giving a table name.
        TrattaCampi(TIPO, Me.ListFields, "TF_OMAGGI", Me.Omaggi, 0, 11, "Importo Omaggi", , , True)

        TrattaCampi(TIPO, Me.ListFields, "TF_NOMEFILE_CLIFOR", Me.NomeFileCliFor, "", 90, "Nome File" & vbCrLf & _
        "Documento fornito dalla controparte in Formato PDF o altro che possa essere letto ed archiviato")

        TrattaCampi(TIPO, Me.ListFields, "TF_NOTE", Me.Note, "", 32000, "Note" & vbCrLf & _
          "Note interne associate al documento")

        TrattaCampi(TIPO, Me.ListFields, "TF_OPERATORE", Me.Operatore, "", 2)

        ' The two saldo values are SQL expressions with an alias, passed where a column name would
        ' go. Example: TF_IMPONVAL 100.004 plus TF_IMPOSVAL 22.003 gives 122.007. With Round
        ' applied this becomes 122.01; otherwise the raw sum is used.
        Dim ESPRESSIONE_SaldoTotFatt As String = "(TF_IMPONVAL + TF_IMPOSVAL) AS SALDOTOTFAT"
        Dim ESPRESSIONE_SaldoTotFatt_Euro As String = "(TF_IMPONLIRE + TF_IMPOSLIRE) AS SALDOTOTFAT_EURO"
        ' Only Access-like and SQL Server-like databases get the Round(..., 2) form, so the
        ' expression text depends on the back end.
        If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
            ESPRESSIONE_SaldoTotFatt = "(Round(TF_IMPONVAL + TF_IMPOSVAL, 2)) AS SALDOTOTFAT"
            ESPRESSIONE_SaldoTotFatt_Euro = "(Round(TF_IMPONLIRE + TF_IMPOSLIRE, 2)) AS SALDOTOTFAT_EURO"
        End If

        Dim Titolo_TotImpon As String = ""
        Dim Titolo_TotImpos As String = ""
        Dim Titolo_SaldoTotDoc As String = ""
        Dim Titolo_TotImponEuro As String = ""
        Dim Titolo_TotImposEuro As String = ""
        Dim Titolo_TotDocEuro As String = ""
        Dim Titolo_Scadenze_IsPagata As String = ""
        Dim Titolo_ScadenzePagate As String = ""
        Dim Titolo_ScadenzeDaPagare As String = ""
        ' When Gea.VisualizzaPrezziAcquisto is False, all nine titles stay empty strings. The
        ' total and schedule fields are still bound, but with an empty title.
        If Gea.VisualizzaPrezziAcquisto Then
            Titolo_TotImpon = "Tot.Impon."
            Titolo_TotImpos = "Tot.IVA"
            Titolo_SaldoTotDoc = "Tot.Documento"
            Titolo_TotImponEuro = "Tot.Impon.(Euro)"
            Titolo_TotImposEuro = "Tot.IVA(Euro)"
            Titolo_TotDocEuro = "Tot.Doc.(Euro)"
            Titolo_Scadenze_IsPagata = "Scad.Totali"
            Titolo_ScadenzePagate = "Scad.Pagate"
            Titolo_ScadenzeDaPagare = "Sc.Da Pagare"
        End If
        TrattaCampi(TIPO, Me.ListFields, "TF_IMPONVAL", Me.TotImpon, 0, 11, Titolo_TotImpon, , , True, , "{0:n2}")
        TrattaCampi(TIPO, Me.ListFields, "TF_IMPOSVAL", Me.TotImpos, 0, 11, Titolo_TotImpos, , , True, , "{0:n2}")
        TrattaCampi(TIPO, Me.ListFields, ESPRESSIONE_SaldoTotFatt, Me.SaldoTotDoc, 0, 11, Titolo_SaldoTotDoc, , , True, , "{0:n2}")
        TrattaCampi(TIPO, Me.ListFields, "TF_IMPONLIRE", Me.TotImponEuro, 0, 11, Titolo_TotImponEuro, , , True, , "{0:n2}")
        TrattaCampi(TIPO, Me.ListFields, "TF_IMPOSLIRE", Me.TotImposEuro, 0, 11, Titolo_TotImposEuro, , , True, , "{0:n2}")
        TrattaCampi(TIPO, Me.ListFields, ESPRESSIONE_SaldoTotFatt_Euro, Me.TotDocEuro, 0, 11, Titolo_TotDocEuro, , , True, , "{0:n2}")

        ' The schedule summary values pass table "FF_TOTSCAD". The Sc.Pagate title here is fixed
        ' and not controlled by VisualizzaPrezziAcquisto.
        TrattaCampi(TIPO, Me.ListFields, "TF_SCAD_PAGATE", Me.Scadenze_IsPagata, 0, 5, "Sc.Pagate", "FF_TOTSCAD", , True)
        TrattaCampi(TIPO, Me.ListFields, "TF_SCAD_TOTIMPORTO", Me.ScadenzePagate, 0, 11, Titolo_Scadenze_IsPagata, "FF_TOTSCAD", , True, , "{0:n2}")
        TrattaCampi(TIPO, Me.ListFields, "TF_SCAD_TOTIMPPAGATO", Me.ScadenzePagate, 0, 11, Titolo_ScadenzePagate, "FF_TOTSCAD", , True, , "{0:n2}")
        ' The remaining amount is the schedule total minus the paid amount. For example, 500.00
        ' due and 200.00 paid gives DAPAGARE 300.00. It is wrapped in Round on the same back ends
        ' as the totals.
        Dim ESPRESSIONE_SaldoDaPagare As String = "(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO) AS DAPAGARE"
        If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
            ESPRESSIONE_SaldoDaPagare = "(Round(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO, 2)) AS DAPAGARE"
        End If
        TrattaCampi(TIPO, Me.ListFields, ESPRESSIONE_SaldoDaPagare, Me.ScadenzeDaPagare, 0, 11, Titolo_ScadenzeDaPagare, , , True, , "{0:n2}")

        TrattaCampi(TIPO, Me.ListFields, "TF_SCAD_DATAPROXSCAD", Me.Scadenze_DataProxScad, #1/1/2000#, 10, "Data Prossima Scadenza", "FF_TOTSCAD", , True)
        ' TF_PAGATO is bound to AnticipoPagato and, unlike the other amounts, has no display
        ' format.
        TrattaCampi(TIPO, Me.ListFields, "TF_PAGATO", Me.AnticipoPagato, 0, 11, "Anticipo/Compensazione" & vbCrLf & _
                "Importi da non riportatare sullo scadenziario" & vbCrLf & _
                "Può contenere Anticipi già incassati/pagati o importi da compensare con altri debiti/crediti " & vbCrLf & _
                "Qualora non sia già stata eseguita precedentemente, dovrà essere creata a mano una scrittura di prima nota per registrare il suddetto anticipo")
        ' DataComp and DataLiqIVA have no TrattaCampi call of their own, so in CREAZIONE mode they
        ' are set to today here.
        If TIPO = TipoTrattaCampi.CREAZIONE Then
            Me.DataComp = Now.Date
            Me.DataLiqIVA = Now.Date
        End If
        ' Blob is reset to an empty string and refilled before the TF_BLOB call below, so that
        ' call sees the BIC, second file name, dates and schedules gathered in this pass.
        If TIPO = TipoTrattaCampi.SCARICADATI Then
            Me.Blob = ""
            Me.CopiaInBlob("BIC", Me.BancaAppoggio.BIC)
            Me.CopiaInBlob("NomeFileCliFor2", Me.NomeFileCliFor2)
            Me.CopiaInBlob("DataComp", Me.DataComp)
            Me.CopiaInBlob("DataLiqIVA", Me.DataLiqIVA)
            ' Scadenze_CopiaDa_RigheSuTesto runs before the collection is serialized, so any
            ' change it makes to Documenti_Scadenze is part of what goes into the blob. Items are
            ' joined with ";", the same separator the load step splits on.
            Me.Scadenze_CopiaDa_RigheSuTesto()
            Me.CopiaInBlob("Documenti_Scadenze", ClsB_Base.Global.ConvCollectionToString(Me.Documenti_Scadenze, ";"))
        End If
        ' Values copied into Blob above go out through this call. Values read in by this call are
        ' parsed by the CARICADATI block that follows. Moving this line above or below those
        ' blocks would break one of the two directions. The tenth argument is False here.
        TrattaCampi(TIPO, Me.ListFields, "TF_BLOB", Me.Blob, "", 32000, , , , False)
        If TIPO = TipoTrattaCampi.CARICADATI Then
            ' Each value is converted with "" as fallback, so a key absent from the blob goes
            ' through Conv with that default.
            Me.BancaAppoggio.BIC = ClsB_Base.Global.Conv(Me.CopiaDaBlob("BIC"), VariantType.String, "")
            Me.NomeFileCliFor2 = ClsB_Base.Global.Conv(Me.CopiaDaBlob("NomeFileCliFor2"), VariantType.String, "")
            Me.DataComp = ClsB_Base.Global.Conv(Me.CopiaDaBlob("DataComp"), VariantType.Date, "")
            ' A date whose year is below 2000, such as 1/1/0001, is treated as unset. DataComp
            ' then falls back to DataReg, and DataLiqIVA to the document date Num_Es.Data.
            If Me.DataComp.Year < 2000 Then Me.DataComp = Me.DataReg
            Me.DataLiqIVA = ClsB_Base.Global.Conv(Me.CopiaDaBlob("DataLiqIVA"), VariantType.Date, "")
            If Me.DataLiqIVA.Year < 2000 Then Me.DataLiqIVA = Me.Num_Es.Data
            ' x is a Documenti_Scadenza set to its defaults. It is passed to
            ' ConvStringToCollection as the template item when the list is rebuilt from the
            ' ";"-separated text.
            Dim x As New Documenti_Scadenza : x.SetDefault()
            Me.Documenti_Scadenze = ClsB_Base.Global.ConvStringToCollection(ClsB_Base.Global.Conv(Me.CopiaDaBlob("Documenti_Scadenze"), VariantType.String, ""), x, ";")

            ' Schedule lines are read through Scadenze_LeggiDaFA_SCAD under two conditions: the
            ' payment code, upper-cased first, is accepted by Gea.IsPagamentoComeConvenuto, and
            ' the blob yielded no schedule lines.
            If Gea.IsPagamentoComeConvenuto(UCase(Me.Pagam)) Then
                If Documenti_Scadenze.Count < 1 Then Me.Scadenze_LeggiDaFA_SCAD()
            End If
            ' Mirrors the save step: Scadenze_CopiaIn_RigheSuTesto runs on the rebuilt collection
            ' whether or not the fallback read took place.
            Me.Scadenze_CopiaIn_RigheSuTesto()
        End If

        ' The ten wildcard columns take their titles from Gea.GetGBL_ANJOLLY with index 1 to 10,
        ' so their labels come from configuration.
        TrattaCampi(TIPO, Me.ListFields, "TF_AN_JOLLY1", Me.Jolly.J1, "", 50, Gea.GetGBL_ANJOLLY(1, True))
        TrattaCampi(TIPO, Me.ListFields, "TF_AN_JOLLY2", Me.Jolly.J2, "", 50, Gea.GetGBL_ANJOLLY(2, True))
        TrattaCampi(TIPO, Me.ListFields, "TF_AN_JOLLY3", Me.Jolly.J3, "", 50, Gea.GetGBL_ANJOLLY(3, True))
        TrattaCampi(TIPO, Me.ListFields, "TF_AN_JOLLY4", Me.Jolly.J4, "", 50, Gea.GetGBL_ANJOLLY(4, True))
        TrattaCampi(TIPO, Me.ListFields, "TF_AN_JOLLY5", Me.Jolly.J5, "", 50, Gea.GetGBL_ANJOLLY(5, True))
        TrattaCampi(TIPO, Me.ListFields, "TF_AN_JOLLY6", Me.Jolly.J6, "", 50, Gea.GetGBL_ANJOLLY(6, True))
        TrattaCampi(TIPO, Me.ListFields, "TF_AN_JOLLY7", Me.Jolly.J7, "", 50, Gea.GetGBL_ANJOLLY(7, True))
        TrattaCampi(TIPO, Me.ListFields, "TF_AN_JOLLY8", Me.Jolly.J8, "", 50, Gea.GetGBL_ANJOLLY(8, True))
        TrattaCampi(TIPO, Me.ListFields, "TF_AN_JOLLY9", Me.Jolly.J9, "", 50, Gea.GetGBL_ANJOLLY(9, True))
        TrattaCampi(TIPO, Me.ListFields, "TF_AN_JOLLY10", Me.Jolly.J10, "", 50, Gea.GetGBL_ANJOLLY(10, True))

        ' TF_FATTURATA defaults to False and carries the title "DDT Fatturato".
        TrattaCampi(TIPO, Me.ListFields, "TF_FATTURATA", Me.Fatturata, False, 32000, "DDT Fatturato")

        ' The movement references default to 0 and are bound without a title.
        TrattaCampi(TIPO, Me.ListFields, "TF_RIFMOVMAG", Me.RifMovMag, 0, 32000)
        TrattaCampi(TIPO, Me.ListFields, "TF_RIFMOVCONT", Me.RifMovCont, 0, 32000)

        ' DATAULTMOD defaults to Now and keeps the time of day. Every other date default in this
        ' method uses Now.Date or the fixed #1/1/2000#.
        TrattaCampi(TIPO, Me.ListFields, "DATAULTMOD", Me.DataUltMod, Now, 10, "Data Ult.Mod.")

    End Sub


#End Region

End Class
