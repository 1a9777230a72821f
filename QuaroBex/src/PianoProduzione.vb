' Represents a production plan: a header record in MM_PPROD_T with its detail rows held in
' PianiProduzione_Righe, read and written through the DBClass base via the TrattaListaChiavi and
' TrattaListaCampi field maps. The constructor can join a parent's transaction, read the header,
' load the rows and fill a WPF list view, in that order. When saving, Salva_SettaProprietaClasse
' assigns a number if needed and derives Eseguito from the rows. It then rebuilds the plan's stock
' commitments. It deletes every "P" commitment for this plan number and reinserts one per
' component of each row not yet executed, exploding a bill of materials (size/colour or simple) or
' a work cycle. Note lines starting with "<CH>" can swap a component for an alternative code while
' a shared remaining quantity lasts.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBBase
Imports ClsB_BaseUC
Imports ClsB_BaseUC.WPF_Geax
Imports LormeTo
Imports LormeTo.Gea

Partial Public Class PianoProduzione
    Inherits DBClass

    ''' <summary>
    ''' Detail table name; the queries below write the MM_PPROD_D table name literally rather than
    ''' reading it from here.
    ''' </summary>
    Private Table_Details_Righe As String = "MM_PPROD_D"
    ''' <summary>
    ''' Plan number and only primary key (TM_NUMERO); zero means not yet saved, and a number is
    ''' assigned on save.
    ''' </summary>
    Protected W_Numero As Long
    'Testata
    Public DataMov As Date
    Public MagazProv As String
    Public MagazProv_Desc As String
    Public Progetto As String
    Public Progetto_Desc As String
    Public Eseguito As Boolean
    Public DescriPiano As String
    Public Note As String

    ''' <summary>
    ''' Initialised to False here; nothing below changes it.
    ''' </summary>
    Private IgnoraDGMInScritturaDettagli As Boolean = False

    'Righe
    Public PianiProduzione_Righe As New Collection
    ''' <summary>
    ''' Row template passed to the list view and field-caption helpers so they know the detail row's
    ''' field layout.
    ''' </summary>
    Public PianiProduzione_Riga_Current As PianiProduzione_Riga
    ''' <summary>
    ''' Kept as Object; when it is Nothing, RefreshListView_Righe does nothing at all.
    ''' </summary>
    Private PianiProduzione_Righe_LV As Object = Nothing
    ''' <summary>
    ''' Column whitelist for the list view; Nothing means show every column.
    ''' </summary>
    Public PianiProduzione_Righe_LV_SoloCampi() As String = Nothing

    'Gestione Stampa
    Private sModuloStampa As String = "PianoProduzione"
    ''' <summary>
    ''' Set whenever deleting or inserting a commitment fails, or Salva_Impegnato throws; reset at
    ''' the start of each Salva_Impegnato run.
    ''' </summary>
    Private BErroreSuInsertImpegnato As Boolean = False

    Private W_DATA As Date = Now

    '-----------------------------------------------------------------------------------------------
    'Motivo: gestione simulazione RDO fornitori dopo raccolta ordini clienti (cicli a due tempi)
    '-----------------------------------------------------------------------------------------------
    Public PianiProduzione_Simula_RigheOrdCli As New Collection
    ''' <summary>
    ''' Filled elsewhere in the class; Salva_Impegnato below neither reads nor writes these
    ''' simulation collections.
    ''' </summary>
    Public PianiProduzione_Simula_RigheDaOrdinare As New Collection
    Private Simula_CambioComponenti As String = ""
    Public Simula_Diagnostico As String = ""
    '-----------------------------------------------------------------------------------------------

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' The key maps to W_Numero with default 0, so the base class sees an unnumbered plan until
        ' Salva_SettaProprietaClasse assigns one.
        TrattaCampi(TIPO, Me.ListPrimaryKeys, "TM_NUMERO", W_Numero, 0, 10, "ID")
    End Sub

    ''' <summary>
    ''' Unused placeholder parameters keep the positional signature, so callers passing six
    ''' arguments still bind the list view last.
    ''' </summary>
    <CLSCompliant(False)> _
    Sub New(Optional ByVal Numero As Long = 0, _
            Optional ByVal LoadDetails As Boolean = False, _
            Optional ByVal NOT_USED As Object = Nothing, _
            Optional ByVal ClsFather As DBClass = Nothing, _
            Optional ByVal NOTUSED_2 As Object = Nothing, _
            Optional ByVal iPianiProduzione_Righe_LV As ClsB_BaseUC.UCWPF_SuperListView = Nothing)

        ' Sharing the parent's transaction object lets the plan be saved in the same unit of work
        ' as the calling document.
        If Not ClsFather Is Nothing Then
            Me.SetTransactionObject(ClsFather)
        End If

        '!! per modifiche alla classe Base !!
        '_____________________________________
        Me.SetPropertiesDefault()

        'Gestione Db
        Me.Table = "MM_PPROD_T"

        'Valavori di KEY_CLASSE
        W_Numero = Numero

        ' Built before a number is assigned, so a new plan is described as "N.Int.0".
        DescrizioneOggettoDBClass = "Piano Produzione N.Int." & W_Numero

        ' Only an existing plan is read; with Numero = 0 the fields keep their declared defaults.
        If W_Numero <> 0 Then
            Me.ReadTable()
        End If

        ' Rows are loaded with every column here, and related details only after the rows exist,
        ' because they hang off the rows.
        If LoadDetails Then

            'Carica Righe del Piano
            LoadPianiProduzione_Righe(0, "*")
            'Carica Dettagli Selezionati (tabelle correlate)
            Me.CaricaDettagliPianoProduzione_Riga()

        End If

        ' The list view is attached last. Passing (False, False) reloads the rows with the reduced
        ' column set before binding, so the rows loaded above are replaced.
        PianiProduzione_Righe_LV = iPianiProduzione_Righe_LV
        If Not PianiProduzione_Righe_LV Is Nothing Then
            Me.RefreshListView_Righe(False, False)
        End If

    End Sub

    ''' <summary>
    ''' With the defaults (True, False) only the bound data set is refreshed and the row collection
    ''' is left as it is.
    ''' </summary>
    Public Sub RefreshListView_Righe(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)

        ' "*" is kept only when TuttiICampi is True; otherwise the select adds the article
        ' description from MA_ANAG to every detail column.
        Dim wCAMPI As String = "*"
        If Not PianiProduzione_Righe_LV Is Nothing Then
            If TuttiICampi Then
                PianiProduzione_Righe_LV_SoloCampi = Nothing
            Else
                PianiProduzione_Righe_LV_SoloCampi = New String() {"MM_CAUSALE_LAVORAZIONE", "MM_TIPO_LAVORAZIONE", "MM_CODART", "MA_DESCRI", "MM_VAR", "MM_QTA", "MM_QTA_TC", "MM_PRIORITA", "MM_DALRIVIK", "MM_TERZISTA", "MM_ESEGUITO"}
                wCAMPI = "MM_PPROD_D.*, MA_ANAG.MA_DESCRI "
            End If


            ' Reloading the collection is needed when rows were added or removed in memory; a
            ' data-set-only refresh would not show them.
            If Not ReloadDataSetOnly Then
                'Carica la collection delle righe ms le tolgo dalla lista le key non standard
                Me.IgnoreLinkTableDetails = False
                ' Link-table details are re-enabled first so the reload joins MA_ANAG, which
                ' supplies the MA_DESCRI column named in the whitelist.
                LoadPianiProduzione_Righe(0, wCAMPI)
            End If
            ' The current-row template and the whitelist decide which columns appear; a Nothing
            ' whitelist shows them all.
            LoadWPFListView_Details(PianiProduzione_Righe_LV, PianiProduzione_Righe, PianiProduzione_Riga_Current, PianiProduzione_Righe_LV_SoloCampi, ReloadDataSetOnly)

        End If

    End Sub

    ' 20110414 Nuovo Caricamento Liste Colonne Fisse 
    <CLSCompliant(False)> _
    Public Sub RefreshListView_Righe_FixedColumn(ByVal WPF_SuperListView As UCWPF_SuperListView, ByVal WhereOption As String)

        ' Stored in the shared current list view so the caption step at the end applies to this
        ' control.
        CurrentWPF_ListView = WPF_SuperListView

        Me.IgnoreLinkTableDetails = False

        Dim [SELECT] As String
        ' WhereOption is appended verbatim after the join, so it must start with its own WHERE or
        ' ORDER BY keyword.
        [SELECT] = "SELECT MM_PPROD_D.*, MA_ANAG.MA_DESCRI " & ComponiFromJoinPianiProduzione_Righe(True) & " " & WhereOption

        ' A dedicated reader is opened, bound and closed here, so the control keeps only the data
        ' set, not a connection.
        Dim _DBReader As New DBMaster
        _DBReader.Open("", Nothing, [SELECT])
        CurrentWPF_ListView.SetControl(_DBReader.DS)
        _DBReader.Close()
        _DBReader = Nothing

        ' Captions are applied after the data is bound, using the row template's field
        ' descriptions.
        TrattaDettagliListaCampi(TipoTrattaCampi.LoadListViewCaption, PianiProduzione_Riga_Current)

    End Sub

    ''' <summary>
    ''' Each call maps a column to a member with default value, length and caption; the same list
    ''' serves load, save and display, depending on TIPO.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        ' A new plan defaults to today's date, without a time part.
        TrattaCampi(TIPO, ListFields, "TM_DATA", DataMov, Now.Date, 10, "Data" & vbCrLf & "Data in cui è stato generato il piano di produzione")
        TrattaCampi(TIPO, ListFields, "TM_MAGAZ", MagazProv, GetGBL_MAGAZ, 5, "Cod.Mag.Provenienza" & vbCrLf & "Magazzino Prelievo Componenti")
        ' These two description fields come from AN_ANAG and TA_PROGETTI, which ComponiFromJoin
        ' joins on the magazine and project codes.
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", MagazProv_Desc, "", 30, "Magazzino Provenienza", "AN_ANAG", "", True)
        TrattaCampi(TIPO, ListFields, "TM_PROGETTO", Progetto, "", 10, "Cod.Progetto" & vbCrLf & "Il progetto serve per collegare tra loro diversi documenti" & vbCrLf & "Per un'impresa edile il progetto può essere un cantiere, per una società informatica un software, ecc." & vbCrLf & "Serve anche per il raggruppamento di entrate e uscite al fine di determinare un budget" & vbCrLf & "Può essere usato in modo differente in base alla metodologia adottata in azienda" & vbCrLf & "E' liberamente gestibile dall'azienda utente secondo proprie regole commerciali")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Progetto_Desc, "", 30, "Progetto", "TA_PROGETTI", "", True)
        TrattaCampi(TIPO, ListFields, "TM_DESCRI", DescriPiano, "", 50, "Descrizione" & vbCrLf & "Descrizione sintetica del piano di produzione")
        TrattaCampi(TIPO, ListFields, "TM_NOTE", Note, "", 32000, "Note" & vbCrLf & "Note associate al piano di produzione")
        TrattaCampi(TIPO, ListFields, "TM_ESEGUITO", Eseguito, False, 5, "Eseguito" & vbCrLf & "Indica che tutto il piano di produzione è stata eseguita")
        ' Operator and last-change time are overwritten on every save by
        ' Salva_SettaProprietaClasse, so their defaults matter only on load.
        TrattaCampi(TIPO, ListFields, "TM_OPERATORE", Operatore)
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now)

    End Sub

    ''' <summary>
    ''' Produces "FROM MM_PPROD_T" followed by joins to AN_ANAG (on the magazine code) and
    ''' TA_PROGETTI (on the project code), which supply the two description fields.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String

        Dim wFrom As String

        '10/05/2007 l'ultimo parametro del ComponiFromJoin_... è un
        'controllo per verificare che la tabella di link abbia tante righe quante ne ha la tabella principale.
        'Questo controllo esplode con i progetti, i piani produzione e le lavorazioni, ma mal che vada se una 
        'detail link tabel relation non la inserisco, mi ritorna un dato nullo, per ora è più sicuro tenerlo ad uno
        'poi se veramente si vuole, si può togliere il controllo note ecc....

        wFrom = Me.Table

        ' Each call wraps the running FROM text, so join order follows call order; the project
        ' join is added on top of the magazine join.
        wFrom = ComponiFromJoin_TestLinkTable_Master(wFrom, "AN_ANAG", Me.Table & ".TM_MAGAZ = AN_ANAG.AN_COD")

        wFrom = ComponiFromJoin_TestLinkTable_Master(wFrom, "TA_PROGETTI", Me.Table & ".TM_PROGETTO = TA_PROGETTI.TA_COD")

        wFrom = "FROM " & wFrom

        Return wFrom

    End Function

    ''' <summary>
    ''' Runs before the header is written: it fixes the number, defaults, Eseguito and audit fields,
    ''' then rebuilds commitments and orders.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        'Inizializzazione Proprieta
        If W_Numero = 0 Then
            ' A zero result from the counter is treated as a failed command just below, and the
            ' save stops before any commitment is touched.
            W_Numero = AssegnaProgr()
        End If
        If W_Numero = 0 Then
            'errore assegnazione numeratore
            Return ErrInt.DbCommandFailed
        End If

        'Tratta Campi su Aggiungi
        If Conv(MagazProv, VariantType.String) = "" Then MagazProv = GetGBL_MAGAZ()

        ' The plan counts as executed only if every row is; an empty row collection leaves it
        ' True. For example, three rows with one not executed give False.
        Eseguito = True
        Try
            If PianiProduzione_Righe.Count > 0 Then
                Dim wROW As PianiProduzione_Riga
                For Each wROW In PianiProduzione_Righe
                    If Not wROW.Eseguito Then
                        Eseguito = False
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        ' Stamped here rather than in the field map, so every save records the current operator
        ' and time.
        Operatore = GetSiglaOperatore()
        DataUltMod = Now

        'Salvo/Aggiorno Impegnato e DDT e OC
        Salva_Impegnato()
        ' Commitments are rebuilt before orders are updated.
        Salva_AggiornaOrdini()

    End Function

    ''' <summary>
    ''' The delete-then-reinsert order keeps one set of "P" commitments per plan. Executed rows are
    ''' skipped, so their commitments disappear on the next save.
    ''' </summary>
    Sub Salva_Impegnato()
        'Se il piano di produzione è attivo, salva l'impegnato

        Dim wNote_CambioComponenti As String
        Dim tIMPEG As Impegnato
        Dim wROW As PianiProduzione_Riga
        ' A local copy of the notes is consumed as substitutions happen; the Note field itself is
        ' never changed here.
        wNote_CambioComponenti = Note
        Try

            BErroreSuInsertImpegnato = False
            tIMPEG = New Impegnato("P", W_Numero, Me)
            ' A failed delete is recorded but does not stop the reinsertion.
            If tIMPEG.Elimina_Impegnato("P", W_Numero) <> 0 Then
                BErroreSuInsertImpegnato = True
            End If
            If PianiProduzione_Righe.Count > 0 Then

                For Each wROW In PianiProduzione_Righe

                    If Not wROW.Eseguito Then

                        Dim WMAGAZ_IMPE As String
                        ' Components are committed in the plan's source magazine unless the row
                        ' names a subcontractor, whose code then serves as the magazine.
                        WMAGAZ_IMPE = MagazProv
                        If Conv(wROW.Terzista, VariantType.String) <> "" Then
                            WMAGAZ_IMPE = Conv(wROW.Terzista, VariantType.String)
                        End If

                        Dim wMaga As Maga = GetMagaPiuDettagli(wROW.Art)

                        ' Causal "A" explodes the article's bill of materials. The size/colour
                        ' variant is tested first, so an article with both kinds uses the
                        ' size/colour one.
                        If wROW.CAUSALE_LAVORAZIONE = "A" Then

                            If wMaga.HasDistintaBase_TC() Then
                                '************************
                                ' GESTIONE DISTINTA TAGLIE/COLORI
                                '************************
                                If wROW.QtaPP.Qta > 0 Then

                                    Dim wMagaComponente As Maga = New Maga(wROW.Art)
                                    Dim wTaglieColoriTaglie As TaglieColori = New TaglieColori("T", wMagaComponente.TC_Taglie)
                                    Dim wTaglieColoriColori As TaglieColori = New TaglieColori("C", wMagaComponente.TC_Colori)
                                    ' Colours give the grid rows and sizes the columns; for
                                    ' example, 2 colours and 3 sizes means 6 cells are read from
                                    ' the tab-separated Qta_TC text.
                                    Dim NumRigheT As Integer = wTaglieColoriColori.TaglieColori_Righe.Count
                                    Dim NumColT As Integer = wTaglieColoriTaglie.TaglieColori_Righe.Count

                                    Dim i As Integer = 0
                                    Dim j As Integer = 0

                                    For i = 1 To NumRigheT
                                        For j = 1 To NumColT

                                            Dim wQTA As Single
                                            ' Empty cells give zero and are skipped, so only
                                            ' ordered size/colour combinations create commitments.
                                            wQTA = CSng(CampoMemoRigaColonna(wROW.QtaPP.Qta_TC, i, j, vbTab))
                                            If wQTA <> 0 Then

                                                ' The per-cell bill is looked up with the size index
                                                ' j and colour index i, matching the grid read just
                                                ' above.
                                                Dim wDistinta_TC As Distinta_TC = New Distinta_TC(wROW.Art, "", j, i)

                                                Dim wDistinta_TC_DistintaBase As Distinta_TC_DistintaBase

                                                For Each wDistinta_TC_DistintaBase In wDistinta_TC.DistintaBases

                                                    If wDistinta_TC_DistintaBase.ScaricareComponente Then
                                                        Dim wPP_Quantita As GEA_Quantita

                                                        ' Component quantity is the cell quantity times the
                                                        ' bill quantity, rounded. For example, 4 pieces
                                                        ' times 0.5 gives 2.
                                                        wPP_Quantita.Qta = Arrotonda(wDistinta_TC_DistintaBase.Qta * wQTA)
                                                        wPP_Quantita.Qta_TC = GEAQTA_Moltiplica(wDistinta_TC_DistintaBase.Qta_TC, wQTA)
                                                        wPP_Quantita.UnMis = wROW.QtaPP.UnMis

                                                        '-----------------------------------------------------------------------------------------------
                                                        'Motivo: gestione simulazione RDO fornitori dopo raccolta ordini clienti (cicli a due tempi)
                                                        '-----------------------------------------------------------------------------------------------
                                                        If InStr(wNote_CambioComponenti, "<CH>") > 0 Then
                                                            ' When the argument can be written back, a matching
                                                            ' "<CH>" note replaces the component code through
                                                            ' ByRef before the insert below uses it.
                                                            Salva_Impegnato_VerificaCambioComponente(wNote_CambioComponenti, wDistinta_TC_DistintaBase.CodFiglio, wPP_Quantita.Qta)
                                                            'Se ho letto <CH> nella pianificazione delle RDO le note saranno caricate con questa istr.
                                                            'Qua in pratica sto eseguendo due volte la stessa operazione perchè il metodo che viene richiamamto fa sia le simulazioni che le operazioni "di verità"
                                                        End If
                                                        '-----------------------------------------------------------------------------------------------

                                                        If tIMPEG.InserisciRiga(DataMov, WMAGAZ_IMPE, wDistinta_TC_DistintaBase.CodFiglio, wDistinta_TC_DistintaBase.VarFiglio, wPP_Quantita, wROW.Art, wROW.Var, wROW.QtaPP, wROW.RifOrd) <> 0 Then
                                                            ' An insert failure is recorded and the loop
                                                            ' continues with the next component.
                                                            BErroreSuInsertImpegnato = True
                                                        End If
                                                    End If

                                                Next

                                            End If

                                        Next

                                    Next

                                End If

                            ElseIf wMaga.HasDistintaBase() Then
                                '************************
                                ' GESTIONE DISTINTA SEMPLICE
                                '************************

                                If wROW.QtaPP.Qta > 0 Then

                                    ' Accessory components chosen on the row are added to the
                                    ' article's bill, so they are committed too.
                                    Dim wDistintaBases As Collection = wMaga.DistintaBases

                                    wDistintaBases = AggiungiComponentiAccessoriAdElenco(wDistintaBases, wROW.ComponentiAccessori)
                                    Dim wDistintaBase As Maga_DistintaBase
                                    For Each wDistintaBase In wDistintaBases
                                        If wDistintaBase.ScaricareComponente Then
                                            Dim wPP_Quantita As GEA_Quantita

                                            ' For example, a row of 10 pieces using 2.5 per piece
                                            ' commits 25 of that component.
                                            wPP_Quantita.Qta = Arrotonda(wROW.QtaPP.Qta * wDistintaBase.Qta)
                                            wPP_Quantita.Qta_TC = GEAQTA_Moltiplica(wROW.QtaPP.Qta_TC, wDistintaBase.Qta)
                                            wPP_Quantita.UnMis = wROW.QtaPP.UnMis

                                            '-----------------------------------------------------------------------------------------------
                                            'Motivo: gestione simulazione RDO fornitori dopo raccolta ordini clienti (cicli a due tempi)
                                            '-----------------------------------------------------------------------------------------------
                                            If InStr(wNote_CambioComponenti, "<CH>") > 0 Then
                                                ' Same substitution as in the size/colour branch;
                                                ' the shared notes copy carries the reduced
                                                ' remaining quantity to later components and rows.
                                                Salva_Impegnato_VerificaCambioComponente(wNote_CambioComponenti, wDistintaBase.CodFiglio, wPP_Quantita.Qta)
                                                'Se ho letto <CH> nella pianificazione delle RDO le note saranno caricate con questa istr.
                                                'Qua in pratica sto eseguendo due volte la stessa operazione perchè il metodo che viene richiamamto fa sia le simulazioni che le operazioni "di verità"
                                            End If
                                            '-----------------------------------------------------------------------------------------------

                                            If tIMPEG.InserisciRiga(DataMov, WMAGAZ_IMPE, wDistintaBase.CodFiglio, "", wPP_Quantita, wROW.Art, wROW.Var, wROW.QtaPP, wROW.RifOrd) <> 0 Then
                                                ' The component variant is always left empty in the
                                                ' simple bill branch.
                                                BErroreSuInsertImpegnato = True
                                            End If
                                        End If
                                    Next

                                End If

                            End If

                        End If 'If wROW.CAUSALE_LAVORAZIONE = "A" Then

                        ' Causal "C" commits material for each cycle phase whose variant matches
                        ' the row's processing type.
                        If wROW.CAUSALE_LAVORAZIONE = "C" Then

                            If wMaga.HasCiclo() Then

                                ' The counter advances on every phase, matching or not, so the
                                ' first-phase case applies only when phase 1 itself matches.
                                Dim wict As Integer = 0
                                ' Each phase consumes the article in the variant produced by the
                                ' previous phase, which is tracked here.
                                Dim wvariante_prec As String = ""

                                For Each wCicloLav As Maga_CicliLavorazione In wMaga.CicliLavoraziones

                                    wict = wict + 1

                                    If Conv(wCicloLav.Variante, VariantType.String) = Conv(wROW.TIPO_LAVORAZIONE, VariantType.String) Then

                                        ' By default the row's own article and quantity are
                                        ' committed at the previous phase's variant.
                                        Dim wArt As String = wROW.Art
                                        Dim wVar As String = wvariante_prec
                                        Dim wSingleQta As GEA_Quantita = wROW.QtaPP

                                        ' A first phase has no previous variant. An article with a
                                        ' bill consumes itself in the raw-material variant;
                                        ' otherwise the derived article and its fixed quantity are
                                        ' consumed, in that article's first unit.
                                        If wict = 1 Then
                                            If wMaga.HasDistintaBase Then
                                                '*** carica il "Grezzo" 
                                                wArt = wROW.Art
                                                wVar = GBL_VARIANTE_GREZZO
                                            Else
                                                wArt = wMaga.Cicli_Deriv_Cod
                                                wVar = wMaga.Cicli_Deriv_Var
                                                wSingleQta.Qta = wMaga.Cicli_Deriv_Qta
                                                ' The size/colour quantity is replaced by the plain
                                                ' derived quantity as text.
                                                wSingleQta.Qta_TC = CStr(wMaga.Cicli_Deriv_Qta)

                                                Dim wMagaRead As New MagaRead(wArt)
                                                wSingleQta.UnMis = wMagaRead.UnMis1

                                            End If
                                        End If

                                        '-----------------------------------------------------------------------------------------------
                                        'Motivo: gestione simulazione RDO fornitori dopo raccolta ordini clienti (cicli a due tempi)
                                        '-----------------------------------------------------------------------------------------------
                                        If InStr(wNote_CambioComponenti, "<CH>") > 0 Then
                                            ' wArt is a local, so a substitution here always
                                            ' changes the article committed by the insert below.
                                            Salva_Impegnato_VerificaCambioComponente(wNote_CambioComponenti, wArt, wSingleQta.Qta)
                                            'Se ho letto <CH> nella pianificazione delle RDO le note saranno caricate con questa istr.
                                            'Qua in pratica sto eseguendo due volte la stessa operazione perchè il metodo che viene richiamamto fa sia le simulazioni che le operazioni "di verità"
                                        End If
                                        '-----------------------------------------------------------------------------------------------

                                        If tIMPEG.InserisciRiga(DataMov, WMAGAZ_IMPE, wArt, wVar, wSingleQta, wROW.Art, wROW.Var, wROW.QtaPP, wROW.RifOrd) <> 0 Then
                                            ' Each commitment row also records the parent article,
                                            ' variant, planned quantity and order reference for
                                            ' tracing.
                                            BErroreSuInsertImpegnato = True
                                        End If
                                    End If

                                    ' Updated after the match test, so the next phase sees this
                                    ' phase's variant as its input.
                                    wvariante_prec = Conv(wCicloLav.Variante, VariantType.String)
                                Next

                            End If

                        End If

                    End If ' If Not wROW.Eseguito Then
                Next

            End If 'If PianiProduzione_Righe.Count > 0 Then

        Catch ex As Exception
            ' Any exception ends the rebuild with the flag set; commitments inserted before it
            ' remain.
            BErroreSuInsertImpegnato = True
        End Try

    End Sub

    ''' <summary>
    ''' Scans "&lt;CH&gt;;quantity;code;alternative" lines in the notes. The first line whose code
    ''' matches and whose remaining quantity covers Qta swaps CodComp for the alternative and lowers
    ''' that line's quantity by Qta. For example, "&lt;CH&gt;;10;A;B" with code A and Qta 4 becomes
    ''' "&lt;CH&gt;;6;A;B", and CodComp becomes B.
    ''' </summary>
    Sub Salva_Impegnato_VerificaCambioComponente(ByRef wNote_CambioComponenti As String, ByRef CodComp As String, Qta As Single)
        'Compongo proposte RDO
        '---------------------

        Try

            ' Both lines and columns are read through the memo helpers, with ";" as the column
            ' separator for each line.
            Dim wNrighe As Integer = NRigheCampoMemo(wNote_CambioComponenti)
            Dim wNewEL As String = ""
            Dim wxwr As Integer

            '<CH>;15,00;05348;CSVMATASATO
            For wxwr = 1 To wNrighe
                Dim _Row As String
                ' Lines that do not start with "<CH>" pass through unchanged, so the rebuilt notes
                ' keep every line.
                _Row = Conv(RigaCampoMemo(wNote_CambioComponenti, wxwr), VariantType.String)
                'Ricostruisco la riga di risposta
                If CampoMemoRigaColonna(_Row, 1, 1, ";") = "<CH>" Then
                    ' A non-numeric quantity column raises an exception; the empty Catch then
                    ' leaves the notes and the code unchanged.
                    Dim wQta As Single = CampoMemoRigaColonna(_Row, 1, 2, ";")
                    Dim wCodComp As String = CampoMemoRigaColonna(_Row, 1, 3, ";")
                    Dim wCodAlt As String = CampoMemoRigaColonna(_Row, 1, 4, ";")
                    ' After a swap, later lines are compared against the alternative code, so a
                    ' line for that code can replace it again.
                    If Conv(wCodComp, VariantType.String) = Conv(CodComp, VariantType.String) Then
                        ' A line whose remaining quantity is below Qta is skipped, so a component
                        ' is replaced only while the alternative still has enough quantity left.
                        If Conv(wQta, VariantType.Single) >= Conv(Qta, VariantType.Single) Then
                            'Ho trovato la riga in cui faccio sostituzione quindi sarà quella
                            CodComp = wCodAlt
                            _Row = "<CH>;" + Conv(CSng(Conv(wQta, VariantType.Single) - Conv(Qta, VariantType.Single)), VariantType.String) + ";" + Conv(wCodComp, VariantType.String) + ";" + Conv(wCodAlt, VariantType.String)
                        End If
                    End If
                End If
                ' Each line is re-terminated with a line break, so the rebuilt notes end with one
                ' even if the original did not.
                wNewEL = wNewEL & _Row & vbCrLf
            Next
            ' Written back through ByRef, so the caller's notes copy carries the reduced
            ' quantities into the next component and row.
            wNote_CambioComponenti = wNewEL

        Catch ex As Exception
        End Try

    End Sub

End Class
