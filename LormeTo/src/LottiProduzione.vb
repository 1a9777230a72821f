' Manages a production lot record in MA_LOTTI_VENDITA_T and its component rows in
' MA_LOTTI_VENDITA_D, using the DBClass read, save and delete cycle through the TrattaCampi
' field-mapping overrides. Each public operation first passes its optional key arguments through
' GetIDLotto. That call fills the shared _Magaz, _CodArt, _Var, _Lotto and _Codice fields, which
' the detail WHERE clause and the save and delete paths then reuse. GeneraDistintaBaseLotti fills
' DistintaBases from the article's bill of materials, charging quantities to purchase lots. Salva
' can write those rows and stamp their lots onto the linked warehouse movement. The remaining
' methods run read queries over delivery notes and invoices to trace where a lot went, write a
' semicolon-separated register, or list sold lots with no production or purchase origin.
Imports System.Drawing
Imports ClsB_Base
Imports ClsB_BaseUC

Public Class LottiProduzione
    Inherits DBClass

    ''' <summary>
    ''' Name of the detail table. It selects the detail branch in TrattaDettagliListaCampi and
    ''' Salva_ValidaClasseDettagli, and it is the target of the load, save and delete queries for
    ''' component rows.
    ''' </summary>
    Private Table_Details_DistintaBase As String = "MA_LOTTI_VENDITA_D" 'Tabella Dettagli sulla Distinta Base usata
    ''' <summary>
    ''' Returns the key as warehouse/article/variant/lot and stores its four parts in the private
    ''' fields. The first argument is either a full key, split at its first three slashes, or only a
    ''' warehouse code. For example "M1/ART01/V1/L23" gives p1 = 3, p2 = 9 and p3 = 12, so _Magaz =
    ''' "M1", _CodArt = "ART01", _Var = "V1" and _Lotto = "L23". Any further slash stays inside the
    ''' lot part.
    ''' </summary>
    Public Function GetIDLotto(Optional MagazInputOrIDLotto As String = "", Optional CodArtInput As String = "", Optional VarInput As String = "", Optional LottoInput As String = "") As String
        'Se il codice è già impostato e non sono specificati nuovi dati restituisco il codice attuale
        If _Codice <> "" AndAlso (MagazInputOrIDLotto = "" And CodArtInput = "" And VarInput = "" And LottoInput = "") Then Return _Codice

        'Se specificato il Lotto ricavo dati sul Magazzino, sull'Articolo, sulla Variante e sul Lotto
        Dim p1 As Integer = InStr(MagazInputOrIDLotto, "/")
        ' InStr returns 0 when the separator is missing, and each later search starts one position
        ' past the previous hit.
        Dim p2 As Integer = InStr(p1 + 1, MagazInputOrIDLotto, "/")
        Dim p3 As Integer = InStr(p2 + 1, MagazInputOrIDLotto, "/")
        ' When p3 is 0 the arguments are taken as separate fields. An empty warehouse falls back
        ' to Gea.GetGBL_MAGAZ(), and an empty lot becomes "AS" followed by ConvD_GGMMAA(Now), so
        ' the lot part is never empty on this branch.
        If p3 = 0 Then  'Non contiene tutti i separatori allora sono i vari campi: Magazzino, Articolo, Variante e Lotto
            If MagazInputOrIDLotto = "" Then MagazInputOrIDLotto = Gea.GetGBL_MAGAZ()
            If LottoInput = "" Then LottoInput = "AS" & ConvD_GGMMAA(Now)
            _Magaz = MagazInputOrIDLotto
            _CodArt = CodArtInput
            _Var = VarInput
            _Lotto = LottoInput
        Else
            _Magaz = Mid(MagazInputOrIDLotto, 1, p1 - 1)
            _CodArt = Mid(MagazInputOrIDLotto, p1 + 1, p2 - p1 - 1)
            _Var = Mid(MagazInputOrIDLotto, p2 + 1, p3 - p2 - 1)
            _Lotto = Mid(MagazInputOrIDLotto, p3 + 1)
        End If

        ' The key is rebuilt from the parts on both branches, so from here on _Codice matches the
        ' four fields exactly.
        _Codice = _Magaz & "/" & _CodArt & "/" & _Var & "/" & _Lotto
        Return _Codice
    End Function

    'Costruttore 1
    <CLSCompliant(False)> _
    Public Sub New(Optional MagazInputOrIDLotto As String = "", Optional CodArtInput As String = "", Optional VarInput As String = "", Optional LottoInput As String = "", Optional LoadDetails As Boolean = False, Optional NOTUSED_1 As Object = Nothing, Optional iDistintaBase_Righe_LV As UCWPF_SuperListView = Nothing)
        'Imposta le proprieta di default
        SetPropertiesDefault()

        'Carica Codice Articolo
        GetIDLotto(MagazInputOrIDLotto, CodArtInput, VarInput, LottoInput)

        'Setta Tabella di riferimento
        Table = "MA_LOTTI_VENDITA_T"
        'Setta la descrizione dell'oggetto chiamante 
        DescrizioneOggettoDBClass = "Lotto Produzione Codice " & _Codice
        ' Table and DescrizioneOggettoDBClass are set before this read, so ReadTable works against
        ' MA_LOTTI_VENDITA_T with the key GetIDLotto just resolved.
        If _Codice <> "" Then
            'Carica il record della tabella
            ReadTable()
            ' A lot not yet saved gets its defaults from ReadTable: warehouse, article, variant and
            ' lot come back from its key.
            If Not Exist Then GetIDLotto(_Codice)
        End If
        ' Component rows are read from MA_LOTTI_VENDITA_D here only when LoadDetails is True.
        ' Otherwise DistintaBases is not filled by the constructor.
        If LoadDetails Then
            LoadDistintaBase()
        End If

        '************************************************
        'Per uso WPF
        '************************************************
        DistintaBase_Righe_LV = iDistintaBase_Righe_LV
        ' The list is assigned last, so the key is already known. RefreshListView_Righe(False,
        ' False) re-reads the detail rows with the restricted column set before binding them, even
        ' when LoadDetails already loaded them.
        If DistintaBase_Righe_LV IsNot Nothing Then RefreshListView_Righe(False, False)
    End Sub

    ''' <summary>
    ''' WPF list bound to the component rows. While it is Nothing, RefreshListView_Righe does
    ''' nothing at all.
    ''' </summary>
    Dim DistintaBase_Righe_LV As Object = Nothing
    ''' <summary>
    ''' Columns shown in the list. Nothing means every column of the loaded rows is shown.
    ''' </summary>
    Public DistintaBase_Righe_LV_SoloCampi() As String = Nothing
    ''' <summary>
    ''' Rebinds the component list. With ReloadDataSetOnly False it first re-reads the rows of the
    ''' current lot from the database. With True it skips that read and passes the flag on to
    ''' LoadWPFListView_Details. TuttiICampi chooses between all columns and the fixed subset.
    ''' </summary>
    Public Sub RefreshListView_Righe(Optional ReloadDataSetOnly As Boolean = True, Optional TuttiICampi As Boolean = False)

        Dim EleCampi As String = "*"

        'Per uso WPF
        If DistintaBase_Righe_LV IsNot Nothing Then
            If TuttiICampi Then
                DistintaBase_Righe_LV_SoloCampi = Nothing
            Else
                'Solo alcuni campi
                Dim _soloCampi() As String = {"MA_CODCOMPONENTE", "MA_DESCRI", "MA_QTA", "MA_QTA_TC", "MA_FORN", "AN_RAGSOC", "MA_DOC_FORN", "MA_DATADOC_FORN", "MA_LOTTO_FORN"}
                ' The restricted select takes every detail column plus the joined article
                ' description and supplier name. This covers the names in _soloCampi, because
                ' MA_DESCRI and AN_RAGSOC come from the MA_ANAG and AN_ANAG joins in
                ' ComponiFromJoinDistintaBase.
                EleCampi = "MA_LOTTI_VENDITA_D.*, MA_DESCRI, AN_RAGSOC"
                DistintaBase_Righe_LV_SoloCampi = _soloCampi
            End If

            If ReloadDataSetOnly = False Then
                ' IgnoreLinkTableDetails is cleared before the reload because the select names
                ' columns from the linked MA_ANAG and AN_ANAG tables.
                IgnoreLinkTableDetails = False
                ' Empty key arguments make GetIDLotto return the current key, so this reloads the
                ' rows of the same lot.
                LoadDistintaBase("", "", "", "", EleCampi)
            End If
            ' DistintaBase_Current is passed along with the collection and the column subset, so
            ' the list shows what LoadDistintaBase just read.
            LoadWPFListView_Details(DistintaBase_Righe_LV, DistintaBases, DistintaBase_Current, DistintaBase_Righe_LV_SoloCampi, ReloadDataSetOnly, "", False)
        End If
    End Sub

    ''' <summary>
    ''' The only primary key is MA_IDLOTTO, which holds the combined warehouse/article/variant/lot
    ''' string with a declared width of 60.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        'Chiave
        TrattaCampi(TIPO, ListPrimaryKeys, "MA_IDLOTTO", _Codice, "", 60, "Codice", "", "", False, False, "")
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        ' When only key fields are handled, the warehouse, article, variant and lot columns are
        ' skipped. They are the parts of MA_IDLOTTO, and GetIDLotto fills them from the key.
        If TIPO <> TipoTrattaCampi.LeggiCampiPK Then
            TrattaCampi(TIPO, ListFields, "MA_MAGAZ", _Magaz, Gea.GetGBL_MAGAZ(), 5, "Cod.Magazzino" & vbCrLf & "Magazzino di Provenienza della merce da consegnare" & vbCrLf & "Solitamente corrisponde al magazzino principale", "", "", False, False, "")
            ' AN_RAGSOC and MA_DESCRI name a link table (AN_ANAG, MA_ANAG) and pass True where the
            ' stored columns pass False. Their values come from the joins built in
            ' ComponiFromJoin.
            TrattaCampi(TIPO, ListFields, "AN_RAGSOC", _Magaz_Desc, "", 30, "Magazzino" & vbCrLf & "Magazzino di Provenienza della merce da consegnare" & vbCrLf & "Solitamente corrisponde al magazzino principale", "AN_ANAG", "", True, False, "")

            TrattaCampi(TIPO, ListFields, "MA_COD", _CodArt, "", 18, "Cod.Prodotto" & vbCrLf & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", "", "", False, False, "")
            TrattaCampi(TIPO, ListFields, "MA_DESCRI", _CodArt_Desc, "", 30, "Prodotto" & vbCrLf & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", "MA_ANAG", "", True, False, "")

            TrattaCampi(TIPO, ListFields, "MA_VAR", _Var, "", 4, "Variante" & vbCrLf & "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se non presente si intende il prodotto finito", "", "", False, False, "")
            TrattaCampi(TIPO, ListFields, "MA_LOTTO", _Lotto, "", 30, "Lotto" & vbCrLf & "Numero del Lotto di Produzione", "", "", False, False, "")
        End If

        ' Default for the stock depletion date is today plus four years, so a record created on
        ' day D gets the same day four years later. It becomes tomorrow when the upper-cased
        ' COMPANY_NAME contains a specific string.
        Dim Data_Esaurimento_Scorte As Date = Now.Date
        Data_Esaurimento_Scorte = Data_Esaurimento_Scorte.AddYears(4)
        If InStr(UCase(COMPANY_NAME), "RENRITIA") > 0 Then
            Data_Esaurimento_Scorte = Now.Date.AddDays(1)
        End If

        ' The finished quantity is stored in two columns: the number Qta and its text companion
        ' Qta_TC. The number defaults to Gea.GBL_DEFAULTQTA and is formatted with the global
        ' single format.
        TrattaCampi(TIPO, ListFields, "MA_QTA", QtaProd.Qta, Gea.GBL_DEFAULTQTA, 9, "Quantità Prodotto Finito" & vbCrLf & "Quantità della compravendita e/o del carico/scarico" & vbCrLf & "Indicare sia il valore che l'Unità di Misura (ove richiesta)", "", "", False, False, GetGBL_FORMAT_SINGLE_S())
        TrattaCampi(TIPO, ListFields, "MA_QTA_TC", QtaProd.Qta_TC, "", 32000, "?", "", "", False, False, "")
        ' MA_MAGAZ_PROD defaults to the same global warehouse as MA_MAGAZ but is a separate
        ' column, independent of the warehouse part of the key.
        TrattaCampi(TIPO, ListFields, "MA_MAGAZ_PROD", MagazProd, Gea.GetGBL_MAGAZ(), 5, "Cod.Magazzino di Lavorazione" & vbCrLf &
                    "Magazzino in cui è stata creato il prodotto finito" & vbCrLf &
                    "Corrisponde sempre al Magazzino di Produzione a meno che nelle Impostazioni sia stato definito che i Lotti sono sempre associati al Magazzino Principale" & vbCrLf &
                    "In questo caso potrebbe contenere il sito in cui è stata eseguita la produzione, ad esempio il magazzino del terzista", "", "", False, False, "")
        ' MA_RIFMOVMAG defaults to 0, and Salva treats any value not above 0 as no linked
        ' movement.
        TrattaCampi(TIPO, ListFields, "MA_RIFMOVMAG", RifMovMag, 0, 32000, "", "", "", False, False, "")

        ' DataProd defaults to today and is also the processing date GeneraDistintaBaseLotti falls
        ' back to.
        TrattaCampi(TIPO, ListFields, "MA_DATAPROD", DataProd, Now.Date, 10, "Data Produzione" & vbCrLf & "Data in cui è stato realizzato il lotto", "", "", False, False, "")


        TrattaCampi(TIPO, ListFields, "MA_DATA_ESAUR_SCORTE", DataEsaurimentoScorte, Data_Esaurimento_Scorte, 10, "Data Esaurimento Scorte" & vbCrLf & "Data in cui sono state esaurite o alienate le scorte.", "", "", False, False, "")

        TrattaCampi(TIPO, ListFields, "MA_NOTE", Note, "", 32000, "Note" & vbCrLf & "Note relative alla produzione", "", "", False, False, "")
    End Sub


    ''' <summary>
    ''' Makes no class-level checks. It resets the validation state and the object description, and
    ''' with nothing here setting ValidateOnError it returns 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        'Validazione prima dell'inserimento nella tabella
        ValidateOnError = False : ValidateError = ""
        'Setta la descrizione dell'oggetto chiamante 
        DescrizioneOggettoDBClass = "Anagrafica Prodotto Codice " & _Codice

        Return If(ValidateOnError, ErrInt.NoValidate, 0)
    End Function

    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' A record without a key, or one still carrying the *INS* marker, is refused with
        ' DbCommandFailed. Otherwise the last-change time is set to now.
        If _Codice = "" Or _Codice = "*INS*" Then
            Return ErrInt.DbCommandFailed
        Else
            DataUltMod = Now
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Builds the FROM clause for the master read. It joins AN_ANAG on the warehouse code and
    ''' MA_ANAG on the article code, so the description fields declared with those link tables can
    ''' be filled.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        '****************
        'MASTER DATASET
        '****************
        Dim levaTabella As String = Table

        '****************************
        'Link Tabella AN_ANAG (Magazzino)
        levaTabella = ComponiFromJoin_TestLinkTable_Master(levaTabella, "AN_ANAG", Table & ".MA_MAGAZ = AN_ANAG.AN_COD")

        '****************************
        'Link Tabella MA_ANAG (Articolo)
        levaTabella = ComponiFromJoin_TestLinkTable_Master(levaTabella, "MA_ANAG", Table & ".MA_COD = MA_ANAG.MA_COD")

        Return "FROM " & levaTabella
    End Function


    Protected Overrides Function SalvaTutto() As Integer
        ' The DBClass-wide save path passes NoVerify True and leaves SaveDetails False, so only
        ' the master record is handled through it.
        Return Salva(True)
    End Function

    ''' <summary>
    ''' Saves the master record. When SaveDetails is True it also writes the component rows and puts
    ''' their lots on the linked warehouse movement. The key arguments go through GetIDLotto first,
    ''' so passing them switches the record to that key before anything is written.
    ''' </summary>
    Public Function Salva(Optional NoVerify As Boolean = True, Optional DBM As DBMaster = Nothing, Optional LabelValidate As Object = Nothing, Optional MagazInputOrIDLotto As String = "", Optional CodArtInput As String = "", Optional VarInput As String = "", Optional LottoInput As String = "", Optional SaveDetails As Boolean = False) As Integer
        'Carica Codice Articolo
        GetIDLotto(MagazInputOrIDLotto, CodArtInput, VarInput, LottoInput)

        Try
            ' Both dates lose their time part before saving. If a conversion throws, the exception
            ' is ignored and the dates keep their previous values.
            DataProd = Conv(DataProd, VariantType.Date, "" & "").Date
            DataEsaurimentoScorte = Conv(DataEsaurimentoScorte, VariantType.Date, "" & "").Date
        Catch ex As Exception
        End Try

        ' The detail and movement work runs between Salva_Start and Salva_Stop. Detail errors are
        ' merged into DBCLASS_ULTERR with SommaErrore before Salva_Stop receives them.
        Salva_Start(NoVerify, DBM, LabelValidate)

        If SaveDetails Then
            ' Detail rows are written under the four key parts just resolved, which are the same
            ' ones the master uses.
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveDistintaBase(_Magaz, _CodArt, _Var, _Lotto))

            'Gestione agganciamento lotti al movimento usato per la produzione
            If RifMovMag > 0 Then
                ' The movement whose reference is held in RifMovMag is loaded. When it does not
                ' exist, no movement row is touched.
                Dim MM As New MovimentoMagazzino(RifMovMag, True, Nothing, Nothing, Nothing, Nothing)
                If MM.Exist Then
                    Try
                        'Memorizzo in una collection le coppie (CodArt, CodLotto) che verranno usate nel movimento di magazzino 
                        Dim CollLottiComponentiXRigaArt As New Collection
                        ClearCollection(CollLottiComponentiXRigaArt)
                        ' The map is keyed by article code with the lot as value. The finished
                        ' product goes in first, so a component with the same code cannot replace
                        ' its lot. VB Collection keys compare without case, and Add on an existing
                        ' key throws, which is why Contains is tested before each later insert.
                        CollLottiComponentiXRigaArt.Add(_Lotto, _CodArt)    'Il Prodotto finito viene usato come articolo di riferimento 
                        For Each D As Maga_DistBaseLotti In DistintaBases
                            Dim CodComponente As String = Conv(D.CodFiglio, VariantType.String, "")
                            Dim LottoForn As String = Conv(D.Lotto_Forn, VariantType.String, "")
                            If Conv(CodComponente, VariantType.String, "") <> "" And Conv(LottoForn, VariantType.String, "") <> "" Then
                                ' Only the first detail row with a lot is kept for each component.
                                ' For component C5 with rows on lots A1 and then A2, every
                                ' movement row for C5 gets A1.
                                If CollLottiComponentiXRigaArt.Contains(CodComponente) = False Then
                                    CollLottiComponentiXRigaArt.Add(LottoForn, CodComponente)
                                End If
                            End If
                        Next
                        'Verifico e Salvo i lotti
                        Dim Ok As Boolean = True
                        Dim NewMovMagDETAILS As New Collection
                        ClearCollection(NewMovMagDETAILS)
                        ' Every movement row is rewritten and re-collected in order. A row whose
                        ' article is in the map takes that lot, and any other row gets an empty
                        ' lot, replacing whatever it had.
                        For Each RIGA As MovimentiMagazzino_Riga In MM.MovimentiMagazzino_Righe
                            Dim ArtRiga As String = Conv(RIGA.Art, VariantType.String, "")
                            Dim Lotto As String = ""
                            If CollLottiComponentiXRigaArt.Contains(ArtRiga) Then 'Controllo con il cod articolo
                                Lotto = CollLottiComponentiXRigaArt.Item(ArtRiga)
                            End If
                            RIGA.Lotto = Lotto
                            NewMovMagDETAILS.Add(RIGA)
                        Next
                        'Aggiorno i dettagli
                        MM.MovimentiMagazzino_Righe = NewMovMagDETAILS
                        ' The movement is saved with the rebuilt row collection. An exception from
                        ' this block is caught and is not added to DBCLASS_ULTERR.
                        MM.Salva(True, Nothing, Nothing, 0, True)
                    Catch ex As Exception
                        Dim Msg As String = ""
                    End Try

                End If
            End If
        End If

        ' Salva_Stop receives the accumulated error, and what it returns is the method's result.
        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)


        Return DBCLASS_ULTERR

    End Function

    ''' <summary>
    ''' Deletes the lot. Elimina_Start runs before the key is resolved. When DeleteDetails is True
    ''' (the default), the component rows are then removed by MA_IDLOTTO, and the combined error
    ''' goes to Elimina_Stop, whose result is returned.
    ''' </summary>
    Public Function Elimina(Optional MagazInputOrIDLotto As String = "", Optional CodArtInput As String = "", Optional VarInput As String = "", Optional LottoInput As String = "", Optional NOT_USED As Object = Nothing, Optional DeleteDetails As Boolean = True, Optional LabelValidate As Object = Nothing) As Integer
        Elimina_Start(LabelValidate)

        'Carica Codice Lotto
        GetIDLotto(MagazInputOrIDLotto, CodArtInput, VarInput, LottoInput)

        If DeleteDetails Then
            'Elimina i Dettagli
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteDistintaBase(_Magaz, _CodArt, _Var, _Lotto))
        End If

        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function


    '*******************************************************************
    'GESTIONE FINE PROCEDURE DBCLASS

    Private _Codice As String = ""
    ''' <summary>
    ''' The four key parts. GetIDLotto writes them together with _Codice, and the detail queries,
    ''' movement relinking and traceability methods read them.
    ''' </summary>
    Private _Magaz As String
    ''' <summary>
    ''' Descriptions filled only through the AN_RAGSOC and MA_DESCRI link columns, never from the
    ''' key.
    ''' </summary>
    Private _Magaz_Desc As String
    Private _CodArt As String
    Private _CodArt_Desc As String
    Private _Var As String
    Private _Lotto As String
    '************************************************************************************

    Public ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property

    ''' <summary>
    ''' Stored as MA_RIFMOVMAG; Salva reloads the movement by this number to rewrite its lots.
    ''' </summary>
    Public RifMovMag As Long                                'Memorizza il Riferimento al MovimentoMagazzino che ha creato il Lotto Produzione

    ''' <summary>
    ''' Finished quantity. GeneraDistintaBaseLotti overwrites it with the quantity it multiplies
    ''' each bill-of-materials row by.
    ''' </summary>
    Public QtaProd As GEA_Quantita
    Public MagazProd As String
    ''' <summary>
    ''' Also serves as the processing date when GeneraDistintaBaseLotti is called without one.
    ''' </summary>
    Public DataProd As Date
    Public DataEsaurimentoScorte As Date

    Public Note As String
    '************************************************************************************
    '************************************************************************************
    'DETTAGLI
    Public DistintaBases As New Collection
    Public DistintaBase_Current As Maga_DistBaseLotti                 'Riga attuale dei dettagli

    ''' <summary>
    ''' Maps one detail object to the MA_LOTTI_VENDITA_D columns. When no ValueType is given, a
    ''' missing object is created for the current detail table, and the object's runtime type name
    ''' then picks the branch. Any other type falls through to the base table handling.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ValueType As String = "")

        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    ' Any other table name is reported as a developer error and CurrentObject
                    ' stays Nothing. ValueType then stays empty and the Case Else branch runs.
                    Case Table_Details_DistintaBase : CurrentObject = New Maga_DistBaseLotti
                    Case Else : ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" & Conv(CurrentTableDatails, VariantType.String, "") & ")", Nothing)
                End Select
            End If
            If CurrentObject IsNot Nothing Then ValueType = CurrentObject.GetType.ToString
        End If

        Select Case ValueType

            ' The type name is matched under either of two root namespaces, so the same class
            ' compiled into either project takes this branch.
            Case "LormeTo.Maga_DistBaseLotti", "QuaroBex.Maga_DistBaseLotti"
                Dim OBJ As Maga_DistBaseLotti = DirectCast(CurrentObject, Maga_DistBaseLotti)

                ' CurrentTableDatails is set to the detail table here, so callers that pass an
                ' object or a type name directly still address MA_LOTTI_VENDITA_D.
                CurrentTableDatails = Table_Details_DistintaBase
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_CODCOMPONENTE", OBJ.CodFiglio, "", 18, "Cod.Componente" & vbCrLf & "Componente utilizzato per la produzione", "", "", False, False, False, "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_DESCRI", OBJ.CodFiglio_Desc, "", 15, "Componente", "MA_ANAG", "", True, False, False, "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_QTA", OBJ.Qta.Qta, 0, 9, "Quantità" & vbCrLf & "Quantità di componenti utilizzata espressa nell'unità di misura principale", "", "", False, False, False, "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_QTA_TC", OBJ.Qta.Qta_TC, "", 32000, "", "", "", False, False, False, "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_FORN", OBJ.Forn, "", 5, "Cod. Forn." & vbCrLf & "Fornitore che ha fornito il componente usato", "", "", False, False, False, "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "AN_RAGSOC", OBJ.Forn_Desc, "", 12, "Fornitore", "AN_ANAG", "", True, False, False, "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_DOC_FORN", OBJ.Doc_Forn, "", 20, "Num. Doc. Fornitore" & vbCrLf & "Numero di documento con cui è avvenuta la consegna", "", "", False, False, False, "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_DATADOC_FORN", OBJ.DataDoc_Forn, Now.Date, 10, "Data Doc. Forn." & vbCrLf & "Data del documento in cui è avvenuta la consegna", "", "", False, False, False, "")

                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_LOTTO_FORN", OBJ.Lotto_Forn, "", 30, "Lotto Acquisto/Produzione" & vbCrLf & "Numero del lotto di acquisto. " & vbCrLf &
                            "Se il componente ha Distinta Base identifica il lotto di produzione.", "", "", False, False, False, "")

                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_NOTE", OBJ.Note, "", 32000, "Note" & vbCrLf & "Note sul lotto di acquisto o sullo stato del componente", "", "", False, False, False, "")

                ' The object, possibly filled by the field mapping, is handed back through the
                ' ByRef parameter.
                CurrentObject = OBJ
            Case Else

                TrattaDettagliListaCampi_TabellaBase(TIPO)

        End Select

    End Sub

    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As DataSet)
        ' The exported master and detail tables are related on MA_IDLOTTO on both sides.
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_DistintaBase, "MA_IDLOTTO", "MA_IDLOTTO")
    End Sub

    Protected Overrides Function Salva_ValidaClasseDettagli(Tabella As String, Riga As Integer, CurrentObject As Object) As Integer
        '*******************************************
        'Validazione dei dati prima della scrittura
        'Lo scopo della validazione è di sistemare i dati in modo automatico (es. mettendo valori di default in campi obbligatori)
        'Quindi la routine restituirà solamente degli Errori Bloccanti
        '*******************************************
        ValidateOnError = False : ValidateError = ""
        CurrentTableDatails = Tabella
        Select Case CurrentTableDatails
            Case Table_Details_DistintaBase
                Dim OBJ As New Maga_DistBaseLotti
                OBJ = CType(CurrentObject, Maga_DistBaseLotti)
                ' When no object is passed, a positive Riga takes the row from DistintaBases,
                ' whose index starts at 1.
                If CurrentObject Is Nothing And Riga > 0 Then
                    OBJ = DirectCast(DistintaBases.Item(Riga), Maga_DistBaseLotti)
                End If
                ' A blank component code is the only error raised here. Every other column is
                ' written as it stands.
                If OBJ.CodFiglio = "" Then ErroreValidazione("Componente obbligatoria", "")


        End Select

        Return If(ValidateOnError, ErrInt.NoValidate, 0)
    End Function

