Imports ClsB_Base
Imports ClsB_BaseUC

Partial Public Class Maga
    Inherits ClsB_Base.DBClass

    Private _Codice As String
    Public ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property

    Public Descri As String
    Public DesAgg As String
    Public CodBar As String
    Public LISTA_EANAlt As String
    Public LISTA_CodiciSostituzione As String
    Public NOTEETICH As String
    Public NOTE As String

    Public UnMis1 As String
    Public UnMis2 As String
    Public CoeffConv As Single
    Public Famiglia As String
    Public Categ As String
    Public CodRFID As String
    Public Ubicazione As String
    Public DescrBreve As String
    Public Reparto As String
    Public Reparto_Desc As String
    Public GG_SCAD As Integer = 0
    Public GG_PRODUZIONE As Integer = 0
    Public GG_APPROVVIGIONAMENTO As Integer = 0
    Public GG_EVASIONE As Integer = 0
    Public QtaUMXConfez As Single
    Public PezziXCartone As Integer
    Public CartoniXStrato As Integer
    Public StratiXPallet As Integer
    Public Lunghezza As Single
    Public Larghezza As Single
    Public Altezza As Single
    Public Diametro As Single
    Public PesoSpecifico As Single
    Public Tara As Single
    Public PercCaloPeso As Single
    Public IVA As Single
    Public Esenz As String
    Public Esenz_Desc As String
    Public Costo As Double
    Public OldForn As String = ""
    Public Forn As String
    Public Forn_Desc As String
    Public ContrAcq As String
    Public ContrVen As String
    Public ContrLav As String
    Public NonAttivo As Boolean
    Public NoMovMag As Boolean
    Public DESAGGINDOC As Boolean
    Public QTAMIN_ACQUISTO As Single
    Public QTAMIN_FATTURABILE As Single
    Public GIACMIN As GEA_Quantita
    Public PESOUNIT As Single
    Public ImportoConaiCobat As Double
    Public TipoImballo As String
    Public TipoArt As String
    Public MULTIMEDIA1 As String
    Public MULTIMEDIA2 As String
    Public MULTIMEDIA3 As String

    Public TC_Anno As Integer
    Public TC_Stagione As String
    Public TC_Linea As String
    Public TC_Taglie As String
    Public TC_Colori As String
    Public TC_Composiz As String
    Public TC_Materiale As String

    Public ListinoNonModif As Boolean
    Public GRMERCEOLOGICO As String
    Public GRMERCEOLOGICO_Desc As String
    Public BILANCIA As String
    Public TASTO_BILANCIA As String
    Public GD_CODDIPARTIMENTO As String
    Public GD_CODSUBDIPARTIMENTO As String
    Public GD_LISTA_ASSORTIMENTI As String

    Public DescriGB As String
    Public DesAggGB As String
    Public DescriD As String
    Public DesAggD As String
    Public DescriF As String
    Public DesAggF As String
    Public DescriE As String
    Public DesAggE As String

    Public FPA_CodiceTipo As String = ""
    Public FPA_CodiceValore As String = ""
    Public PercRifatturazione As Single = 0

    Public Jolly As GEA_Jolly

    Public CALCOLAVALORE_DAQUOTAZIONE As Boolean
    Public CALCOLAPREZZOV_DAVALORE As Boolean
    Public CALCOLAPREZZOV_DAVAL_RICARICO_PERC As Single
    Public CALCOLAPREZZOV_DAVAL_RICARICO_IMPORTO As Double

    Public PPROD_DALRIVIK As String
    Public PPROD_Terzista As String
    Public PPROD_ESPLODERE As Boolean
    Public RIGHEACORPO As Boolean
    Public Cicli_Deriv_Cod As String
    Public Cicli_Deriv_Var As String
    Public Cicli_Deriv_Qta As Single

    Private bGestionePrezzi As Boolean = False
    Private ListinoVendita As Listino
    Private LKeyVendita As Listino_Chiave
    Public PrezzoVendita As GEA_Prezzi

    Private ListinoAcquisto As Listino
    Private LKeyAcquisto As Listino_Chiave
    Public PrezzoAcquisto As GEA_Prezzi

    Public Margine As Double = 0
    Public PRZETIC As String = ""
    Public PRZETIC_DIVISA As String = Gea.GetGBL_EURO()

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' GESTIONE DEI DETTAGLI PER MAGA_DISTINTE : Maga_DistinteBase
    Private Table_Details_DistintaBase As String = "MA_DISTINTA"
    Private Maga_Distinta_LV As Object = Nothing ' QUI SARA' LISTVIEW
    Public Maga_Distinta_LV_SoloCampi() As String = Nothing ' Se Not Nothing prendo solo Alcuni Campi
    Public DistintaBases As New Collection
    Public DistintaBase_Current As Maga_DistintaBase

    Private Table_Details_Cicli As String = "MA_DCICLO"
    Private Maga_Cicli_LV As Object = Nothing ' QUI SARA' LISTVIEW
    Public Maga_Cicli_LV_SoloCampi() As String = Nothing ' Se Not Nothing prendo solo Alcuni Campi
    Public CicliLavoraziones As New Collection
    Public CicliLavorazione_Current As Maga_CicliLavorazione

    ' GESTIONE DEL CARICO DI MERCE
    Public QtaDaCaricare As GEA_Quantita

    ' GESTIONE STATISTICHE
    Public StatPrzMin As Double = 0
    Public StatPrzMax As Double = 0
    Public StatQta As Double = 0

    Private CaricaTreeViewWpf_DistintaBase_Dispatcher As System.Windows.Threading.Dispatcher
    Protected GiacTC_QTA(9) As Single
    Protected GiacTC_QTA_TC(9) As String


    ''' <summary>
    ''' Legge la chiave d'un articolo
    ''' </summary>
    ''' <param name="CodInput">Codice Articolo da Leggere</param>
    ''' <param name="LoadDetails">FALSE NEL NORMALE USO in quanto vengono usate le collection quali Me.DistintaBases e Me.CicliLavoraziones </param>
    ''' <param name="LoadPrices"></param>
    ''' <param name="NOTUSED_1">!! ATTENZIONE NON USARE NEL NORMALE UTILIZZO DELLA CLASSE, SOLO X retro compatibilità 
    ''' passare ListViewWpf_Maga_Distinta</param>
    ''' <param name="NOTUSED_2">!! ATTENZIONE NON USARE NEL NORMALE UTILIZZO DELLA CLASSE, SOLO X retro compatibilità
    ''' passare ListViewWpf_Maga_Cicli</param>
    ''' <param name="NOTUSED_3">!! ATTENZIONE NON USARE COMUNQUE NON UTILIZZATO</param>
    ''' <param name="WListaCampiSelect">Eventuali Campi da leggere se VUOTO ALLORA QUELLI DI DEFAULT (in <see cref="SetPropertiesDefault()">
    ''' SetPropertiesDefault</see></param>
    ''' <param name="ListViewWpf_Maga_Cicli">ListView x Caricare i Cicli (SOLO X RICHIAMO SEMPLIFICATO COMUNQURE USARE <see cref="Maga.Load_Details(UCWPF_SuperListView, Object)">Load_Details</see></param>
    ''' <param name="ListViewWpf_Maga_Distinta">ListView x Caricare i Cicli (SOLO X RICHIAMO SEMPLIFICATO COMUNQURE USARE <see cref="Maga.Load_Details(UCWPF_SuperListView, Object)">Load_Details</see></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal LoadDetails As Boolean = False, Optional ByVal LoadPrices As Boolean = False, Optional NOTUSED_1 As Object = Nothing, Optional NOTUSED_2 As Object = Nothing, Optional NOTUSED_3 As Object = Nothing, Optional ByVal WListaCampiSelect As String = "", Optional ListViewWpf_Maga_Distinta As UCWPF_SuperListView = Nothing, Optional ByVal ListViewWpf_Maga_Cicli As Object = Nothing)

        ' An empty string keeps the default field list.
        If WListaCampiSelect <> "" Then ListaCampiSelect = WListaCampiSelect

        SetPropertiesDefault()

        WindowGestione_DLL = "AlriNo.exe"
        WindowGestione_Nome = "MAGA01_WPF"
        Windowricerca_Nome = "MAGARIC_WPF"

        QtaDaCaricare.Qta = 0
        QtaDaCaricare.Qta_TC = ""

        Table = "MA_ANAG"
        _Codice = CodInput

        Me.DescrizioneOggettoDBClass = "Anagrafica Prodotto Codice " & _Codice

        ' With an empty code nothing is read and the fields keep their defaults.
        If _Codice <> "" Then
            ReadTable()
        End If


        If LoadDetails Then
            Load_Details(ListViewWpf_Maga_Distinta, ListViewWpf_Maga_Cicli)
        End If

        ' This stays False unless the price lists were loaded and the margin computed.
        bGestionePrezzi = False
        If LoadPrices Then
            ' 29/07/05
            ' controllo nelle prefe dell'articolo l'esistenza dell'ultimo fornitore
            ' e se non ci fosse carico cmq il fornitore prog articolo
            CaricaListini()

            ' When sales prices are hidden, PrezzoVendita keeps the value it had before, and that
            ' value goes into the margin below.
            If Gea.VisualizzaPrezziVendita() Then
                PrezzoVendita = ListinoVendita.Pre
            End If

            PrezzoAcquisto = ListinoAcquisto.Pre

            'Se articolo con prezzo al netto dell'IVA (ESENTE) azzero l'IVA x evitare che
            ' non calcoli il margine

            Dim WIva As Single = Me.IVA
            If Me.Esenz <> "" Then
                WIva = 0
            End If

            Dim PrVenditaNetto As GEA_Prezzi = Gea.ListiniIvati_ScorporaIva(PrezzoVendita, "", 1, WIva)
            ' PercCaloPeso is rounded to a whole number by CInt, with halves going to the even
            ' number: 2.5 gives 2, 3.5 gives 4.
            Margine = Gea.CalcolaMargine(PrezzoAcquisto, PrVenditaNetto, CInt(Me.PercCaloPeso))

            bGestionePrezzi = True
        End If
        ' Sostituisce il '<' in EAN ALTERNATI
        LISTA_EANAlt = LISTA_EANAlt.Replace("<", "")
        LISTA_EANAlt = LISTA_EANAlt.Replace(">", "")

        ' x tenermi da parte il valore del fornitore
        OldForn = Forn
    End Sub

    <CLSCompliant(False)>
    Public Sub Load_Details(Optional ByVal ListViewWpf_Maga_Distinta As UCWPF_SuperListView = Nothing, Optional ByVal ListViewWpf_Maga_Cicli As Object = Nothing)
        ' Both collections are filled before any list view is bound, so the refresh calls below
        ' find data.
        LoadDistintaBase("")
        LoadCicliLavorazione("", "*")
        If ListViewWpf_Maga_Distinta IsNot Nothing Then
            Maga_Distinta_LV = ListViewWpf_Maga_Distinta
            RefreshListView_Distinta(False, False)
        End If

        If ListViewWpf_Maga_Cicli IsNot Nothing Then
            Maga_Cicli_LV = ListViewWpf_Maga_Cicli
            RefreshListView_Cicli(False, False)
        End If
    End Sub

    ''' <summary>
    ''' Ricarica i dati nella ListView che riceve In Input oppure Nelle varie ListView Diponibili (WPF, grid Ecc...)
    ''' </summary>
    ''' <param name="ReloadDataSetOnly">se True aggiorna solo il dataset dietro, SE FALSE la ListeView e il Dataset</param>
    ''' <param name="TuttiICampi">Se False popola solo i Campi aventi Gli Alias standard nella View. Se TRUE esegue uno SELECT *</param>
    ''' <remarks></remarks>
    Public Sub RefreshListView_Distinta(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim ListaCampi As String = "*"


        If Me.Maga_Distinta_LV IsNot Nothing Then

            ' Nothing means every column of the data set is shown. Otherwise only the listed
            ' fields appear.
            If TuttiICampi Then
                Me.Maga_Distinta_LV_SoloCampi = Nothing
            Else
                Dim Campi() As String = {"MA_CODFIGLIO", "MA_DESCRI", "MA_NOTE", "MA_QTA", "MA_POSDIS"}
                ListaCampi = Me.Table_Details_DistintaBase & ".*"

                Me.Maga_Distinta_LV_SoloCampi = Campi
            End If

            LoadWPFListView_Details(Me.Maga_Distinta_LV, Me.DistintaBases, Me.DistintaBase_Current, Me.Maga_Distinta_LV_SoloCampi, ReloadDataSetOnly, "", False)


        End If
    End Sub

    ''' <summary>
    ''' Ricarica i dati nella ListView che riceve In Input oppure Nelle varie ListView Diponibili (WPF, grid Ecc...)
    ''' </summary>
    ''' <param name="ReloadDataSetOnly">se True aggiorna solo il dataset dietro, SE FALSE la ListeView e il Dataset</param>
    ''' <param name="TuttiICampi">Se False popola solo i Campi aventi Gli Alias standard nella View. Se TRUE esegue uno SELECT *</param>
    ''' <remarks></remarks>
    Public Sub RefreshListView_Cicli(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim ListaCampi As String = "*"


        If Me.Maga_Cicli_LV IsNot Nothing Then

            If TuttiICampi Then
                Me.Maga_Cicli_LV_SoloCampi = Nothing
            Else
                Dim Campi() As String = {"MA_VAR", "MA_DESCRI", "MA_CDL", "AN_DESCRI", "MA_TLAV", "COSTO", "MA_PPROD_TERZISTA", "MA_GG_PRODUZIONE_CICLO"}
                ListaCampi = Me.Table_Details_Cicli & ".*, MA_VARIANTI.MA_DESCRI, AN_DALRIVIK.AN_DESCRI "

                Me.Maga_Cicli_LV_SoloCampi = Campi
            End If
            ' Allora voglio prendere delle colonne calcolate Allora DEVO ricaricare il Datset dietro
            If Not ReloadDataSetOnly Then
                Me.IgnoreLinkTableDetails = False
                LoadCicliLavorazione("", ListaCampi)
            End If


            LoadWPFListView_Details(Me.Maga_Cicli_LV, Me.CicliLavoraziones, Me.CicliLavorazione_Current, Me.Maga_Cicli_LV_SoloCampi, ReloadDataSetOnly, "SHIFT", False)

        End If
    End Sub

    Protected Overrides Function GeneraWherePK(Optional ByVal WriteOrDeleteMode As Boolean = False) As String
        ListaChiaviToDB()
        Dim K As Integer = 0
        Dim Wh As String = ""
        Dim PK As Cls_FieldSQLCommand
        For Each PK In PrimaryKeyValues
            K += 1
            If K = 1 Then
                Wh &= " WHERE ( "
            Else
                Wh &= " AND "
            End If

            Wh &= PK.FieldName & " = "
            Wh &= PK.FieldSQLValue & " "
        Next

        ' SEL_ART funziona sia da codice che da codice Alternativi che da EAN
        If WriteOrDeleteMode = False And _Codice.Length > 2 Then
            Dim CampoEANAlt As String = ClsB_Base.DBFunct.CastNomeCampoMemo("MA_LISTA_EAN_ALT")
            Wh &= " OR MA_CODBAR = " & DBFunct.CSQL(_Codice, ConvSQL.Stringa, False)
            Wh &= " OR " & CampoEANAlt & " LIKE " & DBFunct.CSQL("<" + Conv(_Codice, VariantType.String, "") + ">", ConvSQL.Stringa, True) & " ) "
        Else
            Wh &= " ) "
        End If

        Return Wh

    End Function

    ''' <summary>
    ''' Works both ways. With CodAlt it returns the article code that the customer or supplier code
    ''' points to. Without it, it returns that customer's or supplier's code for this article. Only
    ''' the first matching row is used, and it returns "" when there is no match or any error.
    ''' </summary>
    Public Function GetCodiceCliFor(ByVal CliFor As String, ByVal CodAlt As String) As String
        Dim CodArticolo As String = ""
        Try

            Dim SQL As String = "SELECT * FROM MA_CODALT WHERE MA_CLIFOR = " & DBFunct.CSQL(CliFor, ConvSQL.Stringa, False)
            If CodAlt <> "" Then
                ' Codes of 18 characters or more are matched with LIKE, shorter ones exactly. 18
                ' is also the length of MA_COD.
                If Len(CodAlt) >= 18 Then
                    SQL &= " AND MA_CODALT LIKE " & DBFunct.CSQL(CodAlt, ConvSQL.Stringa, True)
                Else
                    SQL &= " AND MA_CODALT = " & DBFunct.CSQL(CodAlt, ConvSQL.Stringa, False)
                End If
            Else
                SQL &= " AND MA_CODBASE = " & DBFunct.CSQL(_Codice, ConvSQL.Stringa, False)
            End If
            Dim rs As New DBReader(Nothing, Nothing, SQL, False, Nothing, True)
            If rs.Read Then
                If CodAlt <> "" Then
                    CodArticolo = CStr(Conv(rs.FieldValue("MA_CODBASE"), VariantType.String, ""))
                Else
                    CodArticolo = CStr(Conv(rs.FieldValue("MA_CODALT"), VariantType.String, ""))
                End If
            End If
            rs.Close()
            rs = Nothing


        Catch ex As Exception

        End Try
        Return CodArticolo
    End Function

    Private Sub CaricaListini()
        ' The sales price is read from LS_LIST with no customer. The purchase price is read from
        ' LS_PREF for the article's supplier Forn. Both lists use euros and the date 1/1/2000.
        LKeyVendita.Tipo = GEA_TipoListino.Vendite
        LKeyVendita.CodArt = _Codice
        LKeyVendita.Var = ""
        LKeyVendita.CliFor = ""
        LKeyVendita.Valuta = Gea.GetGBL_EURO()
        LKeyVendita.ForceTableName = "LS_LIST"
        ListinoVendita = New Listino(LKeyVendita, Nothing, #1/1/2000#)

        ' Adesso cerco nelle preferenze con QuickSearch cosi me le porto dietro
        LKeyAcquisto.Tipo = GEA_TipoListino.Acquisti
        LKeyAcquisto.CodArt = _Codice

        LKeyAcquisto.Var = ""
        LKeyAcquisto.CliFor = Forn
        LKeyAcquisto.Valuta = Gea.GetGBL_EURO()
        LKeyAcquisto.ForceTableName = "LS_PREF"
        ListinoAcquisto = New Listino(LKeyAcquisto, Nothing, #1/1/2000#)
        ' The price lists follow the same transaction setting as this object.
        If DisableTransaction Then
            ListinoVendita.DisableTransaction = True
            ListinoAcquisto.DisableTransaction = True
        End If

    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)
        ' MA_COD is the only primary key, at most 18 characters, and it must be unique.
        TrattaCampi(TIPO, Me.ListPrimaryKeys, "MA_COD", _Codice, , 18, "Codice" & vbNewLine & "Il codice identifica in modo univoco una registrazione" & vbNewLine & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")
        WindowGestione_PKey = _Codice
    End Sub


End Class
