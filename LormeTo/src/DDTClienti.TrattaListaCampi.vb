' Binds every header field of a customer transport document to its database column by calling the
' inherited TrattaCampi routine once per field, always passing the same mode and the shared
' ListFields collection. The mode in TIPO decides the direction of the exchange. The blob block
' near the end packs values before the TB_BLOB call when saving and unpacks them after it when
' loading, so one list of calls serves both directions. Labels for the sales, technician and
' transport fields switch on sIntestazioneGriglie, and total captions depend on
' VisualizzaPrezziVendita. The document totals are bound to computed SQL expressions rather than
' plain column names.
Imports ClsB_Base
Imports ClsB_Base.DBClass
Imports ClsB_Base.Funzioni
Imports ClsB_Base.Costanti
Imports ClsB_Base.Declare

Partial Public Class DDTClienti
    Inherits Documenti

    ' Field lengths of the amounts (as the other amount fields, 11) and of the memo fields (32000).
    Private Const MaxCurLen As Integer = 11
    Private Const MaxMemosLen As Integer = 32000

    ''' <summary>
    ''' Runs the whole field list in one pass for the mode in TIPO. Each call passes a column name
    ''' (or an aliased SQL expression), the member it pairs with, a value in the default position, a
    ''' length and, for most fields, a text whose first line is a short label followed by help
    ''' lines. The same sequence runs for every mode, so adding, removing or reordering a field
    ''' changes loading and saving together. The only mode-specific code is the blob block near the
    ''' end.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        ' The year and the date fields pass the literal 32000 as length, the same value as
        ' MaxMemosLen, so the length slot sets no real limit for these non-text values. The
        ' enumerated fields pass MaxMemosLen itself for the same purpose.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_ANNO_ES", Me.Num_Es.Anno, Now.Year, 32000)
        ' Series, number, extension and issue date all go through members of Num_Es and together
        ' make up the document number. The series is limited to a single character and starts
        ' empty.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_TIPO_ES", Me.Num_Es.Serie, "", 1, "Serie" & vbCrLf & _
                         "Serie di numerazione associata al tipo di documento emesso" & vbCrLf & _
                         "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbCrLf & _
                         "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbCrLf & _
                         "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno")
        ' The number defaults to 0 with ten positions; its help text is repeated word for word by
        ' the extension call that follows.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_NUMERO_ES", Me.Num_Es.Numero, 0, 10, "Numero Documento" & vbCrLf & _
                         "Numero ed estensione del documento" & vbCrLf & _
                         "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        ' The extension is text up to 50 characters; only the first line of its text, the label,
        ' differs from the number's.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_TIPOEXT_ES", Me.Num_Es.Ext, "", 50, "Estensione" & vbCrLf & _
                         "Numero ed estensione del documento" & vbCrLf & _
                         "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        ' The issue date defaults to Now, time of day included, while the registration date on the
        ' next call defaults to Now.Date. At 15:30, for example, the first holds 15:30 and the
        ' second holds 00:00 of the same day.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_DATABOL_ES", Me.Num_Es.Data, Now, 10, "Data Documento" & vbCrLf & _
                         "Data in cui è stato emesso il documento")
        ' TB_DATABOL is paired with DataReg, not with Num_Es.Data, and no label or help text is
        ' passed for it.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_DATABOL", Me.DataReg, Now.Date, 32000)
        ' The causal code is two characters long and its default comes from
        ' GetGBL_CAUSALI_VENDITA() at the moment of the call.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_CAUSALE", Me.Causale, GetGBL_CAUSALI_VENDITA(), 2, "Cod.Causale" & vbCrLf & _
                         "Causale di Movimentazione di Magazzino (o di Contabilità)" & vbCrLf & _
                         "In base alla causale è possibile definire se deve essere movimenta il carico e/o lo scarico" & vbCrLf & _
                         "Per maggiori dettagli sull'operatività si veda come sono definite le causali in 'Gestione Tabelle'")
        ' The column name TA_DESCRI is reused for causale, payment, project and exemption
        ' descriptions. The table argument after the label (TA_CAUSALE here) is the only thing
        ' that tells these four calls apart. The trailing True is the same flag the computed
        ' totals pass in that position.
        Call TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.Causale_Desc, "", 30, "Causale", "TA_CAUSALE", "", True)

		' Cliente Fatturazione
		'--------------------------------
		Call TrattaCampi(TIPO, Me.ListFields, "TB_CLIFAT", Me.CliForFat, "", 5, "Cod.Dest.Fattura" & vbCrLf & _
						 "Cliente destinatario (o fornitore mittente) del documento")
        ' The invoicing customer's name comes from AN_RAGSOC of AN_ANAG with the same trailing
        ' flag as the other lookups. Its length slot is 5, equal to the customer code above rather
        ' than the 30 used by the other descriptions.
        Call TrattaCampi(TIPO, Me.ListFields, "AN_RAGSOC", Me.CliForFat_Desc, "", 5, "Cliente Dest. Fattura", "AN_ANAG", "", True)

        ' Cliente Destinazione Merce
        '--------------------------------
        Call TrattaCampi(TIPO, Me.ListFields, "TB_CLISPED", Me.CliForDest, "", 5, "Cod.Dest.Merce" & vbCrLf & _
                         "Sede di destinazione del materiale" & vbCrLf & _
                         "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
                         "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
                         "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
                         "- Inserire la destinazione direttamente sul documento")
        ' Destination address fields bind to members of DatiAnagSped and share one help text, with
        ' only the first line changing as label. RAGSOC2 and INDI2 start their text with vbCrLf,
        ' so their label line is empty and only the shared help lines follow.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_RAGSOC", Me.DatiAnagSped.RagSoc, "", 30, "Destinazione Merce" & vbCrLf & _
                         "Sede di destinazione del materiale" & vbCrLf & _
                         "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
                         "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
                         "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
                         "- Inserire la destinazione direttamente sul documento")
        ' ------------------------------------------------------------------
        Call TrattaCampi(TIPO, Me.ListFields, "TB_RAGSOC2", Me.DatiAnagSped.RagSoc2, "", 30, vbCrLf & _
            "Sede di destinazione del materiale" & vbCrLf & _
            "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
            "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
            "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
            "- Inserire la destinazione direttamente sul documento")
        ' The street line and its second line are both capped at 30 characters, like the company
        ' name lines.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_INDI", Me.DatiAnagSped.Indi, "", 30, "Indirizzo" & vbCrLf & _
                         "Sede di destinazione del materiale" & vbCrLf & _
                         "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
                         "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
                         "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
                         "- Inserire la destinazione direttamente sul documento")
        ' ------------------------------------------------------------------
        Call TrattaCampi(TIPO, Me.ListFields, "TB_INDI2", Me.DatiAnagSped.Indi2, "", 30, vbCrLf & _
            "Sede di destinazione del materiale" & vbCrLf & _
            "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
            "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
            "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
            "- Inserire la destinazione direttamente sul documento")
        ' CAP defaults to the number 0 with five positions. The separate TB_ZIP call holds a
        ' postal code as text up to 10 characters, so a code that is not purely numeric belongs
        ' there rather than in CAP.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_CAP", Me.DatiAnagSped.CAP, 0, 5, "CAP" & vbCrLf & _
                         "Sede di destinazione del materiale" & vbCrLf & _
                         "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
                         "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
                         "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
                         "- Inserire la destinazione direttamente sul documento")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_ZIP", Me.DatiAnagSped.Zip, "", 10, "Zip Code" & vbCrLf & _
                         "Sede di destinazione del materiale" & vbCrLf & _
                         "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
                         "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
                         "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
                         "- Inserire la destinazione direttamente sul documento")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_COM", Me.DatiAnagSped.Com, "", 30, "Comune" & vbCrLf & _
                         "Sede di destinazione del materiale" & vbCrLf & _
                         "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
                         "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
                         "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
                         "- Inserire la destinazione direttamente sul documento")
        ' The province is limited to two characters, the length of an Italian province
        ' abbreviation.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_PROV", Me.DatiAnagSped.Prov, "", 2, "Provincia" & vbCrLf & _
                         "Sede di destinazione del materiale" & vbCrLf & _
                         "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
                         "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
                         "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
                         "- Inserire la destinazione direttamente sul documento")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_NAZ", Me.DatiAnagSped.Naz, "", 20, "Nazione" & vbCrLf & _
                         "Sede di destinazione del materiale" & vbCrLf & _
                         "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
                         "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
                         "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
                         "- Inserire la destinazione direttamente sul documento")
        ' The operating-site code is three characters and reuses the destination help block after
        ' its own first sentence.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_CODSEDEOP", Me.CodSedeOp, "", 3, "Cod.Sede Operativa" & vbCrLf & _
                         "Identificativo della sede dell'indirizzo alternativoSede di destinazione del materiale" & vbCrLf & _
                         "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & _
                         "- Inserire un secondo codice anagrafica cliente" & vbCrLf & _
                         "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & _
                         "- Inserire la destinazione direttamente sul documento")
        ' The operator is bound with no label or help text, like the year and the registration
        ' date.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_OPERATORE", Me.Operatore, "", 2)

        ' Magazzino
        '------------------------------------------
        Call TrattaCampi(TIPO, Me.ListFields, "TB_MAGAZ", Me.Magaz, GetGBL_MAGAZ(), 5, "Cod.Mag.Scarico" & vbCrLf & _
                         "Magazzino di Provenienza della merce da consegnare" & vbCrLf & _
                         "Solitamente corrisponde al magazzino principale")

		' Addetto Vendite / Tecnico / Vs.Riferimento/Difetto
		'--------------------------------------------------------
		Dim StTecnImpegnato As String = "Addetto Vendita/Intervento"
		Dim StTecVsRifDifettoSegn As String = "Vs.Riferimento/Difetto"
		Dim StTecVsRifInizioIntervento As String = "Inizio Trasporto/Intervento"
		Dim StTecVsRifOrarioIntervento As String = "Resa/Orario"

		' sIntestazioneGriglie selects the wording. "DDT" keeps transport wording, "INT" switches
		' to intervention wording, and any other value keeps the combined labels set just above.
		' For example, with "INT" the TB_VSRIF call gets "Difetto Segnalato" as its first line,
		' while with "DDT" it gets "Vs.Riferimento".
		Select Case sIntestazioneGriglie
			Case "DDT"
				StTecnImpegnato = "Addetto Vendita"
				StTecVsRifDifettoSegn = "Vs.Riferimento"
				StTecVsRifInizioIntervento = "Inizio Trasporto"
				StTecVsRifOrarioIntervento = "Resa"
			Case "INT"
				StTecnImpegnato = "Tecnico"
				StTecVsRifDifettoSegn = "Difetto Segnalato"
				StTecVsRifInizioIntervento = "Data Intervento"
				StTecVsRifOrarioIntervento = "Orario Intervento"
		End Select

		' Only the first line of these four texts depends on the header; the help lines after
		' vbCrLf stay the same whatever the value of sIntestazioneGriglie.
		Call TrattaCampi(TIPO, Me.ListFields, "TB_DIPENDENTE", Me.Dipendente, "", 20, StTecnImpegnato & vbCrLf & _
						 "Persona interna che ha gestito la vendita, l'intervento o la consegna")
		Call TrattaCampi(TIPO, Me.ListFields, "TB_VSRIF", Me.VsRif, "", 50, StTecVsRifDifettoSegn & vbCrLf & _
						 "Codice Identificativo con cui il cliente/fornitore riconosce il documento" & vbCrLf & _
						 "Informazione solitamente facoltativa che ha lo scopo di aiutare la controparte nella ricerca del documento")
		' The transport start defaults to Now including the time, matching its help text, which
		' asks for date and time. Its length slot is 32000, as for the other date fields.
		Call TrattaCampi(TIPO, Me.ListFields, "TB_INIZIOTRASP", Me.InizioTrasp, Now, 32000, StTecVsRifInizioIntervento & vbCrLf & _
						 "Data e Ora di Inizio Trasporto/Intervento")
		' The Resa column is text up to 20 characters; under the intervention wording the same
		' column carries the intervention time label.
		Call TrattaCampi(TIPO, Me.ListFields, "TB_RESA", Me.Resa, "", 20, StTecVsRifOrarioIntervento & vbCrLf & _
						 "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")


		' Varie
		'-----------------------------------
		Call TrattaCampi(TIPO, Me.ListFields, "TB_NOTE", Me.Note, "", MaxMemosLen, "Note" & vbCrLf & _
						 "Note libere da stampare sul documento, solitamente al fondo")
        ' The two note fields use MaxMemosLen. Apart from them and the blob, no text field in this
        ' list goes beyond 60 characters except the 250-character agreed payment.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_NOTEDOC", Me.NoteDoc, "", MaxMemosLen, "Note Voci Documento" & vbCrLf & _
                        "'Note su Corpo Documento' possono essere stampate nello spazio dedicato alle righe del documento (prima e/o dopo l'elenco degli articoli)" & vbCrLf & _
                        "Le note presenti sulle righe articoli, di norma stampate sotto l'articolo di riferimento, possono non essere stampate")
        ' Raggruppamento Fatture
        '-------------------------------------------------------
        Call TrattaCampi(TIPO, Me.ListFields, "TB_RAGGRBOLLE", Me.RAGGRBOLLE, GEA_TipoRaggruppamentoDDT.UnaFatturaPerTuttiDDT, _
                         MaxMemosLen, "Raggr.DDT" & vbCrLf & _
                         "Indica come eseguire il raggruppamento dei Documenti di Trasporto sulle fatture a fine mese" & vbCrLf & _
                         "Le modalità di raggruppamento di tutti i DDT su un'unica fattura (consigliata) genera una sola fattura per cliente" & vbCrLf & _
                         "In alternativa possono essere create tante fatture quanti sono i documenti emessi" & vbCrLf & _
                         "oppure un documento per ogni sede di spedizione merce (in questo caso deve essere prevsto un codice specifico, non è sufficiente modificare l'indirizzo)" & vbCrLf & _
                         "o ancora una fattura per ogni progetto indicato sui DDT" & vbCrLf & _
                         "Oppure può essere definita una azienda Capofila del Gruppo avente codice XXXX0 che riceverà tutte le fatture che sarebbero destinate ai codici XXXXX")

        ' Pagamento e Banca d'Appoggio
        '--------------------------------------------------------------------------------------------------------                        
        Call TrattaCampi(TIPO, Me.ListFields, "TB_PAGAM", Me.Pagam, "", 3, "Cod.Pagamento" & vbCrLf & _
                         "Se nella lista non è prevista la scadenza è possibile usare la voce 'Come Convenuto'" & vbCrLf & _
                         "In questo modo sarà possibile definire liberamente scadenze ed importi")
        ' The payment description is read from TA_PAGAM. The agreed-payment text on the next call
        ' holds up to 250 characters for terms not in the list.
        Call TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.Pagam_Desc, "", 30, "Pagamento", "TA_PAGAM", "", True)
        Call TrattaCampi(TIPO, Me.ListFields, "TB_PAGAMCONV", Me.PagamConv, "", 250, "Pagamento Convenuto" & vbCrLf & _
                         "Se nella lista non è prevista la scadenza è possibile usare la voce 'Come Convenuto'" & vbCrLf & _
                         "In questo modo sarà possibile definire liberamente scadenze ed importi")

        ' The bank help text is built once in s and passed only to TB_BANCAAPP, which binds the
        ' Banca member of BancaAppoggio; no other bank coordinate is bound in this list.
        Dim s As String = "Banca d'Appoggio" & vbCrLf & _
                "Indicare la banca e le coordinate su cui si desidera ricevere l'accredito oppure la banca del cliente se il pagamento avviene per Ri.Ba. "
        Call TrattaCampi(TIPO, Me.ListFields, "TB_BANCAAPP", Me.BancaAppoggio.Banca, "", 50, s)

        ' Progetto
        '--------------------------------------------------------------------------------------------------------
        Call TrattaCampi(TIPO, Me.ListFields, "TB_PROGETTO", Me.Progetto, "", 10, "Cod.Progetto" & vbCrLf & _
                         "Il progetto serve per collegare tra loro diversi documenti" & vbCrLf & _
                         "Per un'impresa edile il progetto può essere un cantiere, per una società informatica un software, ecc." & vbCrLf & _
                         "Serve anche per il raggruppamento di entrate e uscite al fine di determinare un budget" & vbCrLf & _
                         "Può essere usato in modo differente in base alla metodologia adottata in azienda" & vbCrLf & _
                         "E' liberamente gestibile dall'azienda utente secondo proprie regole commerciali")
        ' The project description is read from TA_PROGETTI, the third of the four TA_DESCRI
        ' lookups.
        Call TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.Progetto_Desc, "", 30, "Progetto", "TA_PROGETTI", "", True)

		' Lingua e IVA
		'-------------------------------------------------------------
		Call TrattaCampi(TIPO, Me.ListFields, "TB_LINGUA", Me.Lingua, GlobalLanguage.Nessuno, MaxMemosLen, "Lingua" & vbCrLf & _
						 "Lingua utilizzata sui documenti emessi")

		' Exemption code, its TA_ESENZ description and the VAT rate are all members of Iva. The
		' rate defaults to 0 with five positions.
		Call TrattaCampi(TIPO, Me.ListFields, "TB_ESENZ", Me.Iva.Esenz, "", 3, "Cod.Esenzione" & vbCrLf & _
						 "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbCrLf & _
						 "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella")
		Call TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.Iva.Esenz_Desc, "", 30, "Esenzione", "TA_ESENZ", "", True)
		Call TrattaCampi(TIPO, Me.ListFields, "TB_PERCIVA", Me.Iva.PercIVA, 0, 5, "%IVA" & vbCrLf & _
						 "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e delle scritture contabili" & vbCrLf & _
						 "Deve essere indicata solo se diversa dal regime di IVA ordinario")

		' The currency code defaults to GetGBL_EURO() and allows four characters, one more than a
		' three-letter ISO currency code.
		Call TrattaCampi(TIPO, Me.ListFields, "TB_VALUTA", Me.Valuta, GetGBL_EURO(), 4, "Divisa" & vbCrLf & "Codice della divisa usata per impostazione predefinita (EUR)")

		' Agente e SubAgente
		'--------------------------------------------------------
		Call TrattaCampi(TIPO, Me.ListFields, "TB_AGENTE", Me.Agente, "", 5, "Cod.Agente" & vbCrLf & _
						 "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbCrLf & _
						 "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente")
		' The subagent and reporter codes reuse the agent's help text; all three are five
		' characters with an empty default.
		Call TrattaCampi(TIPO, Me.ListFields, "TB_SUBAGENTE", Me.SubAgente, "", 5, "Cod.SubAgente" & vbCrLf & _
						 "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbCrLf & _
						 "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente")
		Call TrattaCampi(TIPO, Me.ListFields, "TB_SEGNALATORE", Me.SEGNALATORE, "", 5, "Cod.Segnalatore" & vbCrLf & _
						 "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbCrLf & _
						 "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente")

		' Spese Aggiuntive
		'----------------------------------------------------------------
		Call TrattaCampi(TIPO, Me.ListFields, "TB_SCONTOAGG", Me.ScontoAgg, 0, 5, "Sconto Aggiuntivo" & vbCrLf & _
						 "Sconto aggiuntivo sul totale fattura" & vbCrLf & _
						 "Negli altri documenti (offerte,ordini,DDT) questo valore non viene considerato ai fini del calcolo del documento" & vbCrLf & _
						 "ma è presente nelle diverse schede affinchè, se valorizzato, possa essere riportato in fattura." & vbCrLf & _
						 "Qualora la fattura fosse generata da diversi DDT/Ordini verrà considerato solo il valore presente nel primo DDT/Ordine")

        ' The charge amounts use MaxCurLen and put "{0:n2}" in the twelfth argument, leaving the
        ' four arguments between label and format empty. n2 shows two decimals with group
        ' separators, so 1234.5 appears as 1,234.50 under an English culture and 1.234,50 under an
        ' Italian one.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_SPTRASP", Me.SpTrasp, 0, MaxCurLen, "S.Trasporto" & vbCrLf & _
                         "Spese addebitate al cliente, di natura diversa e liberamente utilizzabili" & vbCrLf & _
                         "Se inserite negli ordini o nei DDT vengono riportate in cascata secondo logiche diverse" & vbCrLf & _
                         "Dagli ordini vengono riportate solo attraverso l'importazione completa del documento" & vbCrLf & _
                         "Dai DDT alle fatture sono sommate tutte le spese presenti nei vari documenti" & vbCrLf & _
                         "ad eccezione delle spese bancarie che sono uniche e legate al tipo pagamento" & vbCrLf & _
                         "Se si vuole ottenere un comportamento differente inserire la voce di spesa nelle righe", , , , , "{0:n2}")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_SPIMB", Me.SpImb, 0, MaxCurLen, "Sp.Imballo" & vbCrLf & _
                         "Spese addebitate al cliente, di natura diversa e liberamente utilizzabili" & vbCrLf & _
                         "Se inserite negli ordini o nei DDT vengono riportate in cascata secondo logiche diverse" & vbCrLf & _
                         "Dagli ordini vengono riportate solo attraverso l'importazione completa del documento" & vbCrLf & _
                         "Dai DDT alle fatture sono sommate tutte le spese presenti nei vari documenti" & vbCrLf & _
                         "ad eccezione delle spese bancarie che sono uniche e legate al tipo pagamento" & vbCrLf & _
                         "Se si vuole ottenere un comportamento differente inserire la voce di spesa nelle righe", , , , , "{0:n2}")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_SPMONTAGGIO", Me.SpMontaggio, 0, MaxCurLen, "S.Montaggio" & vbCrLf & _
                         "Spese addebitate al cliente, di natura diversa e liberamente utilizzabili" & vbCrLf & _
                         "Se inserite negli ordini o nei DDT vengono riportate in cascata secondo logiche diverse" & vbCrLf & _
                         "Dagli ordini vengono riportate solo attraverso l'importazione completa del documento" & vbCrLf & _
                         "Dai DDT alle fatture sono sommate tutte le spese presenti nei vari documenti" & vbCrLf & _
                         "ad eccezione delle spese bancarie che sono uniche e legate al tipo pagamento" & vbCrLf & _
                         "Se si vuole ottenere un comportamento differente inserire la voce di spesa nelle righe", , , , , "{0:n2}")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_SPINCASSO", Me.SpIncasso, 0, MaxCurLen, "Sp.Incasso" & vbCrLf & _
                         "Spese addebitate al cliente, di natura diversa e liberamente utilizzabili" & vbCrLf & _
                         "Se inserite negli ordini o nei DDT vengono riportate in cascata secondo logiche diverse" & vbCrLf & _
                         "Dagli ordini vengono riportate solo attraverso l'importazione completa del documento" & vbCrLf & _
                         "Dai DDT alle fatture sono sommate tutte le spese presenti nei vari documenti" & vbCrLf & _
                         "ad eccezione delle spese bancarie che sono uniche e legate al tipo pagamento" & vbCrLf & _
                         "Se si vuole ottenere un comportamento differente inserire la voce di spesa nelle righe", , , , , "{0:n2}")
        ' The CONAI percentage uses length 5 and no format string, unlike the amounts around it.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_PERCCONAI", Me.PercConai, 0, 5, "% CONAI" & vbCrLf & _
                         "Il costo del contributo CONAI viene calcolato in relazione all'imballo associato al prodotto" & vbCrLf & _
                         "Al cliente è possibile addebitare una percentuale del costo totale del contributo" & vbCrLf & _
                         "Sulla riga del documento vengono calcolati, ma sono modificabili, il contributo totale e quanto addebitato al cliente")
        ' The advance uses the same amount length and two-decimal format as the charges above.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_PAGATO", Me.AnticipoPagato, 0, MaxCurLen, "Anticipo/Compensazione" & vbCrLf & _
                         "Importi da non riportatare sullo scadenziario" & vbCrLf & _
                         "Può contenere Anticipi già incassati/pagati o importi da compensare con altri debiti/crediti " & vbCrLf & _
                         "Qualora non sia già stata eseguita precedentemente, dovrà essere creata a mano una scrittura di prima nota per registrare il suddetto anticipo", , , , , "{0:n2}")

        '********** Trasporto

        Call TrattaCampi(TIPO, Me.ListFields, "TB_MEZZO", Me.Mezzo, GEA_TrasportoACuraDel.Mittente, MaxMemosLen, "Trasporto a cura del" & vbCrLf & _
                         "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        ' The carrier is a five-character code with an empty default.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_VETTORE", Me.Vettore, "", 5, "Cod.Vettore" & vbCrLf & _
                         "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_PORTO", Me.Porto, "", 20, "Porto" & vbCrLf & _
                         "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_VIA", Me.Via, "", 30, "Mezzo di Spedizione" & vbCrLf & _
                         "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")

        ' The delivery date defaults to Now with its time and uses the date length 32000, like the
        ' transport start.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_DATACONS", Me.DataCons, Now, 32000, "Data Consegna" & vbCrLf & _
                         "Data di consegna della merce qualora il viaggio abbia durata di diversi giorni")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_ASPETTO", Me.AspettoBeni, "", 50, "Aspetto Esteriore dei Beni" & vbCrLf & _
                         "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        ' Packages and weight both default to 0 with seven positions and no format string.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_NCOLLI", Me.NColli, 0, 7, "Colli" & vbCrLf & _
                         "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_PESO", Me.Peso, 0, 7, "Peso Kg" & vbCrLf & _
                         "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")

        ' One hint line is appended under each of the six transport-sheet labels below. Principal,
        ' loader and goods owner default to GetCOMPANY_NAME(), while driver and compiler start
        ' empty.
        Dim HintTrasp As String = "Informazioni necessarie affinchè il DDT sia valido anche come Scheda di Trasporto"
        Call TrattaCampi(TIPO, Me.ListFields, "TB_TRASP_COMMITTENTE", Me.Trasp_Committente, GetCOMPANY_NAME(), 60, "Committente" & vbCrLf & HintTrasp)
        Call TrattaCampi(TIPO, Me.ListFields, "TB_TRASP_CARICATORE", Me.Trasp_Caricatore, GetCOMPANY_NAME(), 60, "Caricatore" & vbCrLf & HintTrasp)
        Call TrattaCampi(TIPO, Me.ListFields, "TB_TRASP_PROPR_MERCE", Me.Trasp_ProprMerce, GetCOMPANY_NAME(), 60, "Propr.Merce" & vbCrLf & HintTrasp)
        Call TrattaCampi(TIPO, Me.ListFields, "TB_TRASP_CONDUCENTE", Me.Trasp_Conducente, "", 60, "Conducente" & vbCrLf & HintTrasp)
        Call TrattaCampi(TIPO, Me.ListFields, "TB_TRASP_COMPILATORE", Me.Trasp_Compilatore, "", 60, "Compilatore" & vbCrLf & HintTrasp)
        ' The compile place falls back to the company city when no loading place is configured.
        ' For example, with an empty loading place and city "Milano", the default becomes "Milano,
        ' " followed by today's date as converted by Conv.
        Dim ts As String = GetGBL_LUOGO_CARICO_MERCE()
        If ts = "" Then ts = GetCOMPANY_CITY()
        ' The 60-character length covers place, comma, space and date together, and the default is
        ' computed at each call.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_TRASP_LUOGODATA_COMPILAZIONE", Me.Trasp_LuogoData_Compilazione, _
                        ts + ", " + Conv(Now.Date, VariantType.String), 60, "Luogo Data Compilazione" & vbCrLf & HintTrasp)

        ' Campi copiati in Scadenze sul Documento
        '-------------------------------------------------------------------------------------
        Dim Tot_Doc_Imm, Tot_Doc_Euro As String
        ' The totals are bound as SQL expressions with an alias rather than a stored column. The
        ' document total is taxable plus tax, once for the VAL columns and once for the LIRE
        ' columns, whose captions say Euro.
        Tot_Doc_Imm = "(TB_IMPONVAL + TB_IMPOSVAL) AS SALDOTOTFAT"
        Tot_Doc_Euro = "(TB_IMPONLIRE + TB_IMPOSLIRE) AS SALDOTOTFAT_EURO"
        ' Access-like and SQL Server-like databases get the sum wrapped in Round(..., 2), while
        ' other databases get the plain sum. For example, 100.004 + 22.003 = 122.007 becomes
        ' 122.01 with rounding and stays 122.007 without it.
        If (DBFunct.GetTipo_IsAccessLike() Or DBFunct.GetTipo_IsSQLServerLike()) Then
            Tot_Doc_Imm = "(Round(TB_IMPONVAL + TB_IMPOSVAL, 2)) AS SALDOTOTFAT"
            Tot_Doc_Euro = "(Round(TB_IMPONLIRE + TB_IMPOSLIRE, 2)) AS SALDOTOTFAT_EURO"
        End If

		' The six captions start empty and are filled only when VisualizzaPrezziVendita() returns
		' True; otherwise every total call receives an empty caption string.
		Dim NomeTotImpon As String = ""
		Dim NomeTotImpos As String = ""
        Dim NomeTotDoc As String = ""
        Dim NomeTotImponEur As String = ""
        Dim NomeTotImposEur As String = ""
        Dim NomeTotDocEur As String = ""

		If VisualizzaPrezziVendita() Then
			NomeTotImpon = "Tot.Impon."
			NomeTotImpos = "Tot.IVA"
            NomeTotDoc = "Tot.Documento"
            NomeTotImponEur = "Tot.Impon.(Euro)"
            NomeTotImposEur = "Tot.IVA(Euro)"
            NomeTotDocEur = "Tot.Doc.(Euro)"

		End If

        ' Totals pass True in the tenth argument, as the lookup descriptions do, and format with
        ' "{0:n2}". Taxable and tax are plain columns, while the third call binds the expression
        ' aliased SALDOTOTFAT.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_IMPONVAL", Me.TotImpon, 0, MaxCurLen, NomeTotImpon, , , True, , "{0:n2}")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_IMPOSVAL", Me.TotImpos, 0, MaxCurLen, NomeTotImpos, , , True, , "{0:n2}")
        Call TrattaCampi(TIPO, Me.ListFields, Tot_Doc_Imm, Me.SaldoTotDoc, 0, MaxCurLen, NomeTotDoc, , , True, , "{0:n2}")


        ' The euro totals mirror the three above, with SALDOTOTFAT_EURO as the computed alias
        ' bound to TotDocEuro.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_IMPONLIRE", Me.TotImponEuro, 0, MaxCurLen, NomeTotImponEur, , , True, , "{0:n2}")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_IMPOSLIRE", Me.TotImposEuro, 0, MaxCurLen, NomeTotImposEur, , , True, , "{0:n2}")
        Call TrattaCampi(TIPO, Me.ListFields, Tot_Doc_Euro, Me.TotDocEuro, 0, MaxCurLen, NomeTotDocEur, , , True, , "{0:n2}")


        ' Campi di stato
        '--------------------------------------------------------------------------------------------------------        
        Call TrattaCampi(TIPO, Me.ListFields, "TB_STAMPATA", Me.Stampata, False, 10, "Stampata")
        ' Printed, to-invoice and invoiced are three independent flags, each defaulting to False
        ' with length slot 10; none is derived from another here.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_DAFATTURARE", Me.DaFatturare, False, 10, "Da Fatturare")
        Call TrattaCampi(TIPO, Me.ListFields, "TB_FATTURATA", Me.Fatturata, False, 10, "Fatturata")

		' MovMag
		'------------------------------------------------------------------
        Call TrattaCampi(TIPO, Me.ListFields, "TB_RIFMOVMAG", Me.RifMovMag, 0)

		' Varie
		'-------------------------------------------------
		If TIPO = TipoTrattaCampi.SaveVariazioni Then
            ' Saving rebuilds the blob from scratch before the TB_BLOB call below, so that call
            ' sees the five current values and nothing left over from earlier content.
            Me.Blob = ""
            ' Key names must match those read in the Car_Campi branch. A renamed key means values
            ' stored under the old name are no longer looked up, and a new extra field needs both
            ' a CopiaInBlob here and a CopiaDaBlob there.
            CopiaInBlob("DurataIntervento", Me.DurataIntervento)
            CopiaInBlob("CodSSCC", Me.CodSSCC)
            CopiaInBlob("StNoteTesta", Me.StNoteTesta)
            CopiaInBlob("StNoteCoda", Me.StNoteCoda)
            CopiaInBlob("NonStampareNoteRighe", Me.NonStampareNoteRighe)
        End If
        ' TB_BLOB sits between packing and unpacking. Packing must come before it when saving and
        ' unpacking after it when loading, so moving either block across this call breaks that
        ' direction.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_BLOB", Me.Blob, "", MaxMemosLen, "Varie")
        If TIPO = TipoTrattaCampi.Car_Campi Then
            ' Each value read back from the blob is converted with Conv to its member's type: an
            ' integer duration, a string SSCC code and three booleans for the note printing
            ' switches.
            Me.DurataIntervento = Conv(CopiaDaBlob("DurataIntervento"), VariantType.Integer)
            Me.CodSSCC = Conv(CopiaDaBlob("CodSSCC"), VariantType.String)
            Me.StNoteTesta = Conv(CopiaDaBlob("StNoteTesta"), VariantType.Boolean)
            Me.StNoteCoda = Conv(CopiaDaBlob("StNoteCoda"), VariantType.Boolean)
            Me.NonStampareNoteRighe = Conv(CopiaDaBlob("NonStampareNoteRighe"), VariantType.Boolean)

        End If
        ' Jolly
        '---------------------------------------------------------------------------------------------------
        Call TrattaCampi(TIPO, Me.ListFields, "TB_AN_JOLLY1", Me.Jolly.J1, "", 50, GetGBL_ANJOLLY(1))
        ' Ten free fields, each up to 50 characters, take their labels from GetGBL_ANJOLLY. The
        ' index matches the column suffix and the J member, so keep all three in step when adding
        ' one.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_AN_JOLLY2", Me.Jolly.J2, "", 50, GetGBL_ANJOLLY(2))
        Call TrattaCampi(TIPO, Me.ListFields, "TB_AN_JOLLY3", Me.Jolly.J3, "", 50, GetGBL_ANJOLLY(3))
        Call TrattaCampi(TIPO, Me.ListFields, "TB_AN_JOLLY4", Me.Jolly.J4, "", 50, GetGBL_ANJOLLY(4))
        Call TrattaCampi(TIPO, Me.ListFields, "TB_AN_JOLLY5", Me.Jolly.J5, "", 50, GetGBL_ANJOLLY(5))
        Call TrattaCampi(TIPO, Me.ListFields, "TB_AN_JOLLY6", Me.Jolly.J6, "", 50, GetGBL_ANJOLLY(6))
        Call TrattaCampi(TIPO, Me.ListFields, "TB_AN_JOLLY7", Me.Jolly.J7, "", 50, GetGBL_ANJOLLY(7))
        Call TrattaCampi(TIPO, Me.ListFields, "TB_AN_JOLLY8", Me.Jolly.J8, "", 50, GetGBL_ANJOLLY(8))
        Call TrattaCampi(TIPO, Me.ListFields, "TB_AN_JOLLY9", Me.Jolly.J9, "", 50, GetGBL_ANJOLLY(9))
        ' After the tenth free field come the alternative print module (20 characters) and the
        ' last-change date, which defaults to Now with length slot 10.
        Call TrattaCampi(TIPO, Me.ListFields, "TB_AN_JOLLY10", Me.Jolly.J10, "", 50, GetGBL_ANJOLLY(10))

		' Stampa Alternativa
		'------------------------------------------------
		Call TrattaCampi(TIPO, Me.ListFields, "TB_MODULO_STAMPA", Me.ModuloStampaAlternativa, "", 20, "Modulo Alternativo di Stampa" + vbCrLf + "Modulo da utilizzare per la stampa dei documenti")

		' Data Ultima Modifica
		'------------------------------------------------
		Call TrattaCampi(TIPO, Me.ListFields, "DATAULTMOD", Me.DataUltMod, Now, 10, "Data Ult.Mod.")


	End Sub

End Class
