Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.Form

''' <summary>
''' Members of Gea that the entities and the modules above call: the
''' cached readers of the tables (the lists GetXxx_List that the entities refresh on save), the
''' quantity and amount helpers and the combo boxes filled from their tables.
''' </summary>
Partial Public Module Gea

#Region " Cached readers "
    ''' <summary>Key of a code in the GetXxx_List collections (a Collection key may not be empty).</summary>
    Public Function GetKeyForClsList(ByVal Codice As Object) As String
        Return "K_" & UCase(Trim(Conv(Codice, VariantType.String, "")))
    End Function

    Private Function GetFromList(ByVal Lista As Collection, ByVal Chiave As String) As Object
        If Lista.Contains(Chiave) Then Return Lista(Chiave)
        Return Nothing
    End Function

    Private Sub AddToList(ByVal Lista As Collection, ByVal Obj As Object, ByVal Chiave As String)
        If Not Lista.Contains(Chiave) Then Lista.Add(Obj, Chiave)
    End Sub

    Public Function GetAnag(ByVal Cod As String) As Anag
        If W_CODAnag <> "" And W_CODAnag = Cod And Not W_ClsAnag Is Nothing Then Return W_ClsAnag
        Dim K As String = GetKeyForClsList(Cod)
        Dim A As Anag = GetFromList(GetAnag_List, K)
        If A Is Nothing Then
            A = New Anag(Cod)
            AddToList(GetAnag_List, A, K)
        End If
        W_CODAnag = Cod
        W_ClsAnag = A
        Return A
    End Function

    Public Function GetAnagRead(ByVal Cod As String) As AnagRead
        If W_CODAnagRead <> "" And W_CODAnagRead = Cod And Not W_ClsAnagRead Is Nothing Then Return W_ClsAnagRead
        Dim K As String = GetKeyForClsList(Cod)
        Dim A As AnagRead = GetFromList(GetAnagRead_List, K)
        If A Is Nothing Then
            A = New AnagRead(Cod)
            AddToList(GetAnagRead_List, A, K)
        End If
        W_CODAnagRead = Cod
        W_ClsAnagRead = A
        Return A
    End Function

    ''' <summary>Reads the customer/supplier from the shared list (used for agents and contractors in loops).</summary>
    Public Function GetAnagFromList(ByVal Cod As String) As Anag
        Dim K As String = GetKeyForClsList(Cod)
        Dim A As Anag = GetFromList(GetAnag_List, K)
        If A Is Nothing Then
            A = New Anag(Cod)
            AddToList(GetAnag_List, A, K)
        End If
        Return A
    End Function

    Public Function GetMagaRead(ByVal Cod As String) As MagaRead
        If W_CODMagaRead <> "" And W_CODMagaRead = Cod And Not W_ClsMagaRead Is Nothing Then Return W_ClsMagaRead
        W_ClsMagaRead = New MagaRead(Cod)
        W_CODMagaRead = Cod
        Return W_ClsMagaRead
    End Function

    ''' <summary>The article with its details (as GetMagaRead, cached while the same code is asked).</summary>
    Public Function GetMagaPiuDettagli(ByVal Cod As String) As Maga
        If W_CODMagaPiuDettagli <> "" And W_CODMagaPiuDettagli = Cod And Not W_ClsMagaPiuDettagli Is Nothing Then Return W_ClsMagaPiuDettagli
        W_ClsMagaPiuDettagli = New Maga(Cod, True)
        W_CODMagaPiuDettagli = Cod
        Return W_ClsMagaPiuDettagli
    End Function

    Public Function GetPagam(ByVal Cod As String) As Pagamento
        Dim K As String = GetKeyForClsList(Cod)
        Dim P As Pagamento = GetFromList(GetPagam_List, K)
        If P Is Nothing Then
            P = New Pagamento(Cod)
            AddToList(GetPagam_List, P, K)
        End If
        Return P
    End Function

    Public Function GetEsenz(ByVal Cod As String) As Esenzione
        Dim K As String = GetKeyForClsList(Cod)
        Dim E As Esenzione = GetFromList(GetEsenz_List, K)
        If E Is Nothing Then
            E = New Esenzione(Cod)
            AddToList(GetEsenz_List, E, K)
        End If
        Return E
    End Function

    Public Function GetValuta(ByVal Cod As String) As Valuta
        Dim K As String = GetKeyForClsList(Cod)
        Dim V As Valuta = GetFromList(GetValuta_List, K)
        If V Is Nothing Then
            V = New Valuta(Cod)
            AddToList(GetValuta_List, V, K)
        End If
        Return V
    End Function

    Public Function GetTurno(ByVal Cod As String) As Turni
        Dim K As String = GetKeyForClsList(Cod)
        Dim T As Turni = GetFromList(GetTurno_List, K)
        If T Is Nothing Then
            T = New Turni(Cod)
            AddToList(GetTurno_List, T, K)
        End If
        Return T
    End Function

    Public Function GetAssenze(ByVal Cod As String) As Assenze
        Dim K As String = GetKeyForClsList(Cod)
        Dim A As Assenze = GetFromList(GetAssenze_List, K)
        If A Is Nothing Then
            A = New Assenze(Cod)
            AddToList(GetAssenze_List, A, K)
        End If
        Return A
    End Function

    Public Function GetDALRIVIK(ByVal Cod As String) As DALRIVIK
        Dim K As String = GetKeyForClsList(Cod)
        Dim D As DALRIVIK = GetFromList(GetDALRIVIK_List, K)
        If D Is Nothing Then
            D = New DALRIVIK(Cod)
            AddToList(GetDALRIVIK_List, D, K)
        End If
        Return D
    End Function

    Public Function GetTipoFat(ByVal Cod As String) As TipoFatture
        Dim K As String = GetKeyForClsList(Cod)
        Dim T As TipoFatture = GetFromList(GetTipoFat_List, K)
        If T Is Nothing Then
            T = New TipoFatture(Cod)
            AddToList(GetTipoFat_List, T, K)
        End If
        Return T
    End Function

    Public Function GetTipoOrd(ByVal Cod As String) As TipoOrdine
        Dim K As String = GetKeyForClsList(Cod)
        Dim T As TipoOrdine = GetFromList(GetTipoOrd_List, K)
        If T Is Nothing Then
            T = New TipoOrdine(Cod)
            AddToList(GetTipoOrd_List, T, K)
        End If
        Return T
    End Function

    ' CausaleMagazzino, CausaleCBI and ContoCorrente keep themselves in their lists under the plain code.
    Public Function GetCausaleMagazzino(ByVal Cod As String) As CausaleMagazzino
        Dim C As CausaleMagazzino = Nothing
        If Cod <> "" Then C = GetFromList(GetCausaleMagazzino_List, Cod)
        If C Is Nothing Then
            C = New CausaleMagazzino(Cod)
            If Cod <> "" Then AddToList(GetCausaleMagazzino_List, C, Cod)
        End If
        Return C
    End Function

    Public Function GetCausaleCBI(ByVal Cod As String) As CausaleCBI
        Dim C As CausaleCBI = Nothing
        If Cod <> "" Then C = GetFromList(GetCausaleCBI_List, Cod)
        If C Is Nothing Then
            C = New CausaleCBI(Cod)
            If Cod <> "" Then AddToList(GetCausaleCBI_List, C, Cod)
        End If
        Return C
    End Function

    Public Function GetContoCorrente(ByVal Cod As String) As ContoCorrente
        Dim C As ContoCorrente = Nothing
        If Cod <> "" Then C = GetFromList(GetContoCorrente_List, Cod)
        If C Is Nothing Then
            C = New ContoCorrente(Cod)
            If Cod <> "" Then AddToList(GetContoCorrente_List, C, Cod)
        End If
        Return C
    End Function
#End Region

