' Keeps a machining record: a header keyed by machine, article code and movement date, plus
' ordered detail rows in MM_DLAV. Instances are built through the constructor, which fixes the
' key, can read the header and rows, and can bind a WPF list view. Salva writes the header, can
' write the rows, and then rebuilds a warehouse movement under RifMovMag. That movement has one
' load line for each row that has a product code, and one unload line for the raw-material article
' whose quantity is the summed row weight. Stampa totals minutes and weight into the print value
' collection before printing with the layouts defined at the end.
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct

Public Class Lavorazioni
    Inherits ClsB_Base.DBClass

    ' *********************************************************************************
    ' *********************************************************************************
    ' ******************************* ANAGRAFICA **************************************
    ' *********************************************************************************
    ' *********************************************************************************

    Private Table_Details_Righe As String = "MM_DLAV" 'Tabella dettagli
    ''' <summary>
    ''' Key values are set only by the constructor and exposed through read-only properties, so an
    ''' instance always refers to the record it was built for.
    ''' </summary>
    Protected W_Macchina, W_CodArt As String ' Variabili locali
    Protected W_DataMov As Date ' Variabili locali


    ' *********************************************************************************
    '                               Public
    ' *********************************************************************************
    Public Magaz, Magaz_Desc As String ' Public non obbligatorie, NON vengono passate come chiave
    ''' <summary>
    ''' Start and end of the machining; the field list defaults both to Now.
    ''' </summary>
    Public InizioLav, FineLav As Date 'Public NON obbligatorie
    Public Note As String
    ''' <summary>
    ''' Number of the linked warehouse movement; 0 means none yet, and saving then takes a new
    ''' progressive.
    ''' </summary>
    Public RifMovMag As Long = 0 'Public NON obbligatorie


    ''' <summary>
    ''' Print module name passed to Print by Stampa.
    ''' </summary>
    Private sModuloStampa As String = "Lavorazioni" 'Nome del modulo di stampa

    ' *********************************************************************************
    '                               Lavorazioni_Righe (DCLasse)
    ' *********************************************************************************
    Public Lavorazioni_Righe As New Collection ' ATTENZIONE: il SET di questo oggetto NON E' gestito
    ''' <summary>
    ''' Working row object handed to the base-class readers and writers when they fill or walk
    ''' Lavorazioni_Righe.
    ''' </summary>
    Public Lavorazioni_Riga_Current As Lavorazioni_Riga
    'NOTA: La dichiarazione di un oggetto di tipo classe di Anagrafico (ad esempio: Public Lavorazioni_Righe As new Collection 
    'fa inizializzare anche il Transaction di questo oggetto, e quindi non sara' possibile usare su piu' basi dati  



    ' *********************************************************************************
    '                               Lavorazioni_Righe (ListView)
    ' *********************************************************************************
    Private DistintaBase_Righe_LV As Object = Nothing
    ''' <summary>
    ''' Column list shown in the bound list view; Nothing means all columns, as set by
    ''' RefreshListView_Righe.
    ''' </summary>
    Public DistintaBase_Righe_LV_SoloCampi As String() = Nothing


    Private W_DATA As Date = Now

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' Primary key of MM_TLAV: machine (4 chars), article code (18 chars), movement date; the
        ' same three values join and filter the detail rows.
        TrattaCampi(TIPO, ListPrimaryKeys, "TM_MACCHINA", W_Macchina, "", 4, "Macchina")
        TrattaCampi(TIPO, ListPrimaryKeys, "TM_CODART", W_CodArt, "", 18, "Cod.Articolo")
        TrattaCampi(TIPO, ListPrimaryKeys, "TM_DATAMOV", W_DataMov, Now, , "Data")
    End Sub

    ''' <summary>
    ''' Connects to the father's transaction first, so SetPropertiesDefault and every later read use
    ''' the same database context. The record is read only when both machine and article are given;
    ''' the date is not checked for that. With the default date 1/1/2000, validation later rejects
    ''' the save, so callers that mean to save must pass a real date.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub New(Optional ByVal Macchina As String = "", _
                   Optional ByVal CodArt As String = "", _
                   Optional ByVal DataMov As Date = #1/1/2000#, _
                   Optional ByVal LoadDetails As Boolean = False, _
                   Optional ByVal NOTUSED_2 As Object = Nothing, _
                   Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing, _
                   Optional ByVal NOT_USED As Boolean = False, _
                   Optional ByVal iDistintaBase_Righe_LV As ClsB_BaseUC.UCWPF_SuperListView = Nothing _
                    )


        'Se la classe e' dipendente da un'altra classe viene passata l'oggetto ClsFather che porta poi le informazioni sulla connessione al Database
        If ClsFather IsNot Nothing Then
            SetTransactionObject(ClsFather)
        End If
        'Chiama subito la Routine SetPropertiesDefault che carica le proprieta' predefinite (Database, Connection ecc)
        SetPropertiesDefault()

        Table = "MM_TLAV" 'Tabella testata

        W_Macchina = Macchina
        W_CodArt = CodArt
        ' Only the date part is kept, so a DataMov that carries a time still matches the stored
        ' TM_DATAMOV and DM_DATAMOV values.
        W_DataMov = DataMov.Date

        DescrizioneOggettoDBClass = "Lavorazione " & W_Macchina & " " & W_CodArt & " " & W_DataMov

        If W_Macchina <> "" And W_CodArt <> "" Then
            ReadTable()
        End If

        ' Rows are loaded here only on request. Binding a list view below reloads them anyway,
        ' because it calls RefreshListView_Righe with ReloadDataSetOnly False.
        If LoadDetails Then
            LoadLavorazioni_Righe()
        End If


        ' 1) DistintaBase_Righe (Listview)
        DistintaBase_Righe_LV = iDistintaBase_Righe_LV
        If DistintaBase_Righe_LV IsNot Nothing Then
            RefreshListView_Righe(False)
        End If


    End Sub

    ''' <summary>
    ''' With ReloadDataSetOnly True, the list view is refreshed from the rows already in memory.
    ''' With False, the rows are first re-read from the database using the chosen column set.
    ''' Nothing happens when no list view was bound in the constructor.
    ''' </summary>
    Public Sub RefreshListView_Righe(Optional ByVal ReloadDataSetOnly As Boolean = True, _
                                     Optional ByVal TuttiICampi As Boolean = False _
                                     )
        Dim W_SELECT_CAMPI As String = "*"

        If DistintaBase_Righe_LV IsNot Nothing Then

            ' Costruzione della stringa campi
            If TuttiICampi = True Then
                ' Tutti i campi della tabella
                DistintaBase_Righe_LV_SoloCampi = Nothing
            Else
                ' Campi per ListView
                DistintaBase_Righe_LV_SoloCampi = New String() {"DM_MINLAV", "DM_PROGRAMMA", "DM_LUNGH", "DM_LARGH", "DM_ALT", "DM_PESO", "DM_CODPROD", "MA_DESCRI", "DM_UNMIS", "DM_QTA"}
                ' The restricted select still takes every MM_DLAV column and adds the product
                ' description from the MA_ANAG_PROD alias, which the join built by
                ' ComponiFromJoinLavorazioni_Righe provides.
                W_SELECT_CAMPI = "MM_DLAV.*, MA_ANAG_PROD.MA_DESCRI "
            End If

            If ReloadDataSetOnly = False Then
                'Aggancio nuovamente la classe Figlia per leggere le tabelle collegate
                IgnoreLinkTableDetails = False
                LoadLavorazioni_Righe(W_SELECT_CAMPI)
            End If

            LoadWPFListView_Details(DistintaBase_Righe_LV, Lavorazioni_Righe, _
                                     Lavorazioni_Riga_Current, DistintaBase_Righe_LV_SoloCampi, _
                                     ReloadDataSetOnly, "", False)
        End If

    End Sub

    '*********************************************************
    'NON_USATA: LoadPraticheImpForm_FixedColumn
    '*********************************************************
    <CLSCompliant(False)>
    Public Sub RefreshListView_Righe_FixedColumn(ByVal WPF_SuperListView As ClsB_BaseUC.UCWPF_SuperListView, ByVal WhereOption As String)

        Dim SqlSelect As String, SqlFrom As String

        Dim Righe As ClsB_Base.DBMaster

        ' Points the base class at the list view passed in, so the column setup on the last line
        ' targets it.
        CurrentWPF_ListView = WPF_SuperListView

        IgnoreLinkTableDetails = False

        SqlFrom = ComponiFromJoinLavorazioni_Righe(True)
        ' WhereOption is appended as-is, so it must be a full clause (including WHERE) or an empty
        ' string.
        SqlSelect = "SELECT MM_DLAV.*, MA_ANAG.MA_DESCRI, MA_ANAG_PROD.MA_DESCRI " & SqlFrom & " " & WhereOption

        ' Reads the rows straight into a dataset for the grid, without going through
        ' Lavorazioni_Righe, and closes the reader once the grid is bound.
        Righe = New ClsB_Base.DBMaster(Nothing, Nothing)
        Righe.Open("", Nothing, SqlSelect)
        CurrentWPF_ListView.SetControl(Righe.DS)
        Righe.Close()
        Righe = Nothing


        ' After the data is bound, the columns are defined from the detail field list in
        ' LoadGridWpf_AddColumn mode, which also adds the three key columns.
        TrattaDettagliListaCampi(ClsB_Base.DBClass.TipoTrattaCampi.LoadGridWpf_AddColumn, Lavorazioni_Riga_Current)

    End Sub

    '*********************************************************
    'Tratta la LISTA CAMPI della DBCLASSE 
    '*********************************************************
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        ' Maps the header's non-key fields to MM_TLAV columns with their defaults, lengths and
        ' captions. The default warehouse comes from the global setting. TM_OPERATORE and
        ' DATAULTMOD are overwritten on every save by Salva_SettaProprietaClasse.
        TrattaCampi(TIPO, ListFields, "TM_MAGAZ", Magaz, Gea.GetGBL_MAGAZ(), 5, "Cod.Mag.Scarico")
        TrattaCampi(TIPO, ListFields, "TM_INIZIOLAV", InizioLav, Now, 10, "Inizio Lav.")
        TrattaCampi(TIPO, ListFields, "TM_FINELAV", FineLav, Now, 10, "Fine Lav.")
        TrattaCampi(TIPO, ListFields, "TM_NOTE", Note, "", 32000, "Note")
        TrattaCampi(TIPO, ListFields, "TM_OPERATORE", Operatore, "", 2)
        TrattaCampi(TIPO, ListFields, "TM_RIFMOVMAG", RifMovMag, 0)


        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")
    End Sub

    Public Overrides Function ComponiFromJoin() As String
        Dim SqlFrom As String
        SqlFrom = Table
        ' Joins the article master on the header's article code; the link is added through the
        ' base helper for master tables.
        SqlFrom = MyBase.ComponiFromJoin_TestLinkTable_Master(SqlFrom, "MA_ANAG", Table & ".TM_CODART = MA_ANAG.MA_COD")

        SqlFrom = "FROM " & SqlFrom
        Return SqlFrom
    End Function


    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' Campi gestiti in automatico
        If RifMovMag = 0 Then
            ' Draws a new number from the "MM" progressive only when no movement is linked yet.
            ' Re-saving therefore keeps the same number, and Salva rebuilds that movement's lines
            ' instead of creating another movement.
            RifMovMag = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MM", True)
        End If

        Operatore = ClsB_Base.Global.GetSiglaOperatore()
        DataUltMod = Now
    End Function

    '*********************************************************************
    'Salva_ValidaClasse: VALIDAZIONE CLASSI
    '*********************************************************************
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' Inizializzazione Esito positivo
        ValidateOnError = False
        ' Collects every failing check before deciding, so the message can list all missing data
        ' at once.
        ValidateError = ""

        ' CONTROLLI PER LA VALIDAZIONE
        If W_Macchina = "" Then
            ErroreValidazione("Macchina Obbligatoria")
        Else
        End If

        If W_CodArt = "" Then
            ErroreValidazione("Articolo Obbligatorio")
        Else
        End If

        ' Dates before 1 Jan 2001 are rejected. For example, an object built with the
        ' constructor's default date of 1/1/2000 fails here.
        If DataMov < Conv("01/01/2001", VariantType.Date) Then
            ErroreValidazione("Data Documento non valida", "")
        End If

        If Magaz = "" Then
            ErroreValidazione("Magazzino mancante", "")
        End If

        ' Any failed check makes the whole save return NoValidate.
        If ValidateOnError = True Then
            Salva_ValidaClasse = ClsB_Base.ErrInt.NoValidate
            Exit Function
        Else
        End If

        Return 0
    End Function

    '*********************************************************
    'Salva: salva classe
    '*********************************************************
    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True, _
                                         Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, _
                                         Optional ByVal LabelValidate As Object = Nothing, _
                                         Optional ByVal SaveDetails As Boolean = False) As Integer

        ' Runs in order: header save start, optional row save, then rebuilding the warehouse
        ' movement. The movement step runs only when the error total is still 0. Each step's error
        ' is added into DBCLASS_ULTERR, and Salva_Stop receives the total.
        Salva_Start(NoVerify, DBM, LabelValidate)
        If SaveDetails Then
            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, SaveLavorazioni_Righe())
        End If
        If DBCLASS_ULTERR = 0 Then

            'Se non c'è l'aggancio al movimento di magazzino provo ad inserirlo
            If RifMovMag = 0 Then
                ' With no movement number there is nothing to attach the stock lines to, so the
                ' save is marked as an insert failure instead of skipping the movement silently.
                ErroreValidazione(ClsB_Base.Global.Traduci("Non è stato possibile generare il movimento di magazzino", 98) & " (Manca Progressivo di riferimento)")
                DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, ClsB_Base.ErrInt.DbInsertFailed)
            Else
                Try
                    Dim W_ClsMM As LormeTo.MovimentoMagazzino
                    Dim W_ClsMM_Riga As LormeTo.MovimentiMagazzino_Riga
                    ' Opens the movement numbered RifMovMag. Passing Me as the father object
                    ' follows the pattern of this class's own constructor, where ClsFather carries
                    ' the database connection.
                    W_ClsMM = New LormeTo.MovimentoMagazzino(RifMovMag, True, Nothing, Me)
                    W_ClsMM.DataMov = DataMov
                    W_ClsMM.Causale = Gea.GetGBL_CAUSALI_LAVORAZIONE()
                    ' Stock leaves and enters the same warehouse; the movement only converts raw
                    ' material into products.
                    W_ClsMM.MagazProv = Magaz
                    W_ClsMM.MagazDest = Magaz

                    Dim W_PesoTotaleComponenti As Single = 0

                    ' The raw-material article, used to convert each row's dimensions and weight
                    ' into its first unit of measure.
                    Dim ArtProd As New LormeTo.Maga(CodArt)

                    ' Existing movement lines are cleared so a re-save rebuilds them from the
                    ' current rows instead of appending to old ones.
                    ClsB_Base.Global.ClearCollection(W_ClsMM.MovimentiMagazzino_Righe)
                    For Each W_LavRiga As Lavorazioni_Riga In Lavorazioni_Righe
                        'Creo gli scarichi
                        If Conv(W_LavRiga.CodProd, VariantType.String) <> "" Then
                            W_ClsMM_Riga.Art = W_LavRiga.CodProd
                            W_ClsMM_Riga.Var = W_LavRiga.VarProd
                            W_ClsMM_Riga.Magaz = Magaz
                            W_ClsMM_Riga.MagazCon = Magaz
                            ' The product line unloads nothing; its quantity object is built from
                            ' the current QtaCar with a value of 0.
                            W_ClsMM_Riga.QtaScar = Gea.GEAQTA_SetQta(W_ClsMM_Riga.QtaCar, 0)
                            ' The product is loaded with the row quantity as entered.
                            W_ClsMM_Riga.QtaCar = W_LavRiga.Qta
                            W_ClsMM.MovimentiMagazzino_Righe.Add(W_ClsMM_Riga)
                        End If

                        'Sommo il peso 
                        W_PesoTotaleComponenti += ArtProd.GetQtaUnMis1(W_LavRiga.Lungh, W_LavRiga.Largh, W_LavRiga.Alt, W_LavRiga.Peso)
                    Next

                    'Creo il carico dell'articolo prodotto
                    W_ClsMM_Riga.Art = CodArt
                    W_ClsMM_Riga.Var = ""
                    W_ClsMM_Riga.Magaz = Magaz
                    W_ClsMM_Riga.MagazCon = Magaz
                    W_ClsMM_Riga.QtaCar = Gea.GEAQTA_SetQta(W_ClsMM_Riga.QtaCar, 0)
                    W_ClsMM_Riga.QtaScar = Gea.GEAQTA_SetQta(W_ClsMM_Riga.QtaCar, W_PesoTotaleComponenti)
                    W_ClsMM.MovimentiMagazzino_Righe.Add(W_ClsMM_Riga)

                    'Forza la modifica dello stato documento su salva
                    W_ClsMM.Salva(True, , , , True) 'In questo modo succede solo se c'è il GRANT
                Catch ex As Exception
                    ErroreValidazione(ClsB_Base.Global.Traduci("Non è stato possibile generare il movimento di magazzino", 98))
                    DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, ClsB_Base.ErrInt.DbInsertFailed)
                End Try
            End If

        End If

        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

    '*********************************************************
    'Elimina: Elimina classe
    '*********************************************************
    Public Overloads Function Elimina(Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        ' Rows are deleted by default. They use the same filter as loading, so a custom
        ' WhereClause also decides which rows are removed.
        Elimina_Start(LabelValidate)

        If DeleteDetails Then
            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, DeleteLavorazioni_Righe())
        End If

        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Read-only key accessors; the key can be set only through the constructor.
    ''' </summary>
    Public ReadOnly Property Macchina() As String
        Get
            Return W_Macchina
        End Get
    End Property
    Public ReadOnly Property CodArt() As String
        Get
            Return W_CodArt
        End Get
    End Property

    Public ReadOnly Property DataMov() As Date
        Get
            Return W_DataMov
        End Get
    End Property
  
    ' *********************************************************************************
    ' *********************************************************************************
    ' ******************************* DETTAGLI  ***************************************
    ' *********************************************************************************
    ' *********************************************************************************

    ' *********************************************************************************
    '  OVERRIDEABLE   TrattaDettagliListaCampi: Routine che gestisce i campi delle righe
    '                                           e della classe della riga inviata come parametro
    ' *********************************************************************************
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi, _
                                                     ByRef CurrentObject As Object, _
                                                     Optional ByVal ValueType As String = "")

        'Se non viene passato il ValueType 
        If ValueType = "" Then
            'Devo identificare l'oggetto CurrentObject: lo faccio andando a vedere qual'e' la tabella impostata in CurrentTableDatails
            '(DEVE sempre essere coerente con l'oggetto impostato)
            If CurrentObject Is Nothing Then
                ' With no object supplied, the detail table set in CurrentTableDatails decides
                ' which row class to create. Any table other than MM_DLAV is reported as a
                ' developer error and leaves CurrentObject empty.
                Select Case CurrentTableDatails
                    Case Table_Details_Righe
                        Dim DCL As New Lavorazioni_Riga()
                        CurrentObject = DCL
                    Case Else
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ClsB_Base.ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String) + ")")
                End Select
            End If

            'Se l'oggetto CurrentObject non e' vuoto, allora al ValueType viene assegnato il tipo di oggetto
            If CurrentObject IsNot Nothing Then
                ' The full type name chooses the case below. If no object could be created,
                ' ValueType stays empty and no field is processed.
                ValueType = CurrentObject.GetType().ToString()
            Else
                ' DEVE probabilmente essere implementato solo in fase di aggiornamento campi, quando la query restituisce il valore NUll (non ci sono record)
            End If
        End If


        Select Case ValueType
            ' Both namespace-qualified names are accepted, so rows typed in either assembly are
            ' mapped the same way.
            Case "LormeTo.Lavorazioni_Riga", "QuaroBex.Lavorazioni_Riga" 'Eventualmente ciclare inserendo in una Collection documenti i tipi di documenti che hanno questi campi. (Ved quella della classe RM tipo 8, 10. 11...)
                Dim DCL As Lavorazioni_Riga = CurrentObject
                ' Keeps CurrentTableDatails in step with the object being processed, which the
                ' branch above relies on when no object is passed.
                CurrentTableDatails = Table_Details_Righe

                ' Key columns are added only when building grid columns; in the other modes the
                ' keys are written from SaveLavorazioni_Righe's field list.
                If TIPO = ClsB_Base.DBClass.TipoTrattaCampi.LoadGridWpf_AddColumn Then
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DM_MACCHINA", Nothing, Nothing, 4, "?")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DM_CODART", Nothing, Nothing, 18, "?")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DM_DATAMOV", Nothing, Nothing, 10, "?")
                End If

                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_MINLAV", DCL.MinLav, 0, 9, "Minuti")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_PROGRAMMA", DCL.Programma, "", 20, "Programma")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_LUNGH", DCL.Lungh, 0, 9, "Lungh.(mm)")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_LARGH", DCL.Largh, 0, 9, "Largh.(mm)")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_ALT", DCL.Alt, 0, 9, "Alt.(mm)")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_PESO", DCL.Peso, 0, 9, "Peso (Kg)")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_NOTE", DCL.Note, "", 32000, "Note")

                ' Campi valorizzati tramite tabelle collegate
                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_CODPROD", DCL.CodProd, "", 18, "Codice Articolo")
                ' The description comes from the product alias MA_ANAG_PROD, that is, the article
                ' in DM_CODPROD, not the row's DM_CODART.
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_DESCRI", DCL.DescrProd, "", 50, "Articolo", "MA_ANAG_PROD", , True)

                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_VARPROD", DCL.VarProd, "", 4, "Variante" & vbCrLf & "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se non presente si intende il prodotto finito")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_UNMIS", DCL.Qta.UnMis, "", 3, "U.M.")
                ' Unit, quantity and the DM_QTA_TC column all map into the row's Qta object; a new
                ' row's quantity defaults to the global default quantity.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_QTA", DCL.Qta.Qta, Gea.GBL_DEFAULTQTA, 9, "Quantità")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DM_QTA_TC", DCL.Qta.Qta_TC, "", 32000, "?")
                ' Family and category come from MA_ANAG, which is joined on the row's DM_CODART
                ' (the raw material).
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_FAMIGLIA", DCL.FamigliaMP, "", 20, "?", "MA_ANAG", , True)
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_CATEG", DCL.CategMP, "", 20, "?", "MA_ANAG", , True)
                ' CurrentObject is ByRef, so assigning it back hands the filled row to the caller.
                CurrentObject = DCL
        End Select

    End Sub

    '*********************************************************
    'EsportaXML_SetRelation: Routine che inserisce nel DataSet 
    ' delle relazioni tra DataTable (padre figlio), in modo da 
    ' non duplicare la parte Header del Documento
    '*********************************************************
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As System.Data.DataSet)
        ' Relates header and detail on all three key columns. The first call sets the main
        ' relation, so exported XML carries each header once above its rows.
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "TM_MACCHINA", "DM_MACCHINA") '  Rende questa la relazione principale
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "TM_CODART", "DM_CODART")
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "TM_DATAMOV", "DM_DATAMOV")
    End Sub

    ' *********************************************************************************
    '                               Lavorazioni_Righe (DCLasse)
    ' *********************************************************************************
    Public Sub LoadLavorazioni_Righe(Optional ByVal EleCampi As String = "*")
        ' Builds SELECT fields, the joined FROM, the row filter and ORDER BY DM_PROGR.
        ' ReadTableDetails then fills Lavorazioni_Righe in progressive order.
        Dim W_SQLSelect As String = ""

        W_SQLSelect &= "SELECT " & EleCampi & " "

        W_SQLSelect &= ComponiFromJoinLavorazioni_Righe(True) & " " & WhereLavorazioni_Righe()

        W_SQLSelect &= " ORDER BY DM_PROGR"

        ReadTableDetails(W_SQLSelect, Lavorazioni_Righe, Lavorazioni_Riga_Current, Table_Details_Righe)

    End Sub

    ' *********************************************************************************
    '                               Lavorazioni_Righe (DCLasse)
    ' *********************************************************************************

    ' WHERE 
    Private Function WhereLavorazioni_Righe() As String

        ' With no custom WhereClause, rows are filtered on the three header keys, each formatted
        ' for SQL by CSQL. A non-empty WhereClause replaces this filter for loading, deleting and
        ' writing rows alike.
        If WhereClause = "" Then
            WhereLavorazioni_Righe = "WHERE DM_MACCHINA = " & CSQL(Macchina, 1) & " AND DM_CODART = " & CSQL(CodArt, 1) & " AND DM_DATAMOV = " & CSQL(DataMov, 3)
        Else
            WhereLavorazioni_Righe = WhereClause
        End If

    End Function

    ''' <summary>
    ''' Starts from MM_DLAV. With IsDetails True it joins the header on all three keys, then the
    ''' article master twice: once on DM_CODART and once, under the alias MA_ANAG_PROD, on
    ''' DM_CODPROD. The alias lets both articles' descriptions appear in one select.
    ''' </summary>
    Public Function ComponiFromJoinLavorazioni_Righe(Optional ByVal IsDetails As Boolean = False) As String
        Dim SqlFrom As String

        SqlFrom = Table_Details_Righe

        ' Creazione tabella padre per le join
        If IsDetails = True Then
            SqlFrom = DBCreaJoin(SqlFrom, Table, Table_Details_Righe & ".DM_MACCHINA = " & Table & ".TM_MACCHINA AND " & Table_Details_Righe & ".DM_CODART = " & Table & ".TM_CODART AND " & Table_Details_Righe & ".DM_DATAMOV = " & Table & ".TM_DATAMOV")
        End If


        ' Creazione Join delle tabelle ma_anag
        SqlFrom = MyBase.ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, SqlFrom, "MA_ANAG", Table_Details_Righe & ".DM_CODART = MA_ANAG.MA_COD")

        ' Creazione Join delle tabelle ma_anag
        SqlFrom = MyBase.ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, SqlFrom, "MA_ANAG AS MA_ANAG_PROD", Table_Details_Righe & ".DM_CODPROD = MA_ANAG_PROD.MA_COD")

        SqlFrom = "FROM " & SqlFrom

        Return SqlFrom
    End Function


    ' *********************************************************************************
    '                               Lavorazioni_Righe (DCLasse)
    ' *********************************************************************************
    Private Function DeleteLavorazioni_Righe() As Integer
        ' Deletes all rows matched by WhereLavorazioni_Righe, which is the same set that loading
        ' reads.
        Return DeleteRecordsDetails(Table_Details_Righe, WhereLavorazioni_Righe())
    End Function

    ''' <summary>
    ''' Collects the columns WriteRecordsDetails must set on every row: the three header keys, so
    ''' each row stays attached to this header, and DM_PROGR with the token "*PROGR*".
    ''' </summary>
    Public Function SaveLavorazioni_Righe() As Integer
        'Lista dei campi che diventano obbligatori nella Write 
        Dim WriteListFields_Details As New Collection
        Dim W_ListField As ClsB_Base.Cls_ListFields

        W_ListField.FieldName = "DM_MACCHINA"
        W_ListField.FieldObject = Macchina
        WriteListFields_Details.Add(W_ListField)

        W_ListField.FieldName = "DM_CODART"
        W_ListField.FieldObject = CodArt
        WriteListFields_Details.Add(W_ListField)

        W_ListField.FieldName = "DM_DATAMOV"
        W_ListField.FieldObject = DataMov
        WriteListFields_Details.Add(W_ListField)

        W_ListField.FieldName = "DM_PROGR"
        W_ListField.FieldObject = "*PROGR*"
        WriteListFields_Details.Add(W_ListField)

        ' Rows are written through the same filter used for loading and deleting.
        Return WriteRecordsDetails(Lavorazioni_Righe, Lavorazioni_Riga_Current, WriteListFields_Details, Table_Details_Righe, WhereLavorazioni_Righe())
    End Function

    ' ***********************************************************************************************
    '                               SaveLavorazioni_Righe (EseguiMetodiClasse)
    ' ***********************************************************************************************
    Protected Overrides Function Salva_EseguiMetodiClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object, ByRef CollDett As Collection) As Integer
        ' Inizializzazione Esito positivo
        ValidateOnError = False
        ' Called by the base class for each saved detail row. The work runs once, when Riga
        ' reaches CollDett.Count, and then covers every row of the collection.
        ValidateError = ""

        Select Case Tabella
            Case "MM_DLAV"
                If CollDett.Count = Riga Then
                    'Questo File e' l'ultimo file della riga da gestire e quindi genero il Dettaglio
                    Dim W_DM_DLAV As Lavorazioni_Riga

                    Dim W_Collection As New Collection
                    For Each W_DM_DLAV In CollDett

                        ' Weight is computed from the row's dimensions using the header's
                        ' raw-material article, not the row's product.
                        Dim W_Maga As New LormeTo.Maga(CodArt)
                        Dim W_TotPeso As Single = W_Maga.GetPesoKGFromDimensioni(W_DM_DLAV.Lungh, W_DM_DLAV.Largh, W_DM_DLAV.Alt)

                        ' A computed weight replaces the stored one only when it is positive. For
                        ' example, a row whose dimensions give 0 kg keeps the weight typed in by
                        ' hand.
                        If W_TotPeso > 0 Then
                            W_DM_DLAV.Peso = W_TotPeso
                        End If

                        W_Collection.Add(W_DM_DLAV)

                    Next

                    ' CollDett is ByRef, so the caller continues with the rebuilt collection
                    ' holding the updated weights.
                    CollDett = W_Collection

                End If

                'TABELLA PRINCIPALE (NON GESTITA)
            Case Else
                ' Non faccio nulla
        End Select

        If ValidateOnError = True Then
            Salva_EseguiMetodiClasseDettagli = 213
            Exit Function
        Else

        End If

        Return 0
    End Function

    ' *********************************************************************************
    ' *********************************************************************************
    ' ******************************* Gestione STAMPA *********************************
    ' *********************************************************************************
    ' *********************************************************************************
    Public Sub Stampa()

        ' Totals must be stored in PrintCollectionValue before Print runs, because the print
        ' layout reads them from there.
        ValorizzaCollectionValue_Private()

        ' Stampo col mio schema specifico ()
        Print(sModuloStampa, Table_Details_Righe, Lavorazioni_Righe)

    End Sub

    Private Sub ValorizzaCollectionValue_Private()

        Try
            Dim W_RigaElements As Long = 0
            Dim W_Peso As Single = 0

            Dim W_ClsRiga As Lavorazioni_Riga
            Dim W_ClsMM_Riga As LormeTo.MovimentiMagazzino_Riga
            With Me
                For Each W_ClsRiga In Lavorazioni_Righe
                    ' Minutes and weight are rounded as they are added. For example, rows with 30
                    ' and 45 minutes give a TOTMINLAV of 75.
                    W_RigaElements = Convert.ToInt64(Arrotonda(W_RigaElements + W_ClsRiga.MinLav))
                    W_Peso = Convert.ToSingle(Arrotonda(W_Peso + W_ClsRiga.Peso))
                Next
            End With

            ' Removes totals left over from an earlier print. If a key is absent, the exception
            ' from Remove is swallowed, so Add never hits a duplicate key on repeated prints.
            Try
                PrintCollectionValue.Remove("TOTMINLAV")
                PrintCollectionValue.Remove("TOTPESO")
            Catch ex As Exception

            End Try
            PrintCollectionValue.Add(W_RigaElements, "TOTMINLAV")
            PrintCollectionValue.Add(W_Peso, "TOTPESO")

        Catch ex As Exception
            'Gestione errore SALVA
            Dim w_Err As New ClsB_Base.Errore
            ' Any failure while totalling is reported as an internal error, and Stampa still goes
            ' on to Print.
            w_Err.ManagedInternalError("", Me.GetType.ToString, 99, "Valorizzazione CollectionValue fallita ")

        End Try

    End Sub

    '*********************************************************
    ' NON OBBLIGATORIA : Se NON IMPOSTATA AUTOMATICAMENTE legge il campo Default 
    '      Imposta i valori di default che aggancia al modulo o etichetta
    'N.B: Deve essere chiamata prima dell'ingresso nella Maschera (prima dell'OpenForm)
    '*********************************************************
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)
        ' Label prints get no default header layout; every other print name gets the header
        ' fields, page number, rows area, notes and totals below.
        Select Case NameOfPrint
            Case "LABEL"
                Exit Sub
            Case Else

                ' Testata documento
                SetPrintFieldValue(Table & ".TM_MACCHINA", 1, 1, 2.8, 1.8, , , 8, "Macchina")
                SetPrintFieldValue(Table & ".TM_CODART", 3, 1, 6.8, 1.8, , , 18, "Materia Prima")
                SetPrintFieldValue(Table & ".TM_MAGAZ", 7, 1, 8.8, 1.8, , , 10, "Magazzino")
                SetPrintFieldValue(Table & ".TM_DATAMOV", 9, 1, 11.8, 1.8, , , , "Data Mov.")
                SetPrintFieldValue(Table & ".TM_INIZIOLAV", 12, 1, 14.8, 1.8, , , 20, "Ora Inizio")
                SetPrintFieldValue(Table & ".TM_FINELAV", 15, 1, 17.8, 1.8, , , 20, "Ora Fine")

                SetPrintFieldValue("VAR.PAGE", 18, 1, 19.5, 1.8, , , , "Pag.")

                ' Fieldlist
                SetPrintFieldValue("COLL.DETAILSPACE", 1, 2, 19.5, 24.8, , 100, , "RIGHE", , False, "", 8, , , True, "")
                SetPrintFieldValue(Table & ".TM_NOTE", 1, 25, 13.8, 26.8, , 4, 40, "Note")

                ' These names match the keys that ValorizzaCollectionValue_Private stores in
                ' PrintCollectionValue.
                SetPrintFieldValue("COLL.TOTMINLAV", 14, 25, 19.5, 25.8, , , 20, "Totale Minuti", , , , , , , True)
                SetPrintFieldValue("COLL.TOTPESO", 14, 26, 19.5, 26.8, , , 20, "Totale Peso (Kg.)", , , , , , , True)

        End Select
    End Sub

    '*********************************************************
    'OBBLIGATORIA: Imposta i valori di default delle singole righe
    '*********************************************************
    Protected Overrides Sub Print_LoadModuleCollection_Detail_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)
        ' Defines the row columns of the printed detail area. The machining fields have positions
        ' 1 to 7; the product and quantity fields use position 0.
        SetPrintFieldValue("DETAIL.DM_MINLAV", 1, 0, 0, 0, , , 6, "Minuti", , , , , , , , , , True, True)
        SetPrintFieldValue("DETAIL.DM_PROGRAMMA", 2, 0, 0, 0, , , 20, "Programma", , , , , , , , , , True, True)
        SetPrintFieldValue("DETAIL.DM_LUNGH", 3, 0, 0, 0, , , 10, "Lungh.(mm)", , , , , , , , , , True, False)
        SetPrintFieldValue("DETAIL.DM_LARGH", 4, 0, 0, 0, , , 10, "Largh.(mm)", , , , , , , , , , True, False)
        SetPrintFieldValue("DETAIL.DM_ALT", 5, 0, 0, 0, , , 10, "Alt.(mm)", , , , , , , , , , True, False)
        SetPrintFieldValue("DETAIL.DM_PESO", 6, 0, 0, 0, , , 8, "Peso Kg.", , , , , , , , , , True, False)
        SetPrintFieldValue("DETAIL.DM_NOTE", 7, 0, 0, 0, , , 20, "Note", , , , , , , , , , True, True)


        SetPrintFieldValue("DETAIL.DM_CODPROD", 0, 0, 0, 0, , , 18, "Cod.Articolo", , , , , , , , , , True, True)
        SetPrintFieldValue("DETAIL.DM_VARPROD", 0, 0, 0, 0, , , 4, "Var.", , , , , , , , , , True, True)
        SetPrintFieldValue("DETAIL.DM_UNMIS", 0, 0, 0, 0, , , 3, "U.M", , , , , , , , , , True, True)
        SetPrintFieldValue("DETAIL.DM_QTA", 0, 0, 0, 0, , , 6, "Quant.", , , , , , , , , , True, False)

    End Sub

End Class
