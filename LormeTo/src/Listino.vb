Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct

''' <summary>
''' Represents one price-list entry and works out the price that applies to it. Entries live in
''' LS_LIST, the common lists identified by a list number, or in LS_PREF, the lists per customer or
''' supplier. The constructor normalises the key and calls LeggiListino, which picks the table and
''' list number from the key, the customer record and global flags, loads the row, then layers
''' fallbacks and automatic discounts onto Pre. TrattaListaChiavi and TrattaListaCampi map the key
''' and Pre to the columns of whichever table was chosen, so Table must be set before they run.
''' CalcolaPrezzoFinito adjusts Pre for quantity tiers, promotions, VAT removal and agent
''' commissions, and its DisabilitaSalvataggio flag then blocks a later Salva. Salva validates,
''' prepends a history line when the price moved against OldPre, may push a purchase price into the
''' article cost, and clears the Gea list caches; the remaining methods run bulk updates and a
''' tiered report.
''' </summary>
Public Class Listino
    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' Key as normalised by the constructor; for LS_LIST reads LeggiListino turns the CliFor text
    ''' into _NumLis and may then empty it, while for LS_PREF CliFor stays the customer or supplier
    ''' code.
    ''' </summary>
    Private _Chiave As Listino_Chiave

    ''' <summary>
    ''' Filled from MA_DESCRI, a column of MA_ANAG that ComponiFromJoin joins on LS_CODART for both
    ''' tables.
    ''' </summary>
    Public DescCodArt As String
    ''' <summary>
    ''' Filled from AN_RAGSOC of AN_ANAG, which ComponiFromJoin joins only when Table is LS_PREF.
    ''' </summary>
    Private DescClifor As String
    ''' <summary>
    ''' Header texts used in the LS_PREF key labels and in the missing-code validation message;
    ''' LeggiListino replaces these defaults with customer or supplier wording before the keys are
    ''' mapped.
    ''' </summary>
    Public DescrizioneHeaderCodCliFor As String = "Cod.Cl/Forn"
    Public DescrizioneHeaderDescCliFor As String = "Cliente/Fornitore"
    ''' <summary>
    ''' List number: the LS_NUMLIS key column for LS_LIST and the number passed to promotions, VAT
    ''' removal and the common-list lookups; LeggiListino sets it to 1 whenever no other number
    ''' applies.
    ''' </summary>
    Private _NumLis As Integer

    ''' <summary>
    ''' Current price, discounts and commissions; mapped to the LS_ columns and rewritten by
    ''' LeggiListino and CalcolaPrezzoFinito.
    ''' </summary>
    Public Pre As GEA_Prezzi
    ''' <summary>
    ''' Snapshot of Pre taken at the end of loading; Salva_SettaProprietaClasse compares its price
    ''' with Pre to decide whether to add a history line.
    ''' </summary>
    Public OldPre As GEA_Prezzi
    ''' <summary>
    ''' Extra text and flag without columns of their own; TrattaListaCampi packs both into the
    ''' LS_DESAGG blob.
    ''' </summary>
    Public DesAgg As String
    Public ProvvSuMargine As Boolean
    Public Note As String
    ''' <summary>
    ''' Tier text, one line per tier holding quantity, price and three discounts separated by
    ''' semicolons, as parsed by CalcolaPrezzoFinito and StampaConScaglioni.
    ''' </summary>
    Public PrzXQTA As String
    ''' <summary>
    ''' Price history, newest line first, capped at ten lines by Salva_SettaProprietaClasse.
    ''' </summary>
    Public Storico As String
    ''' <summary>
    ''' Reference date for the cost lookup when LeggiListino derives the price from the article
    ''' value.
    ''' </summary>
    Public DataListino As Date    'Data di riferimento listino

    ''' <summary>
    ''' Raised by CalcolaPrezzoFinito once promotions or VAT removal have touched Pre;
    ''' Salva_ValidaClasse then refuses to save, so an adjusted price is not written back as the
    ''' list price.
    ''' </summary>
    Private DisabilitaSalvataggio As Boolean = False
    Public DisabilitaSalvaCampoEtichetta As Boolean = False
    ''' <summary>
    ''' "??" marks the tier list as not built yet; an empty string means it was built and came out
    ''' empty.
    ''' </summary>
    Private PRZXQTA_FromLS_LIST_PRZXQTA As String = "??"

    ''' <summary>
    ''' Copy of Pre from the first CalcolaPrezzoFinito call, used to restore the base price when a
    ''' later quantity matches no tier.
    ''' </summary>
    Private CalcolaPrezzoFinito_SalvaPrezzoStandard As GEA_Prezzi

    '**************************************************************
    '*** Inserimento/modifica dell'oggetto
    '*** N.B. : (passare "" per CliFor se è la tabella LS_LIST)
    '***                  ""   per CodArt se cerca listino base
    '**************************************************************
    Public Sub New(ByVal Key As Listino_Chiave, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing, Optional ByVal iDataListino As Date = #1/1/2000#)
        ' Taking the parent's transaction object comes before LeggiListino, so the load below runs
        ' with it.
        If ClsFather IsNot Nothing Then Me.SetTransactionObject(ClsFather)
        Me.DescrizioneOggettoDBClass = "Listino"
        Me.SetPropertiesDefault()

        ' Each key part is converted to a string with an empty default, so a Nothing passed in
        ' compares equal to "" in every later test.
        Key.CliFor = Conv(Key.CliFor, VariantType.String, "")
        Key.CodArt = Conv(Key.CodArt, VariantType.String, "")
        Key.Var = Conv(Key.Var, VariantType.String, "")
        Key.Valuta = Conv(Key.Valuta, VariantType.String, "")
        Me._Chiave = Key

        Me.DataListino = iDataListino
        ' Only a date strictly earlier than the optional default is replaced with today; passing
        ' the default itself keeps it unchanged.
        If Me.DataListino < #1/1/2000# Then Me.DataListino = Now.Date

        ' With no article code nothing is read and LeggiListino does not choose Table, leaving a
        ' blank object whose Pre holds defaults.
        If Key.CodArt <> "" Then Me.LeggiListino()
    End Sub

    Public Function GetChiave() As Listino_Chiave
        Return Me._Chiave
    End Function

    '*** ======================================
    '*** Imposta la lista delle chiavi primaria
    '*** ======================================
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' Long descriptions reused in the article and variant column labels of both key sets.
        Dim DESC_PROD As String = "Articolo di magazzino"
        Dim DESC_FAS As String = "Fase di Lavorazione o Variante di prodotto" & vbCrLf & "Da indicare quando possono essere vendute/acquistate varianti del prodotto finito"

        ' The key set depends on Table, chosen by LeggiListino: LS_LIST is keyed by list number
        ' and LS_PREF by customer or supplier code, so the same _Chiave maps to different columns.
        Select Case Me.Table
            ' For LS_LIST the key is type, article, variant, currency and LS_NUMLIS taken from
            ' _NumLis; CliFor has no column here, and the MA_DESCRI entry names MA_ANAG to match
            ' the join.
            Case "LS_LIST"
                '*** Tipo listino (cliente/fornitore)
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_TIPO", Me._Chiave.Tipo, Me._Chiave.Tipo) 'Enum - Non ammette null

                '*** Codice articolo padre/figlio
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_CODART", Me._Chiave.CodArt, Me._Chiave.CodArt, 18, "Codice Articolo" & vbCrLf & DESC_PROD)
                '*** Descrizione codice articolo
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "MA_DESCRI", Me.DescCodArt, "", 20, "Articolo" & vbCrLf & DESC_PROD, "MA_ANAG", , True)
                '*** Variante articolo 
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_VAR", Me._Chiave.Var, Me._Chiave.Var, 4, "Variante" & vbCrLf & DESC_FAS)
                '*** Valuta 
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_VALUTA", Me._Chiave.Valuta, Me._Chiave.Valuta, 4, "Divisa" & vbCrLf & "Codice della divisa usata per impostazione predefinita (EUR)")
                '*** Numero del listino 
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_NUMLIS", Me._NumLis, Me._NumLis, 5, _
                    "N.Listino" & vbCrLf & _
                    "Il numero di Listino è un valore numerico che identifica un listino comune" & vbCrLf & _
                    "Lasciare '1' se si utilizza un solo listino di vendita" & vbCrLf & _
                    "Il numero del listino utilizzato deve essere inserito sulla scheda del cliente")
            ' For LS_PREF, LS_CLIFOR takes the place of the list number and AN_RAGSOC comes from
            ' the AN_ANAG join; the header texts set by LeggiListino become the labels.
            Case "LS_PREF"
                '*** Tipo listino (cliente/fornitore)
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_TIPO", Me._Chiave.Tipo, Me._Chiave.Tipo) 'Enum - Non ammette null
                '*** Codice cliente/fornitore
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_CLIFOR", Me._Chiave.CliFor, Me._Chiave.CliFor, 5, _
                                        Me.DescrizioneHeaderCodCliFor & vbCrLf & _
                                        Me.DescrizioneHeaderDescCliFor & " a cui è riferito il listino")
                '*** Descrizione cliente/fornitore
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AN_RAGSOC", Me.DescClifor, "", 20, _
                                        Me.DescrizioneHeaderDescCliFor & vbCrLf & _
                                        Me.DescrizioneHeaderDescCliFor & " a cui è riferito il listino", "AN_ANAG", , True)
                '*** Codice articolo padre/figlio
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_CODART", Me._Chiave.CodArt, Me._Chiave.CodArt, 18, "Codice Articolo" & vbCrLf & DESC_PROD)
                '*** Descrizione codice articolo
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "MA_DESCRI", Me.DescCodArt, "", 20, "Articolo" & vbCrLf & DESC_PROD, "MA_ANAG", , True)
                '*** Variante articolo 
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_VAR", Me._Chiave.Var, Me._Chiave.Var, 32000, "Variante" & vbCrLf & DESC_FAS)
                '*** Valuta 
                Call Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_VALUTA", Me._Chiave.Valuta, Me._Chiave.Valuta, 4, "Divisa" & vbCrLf & "Codice della divisa usata per impostazione predefinita (EUR)")
        End Select
    End Sub

    '*** ======================================
    '*** Imposta la lista delle  campi
    '*** =====================================
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        Const DescrizioneInfo_PrezziSconti_Provv As String = "Prezzi, sconti e provvigioni applicate alla condizione di listino"
        ' The commission labels stay empty unless Gea.GetGBL_PROVVIGIONI is on; the commission
        ' columns are mapped either way, and only the label text changes.
        Dim LabelProvvAgente As String = ""
        Dim LabelProvvSubAgente As String = ""

        ' Price and the three discounts map straight onto the members of Pre, each with zero as
        ' its default.
        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_PREZZO", Me.Pre.Prezzo, 0, 11, "Prezzo" & vbCrLf & DescrizioneInfo_PrezziSconti_Provv, , , , , GetGBL_FORMAT_DOUBLE_S()) 'Singolo
        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_SC1", Me.Pre.Sc1, 0, 5, "Sc.1" & vbCrLf & DescrizioneInfo_PrezziSconti_Provv, , , , , "{0:n2}") 'Singolo
        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_SC2", Me.Pre.Sc2, 0, 5, "Sc.2" & vbCrLf & DescrizioneInfo_PrezziSconti_Provv, , , , , "{0:n2}") 'Singolo
        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_SC3", Me.Pre.Sc3, 0, 5, "Sc.3" & vbCrLf & DescrizioneInfo_PrezziSconti_Provv, , , , , "{0:n2}") 'Singolo

        If Gea.GetGBL_PROVVIGIONI Then
            LabelProvvAgente = "% Provv.Agente" & vbCrLf & DescrizioneInfo_PrezziSconti_Provv
            LabelProvvSubAgente = "% Provv.Subagente" & vbCrLf & DescrizioneInfo_PrezziSconti_Provv
        End If

        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_PROVVAG", Me.Pre.ProvvAg, 0, 5, LabelProvvAgente, , , , , "{0:n2}") 'Singolo
        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_PROVVSUB", Me.Pre.ProvvSub, 0, 5, LabelProvvSubAgente, , , , , "{0:n2}") 'Singolo

        ' Note, tier text and history are long text columns mapped to plain string members;
        ' LS_PRZXQTA feeds the tier logic in CalcolaPrezzoFinito.
        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_NOTE", Me.Note, "", 32000, "Note" & vbCrLf & "Note Interne su definizione del prezzo")
        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_PRZXQTA", Me.PrzXQTA, "", 32000, "Prezzo a Scaglioni" & vbCrLf & "Lista dei prezzi del prodotto per scaglioni di quantità vendute")
        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_STORICO", Me.Storico, "", 32000, "Storico" & vbCrLf & "Storico degli ultimi 10 prezzi applicati con reative date")

        ' DataUltMod is mapped with today as its default; Salva_SettaProprietaClasse sets it to
        ' Now just before the write.
        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_DATAULT", Me.DataUltMod, Now.Date, 14, "Ultima Modifica" & vbCrLf & "Data in cui è avvenuta l'ultima modifica della registrazione")
        ' On write the blob is rebuilt from scratch before LS_DESAGG is mapped below, so both
        ' values must be packed first; line breaks in DesAgg become semicolons inside the blob.
        If TIPO = ClsB_Base.DBClass.TipoTrattaCampi.ScritturaRecordDocumento Then
            Me.Blob = ""
            Me.DesAgg = Conv(Me.DesAgg, VariantType.String, "")
            Me.DesAgg = Me.DesAgg.Replace(vbCrLf, ";")
            Call Me.CopiaInBlob("DesAgg", Me.DesAgg)
            Call Me.CopiaInBlob("ProvvSuMargine", Me.ProvvSuMargine)
        End If
        ' LS_DESAGG carries the whole blob in both directions, holding DesAgg and ProvvSuMargine
        ' together.
        Call Me.TrattaCampi(TIPO, Me.ListFields, "LS_DESAGG", Me.Blob, "", 32000, "Varie")

        ' On read the blob is unpacked only after the mapping above has filled it; semicolons turn
        ' back into line breaks, so a semicolon typed in the text reads back as a line break.
        If TIPO = ClsB_Base.DBClass.TipoTrattaCampi.LetturaRecordDocumento Then
            Me.DesAgg = Conv(Me.CopiaDaBlob("DesAgg"), VariantType.String, "")
            Me.ProvvSuMargine = Conv(Me.CopiaDaBlob("ProvvSuMargine"), VariantType.Boolean, "")
            Me.DesAgg = Me.DesAgg.Replace(";", vbCrLf)
        End If
    End Sub

    '******************************************************************
    '*** Componi la stringa della FROM con tutte le eventuali Join
    '******************************************************************
    Public Overrides Function ComponiFromJoin() As String
        ' Starts from the bare table name and wraps it with joins through the base helper.
        Dim Rit As String = Me.Table
        ' The AN_ANAG join exists only for LS_PREF, the only table with LS_CLIFOR; AN_RAGSOC and
        ' the LS_PREF label layout depend on it.
        If Me.Table = "LS_PREF" Then
            Rit = Me.ComponiFromJoin_TestLinkTable_Master(Rit, "AN_ANAG", Me.Table & ".LS_CLIFOR = AN_ANAG.AN_COD")
        End If
        ' Both tables join MA_ANAG on the article code, which supplies MA_DESCRI.
        Rit = Me.ComponiFromJoin_TestLinkTable_Master(Rit, "MA_ANAG", Me.Table & ".LS_CODART = MA_ANAG.MA_COD")


        ' The result is the full FROM clause, keyword included.
        Rit = "FROM " & Rit

        Return Rit
    End Function

    '******************************************************************
    '*** Fa l'estrazione del campo PrzXQTA dalla tabella LS_LIST.LS_PRZXQTA
    '******************************************************************
    Public Function GetListaScaglioniPrezzi_FromLS_LIST_PRZXQTA() As String
        ' Built once per instance: the empty string stored first means that when the flag is off
        ' or no tiers exist, later calls return "" straight away.
        If Me.PRZXQTA_FromLS_LIST_PRZXQTA = "??" Then
            Me.PRZXQTA_FromLS_LIST_PRZXQTA = ""
            ' Tiers are loaded from Listino_PrezziXQta for this article, variant and currency only
            ' when tier lists are enabled globally.
            If Gea.GetGBL_LISTINI_SCAGLIONI Then
                Dim Prezzi As New Listino_PrezziXQta(Me._Chiave.CodArt, Me._Chiave.Var, Me._Chiave.Valuta)

                Dim ix As New Listino_PrezziXQta_Struct
                For Each ix In Prezzi.cPrezzi
                    Prezzi.ePrezzo = ix
                    Dim S As String = Format_RigaPrezziScaglioni(Prezzi.ePrezzo)
                    ' Each tier becomes one line in the same semicolon format that
                    ' CalcolaPrezzoFinito parses, ending with a line break.
                    Me.PRZXQTA_FromLS_LIST_PRZXQTA &= S & vbCrLf
                Next ix
            End If
        End If
        Return Me.PRZXQTA_FromLS_LIST_PRZXQTA
    End Function

    '******************************************************************
    '*** Componi la stringa con i prezzi degli scaglioni per la colonna listino
    '******************************************************************
    Public Function Format_RigaPrezziScaglioni(ByVal ePrezzo As Listino_PrezziXQta_Struct) As String
        ' Quantity, price and discounts 1, 2 and 3 are each followed by a semicolon, so columns 1
        ' to 5 match the positions read back with CampoMemoRigaColonna; quantity 10, price 4 and
        ' discounts 5, 0, 0 give 10;4;5;0;0;.
        Dim S As String = ""

        S = S + Conv(ePrezzo.Qta, VariantType.String, "") + ";"
        S = S + Conv(ePrezzo.Prezzo.Prezzo, VariantType.String, "") + ";"
        S = S + Conv(ePrezzo.Prezzo.Sc1, VariantType.String, "") + ";"
        S = S + Conv(ePrezzo.Prezzo.Sc2, VariantType.String, "") + ";"
        S = S + Conv(ePrezzo.Prezzo.Sc3, VariantType.String, "") + ";"

        Return S
    End Function

    '*************************************************************************************
    '*** Calcola Prezzo Finito comprensivo di IVA,di Promozione e Calcolo prezzo a scaglione
    '*************************************************************************************
    Public Sub CalcolaPrezzoFinito(ByVal Data As Date, ByVal Qta As Single, Optional ByVal LabelOut As Object = Nothing, Optional ByVal ScorporoIVA As Boolean = True, Optional ByVal CodAgente As String = "")
        ' The standard price is stored only while the saved price is zero, so normally only the
        ' first call stores it, and later calls, whose Pre may already hold a tier price, do not
        ' overwrite it.
        If Conv(Me.CalcolaPrezzoFinito_SalvaPrezzoStandard.Prezzo, VariantType.Double, "") = 0 Then
            'Salva sempre in CalcolaPrezzoFinito_SalvaPrezzoStandard.Prezzo il primo prezzo corrisposto poichè poi viene sovrascritto...
            Me.CalcolaPrezzoFinito_SalvaPrezzoStandard = Me.Pre
        End If

        '*** Calcolo prezzo a scaglione
        If Gea.GetGBL_LISTINI_SCAGLIONI Then
            Dim ApplicaPrezzoXQta As Boolean = True
            Dim SalvaListinoXQta As String = ""
            ' This row's own tier text wins; only for sales, when it is empty, the tiers built by
            ' GetListaScaglioniPrezzi_FromLS_LIST_PRZXQTA are used.
            If Conv(Me.PrzXQTA, VariantType.String, "") <> "" Then
                SalvaListinoXQta = Conv(Me.PrzXQTA, VariantType.String, "")
            Else
                If Me._Chiave.Tipo = GEA_TipoListino.Vendite Then
                    SalvaListinoXQta = Me.GetListaScaglioniPrezzi_FromLS_LIST_PRZXQTA
                End If
            End If

            ' Picks the tier with the largest quantity above zero and not above Qta, whatever the
            ' line order. Example: tiers 10 at 5.00, 50 at 4.50, 100 at 4.00 and Qta 60: tier 10
            ' is taken, 50 replaces it because 50 > 10, and 100 is skipped, so Pre gets 4.50 with
            ' that line's discounts.
            If Conv(SalvaListinoXQta, VariantType.String, "") <> "" Then
                Dim UltimaQtaPresaInCalcolo As Single = 0

                Dim riga As Integer
                ' NRigheCampoMemo gives the number of lines, and each line is then read column by
                ' column with a semicolon as separator.
                Dim RigheMem As Integer = ClsB_Base.Global.NRigheCampoMemo(SalvaListinoXQta)
                For riga = 1 To RigheMem
                    Dim cPrezzo As Listino_PrezziXQta_Struct


                    ' A line whose quantity is zero or negative fails the test below and is
                    ' ignored.
                    cPrezzo.Qta = Conv(ClsB_Base.Global.CampoMemoRigaColonna(SalvaListinoXQta, riga, 1, ";"), VariantType.Single, "")
                    cPrezzo.Prezzo.Prezzo = Conv(ClsB_Base.Global.CampoMemoRigaColonna(SalvaListinoXQta, riga, 2, ";"), VariantType.Double, "")
                    cPrezzo.Prezzo.Sc1 = Conv(ClsB_Base.Global.CampoMemoRigaColonna(SalvaListinoXQta, riga, 3, ";"), VariantType.Single, "")
                    cPrezzo.Prezzo.Sc2 = Conv(ClsB_Base.Global.CampoMemoRigaColonna(SalvaListinoXQta, riga, 4, ";"), VariantType.Single, "")
                    cPrezzo.Prezzo.Sc3 = Conv(ClsB_Base.Global.CampoMemoRigaColonna(SalvaListinoXQta, riga, 5, ";"), VariantType.Single, "")

                    'Se è nel range di prezzo e non stato ancora preso in calcolo uno piu grande...
                    If ((cPrezzo.Qta > 0) And (cPrezzo.Qta <= Qta)) Then
                        ' Only the price and the three discounts are taken from the tier;
                        ' commissions in Pre stay as they were.
                        If cPrezzo.Qta > UltimaQtaPresaInCalcolo Then
                            Me.Pre.Prezzo = cPrezzo.Prezzo.Prezzo
                            Me.Pre.Sc1 = cPrezzo.Prezzo.Sc1
                            Me.Pre.Sc2 = cPrezzo.Prezzo.Sc2
                            Me.Pre.Sc3 = cPrezzo.Prezzo.Sc3
                            UltimaQtaPresaInCalcolo = cPrezzo.Qta
                        End If
                    End If
                Next
                ' No tier applied, e.g. Qta 5 with the tiers above: Pre goes back to the saved
                ' standard price, undoing a tier price left by an earlier call with a larger
                ' quantity.
                If UltimaQtaPresaInCalcolo = 0 Then Me.Pre = Me.CalcolaPrezzoFinito_SalvaPrezzoStandard
            End If
        End If

        '*** Calcola prezzo finito - PROMOZIONE
        If Me._Chiave.Tipo = GEA_TipoListino.Acquisti Then Exit Sub

        ' Purchase lists have already returned above, so promotions, VAT removal and agent
        ' commissions apply only to sales. An error from the promotion lookup is swallowed and Pre
        ' keeps its value.
        Try
            If Gea.GetGBL_PROMOZIONI Then
                ' The flag is raised before the call, so saving stays blocked even when the
                ' promotion lookup fails.
                Me.DisabilitaSalvataggio = True
                ' The promotion is chosen by date, article, quantity, customer and list number and
                ' comes back as the new Pre; LabelOut is handed through unchanged.
                Me.Pre = Gea.GetPromozione(Data, Me._Chiave.CodArt, Qta, Me.Pre, Me._Chiave.CliFor, Me._NumLis, LabelOut)
            End If
        Catch ex As Exception
        End Try

        ' SCORPORO IVA AL PREZZO
        Try
            ' VAT is removed only from LS_LIST prices; LS_PREF prices keep their value, and the
            ' save block is raised here too.
            If ScorporoIVA Then
                If Me.Table = "LS_LIST" Then
                    Me.DisabilitaSalvataggio = True
                    Me.Pre = Gea.ListiniIvati_ScorporaIva(Me.Pre, Me._Chiave.CodArt, Me._NumLis)
                End If
            End If
        Catch ex As Exception
        End Try
        ' SCORPORO IVA AL PREZZO

        Try
            If (Gea.GetGBL_PROVVIGIONI = True) Then
                ' An agent's default rates are read only when an agent code is given and the price
                ' carries neither percentage nor amount commissions, so rates already set by the
                ' list or the discounts table are kept.
                If (CodAgente <> "" And Me.Pre.ProvvAg = 0 And Me.Pre.ProvvSub = 0 And Me.Pre.ImpProvvAg = 0 And Me.Pre.ImpProvvSub = 0) Then
                    Try
                        ' Reads the agent's two rates from AN_ANAG; the columns are then taken by
                        ' position 0 and 1, in the order of the select list.
                        Dim DR As DataRow = DBFunct.LeggiTabella("AN_ANAG", "WHERE AN_COD = " & DBFunct.CSQL(CodAgente, ConvSQL.STR_Conv), "AN_AGENTI_PROVVAG, AN_AGENTI_PROVVSUB")
                        If DR IsNot Nothing Then
                            Me.Pre.ProvvAg = Conv(DR.Item(0), VariantType.Single, "")
                            Me.Pre.ProvvSub = Conv(DR.Item(1), VariantType.Single, "")
                            ' The amount-based commissions are zeroed so only the percentages just
                            ' read apply.
                            Me.Pre.ImpProvvAg = 0
                            Me.Pre.ImpProvvSub = 0
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    '****************************************************************************
    '*** legge il prezzo dal listino indicato (se S.O. lista molto lunga) oppure esegue la ReadTable
    '****************************************************************************
    Private Sub LeggiListino()

        ' Articles whose price is derived from value skip the tables entirely: the price is
        ' computed from the current cost at DataListino.
        Dim MaRead As LormeTo.MagaRead = Gea.GetMagaRead(Me._Chiave.CodArt)
        If MaRead.CALCOLAPREZZOV_DAVALORE Then
            '*** Legge dal costo
            Dim Maga_Cl_Costo As New Maga(Me._Chiave.CodArt, False, False, , , , "", , )
            ' Current cost for the key's variant, with DataListino passed as both dates of the
            ' valuation.
            Dim VAL As Double = Maga_Cl_Costo.GetValore(GEA_TipoValorizzazione.CostoCorrente, Me.DataListino, Me.DataListino, Me._Chiave.Var, "", 1, 0, 0, Nothing, False, True)

            ' Sales add the article's percentage markup and then a fixed amount: cost 10, markup
            ' 30 and amount 2 give 10 * 130 / 100 = 13, plus 2 = 15, before rounding. Purchase
            ' lists keep the plain cost.
            If Me._Chiave.Tipo = GEA_TipoListino.Vendite Then
                'Ricarichi su prezzo calcolato con il costo
                VAL = VAL * (100 + Maga_Cl_Costo.CALCOLAPREZZOV_DAVAL_RICARICO_PERC) / 100
                VAL += Maga_Cl_Costo.CALCOLAPREZZOV_DAVAL_RICARICO_IMPORTO
            End If

            ' Rounded with the global price rounding; discounts and commissions are cleared
            ' because the computed price is final.
            Me.Pre.Prezzo = ClsB_Base.Global.Arrotonda(VAL, Gea.ArrotondamentoPrezzi)
            Me.Pre.Sc1 = 0
            Me.Pre.Sc2 = 0
            Me.Pre.Sc3 = 0
            Me.Pre.ProvvAg = 0
            Me.Pre.ProvvSub = 0
            ' OldPre is aligned with Pre, so a later Salva sees no price change unless Pre is
            ' edited.
            Me.OldPre = Me.Pre
            ' Table takes whatever ForceTableName holds, and the method returns before ReadTable,
            ' the fallbacks and the automatic discounts.
            Me.Table = Me._Chiave.ForceTableName
            Exit Sub
        End If

        ' ESTRAI LISTINO DALL'ANAGRAFICA DEL CLIENTE
        If Me._Chiave.Tipo = GEA_TipoListino.Acquisti Then
            ' Purchase prices always use LS_PREF with list number 1, and the labels read as
            ' supplier.
            Me._NumLis = 1
            Me.Table = "LS_PREF"
            Me.DescrizioneHeaderCodCliFor = "Cod.Fornitore"
            Me.DescrizioneHeaderDescCliFor = "Fornitore"
        Else
            Me.DescrizioneHeaderCodCliFor = "Cod.Cliente"
            Me.DescrizioneHeaderDescCliFor = "Cliente"
            ' A forced table name overrides the customer lookup, so callers can read a given
            ' common list directly.
            If Me._Chiave.ForceTableName <> "" Then
                Me.Table = Me._Chiave.ForceTableName
                If Me.Table = "LS_LIST" Then
                    ' For LS_LIST the CliFor text carries the list number: "3" gives list 3, while
                    ' an empty or zero value gives list 1. CliFor is then emptied, since LS_LIST
                    ' has no customer key, which also skips the automatic discounts below.
                    Me._NumLis = Conv(Me._Chiave.CliFor, VariantType.Integer, "")
                    If Me._NumLis = 0 Then Me._NumLis = 1
                    Me._Chiave.CliFor = ""
                Else
                    ' Any other forced table uses list 1 and keeps CliFor as the customer code.
                    Me._NumLis = 1
                End If
            Else
                ' With no customer the common list 1 is used.
                If Conv(Me._Chiave.CliFor, VariantType.String, "") = "" Then
                    Me._NumLis = 1
                    Me.Table = "LS_LIST"
                Else

                    ' With a customer, its record decides both the list number and whether LS_PREF
                    ' is used; CliFor stays set, so customer discounts still apply below even when
                    ' the table is LS_LIST.
                    Dim ApriAnagCliente As Anag = Gea.GetAnag(Me._Chiave.CliFor)
                    Me._NumLis = ApriAnagCliente.LISTINO
                    If ApriAnagCliente.LISTPREF = True Then
                        Me.Table = "LS_PREF"
                    Else
                        Me.Table = "LS_LIST"
                    End If
                End If
            End If
        End If

        Try
            ' SaltaLettura keeps Pre as it is and skips the read and every fallback below.
            If Me._Chiave.SaltaLettura = True Then
                Me.OldPre = Me.Pre
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        ' Base read for the table and keys chosen above; the steps below treat a zero price as no
        ' row found.
        Call MyBase.ReadTable()


        ' When sales prices must come from the common list, an LS_PREF row that has a price keeps
        ' its discounts but takes the price from LS_LIST for list _NumLis.
        If Gea.GetGBL_LISTINI_PRZVENDDALISTCOMUNE Then
            If Me._Chiave.Tipo = GEA_TipoListino.Vendite Then
                Try
                    If Me.Table = "LS_PREF" And Me.Pre.Prezzo <> 0 Then
                        'SE ESISTE IL LISTINO COMUNE PRENDE DA LI
                        Dim pKey As New Listino_Chiave
                        pKey = Me._Chiave
                        pKey.ForceTableName = "LS_LIST"
                        pKey.Tipo = GEA_TipoListino.Vendite
                        ' The list number goes into CliFor as text, e.g. 3 becomes "3", which the
                        ' forced LS_LIST branch of LeggiListino converts back.
                        pKey.CliFor = Me._NumLis
                        ' Fetched through Gea.GetListino; an error here leaves the LS_PREF price
                        ' in place.
                        Dim LstLis As Listino = Gea.GetListino(pKey)
                        Me.Pre.Prezzo = LstLis.Pre.Prezzo
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        '*** Se non lo trova in LS_PREF, lo cerca in LS_LIST...
        Try
            ' An LS_PREF row without a price falls back to the whole Pre of the common sales list
            ' for _NumLis; purchases have _NumLis 1, and the sales list is still the source.
            If Me.Table = "LS_PREF" And Me.Pre.Prezzo = 0 Then
                Dim pKey As New Listino_Chiave
                pKey = Me._Chiave
                pKey.ForceTableName = "LS_LIST"
                pKey.Tipo = GEA_TipoListino.Vendite
                pKey.CliFor = Me._NumLis
                Dim LstLis As New Listino(pKey)
                Me.Pre = LstLis.Pre
                ' Purchases keep only the price, dropping the sales discounts and commissions.
                If Me._Chiave.Tipo = GEA_TipoListino.Acquisti Then
                    Me.Pre.Sc1 = 0
                    Me.Pre.Sc2 = 0
                    Me.Pre.Sc3 = 0
                    Me.Pre.ProvvAg = 0
                    Me.Pre.ProvvSub = 0
                End If
            End If
        Catch ex As Exception
        End Try

        '*** Selezionato un cliente/fornitore, recupera sconti automaticamente
        '*** 1) Se Ls_PREF non esiste lo cerca in LS_LIST_ SCONTI (D_SCONTI.Prg)
        '*** 2) Se esiste prende sempre lo sconto base da LS_PREF
        Try
            ' Automatic discounts are read from Sconti only with promotions enabled and a customer
            ' or supplier code in the key.
            If Gea.GetGBL_PROMOZIONI Then
                If Me._Chiave.CliFor <> "" Then
                    Dim PrezziFornCliente As Boolean = True
                    Dim mSConti As GEA_Prezzi
                    '*** Legge dai listini scontati
                    Dim SCO_Chiave As New Sconti_Chiave
                    Dim clsSconti As New Sconti(SCO_Chiave.GetKeyDefaultValue())
                    ' Each returned value follows one rule: 0 leaves Pre unchanged, -1 forces the
                    ' value to 0, and anything else replaces it. Example: Sc1 -1, Sc2 0 and Sc3 5
                    ' give Sc1 0, Sc2 as loaded and Sc3 5.
                    mSConti = clsSconti.GetSconti(Me._Chiave.CliFor, Me._Chiave.CodArt, Me._Chiave.Tipo)

                    If Conv(mSConti.Sc1, VariantType.Single, "") <> 0 Then
                        If mSConti.Sc1 = -1 Then mSConti.Sc1 = 0
                        Me.Pre.Sc1 = Conv(mSConti.Sc1, VariantType.Single, "")
                    End If
                    If Conv(mSConti.Sc2, VariantType.Single, "") <> 0 Then
                        If mSConti.Sc2 = -1 Then mSConti.Sc2 = 0
                        Me.Pre.Sc2 = Conv(mSConti.Sc2, VariantType.Single, "")
                    End If
                    If Conv(mSConti.Sc3, VariantType.Single, "") <> 0 Then
                        If mSConti.Sc3 = -1 Then mSConti.Sc3 = 0
                        Me.Pre.Sc3 = Conv(mSConti.Sc3, VariantType.Single, "")
                    End If
                    If Conv(mSConti.ProvvAg, VariantType.Single, "") <> 0 Then
                        If mSConti.ProvvAg = -1 Then mSConti.ProvvAg = 0
                        Me.Pre.ProvvAg = Conv(mSConti.ProvvAg, VariantType.Single, "")
                    End If
                    If Conv(mSConti.ProvvSub, VariantType.Single, "") <> 0 Then
                        If mSConti.ProvvSub = -1 Then mSConti.ProvvSub = 0
                        Me.Pre.ProvvSub = Conv(mSConti.ProvvSub, VariantType.Single, "")
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        ' Baseline for detecting a price change, taken after every adjustment, so only later edits
        ' count as a change.
        Me.OldPre = Me.Pre
    End Sub

    '******************************************************************
    '*** Imposta altri valori prima di scrivere su Database
    '*** (Al termine di questa routine verrà eseguito il DBWrite)
    '******************************************************************
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        'SETTA LA DATA DI MODIFICA
        Me.DataUltMod = Now

        ' A history line is added only when the price differs from OldPre; changes to discounts or
        ' commissions alone add nothing.
        If Me.OldPre.Prezzo <> Me.Pre.Prezzo Then
            ' The new line holds the timestamp, price and discounts, plus commissions for sales,
            ' and goes on top.
            Dim LsStr As String = "Prezzo dal " & Conv(Now, VariantType.String, "") & " : " & _
                ConvNSFormat(Me.Pre.Prezzo, 2, 11, True, True) & ". Sconti : " & _
                ConvNSFormat(Me.Pre.Sc1, 2, 5, True, True) & "% " & _
                ConvNSFormat(Me.Pre.Sc2, 2, 5, True, True) & "% " & _
                ConvNSFormat(Me.Pre.Sc3, 2, 5, True, True) & "%. "
            If Me._Chiave.Tipo = GEA_TipoListino.Vendite Then
                LsStr &= "Provv. : " & _
                        ConvNSFormat(Me.Pre.ProvvAg, 2, 5, True, True) & "% " & _
                        ConvNSFormat(Me.Pre.ProvvSub, 2, 5, True, True) & "% "
            End If
            LsStr &= vbCrLf

            Dim N As Integer = NRigheCampoMemo(Me.Storico)
            If N > 9 Then N = 9
            Dim n1 As Integer
            For n1 = 1 To N
                LsStr &= RigaCampoMemo(Me.Storico, n1) & vbCrLf
            Next

            ' Storico is replaced whole, and TrattaListaCampi then writes it with the rest of the
            ' row.
            Me.Storico = LsStr
        End If
    End Function

    '******************************************************************
    '=== Validazione della classe dati prima di salvarla su Database
    '=== TRUE = Ok / FALSE = Errori
    '******************************************************************
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' Errors accumulate through ErroreValidazione; the flag and message are reset first, so a
        ' previous attempt does not carry over.
        Me.ValidateOnError = False
        Me.ValidateError = ""

        ' Sales lists of an article marked as not editable in its product data cannot be saved.
        If Me._Chiave.Tipo = GEA_TipoListino.Vendite Then
            Dim MaRead As LormeTo.MagaRead = Gea.GetMagaRead(Me._Chiave.CodArt)
            If MaRead.ListinoNonModif Then
                Call ErroreValidazione("La modifica dei listini di vendita dell'articolo Codice " & Conv(Me._Chiave.CodArt, VariantType.String, "") & " è stata inibita nella scheda prodotto (MAGA01)", "")
            End If

        End If

        ' Raised by CalcolaPrezzoFinito after promotions or VAT removal.
        If Me.DisabilitaSalvataggio Then
            Call ErroreValidazione("Il prezzo è comprensivo di promozione", "")
        End If

        If Me._Chiave.CodArt = "" Then
            Call ErroreValidazione("Codice Articolo mancante", "")
        End If


        ' Only LS_PREF needs a customer or supplier code; the message uses the header text set in
        ' LeggiListino.
        If Me.Table = "LS_PREF" Then
            If Me._Chiave.CliFor = "" Then
                Call ErroreValidazione(Me.DescrizioneHeaderCodCliFor & " mancante", "")
            End If

        End If

        ' A zero price is rejected, matching LeggiListino, which treats zero as a missing row.
        If Me.Pre.Prezzo = 0 Then
            Call ErroreValidazione("Prezzo mancante", "")
        End If

        ' Returns ErrInt.NoValidate when any check failed; otherwise Nothing, which as an Integer
        ' is 0.
        If Me.ValidateOnError Then
            Return ErrInt.NoValidate
        Else
            Return Nothing
        End If
    End Function

    '******************************************************************
    '*** Calcola il prezzo scontato
    '******************************************************************
    Public ReadOnly Property PrezzoScontato() As Double
        Get
            ' Computed by Gea.CalcolaImporto on the current Pre, so when read after
            ' CalcolaPrezzoFinito it reflects tier, promotion and VAT changes.
            Return Gea.CalcolaImporto(Me.Pre, 1, 0)
        End Get
    End Property

    '******************************************************************
    '*** Imposta valori di default della form di stampa
    '******************************************************************
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)
        ' Default layouts of the two label prints; column names carry the Table prefix so they
        ' match the FROM clause built by ComponiFromJoin.
        Select Case NameOfPrint
            ' The LS_PREF label adds customer code and name; AN_ANAG.AN_RAGSOC is available only
            ' through the LS_PREF join.
            Case "LABEL_LS_PREF"
                Call Me.SetPrintFieldValue(Me.Table & ".LS_CODART", 0.1, 0.2, 0, 0, 0, 1, , , , , "Arial", 6)
                Call Me.SetPrintFieldValue("MA_ANAG.MA_DESCRI", 0.1, 0.4, 0, 0, 0, 1, , , , , "Arial", 12)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_CLIFOR", 0.1, 1.6, 0, 0, 0, 1, , , , , "Arial", 6)
                Call Me.SetPrintFieldValue("AN_ANAG.AN_RAGSOC", 0.1, 1.8, 0, 0, 0, 1, , , , , "Arial", 0)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_VALUTA", 0.1, 2.9, 0, 0, 0, 1, , , , , "Arial", 6)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_PREZZO", 1, 2.5, 0, 0, 0, 1, , "Prezzo", , , "Arial", 0, , True)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_SC1", 3.5, 2.5, 0, 0, 0, 1, 10, "% Sconti", , , "Arial", 0, , True)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_SC2", 5.3, 2.5, 0, 0, 0, 1, , ".", , , "Arial", 0, , True)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_SC3", 6.5, 2.5, 0, 0, 0, 1, , ".", , , "Arial", 0, , True)
            ' The LS_LIST label is the same layout without the customer fields.
            Case "LABEL_LS_LIST"
                Call Me.SetPrintFieldValue(Me.Table & ".LS_CODART", 0.1, 0.2, 0, 0, 0, 1, , , , , "Arial", 6)
                Call Me.SetPrintFieldValue("MA_ANAG.MA_DESCRI", 0.1, 0.4, 0, 0, 0, 1, , , , , "Arial", 12)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_VALUTA", 0.1, 2.9, 0, 0, 0, 1, , , , , "Arial", 6)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_PREZZO", 1, 2.5, 0, 0, 0, 1, , "Prezzo", , , "Arial", 0, , True)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_SC1", 3.5, 2.5, 0, 0, 0, 1, 10, "% Sconti", , , "Arial", 0, , True)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_SC2", 5.3, 2.5, 0, 0, 0, 1, , ".", , , "Arial", 0, , True)
                Call Me.SetPrintFieldValue(Me.Table & ".LS_SC3", 6.5, 2.5, 0, 0, 0, 1, , ".", , , "Arial", 0, , True)
        End Select
    End Sub

    '******************************************************************
    '*** Salva la struttura su database
    '*** LabelValidate = NULL  =  Non visualizza errori
    '******************************************************************
    Public Shadows Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing) As Integer
        MyBase.Salva_Start(NoVerify, DBM, LabelValidate)

        ' DBCLASS_ULTERR carries the outcome, and 0 counts as success in the test below.
        DBCLASS_ULTERR = MyBase.Salva_Stop(DBCLASS_ULTERR)
        ' Only a successful save of a purchase price in the currency returned by Gea.GetGBL_EURO
        ' can update the article cost.
        If DBCLASS_ULTERR = 0 And Me._Chiave.Tipo = GEA_TipoListino.Acquisti _
                  And Me._Chiave.Valuta = Gea.GetGBL_EURO Then
            Dim CodFornitore As String = Conv(Me._Chiave.CliFor, VariantType.String, "")
            If CodFornitore <> "" Then
                Dim Maga As New Maga(Me._Chiave.CodArt)
                ' Only when this supplier is the article's main supplier: the discounted price,
                ' rounded with the global rounding, becomes the current cost of the variant with
                ' today's date passed, and also the article cost, then the article is saved.
                If CodFornitore = Conv(Maga.Forn, VariantType.String, "") Then
                    Dim CostoPrezzo As Double = Gea.CalcolaImporto(Me.Pre, 1, Gea.ArrotondamentoPrezzi)
                    Maga.SetCostoCorrente(Conv(Me._Chiave.Var, VariantType.String, ""), CostoPrezzo, True, Now.Date)
                    Maga.Costo = CostoPrezzo
                    Call Maga.Salva()
                End If
            End If
        End If

        ' The Gea caches are cleared whatever the save result.
        Call Me.AggiornaGetClsListino()
        Return DBCLASS_ULTERR
    End Function

    '******************************************************************
    '*** Elimina la struttura su database
    '******************************************************************
    Public Shadows Function Elimina(Optional ByVal LabelValidate As Object = Nothing) As Integer
        MyBase.Elimina_Start(LabelValidate)

        ' The caches are cleared after Elimina_Start and before Elimina_Stop, and the final result
        ' comes from Elimina_Stop.
        Call Me.AggiornaGetClsListino()
        Return MyBase.Elimina_Stop(DBCLASS_ULTERR)
    End Function

    '******************************************************************
    '*** Questa funzione serve ad aggiornare la CONSTS con la struttura al giusto
    '*** valore cambiato. Questa operazione serve a creare la ged_OGGETTI
    '******************************************************************
    Public Sub AggiornaGetClsListino()
        Gea.W_ClsList = Nothing
        Gea.W_PKList = Nothing 'Reimposto W_PKList = Nothing cosi se non trova in memoria lo ricarica e rifà la trova.
    End Sub

    '******************************************************************
    '*** Duplica il Listino Base indicato con il Listino Base Creato
    '***(chiamato da M_SCHEDA_PRODOTTO dal pulsante 'Crea Nuovo Listino')
    '******************************************************************
    Public Sub DuplicaListinoBase(ByVal NumLisSelected As Integer, ByVal NumLisCreated As Integer, Optional ByVal ProgressBar As Object = Nothing)
        Dim i As Integer

        ' Reads every LS_LIST row of the source list, ordered by article code.
        Dim DBOrigine As New DBMaster(Nothing)
        DBOrigine.Open("", Nothing, "SELECT * FROM LS_LIST WHERE LS_NUMLIS = " & CSQL(NumLisSelected, ConvSQL.INT_Conv) & " ORDER BY LS_CODART")

        DBOrigine.MoveFirstRow()
        Dim n As Integer = DBOrigine.MaxRows
        ' n is the row count; with zero rows the loop does not run, so the progress division never
        ' sees zero.
        For i = 1 To n
            Dim CodArticolo As String = "", PrezzoVar As String = "", PrezzoValuta As String = ""
            CodArticolo = Conv(DBOrigine.FieldValue("LS_CODART"), VariantType.String, "")
            PrezzoVar = Conv(DBOrigine.FieldValue("LS_VAR"), VariantType.String, "")
            PrezzoValuta = Conv(DBOrigine.FieldValue("LS_VALUTA"), VariantType.String, "")

            Try 'Se non c'è il campo di ProgressBar non lo incrementa...
                ' Progress in percent, e.g. row 50 of 200 gives 25.
                Dim val As Single = CSng(i / n * 100)
                Call ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, val, True)
            Catch ex As Exception
            End Try
            ' Lets the interface refresh between rows of a long copy.
            Call ClsB_Base.Form.DoEvents()

            Dim PKeyLis As New Listino_Chiave
            Dim PKeyLisDaSalvare As New Listino_Chiave
            PKeyLis.Tipo = GEA_TipoListino.Vendite
            ' For LS_LIST keys CliFor carries the list number as text, so the source key uses
            ' NumLisSelected and the target key differs only by NumLisCreated.
            PKeyLis.CliFor = NumLisSelected
            PKeyLis.CodArt = CodArticolo
            PKeyLis.Var = PrezzoVar
            PKeyLis.Valuta = PrezzoValuta
            PKeyLis.ForceTableName = "LS_LIST"

            PKeyLisDaSalvare = PKeyLis
            PKeyLisDaSalvare.CliFor = NumLisCreated

            '****** Crea il Listino Base NumLisCreated ******
            Dim ClsPrzListinoBase As New Listino(PKeyLis)
            ' Only rows the Listino load reports as existing are copied.
            If ClsPrzListinoBase.Exist Then
                '*** Sovrascrive dati del listino base creato con quelli del listino selezionato
                Dim ClsPrzListinoBaseCreato As New Listino(PKeyLisDaSalvare)
                ' The target is loaded first, so an existing target row is overwritten and a
                ' missing one is created; price and history come from the source.
                ClsPrzListinoBaseCreato.Pre = ClsPrzListinoBase.Pre
                ClsPrzListinoBaseCreato.Storico = ClsPrzListinoBase.Storico

                ' Salva compares the copied price with the target's OldPre: for a new target,
                ' whose price is 0, a fresh history line goes on top of the copied history. A row
                ' that fails validation is left uncopied and the loop moves on.
                Call ClsPrzListinoBaseCreato.Salva()
            End If

            Call DBOrigine.MoveNextRow()
        Next
        ' Resets the progress bar once all rows are done.
        Call ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, 0, False)
    End Sub

    '******************************************************************
    '*** Aggiorna gli sconti (W_TABELLA =  LS_PREF o  LS_LIST)
    '******************************************************************
    Public Function AggiornaSconti(ByVal W_Tabella As String, _
                                    ByVal W_WHERE As String, _
                                    ByVal Sc1 As Single, _
                                    ByVal Sc2 As Single, _
                                    ByVal Sc3 As Single) As Long

        ' Any ORDER BY part is cut off, since an UPDATE takes no ORDER BY.
        Dim IpSort As Integer = InStr(W_WHERE, "ORDER BY")
        If IpSort > 0 Then W_WHERE = Mid(W_WHERE, 1, IpSort - 1)

        Dim Str As String = ""
        ' W_WHERE is appended after the SET list as given, so it must start with WHERE, or be
        ' empty to update every row. Example: "WHERE LS_NUMLIS = 2 ORDER BY LS_CODART" ends the
        ' statement with "WHERE LS_NUMLIS = 2 ".
        Str = Str & "UPDATE " & W_Tabella & " SET " & _
                                        "LS_SC1 = " & CSQL(Sc1, ConvSQL.SNG_Conv) & ", " & _
                                        "LS_SC2 = " & CSQL(Sc2, ConvSQL.SNG_Conv) & ", " & _
                                        "LS_SC3 = " & CSQL(Sc3, ConvSQL.SNG_Conv) & " "
        Str = Str & W_WHERE

        ' Runs directly in the database, so Salva_ValidaClasse, the history and the cache reset of
        ' AggiornaGetClsListino are not involved; the value from ExecuteSQL is returned as is.
        Return DBFunct.ExecuteSQL(Str, , , , , , , , , , , True, False)
    End Function

    '******************************************************************
    '*** Aggiorna le provvigioni (W_TABELLA =  LS_PREF o  LS_LIST)
    '******************************************************************
    Public Function AggiornaProvvigioni(ByVal W_Tabella As String, _
                                    ByVal W_WHERE As String, _
                                    ByVal ProvvAg As Single, _
                                    ByVal ProvvSub As Single) As Long

        ' Same trimming and WHERE rules as AggiornaSconti.
        Dim IpSort As Integer = InStr(W_WHERE, "ORDER BY")
        If IpSort > 0 Then W_WHERE = Mid(W_WHERE, 1, IpSort - 1)

        Dim Str As String = ""
        ' Sets both commission percentages on every matching row.
        Str = Str & "UPDATE " & W_Tabella & " SET " & _
                                        "LS_PROVVAG = " & CSQL(ProvvAg, ConvSQL.SNG_Conv) & ", " & _
                                        "LS_PROVVSUB = " & CSQL(ProvvSub, ConvSQL.SNG_Conv) & " "
        Str = Str & W_WHERE

        ' Direct SQL again: no validation or history, and the Gea caches stay as they are.
        Return DBFunct.ExecuteSQL(Str, , , , , , , , , , , True, False)
    End Function

    '******************************************************************
    '*** Aggiorna i prezzi applicando un ricarico opportuno
    '*** TIPOMOD =      VUOTO : Applica ricarico
    '***                        DAACQ : Prende il prezzo di acquisto con sconti
    '***                        DAMATPRIMA :Prende il prezzo della materia prima * il peso del prod.
    '******************************************************************
    Public Function AggiornaPrezziConRicarico(ByVal TIPOMOD As String, _
                                    ByVal W_Tabella As String, _
                                    ByVal W_WHERE As String, _
                                    ByVal Ricarico As Single, _
                                    ByVal Arrotondamento As Single, _
                                    ByVal RicaricoSuPrezzoScontato As Boolean, _
                                    Optional ByVal CostoMatPrima As Double = 0, _
                           Optional ByVal ProgressBar As Object = Nothing) As Integer

        ' Counts the rows that got a positive new price and were passed to Salva.
        Dim TotRec As Integer = 0

        ' Any ORDER BY from the caller is replaced by ordering on the article code.
        Dim IpSort As Integer = InStr(W_WHERE, "ORDER BY")
        If IpSort > 0 Then W_WHERE = Mid(W_WHERE, 1, IpSort - 1)

        W_WHERE = W_WHERE & " ORDER BY LS_CODART"

        Dim ArrX As New ArrayList
        ArrX.Clear()

        '*** Apre tabella
        Dim Str As String = W_Tabella
        ' Joining MA_ANAG lets W_WHERE filter on article columns, while only the list table's own
        ' columns are selected.
        Str = DBCreaJoin(Str, "MA_ANAG", W_Tabella & ".LS_CODART = MA_ANAG.MA_COD")
        Str = "SELECT " & W_Tabella & ".* FROM " & Str & " "

        Dim WHERE As String = ""
        WHERE = WHERE & Str
        WHERE = WHERE & W_WHERE

        Dim PKey As New Listino_Chiave
        Dim Pass As Integer = 0

        '*** Legge in ciclo
        Dim RsListino As New DBReader(Nothing)
        ' All keys are collected first and the reader is closed before any Listino is loaded or
        ' saved, so no write happens while the result set is open.
        RsListino.Open("", Nothing, WHERE)
        Do While RsListino.Read()
            PKey.ForceTableName = W_Tabella
            PKey.Tipo = GEA_TipoListino.Vendite
            ' LS_TIPO 1 marks purchases; any other value is treated as sales.
            If Conv(RsListino.FieldValue("LS_TIPO"), VariantType.Integer, "") = 1 Then PKey.Tipo = GEA_TipoListino.Acquisti
            PKey.CodArt = Conv(RsListino.FieldValue("LS_CODART"), VariantType.String, "")
            PKey.Var = Conv(RsListino.FieldValue("LS_VAR"), VariantType.String, "")
            PKey.Valuta = Conv(RsListino.FieldValue("LS_VALUTA"), VariantType.String, "")
            Try
                ' For LS_LIST the list number becomes CliFor, which the forced LS_LIST branch of
                ' LeggiListino turns back into _NumLis; for other tables CliFor is the row's code.
                ' The first assignment is what remains if reading the column fails.
                If W_Tabella = "LS_LIST" Then
                    PKey.CliFor = "1"
                    PKey.CliFor = Conv(RsListino.FieldValue("LS_NUMLIS"), VariantType.String, "")
                Else
                    PKey.CliFor = ""
                    PKey.CliFor = Conv(RsListino.FieldValue("LS_CLIFOR"), VariantType.String, "")
                End If
            Catch ex As Exception
            End Try

            ArrX.Add(PKey)
        Loop
        RsListino.Close()
        RsListino = Nothing

        Pass = 0
        Dim el As New Listino_Chiave
        Dim el1 As Listino_Chiave
        ' Each key is loaded as a full Listino, so the starting price is the one LeggiListino
        ' resolves, fallbacks and automatic discounts included.
        For Each el1 In ArrX
            el = el1
            ' An error on one key skips only that key, and the loop goes on with the next.
            Try
                Pass = Pass + 1
                Dim clsPrzListino As New Listino(el)
                Dim PrezzoRicaricato As Double = 0
                ' DAACQ: the base is the article's purchase price, taken net through
                ' Gea.CalcolaImporto when RicaricoSuPrezzoScontato is set, otherwise the gross
                ' price.
                If TIPOMOD = "DAACQ" Then
                    Dim CodArt As String = Conv(el.CodArt, VariantType.String, "")
                    Dim clsMaga As New Maga(CodArt, , True)

                    '*** Ricarico dal prezzo di Acquisto *************
                    PrezzoRicaricato = 0
                    If RicaricoSuPrezzoScontato Then
                        '*** Ricarico dal prezzo scontato
                        PrezzoRicaricato = Gea.CalcolaImporto(clsMaga.PrezzoAcquisto, 1)
                    Else
                        PrezzoRicaricato = clsMaga.PrezzoAcquisto.Prezzo
                    End If
                    '**************************************************
                ElseIf TIPOMOD = "DAMATPRIMA" Then
                    ' DAMATPRIMA: CostoMatPrima is divided by 1000 and multiplied by the unit
                    ' weight, e.g. 10000 and weight 0.8 give 10 * 0.8 = 8.
                    Dim CodArt As String = Conv(el.CodArt, VariantType.String, "")
                    Dim clsMaga As New Maga(CodArt, , True)

                    '*** Ricarico dalla Materia Prima *************
                    'ESEMPIO:
                    'PRODOTTO PESA KG 0,8 - IN MAGA HO UN COSTO DEL MATERIALE 
                    'PRELEVATO PER KG (Forbite) PARI A 9 (34 * 1000/3779.36 - MATERIALE 
                    'RIVESTITO IN FORBITE 3779.36 CHE COSTA 34 IL KG - RICAVATO DALLA 
                    'VARIANTE DI DEFAULT DEL PORODOTTO.
                    'SE 1 KG DI FORBITE COSTA 10, IL PREZZO RICAVATO SARA 10 * 0,8
                    PrezzoRicaricato = Conv(CostoMatPrima, VariantType.Double, "") / 1000
                    PrezzoRicaricato = PrezzoRicaricato * clsMaga.PESOUNIT
                    '**************************************************
                Else
                    ' Default: the base is the current list price; with RicaricoSuPrezzoScontato
                    ' the base becomes the net price from CalcolaImporto and the three discounts
                    ' are cleared, so the markup takes their place.
                    PrezzoRicaricato = clsPrzListino.Pre.Prezzo
                    If RicaricoSuPrezzoScontato Then
                        '*** Ricarico dal prezzo scontato
                        PrezzoRicaricato = Gea.CalcolaImporto(New GEA_Prezzi() With {.Prezzo = PrezzoRicaricato, .Sc1 = clsPrzListino.Pre.Sc1, .Sc2 = clsPrzListino.Pre.Sc2, .Sc3 = clsPrzListino.Pre.Sc3}, 1)

                        'Elimina gli sconti dal prodotto in LS_LIST
                        clsPrzListino.Pre.Sc1 = 0
                        clsPrzListino.Pre.Sc2 = 0
                        clsPrzListino.Pre.Sc3 = 0
                    End If
                End If

                '*** Applica Ricarico al prezzo e salva
                If PrezzoRicaricato > 0 Then
                    ' Markup in percent, then rounding: base 50 and Ricarico 20 give 50 + 50 * 20
                    ' / 100 = 60, then rounded by Arrotondamento. A base of zero or less leaves
                    ' the row unsaved and uncounted.
                    PrezzoRicaricato = PrezzoRicaricato + (PrezzoRicaricato * Conv(Ricarico, VariantType.Single, "") / 100)
                    PrezzoRicaricato = ClsB_Base.Global.Arrotonda(PrezzoRicaricato, Conv(Arrotondamento, VariantType.Single, ""))

                    clsPrzListino.Pre.Prezzo = PrezzoRicaricato
                    ' Saved through Salva, so validation, the history line and the cache reset
                    ' apply; TotRec counts the row once Salva has been called.
                    clsPrzListino.Salva()

                    TotRec = TotRec + 1
                End If

                Try 'Se non c'è il campo di ProgressBar non lo incrementa...
                    ' Progress uses the position in the collected key list.
                    Dim val As Single = CSng(Pass / ArrX.Count * 100)
                    Call ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, val, True)
                Catch ex As Exception
                End Try
            Catch ex As Exception
                Dim Appoggio32 As String = ""
            End Try
        Next
        Call ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, 0, False)

        Return TotRec
    End Function

    '******************************************************************
    '*** Stampa sintetica del listino con oppure senza scaglioni
    '******************************************************************
    Public Sub StampaConScaglioni(ByVal LabelAcqVen As String, ByVal W_WHERE As String, ByVal W_Numlis As String, ByVal W_CliFor As String, Optional ByVal PDF As Boolean = False)
        ' LS_LIST is used unless a customer or supplier code is given.
        Dim WTabella As String = "LS_LIST"


        Dim PrintSoloLsList As Boolean = True
        ' Only "ACQUISTI" turns off the commission columns, the tier fallback from
        ' Listino_PrezziXQta and the commission-by-discount lines; any other label prints them.
        If LabelAcqVen = "ACQUISTI" Then
            PrintSoloLsList = False
        End If

        Dim TitolodaStampa As String = Traduci("Stampa Listino " & LabelAcqVen & " con Scaglioni - ", GlobalLanguage.EnglishLanguage)
        ' A customer or supplier switches to LS_PREF and puts its name and code in the title;
        ' otherwise the title shows W_Numlis, which is used only there, so W_WHERE must do the
        ' filtering.
        If (W_CliFor <> "") Then
            WTabella = "LS_PREF"
            Dim ClsLoadAnag As New AnagRead(W_CliFor, "*")
            TitolodaStampa &= ClsLoadAnag.DatiAnag.RagSoc & " (" & W_CliFor & ")"
        Else
            TitolodaStampa &= "Listino N. " & W_Numlis
        End If

        Dim X As New ArrayList
        X.Clear()

        Dim TextTitolo As String = ""
        TextTitolo &= TitolodaStampa & vbCrLf
        TextTitolo &= Traduci("Verranno estratti i prezzi per scaglioni di quantità venduta", GlobalLanguage.EnglishLanguage)
        If PrintSoloLsList Then
            TextTitolo &= Traduci(" e le provvigioni agenti per scaglioni di sconto", GlobalLanguage.EnglishLanguage)
        End If
        TextTitolo &= vbCrLf

        Dim P As Object = Nothing

        ' When no printer object comes back, the method stops without printing.
        P = Stampa_DbClassSetPrinter(Printer.TypePrint.PrintReport, PDF, , , , TextTitolo)
        If P Is Nothing Then Exit Sub

        P.PDoc.DocumentName = TitolodaStampa

        Dim Cmd As String = ""

        ' The first four header widths add up to 62, the same as the fixed widths of the first
        ' four fields of each row, so headers and values line up.
        Cmd &= ConvSSFixedLength("Codice", 19)
        Cmd &= ConvSSFixedLength("Descrizione", 33)
        Cmd &= ConvSSFixedLength("Var.", 5)
        Cmd &= ConvSSFixedLength("Div.", 5)
        Cmd &= ConvSSFixedLength("     Prezzo", 11)
        Cmd &= ConvSSFixedLength(" Sconti(%)", 18)
        Cmd &= ConvSSFixedLength("", 13)
        If PrintSoloLsList Then
            Cmd &= ConvSSFixedLength("Provvigioni(%)", 16)
            Cmd &= ConvSSFixedLength("Agenti", 6)
            Cmd &= ConvSSFixedLength(" SubAg", 6)
        End If
        P.AddRow(Cmd, Printer.TypeOfRow.TitleColumn)

        Dim StampaTestiSuImp As Boolean = True
        Dim ser As DBReader = Nothing
        Try
            Dim Str As String = WTabella
            ' The article description comes from MA_ANAG through the join; W_WHERE is appended as
            ' given, including any ORDER BY.
            Str = DBCreaJoin(Str, "MA_ANAG", WTabella & ".LS_CODART = MA_ANAG.MA_COD")
            Str = "SELECT " & WTabella & ".*, MA_ANAG.MA_DESCRI FROM " & Str & " "

            Dim WHERE As String = ""
            WHERE = WHERE & Str
            WHERE = WHERE & W_WHERE

            ser = New DBReader(Nothing, , WHERE)
            Do While ser.Read()
                ' Keeps a desktop interface responsive while rows are read.
                If Not ClsB_Base.Global.IsWebProject Then Call System.Windows.Forms.Application.DoEvents() 'In WebProject visualizza SPLASH WAIT SCREEN

                '*** Estrae dati dalla tabella
                Dim W_CODART As String = Conv(ser.FieldValue("LS_CODART"), VariantType.String, "")
                Dim W_MA_DESCRI As String = Conv(ser.FieldValue("MA_DESCRI"), VariantType.String, "")
                Dim W_LS_VAR As String = Conv(ser.FieldValue("LS_VAR"), VariantType.String, "")
                Dim W_LS_VALUTA As String = Conv(ser.FieldValue("LS_VALUTA"), VariantType.String, "")

                Dim W_LS_PREZZO As Double = Conv(ser.FieldValue("LS_PREZZO"), VariantType.Double, "")
                Dim W_LS_SC1 As Single = Conv(ser.FieldValue("LS_SC1"), VariantType.Single, "")
                Dim W_LS_SC2 As Single = Conv(ser.FieldValue("LS_SC2"), VariantType.Single, "")
                Dim W_LS_SC3 As Single = Conv(ser.FieldValue("LS_SC3"), VariantType.Single, "")
                Dim W_LS_PROVVAG As Single = Conv(ser.FieldValue("LS_PROVVAG"), VariantType.Single, "")
                Dim W_LS_PROVVSUB As Single = Conv(ser.FieldValue("LS_PROVVSUB"), VariantType.Single, "")
                Dim W_LS_PRZXQTA As String = Conv(ser.FieldValue("LS_PRZXQTA"), VariantType.String, "")

                Cmd = ""
                Cmd &= ConvSSFixedLength(Conv(W_CODART, VariantType.String, ""), 19)
                Cmd &= ConvSSFixedLength(Conv(W_MA_DESCRI, VariantType.String, ""), 33)
                Cmd &= ConvSSFixedLength(Conv(W_LS_VAR, VariantType.String, ""), 5)
                Cmd &= ConvSSFixedLength(Conv(W_LS_VALUTA, VariantType.String, ""), 5)
                Cmd &= ConvNSFormat(W_LS_PREZZO, 2, 11, True, True)
                Cmd &= ConvNSFormat(W_LS_SC1, 2, 6)
                Cmd &= ConvNSFormat(W_LS_SC2, 2, 6)
                Cmd &= ConvNSFormat(W_LS_SC3, 2, 6)
                ' The 29 blanks after the discounts leave room for the discount thresholds printed
                ' in the lines below, so the commissions land in the last two columns.
                Cmd &= ConvSSFixedLength(Conv("", VariantType.String, ""), 29)
                If PrintSoloLsList Then
                    Cmd &= ConvNSFormat(W_LS_PROVVAG, 2, 6)
                    Cmd &= ConvNSFormat(W_LS_PROVVSUB, 2, 6)
                End If
                P.AddRow(Cmd)

                ' Slots 0 to 100 hold the tier lines and the commission lines of one article, and
                ' both arrays are cleared for every row so nothing carries over from the previous
                ' article; an article with more than 101 entries in either list raises an index
                ' error, handled by the Catch at the end.
                Dim STR_Prezzi(100) As String
                Dim STR_Sconti(100) As String

                Dim resetStr As Integer = 0
                Do
                    STR_Prezzi(resetStr) = ""
                    STR_Sconti(resetStr) = ""
                    resetStr += 1
                Loop Until resetStr > 100


                ' Tiers come from the row's own LS_PRZXQTA text; when that is empty and the print
                ' is for sales, they come from Listino_PrezziXQta for the article, variant and
                ' currency.
                If Conv(W_LS_PRZXQTA, VariantType.String, "") <> "" Then
                    Dim pass As Integer = 0
                    Dim UltimaQtaPresaInCalcolo As Single = 0

                    Dim riga As Integer
                    Dim RigheMem As Integer = ClsB_Base.Global.NRigheCampoMemo(W_LS_PRZXQTA)
                    For riga = 1 To RigheMem
                        Dim cPrezzo As Listino_PrezziXQta_Struct

                        cPrezzo.Qta = Conv(ClsB_Base.Global.CampoMemoRigaColonna(W_LS_PRZXQTA, riga, 1, ";"), VariantType.Single, "")
                        cPrezzo.Prezzo.Prezzo = Conv(ClsB_Base.Global.CampoMemoRigaColonna(W_LS_PRZXQTA, riga, 2, ";"), VariantType.Double, "")
                        cPrezzo.Prezzo.Sc1 = Conv(ClsB_Base.Global.CampoMemoRigaColonna(W_LS_PRZXQTA, riga, 3, ";"), VariantType.Single, "")
                        cPrezzo.Prezzo.Sc2 = Conv(ClsB_Base.Global.CampoMemoRigaColonna(W_LS_PRZXQTA, riga, 4, ";"), VariantType.Single, "")
                        cPrezzo.Prezzo.Sc3 = Conv(ClsB_Base.Global.CampoMemoRigaColonna(W_LS_PRZXQTA, riga, 5, ";"), VariantType.Single, "")

                        ' Each tier line is a 30-character threshold label followed by price and
                        ' discounts; 32 leading blanks plus 30 make 62, so the tier price starts
                        ' in the article price column.
                        STR_Prezzi(pass) &= ConvSSFixedLength("Per quantità > di " & ConvNSFormat(cPrezzo.Qta, 2, 0, True, True) & ":", 30)
                        STR_Prezzi(pass) &= ConvNSFormat(cPrezzo.Prezzo.Prezzo, 2, 11, True, True)
                        STR_Prezzi(pass) &= ConvNSFormat(cPrezzo.Prezzo.Sc1, 2, 6)
                        STR_Prezzi(pass) &= ConvNSFormat(cPrezzo.Prezzo.Sc2, 2, 6)
                        STR_Prezzi(pass) &= ConvNSFormat(cPrezzo.Prezzo.Sc3, 2, 6)

                        pass += 1
                    Next
                Else
                    If (PrintSoloLsList) Then
                        Dim pass As Integer = 0
                        Dim Prezzi As New Listino_PrezziXQta(W_CODART, W_LS_VAR, W_LS_VALUTA)

                        Dim ix As New Listino_PrezziXQta_Struct
                        For Each ix In Prezzi.cPrezzi
                            Dim ePrezzo As Listino_PrezziXQta_Struct
                            ePrezzo = ix

                            STR_Prezzi(pass) &= ConvSSFixedLength("Per quantità > di " & ConvNSFormat(ePrezzo.Qta, 2, 0, True, True) & ":", 30)
                            STR_Prezzi(pass) &= ConvNSFormat(ePrezzo.Prezzo.Prezzo, 2, 11, True, True)
                            STR_Prezzi(pass) &= ConvNSFormat(ePrezzo.Prezzo.Sc1, 2, 6)
                            STR_Prezzi(pass) &= ConvNSFormat(ePrezzo.Prezzo.Sc2, 2, 6)
                            STR_Prezzi(pass) &= ConvNSFormat(ePrezzo.Prezzo.Sc3, 2, 6)

                            pass += 1
                        Next ix

                    End If
                End If

                If (PrintSoloLsList) Then
                    Dim pass As Integer = 0
                    ' Commission rates by discount threshold are listed for sales only, by article
                    ' and variant.
                    Dim PrezziSConti As New Listino_ProvvXSconti(W_CODART, W_LS_VAR)

                    Dim ix As New Listino_ProvvXSconti_Struct
                    For Each ix In PrezziSConti.cPrezzi
                        Dim ePrezzo As Listino_ProvvXSconti_Struct
                        ePrezzo = ix

                        STR_Sconti(pass) &= ConvSSFixedLength("  Per Sconti > del " & ConvNSFormat(ePrezzo.Sconto, 2, 0, True, True) & "% :", 29)
                        STR_Sconti(pass) &= ConvNSFormat(ePrezzo.ProvvAg, 2, 6)
                        STR_Sconti(pass) &= ConvNSFormat(ePrezzo.ProvvSub, 2, 6)

                        pass += 1
                    Next ix

                End If


                ' Slot i of the tier lines and slot i of the commission lines print side by side
                ' on one line, e.g. three tiers and one threshold give three lines, the first
                ' carrying both; slots where both are empty are skipped.
                Dim HowManyPrice As Integer = 0
                Do
                    If STR_Prezzi(HowManyPrice) <> "" Or STR_Sconti(HowManyPrice) <> "" Then
                        Cmd = ""
                        Cmd &= ConvSSFixedLength(Conv("", VariantType.String, ""), 32)
                        Cmd &= ConvSSFixedLength(Conv(STR_Prezzi(HowManyPrice), VariantType.String, ""), 59)
                        Cmd &= ConvSSFixedLength(Conv(STR_Sconti(HowManyPrice), VariantType.String, ""), 41)
                        P.AddRow(Cmd)
                    End If
                    HowManyPrice += 1
                Loop Until HowManyPrice > 100
            Loop
            ser.Close()
            ser = Nothing
        Catch ex As Exception
            ' On any error the reader is closed and the error reported; the print below still runs
            ' with the rows added so far.
            If ser IsNot Nothing Then ser.Close()
            Call ErroreGestito(NomePagina, TitolodaStampa, 1, "Errore di impostazione stampa", Nothing)
        End Try

        Call Stampa_DbClassEseguiStampa(P)
    End Sub

End Class