#Region "Distinta Base"
    ''' <summary>
    ''' Reads the component rows of the current lot into DistintaBases and DistintaBase_Current. For
    ''' key "M1/ART01/V1/L23" the query filters MA_LOTTI_VENDITA_D.MA_IDLOTTO on that key as
    ''' converted by ConvertSQL and orders by MA_PROGR, so rows come back in their saved sequence.
    ''' </summary>
    Public Sub LoadDistintaBase(Optional MagazInputOrIDLotto As String = "", Optional CodArtInput As String = "", Optional VarInput As String = "", Optional LottoInput As String = "", Optional EleCampi As String = "*")
        'Carica Codice Lotto
        GetIDLotto(MagazInputOrIDLotto, CodArtInput, VarInput, LottoInput)

        Dim Sql As String = ""
        ' ComponiFromJoinDistintaBase(True) joins the master table, so EleCampi may also name
        ' master columns.
        Sql &= "SELECT " & EleCampi & " " & _
                ComponiFromJoinDistintaBase(True) & " " & _
                WhereDistintaBase() & " ORDER BY MA_PROGR"

        ReadTableDetails(Sql, DistintaBases, DistintaBase_Current, Table_Details_DistintaBase)
    End Sub

    '*******************************************************************
    'GESTIONE FINE PROCEDURE DBCLASS
    Private Function WhereDistintaBase() As String
        ' Uses the Codice property, so GetIDLotto must have run before any caller builds this
        ' clause. Every load, save and delete of detail rows filters on this single condition.
        Return " WHERE " & Table_Details_DistintaBase & ".MA_IDLOTTO = " & ConvertSQL(Codice, "System.String", False)
    End Function

    ''' <summary>
    ''' Deletes every detail row whose MA_IDLOTTO equals the resolved key. DeleteRecordsDetails
    ''' receives the message used if the rows are not removed.
    ''' </summary>
    Public Function DeleteDistintaBase(Optional MagazInputOrIDLotto As String = "", Optional CodArtInput As String = "", Optional VarInput As String = "", Optional LottoInput As String = "") As Integer
        'Carica Codice 
        GetIDLotto(MagazInputOrIDLotto, CodArtInput, VarInput, LottoInput)

        Dim wWhare As String = WhereDistintaBase()

        Return DeleteRecordsDetails(Table_Details_DistintaBase, wWhare, "Dettagli non eliminati")

    End Function

    ''' <summary>
    ''' Writes DistintaBases to MA_LOTTI_VENDITA_D for the resolved key, passing the same WHERE
    ''' clause the load uses.
    ''' </summary>
    Public Function SaveDistintaBase(Optional MagazInputOrIDLotto As String = "", Optional CodArtInput As String = "", Optional VarInput As String = "", Optional LottoInput As String = "") As Integer

        GetIDLotto(MagazInputOrIDLotto, CodArtInput, VarInput, LottoInput)

        Dim wTabella As String = Table_Details_DistintaBase
        Dim wWhere As String = WhereDistintaBase()

        ' collLF lists the columns filled on every written row: MA_IDLOTTO from the key, and
        ' MA_PROGR with the *PROGR* marker that WriteRecordsDetails receives for the counter
        ' column. LF is reused for both entries.
        Dim collLF As New Collection : Dim LF As Cls_ListFields
        'Ricreo i campi chiave del Master
        LF.FieldName = "MA_IDLOTTO" : LF.FieldObject = Codice : collLF.Add(LF)
        'Campo contatore
        LF.FieldName = "MA_PROGR" : LF.FieldObject = "*PROGR*" : collLF.Add(LF)

        Return WriteRecordsDetails(DistintaBases, DistintaBase_Current, collLF, wTabella, wWhere, Nothing)
    End Function

    ''' <summary>
    ''' With IsDetails False the clause starts from MA_LOTTI_VENDITA_D alone, and with True the
    ''' master table is joined on MA_IDLOTTO. Both forms then test the MA_ANAG link on the component
    ''' code and the AN_ANAG link on the supplier code.
    ''' </summary>
    Public Function ComponiFromJoinDistintaBase(Optional IsDetails As Boolean = False) As String
        Dim levaTabella As String = Table_Details_DistintaBase
        If IsDetails Then
            'Join Master con Dettaglio
            levaTabella = DBCreaJoin(levaTabella, Table, Table_Details_DistintaBase & ".MA_IDLOTTO = " & Table & ".MA_IDLOTTO")
        End If

        'Test Linked table
        levaTabella = ComponiFromJoin_TestLinkTable_Details(Table_Details_DistintaBase, levaTabella, "MA_ANAG", Table_Details_DistintaBase & ".MA_CODCOMPONENTE = MA_ANAG.MA_COD", False)
        levaTabella = ComponiFromJoin_TestLinkTable_Details(Table_Details_DistintaBase, levaTabella, "AN_ANAG", Table_Details_DistintaBase & ".MA_FORN = AN_ANAG.AN_COD", False)
        Return "FROM " & levaTabella
    End Function

    ''' <summary>
    ''' Builds component rows for producing wQta_Prod of the current article and charges each
    ''' component's quantity to purchase lots returned by GetCurrentLottoAcquisto. Rows are appended
    ''' to DistintaBases, which is not cleared first. Each lot that is charged has its used quantity
    ''' raised and is saved right away, independently of this lot's own Salva.
    ''' </summary>
    Public Sub GeneraDistintaBaseLotti(ByVal wQta_Prod As GEA_Quantita, Optional ByVal DataLav As Date = #1/1/1900#)

        QtaProd = wQta_Prod

        ' #1/1/1900# marks that no date was given and is replaced by DataProd. The time part is
        ' then dropped.
        If DataLav = #1/1/1900# Then DataLav = DataProd
        DataLav = Conv(DataLav, VariantType.Date, "").date

        ' The article's bill of materials supplies one Maga_DistintaBase row per component, and
        ' each of them becomes one or more new rows here.
        Dim Mag As New Maga(_CodArt, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        For Each rigaMaga_DistintaBase As Maga_DistintaBase In Mag.DistintaBases
            Dim newDistBaseLotti As New Maga_DistBaseLotti
            Dim GiaAggiunto As Boolean = False
            newDistBaseLotti.SetDefault()

            newDistBaseLotti.CodFiglio = rigaMaga_DistintaBase.CodFiglio

            ' The component need is the per-unit quantity times the produced quantity, so 0.25 per
            ' unit and 40 produced gives 10. Qta_TC comes from GEAQTA_Moltiplica on the same
            ' operands.
            newDistBaseLotti.Qta.Qta = rigaMaga_DistintaBase.Qta * QtaProd.Qta
            newDistBaseLotti.Qta.Qta_TC = Gea.GEAQTA_Moltiplica(QtaProd, rigaMaga_DistintaBase.Qta).Qta_TC

            Dim LottoAcq As New LottiAcquisto(Nothing, Nothing)
            ' When no current purchase lot exists for the component, the row keeps its default
            ' supplier data and the full quantity, and it is added at the end.
            LottoAcq = LottoAcq.GetCurrentLottoAcquisto(rigaMaga_DistintaBase.CodFiglio, "", DataLav, _Magaz)
            If LottoAcq IsNot Nothing Then
                newDistBaseLotti.Forn = LottoAcq.Forn
                newDistBaseLotti.Doc_Forn = LottoAcq.RifDoc
                newDistBaseLotti.DataDoc_Forn = Conv(LottoAcq.DataDoc, VariantType.Date, "")
                ' A document date before 2010 is treated as unset. When RifDoc is longer than 10
                ' characters, the date is replaced by one parsed from RifDoc's last 10 characters.
                If newDistBaseLotti.DataDoc_Forn.Date < #1/1/2010# Then
                    If Len(LottoAcq.RifDoc) > 10 Then newDistBaseLotti.DataDoc_Forn = Conv(Right(LottoAcq.RifDoc, 10), VariantType.Date, "")
                End If
                newDistBaseLotti.Lotto_Forn = LottoAcq.Lotto
                'Aggiorno le quantità utilizzate del LottoCarico
                Dim Continua As Boolean = True
                ' When GetGBL_TAGLIECOLORI is False, the need is split across successive lots.
                ' When it is True, the whole quantity is charged to the first lot, whatever is
                ' left there.
                If Gea.GetGBL_TAGLIECOLORI() = False Then
                    Dim QtaSolCaric As Single = newDistBaseLotti.Qta.Qta
                    Dim KeyPK = LottoAcq.GetPK
                    Do
                        'Faccio un controllo preventivo di sicurezza
                        Dim QtaLotto As Single = Conv(LottoAcq.Qta.Qta, VariantType.Single, "") : Dim QtaLottoUsata As Single = Conv(LottoAcq.QtaUsata.Qta, VariantType.Single, "")
                        ' A lot whose quantity and used quantity are both zero is recomputed from
                        ' supplier invoices and its own usage before the residual is taken.
                        If QtaLotto = 0 And QtaLottoUsata = 0 Then
                            'Se non ci sono i dati allora ricalcolo riprendendo le quantità che sono state movimentate nelle fatture
                            LottoAcq.Qta = LottoAcq.GetQta_FromFattForn()
                            LottoAcq.QtaUsata = LottoAcq.CalcolaQtaUsata(Nothing)
                            QtaLotto = LottoAcq.Qta.Qta : QtaLottoUsata = LottoAcq.QtaUsata.Qta
                        End If

                        ' The residual is the lot quantity minus what is already used, floored at
                        ' 0.
                        Dim QtaRES As Single = QtaLotto - QtaLottoUsata
                        If QtaRES < 0 Then QtaRES = 0
                        ' When the lot holds strictly more than the remaining need, the need is
                        ' added to its used quantity, the lot is saved and the loop ends. The row
                        ' is then added after the loop with that quantity: need 6 against residual
                        ' 8 raises the used quantity by 6 and gives a row of 6.
                        If QtaRES > QtaSolCaric Then
                            LottoAcq.QtaUsata = LottoAcq.CalcolaQtaUsata(Nothing)
                            LottoAcq.QtaUsata = Gea.GEAQTA_Somma(LottoAcq.QtaUsata, newDistBaseLotti.Qta)
                            LottoAcq.Salva(True, Nothing, Nothing)
                            Exit Do
                        Else
                            ' Otherwise the lot is used up. The row gets the whole residual and is
                            ' added to DistintaBases now, the lot's used quantity grows by that
                            ' residual, its DataFine is set to the processing date, and the need
                            ' drops by the residual. For example, need 10 against residual 4
                            ' leaves a need of 6. A residual equal to the need also lands here.
                            newDistBaseLotti.Qta.Qta = QtaRES
                            newDistBaseLotti.Qta.Qta_TC = Conv(QtaRES, VariantType.String, "")
                            DistintaBases.Add(newDistBaseLotti)

                            LottoAcq.QtaUsata = LottoAcq.CalcolaQtaUsata(Nothing)
                            LottoAcq.QtaUsata = Gea.GEAQTA_Somma(LottoAcq.QtaUsata, newDistBaseLotti.Qta)
                            LottoAcq.DataFine = Conv(DataLav, VariantType.Date, "")

                            LottoAcq.Salva(True, Nothing, Nothing)
                            QtaSolCaric -= QtaRES
                        End If

                        ' A need brought to exactly 0 means the row is already in DistintaBases,
                        ' and GiaAggiunto stops the add after the loop.
                        If QtaSolCaric = 0 Then
                            GiaAggiunto = True
                            Exit Do
                        Else
                            'C'è ancora qta da prendere allora cerco un nuovo Lotto
                            newDistBaseLotti.Qta.Qta = QtaSolCaric
                            newDistBaseLotti.Qta.Qta_TC = Conv(QtaSolCaric, VariantType.String, "")
                            LottoAcq = New LottiAcquisto(Nothing, Nothing)
                            LottoAcq = LottoAcq.GetCurrentLottoAcquisto(rigaMaga_DistintaBase.CodFiglio, "", DataLav, _Magaz)
                            If LottoAcq Is Nothing Then
                                newDistBaseLotti.Forn = ""
                                newDistBaseLotti.Doc_Forn = ""
                                newDistBaseLotti.DataDoc_Forn = #1/1/2000#
                                newDistBaseLotti.Lotto_Forn = ""
                                Exit Do
                            Else
                                newDistBaseLotti.Forn = LottoAcq.Forn
                                newDistBaseLotti.Doc_Forn = LottoAcq.RifDoc
                                ' For lots after the first, the date is taken only from RifDoc
                                ' when it is long enough, without the pre-2010 check applied to
                                ' the first lot.
                                If Len(LottoAcq.RifDoc) > 10 Then newDistBaseLotti.DataDoc_Forn = Conv(Right(LottoAcq.RifDoc, 10), VariantType.Date, "")
                                newDistBaseLotti.Lotto_Forn = LottoAcq.Lotto
                                KeyPK = LottoAcq.GetPK
                            End If
                        End If
                    Loop
                Else

                    ' Charges the whole component quantity to this single lot and saves it,
                    ' whatever residual the lot has.
                    LottoAcq.QtaUsata = LottoAcq.CalcolaQtaUsata(Nothing)
                    LottoAcq.QtaUsata = Gea.GEAQTA_Somma(LottoAcq.QtaUsata, newDistBaseLotti.Qta)
                    LottoAcq.Salva(True, Nothing, Nothing)

                End If
            End If
            ' Adds once, here, any row not already added inside the splitting loop.
            If Not GiaAggiunto Then DistintaBases.Add(newDistBaseLotti)
        Next
    End Sub

#End Region
    '************************************************************************************


#Region "Tracciabilita Vendita"
    'Passaggio parametri Form o UserControl E/O Collection da utilizzare
    <CLSCompliant(False)> _
    Public Sub Tracciabilita_Vendita_WPF(ByVal ListView1 As UCWPF_SuperListView, Optional IncludiDDT As Boolean = True, Optional IncludiFatture As Boolean = True)

        Dim Sql As String = ""
        ' Delivery-note rows are matched on article code and lot only, so the same lot number
        ' under another variant or warehouse is also listed.
        Sql = "" : Sql &= "SELECT TB_CLISPED, TB_RAGSOC, TB_TIPO_ES, TB_NUMERO_ES, TB_TIPOEXT_ES, TB_DATABOL_ES, DB_QTA"
        Sql &= " FROM BO_DETTAGLIO INNER JOIN BO_TESTATA ON BO_DETTAGLIO.DB_NUMERO = BO_TESTATA.TB_NUMERO "
        Sql &= " WHERE DB_ART = " & CSQL(_CodArt)
        Sql &= " AND DB_LOTTO1 = " & CSQL(_Lotto)
        Sql &= " ORDER BY TB_DATABOL_ES "

        ' Sets up the list with five columns. Rows are added to ListView1.table, whose column
        ' names the assignments below use.
        ListView1.SetControl(Nothing, False, False, "", "", Nothing, 24)
        'Carica Colonne
        ListView1.AddColumn("CodCli", 80, "Cod.Cliente", GetType(String), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("DescCli", 160, "Cliente", GetType(String), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("RifDoc", 120, "Rif.Doc.", GetType(String), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("DataDoc", 90, "Data Doc.", GetType(Date), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("QTA", 90, "Quantità", GetType(Single), True, "", Nothing, Nothing, "", True)

        Try
            Dim wMagaz As String = _Magaz
            Dim wCodArt As String = _CodArt
            Dim wCodArt_Desc As String = _CodArt_Desc
            Dim wVar As String = _Var
            Dim wLotto As String = _Lotto
            Dim CodCli As String = "" : Dim DescCli As String = "" : Dim RifDoc As String = "" : Dim DataDoc As Date = #1/1/1900# : Dim Qta As Double = 0
            Dim cont As Integer = 0

            If IncludiDDT Then
                Dim Reader As New DBReader(Nothing, Nothing, Sql, False, Nothing, True)
                Do While Reader.Read
                    ' Each row is converted inside its own Try, so a row that fails is dropped
                    ' without ending the read.
                    Try
                        CodCli = Conv(Reader.FieldValue("TB_CLISPED"), VariantType.String, "")
                        DescCli = Conv(Reader.FieldValue("TB_RAGSOC"), VariantType.String, "")
                        ' The reference is "DDT " followed by TB_TIPO_ES, TB_NUMERO_ES and an
                        ' optional "/" plus TB_TIPOEXT_ES. For example "A", "125" and "B" give
                        ' "DDT A125/B".
                        RifDoc = "DDT "
                        RifDoc += Conv(Reader.FieldValue("TB_TIPO_ES"), VariantType.String, "")
                        RifDoc += Conv(Reader.FieldValue("TB_NUMERO_ES"), VariantType.String, "")
                        If Conv(Reader.FieldValue("TB_TIPOEXT_ES"), VariantType.String, "") <> "" Then RifDoc = RifDoc + "/" + Conv(Reader.FieldValue("TB_TIPOEXT_ES"), VariantType.String, "")
                        DataDoc = Conv(Reader.FieldValue("TB_DATABOL_ES"), VariantType.Date, "")
                        Qta = Conv(Reader.FieldValue("DB_QTA"), VariantType.Single, "")

                        cont += 1
                        Dim newList = New System.Windows.Forms.ListViewItem("", 0)
                        newList.ForeColor = Color.Black : newList.BackColor = Color.White
                        Dim newRow As DataRow = ListView1.table.NewRow
                        newRow.Item("CodCli") = Conv(CodCli, VariantType.String, "")
                        newRow.Item("DescCli") = Conv(DescCli, VariantType.String, "")
                        newRow.Item("RifDoc") = Conv(RifDoc, VariantType.String, "")
                        newRow.Item("DataDoc") = Conv(DataDoc, VariantType.Date, "")
                        newRow.Item("Qta") = Conv(Qta, VariantType.Single, "")
                        ListView1.table.Rows.Add(newRow)
                    Catch ex As Exception
                    End Try

                Loop : Reader.Close() : Reader = Nothing
            End If

            ' Invoices are matched the same way and appended after the delivery notes, each group
            ' in its own date order, with a "Fatt. " prefix on the reference.
            If IncludiFatture Then

                Sql = "" : Sql &= "SELECT TF_CLISPED, TF_RAGSOC, TF_TIPO_ES, TF_NUMERO_ES, TF_TIPOEXT_ES, TF_DATAFAT_ES, DF_QTA"
                Sql &= " FROM FA_DFAT INNER JOIN FA_TFAT ON FA_DFAT.DF_NUMERO = FA_TFAT.TF_NUMERO "
                Sql &= " WHERE DF_ART = " & CSQL(_CodArt)
                Sql &= " AND DF_LOTTO1 = " & CSQL(_Lotto)
                Sql &= " ORDER BY TF_DATAFAT_ES "

                Dim Reader As New DBReader(Nothing, Nothing, Sql, False, Nothing, True)
                Do While Reader.Read
                    Try
                        CodCli = Conv(Reader.FieldValue("TF_CLISPED"), VariantType.String, "")
                        DescCli = Conv(Reader.FieldValue("TF_RAGSOC"), VariantType.String, "")
                        RifDoc = "Fatt. "
                        RifDoc += Conv(Reader.FieldValue("TF_TIPO_ES"), VariantType.String, "")
                        RifDoc += Conv(Reader.FieldValue("TF_NUMERO_ES"), VariantType.String, "")
                        If Conv(Reader.FieldValue("TF_TIPOEXT_ES"), VariantType.String, "") <> "" Then RifDoc = RifDoc + "/" + Conv(Reader.FieldValue("TF_TIPOEXT_ES"), VariantType.String, "")
                        DataDoc = Conv(Reader.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                        Qta = Conv(Reader.FieldValue("DF_QTA"), VariantType.Double, "")

                        cont += 1
                        Dim newList = New System.Windows.Forms.ListViewItem("", 0)
                        newList.ForeColor = Color.Black : newList.BackColor = Color.White
                        Dim newRow As DataRow = ListView1.table.NewRow
                        newRow.Item("CodCli") = Conv(CodCli, VariantType.String, "")
                        newRow.Item("DescCli") = Conv(DescCli, VariantType.String, "")
                        newRow.Item("RifDoc") = Conv(RifDoc, VariantType.String, "")
                        newRow.Item("DataDoc") = Conv(DataDoc, VariantType.Date, "")
                        newRow.Item("Qta") = Conv(Qta, VariantType.Single, "")
                        ListView1.table.Rows.Add(newRow)
                    Catch ex As Exception
                    End Try

                Loop : Reader.Close() : Reader = Nothing
            End If

        Catch ex As Exception
        End Try

        ' A Log entry of type Tempi is created after both reads, including when an outer exception
        ' ended them early.
        Dim t As New Log("Rintracciabilità. Oggetto " & Me.GetType.ToString, Log.LogType.Tempi, "", #1/1/1900#, "")

    End Sub

    ''' <summary>
    ''' Writes one semicolon-separated line for each component row of the lots selected by sWHERE,
    ''' optionally adding the lot's sales references. It then saves the lines and, outside the web
    ''' case, opens the file.
    ''' </summary>
    Public Function CreaRegistroTracciabilita(ByVal sWHERE As String, ByVal NomeFileXLSVerifica As String, ByVal bInserRifVendita As Boolean, Optional LabelEstr As Object = Nothing, Optional ProgressBar As Object = Nothing) As Integer

        ProgressBar_SetValue(ProgressBar, 1, True)

        Dim _ArrDOC As New ArrayList : Dim rigaFileVer As String = ""
        'Scrivo riga di intestazione Lista
        rigaFileVer &= Traduci("Data Produzione") & ";"
        rigaFileVer &= Traduci("Magazzino Produzione") & ";"
        rigaFileVer &= Traduci("Codice Articolo") & ";"
        rigaFileVer &= Traduci("Articolo") & ";"
        rigaFileVer &= Traduci("Variante") & ";"
        rigaFileVer &= Traduci("Lotto") & ";"
        rigaFileVer &= Traduci("Cod.Componente") & ";"
        rigaFileVer &= Traduci("Componente") & ";"
        rigaFileVer &= Traduci("Quantità") & ";"
        rigaFileVer &= Traduci("Cod.Fornitore") & ";"
        rigaFileVer &= Traduci("Fornitore") & ";"
        rigaFileVer &= Traduci("Lotto Acquisto") & ";"
        rigaFileVer &= Traduci("Doc.Acquisto") & ";"
        rigaFileVer &= Traduci("Data Acquisto") & ";"
        rigaFileVer &= Traduci("Riferimenti di Vendita") & ";"
        _ArrDOC.Add(rigaFileVer)

        Dim Sql As String = ""
        Sql = "" : Sql &= "SELECT MA_LOTTI_VENDITA_D.MA_IDLOTTO, MA_DATAPROD, MA_MAGAZ, MA_LOTTI_VENDITA_T.MA_COD, MA_ANAG.MA_DESCRI, MA_VAR, MA_LOTTO, MA_LOTTI_VENDITA_D.MA_CODCOMPONENTE, MA_ANAG_COMP.MA_DESCRI AS MA_ANAG_COMP_MA_DESCRI, MA_LOTTI_VENDITA_D.MA_QTA, MA_LOTTI_VENDITA_D.MA_FORN, AN_ANAG.AN_RAGSOC, MA_DOC_FORN, MA_DATADOC_FORN, MA_LOTTO_FORN "
        Dim DBTableFrom As String = "MA_LOTTI_VENDITA_D"
        ' MA_ANAG is joined twice: once for the finished article, and once under the alias
        ' MA_ANAG_COMP for the component, whose description is selected as MA_ANAG_COMP_MA_DESCRI.
        DBTableFrom = DBCreaJoin(DBTableFrom, "MA_LOTTI_VENDITA_T", "MA_LOTTI_VENDITA_D.MA_IDLOTTO = MA_LOTTI_VENDITA_T.MA_IDLOTTO")
        DBTableFrom = DBCreaJoin(DBTableFrom, "MA_ANAG", "MA_LOTTI_VENDITA_T.MA_COD = MA_ANAG.MA_COD")
        DBTableFrom = DBCreaJoin(DBTableFrom, "AN_ANAG", "MA_LOTTI_VENDITA_D.MA_FORN = AN_ANAG.AN_COD")
        DBTableFrom = DBCreaJoin(DBTableFrom, "MA_ANAG AS MA_ANAG_COMP", "MA_LOTTI_VENDITA_D.MA_CODCOMPONENTE = MA_ANAG_COMP.MA_COD")
        Sql = Sql & " FROM " & DBTableFrom & " "

        ' sWHERE is appended verbatim, so it must carry its own WHERE keyword or be empty. Any
        ' ORDER BY in it is cut from its first occurrence, because the method appends its own
        ' order.
        Dim POS As Integer = InStr(sWHERE, "ORDER BY")
        If POS > 0 Then
            'Cut order
            sWHERE = Mid(sWHERE, 1, POS - 1)
        End If

        'where
        Sql = Sql & sWHERE

        ' This order keeps all rows of one lot next to each other, since they share date,
        ' warehouse, article, variant and lot. The reuse of sales references below depends on
        ' that.
        Sql = Sql & " ORDER BY MA_DATAPROD, MA_MAGAZ, MA_LOTTI_VENDITA_T.MA_COD, MA_VAR, MA_LOTTO "

        Try
            Dim _DATAPROD_PREC As String = ""
            Dim _RifVendita_PREC As String = ""
            Dim Reader As New DBReader(Nothing, Nothing, Sql, False, Nothing, True)
            Dim MAX_ROWS As Long = Reader.GetMaxRows
            Dim cont As Integer = 0
            Do While Reader.Read
                If IsWebProject() = False Then System.Windows.Forms.Application.DoEvents()

                cont += 1
                Try
                    ' Columns are read by their qualified names where the join leaves the same
                    ' name in several tables.
                    Dim _MA_IDLOTTO As String = Conv(Reader.FieldValue("MA_LOTTI_VENDITA_D.MA_IDLOTTO"), VariantType.String, "")
                    Dim DATAPROD As Date = Conv(Reader.FieldValue("MA_DATAPROD"), VariantType.Date, "")
                    Dim _DATAPROD As String = Conv(DATAPROD.Date, VariantType.String, "")
                    Dim _MA_MAGAZ As String = Conv(Reader.FieldValue("MA_MAGAZ"), VariantType.String, "")
                    Dim _MA_COD As String = Conv(Reader.FieldValue("MA_COD"), VariantType.String, "")
                    Dim _MA_ANAG_MA_DESCRI As String = Conv(Reader.FieldValue("MA_ANAG.MA_DESCRI"), VariantType.String, "")
                    Dim _MA_VAR As String = Conv(Reader.FieldValue("MA_VAR"), VariantType.String, "")
                    Dim _MA_LOTTO As String = Conv(Reader.FieldValue("MA_LOTTO"), VariantType.String, "")

                    Dim _MA_QTA As Single = Conv(Reader.FieldValue("MA_LOTTI_VENDITA_D.MA_QTA"), VariantType.Single, "")
                    Dim _MA_CODCOMPONENTE As String = Conv(Reader.FieldValue("MA_LOTTI_VENDITA_D.MA_CODCOMPONENTE"), VariantType.String, "")
                    Dim _MA_ANAG_COMP_MA_DESCRI As String = Conv(Reader.FieldValue("MA_ANAG_COMP_MA_DESCRI"), VariantType.String, "")
                    Dim _MA_FORN As String = Conv(Reader.FieldValue("MA_LOTTI_VENDITA_D.MA_FORN"), VariantType.String, "")
                    Dim _AN_ANAG_AN_RAGSOC As String = Conv(Reader.FieldValue("AN_ANAG.AN_RAGSOC"), VariantType.String, "")

                    Dim _MA_LOTTO_FORN As String = Conv(Reader.FieldValue("MA_LOTTO_FORN"), VariantType.String, "")
                    Dim _MA_DOC_FORN As String = Conv(Reader.FieldValue("MA_DOC_FORN"), VariantType.String, "")

                    Dim AA As Date = Conv(Reader.FieldValue("MA_DATADOC_FORN"), VariantType.Date, "")
                    Dim _MA_DATADOC_FORN As String = ""
                    ' Supplier document dates up to the year 2000 are written as empty.
                    If AA.Year > 2000 Then _MA_DATADOC_FORN = Conv(AA.Date, VariantType.String, "")

                    Dim RifVendita As String = ""

                    ' Progress is the share of rows already read, so row 25 of 200 gives 12.5.
                    Dim ProgBarVal As Single = (cont / MAX_ROWS) * 100
                    ProgressBar_SetValue(ProgressBar, ProgBarVal, True)
                    LabelEstr_SetText(LabelEstr, Traduci("Elaborazione in corso") & " : " & _DATAPROD & " Cod." & _MA_COD, True)
                    ClsB_Base.Form.DoEvents()

                    'Ricerco riferimenti di vendita come da stessi DDT in cui c''era stato il carico
                    'Riporto riferimento vendita solo se significa raggruppare. Al di sotto non ha senso.
                    If bInserRifVendita Then
                        ' _DATAPROD_PREC holds the previous row's MA_IDLOTTO. Consecutive
                        ' component rows of the same lot therefore reuse the references found for
                        ' the first row instead of querying again.
                        If _MA_IDLOTTO = _DATAPROD_PREC Then
                            'Riporto Riferimento del DDT o FATTURA solo se sono allo stesso LOTTO
                            RifVendita = _RifVendita_PREC
                        Else
                            ' Sales references are searched by article code and lot, first in
                            ' delivery notes and then in invoices. Each entry is "Doc.N." plus
                            ' type, number, optional "/" extension, a dash and the date, followed
                            ' by ", ".
                            Sql = "" : Sql &= "SELECT TB_CLISPED, TB_TIPO_ES, TB_NUMERO_ES, TB_TIPOEXT_ES, TB_DATABOL_ES, DB_QTA"
                            Sql &= " FROM BO_DETTAGLIO INNER JOIN BO_TESTATA ON BO_DETTAGLIO.DB_NUMERO = BO_TESTATA.TB_NUMERO "
                            Sql &= " WHERE DB_ART = " & CSQL(_MA_COD)
                            Sql &= " AND DB_LOTTO1 = " & CSQL(_MA_LOTTO)
                            Sql &= " ORDER BY TB_DATABOL_ES "

                            Dim Reader1 As New DBReader(Nothing, Nothing, Sql, False, Nothing, True)
                            Do While Reader1.Read
                                Try
                                    Dim RifVen As String = "" : RifVen = Traduci("Doc.N.")
                                    RifVen = RifVen + Conv(Reader1.FieldValue("TB_TIPO_ES"), VariantType.String, "")
                                    RifVen = RifVen + Conv(Reader1.FieldValue("TB_NUMERO_ES"), VariantType.String, "")
                                    If Conv(Reader1.FieldValue("TB_TIPOEXT_ES"), VariantType.String, "") <> "" Then RifVen = RifVen + "/" + Conv(Reader1.FieldValue("TB_TIPOEXT_ES"), VariantType.String, "")
                                    RifVen = RifVen + "-" + Conv(Reader1.FieldValue("TB_DATABOL_ES"), VariantType.Date, "")
                                    RifVen = RifVen & ", "
                                    RifVendita &= RifVen
                                Catch ex As Exception
                                End Try
                            Loop : Reader1.Close() : Reader1 = Nothing

                            Sql = "" : Sql &= "SELECT TF_CLISPED, TF_TIPO_ES, TF_NUMERO_ES, TF_TIPOEXT_ES, TF_DATAFAT_ES, DF_QTA"
                            Sql &= " FROM FA_DFAT INNER JOIN FA_TFAT ON FA_DFAT.DF_NUMERO = FA_TFAT.TF_NUMERO "
                            Sql &= " WHERE DF_ART = " & CSQL(_MA_COD)
                            Sql &= " AND DF_LOTTO1 = " & CSQL(_MA_LOTTO)
                            Sql &= " ORDER BY TF_DATAFAT_ES "

                            Reader1 = New DBReader(Nothing, Nothing, Sql, False, Nothing, True)
                            Do While Reader1.Read
                                Try
                                    Dim RifVen As String = "" : RifVen = Traduci("Doc.N.")
                                    RifVen = RifVen + Conv(Reader1.FieldValue("TF_TIPO_ES"), VariantType.String, "")
                                    RifVen = RifVen + Conv(Reader1.FieldValue("TF_NUMERO_ES"), VariantType.String, "")
                                    If Conv(Reader1.FieldValue("TF_TIPOEXT_ES"), VariantType.String, "") <> "" Then RifVen = RifVen + "/" + Conv(Reader1.FieldValue("TF_TIPOEXT_ES"), VariantType.String, "")
                                    RifVen = RifVen + "-" + Conv(Reader1.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                                    RifVen = RifVen & ", "
                                    RifVendita &= RifVen
                                Catch ex As Exception
                                End Try
                            Loop : Reader1.Close() : Reader1 = Nothing

                            ' The trailing ", " is removed. When no document is found, RifVendita
                            ' stays empty.
                            If RifVendita.Length > 2 Then RifVendita = Mid(RifVendita, 1, Len(RifVendita) - 2)
                        End If
                    End If

                    'Carico record da stampare
                    rigaFileVer = ""
                    rigaFileVer &= _DATAPROD & ";"
                    rigaFileVer &= _MA_MAGAZ & ";"
                    rigaFileVer &= _MA_COD & ";"
                    rigaFileVer &= _MA_ANAG_MA_DESCRI & ";"
                    rigaFileVer &= _MA_VAR & ";"
                    rigaFileVer &= _MA_LOTTO & ";"
                    rigaFileVer &= _MA_CODCOMPONENTE & ";"
                    rigaFileVer &= _MA_ANAG_COMP_MA_DESCRI & ";"
                    rigaFileVer = rigaFileVer + Conv(_MA_QTA, VariantType.String, "") + ";"
                    rigaFileVer &= _MA_FORN & ";"
                    rigaFileVer &= _AN_ANAG_AN_RAGSOC & ";"
                    rigaFileVer &= _MA_LOTTO_FORN & ";"
                    rigaFileVer &= _MA_DOC_FORN & ";"
                    rigaFileVer &= _MA_DATADOC_FORN & ";"
                    rigaFileVer &= RifVendita & ";"
                    _ArrDOC.Add(rigaFileVer)

                    ' Stored on every row, even when bInserRifVendita is False, in which case the
                    ' carried reference is empty.
                    _DATAPROD_PREC = _MA_IDLOTTO
                    _RifVendita_PREC = RifVendita

                Catch ex As Exception
                End Try

            Loop : Reader.Close() : Reader = Nothing

        Catch ex As Exception
        End Try

        Dim bISWeb As Boolean = False
        ' An empty file name skips writing. "WEB" writes Rintracciabilita.csv in web mode without
        ' opening it, and any other name is written and then opened with ExecuteWinCmd.
        If NomeFileXLSVerifica <> "" Then
            If NomeFileXLSVerifica = "WEB" Then
                NomeFileXLSVerifica = "Rintracciabilita.csv"
                bISWeb = True
            End If
            IOWriteTextFile(NomeFileXLSVerifica, _ArrDOC, False, bISWeb)
            If bISWeb = False Then ExecuteWinCmd(NomeFileXLSVerifica, "", False, True)
        End If

        ProgressBar_SetValue(ProgressBar, 0, False)
        LabelEstr_SetText(LabelEstr, "", True)

        ' The result is 0 on every path here. A read error ends the loop early, but the lines
        ' gathered so far are still written.
        Return 0

    End Function
#End Region

 
#Region "Verifica LottiVenduti"

    ''' <summary>
    ''' Lists lots found on sales rows changed in the period that match neither a production lot nor
    ''' a purchase lot. The first pass reads delivery-note rows, and a second pass reads invoice
    ''' rows when bAncheFatture is True.
    ''' </summary>
    Public Function VerificaLottiVenduti(ByVal DaData As Date, ByVal AData As Date, ByVal bAncheFatture As Boolean, Optional LabelEstr As Object = Nothing, Optional ProgressBar As Object = Nothing) As ArrayList

        ProgressBar_SetValue(ProgressBar, 1, True)

        Dim _ArrDOC As New ArrayList : Dim Reader As DBReader

        Dim rigaFileVer As String = "" : Dim sql As String = ""

        Dim Rip As Integer = 0
        For Rip = 1 To If(bAncheFatture, 2, 1)
            Try
                Dim FromTABLE As String = "BO_DETTAGLIO"
                ' Sales rows are matched to production lots and to purchase lots on article,
                ' variant and lot together.
                FromTABLE = DBCreaJoin(FromTABLE, "MA_LOTTI_VENDITA_T", "BO_DETTAGLIO.DB_ART = MA_LOTTI_VENDITA_T.MA_COD and BO_DETTAGLIO.DB_VAR = MA_LOTTI_VENDITA_T.MA_VAR and BO_DETTAGLIO.DB_LOTTO1 = MA_LOTTI_VENDITA_T.MA_LOTTO")
                FromTABLE = DBCreaJoin(FromTABLE, "MA_LOTTI_ACQUISTO", "BO_DETTAGLIO.DB_ART = MA_LOTTI_ACQUISTO.MA_CODART and BO_DETTAGLIO.DB_VAR = MA_LOTTI_ACQUISTO.MA_VAR and BO_DETTAGLIO.DB_LOTTO1 = MA_LOTTI_ACQUISTO.MA_LOTTO")
                FromTABLE = "FROM " & FromTABLE
                'Select
                sql = "SELECT DB_ART, DB_VAR, DB_LOTTO1, MA_LOTTI_VENDITA_T.MA_IDLOTTO, MA_LOTTI_ACQUISTO.MA_CODFORN " & FromTABLE

                'conndition
                Dim WHERE As String = " WHERE BO_DETTAGLIO.DATAULTMOD >= " & CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.Data) & " AND BO_DETTAGLIO.DATAULTMOD < " & CSQL(Conv(AData.Date.AddDays(1), VariantType.Date, ""), ConvSQL.Data)
                WHERE &= " AND DB_LOTTO1 > " & CSQL("")

                ' The range uses DATAULTMOD of the sales row with an exclusive upper bound of the
                ' day after AData, so the whole of AData is included: D1 to D2 means D1 <=
                ' DATAULTMOD < D2 plus one day.
                sql &= WHERE

                sql &= " GROUP BY DB_ART, DB_VAR, DB_LOTTO1, MA_LOTTI_VENDITA_T.MA_IDLOTTO, MA_LOTTI_ACQUISTO.MA_CODFORN "
                ' Grouping collapses repeated rows of the same article, variant and lot, so each
                ' lot is reported once per pass.
                sql &= " ORDER BY DB_LOTTO1 "

                ' The second pass reuses the same text, swapping the delivery-note table for
                ' FA_DFAT and every DB_ prefix for DF_. This also changes the column names that
                ' must be read below.
                If Rip = 2 Then
                    sql = sql.Replace("BO_DETTAGLIO", "FA_DFAT") : sql = sql.Replace("DB_", "DF_")
                End If

                Reader = New DBReader(Nothing, Nothing, "", False, Nothing, True)
                Reader.Open("", Nothing, sql, False, Nothing)

                Dim MAX_ROWS As Long = Reader.GetMaxRows
                Dim cont As Integer = 0
                Do While Reader.Read
                    If IsWebProject() = False Then System.Windows.Forms.Application.DoEvents()

                    ' Lot and article are re-read under their DF_ names in the invoice pass,
                    ' because the DB_ columns do not exist there.
                    Dim DB_LOTTO1 As String = Conv(Reader.FieldValue("DB_LOTTO1"), VariantType.String, "")
                    Dim ArtVar As String = Conv(Reader.FieldValue("DB_ART"), VariantType.String, "") & " " & Conv(Reader.FieldValue("DB_VAR"), VariantType.String, "") & " "
                    If Rip = 2 Then
                        DB_LOTTO1 = Conv(Reader.FieldValue("DF_LOTTO1"), VariantType.String, "")
                        ArtVar = Conv(Reader.FieldValue("DF_ART"), VariantType.String, "") & " " & Conv(Reader.FieldValue("DF_VAR"), VariantType.String, "") & " "
                    End If
                    Dim MA_IDLOTTO_Vendita As String = Conv(Reader.FieldValue("MA_LOTTI_VENDITA_T.MA_IDLOTTO"), VariantType.String, "")
                    ' Holds MA_CODFORN from the purchase lot join. An empty value is taken as no
                    ' purchase lot matched.
                    Dim MA_IDLOTTO_Acquisto As String = Conv(Reader.FieldValue("MA_LOTTI_ACQUISTO.MA_CODFORN"), VariantType.String, "")
 
                    cont += 1
                    Dim ProgBarVal As Single = (cont / MAX_ROWS) * 100
                    ProgressBar_SetValue(ProgressBar, ProgBarVal, True)
                    LabelEstr_SetText(LabelEstr, Traduci("Elaborazione in corso") & " : " & DB_LOTTO1, True)
                    ClsB_Base.Form.DoEvents()

                    'Test Lotto anche su Vendita
                    rigaFileVer = "DDT - " : If Rip = 2 Then rigaFileVer = "Fat - "

                    ' A row is reported only when both the production lot id and the purchase
                    ' supplier code are empty. The heading line is added only while the list is
                    ' still empty, so it appears at most once across both passes.
                    If MA_IDLOTTO_Vendita = "" And MA_IDLOTTO_Acquisto = "" Then
                        rigaFileVer &= "Lotto: " & Conv(DB_LOTTO1, VariantType.String, "") & " - "
                        rigaFileVer &= "Codice: " & Conv(ArtVar, VariantType.String, "")
                        If _ArrDOC.Count = 0 Then _ArrDOC.Add("Lotti senza corrispondenza di Produzione/Acquisto")
                        _ArrDOC.Add(rigaFileVer)
                    Else
                        'Lo ha lavorato?
                    End If

                    ClsB_Base.Form.DoEvents()
                Loop : Reader.Close() : Reader = Nothing

            Catch ex As Exception
                ' On failure the reader is closed, a notice line is added, and the next pass still
                ' runs.
                If Reader IsNot Nothing Then
                    Try
                        Reader.Close()
                    Catch
                    End Try
                    Reader = Nothing
                End If
                rigaFileVer = "  Verifica non Disponibile "
                _ArrDOC.Add(rigaFileVer)
            End Try

        Next

        ProgressBar_SetValue(ProgressBar, 0, False)
        LabelEstr_SetText(LabelEstr, "", True)

        Return _ArrDOC

    End Function

#End Region

 

#Region "Verifica presenza CodLotto"
    ''' <summary>
    ''' Returns True when any production lot has this MA_LOTTO, whatever its warehouse, article or
    ''' variant. A query error gives False.
    ''' </summary>
    Public Function IsPresent(ByVal CodLotto As String) As Boolean
        Dim Trovato As Boolean = False
        Try
            Dim Sql As String = ""

            'Controllo se esiste lo stesso Codice
            Sql = "SELECT *  FROM " & Table
            Sql &= " WHERE MA_LOTTO = " & CSQL(Conv(CodLotto, VariantType.String, ""))

            Dim Reader0 As New DBReader(Nothing, Nothing, "", False, Nothing, True)
            Reader0.Open("", Nothing, Sql, False, Nothing)
            If Reader0.Read Then
                Trovato = True
            End If
            Reader0.Close() : Reader0 = Nothing

        Catch ex As Exception
        End Try

        Return Trovato
    End Function

#End Region

 

#Region "Riporto articoli dai Documenti"
    ''' <summary>
    ''' Totals the delivery-note rows carrying this lot per article, in a collection keyed by
    ''' article code. Each GEA_Quantita carries "article;description" in UnMis, and repeated rows of
    ''' an article are cumulated with GEAQTA_Somma.
    ''' </summary>
    Public Function GetArticoliFromDocument(ByVal CodLotto As String) As Collection
        Dim CollArt As New Collection : ClearCollection(CollArt)

        Dim Sql As String = ""
        Sql &= "SELECT DB_ART, DB_DESCRART, DB_QTA, DB_QTA_TC FROM BO_DETTAGLIO "
        Sql &= " WHERE DB_LOTTO1 = " & CSQL(CodLotto)
        Sql &= " ORDER BY DB_ART "

        Dim Reader As New DBReader(Nothing, Nothing, Sql, False, Nothing, True)
        Do While Reader.Read
            Try
                Dim Art As String = Conv(Reader.FieldValue("DB_ART"), VariantType.String, "")
                Dim DescArt As String = Conv(Reader.FieldValue("DB_DESCRART"), VariantType.String, "")

                Dim Qta As New GEA_Quantita
                Qta = Gea.GEAQTA_SetQta(Qta, Conv(Reader.FieldValue("DB_QTA"), VariantType.Single, ""), Conv(Reader.FieldValue("DB_QTA_TC"), VariantType.String, ""))
                ' UnMis is reused to carry code and description, so article ART01 described as
                ' Bolt gives "ART01;Bolt".
                Qta.UnMis = Art & ";" & DescArt

                ' VB Collection keys compare without case, so codes that differ only by case are
                ' cumulated into one entry.
                If CollArt.Contains(Art) Then
                    'L'articolo è gia stato trattato allora cumulo le Quantità
                    'Gestisco le UnMis
                    Dim RIGA As GEA_Quantita = CType(CollArt.Item(Art), GEA_Quantita)
                    ' The stored UnMis is copied onto the new quantity, so both operands of
                    ' GEAQTA_Somma carry the same text.
                    Qta.UnMis = RIGA.UnMis

                    'Cumulo Quantità
                    RIGA = Gea.GEAQTA_Somma(RIGA, Qta)

                    ' A Collection item cannot be replaced in place, so the entry is removed and
                    ' added again. Rows arrive sorted by DB_ART, so the moved entry is the current
                    ' last article and the collection keeps article order.
                    CollArt.Remove(Art) : CollArt.Add(RIGA, Art)
                Else
                    'Aggiungo Articolo
                    CollArt.Add(Qta, Art)
                End If

            Catch ex As Exception
            End Try
        Loop : Reader.Close() : Reader = Nothing

        ' Articles appear in DB_ART order. An empty collection means no delivery-note row carries
        ' the lot.
        Return CollArt
    End Function

#End Region

End Class
