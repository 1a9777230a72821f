Imports System.Data.SqlClient
Imports System.Math
Imports ClsB_Base
''' <summary>
''' Classe Generica per la gestione dei documenti con intestazione e testata
''' Derivata specificatamente per le Fatture e tutti gli altri documenti
''' </summary>
Partial Public Class Documenti
	Inherits DBClass
	' PK : Chiave primaria 
	Protected W_Tipo As GEA_TipoDocumento
	Protected W_Numero As Long
	' Testata 
	Private _TipoDocumento As String
	Public Property TipoDocumento() As String
		Get
			Return (_TipoDocumento)
		End Get
		Set(ByVal value As String)
			_TipoDocumento = value
			' W_Tipo is changed here only when the runtime type is exactly OrdineClienti, because
			' the type names are compared as strings. For every other class the setter just stores
			' the code.
			Select Case Me.GetType.ToString
				Case GetType(OrdineClienti).ToString
					Try
						W_Tipo = GEA_TipoDocumento.OrdineClienti
						If _TipoDocumento = Gea.GetGBL_TIPOORDINE_PREVENTIVOCLIENTI() Then W_Tipo = GEA_TipoDocumento.PreventivoClienti
						Dim Tip_Doc As TipoOrdine = Gea.GetTipoOrd(_TipoDocumento)
						' This check runs after the quote check, so an order type flagged PASSIVI
						' becomes OrdineFornitori even if its code is the customer-quote code. Any
						' exception is swallowed, and W_Tipo keeps whatever value was set before
						' the exception.
						If Conv(Tip_Doc.PASSIVI, VariantType.Boolean, "") Then
							W_Tipo = GEA_TipoDocumento.OrdineFornitori
							Me.ContrDefault_Cod = Gea.GetGBL_CONTRACQ()
						End If
					Catch ex As Exception
					End Try
			End Select
		End Set
	End Property
	Public TipoDocumento_Desc As String
	Public ModuloStampaAlternativa As String
	Public Magaz As String
	Public Magaz_Desc As String
	Public Stato As String
	Public Num_Es As GEA_Numero_Esterno
	Public DataReg As Date
	Public DataComp As Date
	Public DataLiqIVA As Date
	Public CliForFat As String
	Public CliForFat_Desc As String
	Public CliForDest As String
	Public DatiAnagSped As ClsB_Base.Global.Global_DatiAnag
	Public CodSedeOp As String
	Public VsRif As String
	Public Causale As String
	Public Causale_Desc As String
	Public Progetto As String
	Public Progetto_Desc As String
	Public Note As String
	Public StNoteTesta As Boolean 'per creare nota di testa in lingua 
	Public StNoteCoda As Boolean 'per creare notatesta coda lingua 
	'''Gestione stampa Note non a fine documeno ma ad inizio pagina 
	Public NonStampareNoteRighe As Boolean
	Public NoteDoc As String
	Public Mezzo As GEA_TrasportoACuraDel
	Public Vettore As String
	Public Vettore_Desc As String
	Public Porto As String
	Public Resa As String
	Public Via As String
	Public DataCons As Date
	Public AspettoBeni As String
	Public NColli As Single
	Public Peso As Single
	Public InizioTrasp As Date
	Public Trasp_Committente As String
	Public Trasp_Caricatore As String
	Public Trasp_ProprMerce As String
	Public Trasp_Conducente As String
	Public Trasp_Compilatore As String 'Cod Anagrafica oppure nome Compilatore
	Public Trasp_LuogoData_Compilazione As String ' Sigla Citta e data di Compilazione
	Public Pagam As String
	Public Pagam_Desc As String
	Public ContoCorrente As String
	Public ContoCorrente_Desc As String
	Public BancaAppoggio As ClsB_Base.Global.Global_ContiCorrente
	Public PagamConv As String
	Public DataScadenza As Date = New Date(2000, 1, 1)
	Public RAGGRBOLLE As GEA_TipoRaggruppamentoDDT
	Public Valuta As String
	Public Valuta_Desc As String
	Public Iva As GEA_IVA
	Public IVAxCassa As Boolean
	Public SplitPayment As Boolean
	Public Agente As String
	Public Agente_Desc As String
	Public SubAgente As String
	Public SubAgente_Desc As String
	Public SEGNALATORE As String
	Public SEGNALATORE_Desc As String
	Public ScontoAgg As Single
	Public SpTrasp As Double
	Public SpImb As Double
	Public SpMontaggio As Double
	Public SpIncasso As Double
	Public SpBolli As Double
	Public AnticipoPagato As Double
	Public RitAcc As Double
	Public RitCassaProf As Double
	Public Omaggi As Double
	Public TotContrConai As Double
	Public ImpConai As Double
	Public CodSSCC As String
	Public PercConai As Single
	Public FattServizi As Boolean
	Public FattReverseCharge As Boolean 'Storico chk per intestazione automatici alberghi e Standard
	Public Jolly As GEA_Jolly
	Public FatturaDiTurismo As Boolean
	Public FatturaDiNoleggio As Boolean 'Fatturazione Automatica Veicoli
	Public IncludiSempreInSpesometro As Boolean
	Public TogliSempreDaSpesometro As Boolean

	' Dettaglio
	Protected NomePrefixDettaglio As String = "" ' Prefisso che deve essere aggiunto nei nomi dei campi del dettaglio ( serve a DettDocumenti e DettOrdini per differenziare i nomi dei campi )
	Private NomeCampoDettaglio_CodArt As String = ""
	Private NomeCampoDettaglio_Variante As String = ""
	Private NomeCampoDettaglio_Prezzo As String = ""
	Private NomeCampoDettaglio_Sc1 As String = ""
	Private NomeCampoDettaglio_Sc2 As String = ""
	Private NomeCampoDettaglio_Sc3 As String = ""
	Private NomeCampoDettaglio_ProvvAg As String = ""
	Private NomeCampoDettaglio_ProvvSub As String = ""

	' Collection Memorizzazione Articoli
	Protected Righe_Prodotto As New Collection
	Protected Valorizza_IVA As New Collection
	Protected Valorizza_Esenz As New Collection
	Protected Valorizza_Controp As New Collection

	' Anagrafica Dati
	Protected sAnag_Mittente As String = ""
	Protected sAnag_DestMerce As String = ""
	Protected sAnag_DestMerce_SoloRagSocSeDiversa As String = "" 'campo da usare in stampa DESTINAZIONE MERCE x non ripetere ragSoc se uguale a intestazione
	Protected sAnag_IntFatturaFattAcc As String = "" 'uguale solo sql diverso (cmp Azienda diRef per IntestazioneFattura)
	Protected sAnag_IntFattura As String = ""
	Protected sAnag_SedeLegale As String = ""
	Protected sAnag_Vettore As String = ""
	Protected sAnag_Agente As String = ""
	Protected sAnag_Subagente As String = ""

	Private sAnag_PartitaIVA As String = ""
	Private sAnag_CodFiscale As String = ""
	Private sAnag_SpScadAgo As String = "" 'SpeseTrasp Scadenza in base alle regole delle SpeseTrasp Ago
	Private sAnag_SpScadDic As String = "" 'SpeseTrasp Scadenza in base alle regole delle SpeseTrasp Dic
	Private sAnag_Tel As String = ""
	Private sAnag_Fax As String = ""
	Private sAnag_EMail As String = ""
	Private sAnag_PEC As String = ""
	Private sAnag_CodSDI As String = ""

	' Variabili usate nel Salva dell'Ordine
	Private sValuta_Cambio As Single = 1
	Protected sValuta_Arrotondamento As Single = Gea.GBL_ARROTONDAMENTO_EURO

	' Variabili usate in fase di ImportazionID, Stampa e Invio Email in SOLO TESTO
	Protected sStampaSenzaPrezzi As Boolean = False

	' Collection Scadenze
	Public CollScadenze As New Collection
	Protected CollScadenze_ProvvAg As New Collection
	Protected CollScadenze_ProvvSub As New Collection
	Private ModalitaPagamento As String = ""
	Protected ModalitaPagamento_SDI As String = ""
	' Variabili Stampa
	Private sELENCOSCADENZE As String = ""
	Private sELENCOIVA As String = ""
	'Totali di Stampa (in euro convertiti x incidenza iva e altri oti x rateizz)
	Protected TotDocEuro As Double = 0
	Protected TotImponEuro As Double = 0
	Protected TotImposEuro As Double = 0

	' Variabili Scadenze
	Protected ScadenzeTotale As Double = 0
	Protected ScadenzePagate As Double = 0
	Protected ScadenzeDaPagare As Double = 0
	Protected Scadenze_IsPagata As Boolean = False   'flag che stabilisce se sono state pagate tutte le scadenze
	Protected Scadenze_DataProxScad As Date = New Date(2000, 1, 1)

	' Variabili di Stampa (gestiscono sconto aggiuntivo a testata del documento)
	Protected SaldoTotDoc As Double = 0
	Protected TotFat As Double = 0
	Protected TotMerce As Double = 0
	Protected TotMerceImpon As Double = 0
	Protected TotMerceXCalcoloRitenute As Double = 0
	Protected TotOmaggi As Double = 0
	Protected TotImpon As Double = 0
	Protected TotImpos As Double = 0
	Protected TotNonImpon As Double = 0
	Protected TotEsente As Double = 0
	Protected TotCodiciEsenzioni As Double = 0
	Protected TotCodiciEsenzioni_xBolloVirtuale As Double = 0 'Aggiunto x calcolo x Virtuale (esclude virtuale e omaggi)
	Protected TotDaPagare As Double = 0
	Protected TotIVAEsclusaDaRevCharge As Double = 0 'usata solo con rev CHARGE
	Protected TotProvvAg As Double = 0
	Protected TotProvvSub As Double = 0
	'condizioni di acquisto
	' Set del contratto D'acquisto (Ex Valorizza Righe Documenti )
	Protected ContrDefault_Cod As String = Gea.GetGBL_CONTRACQ
	Public PercIvaDefault As Integer = 0

	'Totale fatture periodo
	Protected Stat_TotaleFattPeriodo As String = 0

	' Statistiche ( Mese x Stampa o Estrazione DO )
	Protected Stat_Cod As String = ""
	Protected Stat_Desc As String = ""
	Protected Stat_TotQta As Double = 0
	Protected Stat_TotAcq As Double = 0
	''' <summary>
	''' Index 34 means each array holds 35 entries, 0 to 34.
	''' </summary>
	Protected Stat_Impo(34) As Double ' Progressivi Mensili
	Protected Stat_Qta(34) As Double ' Progressivi Mensili

	Public Documenti_Scadenze As New Collection
	Public Documenti_Scadenza_Current As Documenti_Scadenza
	Public Documenti_Scadenze_RigheSuTesto As String = ""
	Public CodiciMAV As String = ""

	Public Valorizzazione_FatturaInCorso As Boolean = False

	' Variabili usate nel Importazionre Ordini da embedded
	Public ImportazioneOrdini_Warning As String = "" 'memorizza eventuali problemi x visualizzarli al termine dell'importazione in un message box

	' Campi per Gestione signature in test box 
	Private Signature_LoadFromDatabase As Boolean = False
	Public Signature_ByteArrayFirmaCompilatore() As Byte
	Public Signature_ByteArrayFirmaConducente() As Byte
	Public Signature_ByteArrayFirmaDestinatario() As Byte

	' Importazione da XML OrdineDiCompra online
	Private ImportaDaXML_NodiPrec(20) As String

	' Materiale per stampa Lista prelievo
	Private AspettoBeni_totCont(5) As Integer
	Private StampaListaPrelievo_Intestazione_NPag As Integer = 0 'x controllo conta num pag x lisataPrel

	Protected Sub ValidaDocumenti()
		' ZA Verifica CliForFat
		Dim W_An As AnagRead = Gea.GetAnagRead(Me.CliForFat)
		If Not W_An.Exist Then
			W_An = New AnagRead(Me.CliForFat, "*")
			If Not W_An.Exist Then
				ErroreValidazione(Traduci("Anagrafica non riconosciuta", GlobalLanguage.Lingua_Utente, True, True, False) & " : Cod." & CliForFat, "")
				' The method returns here only when the second lookup also misses the record.
				Exit Sub
			End If
		End If
		' An empty destination defaults to the billing party for customers and to the company
		' warehouse code for suppliers.
		If Conv(CliForDest, VariantType.String, "") = "" Then
			If IsCliente() Then
				CliForDest = CliForFat
			Else : CliForDest = Gea.GetGBL_MAGAZ()
			End If
		End If
		' ZB Verifica CliForDest
		Dim W_AnCli As AnagRead
		' When both codes match, the billing record is reused instead of being read again.
		If Conv(CliForFat, VariantType.String, "") = Conv(CliForDest, VariantType.String, "") Then
			W_AnCli = W_An
		Else : W_AnCli = Gea.GetAnagRead(CliForDest)
		End If
		' An unknown destination is reported only for customer documents. Supplier documents
		' return silently, and DatiAnagSped is left unfilled.
		If Not W_AnCli.Exist Then
			If IsCliente() Then
				ErroreValidazione("Anagrafica Destinazione Merce non riconosciuta - Cod." & CliForDest, "")
			End If
			Exit Sub
		End If
		' Shipping data is copied only when no company name is present, so data already entered on
		' the document is kept.
		If Conv(DatiAnagSped.RagSoc, VariantType.String, "") = "" Then
			DatiAnagSped = W_AnCli.DatiAnag
		End If
	End Sub
	Public Function IsCliente() As Boolean
		Select Case W_Tipo
			' DocumentoGenerico counts as a customer document. Every type not listed here,
			' including new ones, is treated as supplier side.
			Case GEA_TipoDocumento.FatturaClienti, GEA_TipoDocumento.DDTClienti, GEA_TipoDocumento.OrdineClienti, GEA_TipoDocumento.PreventivoClienti, GEA_TipoDocumento.DocumentoGenerico
				Return True
			Case Else
				Return False
		End Select
	End Function
	' Permette di cambiare il cliente fino alla conferma dell'ordine
	Public Function CambioCliForFat(ByVal NewCode As String, Optional ByVal OnlyDefaultControp As Boolean = False) As Integer
		' The VAT default and the contract are reset before the lookup. A code that is not found
		' (211) leaves CliForFat unchanged but keeps these reset values.
		PercIvaDefault = 0
		If IsCliente() Then
			ContrDefault_Cod = Gea.GetGBL_CONTRVEN
		Else : ContrDefault_Cod = Gea.GetGBL_CONTRACQ
		End If
		Dim W_An As Anag = Gea.GetAnag(NewCode)
		If W_An.EOF Then
			Return 211
		End If
		CliForFat = NewCode
		' With OnlyDefaultControp, payment, agents, VAT, currency and bank are left untouched.
		' Only the contract code and CliForFat change.
		If Not OnlyDefaultControp Then
			If IsCliente() Then
				Pagam = W_An.Pagam
				BancaAppoggio = W_An.BANCAAPP
				If BancaAppoggio.IBAN = "" Then BancaAppoggio.GetIban_FromAbiCabCC()
				Agente = W_An.Agente
				SubAgente = W_An.SubAgente
				Lingua = W_An.Lingua
				RAGGRBOLLE = W_An.RAGGRBOLLE
				Iva.PercIVA = W_An.PercIva
				Iva.Esenz = W_An.Esenz
				' integrazione perc non presente in anagrafe cliente
				If Conv(Iva.PercIVA, VariantType.Single, "") = 0 _
					And Conv(Gea.GetGBL_PERCIVA_SUFATTUREATTIVE(), VariantType.Single, "") <> 0 _
					Then
					Iva.PercIVA = Conv(Gea.GetGBL_PERCIVA_SUFATTUREATTIVE(), VariantType.Single, "")
				End If
				' Same rule for the exemption code: the global code is used only when the
				' customer's code is empty and the global one is not.
				If Conv(Iva.Esenz, VariantType.String, "") = "" _
					And Conv(Gea.GetGBL_ESENZ_SUFATTUREATTIVE(), VariantType.String, "") <> "" _
					Then
					Iva.Esenz = Conv(Gea.GetGBL_ESENZ_SUFATTUREATTIVE(), VariantType.String, "")
				End If
				Valuta = W_An.VALUTA
				ScontoAgg = W_An.SCONTOBASE
				' Only customer invoices get notes. Any notes already on the document are
				' overwritten.
				If Me.W_Tipo = GEA_TipoDocumento.FatturaClienti Then
					' inserisce cod norme fattura estero a piede fattura
					If W_An.NOTEFATTURAESTERO <> "" Then
						Note = W_An.NOTEFATTURAESTERO
					Else : Note = Gea.GetGBL_NOTEFATTURE()
					End If
				End If
				PercConai = W_An.PercConai
				Jolly = W_An.Jolly
				FattServizi = ClsB_Base.Global.GetCOMPANY_DITTASERVIZI
				Me.ContoCorrente = W_An.ContoCorrente
				' This must stay after Pagam and ContoCorrente are assigned, since both feed the
				' lookup. It replaces the bank loaded a few lines above.
				BancaAppoggio = Gea.CaricaBancaAppoggio(Me.CliForFat, Me.Pagam, Me.ContoCorrente, Me.IsCliente)
			Else
				Pagam = W_An.Pagam_F
				Lingua = W_An.Lingua
				Iva.Esenz = W_An.Esenz_F
				Valuta = W_An.VALUTA_F
				FattServizi = W_An.FornDiServizi_F
				Me.ContoCorrente = W_An.ContoCorrente_F
				BancaAppoggio = Gea.CaricaBancaAppoggio(Me.CliForFat, Me.Pagam, Me.ContoCorrente, Me.IsCliente)
			End If
		End If
		' This runs even with OnlyDefaultControp, so the master-data contract always replaces the
		' default set above.
		If IsCliente() Then
			ContrDefault_Cod = W_An.CONTRVEN
		Else
			ContrDefault_Cod = W_An.CONTRACQ
			'Evoluzione albergo 2013 se cliente è fornitore alberghiero inserisce automaticamente cod contr acq in rg listino x ottenere sempre IVA 10%
			Dim zTmp As String = W_An.Settore
			' Suppliers in the hotel or restaurant sector get the PercIvaDefault from
			' GetGBL_IVAAGEV. Every other party keeps 0.
			Select Case zTmp
				Case Gea.GEA_SETTORE_ALBERGHIERO, Gea.GEA_SETTORE_RISTORANTI
					PercIvaDefault = Gea.GetGBL_IVAAGEV
			End Select
		End If
		Return (0)
	End Function
	Public Function CambioCliForDest(ByVal NewCode As String) As Integer
		Dim W_An As Anag = Gea.GetAnag(NewCode)
		If W_An.EOF Then
			Return 211
		End If
		CliForDest = NewCode
		If IsCliente() Then
			DatiAnagSped = W_An.DatiAnag
			Mezzo = W_An.MEZZO
			Vettore = W_An.Vettore
			Porto = W_An.PORTO
			Resa = W_An.RESA
			Via = W_An.SPED
		Else
			DatiAnagSped = W_An.DatiAnag 'corretta immissione destinazioni merce
			Select Case W_Tipo
				' Goods ordered from a supplier are shipped to the company, so its own data
				' replaces the supplier's data set just above.
				Case GEA_TipoDocumento.OrdineFornitori, GEA_TipoDocumento.PreventivoFornitori
					DatiAnagSped = Gea.GetDatiAnagCompany
			End Select
			Mezzo = W_An.MEZZO_F
			Vettore = W_An.Vettore_F
			Porto = W_An.PORTO_F
			Resa = W_An.RESA_F
			Via = W_An.SPED_F
		End If
		Return (0)
	End Function
	Private Function LeggiListino(ByVal ListPK As Listino_Chiave, ByVal Data As Date, ByVal Qta As Single, Optional ByVal LabelOut As Object = Nothing, Optional ByVal CodAgente As String = "") As GEA_Prezzi
		Try
			Dim W_List As Listino = Gea.GetListino(ListPK, Data)
			' Calcoli Scontistica in Cascata Attiva/Acquisti, Provvigioni e ricarichi COuopon ( elabora sempre prezzo di listino = del Documento/Doo_Doc non convertita x Valuta
			Dim VariazioneValutaXListinoVen As Boolean = True
			W_List.CalcolaPrezzoFinito(Data, Qta, LabelOut, VariazioneValutaXListinoVen, CodAgente)

			Dim wPre As GEA_Prezzi
			wPre.SetDefault()
			wPre.Prezzo = W_List.Pre.Prezzo
			wPre.Sc1 = W_List.Pre.Sc1
			wPre.Sc2 = W_List.Pre.Sc2
			wPre.Sc3 = W_List.Pre.Sc3
			wPre.ProvvAg = W_List.Pre.ProvvAg
			wPre.ProvvSub = W_List.Pre.ProvvSub
			wPre.DesAgg = Conv(W_List.DesAgg, VariantType.String, "")
			Return (wPre)
		Catch ex As Exception
			Dim wPre As GEA_Prezzi
			Return (wPre)
		End Try
	End Function
	Public Function LeggiListinoCompleto(ByVal wCodArt As String, ByVal wVar As String, ByVal wQta As Single, Optional ByVal LabelOut As Object = Nothing) As GEA_Prezzi
		Try
			Dim ListPK As New Listino_Chiave
			' The price list is chosen by side: sales for customer documents, purchases otherwise.
			' It is keyed by the billing party, not the destination.
			If IsCliente() Then ListPK.Tipo = GEA_TipoListino.Vendite Else ListPK.Tipo = GEA_TipoListino.Acquisti
			ListPK.CliFor = Conv(Me.CliForFat, VariantType.String, "")
			ListPK.Valuta = Conv(Me.Valuta, VariantType.String, "")
			ListPK.CodArt = Conv(wCodArt, VariantType.String, "")
			ListPK.Var = Conv(wVar, VariantType.String, "")
			' Prices are read as of the document date, with the document's agent passed for
			' commissions.
			Dim D As Date = Conv(Me.Num_Es.Data, VariantType.Date, "")
			Dim wPre As GEA_Prezzi = LeggiListino(ListPK, D, Conv(wQta, VariantType.Single, ""), LabelOut, Me.Agente)
			Return (wPre)
		Catch ex As Exception
			Dim wPre As GEA_Prezzi
			Return (wPre)
		End Try
	End Function
	Public Function ScriviListino(ByVal ListPK As Listino_Chiave, ByVal Pre As GEA_Prezzi) As Integer
		Try
			' The entry is written with 1 Jan 2000 as its date.
			Dim W_List As New Listino(ListPK, Nothing, New Date(2000, 1, 1))
			W_List.Pre.Prezzo = Pre.Prezzo
			W_List.Pre.Sc1 = Pre.Sc1
			W_List.Pre.Sc2 = Pre.Sc2
			W_List.Pre.Sc3 = Pre.Sc3
			W_List.Pre.ProvvAg = Pre.ProvvAg
			W_List.Pre.ProvvSub = Pre.ProvvSub
			'anomalia con funzione ClassesRead 
			Me.DBCLASS_ULTERR = 0
			DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, W_List.Salva(False, Nothing, Nothing))
			' The shared list references are cleared after every save.
			Gea.W_ClsList = Nothing
			Gea.W_PKList = Nothing
			' Returns the error reported by Salva, which is also kept in DBCLASS_ULTERR. An
			' exception returns 213.
			Return (DBCLASS_ULTERR)
		Catch ex As Exception
			Return ErrInt.SaveDB
		End Try
	End Function

End Class
