' Checks that each code the program takes from Gea is present, covering payment terms, invoice and
' order types, warehouse and accounting causals, accounts, absence types and exemptions. It does
' this by calling one helper per category with a code and a default description, mostly translated
' into the current language. The fields MessaggioErrore, InsertCodMancanti and TraduciDescTabelle
' are set at the start and read after all helper calls to pick one of three outcomes: translate
' the lists and save the configuration, report problems, or, on an automatic-insert pass, stop
' silently. In the report branch the user can approve inserting the missing codes, which reruns
' the whole check in insert mode.
Imports ClsB_Base
Imports ClsB_BaseUC.UCtxtNum
Imports System.Data.SqlClient
Imports ClsB_BaseUC_Gruppi
Imports LormeTo
Imports System.Windows

Partial Public Class SettingsWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Runs in three modes set by the arguments. (False, False) checks and reports. (False, True)
    ''' checks and then translates the lists and Gea labels. (True, any) only runs the helper calls,
    ''' because the block at 124 is skipped. The confirmation at 191 calls back with (True, False).
    ''' </summary>
    Public Sub VerificaImpostazioni(ByVal InsertAuto As Boolean, ByVal TraduciDesc As Boolean)
        ' Cleared first so that the text tested at 146 and 184 comes only from this run. The
        ' recursive insert pass clears it again.
        MessaggioErrore = ""
        ' The arguments are kept in fields, and the branches from 124 on test these fields rather
        ' than the parameters.
        InsertCodMancanti = InsertAuto
        TraduciDescTabelle = TraduciDesc
        '****************************************
        VerificaImpostazioni_Pagamenti(Gea.GBL_PAGAM_RIMDIR, Traduci("RIMESSA DIRETTA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Pagamenti(Gea.GBL_PAGAM_COMECONVENUTO, Traduci("COME CONVENUTO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Pagamenti(Gea.GBL_PAGAM_PAGATO, Traduci("P A G A T O", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Pagamenti(Gea.GBL_PAGAM_ACOMPENSAZIONE, Traduci("A COMPENSAZIONE", GlobalLanguage.Corrente, True, True, False))
        '****************************************
        VerificaImpostazioni_TipoFatture(Gea.GBL_TIPOFATTURA_FATTURA, Traduci("FATTURA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoFatture(Gea.GBL_TIPOFATTURA_FATTURAPROFORMA, Traduci("FATTURA PROFORMA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoFatture(Gea.GBL_TIPOFATTURA_NOTACREDITO, Traduci("NOTA DI CREDITO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoFatture(Gea.GBL_TIPOFATTURA_RICEVUTAFISCALE, Traduci("RICEVUTA FISCALE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoFatture(Gea.GBL_TIPOFATTURA_FATTURAFISCALE, Traduci("FATTURA FISCALE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoFatture(Gea.GBL_TIPOFATTURA_RICEVUTAFISCALE_SEGUEFATTURA, Traduci("RICEVUTA FISCALE SEGUE FATTURA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoFatture(Gea.GBL_TIPOFATTURA_SCONTRINO, Traduci("SCONTRINO FISCALE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoFatture(Gea.GBL_TIPOFATTURA_DDTFORN, Traduci("DDT ACQUISTO DA FORNITORE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoFatture(Gea.GBL_TIPOFATTURA_AUTOFATTURAESTERO, Traduci("AUTOFATTURA ESTERO", GlobalLanguage.Corrente, True, True, False))
        '****************************************
        VerificaImpostazioni_TipoOrdine(Gea.GBL_TIPOORDINE_PREVENTIVOCLIENTI, Traduci("PREVENTIVO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoOrdine(Gea.GBL_TIPOORDINE_PREVENTIVOFORNITORI, Traduci("RICHIESTA D'OFFERTA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoOrdine(Gea.GBL_TIPOORDINE_PROPOSTAORDINEVENDITA, Traduci("PROPOSTA D'ORDINE DI VENDITA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoOrdine(Gea.GBL_TIPOORDINE_PROPOSTAORDINEACQUISTO, Traduci("PROPOSTA D'ORDINE DI ACQUISTO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoOrdine(Gea.GBL_TIPOORDINE_ORDINE_PERRICERCA, Traduci("ORDINE PER RICERCA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoOrdine(Gea.GBL_TIPOORDINE_ORDINE, Traduci("ORDINE CLIENTE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_TipoOrdine(Gea.GBL_TIPOORDINE_ORDFOR, Traduci("ORDINE FORNITORE", GlobalLanguage.Corrente, True, True, False))
        '****************************************
        VerificaImpostazioni_CausMag(Gea.GBL_CAUSALI_VENDITA, Traduci("VENDITA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausMag(Gea.GBL_CAUSALI_VISIONE, Traduci("VISIONE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausMag(Gea.GBL_CAUSALI_ACQUISTO, Traduci("ACQUISTO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausMag(Gea.GBL_CAUSALI_LAVORAZIONE, Traduci("CONTO LAVORAZIONE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausMag(Gea.GBL_CAUSALI_PRESTAZIONI, Traduci("INTERVENTO TECNICO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausMag(Gea.GBL_CAUSALI_APERTURA, Traduci("APERTURA SCHEDA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausMag(Gea.GBL_CAUSALI_CHIUSURA, Traduci("CHIUSURA SCHEDA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausMag(Gea.GBL_CAUSALI_DIFFERENZA_INVENTARIALE, Traduci("DIFFERENZA INVENTARIALE", GlobalLanguage.Corrente, True, True, False))
        '****************************************
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_NSFATT, Traduci("NS.FATTURA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_NSACCREDITO, Traduci("NS.ACCREDITO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_CORRISPETTIVI, Traduci("REGISTR. CORRISPETTIVI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_VSFATT, Traduci("VS.FATTURA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_VSACCREDITO, Traduci("VS.ACCREDITO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_BOLLADOGANALE, Traduci("BOLLA DOGANALE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_AUTOFATTURAFOR, Traduci("VS. FATTURA INTRA/EXTRA SERV.", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_RIBA, Traduci("RIBA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_INSOLUTO, Traduci("INSOLUTO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_PAGAMENTO, Traduci("PAGAMENTO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_INCASSO, Traduci("INCASSO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_AMMORTAMENTO, Traduci("AMMORTAMENTO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_GIROCONTO, Traduci("GIROCONTO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_RATEI_ATTIVI, Traduci("RATEI ATTIVI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_RATEI_PASSIVI, Traduci("RATEI PASSIVI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_APERTURA, Traduci("APERTURA SCHEDA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_CausCont(Gea.GBL_CAUSCONT_CHIUSURA, Traduci("CHIUSURA SCHEDA", GlobalLanguage.Corrente, True, True, False))
        '****************************************
        VerificaImpostazioni_VerificaConti(Gea.GBL_MASTROCLIENTE, Traduci("CLIENTI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_MASTROFORNITORE, Traduci("FORNITORI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_MASTROBANCHE, Traduci("BANCHE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_MASTROPORTAFOGLIOEFFETTI, Traduci("PORTAFOGLIO EFFETTI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_MASTRO_CONTIORDINE, Traduci("CONTI D'ORDINE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTRVEN, Traduci("VENDITE GENERICHE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTRACQ, Traduci("ACQUISTI GENERICI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOCASSA, Traduci("CASSA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOSPESETRASP, Traduci("SPESE TRASPORTO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOSPESEIMB, Traduci("SPESE IMBALLO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOSPESEMONTAGGIO, Traduci("SPESE MONTAGGIO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOSPESEINCASSO, Traduci("SPESE INCASSO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOSPESECOMMISSIONIBANCA, Traduci("SPESE BANCARIE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOSPESERIST, Traduci("SPESE RISTORANTI E ALBERGHI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOCONTRCONAI, Traduci("CONTRIBUTI CONAI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOIVAERARIO, Traduci("ERARIO C/IVA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOIVAVEND, Traduci("IVA VENDITE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOIVAACQ, Traduci("IVA ACQUISTI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOIVA_DIFFLIQ, Traduci("DIFF.LIQ.IVA / IVA IN SOSP", GlobalLanguage.Corrente, True, True, False))
        ' These three calls pass a literal description with no Traduci call. Their default text
        ' stays in Italian whatever GlobalLanguage.Corrente is.
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOEFFETTIDAPRES, "EFFETTI DA PRESENTARE")
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTORITACCVEND, "RITENUTE D'ACCONTO SU FATTURE EMESSE")
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTORITACCACQ, "RITENUTE D'ACCONTO DA VERSARE")
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTORITCASSAPROF_VEND, Traduci("RITENUTE CASSA PROFESSINISTI SU FATTURE EMESSE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTORITCASSAPROF_ACQ, Traduci("RITENUTE CASSA PROFESSINISTI DA VERSARE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOCORRISPETTIVI, Traduci("CORRISPETTIVI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOOMAGGI, Traduci("OMAGGI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTODIFFCAMBI, Traduci("DIFFERENZA CAMBI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOINTERESSIPASSIVI, Traduci("INTERESSI PASSIVI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOPROFPERD, Traduci("PROFITTI E PERDITE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOBILAPERT, Traduci("BILANCIO DI APERTURA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOBILCHIUS, Traduci("BILANCIO DI CHIUSURA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOPERDITE_E, Traduci("PERDITA D'ESERCIZIO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOUTILE_E, Traduci("UTILE D'ESERCIZIO", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOPERDITE_EP, Traduci("PERDITA D'ESERCIZIO PRECEDENTE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOUTILE_EP, Traduci("UTILE D'ESERCIZIO PRECEDENTE", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTORATEI_ATTIVI, Traduci("RATEI ATTIVI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTORISCONTI_ATTIVI, Traduci("RISCONTI ATTIVI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTORATEI_PASSIVI, Traduci("RATEI PASSIVI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTORISCONTI_PASSIVI, Traduci("RISCONTI PASSIVI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOABBUONI_ATTIVI, Traduci("ABBUONI ATTIVI", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_VerificaConti(Gea.GBL_CONTOABBUONI_PASSIVI, Traduci("ABBUONI PASSIVI", GlobalLanguage.Corrente, True, True, False))
        '****************************************
        VerificaImpostazioni_Assenze(Gea.GBL_ASS_FERIE, Traduci("Ferie", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Assenze(Gea.GBL_ASS_PERMESSI, Traduci("Permesso", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Assenze(Gea.GBL_ASS_SCIOPERI, Traduci("Sciopero", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Assenze(Gea.GBL_ASS_MALATTIA, Traduci("Malattia", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Assenze(Gea.GBL_ASS_MALATTIAPROF, Traduci("Malattia Professionale", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Assenze(Gea.GBL_ASS_INFORTUNIO, Traduci("Infortunio", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Assenze(Gea.GBL_ASS_ASPETTATIVA100, Traduci("ASPETTATIVA", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Assenze(Gea.GBL_ASS_ASPETTATIVA30, Traduci("ASPETTATIVA 30%", GlobalLanguage.Corrente, True, True, False))
        VerificaImpostazioni_Assenze(Gea.GBL_ASS_RECUPFERIE_AP, Traduci("Recupero Ferie Anno Prec.", GlobalLanguage.Corrente, True, True, False))
        '****************************************
        VerificaImpostazioni_Esenz(Gea.GBL_ESENZ_ART15, Traduci("Escl.Art.15", GlobalLanguage.Corrente, True, True, False), "N1")
        VerificaImpostazioni_Esenz(Gea.GBL_ESENZ_ART8C, Traduci("EsenteArt.8/C", GlobalLanguage.Corrente, True, True, False), "N4")
        VerificaImpostazioni_Esenz(Gea.GBL_ESENZ_FORFETTARIO, Traduci("NonImp.Forfetario", GlobalLanguage.Corrente, True, True, False), "N2")
        VerificaImpostazioni_Esenz(Gea.GBL_ESENZ_FUORICAMPO, Traduci("FuoriCampoIVA", GlobalLanguage.Corrente, True, True, False), "N2")
        '****************************************
        If InsertCodMancanti = False Then
            ' Translation mode ends after saving the configuration and shows no report, even if
            ' MessaggioErrore holds text from the helper calls.
            If TraduciDescTabelle = True Then
                ' The payment table is named as a literal string, while the other lists come from
                ' Gea fields.
                VerificaImpostazioni_TraduciTabellaPagam("TA_PAGAM")
                VerificaImpostazioni_TraduciListe(Gea.GBL_LISTE_PORTO)
                VerificaImpostazioni_TraduciListe(Gea.GBL_LISTE_RESA)
                VerificaImpostazioni_TraduciListe(Gea.GBL_LISTE_TIPOARTICOLO)
                VerificaImpostazioni_TraduciListe(Gea.GBL_LISTE_TIPOLOGIAANAG)
                VerificaImpostazioni_TraduciListe(Gea.GBL_LISTE_TIPOLOGIACONTO)
                VerificaImpostazioni_TraduciListe(Gea.GBL_LISTE_STATOORDINE)
                ' These Gea labels are overwritten in place with their translation. Running
                ' translation mode a second time feeds the already translated text back into
                ' Traduci.
                Gea.GBL_LISTE_TIPOLOGIAANAG_AGENTE = Traduci(Gea.GBL_LISTE_TIPOLOGIAANAG_AGENTE, GlobalLanguage.Corrente, True, True, False)
                Gea.GBL_LISTE_TIPOLOGIAANAG_VETTORE = Traduci(Gea.GBL_LISTE_TIPOLOGIAANAG_VETTORE, GlobalLanguage.Corrente, True, True, False)


                Gea.GBL_STATOORDINE_INLAVORAZIONE = Traduci(Gea.GBL_STATOORDINE_INLAVORAZIONE, GlobalLanguage.Corrente, True, True, False)
                Gea.GBL_STATOORDINE_PRONTO = Traduci(Gea.GBL_STATOORDINE_PRONTO, GlobalLanguage.Corrente, True, True, False)
                Gea.GBL_STATOORDINE_EVASO = Traduci(Gea.GBL_STATOORDINE_EVASO, GlobalLanguage.Corrente, True, True, False)
                Gea.GBL_STATOORDINE_SOSPESO = Traduci(Gea.GBL_STATOORDINE_SOSPESO, GlobalLanguage.Corrente, True, True, False)

                ' Called once, after all in-memory labels have been replaced, so the saved
                ' configuration holds the translated values together.
                Gea.SaveConfig()
            Else
                ' True only when the helper checks left text in MessaggioErrore. Its value is
                ' fixed before the folder and code-length messages are added, so those messages
                ' alone never trigger the offer to insert codes.
                Dim DaInserireCodici As Boolean
                DaInserireCodici = False
                ' For example, if the helpers left "X" in the message, it becomes "X" plus a
                ' newline and the flag becomes True. A later folder message is then appended on
                ' the next line.
                If MessaggioErrore <> "" Then
                    MessaggioErrore = MessaggioErrore & vbNewLine
                    DaInserireCodici = True
                End If
                ' VerificaCartelle returns an empty string when it has nothing to report.
                ' Otherwise its text is appended, followed by a newline.
                Dim DirMsg As String = VerificaCartelle()
                If DirMsg <> "" Then MessaggioErrore = MessaggioErrore & DirMsg & vbNewLine

                ' The check runs only when a minimum customer/supplier code length above zero is
                ' set. With GBL_MINCAR_ANAG = 6, any AN_COD of length 1 to 5 matches, because
                ' LEN(AN_COD) < 6.
                If Gea.GBL_MINCAR_ANAG > 0 Then
                    Try
                        ' The limit is formatted by CSQL as a number and joined straight into the
                        ' SQL text.
                        Dim Tmp As String = "SELECT AN_COD FROM AN_ANAG WHERE LEN(AN_COD) < " & CSQL(Gea.GBL_MINCAR_ANAG, ConvSQL.Numero, False)
                        ' The reader is built and opened with empty or Nothing connection
                        ' arguments; only the query text is given.
                        Dim myRd As New DBReader(Nothing, Nothing, "", False, Nothing, True)
                        myRd.Open("", Nothing, Tmp, False, Nothing)
                        ' The loop exits after the first row. One short code or hundreds produce
                        ' the same single line in the message, which points to the separate
                        ' data-consistency tool for the full list.
                        While myRd.Read
                            MessaggioErrore = MessaggioErrore & "Ci sono Codici Clienti/Fornitori la cui lunghezza è inferiore a quanto indicato. Usare 'Verifica incongruenza Dati' per conoscerne l'elenco." & vbNewLine
                            Exit While
                        End While
                        myRd.Close()
                        myRd = Nothing
                    Catch ex As Exception

                    End Try
                End If

                ' Same check for article codes in MA_ANAG against GBL_MINCAR_MAGA, with one
                ' message however many codes are short and errors ignored.
                If Gea.GBL_MINCAR_MAGA > 0 Then
                    Try
                        Dim Tmp As String = "SELECT MA_COD FROM MA_ANAG WHERE LEN(MA_COD) < " & CSQL(Gea.GBL_MINCAR_MAGA, ConvSQL.Numero, False)
                        Dim myRd As New DBReader(Nothing, Nothing, "", False, Nothing, True)
                        myRd.Open("", Nothing, Tmp, False, Nothing)
                        While myRd.Read
                            MessaggioErrore = MessaggioErrore & "Ci sono Codici Articoli la cui lunghezza è inferiore a quanto indicato. Usare 'Verifica incongruenza Dati' per conoscerne l'elenco." & vbNewLine
                            Exit While
                        End While
                        myRd.Close()
                        myRd = Nothing
                    Catch ex As Exception

                    End Try
                End If
                ' There are three outcomes. Empty text shows success. Missing codes from the
                ' helpers (DaInserireCodici) lead to a yes/no question. Only folder or code-length
                ' problems show the text as a plain message.
                If MessaggioErrore <> "" Then
                    If DaInserireCodici = True Then
                        Dim msg As String = ""
                        ' The question lists the whole MessaggioErrore text, so any folder or
                        ' code-length lines appear under the "missing codes" heading as well.
                        msg = msg & "I seguenti codici non sono presenti in tabella. Si vuole inserirli ?" & vbNewLine
                        msg = msg & vbNewLine
                        msg = msg & MessaggioErrore
                        ' The default button is Button2 (No), so pressing Enter declines the
                        ' insertion.
                        If Wpf_MessageBox(msg, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then
                            ' Reruns every helper with InsertAuto True and TraduciDesc False. That
                            ' run resets MessaggioErrore and stops at 124, so no message confirms
                            ' what was inserted.
                            VerificaImpostazioni(True, False)
                        End If
                    Else
                        ' This branch is reached only when the helpers reported nothing, so the
                        ' text holds just folder or short-code lines.
                        Messaggio(MessaggioErrore, "", True, False, False)
                    End If
                Else
                    ' The first line of the success message is shown untranslated, while the
                    ' second goes through Traduci.
                    Messaggio("Operazione eseguita correttamente" & vbNewLine & Traduci("Nessun problema riscontrato", GlobalLanguage.Corrente, True, True, False), "", True, False, False)
                End If
            End If
        End If
    End Sub
End Class