#Region " Quantities and amounts "
    ' Like GEAQTA_Moltiplica: the total and the size/colour grid (Qta_TC) are worked together; a
    ' grid that cannot be worked falls back to the total as text.
    Public Function GEAQTA_Somma(ByVal Q1 As GEA_Quantita, ByVal Q2 As GEA_Quantita) As GEA_Quantita
        Dim R As GEA_Quantita = Q1
        If Conv(R.UnMis, VariantType.String, "") = "" Then R.UnMis = Q2.UnMis
        R.Qta = Q1.Qta + Q2.Qta
        R.Qta_TC = GEAQTA_Operazione("+", Q1.Qta_TC, Q2.Qta_TC)
        If R.Qta_TC = "" Then R.Qta_TC = CStr(R.Qta)
        Return R
    End Function

    Public Function GEAQTA_Somma(ByVal TC1 As String, ByVal TC2 As String) As String
        Return GEAQTA_Operazione("+", TC1, TC2)
    End Function

    Public Function GEAQTA_Sottrae(ByVal Q1 As GEA_Quantita, ByVal Q2 As GEA_Quantita) As GEA_Quantita
        Dim R As GEA_Quantita = Q1
        R.Qta = Q1.Qta - Q2.Qta
        R.Qta_TC = GEAQTA_Operazione("-", Q1.Qta_TC, Q2.Qta_TC)
        If R.Qta_TC = "" Then R.Qta_TC = CStr(R.Qta)
        Return R
    End Function

    Public Function GEAQTA_Sottrae(ByVal TC1 As String, ByVal TC2 As String) As String
        Return GEAQTA_Operazione("-", TC1, TC2)
    End Function

    Public Function GEAQTA_SoloValoriPositivi(ByVal Q As GEA_Quantita) As GEA_Quantita
        Dim R As GEA_Quantita = Q
        If R.Qta < 0 Then R.Qta = 0
        R.Qta_TC = GEAQTA_Operazione("SOLOPOSITIVI", Q.Qta_TC, "")
        If R.Qta_TC = "" Then R.Qta_TC = CStr(R.Qta)
        Return R
    End Function

    ''' <summary>Price x quantity less the three discounts in cascade, rounded to ValRound (0 = two decimals).</summary>
    Public Function CalcolaImporto(ByVal Pre As GEA_Prezzi, Optional ByVal Qta As Single = 1, Optional ByVal ValRound As Single = 0) As Double
        Dim Imp As Double = Pre.Prezzo * Qta
        Imp = Imp * (1 - Pre.Sc1 / 100) * (1 - Pre.Sc2 / 100) * (1 - Pre.Sc3 / 100)
        Return Arrotonda(Imp, ValRound)
    End Function

    ''' <summary>Amount in a currency turned into euro with the currency's exchange rate (units per euro).</summary>
    Public Function ConvertiValutaEuro(ByVal Importo As Double, ByVal CodValuta As String) As Double
        If Conv(CodValuta, VariantType.String, "") = "" Or UCase(CodValuta) = "EUR" Then Return Importo
        Dim V As Valuta = GetValuta(CodValuta)
        If V.Cambio = 0 Then Return Importo
        Return Arrotonda(Importo / V.Cambio, 0.01)
    End Function

    ''' <summary>Share of an amount spread evenly over DataIn..DataFin that falls in the year Anno.</summary>
    Public Function CalcolaImportoCompetenza(ByVal Importo As Double, ByVal DataIn As Date, ByVal DataFin As Date, ByVal Anno As Long) As Double
        If DataFin < DataIn Then Return 0
        Dim GGTot As Double = DateDiff(DateInterval.Day, DataIn, DataFin) + 1
        Dim Da As Date = DataIn
        Dim A As Date = DataFin
        If Da < New Date(Anno, 1, 1) Then Da = New Date(Anno, 1, 1)
        If A > New Date(Anno, 12, 31) Then A = New Date(Anno, 12, 31)
        If A < Da Then Return 0
        Return Arrotonda(Importo * (DateDiff(DateInterval.Day, Da, A) + 1) / GGTot, 0.01)
    End Function

    ''' <summary>Margin percentage of a sale price over the purchase price (the purchase grown by the weight loss %).</summary>
    Public Function CalcolaMargine(ByVal PrezzoAcquisto As Double, ByVal PrezzoVendita As Double, Optional ByVal PercCaloPeso As Single = 0) As Double
        Dim Costo As Double = PrezzoAcquisto * (1 + PercCaloPeso / 100)
        If PrezzoVendita = 0 Then Return 0
        Return Arrotonda((PrezzoVendita - Costo) / PrezzoVendita * 100, 0.01)
    End Function

    ''' <summary>The same margin between two prices with discounts, taken net (price less discounts).</summary>
    Public Function CalcolaMargine(ByVal PrezzoAcquisto As GEA_Prezzi, ByVal PrezzoVendita As GEA_Prezzi, Optional ByVal PercCaloPeso As Single = 0) As Double
        Return CalcolaMargine(CalcolaImporto(PrezzoAcquisto, 1, 0.0001), CalcolaImporto(PrezzoVendita, 1, 0.0001), PercCaloPeso)
    End Function

    ''' <summary>Sale price with the margin Margine (% of the sale price) over the purchase price grown by the weight loss %, VAT added when PercIva is given.</summary>
    Public Function CalcolaPrezzoDaMargine(ByVal PrezzoAcquisto As Double, ByVal Margine As Single, Optional ByVal PercCaloPeso As Single = 0, Optional ByVal NOTUSED_1 As Object = Nothing, Optional ByVal NOTUSED_2 As Object = Nothing, Optional ByVal PercIva As Single = 0) As Double
        Dim Costo As Double = PrezzoAcquisto * (1 + PercCaloPeso / 100)
        If Margine >= 100 Then Return 0
        Dim Prezzo As Double = Costo / (1 - Margine / 100)
        Prezzo = Prezzo * (1 + PercIva / 100)
        Return Arrotonda(Prezzo, ArrotondamentoPrezzi())
    End Function

    ''' <summary>Document number as shown to the user: series/number/extension of the year.</summary>
    Public Function ConvertiNumDocToDesc(ByVal N As GEA_Numero_Esterno) As String
        Dim S As String = Conv(N.Numero, VariantType.String, "")
        If Conv(N.Serie, VariantType.String, "") <> "" Then S = N.Serie & "/" & S
        If Conv(N.Ext, VariantType.String, "") <> "" Then S = S & "/" & N.Ext
        Return S & " del " & Format(N.Data, "dd/MM/yyyy")
    End Function
#End Region

#Region " Combo boxes filled from their tables "
    Public Sub SetComboBox_CategoriaCespite(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_CATEGCESP", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_CausaleCont(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_CAUSCONT", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_CausaleMagaz(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_CAUSALE", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_DALRIVIK(ByVal CB As Object)
        SetComboBox_Table(CB, "AN_DALRIVIK", "AN_DESCRI", "AN_COD")
    End Sub
    Public Sub SetComboBox_ContoCorrente(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_CONTOCORRENTE", "TA_BANCA", "TA_COD")
    End Sub
    Public Sub SetComboBox_Dipendente(ByVal CB As Object)
        SetComboBox_Table(CB, "CA_ANAG", "AN_COGNOME", "AN_COD")
    End Sub
    Public Sub SetComboBox_Divisa(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_VALUTA", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_Esenzione(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_ESENZ", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_GRMERCEOLOGICO(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_GD_DIPARTIMENTO", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_BILANCE(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_GD_BILANCE", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_IMBALLO(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_IMBALLI", "TA_COD")
    End Sub
    Public Sub SetComboBox_Utente(ByVal CB As Object)
        SetComboBox_Table(CB, "AN_UTENTE", "AN_NOME", "AN_OPER")
    End Sub
    ''' <summary>The document types already used in the archive.</summary>
    Public Sub SetComboBox_GED_TIPODOC(ByVal CB As Object)
        SetComboBox_Table(CB, "GED_DOCUMENTI", "GED_TIPODOC", "GED_TIPODOC", True)
    End Sub
    ''' <summary>The shift sequences (codes of TU_PROGRTURNI).</summary>
    Public Sub SetComboBox_SequenzaTurni(ByVal CB As Object)
        SetComboBox_Table(CB, "TU_PROGRTURNI", "TU_COD", "TU_COD", True)
    End Sub
    ''' <summary>The contact persons (marketing contacts) of the customer/supplier CodCliFor.</summary>
    Public Sub SetComboBox_Contatti(ByVal CB As Object, ByVal CodCliFor As String)
        SetComboBox_Table(CB, "AN_MARKETING", "AN_NOME", "AN_NOME", True, sWHERE:="WHERE AN_COD = " & CSQL(CodCliFor, ConvSQL.CHAR_CV))
    End Sub
    Public Sub SetComboBox_CRM_TIPOCONTATTO(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_CRM_TIPOCONTATTO", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_CRM_TIPOLAVORAZIONI(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_CRM_TIPOLAVORAZIONI", "TA_DESCRI", "TA_COD")
    End Sub
    ''' <summary>The channels of the communications (LOG_COMUNICAZIONI.LG_CANALE).</summary>
    Public Sub SetComboBox_CanaleTX(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_CANALE", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_Auto_Tipo(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_AUTO_TIPO", "TA_DESCRI")
    End Sub
    Public Sub SetComboBox_Reparto(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_REPARTO", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_Pres_Orologi(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_OROLOGIO", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_Pres_Qualifiche(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_QUAL", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_Pres_Turni(ByVal CB As Object)
        SetComboBox_Table(CB, "TU_TURNI", "TU_DESCRI", "TU_COD")
    End Sub
    Public Sub SetComboBox_CRM_TIPODIFETTO(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_CRM_TIPODIFETTO", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_Pagamento(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_PAGAM", "TA_DESCRI", "TA_COD")
    End Sub
    ''' <summary>The projects still open (a closed one stays off on-screen lists, Progetti.TA_CHIUSO).</summary>
    Public Sub SetComboBox_Progetto(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_PROGETTI", "TA_DESCRI", "TA_COD", sWHERE:="WHERE TA_CHIUSO = " & CSQL(False, ConvSQL.Boolean, False))
    End Sub
    Public Sub SetComboBox_TipoCorrispettivo(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_TIPOCORRISPETTIVI", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_Variante(ByVal CB As Object)
        SetComboBox_Table(CB, "MA_VARIANTI", "MA_DESCRI", "MA_COD")
    End Sub

    ''' <summary>Fills CB with an empty entry and then each line of a settings list, the text as value too.</summary>
    Private Sub SetComboBox_Lista(ByVal CB As Object, ByVal Lista As String)
        SetComboBox_AddValue(CB, "", "")
        For i As Integer = 1 To NRigheCampoMemo(Lista)
            Dim Riga As String = Conv(RigaCampoMemo(Lista, i), VariantType.String, "")
            If Riga <> "" Then SetComboBox_AddValue(CB, Riga, Riga)
        Next
    End Sub
    Public Sub SetComboBox_Auto_Marche(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_MARCHEAUTO())
    End Sub
    Public Sub SetComboBox_Auto_TipoIntervento(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_INTERVENTIAUTOMEZZI())
    End Sub
    Public Sub SetComboBox_Zona(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_ZONA())
    End Sub
    Public Sub SetComboBox_Ruolo(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_HRM_RUOLO())
    End Sub
    Public Sub SetComboBox_Competenze(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_HRM_COMPETENZE())
    End Sub
    Public Sub SetComboBox_Diploma(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_HRM_DIPLOMA())
    End Sub
    Public Sub SetComboBox_Laurea(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_HRM_LAUREA())
    End Sub
    Public Sub SetComboBox_ValLing(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_HRM_VALLING())
    End Sub
    Public Sub SetComboBox_Conti(ByVal CB As Object)
        SetComboBox_Table(CB, "PC_PIANOCONTI", "PC_DESCR", "PC_COD")
    End Sub
    Public Sub SetComboBox_ContoCEE(ByVal CB As Object)
        SetComboBox_Table(CB, "PC_PIANOCEE", "PC_DESCR", "PC_CODCEE")
    End Sub
    Public Sub SetComboBox_Pres_Assenze(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_ASSENZE", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_Stagione(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_TC_STAGIONE())
    End Sub
    Public Sub SetComboBox_Linea(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_TC_LINEA())
    End Sub
    Public Sub SetComboBox_TipologiaConto(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_TIPOLOGIACONTO())
    End Sub
    Public Sub SetComboBox_TipoArt(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_TIPOARTICOLO())
    End Sub
    Public Sub SetComboBox_Famiglia(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_FAMIGLIA())
    End Sub
    Public Sub SetComboBox_UnMis(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_UNITAMISURA())
    End Sub
    Public Sub SetComboBox_Porto(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_PORTO())
    End Sub
    Public Sub SetComboBox_Resa(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_RESA())
    End Sub
    Public Sub SetComboBox_Tipologia(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_TIPOLOGIAANAG() & vbCrLf & GetGBL_LISTE_TIPOLOGIAANAG_AGENTE() & vbCrLf & GetGBL_LISTE_TIPOLOGIAANAG_VETTORE())
    End Sub
    Public Sub SetComboBox_StatoOrdine(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_STATOORDINE())
    End Sub
    Public Sub SetComboBox_StatoTrasportoMerce(ByVal CB As Object)
        SetComboBox_Lista(CB, GetGBL_LISTE_STATOTRASPORTOMERCE())
    End Sub
    Public Sub SetComboBox_TipoListino(ByVal CB As Object)
        SetComboBox_AddValue(CB, CInt(GEA_TipoListino.Vendite), "Vendite")
        SetComboBox_AddValue(CB, CInt(GEA_TipoListino.Acquisti), "Acquisti")
    End Sub
    Public Sub SetComboBox_TipoScadenze(ByVal CB As Object)
        SetComboBox_AddValue(CB, CInt(GEA_TipoScadenze.Attive), "Attive")
        SetComboBox_AddValue(CB, CInt(GEA_TipoScadenze.Passive), "Passive")
    End Sub

    ''' <summary>Invoice types; Tipo ("F" and so on) keeps those whose code starts with it, "" keeps all.</summary>
    Public Sub SetComboBox_Tipofattura(ByVal CB As Object, Optional ByVal Tipo As String = "")
        Dim W As String = ""
        If Tipo <> "" Then W = "WHERE TA_COD LIKE " & CSQL(Tipo & "%", ConvSQL.Stringa, False)
        SetComboBox_Table(CB, "TA_TIPOFATTURA", "TA_DESCRI", "TA_COD", False, False, Nothing, 0, Nothing, "", W)
    End Sub

    ''' <summary>Order types; AttiviPassivi "A" keeps customer orders, "P" supplier orders (TA_PASSIVI), "" all.</summary>
    Public Sub SetComboBox_TipoOrdine(ByVal CB As Object, Optional ByVal AttiviPassivi As String = "")
        Dim W As String = ""
        If AttiviPassivi <> "" Then W = "WHERE TA_PASSIVI = " & CSQL(UCase(AttiviPassivi) = "P", ConvSQL.Boolean, False)
        SetComboBox_Table(CB, "TA_TIPOORDINE", "TA_DESCRI", "TA_COD", False, False, Nothing, 0, Nothing, "", W)
    End Sub

    ''' <summary>Payment methods as Pagamento.Modalita holds them.</summary>
    Public Sub SetComboBox_Modalita(ByVal CB As Object)
        SetComboBox_AddValue(CB, "RB", "Ricevuta Bancaria")
        SetComboBox_AddValue(CB, "BO", "Bonifico")
        SetComboBox_AddValue(CB, "RD", "Rimessa Diretta")
        SetComboBox_AddValue(CB, "AB", "Assegno/Bon.Bancario")
    End Sub
#End Region

#Region " Progressive values "
    ''' <summary>
    ''' Reads the value kept under Codice in TA_PRCONT/TA_PRGEST without counting it up; with Valore
    ''' it writes that value instead. With Anno the value is kept as "yyyy-value" and read back only
    ''' for that year.
    ''' </summary>
    Public Function LeggiScriviTabellaProgressivi_NoSomma(ByVal Tabella As String, ByVal Codice As String, Optional ByVal Anno As Long = 0, Optional ByVal Valore As String = "") As String
        Dim P As Object
        If Tabella = "TA_PRGEST" Then P = New ProgrGest(Codice) Else P = New ProgrCont(Codice)
        Dim Stringa As String = Conv(P.Valore, VariantType.String, "")
        If Valore <> "" Then
            If Anno > 0 Then Valore = ConvSSFixedLength(Conv(Anno, VariantType.String, ""), 4, False) & "-" & Valore
            P.Valore = Valore
            P.Salva(True, Nothing, Nothing, Codice)
            Stringa = Valore
        End If
        If Anno > 0 Then
            If Mid(Stringa, 5, 1) = "-" AndAlso Conv(Mid(Stringa, 1, 4), VariantType.Long, "") = Anno Then Return Mid(Stringa, 6)
            Return ""
        End If
        Return Stringa
    End Function
#End Region

#Region " Editions and sizes/colours "
    Public Function IsStartVersion() As Boolean
        Return UCase(APPLICATION_NAME_VERSION) = "START"
    End Function

    ''' <summary>The options (sizes "T" or colours "C") of the list Cod, in their order.</summary>
    Public Function GetLista_TaglieColori(ByVal Cod As String, Optional ByVal TipoTC As String = "T") As String()
        Dim Lista As New List(Of String)
        If Conv(Cod, VariantType.String, "") <> "" Then
            Dim TC As New TaglieColori(TipoTC, Cod, True)
            For Each R As TaglieColori_Riga In TC.TaglieColori_Righe
                Lista.Add(Conv(R.Descri, VariantType.String, ""))
            Next
        End If
        Return Lista.ToArray
    End Function

    ''' <summary>The size ("T") or colour ("C") lists, by code.</summary>
    Public Sub SetComboBox_TaglieColori(ByVal CB As Object, Optional ByVal TipoTC As String = "T")
        SetComboBox_Table(CB, "TA_TAGLIECOLORI", "TA_CODICE", "TA_CODICE", True, False, Nothing, 0, Nothing, "", "WHERE TA_TC = " & CSQL(TipoTC, ConvSQL.Stringa, False))
    End Sub
#End Region

#Region " Settings, paths and company data "
    ''' <summary>
    ''' Moves one setting between its global variable and TA_CONFIG (FIELDNAME/VALORE). While the
    ''' defaults are being collected (cCONFIGDATA_SettingDefault) the variable's current value is
    ''' kept as its default; reading takes the value loaded from TA_CONFIG into cCONFIGDATA.
    ''' </summary>
    Private Sub SetProjectVarList_OnDB_Element(ByVal TIPO As GlobalIOMode, ByVal Nome As String, ByRef Valore As Object)
        If TIPO = GlobalIOMode.FromDb Then
            If cCONFIGDATA_SettingDefault Then
                If Not cCONFIGDATA_DEFAULTVALUE_ListKey.Contains(Nome) Then
                    cCONFIGDATA_DEFAULTVALUE.Add(Conv(Valore, VariantType.String, ""), Nome)
                    cCONFIGDATA_DEFAULTVALUE_ListKey.Add(Nome, Nome)
                End If
            ElseIf cCONFIGDATA.Contains(Nome) Then
                Valore = Conv(cCONFIGDATA(Nome), VarType(Valore), "")
            End If
        Else
            InsertTACONFIG(Nome, Valore)
        End If
    End Sub

    ''' <summary>Writes one setting into TA_CONFIG (and into the loaded settings).</summary>
    Public Sub InsertTACONFIG(ByVal Nome As String, ByVal Valore As Object)
        Dim Testo As String = Conv(Valore, VariantType.String, "")
        If WS_IsWebService() Then
            ' The service takes the SQL text alone: the values go in it as literals.
            ExecuteSQL("DELETE FROM TA_CONFIG WHERE FIELDNAME = " & CSQL(Nome, ConvSQL.CHAR_CV))
            ExecuteSQL("INSERT INTO TA_CONFIG (FIELDNAME, VALORE) VALUES (" & CSQL(Nome, ConvSQL.CHAR_CV) & ", " & CSQL(Testo, ConvSQL.CHAR_CV) & ")")
        Else
            Dim CN As Object = ApriConnection("")
            Try
                Dim CMD As Object = ApriCommand("DELETE FROM TA_CONFIG WHERE FIELDNAME = @p0", CN)
                Gea_AddParametro(CMD, "@p0", Nome)
                CMD.ExecuteNonQuery()
                CMD = ApriCommand("INSERT INTO TA_CONFIG (FIELDNAME, VALORE) VALUES (@p0, @p1)", CN)
                Gea_AddParametro(CMD, "@p0", Nome)
                Gea_AddParametro(CMD, "@p1", Testo)
                CMD.ExecuteNonQuery()
            Finally
                ChiudiConnection(CN)
            End Try
        End If
        If Not cCONFIGDATA Is Nothing Then
            If cCONFIGDATA.Contains(Nome) Then cCONFIGDATA.Remove(Nome)
            cCONFIGDATA.Add(Testo, Nome)
        End If
    End Sub

    Friend Sub Gea_AddParametro(ByVal CMD As Object, ByVal Nome As String, ByVal Valore As Object)
        Dim P As Object = CMD.CreateParameter()
        P.ParameterName = Nome
        P.Value = Valore
        CMD.Parameters.Add(P)
    End Sub

    Public Sub SaveConfig_SoloUnaVariabile(ByVal Nome As String, ByVal Valore As Object)
        InsertTACONFIG(Nome, Valore)
    End Sub

    Public Function GetPath_EFATTURE() As String
        Return GetPath_Archivio("EFATTURE")
    End Function

    ''' <summary>Prefix of archived file names: the company's VAT number when GBL_GED_PREFPIVA_SUNOMEFILE is on.</summary>
    Public Function GED_AddPref2FileName() As String
        If GetGBL_GED_PREFPIVA_SUNOMEFILE() And Conv(COMPANY_PIVA, VariantType.String, "") <> "" Then Return COMPANY_PIVA & "_"
        Return ""
    End Function

    ''' <summary>The company's own name and address, as a customer's data.</summary>
    Public Function GetDatiAnagCompany() As Global_DatiAnag
        Dim D As New Global_DatiAnag
        D.SetDefault()
        D.RagSoc = Mid(COMPANY_NAME, 1, 30)
        D.RagSoc2 = Mid(COMPANY_NAME, 31, 30)
        D.Indi = Mid(COMPANY_ADDRESS, 1, 30)
        D.Indi2 = Mid(COMPANY_ADDRESS, 31, 30)
        D.Zip = COMPANY_CAP
        D.Com = COMPANY_CITY
        D.Prov = COMPANY_PROV
        D.Naz = COMPANY_NAZ
        D.Telefono = COMPANY_TEL
        D.Fax = COMPANY_FAX
        D.EMail = COMPANY_EMAIL
        D.Web = COMPANY_SITE
        Return D
    End Function

    ''' <summary>
    ''' Bank of a document: for a customer paying by bank receipt (RB) the customer's bank, which
    ''' collects it; for a customer paying otherwise our account ContoCorrente; for a supplier the
    ''' supplier's bank, which we pay into.
    ''' </summary>
    Public Function CaricaBancaAppoggio(ByVal CliFor As String, ByVal Pagam As String, ByVal ContoCorrente As String, Optional ByVal IsCliente As Boolean = True) As Global_ContiCorrente
        Dim A As Anag = GetAnag(CliFor)
        If IsCliente And GetPagam(Pagam).Modalita <> "RB" And Conv(ContoCorrente, VariantType.String, "") <> "" Then
            Return GetContoCorrente(ContoCorrente).CC
        End If
        Return A.BANCAAPP
    End Function
#End Region

#Region " Payment schedule totals "
    ''' <summary>
    ''' Refreshes the schedule totals of an invoice (FA_TOTSCAD for customers, FF_TOTSCAD for
    ''' suppliers) from its rows in SC_SCADENZIARIO: total, paid, all paid, next unpaid due date.
    ''' An invoice without rows keeps no totals.
    ''' </summary>
    Public Sub Set_TotaliScadenze(ByVal IsCliente As Boolean, ByVal Numero As Long)
        Dim TabTot As String = If(IsCliente, "FA_TOTSCAD", "FF_TOTSCAD")
        Dim CampoRif As String = If(IsCliente, "SC_RIFFATT", "SC_RIFFATTFORN")
        Dim Totale As Double = 0, Pagato As Double = 0, NRighe As Integer = 0, NonPagate As Integer = 0
        Dim ProxScad As Object = DBNull.Value
        Dim CN As Object = ApriConnection("")
        Try
            Dim CMD As Object = ApriCommand("SELECT SC_IMPORTO, SC_IMPPAGATO, SC_PAGATO, SC_DATASCAD FROM SC_SCADENZIARIO WHERE " & CampoRif & " = @p0", CN)
            Gea_AddParametro(CMD, "@p0", Numero)
            Dim R As Object = CMD.ExecuteReader()
            While R.Read()
                NRighe += 1
                Totale += Conv(R("SC_IMPORTO"), VariantType.Double, "")
                Pagato += Conv(R("SC_IMPPAGATO"), VariantType.Double, "")
                If Not Conv(R("SC_PAGATO"), VariantType.Boolean, "") Then
                    NonPagate += 1
                    Dim D As Date = Conv(R("SC_DATASCAD"), VariantType.Date, "")
                    If ProxScad Is DBNull.Value OrElse D < ProxScad Then ProxScad = D
                End If
            End While
            R.Close()
            CMD = ApriCommand("DELETE FROM " & TabTot & " WHERE TF_NUMERO = @p0", CN)
            Gea_AddParametro(CMD, "@p0", Numero)
            CMD.ExecuteNonQuery()
            If NRighe > 0 Then
                CMD = ApriCommand("INSERT INTO " & TabTot & " (TF_NUMERO, TF_SCAD_TOTIMPORTO, TF_SCAD_TOTIMPPAGATO, TF_SCAD_PAGATE, TF_SCAD_DATAPROXSCAD) VALUES (@p0, @p1, @p2, @p3, @p4)", CN)
                Gea_AddParametro(CMD, "@p0", Numero)
                Gea_AddParametro(CMD, "@p1", Arrotonda(Totale, 0.01))
                Gea_AddParametro(CMD, "@p2", Arrotonda(Pagato, 0.01))
                Gea_AddParametro(CMD, "@p3", NonPagate = 0)
                Gea_AddParametro(CMD, "@p4", ProxScad)
                CMD.ExecuteNonQuery()
            End If
        Finally
            ChiudiConnection(CN)
        End Try
    End Sub

    ''' <summary>
    ''' Instalments of a payment "as agreed" (IsPagamentoComeConvenuto): one per line "date;amount" of
    ''' the free text (the layout of Documenti_Scadenze_RigheSuTesto); a line without amount takes what
    ''' is left of TotDaPagare. With no line the payment's own terms give them from DataDoc, with the
    ''' months the customer skips.
    ''' </summary>
    Public Function GeneraCollectionScadenze(ByVal Pagam As String, ByVal TestoScadenze As String, ByVal TotDaPagare As Double, ByVal DataDoc As Date, ByVal CliFor As String) As Collection
        Dim Coll As New Collection
        Dim Resto As Double = TotDaPagare
        For Each Riga As String In ConvMemoToArrayList(Conv(TestoScadenze, VariantType.String, ""))
            If Trim(Riga) = "" Then Exit For
            Dim S As Scadenze
            S.DataScad = Conv(GetValueFromColumn(Riga, 1, ";"), VariantType.Date, "")
            S.ImpRata = Conv(GetValueFromColumn(Riga, 2, ";"), VariantType.Double, "")
            If S.ImpRata = 0 Then S.ImpRata = Resto
            Resto = Arrotonda(Resto - S.ImpRata, GBL_ARROTONDAMENTO_EURO)
            Coll.Add(S)
        Next
        If Coll.Count > 0 Then Return Coll
        Dim An As Anag = GetAnag(CliFor)
        Return GetPagam(Pagam).CalcolaScadenze(TotDaPagare, DataDoc, An.SPSCADAGO, An.SPSCADDIC)
    End Function
#End Region

#Region " Blob "
    ''' <summary>The value kept under NomeCampo in a blob of "Name:value" lines (as DBClass.CopiaInBlob writes them), "" when absent.</summary>
    Public Function GetFromBlob(ByVal Blob As String, ByVal NomeCampo As String) As String
        Dim XL As Integer = Len(NomeCampo)
        For i As Integer = 1 To NRigheCampoMemo(Conv(Blob, VariantType.String, ""))
            Dim Riga As String = Conv(RigaCampoMemo(Blob, i), VariantType.String, "")
            If Mid(Riga, 1, XL + 1) = NomeCampo & ":" Then Return Mid(Riga, XL + 2)
        Next
        Return ""
    End Function
#End Region

#Region " Price lists and promotions "
    ''' <summary>The price list of the key (customer's own list or the common one), read at the date given.</summary>
    Public Function GetListino(ByVal PK As Listino_Chiave, Optional ByVal DataListino As Date = #1/1/2000#) As Listino
        W_PKList = PK
        W_GetListino_DataListino = DataListino
        Return New Listino(PK, Nothing, DataListino)
    End Function

    ''' <summary>
    ''' The price after the promotions running at Data for the article: a promotion row (LS_PROMOZIONE_D)
    ''' applies when Qta reaches its minimum pieces and its header (LS_PROMOZIONE_T) lists the
    ''' customer and the price list number, or lists none. Its price and discounts replace PreIn
    ''' when they give a lower net price; a value discount is taken off the price. Without
    ''' promotions on (GBL_PROMOZIONI) PreIn is returned as it is.
    ''' </summary>
    Public Function GetPromozione(ByVal Data As Date, ByVal CodArt As String, ByVal Qta As Single, ByVal PreIn As GEA_Prezzi, ByVal CliFor As String, ByVal NumLis As Integer, Optional ByVal LabelOut As Object = Nothing) As GEA_Prezzi
        GetPromozione_NoteOut = ""
        If Not GetGBL_PROMOZIONI() Then Return PreIn
        Dim PreOut As GEA_Prezzi = PreIn
        Dim CN As Object = ApriConnection("")
        Try
            Dim CMD As Object = ApriCommand("SELECT D.LS_PREZZO, D.LS_SC1, D.LS_SC2, D.LS_SC3, D.LS_SCVALORE, T.LS_LISTA_NLIS, T.LS_LISTA_CLIENTI, T.LS_NOTE FROM LS_PROMOZIONE_D D INNER JOIN LS_PROMOZIONE_T T ON D.LS_COD = T.LS_COD WHERE D.LS_CODART = @p0 AND D.LS_DATAINIZIO <= @p1 AND D.LS_DATAFINE >= @p1 AND D.LS_NPEZZIMIN <= @p2", CN)
            Gea_AddParametro(CMD, "@p0", CodArt)
            Gea_AddParametro(CMD, "@p1", Data.Date)
            Gea_AddParametro(CMD, "@p2", Qta)
            Dim R As Object = CMD.ExecuteReader()
            While R.Read()
                Dim Liste As String = Conv(R("LS_LISTA_NLIS"), VariantType.String, "")
                Dim Clienti As String = Conv(R("LS_LISTA_CLIENTI"), VariantType.String, "")
                If Liste <> "" And InStr(Liste, "<" & NumLis & ">") = 0 Then Continue While
                If Clienti <> "" And InStr(Clienti, "<" & CliFor & ">") = 0 Then Continue While
                Dim P As GEA_Prezzi = PreIn
                If Conv(R("LS_PREZZO"), VariantType.Double, "") <> 0 Then
                    P.Prezzo = Conv(R("LS_PREZZO"), VariantType.Double, "")
                    P.Sc1 = Conv(R("LS_SC1"), VariantType.Single, "")
                    P.Sc2 = Conv(R("LS_SC2"), VariantType.Single, "")
                    P.Sc3 = Conv(R("LS_SC3"), VariantType.Single, "")
                End If
                P.Prezzo = P.Prezzo - Conv(R("LS_SCVALORE"), VariantType.Double, "")
                If CalcolaImporto(P, 1, 0.0001) < CalcolaImporto(PreOut, 1, 0.0001) Then
                    PreOut = P
                    GetPromozione_NoteOut = Conv(R("LS_NOTE"), VariantType.String, "")
                End If
            End While
            R.Close()
        Finally
            ChiudiConnection(CN)
        End Try
        Return PreOut
    End Function
#End Region

#Region " More cached readers, units and text for documents "
    Public Function GetAnagReadFromList(ByVal Cod As String) As AnagRead
        Dim K As String = GetKeyForClsList(Cod)
        Dim A As AnagRead = GetFromList(GetAnagRead_List, K)
        If A Is Nothing Then
            A = New AnagRead(Cod)
            AddToList(GetAnagRead_List, A, K)
        End If
        Return A
    End Function

    Public Function GetTipoVeicolo(ByVal Cod As String) As TipoVeicolo
        Dim K As String = GetKeyForClsList(Cod)
        Dim T As TipoVeicolo = GetFromList(GetTipoVeicolo_List, K)
        If T Is Nothing Then
            T = New TipoVeicolo(Cod)
            AddToList(GetTipoVeicolo_List, T, K)
        End If
        Return T
    End Function

    Public Function GetImballoTab(ByVal Cod As String) As ImballoTab
        Dim K As String = GetKeyForClsList(Cod)
        Dim I As ImballoTab = GetFromList(GetImballoTab_List, K)
        If I Is Nothing Then
            I = New ImballoTab(Cod)
            AddToList(GetImballoTab_List, I, K)
        End If
        Return I
    End Function

    ''' <summary>Keeps an article's units and coefficient for GetMaga_CoeffConv (Maga refreshes it on save).</summary>
    Public Sub GetMaga_CoeffConv_AggiornaCollection(ByVal CodArt As String, ByVal UnMis1 As String, ByVal UnMis2 As String, ByVal CoeffConv As Single)
        Dim K As String = GetKeyForClsList(CodArt)
        If GetMaga_CoeffConv_List.Contains(K) Then GetMaga_CoeffConv_List.Remove(K)
        GetMaga_CoeffConv_List.Add(New Object() {Conv(UnMis1, VariantType.String, ""), Conv(UnMis2, VariantType.String, ""), CoeffConv}, K)
    End Sub

    ''' <summary>
    ''' Coefficient that turns a quantity of the article in UnMis into its first unit: the
    ''' article's coefficient when UnMis is its second unit, else 1. The first unit is left in
    ''' GetMaga_CoeffConv_UnMis1_Out.
    ''' </summary>
    Public Function GetMaga_CoeffConv(ByVal CodArt As String, ByVal UnMis As String) As Single
        Dim K As String = GetKeyForClsList(CodArt)
        If Not GetMaga_CoeffConv_List.Contains(K) Then
            Dim M As MagaRead = GetMagaRead(CodArt)
            GetMaga_CoeffConv_AggiornaCollection(CodArt, M.UnMis1, M.UnMis2, M.CoeffConv)
        End If
        Dim U() As Object = GetMaga_CoeffConv_List(K)
        GetMaga_CoeffConv_UnMis1_Out = U(0)
        If U(1) <> "" And UCase(U(1)) = UCase(Conv(UnMis, VariantType.String, "")) And U(2) <> 0 Then Return U(2)
        Return 1
    End Function

    ''' <summary>Postcode as the tax agency files want it: five digits, "00000" otherwise (foreign addresses).</summary>
    Public Function SetCapxAE(ByVal Zip As String) As String
        Dim Cifre As String = ""
        For Each C As Char In Conv(Zip, VariantType.String, "")
            If Char.IsDigit(C) Then Cifre &= C
        Next
        If Cifre.Length = 5 Then Return Cifre
        Return "00000"
    End Function

    ''' <summary>Address or town as the tax agency files want it: upper case, accented letters as letter and apostrophe.</summary>
    Public Function SetIndiComxAE(ByVal Testo As String) As String
        Dim S As String = UCase(Trim(Conv(Testo, VariantType.String, "")))
        Dim Da() As String = {"À", "È", "É", "Ì", "Ò", "Ù"}
        Dim A() As String = {"A'", "E'", "E'", "I'", "O'", "U'"}
        For i As Integer = 0 To Da.Length - 1
            S = S.Replace(Da(i), A(i))
        Next
        Return S
    End Function

    ''' <summary>The company's letterhead below its name, one item a line: address, town, phone/fax, e-mail, site, VAT number.</summary>
    Public Function GetIndirizzoAziendaPerDocumenti() As String
        Dim S As String = COMPANY_ADDRESS & vbCrLf
        S &= COMPANY_CAP & " " & COMPANY_CITY & If(COMPANY_PROV <> "", " (" & COMPANY_PROV & ")", "") & vbCrLf
        If COMPANY_TEL <> "" Or COMPANY_FAX <> "" Then S &= "Tel. " & COMPANY_TEL & If(COMPANY_FAX <> "", " - Fax " & COMPANY_FAX, "") & vbCrLf
        If COMPANY_EMAIL <> "" Then S &= COMPANY_EMAIL & vbCrLf
        If COMPANY_SITE <> "" Then S &= COMPANY_SITE & vbCrLf
        If COMPANY_PIVA <> "" Then S &= "P.IVA " & COMPANY_PIVA & vbCrLf
        Return S
    End Function
#End Region

#Region " Price list update "
    ''' <summary>
    ''' Writes the price and discounts of a document row into the price list of Chiave (the
    ''' list keeps its history of prices on save). With MostraMessaggio the user is told.
    ''' </summary>
    Public Sub AggiornaListino(ByVal Chiave As Listino_Chiave, ByVal Prezzi As GEA_Prezzi, Optional ByVal MostraMessaggio As Boolean = True)
        If Not GetGBL_AGGIORNA_LISTINI() Then Exit Sub
        Dim L As New Listino(Chiave)
        L.Pre.Prezzo = Prezzi.Prezzo
        L.Pre.Sc1 = Prezzi.Sc1
        L.Pre.Sc2 = Prezzi.Sc2
        L.Pre.Sc3 = Prezzi.Sc3
        If L.Salva(True) = 0 And MostraMessaggio Then Messaggio("Listino aggiornato : " & Chiave.CodArt, "", True, False, False)
    End Sub
#End Region

#Region " Sales and purchase statistics "
    ''' <summary>
    ''' Sold ("V", customer invoices) or bought ("A", supplier invoices) of an article and/or a
    ''' customer/supplier over a period: "UA" the last year, "UM" the last month, "UT" all time,
    ''' anything else DaData..AData. Leaves quantity, amount and average/min/max price in the
    ''' Statistiche_VendAcq_* fields and returns them as one line of text.
    ''' </summary>
    Public Function Statistiche_VendAcq(ByVal VA As String, ByVal Tipo As String, ByVal CodArt As String, Optional ByVal CodCliFor As String = "", Optional ByVal DaData As Date = Nothing, Optional ByVal AData As Date = Nothing) As String
        Dim TabT As String = If(VA = "V", "FA_TFAT", "FF_TFAT")
        Dim TabD As String = If(VA = "V", "FA_DFAT", "FF_DFAT")
        Select Case Tipo
            Case "UA" : DaData = Today.AddYears(-1) : AData = Today
                Statistiche_VendAcq_Descri = "Ultimo Anno"
            Case "UM" : DaData = Today.AddMonths(-1) : AData = Today
                Statistiche_VendAcq_Descri = "Ultimo Mese"
            Case "UT" : DaData = New Date(1900, 1, 1) : AData = New Date(2999, 12, 31)
                Statistiche_VendAcq_Descri = "Totale"
            Case Else
                If DaData = Nothing Then DaData = New Date(1900, 1, 1)
                If AData = Nothing Then AData = New Date(2999, 12, 31)
                Statistiche_VendAcq_Descri = "Dal " & Format(DaData, "dd/MM/yyyy") & " al " & Format(AData, "dd/MM/yyyy")
        End Select
        Dim Sql As String = "SELECT D.DF_QTA, D.DF_PREZZO, D.DF_IMPORTORIGA_INEURO FROM " & TabD & " D INNER JOIN " & TabT & " T ON D.DF_NUMERO = T.TF_NUMERO WHERE T.TF_DATAFAT >= @p0 AND T.TF_DATAFAT <= @p1"
        If CodArt <> "" Then Sql &= " AND D.DF_ART = @p2"
        If CodCliFor <> "" Then Sql &= " AND T." & If(VA = "V", "TF_CLIFAT", "TF_FORN") & " = @p3"
        Statistiche_VendAcq_TotQta = 0 : Statistiche_VendAcq_TotImpo = 0
        Statistiche_VendAcq_StatPrzMedio = 0 : Statistiche_VendAcq_StatPrzMin = 0 : Statistiche_VendAcq_StatPrzMax = 0
        Dim CN As Object = ApriConnection("")
        Try
            Dim CMD As Object = ApriCommand(Sql, CN)
            Gea_AddParametro(CMD, "@p0", DaData.Date)
            Gea_AddParametro(CMD, "@p1", AData.Date)
            If CodArt <> "" Then Gea_AddParametro(CMD, "@p2", CodArt)
            If CodCliFor <> "" Then Gea_AddParametro(CMD, "@p3", CodCliFor)
            Dim R As Object = CMD.ExecuteReader()
            While R.Read()
                Dim Prezzo As Double = Conv(R("DF_PREZZO"), VariantType.Double, "")
                Statistiche_VendAcq_TotQta += Conv(R("DF_QTA"), VariantType.Single, "")
                Statistiche_VendAcq_TotImpo += Conv(R("DF_IMPORTORIGA_INEURO"), VariantType.Double, "")
                If Prezzo > 0 And (Statistiche_VendAcq_StatPrzMin = 0 Or Prezzo < Statistiche_VendAcq_StatPrzMin) Then Statistiche_VendAcq_StatPrzMin = Prezzo
                If Prezzo > Statistiche_VendAcq_StatPrzMax Then Statistiche_VendAcq_StatPrzMax = Prezzo
            End While
            R.Close()
        Finally
            ChiudiConnection(CN)
        End Try
        Statistiche_VendAcq_TotImpo = Arrotonda(Statistiche_VendAcq_TotImpo, 0.01)
        If Statistiche_VendAcq_TotQta <> 0 Then Statistiche_VendAcq_StatPrzMedio = Arrotonda(Statistiche_VendAcq_TotImpo / Statistiche_VendAcq_TotQta, ArrotondamentoPrezzi())
        Return If(VA = "V", "Venduto ", "Acquistato ") & Statistiche_VendAcq_Descri & " : Qta " & Conv(Statistiche_VendAcq_TotQta, VariantType.String, "") & " - Importo " & ConvNSFormat(Statistiche_VendAcq_TotImpo, 2, 13, True, True)
    End Function
#End Region

#Region " Translations "
    ''' <summary>
    ''' Puts the article's description and notes in the customer's language (the MA_DESCRI*/MA_DESAGG*
    ''' columns of that language, the Italian ones when empty). Italian leaves them as they are.
    ''' </summary>
    Public Sub TraduzioneDescrizioneArticoli(ByVal Lingua As GlobalLanguage, ByVal CodArt As String, ByRef Descri As String, ByRef Note As String)
        If Lingua = GlobalLanguage.Italiano Or Lingua = 0 Or Conv(CodArt, VariantType.String, "") = "" Then Exit Sub
        Dim M As New MagaRead(CodArt, "*", Lingua)
        If Not M.Exist Then Exit Sub
        If Conv(M.Descri, VariantType.String, "") <> "" Then Descri = M.Descri
        If Conv(M.DesAgg, VariantType.String, "") <> "" Then Note = M.DesAgg
    End Sub
#End Region

#Region " Purchase causali, costs and customer article codes "
    ''' <summary>
    ''' SQL condition on MM_CAUSALE for the purchase causali (loading, not sales), built once from
    ''' TA_CAUSALE and kept in W_CausaliAcquisto_SQL; "" when there are none.
    ''' </summary>
    Public Function GetElencoCausaliAcquisto() As String
        If W_CausaliAcquisto_SQL <> "" Then Return W_CausaliAcquisto_SQL
        Dim Codici As New List(Of String)
        Dim R As New DBReader(Nothing, Nothing, "SELECT TA_COD, TA_CARICO, TA_VENDITA FROM TA_CAUSALE")
        While R.Read
            If Conv(R.FieldValue("TA_CARICO"), VariantType.Boolean, "") And Not Conv(R.FieldValue("TA_VENDITA"), VariantType.Boolean, "") Then
                Codici.Add(CSQL(Conv(R.FieldValue("TA_COD"), VariantType.String, ""), ConvSQL.Stringa, False))
            End If
        End While
        R.Close()
        If Codici.Count > 0 Then W_CausaliAcquisto_SQL = "MM_CAUSALE IN (" & String.Join(", ", Codici) & ")"
        Return W_CausaliAcquisto_SQL
    End Function

    ''' <summary>Net unit cost of the article in the supplier's purchase price list, 0 when it has none.</summary>
    Public Function GetCostoAcquisto(ByVal CodArt As String, ByVal Forn As String) As Double
        Dim K As New Listino_Chiave
        K.Tipo = GEA_TipoListino.Acquisti
        K.CodArt = CodArt
        K.CliFor = Forn
        K.Var = ""
        K.Valuta = GetGBL_EURO()
        Dim L As Listino = GetListino(K)
        Return CalcolaImporto(L.Pre, 1, ArrotondamentoPrezzi())
    End Function

    ''' <summary>The customer's/supplier's own codes (MA_CODALT) of the articles given, keyed by our code; "" for articles without one.</summary>
    Public Function GetLista_CodiceCliFor(ByVal CliFor As String, ByVal Articoli As ArrayList) As Collection
        Dim Ris As New Collection
        Dim CN As Object = ApriConnection("")
        Try
            Dim CMD As Object = ApriCommand("SELECT MA_CODBASE, MA_CODALT FROM MA_CODALT WHERE MA_CLIFOR = @p0", CN)
            Gea_AddParametro(CMD, "@p0", CliFor)
            Dim R As Object = CMD.ExecuteReader()
            While R.Read()
                Dim Art As String = Conv(R("MA_CODBASE"), VariantType.String, "")
                If Articoli.Contains(Art) And Not Ris.Contains(Art) Then Ris.Add(Conv(R("MA_CODALT"), VariantType.String, ""), Art)
            End While
            R.Close()
        Finally
            ChiudiConnection(CN)
        End Try
        For Each Art As String In Articoli
            If Not Ris.Contains(Art) Then Ris.Add("", Art)
        Next
        Return Ris
    End Function
#End Region

#Region " Partial imports "
    ''' <summary>
    ''' The row of a document imported in part: the product with the quantity taken (QtaCons), its
    ''' containers scaled by the same ratio to the row's quantity and its amount recomputed.
    ''' </summary>
    Public Function RigaProdotto_CopiaQta_CalcoloQtaContenitoriPerImportParziali(ByVal Prodotto As Documenti_Riga, ByVal QtaCons As GEA_Quantita) As Documenti_Riga
        Dim R As Documenti_Riga = Prodotto
        Dim Rapporto As Double = 1
        If Prodotto.Qta.Qta <> 0 Then Rapporto = QtaCons.Qta / Prodotto.Qta.Qta
        R.Qta.Qta = QtaCons.Qta
        R.Qta.Qta_TC = QtaCons.Qta_TC
        If Conv(QtaCons.UnMis, VariantType.String, "") <> "" Then R.Qta.UnMis = QtaCons.UnMis
        R.QtaContenitore1 = CInt(Math.Round(Prodotto.QtaContenitore1 * Rapporto))
        R.QtaContenitore2 = CInt(Math.Round(Prodotto.QtaContenitore2 * Rapporto))
        R.QtaContenitore3 = CInt(Math.Round(Prodotto.QtaContenitore3 * Rapporto))
        R.QtaContenitore4 = CInt(Math.Round(Prodotto.QtaContenitore4 * Rapporto))
        R.QtaContenitore5 = CInt(Math.Round(Prodotto.QtaContenitore5 * Rapporto))
        R.Importo = CalcolaImporto(R.Pre, R.Qta.Qta, 0)
        R.Importo_InEuro = Arrotonda(Prodotto.Importo_InEuro * Rapporto, 0.01)
        Return R
    End Function
#End Region

    ''' <summary>Multiplies a size/colour quantity grid by a number, as GEAQTA_Moltiplica does for the grid of a quantity.</summary>
    Public Function GEAQTA_Moltiplica(ByVal QT_TC As String, ByVal QtaMolt As Single) As String
        Return GEAQTA_Operazione("*", QT_TC, Conv(QtaMolt, VariantType.String, ""))
    End Function

#Region " VAT of a document "
    ''' <summary>
    ''' Taxable amount, VAT and total of a document's rows (each row holds a Prodotto with its
    ''' amount and VAT) plus the expenses ImportoSpese, taxed at PercIvaSpese under EsenzSpese (the
    ''' counterpart's own code - customer's or supplier's as IsDocCliente says - when empty). VAT is
    ''' computed and rounded on each rate's taxable sum; free-of-charge rows add no taxable amount.
    ''' Returns a memo: taxable, VAT, total, then one line per rate "code|rate|taxable|VAT".
    ''' </summary>
    Public Function CalcolaIva(ByVal IsDocCliente As Boolean, ByVal CliFor As String, ByVal ImportoSpese As Double, ByVal Righe As Collection, ByVal Modo As String, Optional ByVal EsenzSpese As String = "", Optional ByVal A As Anag = Nothing, Optional ByVal NOTUSED As Boolean = True, Optional ByVal PercIvaSpese As Single = 0) As String
        Dim Imponibili As New Dictionary(Of String, Double)
        Dim Aliquote As New Dictionary(Of String, Single)
        Dim Aggiungi = Sub(Esenz As String, Perc As Single, Importo As Double)
                           Dim K As String = Conv(Esenz, VariantType.String, "") & "|" & Conv(Perc, VariantType.String, "")
                           If Not Imponibili.ContainsKey(K) Then Imponibili(K) = 0 : Aliquote(K) = Perc
                           Imponibili(K) += Importo
                       End Sub
        If Not Righe Is Nothing Then
            For Each R As Object In Righe
                Dim P As Documenti_Riga = R.Prodotto
                If P.Iva.Omaggio Then Continue For
                Aggiungi(P.Iva.Esenz, P.Iva.PercIVA, P.Importo)
            Next
        End If
        If ImportoSpese <> 0 Then
            If EsenzSpese = "" And CliFor <> "" Then
                If A Is Nothing Then A = GetAnag(CliFor)
                EsenzSpese = If(IsDocCliente, A.Esenz, A.Esenz_F)
            End If
            Aggiungi(EsenzSpese, PercIvaSpese, ImportoSpese)
        End If
        Dim TotImpon As Double = 0, TotImpos As Double = 0, Dettaglio As String = ""
        For Each K As String In Imponibili.Keys
            Dim Impon As Double = Arrotonda(Imponibili(K), 0.01)
            Dim Impos As Double = Arrotonda(Impon * Aliquote(K) / 100, 0.01)
            TotImpon += Impon
            TotImpos += Impos
            Dettaglio &= K & "|" & Conv(Impon, VariantType.String, "") & "|" & Conv(Impos, VariantType.String, "") & vbCrLf
        Next
        TotImpon = Arrotonda(TotImpon, 0.01)
        TotImpos = Arrotonda(TotImpos, 0.01)
        Return Conv(TotImpon, VariantType.String, "") & vbCrLf & Conv(TotImpos, VariantType.String, "") & vbCrLf & Conv(Arrotonda(TotImpon + TotImpos, 0.01), VariantType.String, "") & vbCrLf & Dettaglio
    End Function
#End Region

#Region " Accounts "
    ''' <summary>
    ''' Kind of a ledger account as Conti.APCR gives it, from its flags: "A" asset, "P" liability,
    ''' "C" cost, "R" revenue, "O" memorandum account; customer and supplier sub-masters are "A"/"P".
    ''' </summary>
    Public Function PianoConti_GetAPCR(ByVal CodPC As String, ByVal SottoMastro As String, ByVal Attivita As Boolean, ByVal Passivita As Boolean, ByVal Costo As Boolean, ByVal Ricavo As Boolean) As String
        Dim R As String
        If CodPC < GetGBL_PRIMOMASTROECO() Then
            If SottoMastro = GetGBL_MASTROCLIENTE() Then Return "A"
            If SottoMastro = GetGBL_MASTROFORNITORE() Then Return "P"
            R = "A"
            If Passivita Then R = "P"
            If Attivita Then R = "A"
        Else
            R = "C"
            If Ricavo Then R = "R"
            If Costo Then R = "C"
        End If
        If Left(CodPC, 2) = GetGBL_MASTRO_CONTIORDINE() Then R = "O"
        Return R
    End Function

    ''' <summary>The document number of an account item (partita), written as for the documents.</summary>
    Public Function ConvertiNumDoc2Partita(ByVal NumDoc As GEA_Numero_Esterno) As String
        Return ConvertiNumDocToDesc(NumDoc)
    End Function
#End Region

#Region " Extraction windows in use "
    ''' <summary>Windows that are filling their temporary extraction data, by name (taken on load, given back on close).</summary>
    Public TemporaryExtractForm_Locked As New List(Of String)

    Public Sub TemporaryExtractForm_Lock(ByVal NomeForm As String)
        If Not TemporaryExtractForm_Locked.Contains(NomeForm) Then TemporaryExtractForm_Locked.Add(NomeForm)
    End Sub

    Public Sub TemporaryExtractForm_UnLock(ByVal NomeForm As String)
        TemporaryExtractForm_Locked.Remove(NomeForm)
    End Sub
#End Region

#Region " Radio buttons of fixed choices "
    ''' <summary>Sets a UCWPF_RadioButton (as ClsB_Base.Form.SetRadioButton_Lingua does) to one option per description, option i standing for value i.</summary>
    Private Sub SetRadioButton_Opzioni(ByVal RB As Object, ByVal Caption As String, ByVal ParamArray Descrizioni() As String)
        Try
            RB.SetControl(Descrizioni.Length - 1, Caption)
            For i As Integer = 0 To Descrizioni.Length - 1
                RB.SetDescription(Descrizioni(i), i)
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>Ratei/risconti: 1 = cost (CostoRicavo of RateiRisconti), 0 = revenue.</summary>
    Public Sub SetRadioButton_CostoRicavo(ByVal RB As Object)
        SetRadioButton_Opzioni(RB, "Tipo", "Ricavo", "Costo")
    End Sub
    ''' <summary>Ratei/risconti: 1 = paid afterwards (rateo), 0 = paid in advance (risconto).</summary>
    Public Sub SetRadioButton_PagamentoAntPost(ByVal RB As Object)
        SetRadioButton_Opzioni(RB, "Pagamento", "Anticipato", "Posticipato")
    End Sub
    ''' <summary>The states of a customer invoice, in the order of GEA_StatoFatturaClienti.</summary>
    Public Sub SetRadioButton_StatoFatturaClienti(ByVal RB As Object)
        SetRadioButton_Opzioni(RB, "Stato", "Nessuno", "Stampata", "Generato XML", "Inviata SDI", "Rifiutata SDI", "Accettata SDI")
    End Sub
    ''' <summary>Block of a record: 0 = free, 1 = blocked.</summary>
    Public Sub SetRadioButton_TipoBlocco(ByVal RB As Object)
        SetRadioButton_Opzioni(RB, "Blocco", "Non bloccato", "Bloccato")
    End Sub
    ''' <summary>Transport by, in the order of GEA_TrasportoACuraDel.</summary>
    Public Sub SetRadioButton_TrasportoACura(ByVal RB As Object)
        SetRadioButton_Opzioni(RB, "Trasporto a cura", "Mittente", "Destinatario", "Vettore")
    End Sub
    ''' <summary>How delivery notes are grouped into invoices, in the order of GEA_TipoRaggruppamentoDDT.</summary>
    Public Sub SetRadioButton_RaggrBolle(ByVal RB As Object)
        SetRadioButton_Opzioni(RB, "Raggruppamento DDT", "Una fattura per DDT", "Una fattura per tutti i DDT", "Una fattura per destinazione", "Una fattura per progetto", "Fattura all'azienda capofila")
    End Sub
    ''' <summary>Nationality of a customer/supplier, in the order of GEA_AnagraficaITES.</summary>
    Public Sub SetRadioButton_Nazionalita(ByVal RB As Object)
        SetRadioButton_Opzioni(RB, "Nazionalità", "Italiana", "Intracomunitaria", "Extracomunitaria")
    End Sub
#End Region

#Region " Quantities, stock value, cost centres "
    ''' <summary>
    ''' The employee code (CA_ANAG.AN_COD) of the Windows user Oper (the signed-in user when empty);
    ''' also sets GetCodDipeFromUtenteWindows_CodiceOperatore and _NomeOperatore.
    ''' </summary>
    Public Function GetCodDipeFromUtenteWindows(Optional ByVal Oper As String = "") As String
        If Oper = "" Then Oper = GBLUSER_NAME
        Dim Cod As String = New Dipendente().GetIDFromWindowsUser(Oper)
        GetCodDipeFromUtenteWindows_CodiceOperatore = Cod
        GetCodDipeFromUtenteWindows_NomeOperatore = ""
        If Cod <> "" Then GetCodDipeFromUtenteWindows_NomeOperatore = Trim(Conv(New Dipendente(Cod).DatiAnag.RagSoc, VariantType.String, ""))
        Return Cod
    End Function
    ''' <summary>The quantity of NConf cartons of the article (its pieces per carton); 0 when the article has none.</summary>
    Public Function CalcolaQtaFromPezziConf(ByVal CodArt As String, ByVal NConf As Single) As GEA_Quantita
        Dim Q As GEA_Quantita
        Q.Qta = 0
        Q.Qta_TC = ""
        Dim M As New Maga(CodArt)
        If M.Exist And M.PezziXCartone > 0 Then Q.Qta = NConf * M.PezziXCartone
        Return Q
    End Function

    ''' <summary>Shows the article's stock today and the value of Qta of it at its current cost.</summary>
    Public Sub CalcolaGiacenzaValore(ByVal CodArt As String, ByVal Qta As Single, Optional ByVal Mostra As Boolean = True)
        Dim M As New Maga(CodArt)
        If Not M.Exist Then Exit Sub
        Dim Giac As Single = M.GetGiacenza(#1/1/1900#, Now.Date)(0)
        Dim Valore As Double = M.GetValore(GEA_TipoValorizzazione.CostoCorrente, #1/1/1900#, Now.Date, "", "", Qta)
        If Mostra Then
            Messaggio(Traduci("Articolo") & " " & CodArt & vbCrLf &
                      Traduci("Giacenza") & " : " & ConvNSFormat(Giac, GBL_DECIMALI_QTA, 0, True, True, False, False) & vbCrLf &
                      Traduci("Valore di") & " " & Qta & " : " & ConvNSFormat(Valore, 2, 0, True, True, False, False), "", True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' The part of an account posting (net side Segno, amount Importo) that falls in DaData..AData
    ''' for the cost centre DALRIVIK. RipartizioneDALRIVIK (DM_DALRIVIK_IMPO) holds lines
    ''' "date;cost centre;amount": the amounts of the lines dated in the period, for that centre or
    ''' for every centre when DALRIVIK is "", are summed. Without lines the posting goes to the
    ''' centre by its share Perc of the account (1 = all of it).
    ''' </summary>
    Public Function CalcolaImportoMovContxDALRIVIK(ByVal Segno As String, ByVal Importo As Double, ByVal RipartizioneDALRIVIK As String, ByVal DaData As Date, ByVal AData As Date, ByVal DALRIVIK As String, ByVal Perc As Single) As Double
        If Conv(RipartizioneDALRIVIK, VariantType.String, "") = "" Then Return Arrotonda(Importo * Perc, GBL_ARROTONDAMENTO_EURO)
        Dim Tot As Double = 0
        For i As Integer = 1 To NRigheCampoMemo(RipartizioneDALRIVIK)
            Dim DataComp As Date = Conv(CampoMemoRigaColonna(RipartizioneDALRIVIK, i, 1, ";"), VariantType.Date)
            Dim Centro As String = Conv(CampoMemoRigaColonna(RipartizioneDALRIVIK, i, 2, ";"), VariantType.String)
            If DataComp >= DaData.Date And DataComp <= AData.Date And (DALRIVIK = "" Or Centro = DALRIVIK) Then
                Tot += Conv(CampoMemoRigaColonna(RipartizioneDALRIVIK, i, 3, ";"), VariantType.Double)
            End If
        Next
        Return Tot
    End Function
#End Region

#Region " Link tables "
    ''' <summary>
    ''' Sets a UCWPF_LinkTable on the table of Tipo (code and description fields, the entity that
    ''' manages it), with Descri as its caption. codFore and codClifor are not used by these tables.
    ''' </summary>
    Public Sub SetLinkTables_Generics(ByVal LT As Object, ByVal Tipo As GEA_SetLinkTable, Optional ByVal Descri As String = "", Optional ByVal codFore As Object = Nothing, Optional ByVal codClifor As Object = Nothing, Optional ByVal DefaultCodeValue As String = "", Optional ByVal bBtnManagerVisible As Boolean = True, Optional ByVal bBtnSearchVisible As Boolean = True, Optional ByVal bWndSearchStandard As Boolean = False)
        Dim Tabella As String = "", CampoCod As String = "", CampoDes As String = ""
        Dim Gestore As Object = Nothing
        Select Case Tipo
            Case GEA_SetLinkTable.Anag
                Tabella = "AN_ANAG" : CampoCod = "AN_COD" : CampoDes = "AN_RAGSOC" : Gestore = New Anag
            Case GEA_SetLinkTable.Magaz
                Tabella = "MA_ANAG" : CampoCod = "MA_COD" : CampoDes = "MA_DESCRI" : Gestore = New Maga
            Case GEA_SetLinkTable.Contropartita
                Tabella = "PC_PIANOCONTI" : CampoCod = "PC_COD" : CampoDes = "PC_DESCR" : Gestore = New Conti
            Case GEA_SetLinkTable.Pres_Dipe
                Tabella = "CA_ANAG" : CampoCod = "AN_COD" : CampoDes = "AN_COGNOME" : Gestore = New Dipendente
            Case GEA_SetLinkTable.RentObj
                Tabella = "NO_RENTOBJ" : CampoCod = "RENTOBJ" : CampoDes = "DESCRIZIONE" : Gestore = New RentObj
            Case GEA_SetLinkTable.Cespiti
                Tabella = "CE_CESPITI" : CampoCod = "CE_COD" : CampoDes = "CE_DESCRI" : Gestore = New Cespite
            Case GEA_SetLinkTable.PianoCEE
                Tabella = "PC_PIANOCEE" : CampoCod = "PC_CODCEE" : CampoDes = "PC_DESCR"
            Case Else
                Exit Sub
        End Select
        LT.SetControl(Tabella, CampoCod, CampoDes, "", "", Nothing, Nothing, Nothing, DefaultCodeValue, 0, bBtnManagerVisible, bBtnSearchVisible, Gestore)
        If Descri <> "" Then LT.LabelDesc.Text = Descri
    End Sub
#End Region

#Region " Database statistics and checks "
    Private Function Gea_ContaRighe(ByVal SQL As String) As Long
        Dim R As New DBReader(Nothing, Nothing, SQL, False, Nothing, True)
        Dim N As Long = 0
        If R.Read Then N = Conv(R.FieldValue("N"), VariantType.Long)
        R.Close()
        Return N
    End Function

    ''' <summary>Shows how many records the main archives hold.</summary>
    Public Sub Gea_StatisticheUtilizzoDatabase()
        Dim Archivi() As String = {"AN_ANAG|Anagrafiche Clienti/Fornitori", "MA_ANAG|Articoli", "OR_TESTATA|Ordini/Offerte", "BO_TESTATA|DDT", "FA_TFAT|Fatture Clienti", "FF_TFAT|Fatture Fornitori", "MC_TMOV|Movimenti Contabili", "MM_TMOV|Movimenti di Magazzino", "CE_CESPITI|Cespiti"}
        Dim Msg As String = Traduci("Statistiche utilizzo database") & vbCrLf & vbCrLf
        For Each A As String In Archivi
            Dim P() As String = A.Split("|"c)
            Msg &= Traduci(P(1)) & " : " & Gea_ContaRighe("SELECT COUNT(*) AS N FROM " & P(0)) & vbCrLf
        Next
        Messaggio(Msg, "", True, False, False)
    End Sub

    ''' <summary>
    ''' Looks for document and movement rows whose header is missing (rows left behind by an
    ''' interrupted save or delete), logs them and shows how many there are.
    ''' </summary>
    Public Sub Gea_VerificaAnomalieDati()
        Dim Controlli() As String = {"BO_DETTAGLIO|DB_NUMERO|BO_TESTATA|TB_NUMERO|DDT", "FA_DFAT|DF_NUMERO|FA_TFAT|TF_NUMERO|Fatture Clienti", "FF_DFAT|DF_NUMERO|FF_TFAT|TF_NUMERO|Fatture Fornitori", "OR_DETTAGLIO|DO_NUMERO|OR_TESTATA|TO_NUMERO|Ordini", "MC_DMOV|DM_NUMERO|MC_TMOV|TM_NUMERO|Movimenti Contabili", "MM_MOV|MM_NUMERO|MM_TMOV|TM_NUMERO|Movimenti di Magazzino"}
        Dim Msg As String = ""
        For Each C As String In Controlli
            Dim P() As String = C.Split("|"c)
            Dim N As Long = Gea_ContaRighe("SELECT COUNT(*) AS N FROM " & P(0) & " LEFT JOIN " & P(2) & " ON " & P(0) & "." & P(1) & " = " & P(2) & "." & P(3) & " WHERE " & P(2) & "." & P(3) & " IS NULL")
            If N > 0 Then Msg &= Traduci(P(4)) & " : " & N & " " & Traduci("righe senza testata") & vbCrLf
        Next
        If Msg = "" Then
            Msg = Traduci("Nessuna anomalia rilevata")
        Else
            Dim L As New Log(Msg, Log.LogType.Errore, "")
        End If
        Messaggio(Msg, "", True, False, False)
    End Sub
#End Region

#Region " Corrispettivi e bollettini "

    ''' <summary>
    ''' Registers the takings of one day: one revenue row and one VAT row per rate (or exemption)
    ''' of Aliquote (GEA_ALIQUOTA), all against the cash account, which is debited with the total.
    ''' Returns the number of the new accounting movement, 0 on failure.
    ''' </summary>
    Public Function Corrispettivi_Inser(ByVal DataReg As Date, ByVal Aliquote As Collection, ByVal NumProt As Long, ByVal Ricevute As String, ByVal Serie As String) As Long
        Dim ris As Long = 0
        Try
            Dim Cassa As String = GetGBL_CONTOCASSA()
            Dim Tot As Double = 0
            ris = LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True)
            Dim Mov As New MovimentoContabilita(ris)
            Dim MovRiga As New MovimentiContabilita_Riga

            Mov.Causale = GetGBL_CAUSCONT_CORRISPETTIVI()
            Mov.DataComp = DataReg
            Mov.DataReg = DataReg
            Mov.NumDoc.Data = DataReg
            Mov.NumProt.Numero = CInt(NumProt)
            Mov.NumProt.Serie = Serie
            Mov.NumProt.Data = DataReg
            Mov.Descri = Trim("Corrispettivi " & Ricevute)
            ClearCollection(Mov.MovimentiContabilita_Righe)

            For Each A As GEA_ALIQUOTA In Aliquote
                MovRiga.SetDefault()
                MovRiga.CodPC = A.Controp
                MovRiga.Controp = Cassa
                MovRiga.ImpAvere = A.Impon
                Mov.MovimentiContabilita_Righe.Add(MovRiga)

                MovRiga.SetDefault()
                MovRiga.CodPC = GetGBL_CONTOIVAVEND()
                MovRiga.Controp = Cassa
                MovRiga.ImpAvere = A.Impos
                MovRiga.Fa_PercIVA = A.IVA.PercIVA
                MovRiga.Fa_PercInded = A.IVA.PercINDED
                MovRiga.Fa_Esenz = A.IVA.Esenz
                MovRiga.Fa_Esenz_Desc = A.IVA.Esenz_Desc
                MovRiga.Fa_Impon = A.Impon
                MovRiga.Fa_IVA = A.Impos
                Mov.MovimentiContabilita_Righe.Add(MovRiga)
                Tot += A.Impon + A.Impos
            Next

            MovRiga.SetDefault()
            MovRiga.CodPC = Cassa
            MovRiga.Controp = CONST_DIVERSI
            MovRiga.ImpDare = Tot
            Mov.MovimentiContabilita_Righe.Add(MovRiga)

            If Mov.Salva(True, Nothing, Nothing, ris, True) > 0 Then ris = 0
        Catch ex As Exception
            Dim ClsE As New Errore
            ClsE.ManagedInternalError("", "Corrispettivi_Inser", 1, "Fallita registrazione corrispettivi")
            ris = 0
        End Try
        Return ris
    End Function

    ''' <summary>
    ''' Adds to PR (a Printer) a MAV payment slip: creditor (the company), debtor, amount, due date,
    ''' reason and notice code. NuovaPagina starts it on a new page.
    ''' </summary>
    Public Sub StampaBollettinoMAV(ByVal PR As Object, ByVal Importo As Double, ByVal DataScad As Date, ByVal Causale As String, ByVal CodiceAvviso As String, ByVal Debitore As Global_DatiAnag, Optional ByVal CodiceCreditore As String = "", Optional ByVal BancaCreditore As String = "", Optional ByVal Note As String = "", Optional ByVal NuovaPagina As Boolean = False)
        If NuovaPagina Then PR.AddAfterPage(False)
        Dim Az As Global_DatiAnag = GetDatiAnagCompany()
        PR.AddRect(1, 18, 20, 27.5)
        PR.AddText("MAV - PAGAMENTO MEDIANTE AVVISO", 1.5, 18.5, 0, 0, "Arial", 12, True)
        PR.AddText("Creditore: " & Az.RagSoc & " " & CodiceCreditore, 1.5, 19.5, 0, 0, "Arial", 9)
        If BancaCreditore <> "" Then PR.AddText("Banca: " & BancaCreditore, 1.5, 20, 0, 0, "Arial", 9)
        PR.AddText("Debitore: " & Debitore.RagSoc, 1.5, 21, 0, 0, "Arial", 9, True)
        PR.AddText(Trim(Debitore.Indi & " " & Debitore.Zip & " " & Debitore.Com & " " & Debitore.Prov), 1.5, 21.5, 0, 0, "Arial", 9)
        PR.AddText("Importo Euro: " & Format(Importo, "#,##0.00"), 1.5, 22.5, 0, 0, "Arial", 11, True)
        PR.AddText("Scadenza: " & Format(DataScad, "dd/MM/yyyy"), 11, 22.5, 0, 0, "Arial", 11, True)
        PR.AddText("Causale: " & Causale, 1.5, 23.5, 0, 0, "Arial", 9)
        PR.AddText("Codice avviso MAV: " & CodiceAvviso, 1.5, 24.5, 0, 0, "Courier New", 11, True)
        If Note <> "" Then PR.AddText(Note, 1.5, 25.5, 0, 0, "Arial", 8)
    End Sub

    ''' <summary>
    ''' Adds to PR (a Printer) a postal payment slip to the postal account NumeroCC (holder
    ''' IntestatoA, the company name when empty), paid by Esecutore. NuovaPagina starts it on a new
    ''' page.
    ''' </summary>
    Public Sub StampaBollettinoPostale(ByVal PR As Object, ByVal Importo As Double, ByVal Causale As String, ByVal Esecutore As Global_DatiAnag, ByVal DataScad As Date, Optional ByVal NumeroCC As String = "", Optional ByVal IntestatoA As String = "", Optional ByVal NuovaPagina As Boolean = False)
        If NuovaPagina Then PR.AddAfterPage(False)
        If IntestatoA = "" Then IntestatoA = GetDatiAnagCompany().RagSoc
        PR.AddRect(1, 18, 20, 27.5)
        PR.AddText("BOLLETTINO POSTALE - CONTI CORRENTI POSTALI", 1.5, 18.5, 0, 0, "Arial", 12, True)
        PR.AddText("sul C/C n. " & NumeroCC, 1.5, 19.5, 0, 0, "Arial", 10, True)
        PR.AddText("di Euro " & Format(Importo, "#,##0.00"), 11, 19.5, 0, 0, "Arial", 10, True)
        PR.AddText("intestato a: " & IntestatoA, 1.5, 20.5, 0, 0, "Arial", 9)
        PR.AddText("causale: " & Causale, 1.5, 21.5, 0, 0, "Arial", 9)
        PR.AddText("scadenza: " & Format(DataScad, "dd/MM/yyyy"), 11, 21.5, 0, 0, "Arial", 9)
        PR.AddText("eseguito da: " & Esecutore.RagSoc, 1.5, 22.5, 0, 0, "Arial", 9, True)
        PR.AddText(Trim(Esecutore.Indi & " " & Esecutore.Zip & " " & Esecutore.Com & " " & Esecutore.Prov), 1.5, 23, 0, 0, "Arial", 9)
    End Sub

#End Region

End Module
