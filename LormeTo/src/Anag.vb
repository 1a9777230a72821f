' Holds one record of the AN_ANAG table as public fields, together with two detail collections:
' alternate addresses from AN_INDALT and marketing entries from AN_MARKETING. The constructor runs
' a fixed sequence. It applies an optional field list, sets defaults and window names, and reads
' the row when a code is given. It then optionally loads the details and binds their list views,
' aligns CAP and ZIP in every address it holds, and derives the IBAN when it is empty.
' ContoCliente and ContoFornitore build ledger account codes from a global mastro, the sub-ledger
' and the code. TrattaListaChiavi maps _Codice to the AN_COD key column.
Imports ClsB_Base
Imports ClsB_Base.Global

Partial Public Class Anag : Inherits DBClass

    'Campi della classe
    '--STANDARD----------------------------------------------------------------------------------------------
    Private _Codice As String
    Public Cliente As Boolean       'Identificativo di Codice Cliente 
    Public Fornitore As Boolean     'Identificativo di Codice Fornitore 
    Public NonAttivo As Boolean     'Identificativo che Codice non è Attivo su Contabilità
    ''' <summary>
    ''' When empty, ContoCliente and ContoFornitore substitute "01" for an Italiana record and "02"
    ''' for any other Ites value.
    ''' </summary>
    Public Sottomastro As String    'Codice Contabile che individua SM
    ''' <summary>
    ''' Chooses the default sub-ledger used by the account properties when Sottomastro is blank.
    ''' </summary>
    Public Ites As GEA_AnagraficaITES  'Individua se ditta italians oppure estera

    'Da AN_PROV
    Public Agente_ProvvAg As Single    'Percentuale di Provvigioni ad Agente
    Public Agente_ProvvSub As Single   'Percentuale di Provvigioni a SubAgente

    '--NOME---------------------------------------------------------------------------------------------------
    Public DatiAnag As Global_DatiAnag
    Public Cognome As String = ""
    Public Nome As String = ""
    Public Referente As String
    Public Cellulare As String
    Public Skype As String
    Public CodFiscale As String
    'GRUPPOIVA
    Public PartitaIva As String
    'GRUPPOPERSONA
    Public DataDiNascita As Date
    'GRUPPOBANCA
    Public BANCAAPP As Global_ContiCorrente
    ''' <summary>
    ''' Second address block, aligned for CAP and ZIP exactly like DatiAnag.
    ''' </summary>
    Public DatiAnagSL As Global_DatiAnag
    Public CONTRACQ As String
    Public CONTRVEN As String
    Public PercIva As Single

    '--ATTIVITA------------------------------------------------------------------------------------------------
    Public Agente As String
    Public Agente_Desc As String
    Public Filiale As String
    Public Filiale_Desc As String
    Public CapoArea As String
    Public CapoArea_Desc As String
    Public SubAgente As String
    Public SubAgente_Desc As String
    Public Settore As String = ""
    Public DescrAtt As String = ""
    Public DimensioniAtt As String = ""
    Public Zona As String
    Public Tipologia As String
    Public CodDestinatarioFatturaPA As String
    Public CodMerceologico As String
    Public RifAmmEFatt As String = ""
    Public Fido As Double

    '-ALTRO-----------------------------------------------------------------------------------------
    Public PlafondArt8C As Double
    Public LISTINO As Integer
    Public SCONTOBASE As Single
    Public RAGGRBOLLE As GEA_TipoRaggruppamentoDDT
    Public SPSCADAGO As String
    Public SPSCADDIC As String
    Public RISCHIO As Boolean
    Public INSOLVENTE As Boolean
    Public BolloInFattura As Boolean
    Public FATTFM As Boolean
    Public FATTMANUALE As Boolean
    Public PRBOLLA As Boolean
    Public IVAARROTMAT_F As Boolean
    Public ContattareIl As Date
    Public Note As String
    Public NOTEFATTURAESTERO As String
    Public PercConai As Single
    Public PERCRITACC As Single
    Public ArticoloSempreInFattura As String
    Public Assortimento As String
    Public Vettore As String
    Public Pagam As String
    Public Esenz As String
    Public VALUTA As String
    Public Vettore_Desc As String
    Public Pagam_Desc As String
    Public Esenz_Desc As String
    Public VALUTA_Desc As String
    Public ContoCorrente As String
    Public ContoCorrente_Desc As String
    Public CONTOBANCA As String
    Public PORTO As String
    Public RESA As String
    Public SPED As String
    Public MEZZO As GEA_TrasportoACuraDel
    Public LISTPREF As Boolean
    Public SplitPayment As Boolean
    Public IVAXCASSA_NO As Boolean
    Public IgnoraCtrlPIVA As Boolean
    Public MAIRIGHEACORPO As Boolean
    Public EscludiDaSpesometro As Boolean
    Public EscludiDaSpesometro_F As Boolean
    Public Privacy_Trattamento As Boolean
    Public Privacy_ComunicazioneTerzi As Boolean
    Public Privacy_Marketing As Boolean
    Public Privacy_Altro As Boolean
    Public SEPA_IdMandato As String
    Public SEPA_DataMandato As Date
    Public INTENTO_Protocollo As String
    Public INTENTO_DataRicevuta As Date

    '-DATI FORNITORE--------------------------------------------------------------------------------------
    Public CodDeposito As String
    Public Vettore_F As String
    Public Pagam_F As String
    Public Esenz_F As String
    Public VALUTA_F As String
    Public ContoCorrente_F As String
    Public CONTOBANCA_F As String
    Public PORTO_F As String
    Public RESA_F As String
    Public SPED_F As String
    Public MEZZO_F As GEA_TrasportoACuraDel
    Public FornDiServizi_F As Boolean
    Public EmailOrdCli As String
    Public EmailOrdFor As String
    Public EmailFattCli As String 'Gestite in Amministrazione Elettronica
    Public EmailFattFor As String 'Gestite in Amministrazione Elettronica
    '-----------------------------------------------------------------------------------------------------------

    '-DATI JOLLY------------------------------------------------------------------------------------------------
    Public Jolly As GEA_Jolly
    '------------------------------------------------------------------------------------------------------------

    '-DATI WEB--------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------
    Public ValutazioneFornitore As String = ""
    Public PromemoriaOrdini As String = ""
    Public PromemoriaDDT As String = ""
    Public PromemoriaFatture As String = ""
    Public NsCodPressoCliente As String = ""

    '--DESC TOOLTIP--------------------------------------------------------------------------------------------------
    Public DESC_TOOLTIP_RifAmmEFatt As String = "Codice identificativo del mittente per fini amministrativo-contabili"
    Public DESC_TOOLTIP_DescrAtt As String = "Breve descrizione del tipo di attività svolta"
    Public DESC_TOOLTIP_IgnoraCtrlPIVA As String = "Ignora la verifica di esistenza Partita IVA comunitaria"
    Public DESC_TOOLTIP_MandatoIncassiSEPA As String = "Id e Data del Mandato sottoscritto dal cliente per Incassi RID su canali SEPA"
    ''' <summary>
    ''' The example shows the protocol and its progressive joined by '-', one of the two accepted
    ''' separators.
    ''' </summary>
    Public DESC_TOOLTIP_DichiarazioniIntento As String = "Protocollo e Data Ricevuta della dichiarazione d’intento che compariranno su E-Fattura" & vbNewLine &
                                                         "Il protocollo di ricezione e il suo progressivo devono essere separati da '-' o da '/' (es. 08020340561234567-000001)"
    Public DESC_TOOLTIP_CodDeposito As String = "Il Codice Deposito viene inserito su XML e-fattura (tag AltriDatiGestionali)" & vbNewLine &
                                                "Questo consente di utilizzare il file XML in vece del file FILCONAD"
    Public DESC_TOOLTIP_BOLLOINFATTURA As String = "Addebita in automatico il costo del Bollo sulla fattura se importi esenti superano il limite stabilito"
    Public DESC_TOOLTIP_IVAXCASSA_NO As String = "Identifica un cliente a cui non possono essere emesse fatture con IVA x Cassa" & vbNewLine &
                                                 "Deve essere selezionato per enti o fondazioni se dalle Impostazioni è stata predisposta in automatico l'applicazione di IVA x cassa." & vbNewLine &
                                                 "Per i soggetti privati o gli esteri l'IVA per cassa non viene comunque applicata."
    Public DESC_TOOLTIP_PECInvioFatture As String = "Indirizzo PEC a cui deve essere inviata la fattura elettronica" & vbNewLine &
                                                    "oppure indirizzo proposto per l'inoltro di fatture in formato PDF"
    Public DESC_TOOLTIP_IndEmailAlternativo As String = "Indirizzo Email a cui recapitare uno specifico tipo di documento" & vbNewLine &
                                                        "Deve essere indicato solo se diverso da quello normalmente usato per comunicare con l'azienda"
    Public DESC_TOOLTIP_Valutazione As String = "Valutazioni sintetiche del fornitore" & vbNewLine &
                                                "Possono essere utilizzate per dare una preferenza in sede di ordine" & vbNewLine &
                                                "Utilizzabili anche a livello statistico o su funzioni personalizzate"
    Public DESC_TOOLTIP_PromemoriaDocumenti As String = "Note da mostrare a video durante la gestione dei documenti"
    Public DESC_TOOLTIP_Privacy As String = "Consenso al Trattatamento dei Dati Personali per finalità di .."

    Public ElencoIndAlt As String

    'Se sò vuote allora vuol dire che sono quelle standard, altrimenti devo caricarle diversamente
    Private Table_Details_IndAlt As String = "AN_INDALT"
    ''' <summary>
    ''' Holds Anag_IndAlt items. AllineamentoCapZIP replaces it with a rebuilt collection, and any
    ''' keys the items had are not carried over.
    ''' </summary>
    Public IndAlts As New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Also the loop variable in AllineamentoCapZIP, so after that loop it refers to the last
    ''' alternate address.
    ''' </summary>
    Public IndAlt_Current As Anag_IndAlt
    ''' <summary>
    ''' Set only by Load_Details. While it is Nothing, RefreshListView_IndAlt does nothing.
    ''' </summary>
    Private Anag_IndAlt_LV As Object = Nothing
    ''' <summary>
    ''' Nothing means all columns are shown; otherwise it lists the columns RefreshListView_IndAlt
    ''' passes to the list view.
    ''' </summary>
    Public Anag_IndAlt_LV_SoloCampi() As String = Nothing


    Private Table_Details_Marketing As String = "AN_MARKETING"
    Public Marketings As New Microsoft.VisualBasic.Collection
    Public Marketing_Current As Anag_Marketing
    ''' <summary>
    ''' Same role as Anag_IndAlt_LV, for the marketing list view.
    ''' </summary>
    Private Anag_Marketing_LV As Object = Nothing
    Public Anag_Marketing_LV_SoloCampi() As String = Nothing

    Private Salva_ValidaClasse_EseguiTuttiControlli As Boolean = True

    ''' <summary>
    ''' The three NOTUSED parameters are never read. ListaCampiSelect and the defaults are set
    ''' before ReadTable, so the read runs with them in place.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub New(Optional ByVal CodInput As String = "",
                   Optional ByVal LoadDetails As Boolean = False,
                   Optional ByVal NOTUSED_1 As Object = Nothing,
                   Optional ByVal NOTUSED_2 As Object = Nothing,
                   Optional ByVal NOTUSED_3 As Object = Nothing,
                   Optional ByVal WListaCampiSelect As String = "",
                   Optional ByVal ListViewWpf_Anag_Marketing As ClsB_BaseUC.UCWPF_SuperListView = Nothing,
                   Optional ByVal ListViewWpf_Anag_IndAlt As Object = Nothing)

        ' Applied only when non-empty, so the inherited field list is otherwise left as is.
        If WListaCampiSelect <> "" Then ListaCampiSelect = WListaCampiSelect '<< corretto qui perchè se passato lista campi in quanto evita la lettura

        SetPropertiesDefault()

        ' Names of the management and search windows associated with this record type.
        WindowGestione_DLL = "AlriNo.exe"
        WindowGestione_Nome = "ANAG01_WPF"
        Windowricerca_Nome = "ANAGRIC_WPF"

        Me.Table = "AN_ANAG"
        _Codice = CodInput

        ' The description embeds the code, so it ends with nothing after "Codice " when no code is
        ' passed.
        Me.DescrizioneOggettoDBClass = "Anagrafica Ditte Codice " & _Codice

        ' With an empty code no read happens and every field keeps its declared or default value.
        If _Codice <> "" Then ReadTable()

        ' Details are loaded before the alignment below, so alternate addresses get their CAP and
        ' ZIP aligned here only when LoadDetails is True.
        If LoadDetails Then
            Me.Load_Details(ListViewWpf_Anag_Marketing, ListViewWpf_Anag_IndAlt)
        End If

        Me.AllineamentoCapZIP()

        ' Runs on every construction, including when no row was read.
        If BANCAAPP.IBAN = "" Then BANCAAPP.GetIban_FromAbiCabCC()
    End Sub

    ''' <summary>
    ''' For each address block: if Zip converts to an empty string, Zip is rebuilt from CAP via
    ''' ConvNSConZero with width 5; otherwise CAP is overwritten from Zip converted to Long. The
    ''' main block, the SL block and every loaded alternate address are handled the same way.
    ''' </summary>
    Public Sub AllineamentoCapZIP()
        If [Global].Conv(DatiAnag.Zip, VariantType.String, "") = "" Then
            DatiAnag.Zip = [Global].ConvNSConZero(DatiAnag.CAP, 5)
        Else
            DatiAnag.CAP = [Global].Conv(DatiAnag.Zip, VariantType.Long, "")
        End If
        If [Global].Conv(DatiAnagSL.Zip, VariantType.String, "") = "" Then
            DatiAnagSL.Zip = [Global].ConvNSConZero(DatiAnagSL.CAP, 5)
        Else
            DatiAnagSL.CAP = [Global].Conv(DatiAnagSL.Zip, VariantType.Long, "")
        End If

        ' With no alternate addresses loaded, the collection is left untouched.
        If IndAlts.Count > 0 Then

            Dim Ctrl As Boolean = False

            Dim NewColl As New Microsoft.VisualBasic.Collection
            [Global].ClearCollection(NewColl)

            ' Each aligned item is added, in the original order, to NewColl, which then replaces
            ' IndAlts. The collection therefore holds the entries as they were changed in the
            ' loop.
            For Each IndAlt_Current In IndAlts
                If [Global].Conv(IndAlt_Current.DatiAnag.Zip, VariantType.String, "") = "" Then
                    IndAlt_Current.DatiAnag.Zip = [Global].ConvNSConZero(IndAlt_Current.DatiAnag.CAP, 5)
                Else
                    IndAlt_Current.DatiAnag.CAP = [Global].Conv(IndAlt_Current.DatiAnag.Zip, VariantType.Long, "")
                End If
                NewColl.Add(IndAlt_Current)
            Next
            IndAlts = NewColl

        End If
    End Sub

    ''' <summary>
    ''' Loads both detail sets and, for each list view supplied, remembers it and fills it with the
    ''' reduced column set.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub Load_Details(Optional ByVal ListViewWpf_Anag_Marketing As ClsB_BaseUC.UCWPF_SuperListView = Nothing,
                            Optional ByVal ListViewWpf_Anag_IndAlt As Object = Nothing)
        ' Both detail loads run unconditionally, even when no list view is passed.
        Me.LoadMarketing("")
        Me.LoadIndAlt("")
        'Di Default Non carico i valori se non chiesto
        If ListViewWpf_Anag_Marketing IsNot Nothing Then
            Anag_Marketing_LV = ListViewWpf_Anag_Marketing
            ' ReloadDataSetOnly is passed as False on this first fill, unlike the default used by
            ' later refresh calls.
            RefreshListView_Marketing(False, False)
        End If
        If ListViewWpf_Anag_IndAlt IsNot Nothing Then
            Anag_IndAlt_LV = ListViewWpf_Anag_IndAlt
            RefreshListView_IndAlt(False, False)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until a view has been bound by Load_Details. TuttiICampi = True clears the
    ''' column list so every column is shown; otherwise ten fixed marketing columns are used.
    ''' Defaults reload only the data set with the reduced columns.
    ''' </summary>
    Public Sub RefreshListView_Marketing(Optional ByVal ReloadDataSetOnly As Boolean = True,
                              Optional ByVal TuttiICampi As Boolean = False)
        Dim NomeCampiTabella As String = "*"
        If Anag_Marketing_LV IsNot Nothing Then
            If TuttiICampi Then
                Anag_Marketing_LV_SoloCampi = Nothing
            Else
                Anag_Marketing_LV_SoloCampi = New String() {
                                                            "AN_NOME", "AN_TIPO",
                                                            "AN_RICHIAMARE", "AN_CONTATTAREIL", "AN_CONTATTAREALLE",
                                                            "AN_TEL",
                                                            "AN_TELCELL",
                                                            "AN_EMAIL",
                                                            "AN_ULTCONT",
                                                            "AN_NOTE"
                                                           }
                NomeCampiTabella = Table_Details_Marketing & ".*"
            End If

            'Carica i dati in listview
            Me.LoadWPFListView_Details(Anag_Marketing_LV, Marketings, Marketing_Current, Anag_Marketing_LV_SoloCampi, ReloadDataSetOnly, "CTRL", False)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as RefreshListView_Marketing for alternate addresses: without TuttiICampi it
    ''' shows six columns, from the operative-site code through to the nation.
    ''' </summary>
    Public Sub RefreshListView_IndAlt(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim NomeCampiTabella As String = "*"
        If Anag_IndAlt_LV IsNot Nothing Then
            If TuttiICampi Then
                Anag_IndAlt_LV_SoloCampi = Nothing
            Else
                Anag_IndAlt_LV_SoloCampi = New String() {"AN_CODSEDEOP", "AN_RAGSOC",
                                                     "AN_INDI", "AN_COM", "AN_PROV", "AN_NAZ"}
                NomeCampiTabella = Table_Details_IndAlt & ".* "
            End If

            'Carica i dati in listview
            Me.LoadWPFListView_Details(Anag_IndAlt_LV, IndAlts, IndAlt_Current, Anag_IndAlt_LV_SoloCampi, ReloadDataSetOnly, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Account code built as the first two characters of GetGBL_MASTROCLIENTE, then the sub-ledger,
    ''' then Codice. Example: mastro "0400", blank Sottomastro, Italiana, Codice "00123" gives "04"
    ''' &amp; "01" &amp; "00123" = "040100123". If an exception occurs, the full mastro followed by
    ''' Codice is returned, without a sub-ledger.
    ''' </summary>
    Public ReadOnly Property ContoCliente() As String
        Get
            Try
                Dim WS_Sottomastro As String = Sottomastro

                If WS_Sottomastro = "" Then
                    If Ites = GEA_AnagraficaITES.Italiana Then
                        WS_Sottomastro = "01"
                    Else
                        WS_Sottomastro = "02"
                    End If
                End If

                ' Mid with start 1 and length 2 returns fewer characters, not an error, when the
                ' mastro is shorter than two.
                Dim WContoCliente As String = Microsoft.VisualBasic.Mid(Gea.GetGBL_MASTROCLIENTE, 1, 2) & WS_Sottomastro & Codice

                Return WContoCliente
            Catch ex As Exception
                Return Gea.GetGBL_MASTROCLIENTE & Codice
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Mirrors ContoCliente using GetGBL_MASTROFORNITORE. With mastro "0500", foreign Ites, blank
    ''' Sottomastro and Codice "00123", the result is "05" &amp; "02" &amp; "00123" = "050200123".
    ''' </summary>
    Public ReadOnly Property ContoFornitore() As String
        Get
            Try
                Dim WS_Sottomastro As String = Sottomastro

                If WS_Sottomastro = "" Then
                    If Ites = GEA_AnagraficaITES.Italiana Then
                        WS_Sottomastro = "01"
                    Else
                        WS_Sottomastro = "02"
                    End If
                End If

                Dim WContoFornitore As String = Microsoft.VisualBasic.Mid(Gea.GetGBL_MASTROFORNITORE, 1, 2) & WS_Sottomastro & Codice

                Return WContoFornitore
            Catch ex As Exception
                Return Gea.GetGBL_MASTROFORNITORE & Codice
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Registers AN_COD as the only primary key column, bound to _Codice, with the value 5 and help
    ''' text stating the code is mandatory and unique. The key is then copied to
    ''' WindowGestione_PKey.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, Me.ListPrimaryKeys, "AN_COD", _Codice, "",
                      5, "Codice" & vbNewLine &
                         "Il codice identifica in modo univoco una registrazione" & vbNewLine &
                         "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")

        WindowGestione_PKey = _Codice
    End Sub


End Class

