' Gathers lookup data and list-filling helpers for company records in the Gea module: a keyword
' table of business sectors, company-size codes, and combo boxes of customers or suppliers and of
' categories. SetSettoreFromRagSoc_Carica_eP fills the shared list SetSettoreFromRagSoc_eP once,
' so it must run before anything reads that list. SetDimensioniFromRagSoc returns the same
' one-letter codes that SetComboBox_DimensioniAzienda offers, so its result can select a combo
' entry directly. SetComboBox_CliFor and SetComboBox_CliFor_BIS share one private WHERE builder,
' so any filter added there reaches both lists.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Form

Partial Public Module Gea

    ''' <summary>
    ''' Fills the module-level list SetSettoreFromRagSoc_eP with entries of the form
    ''' "sector;detail;keyword". The first field is a GEA_SETTORE_ constant, the second is an
    ''' optional sub-description (often empty), and the third is the text fragment tied to that
    ''' sector. The keyword is in upper case, and any spaces inside the quotes are part of it.
    ''' </summary>
    Sub SetSettoreFromRagSoc_Carica_eP()
        ' Makes the load happen once: later calls find a non-empty list and return at once, so
        ' entries are never added twice. Code that reads the list must call this method first.
        If SetSettoreFromRagSoc_eP.Count > 0 Then Exit Sub
        ' Any exception while adding is swallowed, so a failure leaves the list partly filled, and
        ' the Count check will block a reload on later calls.
        Try
            Call SetSettoreFromRagSoc_eP.Clear()
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ABBIGLIAMENTO & ";" & "UOMO DONNA" & ";" & "ABBIGLIAMENTO")
            ' Entries for one sector are grouped, but the detail differs per keyword: here
            ' "CALZATUR" maps to the footwear detail while its neighbours map to "UOMO DONNA" or
            ' "MAGLIERIA".
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ABBIGLIAMENTO & ";" & "CALZATURE" & ";" & "CALZATUR")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ABBIGLIAMENTO & ";" & "UOMO DONNA" & ";" & "CONFEZIONI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ABBIGLIAMENTO & ";" & "UOMO DONNA" & ";" & "FASHION")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ABBIGLIAMENTO & ";" & "MAGLIERIA" & ";" & "MAGLIFICIO")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ABBIGLIAMENTO & ";" & "MAGLIERIA" & ";" & "MAGLIERIA")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALBERGHIERO & ";" & "3S" & ";" & "HOTEL ")
            ' An empty middle field gives an entry such as "<sector>;;RESIDENCE ". The trailing
            ' space stays inside the keyword, so it no longer matches text where the word is
            ' followed directly by another character.
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALBERGHIERO & ";" & "" & ";" & "RESIDENCE ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALBERGHIERO & ";" & "" & ";" & "B&B ")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGENZIE & ";" & "" & ";" & "AGENZIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGENZIE & ";" & "" & ";" & "IMMOBILIARE")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGRICOLTURA & ";" & "AGRITURISMO" & ";" & "AGRITUR")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGRICOLTURA & ";" & "" & ";" & "ALLEVAMENTO")
            ' Both "AZ.AGR." and "AZ. AGR." are listed so that both spellings of the abbreviation
            ' have a keyword; the dots are literal characters.
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGRICOLTURA & ";" & "COLTIVATORE" & ";" & "AZ.AGR.")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGRICOLTURA & ";" & "COLTIVATORE" & ";" & "AZ. AGR.")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGRICOLTURA & ";" & "" & ";" & "FATTORIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGRICOLTURA & ";" & "COLTIVATORE" & ";" & "AGRICOL")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGRICOLTURA & ";" & "MIELE" & ";" & "APICOLT")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGRICOLTURA & ";" & "VINI" & ";" & "VINICOLT")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AGRICOLTURA & ";" & "VINI" & ";" & "CANTINA ")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALIMENTARE & ";" & "" & "; GUSTO ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALIMENTARE & ";" & "" & "; SAPORI ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALIMENTARE & ";" & "FORMAGGIO" & "; FORMAGGI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALIMENTARE & ";" & "LATTE" & ";" & "LATTERIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALIMENTARE & ";" & "FRUTTA E VERDURA" & ";" & "ORTOFRUTT")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALIMENTARE & ";" & "FORMAGGIO" & ";" & "CASEIF")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ARREDO & ";" & "CASA" & ";" & "ARREDAMENTI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ARREDO & ";" & "" & ";" & "DESIGN")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ARREDO & ";" & "CASA" & "; MOBILI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ARREDO & ";" & "FALEGNAMERIA" & ";" & "FALEGNAME")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AUTORIPARAZIONI & ";" & "AUTOFFICINA" & ";" & "AUTOFF")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AUTORIPARAZIONI & ";" & "AUTOFFICINA" & ";" & "AUTOSERVICE")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AUTORIPARAZIONI & ";" & "AUTOFFICINA" & ";" & "AUTORIPAR")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AUTORIPARAZIONI & ";" & "" & ";" & "CARROZZERIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AUTORIPARAZIONI & ";" & "ELETTRAUTO" & ";" & "ELETTRAUT")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_AUTORIPARAZIONI & ";" & "" & ";" & "GOMMISTA")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_CHIMICA & ";" & "COSMETICI" & ";" & "COSMETI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_CHIMICA & ";" & "FARMACI" & ";" & "PHARMA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_CHIMICA & ";" & "PRODOTTI CHIMICI" & ";" & "CHIMIC")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_COMMERCIO & ";" & "RICAMBI AUTO" & ";" & "RICAMBI AUTO")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_COMMERCIO & ";" & "RICAMBI AUTO" & ";" & "AUTORICAM")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_COMMERCIO & ";" & "" & ";" & "FERRAMENTA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_COMMERCIO & ";" & "" & ";" & "UTENSILERIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_COMMERCIO & ";" & "FORNITURE INDUSTRIALI" & ";" & "COMMERCIALE")
            '       
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_EDITORIA & ";" & "LIBRI" & ";" & "EDIZIONI")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_EDILIZIA & ";" & "RESTAURI" & ";" & "EDIL ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_EDILIZIA & ";" & "RESTAURI" & "; EDILE")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_EDILIZIA & ";" & "RESTAURI" & "; EDILI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_EDILIZIA & ";" & "" & ";" & "COSTRUZIONI")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ELETTRONICA & ";" & "SCHEDE" & ";" & "ELETTRONICA")

            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_FINANZIARIO & ";" & "" & ";" & "BANCA ")
            ' "BANCO " carries the detail "BANCA", while "BANCA " above has an empty detail. Both
            ' keep a trailing space.
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_FINANZIARIO & ";" & "BANCA" & ";" & "BANCO ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_FINANZIARIO & ";" & "" & "; LEASING")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_FINANZIARIO & ";" & "FINANZIAMENTI" & "; FINANCE")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_FINANZIARIO & ";" & "" & "; BROKER")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_GRANDEDISTRIBUZIONE & ";" & "" & ";" & "IPERMERCATO")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_IMPIANTISTICA & ";" & "INDUSTRIALI" & ";" & "IMPIANTI")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_INFORMATICA & ";" & "VENDITA PC" & ";" & "INFORMATICA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_INFORMATICA & ";" & "VENDITA PC" & ";" & "COMPUTER")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_INFORMATICA & ";" & "VENDITA PC" & ";" & "HARDWARE")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_INFORMATICA & ";" & "" & ";" & "SOFTWARE")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_LOGISTICA & ";" & "CORRIERE" & ";" & "TNT TRACO")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_LOGISTICA & ";" & "" & "; CORRIERE ")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "CERAMICA" & ";" & "CERAMIC")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "LAV. VETRO" & ";" & "VETRERI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "AUTOMAZIONE" & ";" & "AUTOMAZION")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "LAV. MECCANICHE" & ";" & "MECCANICA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "" & ";" & "INGRANAGGI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "LAV. METALLI" & ";" & "METALLI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "MACCHINE UTENSILI" & ";" & "UTENSILI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "UTENSILI" & ";" & "TOOLS ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "FONDERIA" & ";" & "FONDERI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "LAV. MECCANICHE" & ";" & "TORNERI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "LAV. MECCANICHE" & ";" & "VERNICIATUR")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_METALMECCANICA & ";" & "LAV. MECCANICHE" & ";" & "ZINCATUR")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "SUPERMERCATO" & "; MARKET")
            ' "SUPERMERCATO" is both the detail of the " MARKET" entry above and a keyword of its
            ' own with an empty detail.
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "" & ";" & "SUPERMERCATO")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "" & ";" & "FARMACIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "" & ";" & "EDICOLA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "" & ";" & "PASTICCERIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "" & ";" & "TABACCHERIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "ESTETISTA" & ";" & "BEAUTY")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "ESTETISTA" & ";" & "BENESSERE")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "ESTETISTA" & ";" & "ESTETICO")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "ABBIGLIAMENTO" & ";" & "NEGOZIO")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "ALIMENTARE" & "; SHOP")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NEGOZIO & ";" & "ELETTRONICA" & "; STORE")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NOLEGGIO & ";" & "" & ";" & "NOLEGGI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_NOLEGGIO & ";" & "" & ";" & "RENT ")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_PA & ";" & "COMUNE" & ";" & "COMUNE DI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_PA & ";" & "" & ";" & "AUSL")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_PA & ";" & "AUSL" & ";" & "AZIENDA USL")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_RISTORANTI & ";" & "" & ";" & "TRATTORIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_RISTORANTI & ";" & "" & ";" & "PIZZERIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_RISTORANTI & ";" & "" & ";" & "OSTERIA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_RISTORANTI & ";" & "BAR" & ";" & "BAR ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_RISTORANTI & ";" & "CUCINA DA ASPORTO" & ";" & "FOOD ")
            ' "RIST." and "RISTORANTE" share the same sector and detail, so either fragment yields
            ' the same pair.
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_RISTORANTI & ";" & "CUCINA TRADIZIONALE" & ";" & "RIST.")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_RISTORANTI & ";" & "CUCINA TRADIZIONALE" & ";" & "RISTORANTE")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SANITARIO & ";" & "OSPEDALE" & ";" & "OSPEDAL")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SANITARIO & ";" & "OSPEDALE" & ";" & "HOSPITAL")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SANITARIO & ";" & "CLINICA" & ";" & "CLINICA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SANITARIO & ";" & "CENTRO MEDICO" & ";" & "SANITARI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SANITARIO & ";" & "CENTRO MEDICO" & ";" & "MEDICO ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SANITARIO & ";" & "VETERINARIO" & ";" & "VETERINARI")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SERRAMENTISTICO & ";" & "INSTALLATORE SERRAMENTI" & ";" & "SERRAMENTI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SERRAMENTISTICO & ";" & "INSTALLATORE INFISSI" & ";" & "INFISSI")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SERVIZI & ";" & "" & ";" & "ASSISTENZA")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SERVIZI & ";" & "" & ";" & "PULIZIE")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_SERVIZI & ";" & "CONSULENZA" & ";" & "SERVICE")


            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_TECNICI & ";" & "" & ";" & "ARCHITETTO")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_TECNICI & ";" & "ARCHITETTO" & ";" & "ARCH.")
            ' Entries for STUDI_TECNICI and STUDI_LEGALI are interleaved here. Each entry carries
            ' its own sector constant, so grouping in the source has no effect on the stored data.
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_LEGALI & ";" & "AVVOCATO" & ";" & "AVV.")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_LEGALI & ";" & "" & ";" & "AVVOCATO")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_TECNICI & ";" & "INGEGNERE" & ";" & "ING.")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_TECNICI & ";" & "GEOMETRA" & ";" & "GEOM.")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_TECNICI & ";" & "" & ";" & "GEOMETRA")

            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_COMMERCIALISTI & ";" & "COMMERCIALISTA" & ";" & "RAG.")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_COMMERCIALISTI & ";" & "COMMERCIALISTA" & ";" & "DOTT.")

            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_NOTARILI & ";" & "" & ";" & "NOTAIO")

            ' The generic "STUDIO" and "ASSOCIAT" keywords are filed under the technical-studies
            ' sector with the detail "STUDIO ASSOCIATO".
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_TECNICI & ";" & "STUDIO ASSOCIATO" & ";" & "STUDIO")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_STUDI_TECNICI & ";" & "STUDIO ASSOCIATO" & ";" & "ASSOCIAT")

            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_TELECOMUNICAZIONI & ";" & "ISP" & ";" & "TELECOM")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_TERMOIDRAULICA & ";" & "TERMOIDRAULICA" & ";" & "TERMOIDR")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_TERMOIDRAULICA & ";" & "TERMOIDRAULICA" & "; IDRAULIC")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_TERMOIDRAULICA & ";" & "CLIMATIZZAZIONE" & ";" & "CLIMA ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_TERMOIDRAULICA & ";" & "CLIMATIZZAZIONE" & ";" & "CLIMAT")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_TRASPORTI & ";" & "AUTOTRASPORTI" & ";" & "TRASPORTI")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_TRASPORTI & ";" & "AUTOTRASPORTI" & ";" & "AUTOTRASP")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_TURISMO & ";" & "" & ";" & "VIAGGI")
            '
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALTRO & ";" & "CAMERA DI COMMERCIO" & ";" & "CAMERA DI COMM")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALTRO & ";" & "CONSORZIO" & ";" & "CONSORZIO ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALTRO & ";" & "ASSOCIAZIONE" & ";" & "ASSOCIAZ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALTRO & ";" & "FONDAZIONE" & ";" & "FONDAZ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALTRO & ";" & "ONLUS" & "; ONLUS ")
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALTRO & ";" & "FIERA" & ";" & "FIERA DI ")
            ' Keywords may contain dots and spaces, as in "A.S.D." and "FIERA DI ". They are
            ' stored verbatim, with no escaping.
            Call SetSettoreFromRagSoc_eP.Add(GEA_SETTORE_ALTRO & ";" & "ASD" & ";" & "A.S.D.")
            '

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds the blank entry plus the size codes I, C, P, M and G to any combo control accepted by
    ''' Form.SetComboBox_AddValue. These are the same codes SetDimensioniFromRagSoc returns, and the
    ''' blank entry stands for "not set".
    ''' </summary>
    Sub SetComboBox_DimensioniAzienda(ByVal CB As Object)
        Call Form.SetComboBox_AddValue(CB, "", "")
        Call Form.SetComboBox_AddValue(CB, "I", "Individuale")
        Call Form.SetComboBox_AddValue(CB, "C", "miCro")
        Call Form.SetComboBox_AddValue(CB, "P", "Piccola")
        Call Form.SetComboBox_AddValue(CB, "M", "Media")
        Call Form.SetComboBox_AddValue(CB, "G", "Grande")
    End Sub

    ''' <summary>
    ''' Guesses a company-size code from the company name and tax code. The checks run from weakest
    ''' to strongest, so each later match overwrites an earlier one: size G beats M, M beats C, and
    ''' C beats the tax-code or default result. wCodFis must not be Nothing, because its Length is
    ''' read directly.
    ''' </summary>
    Function SetDimensioniFromRagSoc(ByVal wRagSoc As String, ByVal wCodFis As String) As String
        Dim k As String
        Dim l As String
        Dim cS() As String
        Dim cP() As String
        Dim cG() As String
        '
        k = "P"                                     'default
        ' A 16-character tax code has the length of an Italian personal fiscal code, so the
        ' subject is treated as an individual (I). Any other length keeps the default P.
        If wCodFis.Length = 16 Then k = "I"
        '
        l = ""
        ' Each marker has a leading space, so it matches only after another word in the name, not
        ' at its very start. " DI " also needs a trailing space, so it matches only as a separate
        ' word.
        cS = New String() {" DI ", " S.A.S", " SNC", " S.N.C"}
        cP = New String() {" S.P.A", " SPA"}
        cG = New String() {" INTL", " INTERNATIONAL"}
        '
        For Each l In cS                            'micro
            ' InStr returns a 1-based position, or 0 when the marker is missing, and the name is
            ' upper-cased on each test. For example, "Rossi Mario snc" gives C even if the tax
            ' code has 16 characters.
            If InStr(UCase(wRagSoc), l) > 0 Then k = "C"
        Next
        For Each l In cP                            'media
            ' A match here overrides C or I. For example, "BETA SNC SPA" ends as M.
            If InStr(UCase(wRagSoc), l) > 0 Then k = "M"
        Next
        For Each l In cG                            'grande
            ' Checked last, so it wins over every other marker. For example, "ALFA S.P.A.
            ' INTERNATIONAL" first becomes M, then G.
            If InStr(UCase(wRagSoc), l) > 0 Then k = "G"
        Next
        '
        Return k
    End Function

    ''' <summary>
    ''' Fills CB from table AN_ANAG, showing AN_RAGSOC and keeping AN_COD as the value. Rows are
    ''' limited by the clause from SetComboBox_CliFor_CreaWhere, which depends on Tipologia and the
    ''' current external user.
    ''' </summary>
    Sub SetComboBox_CliFor(ByVal CB As Object, Optional ByVal Tipologia As String = "", Optional ByVal ProgressivoTipoEstr As Integer = 0)
        Dim cWhere As String
        '
        cWhere = SetComboBox_CliFor_CreaWhere(Tipologia, ProgressivoTipoEstr)
        Call SetComboBox_Table(CB, "AN_ANAG", "AN_RAGSOC", "AN_COD", False, False, Nothing, 0, Nothing, "", cWhere, Nothing, True)

    End Sub
    Sub SetComboBox_CliFor_BIS(ByVal CB As Object, Optional ByVal Tipologia As String = "", Optional ByVal ProgressivoTipoEstr As Integer = 0)
        Dim cWhere As String
        '
        cWhere = SetComboBox_CliFor_CreaWhere(Tipologia, ProgressivoTipoEstr)
        ' "0=0" is always true, so the rows returned match SetComboBox_CliFor; only the text of
        ' the WHERE clause passed to SetComboBox_Table differs.
        cWhere = cWhere & " AND 0=0"
        Call SetComboBox_Table(CB, "AN_ANAG", "AN_RAGSOC", "AN_COD", False, False, Nothing, 0, Nothing, "", cWhere, Nothing, True)

    End Sub
    ''' <summary>
    ''' Builds the WHERE clause text, including the WHERE keyword, for the customer and supplier
    ''' combos. Every value passes through CSQL before it is joined into the SQL text.
    ''' </summary>
    Private Function SetComboBox_CliFor_CreaWhere(Optional ByVal Tipologia As String = "", Optional ByVal ProgressivoTipoEstr As Integer = 0) As String
        Dim cWhere As String
        Dim wTIPO_UTENTE_CLIENTE As String
        Dim wTIPO_UTENTE_AGENTE As String
        '
        wTIPO_UTENTE_CLIENTE = GetAPPLICATION_ISEXTERNALUSER_CUSTOMER_CODE()
        wTIPO_UTENTE_AGENTE = GetAPPLICATION_ISEXTERNALUSER_SELLER_CODE()
        '
        cWhere = "WHERE " & CSQL(ProgressivoTipoEstr, ConvSQL.Numero, False) & " = " & CSQL(ProgressivoTipoEstr, ConvSQL.Numero, False)   'dummy
        ' Inactive records are always excluded, whatever Tipologia or user type applies.
        cWhere = cWhere & " AND AN_NONATTIVO = " & CSQL(False, ConvSQL.Boolean, False)
        ' With a Tipologia, only that type is kept. Without one, a record must have a VAT number
        ' or tax code, or be the GBL_MAGAZ record itself.
        If Tipologia <> "" Then
            cWhere = cWhere & " AND AN_TIPOLOGIA = " & CSQL(Tipologia, ConvSQL.Stringa, False)
        Else
            cWhere = cWhere & _
                     " AND (AN_PIVA <> " & CSQL("", ConvSQL.Stringa, False) & _
                     " OR AN_CFIS <> " & CSQL("", ConvSQL.Stringa, False) & _
                     " OR AN_COD = " & CSQL(GBL_MAGAZ, ConvSQL.Stringa, False) & _
                     ") "
        End If
        ' An external customer user sees only their own record. This check comes first, so a
        ' customer code makes any seller code irrelevant.
        If Conv(wTIPO_UTENTE_CLIENTE, VariantType.String, "") <> "" Then
            cWhere = cWhere & " AND AN_COD = " & CSQL(wTIPO_UTENTE_CLIENTE, ConvSQL.Stringa, False)
        Else
            ' An external seller user sees records where they are agent or sub-agent. The two
            ' tests are wrapped in parentheses so the OR does not bypass the earlier AND filters.
            If Conv(wTIPO_UTENTE_AGENTE, VariantType.String, "") <> "" Then
                cWhere = cWhere & " AND (AN_AGENTE = " & CSQL(wTIPO_UTENTE_AGENTE, ConvSQL.Stringa, False)
                cWhere = cWhere & " OR AN_SUBAGENTE = " & CSQL(wTIPO_UTENTE_AGENTE, ConvSQL.Stringa, False) & ") "
            End If
        End If
        '
        Return cWhere
    End Function
    ''' <summary>
    ''' WPF version of the stakeholder lock. With exactly two items, the second entry (index 1) is
    ''' selected and the control is disabled, so the user cannot change it. Any other count leaves
    ''' the combo untouched, and errors are ignored.
    ''' </summary>
    Sub SetComboBox_CliFor_ControllaDirittiStakeholder_AlriNoDeskTop(ByVal CB As System.Windows.Controls.ComboBox)
        '
        Try
            '1=stakeholder contiene solo azienda principale
            If CB.Items.Count = "2" Then                             '2=contiene azienza principale+immobilare                                                         
                ' Selecting first and then disabling leaves the locked combo showing index 1
                ' rather than whatever was selected before.
                CB.SelectedIndex = 1
                CB.IsEnabled = False
            End If
            '
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' ASP.NET twin of the WPF method above, with the same two-item rule; it uses the Enabled
    ''' property of DropDownList instead of IsEnabled.
    ''' </summary>
    Sub SetComboBox_CliFor_ControllaDirittiStakeholder_AlriNoWeb(ByVal CB As System.Web.UI.WebControls.DropDownList)
        '
        Try
            '1=stakeholder contiene solo azienda principale
            If CB.Items.Count = "2" Then                             '2=contiene azienza principale+immobilare                                                         
                CB.SelectedIndex = 1
                CB.Enabled = False
            End If
            '
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds CB from the category list returned by GetGBL_LISTE_CATEG, read one line at a time
    ''' (line numbers start at 1). Lines with "[...]" belong to a family and appear only when
    ''' Famiglia matches. Every kept line is cut to 18 characters and used as both value and text,
    ''' after a blank first entry.
    ''' </summary>
    Sub SetComboBox_Categoria(ByVal CB As Object, Optional ByVal Famiglia As String = "")
        '------------------------------------------------------------------------------------
        Dim wCentroStorePC As String
        Dim i As Int32
        Dim NRighe As Int32
        Dim NColonne As Int32
        Dim Riga As String
        Dim jPos As Int32
        Dim wNomeControl As String
        '
        Try
            ' Only a WPF ComboBox in a non-web project gets SetComboBox_Table_ContextMenu2. Any
            ' error in this step is swallowed, so the list is filled anyway.
            If Not IsWebProject() Then                                                              'is windows Base
                wNomeControl = CB.GetType.ToString
                Select Case wNomeControl
                    Case "System.Windows.Controls.ComboBox"
                        Call SetComboBox_Table_ContextMenu2(CB)

                    Case Else

                End Select
            End If
        Catch ex As Exception
        End Try
        '
        wCentroStorePC = GetGBL_LISTE_CATEG()
        ' Maximum length of a displayed category. For example, a 25-character line keeps its first
        ' 18 characters.
        NColonne = 18
        '
        CB.Items.CLEAR()
        Call SetComboBox_AddValue(CB, "", "")
        '
        NRighe = NRigheCampoMemo(wCentroStorePC)
        For i = 1 To NRighe
            Riga = Conv(RigaCampoMemo(wCentroStorePC, i), VariantType.String, "")
            ' Lines without "[" are shown for every family. Family-tagged lines need a non-empty
            ' Famiglia, and the tag is matched without regard to case. For example,
            ' "VITI[FERRAMENTA]" appears for Famiglia "ferramenta" but not for an empty Famiglia.
            If InStr(UCase(Riga), "[") > 0 Then                                                                                             'categoria solo per la famiglia indicata
                If Famiglia <> "" Then
                    If InStr(UCase(Riga), "[" & UCase(Famiglia) & "]") = 0 Then Riga = ""
                Else
                    Riga = ""
                End If
                If Riga <> "" Then
                    jPos = InStr(UCase(Riga), "[")
                    ' Keeps only the text before the first "[". "VITI[FERRAMENTA]" becomes "VITI",
                    ' and a line that starts with "[" becomes empty and is skipped.
                    Riga = Mid(Riga, 1, jPos - 1)
                End If
            End If
            '
            If Riga <> "" Then
                ' Truncation happens after the family tag is removed, so the tag never counts
                ' toward the 18 characters.
                If NColonne > 0 Then Riga = Mid(Riga, 1, NColonne)
                ' Empty lines from the memo text are skipped, so they never become blank combo
                ' entries beyond the first one.
                If Conv(Riga, VariantType.String, "") <> "" Then Call SetComboBox_AddValue(CB, Riga, Riga)
            End If
        Next
    End Sub

End Module
