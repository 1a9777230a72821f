' Reads, edits, validates and saves one warehouse stock movement, stored as a header row in
' MM_TMOV and detail rows in MM_MOV, and also provides stock reports, CSV imports, order-based
' imports and serial-number lookups. The DBClass base drives reading and saving, calling back into
' the overrides here for the key list, the header field list, the row field list, the joins,
' header and row validation, and a per-save step that splits rows by load or unload direction.
' W_Numero, the MovimentiMagazzino_Righe collection and the wOld* snapshot are shared across these
' methods. The expected order is: construct (optionally with rows), change fields or rows, then
' call Salva. Salva compares the header with the snapshot taken in New to decide whether the rows
' must be rewritten.
Imports ClsB_Base
Imports ClsB_Base.Printer
Imports ClsB_BaseUC
''' <summary>
''' The class holds one movement: public header members, plus a collection of
''' MovimentiMagazzino_Riga rows. The protected W_Numero holds the internal number; it is the only
''' primary key, stored as TM_NUMERO on the header and as MM_NUMERO on each row. A W_Numero of 0
''' means no number has been assigned yet: New skips the read, and Salva_SettaProprietaClasse draws
''' a new progressive.
''' </summary>
Public Class MovimentoMagazzino : Inherits ClsB_Base.DBClass
    ''' <summary>
    ''' MM_MOV is the row table used by the row load, save, delete and join builders, and the tag
    ''' compared with CurrentTableDatails and with the Tabella argument in the detail hooks.
    ''' Changing it changes which branch those hooks take.
    ''' </summary>
    Dim Table_Details_Righe As String = "MM_MOV" ' Tabella Driving del Child

    ' ***************************************************************************
    ' **** CAMPI TABELLA ********************************************************
    ' ***************************************************************************
    '  Primary Key 

    Protected W_Numero As Long         'N.Progr. 
    ''' <summary>
    ''' Salva truncates this value to the date part. Validation rejects dates before the configured
    ''' closing date and before 1 January 2001. The row mapping also writes it into each row as
    ''' MM_DATAMOV.
    ''' </summary>
    Public DataMov As Date     ' Data Movimento
    ''' <summary>
    ''' External document reference. Serie, Numero and Data map to TM_TIPODOC, TM_NUMDOC and
    ''' TM_DATADOC on the header, and the row mapping repeats them as MM_TIPODOC, MM_NUMDOC and
    ''' MM_DATADOC.
    ''' </summary>
    Public NumDoc As GEA_Numero_Esterno        ' Numero fattura
    ''' <summary>
    ''' Salva_EseguiMetodiClasseDettagli looks up this code to get the Carico and Scarico flags, and
    ''' zeroes the disabled direction in the rows. A change from wOldCausale makes Salva rewrite the
    ''' rows, because the row mapping stores this value in MM_CAUSALE.
    ''' </summary>
    Public Causale As String        ' Cod.Causale
    ''' <summary>
    ''' Filled from TA_CAUSALE.TA_DESCRI through the join in ComponiFromJoin, not from a TM_ column.
    ''' </summary>
    Public Causale_Desc As String
    ''' <summary>
    ''' Source location. On save, rows with an unload quantity are placed here.
    ''' Salva_SettaProprietaClasse replaces an empty value with the default warehouse.
    ''' </summary>
    Public MagazProv As String        ' Cod.Magazzino provenienza
    ''' <summary>
    ''' Read through the AN_ANAG join on TM_PROV.
    ''' </summary>
    Public MagazProv_Desc As String        ' Cod.Magazzino provenienza
    ''' <summary>
    ''' Destination location. On save, rows with a load quantity are placed here, and MagazProv is
    ''' stored as their counterpart in MM_CONMAGAZ.
    ''' </summary>
    Public MagazDest As String        ' Cod.Magazzino destinazione
    ''' <summary>
    ''' Read through the alias AN_ANAG_DE. The alias is needed because AN_ANAG is already joined for
    ''' the source warehouse.
    ''' </summary>
    Public MagazDest_Desc As String        ' Cod.Magazzino destinazione
    ''' <summary>
    ''' Project code. CreaAssemblaggioLivello1 passes it on to the assembly document it creates.
    ''' </summary>
    Public Progetto As String       ' Codice Progetto
    ''' <summary>
    ''' Description read from TA_PROGETTI through the join in ComponiFromJoin.
    ''' </summary>
    Public Progetto_Desc As String
    ''' <summary>
    ''' Header notes, up to 32000 characters. When the header is joined, rows see this column as
    ''' TM_NOTE ("Note Testata").
    ''' </summary>
    Public Note As String        ' Note
    ''' <summary>
    ''' Print layout name that Stampa passes to Print.
    ''' </summary>
    Dim sModuloStampa As String = "MovimentoMagazzino" ' nome file di stampa

    ' ***************************************************************************
    ' **** CAMPI DETTAGLI *******************************************************
    ' ***************************************************************************
    Public MovimentiMagazzino_Righe As New Collection ' Collection di contenimento dei Dettagli
    ''' <summary>
    ''' Working row that the base class fills while it reads, writes or displays rows one at a time.
    ''' It is handed to ReadTableDetails, WriteRecordsDetails and LoadWPFListView_Details together
    ''' with the collection.
    ''' </summary>
    Public MovimentiMagazzino_Riga_Current As MovimentiMagazzino_Riga
    ''' <summary>
    ''' Set by Load_Details when a list view is supplied. While it stays Nothing,
    ''' RefreshListView_Righe does nothing.
    ''' </summary>
    Private MovimentiMagazzino_Righe_LV = Nothing ' ListView di destinazione dei Dettagli
    ''' <summary>
    ''' Column restriction last applied to the list view. RefreshListView_Righe sets it to the seven
    ''' columns of GetSoloCampiMAGA02_Righe, or to Nothing to show all columns.
    ''' </summary>
    Public MovimentiMagazzino_Righe_LV_SoloCampi() As String = Nothing ' Solo questi campi se diverso da Nothing

    Private W_DATA As Date = Now      ' necessario per ricordarsi il valore del campo DATA'

    ''' <summary>
    ''' Snapshot of Causale, MagazProv and MagazDest. In this class it is set only at the end of
    ''' New. Salva compares the current values with it case-insensitively; any difference forces the
    ''' rows to be rewritten, because these values are copied into the rows on save.
    ''' </summary>
    Public wOldCausale As String
    Public wOldMagazProv As String
    Public wOldMagazDest As String

    ' ***************************************************************************
    ' *** Trattamento centralizzato lista campi chiave **************************
    ' ***************************************************************************
    Protected Overrides Sub TrattaListaChiavi(TIPO As TipoTrattaCampi)
        ' TM_NUMERO, bound to W_Numero with length 10 and label "ID", is the single key field. The
        ' same call serves every TIPO the base class passes, so the key is declared only here.
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys,
                                      "TM_NUMERO", W_Numero, , 10,
                                      "ID"
                                     )
    End Sub

    ' ***************************************************************************
    ' ******* SUB NEW (inizializz. variabili) ***********************************
    ' ***************************************************************************
    <CLSCompliant(False)> _
    Sub New(Optional ByVal Numero As Long = 0 _
            , Optional LoadDetails As Boolean = False _
            , Optional ByVal NOTUSED_1 As Object = Nothing _
            , Optional ByVal ClsFather As DBClass = Nothing _
            , Optional ByVal NOTUSED_2 As Object = Nothing _
            , Optional ByVal ListViewWpf_MovimentoMagazzino_Riga As UCWPF_SuperListView = Nothing _
            )
        MyBase.New()
        ' The caller's transaction is attached before anything is read, so ReadTable and
        ' Load_Details run on the caller's connection rather than a separate one.
        If Not ClsFather Is Nothing Then Me.SetTransactionObject(ClsFather) ' Passaggio it della connection altrui
        ' Defaults are applied before the table name is set and before ReadTable. With Numero 0
        ' the object therefore stays a blank new movement.
        Me.SetPropertiesDefault() ' Inizializza a vuoto tutte le variabili in base al Dizionario

        Me.Table = "MM_TMOV"

        W_Numero = Numero

        ' Built from the number as passed, so a new movement is described with 0.
        DescrizioneOggettoDBClass = "Movimento Magazzino N.Int." & W_Numero

        ' A zero number skips the read; the header members keep the defaults set above.
        If W_Numero <> 0 Then
            MyBase.ReadTable()
        End If

        ' Caricamento dettagli opzionali e richiamo da un documento
        If LoadDetails Then
            ' Rows are read through WhereMovimentiMagazzino_Righe. Unless WhereClause is set, with
            ' Numero 0 this queries rows whose MM_NUMERO is 0.
            Load_Details(ListViewWpf_MovimentoMagazzino_Riga)
        End If

        ' Taken after the read, so the snapshot holds the stored values. On a new movement it
        ' holds the defaults. Salva uses the three values to detect a change of causale or
        ' warehouse.
        Me.wOldCausale = Me.Causale
        Me.wOldMagazProv = Me.MagazProv
        Me.wOldMagazDest = Me.MagazDest

    End Sub

    ' ***************************************************************************
    ' *** Caricamento dettagli (Nota: LE DIM compaiono nel FIGLIO)
    ' ***************************************************************************
    <CLSCompliant(False)> _
    Public Sub Load_Details(Optional ByVal ListViewWpf_MovimentoMagazzino_Riga As UCWPF_SuperListView = Nothing _
                           )
        ' Legge IN GENERALE il dettaglio campi figlio e non fa il test su eventuale variazione automatica dei campi dettaglio
        Me.IgnoreLinkTableDetails = False

        ' Movimenti Righe
        Me.LoadMovimentiMagazzino_Righe()

        ' Carica WPF ListView (e automaticamente lancia Load_ a monte)
        If Not ListViewWpf_MovimentoMagazzino_Riga Is Nothing Then
            ' Keeping the list view here is what later lets RefreshListView_Righe rebind it.
            Me.MovimentiMagazzino_Righe_LV = ListViewWpf_MovimentoMagazzino_Riga
            ' The first binding always uses the seven-column restriction from
            ' GetSoloCampiMAGA02_Righe. MovimentiMagazzino_Righe_LV_SoloCampi is not consulted
            ' here.
            MyBase.LoadWPFListView_Details(Me.MovimentiMagazzino_Righe_LV _
                                          , Me.MovimentiMagazzino_Righe _
                                          , Me.MovimentiMagazzino_Riga_Current _
                                          , GetSoloCampiMAGA02_Righe() _
                                          )
        End If
    End Sub

    ''' <summary>
    ''' Returns a new array of seven names, because Dim SoloCampi(6) gives indices 0 to 6. The names
    ''' are the article code, description and variant, plus the load and unload quantities and their
    ''' _TC text columns. MA_DESCRI comes from the MA_ANAG join, so a read that feeds this view must
    ''' include it.
    ''' </summary>
    Private Function GetSoloCampiMAGA02_Righe() As String()
        Dim SoloCampi(6) As String
        SoloCampi(0) = "MM_CODART"
        SoloCampi(1) = "MA_DESCRI"
        SoloCampi(2) = "MM_VAR"
        SoloCampi(3) = "MM_QTACAR"
        SoloCampi(4) = "MM_QTACAR_TC"
        SoloCampi(5) = "MM_QTASCAR"
        SoloCampi(6) = "MM_QTASCAR_TC"
        GetSoloCampiMAGA02_Righe = SoloCampi
    End Function
    ' *** Refresh Listview
    Public Sub RefreshListView_Righe(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional TuttiICampi As Boolean = False)
        ' "*" makes LoadMovimentiMagazzino_Righe expand the list to MM_MOV.*, MA_DESCRI and
        ' AN_RAGSOC. The restricted list set below leaves out AN_RAGSOC.
        Dim LetturaCompleta As String = "*"
        ' Without a list view stored by Load_Details, the method returns without touching rows or
        ' columns.
        If Not Me.MovimentiMagazzino_Righe_LV Is Nothing Then
            If TuttiICampi Then
                ' Nothing passed as the restriction makes the base class show every column of the
                ' row mapping.
                MovimentiMagazzino_Righe_LV_SoloCampi = Nothing
            Else
                ' The restricted read still needs MA_DESCRI, because it is one of the seven
                ' displayed columns.
                LetturaCompleta = "MM_MOV.*, MA_DESCRI"
                MovimentiMagazzino_Righe_LV_SoloCampi = GetSoloCampiMAGA02_Righe()
            End If
            ' Legge IN GENERALE il dettaglio campi figlio e non fa il test su eventuale variazione automatica dei campi dettaglio (SOLO SE DA DB)
            If Not ReloadDataSetOnly Then
                ' With ReloadDataSetOnly True (the default), the rows in memory are rebound as
                ' they are. False rereads them from the database first, with the chosen column
                ' list.
                Me.IgnoreLinkTableDetails = False
                Me.LoadMovimentiMagazzino_Righe(, LetturaCompleta)
            End If
            ' The same restriction variable is passed on, so a later call sees which column set
            ' was last used.
            MyBase.LoadWPFListView_Details(Me.MovimentiMagazzino_Righe_LV _
                                          , Me.MovimentiMagazzino_Righe _
                                          , Me.MovimentiMagazzino_Riga_Current _
                                          , MovimentiMagazzino_Righe_LV_SoloCampi _
                                          , ReloadDataSetOnly _
                                          )
        End If

    End Sub
    ' *** Refresh Listview Fixed Column
    <CLSCompliant(False)> _
    Public Sub RefreshListView_Righe_FixedColumn(WPF_SuperListView As UCWPF_SuperListView, WhereOption As String)
        ' Must be set first: TrattaDettagliListaCampi in CurrentWPF mode calls
        ' CurrentWPF_ListView.AddQty_TC.
        Me.CurrentWPF_ListView = WPF_SuperListView

        ' Legge IN GENERALE il dettaglio campi figlio e non fa il test su eventuale variazione automatica dei campi dettaglio (SOLO SE DA DB)
        Me.IgnoreLinkTableDetails = False

        ' WhereOption is appended verbatim after the FROM clause; an empty value returns the rows
        ' of every movement. The FROM joins MM_TMOV, because JoinMasterTable is True, so header
        ' columns can be used in the condition.
        Dim SQLWPF As String = "SELECT MM_MOV.*, MA_ANAG.MA_DESCRI, AN_ANAG.AN_RAGSOC " & Me.ComponiFromJoinMovimentiMagazzino_Righe(True) & " " & WhereOption
        Dim DbMasterRighe As New ClsB_Base.DBMaster()
        ' Reads straight into a DataSet. MovimentiMagazzino_Righe is not involved, so the rows in
        ' memory stay as they were.
        DbMasterRighe.Open("", Nothing, SQLWPF)
        ' The view is bound to the DataSet before the reader is closed. The column setup follows
        ' through the row mapping in CurrentWPF mode.
        Me.CurrentWPF_ListView.SetControl(DbMasterRighe.DS)
        DbMasterRighe.Close()
        DbMasterRighe = Nothing

        ' currentryga
        Me.TrattaDettagliListaCampi(DBClass.TipoTrattaCampi.CurrentWPF, Me.MovimentiMagazzino_Riga_Current)
    End Sub

    ' ***************************************************************************
    ' *** Trattamento Campi ACREA (parametri Classe=>Proprieta`)
    ' ***************************************************************************
    Protected Overrides Sub TrattaListaCampi(TIPO As TipoTrattaCampi)

        ' Each call binds one header member to a column, with its default, length and help text.
        ' The same list runs for every TIPO the base class passes, so this list is the complete
        ' header layout.
        Me.TrattaCampi(TIPO, Me.ListFields,
                                      "TM_CAUSALE", Causale, Gea.GetGBL_CAUSALI_ACQUISTO, 2,
                                      "Cod.Causale" & vbCrLf & "Causale di Movimentazione di Magazzino (o di Contabilità)" & vbCrLf & "In base alla causale è possibile definire se deve essere movimenta il carico e/o lo scarico" & vbCrLf & "Per maggiori dettagli sull'operatività si veda come sono definite le causali in 'Gestione Tabelle'"
                                     )
        ' Description fields pass a table name and True. TA_DESCRI here belongs to TA_CAUSALE, and
        ' the table names must match those joined in ComponiFromJoin.
        Me.TrattaCampi(TIPO, Me.ListFields,
                                      "TA_DESCRI", Causale_Desc, , 30,
                                      "Causale", "TA_CAUSALE", , True
                                     )


        ' Now is the default, so a new movement starts dated today, time included, until Salva
        ' truncates it.
        Me.TrattaCampi(TIPO, Me.ListFields,
                                      "TM_DATAMOV", DataMov, Now, 10,
                                           "Data Movimento" & vbCrLf & "Data in cui sono avvenuti i movimenti di carico/scarico"
                                     )
        ' NumDoc is spread over three columns: Serie (1 character), Numero (10) and Data.
        Me.TrattaCampi(TIPO, Me.ListFields,
                                      "TM_TIPODOC", NumDoc.Serie, , 1,
                                           "Serie" & vbCrLf & "Serie, Numero ed estensione del documento" & vbCrLf & "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')"
                                     )
        Me.TrattaCampi(TIPO, Me.ListFields,
                                      "TM_NUMDOC", NumDoc.Numero, , 10,
                                           "Numero Documento" & vbCrLf & "Numero ed estensione del documento" & vbCrLf & "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')"
                                     )
        ' The document date defaults to the current date and time. Salva also keeps only its date
        ' part.
        Me.TrattaCampi(TIPO, Me.ListFields,
                                      "TM_DATADOC", NumDoc.Data, System.DateTime.Now, 10,
                                           "Data Documento" & vbCrLf & "Data in cui è stato emesso il documento"
                                     )

        ' The default warehouse from the settings is the default value for both source and
        ' destination. Salva_SettaProprietaClasse applies the same fallback to empty codes before
        ' writing.
        Me.TrattaCampi(TIPO, Me.ListFields,
                                      "TM_PROV", MagazProv, Gea.GetGBL_MAGAZ(), 5,
                                           "Cod.Mag.Provenienza" & vbCrLf & "Magazzino di provenienza/destinazione della merce" & vbCrLf & "Può essere il magazzino principale o la sede di Clienti, Fornitori, Fiere o altre destinazioni" & vbCrLf & "Nel caso di movimenti diversi da acquisti o vendite, viene aggiornata la giacenza nelle sedi diverse"
                                     )
        ' AN_RAGSOC appears twice in this list. The table argument, AN_ANAG here and AN_ANAG_DE
        ' below, tells source and destination apart.
        Me.TrattaCampi(TIPO, Me.ListFields,
                                      "AN_RAGSOC", MagazProv_Desc, , 30,
                                           "Magazzino Provenienza", "AN_ANAG", , True
                                     )
        Me.TrattaCampi(TIPO, Me.ListFields,
                                      "TM_DEST", MagazDest, Gea.GetGBL_MAGAZ(), 5,
                                           "Cod.Mag.Destinazione" & vbCrLf & "Magazzino di provenienza/destinazione della merce" & vbCrLf & "Può essere il magazzino principale o la sede di Clienti, Fornitori, Fiere o altre destinazioni" & vbCrLf & "Nel caso di movimenti diversi da acquisti o vendite, viene aggiornata la giacenza nelle sedi diverse"
                                     )
        Me.TrattaCampi(TIPO, Me.ListFields,
                                      "AN_RAGSOC", MagazDest_Desc, , 30,
                                           "Magazzino Destinazione", "AN_ANAG_DE", , True
                                     )
        ' Project code, length 10. Its description comes from TA_PROGETTI, bound two calls below.
        Me.TrattaCampi(TIPO, Me.ListFields,
                                            "TM_PROGETTO", Progetto, , 10,
                                           "Cod.Progetto" & vbCrLf & "Il progetto serve per collegare tra loro diversi documenti" & vbCrLf & "Per un'impresa edile il progetto può essere un cantiere, per una società informatica un software, ecc." & vbCrLf & "Serve anche per il raggruppamento di entrate e uscite al fine di determinare un budget" & vbCrLf & "Può essere usato in modo differente in base alla metodologia adottata in azienda" & vbCrLf & "E' liberamente gestibile dall'azienda utente secondo proprie regole commerciali"
                                     )

        Me.TrattaCampi(TIPO, Me.ListFields,
                                            "TA_DESCRI", Progetto_Desc, , 30,
                                           "Progetto", "TA_PROGETTI", , True
                                     )
        ' 32000 is the longest length in this list; it allows multi-line notes.
        Me.TrattaCampi(TIPO, Me.ListFields,
                                            "TM_NOTE", Note, , 32000,
                                           "Note" & vbCrLf & "Note interne per la descrizione del movimento"
                                     )
        ' Operatore and DataUltMod are filled by Salva_SettaProprietaClasse just before writing,
        ' so values set here by callers are overwritten.
        Me.TrattaCampi(TIPO, Me.ListFields,
                                                "TM_OPERATORE", Me.Operatore, , 2
                                     )
        Me.TrattaCampi(TIPO, Me.ListFields,
                                                "DATAULTMOD", Me.DataUltMod, Now, 10,
                                           "Data Ult.Mod."
                                     )

    End Sub

    ''' <summary>
    ''' Builds the header FROM clause: MM_TMOV plus four lookups.
    ''' ComponiFromJoin_TestLinkTable_Master receives the text built so far and returns it extended,
    ''' so the order of the calls is the order of the joins. AN_ANAG is joined twice; the second
    ''' join uses the alias AN_ANAG_DE, so source and destination names can both be read.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim W_From As String = Me.Table
        Dim WW_JoinDA, WW_JoinA As String
        WW_JoinDA = "AN_ANAG"
        WW_JoinA = Me.Table & ".TM_PROV = AN_ANAG.AN_COD"
        W_From = MyBase.ComponiFromJoin_TestLinkTable_Master(W_From, WW_JoinDA, WW_JoinA)
        WW_JoinDA = "AN_ANAG AS AN_ANAG_DE"
        WW_JoinA = Me.Table & ".TM_DEST = AN_ANAG_DE.AN_COD"
        W_From = MyBase.ComponiFromJoin_TestLinkTable_Master(W_From, WW_JoinDA, WW_JoinA)
        WW_JoinDA = "TA_CAUSALE"
        WW_JoinA = Me.Table & ".TM_CAUSALE = TA_CAUSALE.TA_COD"
        W_From = MyBase.ComponiFromJoin_TestLinkTable_Master(W_From, WW_JoinDA, WW_JoinA)
        WW_JoinDA = "TA_PROGETTI"
        WW_JoinA = Me.Table & ".TM_PROGETTO = TA_PROGETTI.TA_COD"
        W_From = MyBase.ComponiFromJoin_TestLinkTable_Master(W_From, WW_JoinDA, WW_JoinA)
        ' FROM is prefixed last because the helper works on the bare table list.
        W_From = "FROM " & W_From

        Return W_From
    End Function

    ''' <summary>
    ''' Prepares the header for writing. If no number exists and none can be drawn, it returns
    ''' DbCommandFailed. Otherwise it ends without Return and so yields 0, the default of an Integer
    ''' function.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        ' Numero assegnaz provvisorio
        If Me.W_Numero = 0 Then
            ' AssegnaProgr also stores the number in W_Numero itself. A number passed to Salva
            ' through NumInp is set earlier, so in that case no new number is drawn.
            Me.W_Numero = Me.AssegnaProgr()
        End If

        ' A progressive of 0 means the counter table could not supply a number; the save must not
        ' go on without a key.
        If Me.W_Numero = 0 Then
            Return ErrInt.DbCommandFailed
        End If

        ' Empty source or destination codes fall back to the default warehouse. Conv maps Nothing
        ' to "" first, so an unset code is treated the same way.
        If Conv(Me.MagazDest, VariantType.String, "") = "" Then
            Me.MagazDest = Gea.GetGBL_MAGAZ()
        End If
        If Conv(Me.MagazProv, VariantType.String, "") = "" Then
            Me.MagazProv = Gea.GetGBL_MAGAZ()
        End If

        ' Set Proprieta` specifiche (che andrebbero sempre fatte anche in Cancella)
        Me.Operatore = [Global].GetSiglaOperatore()
        Me.DataUltMod = Now

    End Function

    ''' <summary>
    ''' Runs every check in turn. Each failure is reported through ErroreValidazione, and
    ''' ValidateOnError is read only at the end. The reset at the top clears a flag left by an
    ''' earlier save. If no check failed, the function falls through and returns 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        Me.ValidateOnError = False
        Me.ValidateError = ""

        ' Closed-period check. Salva repeats it as a hard stop with code 212, which NoVerify
        ' cannot skip.
        If Me.DataMov < Gea.GetGBL_DATACH_MAGAZ Then
            Me.ErroreValidazione([Global].Traduci("Periodo di Magazzino già chiuso") & " (per consentire questa operazione, modificare la data di chiusura nelle impostazioni) ")
        End If

        ' Core Validation (Conv su Enter)
        If Me.DataMov < [Global].Conv("01/01/2001", VariantType.Date) Then
            Me.ErroreValidazione("Data Documento non valida")
        End If

        ' Causale is required because the row split in Salva_EseguiMetodiClasseDettagli looks it
        ' up to decide load and unload.
        If Me.Causale = "" Then
            Me.ErroreValidazione("Causale mancante")
        End If
        ' Empty warehouse codes are rejected here even though Salva_SettaProprietaClasse can fill
        ' them. The order in which the base class runs the two decides which applies.
        If Me.MagazProv = "" Then
            Me.ErroreValidazione("Magazzino Provenienza mancante")
        End If
        If Me.MagazDest = "" Then
            Me.ErroreValidazione("Magazzino Destinazione mancante")
        End If

        'Verifiche*****************************************************

        If Me.ValidateOnError Then
            Return ErrInt.NoValidate ' Errore bloccante
        Else

        End If

    End Function

    ''' <summary>
    ''' Called by the base class for one row at a time, with the detail table name. Only MM_MOV rows
    ''' are checked; for other tables it returns 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(Tabella As String, Riga As Integer, CurrentObject As Object) As Integer
        Me.ValidateOnError = False
        Me.ValidateError = ""

        ' Attivazione CurrentRow
        Me.CurrentTableDatails = Tabella

        ' Verifiche ultimo operatore abilitato
        ' Seleziona prima currentrow perchè potrebbe essere firmata diversa
        If Me.CurrentTableDatails = Me.Table_Details_Righe Then
            ' The row comes from CurrentObject. When that is Nothing and Riga is above 0, it is
            ' taken by its 1-based position in MovimentiMagazzino_Righe.
            Dim CurrentRow As MovimentiMagazzino_Riga = CurrentObject
            If CurrentObject Is Nothing And Riga > 0 Then
                CurrentRow = Me.MovimentiMagazzino_Righe.Item(Riga)
            End If

            ' Rows whose notes contain the CONST_NONATTIVO marker are rejected as inactive
            ' articles.
            If InStr(CurrentRow.Note, Gea.CONST_NONATTIVO) > 0 Then
                Me.ErroreValidazione("Articolo non Attivo")
            End If

            ' Sizes/colours check, active only when the setting is on. A load quantity above 0
            ' whose _TC text equals the plain number, or is empty, suggests the size grid was not
            ' filled in. Example: Qta 12 with Qta_TC "12" is flagged when the article's
            ' HasTaglieColori is true.
            If Gea.GetGBL_TAGLIECOLORI Then
                Dim Qta1 As Double = Conv(CurrentRow.QtaCar.Qta, VariantType.Double)
                If Conv(Qta1, VariantType.Double) > 0 Then
                    If Conv(CurrentRow.QtaCar.Qta_TC, VariantType.String) = CStr(Qta1) _
                        Or Conv(CurrentRow.QtaCar.Qta_TC, VariantType.String) = "" _
                        Then
                        Dim Art1 As String = Conv(CurrentRow.Art, VariantType.String)
                        ' The article is looked up only after the quantity text matches, so a
                        ' grid-filled row costs no extra read.
                        Dim Maga1 As New Maga(Art1)
                        If Maga1.HasTaglieColori Then
                            Me.ErroreValidazione("La griglia Quantità potrebbe non essere stata caricata (Carico)")
                        End If
                    End If
                End If
                ' The unload quantity gets the same test, with its own message.
                Qta1 = Conv(CurrentRow.QtaScar.Qta, VariantType.Double)
                If Conv(Qta1, VariantType.Double) > 0 Then
                    If Conv(CurrentRow.QtaScar.Qta_TC, VariantType.String) = CStr(Qta1) _
                        Or Conv(CurrentRow.QtaScar.Qta_TC, VariantType.String) = "" _
                        Then
                        Dim Art1 As String = Conv(CurrentRow.Art, VariantType.String)
                        Dim Maga1 As New Maga(Art1)
                        If Maga1.HasTaglieColori Then
                            Me.ErroreValidazione("La griglia Quantità potrebbe non essere stata caricata (Scarico)")
                        End If
                    End If
                End If
            End If
        End If

        'Verifiche*****************************************************

        If Me.ValidateOnError Then
            Return ErrInt.NoValidate ' Errore bloccante
        Else

        End If

    End Function

    ' *****************************************************************
    ' ********** AssegnaProgr                         *****************
    ' *****************************************************************
    Private Function AssegnaProgr() As String

        Dim Ris As Long
        '---------------------------------------------------
        ' N.progr
        '---------------------------------------------------
        Me.W_Numero = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MM", True)
        Ris = Me.W_Numero

        Return Ris

    End Function

    ' ********************************************************
    ' ********************** SALVA *******************
    ' ********************************************************
    Public Function Salva(Optional ByVal NoVerify As Boolean = True _
                          , Optional DBM As ClsB_Base.DBMaster = Nothing _
                          , Optional ByVal LabelValidate As Object = Nothing _
                          , Optional ByVal NumInp As Long = 0 _
                          , Optional ByVal SaveDetails As Boolean = False _
                         ) As Integer

        ' Verifica se Premium
        If Not GeaPRM.IsPremiumVersion(False, False, "MovimentiMagazzino_Salva") Then
            ' Without the premium check passing, a movement with more than two rows is refused
            ' with code 213, before anything is written. An external command is launched first.
            If Me.MovimentiMagazzino_Righe.Count > 2 Then
                Me.ValidateOnError = False
                Me.ValidateError = ""
                Me.ErroreValidazione("Funzioni Premium non Attive (Max 2 Righe)" & vbCrLf & vbCrLf & "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno")
                ClsB_Base.ExecuteWinCmd(VENDOR_SITE_SERVICES & "#ASSANN")
                Return 213
            End If
        End If

        ' A non-zero NumInp sets the number the movement is saved under, replacing the current
        ' one.
        If NumInp <> 0 Then Me.W_Numero = NumInp
        ' Tratta Date Only
        Me.DataMov = Me.DataMov.Date
        ' The time parts of DataMov and of the document date are dropped, so the closing-date test
        ' and the BETWEEN filters in the reports treat the movement as a whole day.
        Me.NumDoc.Data = Me.NumDoc.Data.Date

        ' Hard stop: unlike the same test in Salva_ValidaClasse, this runs whatever NoVerify says,
        ' and ends the save through Salva_Stop with 212.
        If Me.DataMov < Gea.GetGBL_DATACH_MAGAZ Then
            Me.ErroreValidazione([Global].Traduci("Periodo di Magazzino già chiuso") & vbCrLf & [Global].Traduci("Operazione non consentita") & " neanche saltando i controlli di validazione ma occorre modificare la data di chiusura nelle impostazioni.")
            Me.DBCLASS_ULTERR = 212
            Return Me.Salva_Stop(Me.DBCLASS_ULTERR)
        End If

        ' *****************************************************************************
        ' *** PREVENTIVAMENTE CONVERTI LE RIGHE A VARIANTI (RIDUCE IL TRAFFICO VERSO DB, SPECIE SU WEB)
        ' *****************************************************************************
        If Gea.GetGBL_TAGLIECOLORI And Gea.GetGBL_TAGLIECOLORI_COD1044 Then
            ' When both sizes/colours settings are on, each row is passed to GEAQTA_GetQta1044. An
            ' empty answer keeps the row unchanged. Otherwise the answer is a multi-line memo with
            ' three ;-separated columns per line: article, load and unload. Each line writes those
            ' values, and _TC set to the plain quantity text, onto the row before adding it. A
            ' line that fails to convert is dropped by the empty Catch.
            Dim NuovaCollDett As New Collection
            For Each RigaOrdine As MovimentiMagazzino_Riga In Me.MovimentiMagazzino_Righe
                Dim StringQta As String = Gea.GEAQTA_GetQta1044(RigaOrdine.Art, RigaOrdine.QtaCar, RigaOrdine.QtaScar)
                If Conv(StringQta, VariantType.String, "") = "" Then
                    NuovaCollDett.Add(RigaOrdine)
                Else
                    Dim NRighe As Integer = [Global].NRigheCampoMemo(StringQta)
                    Dim K As Integer
                    For K = 1 To NRighe
                        Try
                            Dim RigaQta As String = [Global].RigaCampoMemo(StringQta, K)
                            Dim SubRigaQta As String = ""
                            RigaOrdine.Art = Conv([Global].CampoMemoRigaColonna(RigaQta, 1, 1, ";"), VariantType.String)
                            RigaOrdine.QtaCar.Qta = Conv([Global].CampoMemoRigaColonna(RigaQta, 1, 2, ";"), VariantType.Single)
                            RigaOrdine.QtaCar.Qta_TC = Conv(RigaOrdine.QtaCar.Qta, VariantType.String)
                            RigaOrdine.QtaScar.Qta = Conv([Global].CampoMemoRigaColonna(RigaQta, 1, 3, ";"), VariantType.Single)
                            RigaOrdine.QtaScar.Qta_TC = Conv(RigaOrdine.QtaScar.Qta, VariantType.String)
                            NuovaCollDett.Add(RigaOrdine)
                        Catch ex As Exception

                        End Try
                    Next
                End If
            Next RigaOrdine
            ' The rebuilt collection replaces the rows, so the rows are saved in their per-line
            ' form.
            Me.MovimentiMagazzino_Righe = NuovaCollDett
        End If
        ' *****************************************************************************
        ' *****************************************************************************

        ' Saltare Validazione Iniziale solo per semplificare rapporto con struttura documenti
        Me.Salva_Start(NoVerify, DBM, LabelValidate)

        ' The Try covers only the three comparisons. If one throws, SaveDetails keeps its current
        ' value.
        Try

            ' Rows are rewritten when the caller asks for it, or when causale or a warehouse
            ' differs from the snapshot taken in New. The comparison ignores case: "a01" against
            ' "A01" is not a change.
            If Not SaveDetails Then

                ' Verifica Modifica Causale/MagazProv/MagazDest
                If UCase(Me.Causale) <> UCase(Me.wOldCausale) Then
                    SaveDetails = True
                End If
                If UCase(Me.MagazProv) <> UCase(Me.wOldMagazProv) Then
                    SaveDetails = True
                End If
                If UCase(Me.MagazDest) <> UCase(Me.wOldMagazDest) Then
                    SaveDetails = True
                End If

            End If
        Catch ex As Exception
            ' non fa nulla!!
        End Try

        If SaveDetails Then
            ' Row errors are added with SommaErrore to any error already in DBCLASS_ULTERR, and
            ' Salva_Stop receives the total.
            Me.DBCLASS_ULTERR = [Global].SommaErrore(Me.DBCLASS_ULTERR, Me.SaveMovimentiMagazzino_Righe(NumInp))
        End If

        ' Salva_Stop gets the last word on the return code. Callers such as CreaNuovoMovimento and
        ' ImportaDaCSV treat any positive value as a failure.
        Return (Me.Salva_Stop(Me.DBCLASS_ULTERR))

    End Function


    ' ********************************************************
    ' ********************** ELIMINA *******************
    ' ********************************************************
    Public Function Elimina(ByVal NumInp As Long, Optional NOT_USED As Object = Nothing _
                            , Optional ByVal DeleteDetails As Boolean = True _
                            , Optional ByVal LabelValidate As Object = Nothing _
                           ) As Integer

        ' Saltare Validazione Iniziale solo per semplificare rapporto con struttura documenti
        Me.Elimina_Start(LabelValidate)

        ' The number is set after Elimina_Start. Rows are deleted through
        ' WhereMovimentiMagazzino_Righe, which uses this number unless WhereClause is set.
        Me.W_Numero = NumInp
        ' DeleteDetails defaults to True. With False, the MM_MOV rows of this number are left in
        ' place.
        If DeleteDetails Then
            Me.DBCLASS_ULTERR = [Global].SommaErrore(Me.DBCLASS_ULTERR, Me.DeleteMovimentiMagazzino_Righe(Me.W_Numero))
        End If

        Return (Me.Elimina_Stop(Me.DBCLASS_ULTERR))

    End Function

    ' *** Properties
    ' pubblica alcune variabili svincolandole dalle properties

    ' ************************************
    ' ******* FUNCTION *******************
    ' ************************************
    Public ReadOnly Property Numero() As Long
        Get
            ' Read-only view of W_Numero. WhereMovimentiMagazzino_Righe and
            ' SaveMovimentiMagazzino_Righe use it to bind MM_NUMERO.
            Return Me.W_Numero
        End Get
    End Property

    ''' <summary>
    ''' Maps one row object to MM_MOV columns for whatever TIPO the base class asks for; the calls
    ''' below are the whole row layout. The row type comes from ValueType or, when that is empty,
    ''' from CurrentObject's runtime type. A missing object is created only for the MM_MOV table;
    ''' for any other table a developer error is logged and nothing is mapped. Causale, DataMov and
    ''' NumDoc are bound from the header members, so each row written repeats the header's current
    ''' values.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ValueType As String = "")
        Dim IPOS As Integer
        Dim SUBVT As String

        If ValueType = "" Then
            If CurrentObject Is Nothing Then

                Select Case Me.CurrentTableDatails
                    Case Me.Table_Details_Righe
                        ' A new empty row is created so the mapping below has an object to fill,
                        ' for example during a read.
                        Dim WCurrentRow As New MovimentiMagazzino_Riga
                        CurrentObject = WCurrentRow
                    Case Else
                        ErroreGestito(Me.NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" & [Global].Conv(Me.CurrentTableDatails, VariantType.String) & ")")
                End Select
            End If
            If Not CurrentObject Is Nothing Then
                ValueType = CurrentObject.GetType.ToString
            End If
        End If

        ' Keeps what follows the first dot. "LormeTo.MovimentiMagazzino_Riga" becomes
        ' "MovimentiMagazzino_Riga". A name with more dots matches no Case.
        IPOS = InStr(ValueType, ".")
        SUBVT = ValueType
        If IPOS > 0 Then
            SUBVT = Mid(ValueType, IPOS + 1)
        End If
        Select Case SUBVT
            Case "MovimentiMagazzino_Riga"

                ' Each Case works on this typed reference; it is written back into CurrentObject
                ' at the end.
                Dim CurrentRow As MovimentiMagazzino_Riga = CurrentObject
                Dim CampoEnd As String

                ' Set again here, because when ValueType is passed in, CurrentTableDatails may
                ' still name another table.
                Me.CurrentTableDatails = Me.Table_Details_Righe

                ' In LinkTableMaster mode only MM_NUMERO is declared first, as the column that
                ' links the row to the header.
                If TIPO = TipoTrattaCampi.LinkTableMaster Then
                    Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MM_NUMERO", Nothing)
                End If
                Select Case TIPO
                    ' For LinkTableDetails and Automatic, MM_NUMERO is declared together with
                    ' three header columns read from MM_TMOV, shown with the row. TM_NOTE is bound
                    ' to DatiTestata.CliSped_Desc.
                    Case TipoTrattaCampi.LinkTableDetails, TipoTrattaCampi.Automatic
                        Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                      "MM_NUMERO", Nothing
                                         )
                        Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                              "TM_NUMDOC", CurrentRow.DatiTestata.NumDoc,
                                                     0, 7,
                                                           "Numero Doc.",
                                                           "MM_TMOV",
                                                           ,
                                                           True
                                             )
                        Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                      "TM_DATADOC", CurrentRow.DatiTestata.DataDoc,
                                                             System.DateTime.Now.Date, 10,
                                                                   "Data Doc.",
                                                                   "MM_TMOV",
                                                                   ,
                                                                   True
                                                     )
                        Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                              "TM_NOTE", CurrentRow.DatiTestata.CliSped_Desc,
                                                                     , 30,
                                                                           "Note Testata",
                                                                           "MM_TMOV",
                                                                           ,
                                                                           True
                                                             )
                End Select

                ' MM_CAUSALE and MM_DATAMOV are bound to Me.Causale and Me.DataMov rather than to
                ' the row. Editing the header therefore changes what the rows store the next time
                ' they are written, which is why Salva rewrites rows when the causale changes.
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                "MM_CAUSALE", Me.Causale,
                                                       , 2, "Causale",
                                                       ,
                                                       ,
                                                       False,
                                                       True
                                           )

                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                      "MM_DATAMOV", Me.DataMov, Now, 10,
                                                           "Data Movimento",
                                           , ,
                                                   False,
                                                   True
                                     )

                ' The row's own warehouse. Salva_EseguiMetodiClasseDettagli, when the base class
                ' calls it, sets it from MagazDest or MagazProv according to the direction of the
                ' row.
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                    "MM_MAGAZ", CurrentRow.Magaz,
                                                        , 5, "Cod.Magazzino"
                                                       )

                ' The lookup table is AN_ANAG without an alias, so AN_RAGSOC here is the row
                ' warehouse's name. The counterpart uses AN_ANAG_CON.
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                              "AN_RAGSOC", CurrentRow.Magaz_Desc,
                                                    , 20,
                                               "Magazzino",
                                               "AN_ANAG",
                                               ,
                                               True
                                     )

                ' An article code of up to 18 characters. The base class joins MA_ANAG on it to
                ' supply MA_DESCRI.
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                        "MM_CODART", CurrentRow.Art,
                                                               , 18,
                                                                   "Codice Articolo" & vbCrLf & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi",
                                     ""
                                     )

                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                "MA_DESCRI", CurrentRow.DescrArt,
                                                       , 50,
                                                           "Articolo" & vbCrLf & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi",
                                    "MA_ANAG", , True
                                     )

                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                       "MM_VAR", CurrentRow.Var,
                                                              , 4,
                                                                  "Variante" & vbCrLf & "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se non presente si intende il prodotto finito"
                                     )

                ' Both quantities default to GBL_DEFAULTQTA, with length 9. Each has a _TC text
                ' companion that has no length and is described only as "?".
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                       "MM_QTACAR", CurrentRow.QtaCar.Qta, Gea.GBL_DEFAULTQTA, 9,
                                                           "Q.TA Car." & vbCrLf & "Quantità della compravendita e/o del carico/scarico" & vbCrLf & "Indicare sia il valore che l'Unità di Misura (ove richiesta)"
                                                       )
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                       "MM_QTACAR_TC", CurrentRow.QtaCar.Qta_TC,
                                                              ,
                                                              ,
                                                                  "?"
                                     )

                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                   "MM_QTASCAR", CurrentRow.QtaScar.Qta, Gea.GBL_DEFAULTQTA, 9,
                                                           "Q.TA Scar." & vbCrLf & "Quantità della compravendita e/o del carico/scarico" & vbCrLf & "Indicare sia il valore che l'Unità di Misura (ove richiesta)"
                                     )
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                       "MM_QTASCAR_TC", CurrentRow.QtaScar.Qta_TC,
                                                              ,
                                                              ,
                                                                  "?"
                                     )

                ' In list-view mode, the _TC columns are registered against the article and
                ' quantity columns. This relies on CurrentWPF_ListView, which
                ' RefreshListView_Righe_FixedColumn sets before calling this method.
                If TIPO = TipoTrattaCampi.CurrentWPF Then
                    CurrentWPF_ListView.AddQty_TC("MM_CODART", "MM_QTACAR", "MM_QTACAR_TC", False)
                    CurrentWPF_ListView.AddQty_TC("MM_CODART", "MM_QTASCAR", "MM_QTASCAR_TC", False)
                End If

                ' Counterpart warehouse of the row, labelled "P/D". Its name is read through the
                ' AN_ANAG_CON alias.
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                "MM_CONMAGAZ", CurrentRow.MagazCon,
                                                   , 5, "P/D"
                                     )

                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                       "AN_RAGSOC", CurrentRow.MagazCon_Desc,
                                                              , 20,
                                                                  "Provenienza/Destinazione", "AN_ANAG_CON",
                                     ,
                                     True
                                     )


                ' Document series, number and date are bound from the header's NumDoc, just like
                ' causale and movement date.
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                              "MM_TIPODOC", NumDoc.Serie,
                                                    , 1, "Serie", , ,
                                                   False,
                                                   True
                                     )

                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                   "MM_NUMDOC", NumDoc.Numero,
                                                      , 10, "Numero Documento", , ,
                                                       False,
                                                       True
                                     )

                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                      "MM_DATADOC", NumDoc.Data, System.DateTime.Now, 10,
                                                           "Data Documento", , ,
                                                   False,
                                                   True
                                     )

                CampoEnd = ""
                ' The cost column gets its help text only when purchase prices may be shown;
                ' otherwise the description passed is empty. The value uses GetGBL_FORMAT_DOUBLE_S
                ' as its format.
                If Gea.VisualizzaPrezziAcquisto Then CampoEnd = "Costo Unitario" & vbCrLf & "Costo del carico che può servire a determinare il valore " & vbCrLf & "Utilizzato solo per valorizzazioni LIFO, FIFO e Costo Medio"
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                               "MM_COSTO", CurrentRow.CostoUnitario,
                                                      ,
                                                      11, CampoEnd,
                                          ,
                                          ,
                                          False,
                                          False, ,
                                         [Global].GetGBL_FORMAT_DOUBLE_S
                                     )
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                       "MM_LOTTO", CurrentRow.Lotto,
                                                              , 30,
                                                                  "Lotto" & vbCrLf & "E' possibile indicare fino a due lotti di produzione" & vbCrLf & "Se presente il codice lotto sarà possibile tracciare la produzione" & vbCrLf & "creando relazioni tra i lotti di acquisto e di produzione"
                                     )
                ' Serial numbers, one per memo line. GeneraElencoMatricoleDisponibili and
                ' CreaAssemblaggioLivello1 read them back from this field.
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                       "MM_MATR", CurrentRow.Matricole,
                                                              , ,
                                                                  "Matricole" & vbCrLf & "Elenco delle matricole o dei numeri di serie dei prodotti" & vbCrLf & "Riportare una matricola per ogni riga del campo e non inserire qui altre informazioni diverse dalla matricola stessa" & vbCrLf & "Se indicate le matricole, il numero di righe di questo campo deve corrispondere alla quantità"
                                     )

                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                       "MM_NOTE", CurrentRow.Note,
                                                              , ,
                                                           "Note" & vbCrLf & "Note interne per la descrizione della riga del movimento"
                                     )


                ' Like the header, each row stores the operator and modification date from the
                ' header members.
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                               "MM_OPERATORE", Me.Operatore,
                                                    , 2
                                     )

                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                                "DATAULTMOD", Me.DataUltMod, Now,
                                     , , , ,
                                     False,
                                     True
                                     )


                ' Extra row data travel in MM_BLOB. On LinkTableBlob_Riconvert_save the blob is
                ' rebuilt from empty, and NumPP is stored only when it is non-zero, formatted
                ' through ConvNSConZero with 8 digits.
                If TIPO = TipoTrattaCampi.LinkTableBlob_Riconvert_save Then
                    Me.Blob = ""
                    If [Global].Conv(CurrentRow.NumPP, VariantType.Long) <> 0 Then
                        Me.CopiaInBlob("NumPP", ConvNSConZero(CurrentRow.NumPP, 8))
                    End If
                End If
                ' The MM_BLOB binding must sit between the two blob steps: it writes the blob just
                ' rebuilt, and on a read it fills Me.Blob before NumPP is extracted.
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details,
                                        "MM_BLOB", Me.Blob
                                     )
                ' On LinkTableRead, NumPP is taken from the blob just read and converted to Long.
                If TIPO = TipoTrattaCampi.LinkTableRead Then
                    CurrentRow.NumPP = [Global].Conv(Me.CopiaDaBlob("NumPP"), VariantType.Long)
                End If

                ' CurrentObject is ByRef. Writing the row back gives the caller the object created
                ' above or the one filled by the read.
                CurrentObject = CurrentRow

        End Select

    End Sub
    ' ***************************************************************************
    ' *** LEGGE DETTAGLI PER ESPORTAXML ****
    ' ***************************************************************************
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As DataSet)
        ' Declares the parent–child link MM_MOV.MM_NUMERO → TM_NUMERO, so exported rows nest under
        ' their header.
        MyBase.EsportaXML_SetRelation_TabDetail(DS, Me.Table_Details_Righe, "MM_NUMERO", "TM_NUMERO")
        Return
    End Sub
    ''' <summary>
    ''' Reads the rows of the current movement, in MM_PROGR order, into MovimentiMagazzino_Righe and
    ''' the working row. A non-zero NumInp first replaces the current number. EleCampi "*" expands
    ''' to MM_MOV.* plus MA_DESCRI and AN_RAGSOC and resets IgnoreLinkTableDetails. Any other list
    ''' is used as given and may name only columns of MM_MOV and of the tables joined for rows.
    ''' </summary>
    Public Sub LoadMovimentiMagazzino_Righe(Optional ByVal NumInp As Long = 0, Optional ByVal EleCampi As String = "*")

        Dim Cmd As String = ""

        If NumInp <> 0 Then Me.W_Numero = NumInp

        If EleCampi = "*" Then
            EleCampi = Me.Table_Details_Righe & ".*, MA_ANAG.MA_DESCRI, AN_ANAG.AN_RAGSOC "
            Me.IgnoreLinkTableDetails = False
        End If
        ' The FROM is built without the MM_TMOV join, so header columns cannot appear in EleCampi
        ' here.
        Cmd = Cmd & "SELECT " & EleCampi & " " & ComponiFromJoinMovimentiMagazzino_Righe() & " " & WhereMovimentiMagazzino_Righe() & " ORDER BY MM_PROGR"
        MyBase.ReadTableDetails(Cmd, MovimentiMagazzino_Righe, MovimentiMagazzino_Riga_Current, Me.Table_Details_Righe)

    End Sub

    ''' <summary>
    ''' A non-empty WhereClause replaces the MM_NUMERO filter. Row load, save and delete all use
    ''' this method, so setting WhereClause changes which rows each of them touches. Example: with
    ''' Numero 57 and no WhereClause, the filter selects rows whose MM_NUMERO is 57.
    ''' </summary>
    Private Function WhereMovimentiMagazzino_Righe() As String
        Dim WhereCondD As String = ""

        If WhereClause = "" Then
            WhereCondD = "WHERE MM_NUMERO = " & DBFunct.CSQL(Me.Numero, ConvSQL.Lng)
        Else
            WhereCondD = Me.WhereClause
        End If

        Return (WhereCondD)
    End Function

    ''' <summary>
    ''' The StruttDetail argument is ignored; the result always includes the MM_TMOV join.
    ''' </summary>
    Public Overrides Function ComponiFromJoin_Details(StruttDetail As Object) As String
        Return (Me.ComponiFromJoinMovimentiMagazzino_Righe(True))

    End Function
    ''' <summary>
    ''' Starts from MM_MOV, optionally joins MM_TMOV on the number, then adds the article,
    ''' row-warehouse and counterpart lookups through the base helper, passing ForceJoin on. The
    ''' counterpart uses the alias AN_ANAG_CON, so AN_RAGSOC from plain AN_ANAG always means the
    ''' row's own warehouse.
    ''' </summary>
    Private Function ComponiFromJoinMovimentiMagazzino_Righe(Optional ByVal JoinMasterTable As Boolean = False, Optional ForceJoin As Boolean = False) As String
        Dim W_From As String

        ' FROM LINKTABLEDETAILS
        ' JOIN LINKMASTER
        W_From = Me.Table_Details_Righe
        If JoinMasterTable Then
            ' Rows are linked to their header by MM_NUMERO = TM_NUMERO, the same pair declared in
            ' EsportaXML_SetRelation.
            W_From = DBCreaJoin(W_From, Me.Table, Me.Table_Details_Righe & ".MM_NUMERO = " & Me.Table & ".TM_NUMERO")
        End If

        ' INNER JOIN
        W_From = Me.ComponiFromJoin_TestLinkTable_Details(Me.Table_Details_Righe, W_From, "MA_ANAG", Me.Table_Details_Righe & ".MM_CODART = MA_ANAG.MA_COD", ForceJoin)
        W_From = Me.ComponiFromJoin_TestLinkTable_Details(Me.Table_Details_Righe, W_From, "AN_ANAG", Me.Table_Details_Righe & ".MM_MAGAZ = AN_ANAG.AN_COD", ForceJoin)
        W_From = Me.ComponiFromJoin_TestLinkTable_Details(Me.Table_Details_Righe, W_From, "AN_ANAG AS AN_ANAG_CON", Me.Table_Details_Righe & ".MM_CONMAGAZ = AN_ANAG_CON.AN_COD", ForceJoin)

        ' FROM is added only after every join, because the helpers extend a bare table list.
        W_From = "FROM " & W_From

        Return (W_From)
    End Function

    ''' <summary>
    ''' Deletes the stored rows that match WhereMovimentiMagazzino_Righe. A non-zero NumInp first
    ''' sets the number. Returns the base class's result, with "Dettagli non eliminati" as the
    ''' failure message.
    ''' </summary>
    Private Function DeleteMovimentiMagazzino_Righe(Optional ByVal NumInp As Long = 0) As Integer

        If NumInp <> 0 Then Me.W_Numero = NumInp

        Dim StringaDetail As String = Me.Table_Details_Righe
        Dim StringaWhere As String = Me.WhereMovimentiMagazzino_Righe
        Return MyBase.DeleteRecordsDetails(StringaDetail, StringaWhere, "Dettagli non eliminati")

    End Function

    ''' <summary>
    ''' Writes the collection in memory under the current number. The where text identifies the rows
    ''' already stored for this movement. Key values for each written row come from ListKeysDetails,
    ''' built below.
    ''' </summary>
    Public Function SaveMovimentiMagazzino_Righe(Optional ByVal NumInp As Long = 0 _
                                                 ) As Integer

        If NumInp <> 0 Then Me.W_Numero = NumInp

        Dim StringaDetail As String = Me.Table_Details_Righe
        Dim StringaWhere As String = Me.WhereMovimentiMagazzino_Righe
        Dim ListKeysDetails As New Collection
        ' Inserimento PK padre (se serve)
        Dim xx As Cls_ListFields
        ' The single xx variable is filled and added twice: MM_NUMERO gets the header number, and
        ' MM_PROGR gets the literal text "*PROGR*". Turning that text into a row progressive is
        ' left to WriteRecordsDetails.
        xx.FieldName = "MM_NUMERO"
        xx.FieldObject = Me.Numero
        ListKeysDetails.Add(xx)
        xx.FieldName = "MM_PROGR"
        xx.FieldObject = "*PROGR*"
        ListKeysDetails.Add(xx)

        ' The working row is passed with the collection so the base class can run each row through
        ' TrattaDettagliListaCampi while writing.
        Return MyBase.WriteRecordsDetails(Me.MovimentiMagazzino_Righe, Me.MovimentiMagazzino_Riga_Current, ListKeysDetails, StringaDetail, StringaWhere)

    End Function

    ''' <summary>
    ''' Rewrites the rows by direction before they are stored. ByRef CollDett lets the new
    ''' collection replace the caller's. ValidateOnError is reset first, because it is read at the
    ''' end.
    ''' </summary>
    Protected Overrides Function Salva_EseguiMetodiClasseDettagli(Tabella As String, Riga As Integer, CurrentObject As Object, ByRef CollDett As Collection) As Integer
        Me.ValidateOnError = False
        Me.ValidateError = ""

        Select Case Tabella

            Case "MM_MOV"
                ' Acts once, when the base class reaches the last row (Riga equals the count), so
                ' the split runs over the whole collection a single time.
                If CollDett.Count = Riga Then

                    ' The causale flags decide which quantities survive. A direction the causale
                    ' does not move is set to 0 with an empty text.
                    Dim CausaleMovim As CausaleMagazzino = Gea.GetCausaleMagazzino(Me.Causale)
                    Dim CollDettNew As New Collection

                    ' genera doppio movimento se carico e scarico
                    For Each CurrentRow As MovimentiMagazzino_Riga In CollDett
                        If Not CausaleMovim.Carico Then
                            CurrentRow.QtaCar = Gea.GEAQTA_SetQta(CurrentRow.QtaCar, 0, "")
                        End If
                        If Not CausaleMovim.Scarico Then
                            CurrentRow.QtaScar = Gea.GEAQTA_SetQta(CurrentRow.QtaScar, 0, "")
                        End If
                        Dim CurrentRow2 As MovimentiMagazzino_Riga = CurrentRow
                        ' A row with a load quantity goes to the destination warehouse, with the
                        ' source as counterpart and its unload cleared. Example: with a causale
                        ' that has only Carico, a row with load 5 and unload 3 has its unload
                        ' zeroed above. It becomes one row with Magaz = MagazDest, MagazCon =
                        ' MagazProv and load 5.
                        If CurrentRow.QtaCar.Qta > 0 Then
                            CurrentRow.Magaz = Me.MagazDest
                            CurrentRow.MagazCon = Me.MagazProv
                            CurrentRow.QtaScar = Gea.GEAQTA_SetQta(CurrentRow.QtaScar, 0, "")
                            CollDettNew.Add(CurrentRow)
                        End If
                        ' A row with an unload quantity goes to the source warehouse, with the
                        ' destination as counterpart and its load cleared. A row with neither
                        ' quantity above 0 is not added, so it disappears from the saved rows.
                        If CurrentRow2.QtaScar.Qta > 0 Then
                            CurrentRow2.Magaz = Me.MagazProv
                            CurrentRow2.MagazCon = Me.MagazDest
                            CurrentRow2.QtaCar = Gea.GEAQTA_SetQta(CurrentRow2.QtaCar, 0, "")
                            CollDettNew.Add(CurrentRow2)
                        End If
                    Next
                    ' Riporta nel originale
                    CollDett = CollDettNew
                End If
        End Select

        If Me.ValidateOnError Then
            Return 213 ' Errore bloccante
        Else

        End If

    End Function

#Region "Stampa"
    ''' <summary>
    ''' Prints the movement with the sModuloStampa layout, passing the row table name and the rows
    ''' in memory.
    ''' </summary>
    Public Sub Stampa()
        Me.Print(Me.sModuloStampa, Me.Table_Details_Righe, Me.MovimentiMagazzino_Righe)
    End Sub


#End Region

    ' ************************************************************************
    ' *** Fornisce in uscita il digit nuovo codice (cod dig 2 max)
    ' ************************************************************************
    Public Function CreaNuovoMovimento(Optional SalvaOrig As Boolean = False) As Long

        ' Copies the current movement under a new number. It optionally saves the original first;
        ' any positive result from that save makes it return 0. Then it draws a new progressive
        ' and saves header and rows. It returns the new number, or 0 on failure.
        If SalvaOrig Then
            If Me.Salva() > 0 Then
                Return 0 ' Errore salvataggio movimento originale!
            End If
        End If

        ' W_Numero is replaced before the next save, so the header and rows in memory are written
        ' under the new number.
        Me.W_Numero = Me.AssegnaProgr
        Try

            ' Svuota dettagli
            Dim NewMovs As New Collection
            ' The rows are moved into a fresh collection in the same order, with the same items.
            [Global].ClearCollection(NewMovs)
            Dim P As Integer = 0
            For Each iMov As MovimentiMagazzino_Riga In Me.MovimentiMagazzino_Righe
                P += 1
                NewMovs.Add(iMov)
            Next
            Me.MovimentiMagazzino_Righe = NewMovs
        Catch ex As Exception
            Return 0
        End Try
        ' NoVerify and SaveDetails are True. Without SaveDetails, Salva would compare causale and
        ' warehouses with the snapshot and could leave the rows unwritten for the new number.
        If Me.Salva(True, , , , True) > 0 Then
            Return 0
        End If

        Return Me.W_Numero
    End Function

    ''' <summary>
    ''' Genera Select per calcolo Giacenze
    ''' </summary>
    ''' <param name="DADATA"></param>
    ''' <param name="ADATA"></param>
    ''' <param name="MAGAZ"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Giacenze_GeneraSelect(DADATA As Date, ADATA As Date, Optional MAGAZ As String = "") As String
        ' Returns SQL text only; nothing is executed. Rows are grouped by warehouse, article and
        ' variant, with total load QC, total unload QS and GIAC = QC − QS; the _TC columns are
        ' empty strings. Example: loads of 10 and 4 and an unload of 3 for one article in one
        ' warehouse give QC 14, QS 3 and GIAC 11.
        Dim QtaRicValue As String
        Dim QtaRicPrelValue As String
        Dim StrSQL As String


        StrSQL = ""
        ' *** Carico
        QtaRicValue = "Sum(MM_MOV.MM_QTACAR)"
        ' *** Scarico
        QtaRicPrelValue = "Sum(MM_MOV.MM_QTASCAR)"
        StrSQL = StrSQL & "SELECT MM_MAGAZ, "
        StrSQL = StrSQL & "MM_CODART, "
        StrSQL = StrSQL & "MM_VAR, "
        StrSQL = StrSQL & QtaRicValue & " AS QC, "
        StrSQL = StrSQL & "('') AS QC_TC, "
        StrSQL = StrSQL & QtaRicPrelValue & " AS QS, "
        StrSQL = StrSQL & "('') AS QS_TC, "
        StrSQL = StrSQL & "(" & QtaRicValue & " - " & QtaRicPrelValue & ") AS GIAC, "
        StrSQL = StrSQL & "('') AS GIAC_TC "
        StrSQL = StrSQL & " FROM MM_MOV "

        ' WHERE
        Dim swWhere As String = "WHERE 0 = 0"
        ' WHERE 0 = 0 lets each filter start with AND. BETWEEN includes both end dates.
        swWhere = swWhere & " AND MM_DATAMOV BETWEEN " & CSQL([Global].Conv(DADATA, VariantType.Date), ConvSQL.DataS)
        swWhere = swWhere & " AND " & CSQL([Global].Conv(ADATA, VariantType.Date), ConvSQL.DataS)
        Dim LocalMAGAZ As String = [Global].Conv(MAGAZ, VariantType.String)
        ' An empty MAGAZ applies no warehouse filter; the result still has one group per
        ' warehouse.
        If LocalMAGAZ <> "" Then
            swWhere = swWhere & " AND MM_MAGAZ = " & CSQL(LocalMAGAZ, ConvSQL.Str)
        End If


        ' GROUP BY
        swWhere = swWhere & " GROUP BY MM_MAGAZ, MM_CODART, MM_VAR "
        ' ORDER
        swWhere = swWhere & " ORDER BY MM_MAGAZ, MM_CODART, MM_VAR"
        Return (StrSQL & swWhere)

    End Function

    ' ***************************************************************************
    ' **** Import OrdiniClienti *************************************************
    ' ***************************************************************************
    Public Function ImportaOrdiniAcquisto(ListaArticoli As Collection) As Integer
        ' Registers delivered quantities on customer orders and builds movement rows from them,
        ' all in one transaction. Each item carries an order number, a row position, article,
        ' variant and quantity. Consecutive items with the same order number share one loaded
        ' order; when the number changes, the previous order is saved. An order that appears again
        ' later is loaded again.
        Me.DBCLASS_ULTERR = 0

        '*** transazione su DB_ordini (gestita da questa funz, in modo da poter salvare i singoli ordini con Salva_Mov
        Dim DbTrans As New ClsB_Base.DBClass
        ' The transaction is opened here and bound to this movement, so its own Salva at the end
        ' runs in the same transaction as the orders.
        DbTrans.BeginTrans()
        Me.SetTransactionObject(DbTrans) ' Passaggio it della connection altrui


        ' Legge prodotti e crea righe movimento magazzino
        Try
            Dim Ordine As New OrdineClienti()
            ' ProgrOrd 0 means no order has been loaded yet. An item with order number 0 therefore
            ' uses the blank OrdineClienti created above, and that order is never saved, because
            ' the saves require ProgrOrd to be non-zero.
            Dim ProgrOrd As Long = 0
            For Each RigaDaOrdine As GEA_ListaArticoli_DaDocumenti In ListaArticoli
                Dim NumDoc As Long = RigaDaOrdine.NumDoc
                Dim ProgrDoc As Long = RigaDaOrdine.ProgrDoc
                Dim Art As String = RigaDaOrdine.CodArt
                Dim Var As String = RigaDaOrdine.Var
                Dim QtaCons As New GEA_Quantita
                QtaCons = RigaDaOrdine.QTA

                If ProgrOrd <> NumDoc Then
                    If ProgrOrd <> 0 Then
                        ' Saving the previous order with NoVerify and SaveDetails adds its result
                        ' to the running error total.
                        Me.DBCLASS_ULTERR = [Global].SommaErrore(Me.DBCLASS_ULTERR, Ordine.Salva(True, , , , True))
                    End If
                    ' The next order is loaded with its rows inside the shared transaction.
                    Ordine = New OrdineClienti(NumDoc, True, , DbTrans)
                    ProgrOrd = NumDoc
                End If

                ' Legge riga
                Dim NuovaCollDett As New Collection
                Dim r As Integer = 0
                ' r counts order rows from 1. The row at position ProgrDoc is updated only when
                ' its article and variant both match the item; otherwise the item changes nothing.
                ' Example: ProgrDoc 3 targets the third row.
                For Each CurrentRow As OrdiniCliente_Riga In Ordine.OrdiniCliente_Righe
                    r += 1
                    If r = ProgrDoc Then
                        If [Global].Conv(CurrentRow.Prodotto.Art, VariantType.String) = [Global].Conv(RigaDaOrdine.CodArt, VariantType.String) Then
                            If [Global].Conv(CurrentRow.Prodotto.Var, VariantType.String) = [Global].Conv(RigaDaOrdine.Var, VariantType.String) Then
                                ' AGGIUSTA L'ORDINE CLIENTE CON LA DIFFERENZA RISPETTO AL MOV.MAG, CREANDO UNA RIGA SE DEL CASO
                                CurrentRow.QtaCons = Gea.GEAQTA_Somma(CurrentRow.QtaCons, QtaCons)
                                ' The delivered quantity is added to the row's consumed quantity,
                                ' and a matching movement row is appended. ORDACQ keeps its
                                ' default True, so the quantity becomes a load.
                                Me.AggiungiRigaDaRigaOrdine(Ordine, CurrentRow, QtaCons)
                            End If
                        End If
                    End If
                    NuovaCollDett.Add(CurrentRow)
                Next
                ' The rebuilt collection, holding every row in its original order, replaces the
                ' order's rows.
                Ordine.OrdiniCliente_Righe = NuovaCollDett

            Next RigaDaOrdine
            ' Chiusura
            If ProgrOrd <> 0 Then
                ' The last loaded order is saved after the loop, since no change of number
                ' triggers it.
                Me.DBCLASS_ULTERR = [Global].SommaErrore(Me.DBCLASS_ULTERR, Ordine.Salva(True, , , , True))
            End If
        Catch ex As Exception
            ' Any exception sets SaveDB, which makes the total positive and so forces the rollback
            ' below.
            Me.DBCLASS_ULTERR = ErrInt.SaveDB
            Dim Errore As New Errore
            Errore.UnExpectedError(ErrInt.ERR_SOFTWARE_ERROR, "Importazione Ordini fallita")
        End Try

        ' The movement is saved inside the same transaction even after an error. A rollback
        ' discards it together with the orders. Salva starts DBCLASS_ULTERR again from 0, so the
        ' orders' error is kept aside and added back.
        Dim ErrOrdini As Integer = Me.DBCLASS_ULTERR
        Me.Salva(True, , , , True)
        Me.DBCLASS_ULTERR = [Global].SommaErrore(ErrOrdini, Me.DBCLASS_ULTERR)

        If Me.DBCLASS_ULTERR > 0 Then
            ' A positive total rolls back the orders and the movement together; only a zero total
            ' commits.
            DbTrans.Rollback()
        Else
            DbTrans.Commit()
        End If

        DbTrans.Close()

        Return Me.DBCLASS_ULTERR
    End Function

    ''' <summary>
    ''' Appends one movement row built from an order row. In both branches Magaz is the source and
    ''' MagazCon the destination; ORDACQ chooses whether QtaCons becomes the load or the unload, and
    ''' the other quantity is set to 0. On save, Salva_EseguiMetodiClasseDettagli, when the base
    ''' class calls it, reassigns the warehouses by direction. Returns 0, or 212 if anything throws.
    ''' </summary>
    Public Function AggiungiRigaDaRigaOrdine(Ordine As OrdineClienti, RigaOrdine As OrdiniCliente_Riga, QtaCons As GEA_Quantita, Optional ORDACQ As Boolean = True) As Long

        Try
            Dim NuovaRiga As New MovimentiMagazzino_Riga()
            NuovaRiga.SetDefault()
            NuovaRiga.Art = RigaOrdine.Prodotto.Art
            NuovaRiga.Var = RigaOrdine.Prodotto.Var

            If ORDACQ Then
                ' Quantità Lette
                NuovaRiga.Magaz = Me.MagazProv
                NuovaRiga.MagazCon = Me.MagazDest
                NuovaRiga.QtaCar = QtaCons
                NuovaRiga.QtaScar = Gea.GEAQTA_SetQta(NuovaRiga.QtaScar, 0, "")
            Else
                ' Quantità Lette
                NuovaRiga.Magaz = Me.MagazProv
                NuovaRiga.MagazCon = Me.MagazDest
                NuovaRiga.QtaScar = QtaCons
                NuovaRiga.QtaCar = Gea.GEAQTA_SetQta(NuovaRiga.QtaCar, 0, "")
            End If

            ' Cost, lot, serials and notes are copied from the order's product, so the row carries
            ' the order's price as its unit cost.
            NuovaRiga.CostoUnitario = RigaOrdine.Prodotto.Pre.Importo
            NuovaRiga.Lotto = RigaOrdine.Prodotto.Lotto
            NuovaRiga.Matricole = RigaOrdine.Prodotto.Matr
            NuovaRiga.Note = RigaOrdine.Prodotto.Note
            Me.MovimentiMagazzino_Righe.Add(NuovaRiga)
        Catch ex As Exception
            Return 212
        End Try

        Return 0

    End Function


    ''' <summary>
    ''' Crea Assemblaggio leggendo il documento corrente
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreaAssemblaggioLivello1() As Long

        ' Converts each movement row into a Documenti_Riga carrying article, variant, load
        ' quantity and serials. Unload quantity, cost, lot and notes are not carried over.
        Dim NuovaCollDett As New Collection : [Global].ClearCollection(NuovaCollDett)
        For Each MOVIM As MovimentiMagazzino_Riga In Me.MovimentiMagazzino_Righe
            ' Cambia tipo mantenendo gli stessi dati e scarta eventuali caratteristiche assenti : torna Doc_Righe esteso.
            Dim nDoc_Righe As New Documenti_Riga()
            nDoc_Righe.SetDefault()
            nDoc_Righe.Art = MOVIM.Art
            nDoc_Righe.Var = MOVIM.Var
            nDoc_Righe.Qta = MOVIM.QtaCar
            nDoc_Righe.Matr = MOVIM.Matricole
            NuovaCollDett.Add(nDoc_Righe)
        Next
        ' Reference note built from series, number and document date. Example: series "A", number
        ' 12 gives "Rif.Doc.N.A12 del " followed by the date text.
        Dim NoteAss As String = "Rif.Doc.N." + [Global].Conv(Me.NumDoc.Serie, VariantType.String) + [Global].Conv(Me.NumDoc.Numero, VariantType.String) + " del " + [Global].Conv(Me.NumDoc.Data, VariantType.String)
        ' The assembly is dated with the document date and uses the source warehouse and the
        ' project. Its return value is passed straight back.
        Return Gea.Documenti_CreaAssemblaggio(Me, [Global].Conv(Me.NumDoc.Data, VariantType.Date), Me.MagazProv, NoteAss, Me.Progetto, NuovaCollDett)

    End Function

    ' ***************************************************************************
    ' **** Stampa Schede Carico/Scarico *****************************************
    ' ***************************************************************************
    Public Function Stampa_Schede(SoloMagaz As String, DaCod As String, ACod As String, DaDataComp As Date, ADataComp As Date _
                                        , Dettagli As Boolean _
                                        , SoloFamiglia As String _
                                        , SoloCateg As String _
                                        , SoloTipoArt As String _
                                        , Optional PDF As Boolean = False _
                        ) As Integer
        Dim Riga As String
        ' 80 columns fit the summary line (19+5+17+13+13+13 = 80). 132 is used when detail lines,
        ' about 127 characters wide, are printed.
        Dim RowlenStampa As Integer = 80
        If Dettagli Then
            RowlenStampa = 132
        End If

        '************************************************************
        '********* CHIUSURE *****************************************
        '************************************************************
        Dim DataChMagazMa1 As Date = Gea.GetGBL_DATACH_MAGAZ
        ' The day after the closing date is the first open day. Example: closing 31/12/2023 gives
        ' 01/01/2024.
        DataChMagazMa1 = DataChMagazMa1.AddDays(1)
        Dim DaDataCh As Date = DataChMagazMa1.Date
        Dim ADataCh As Date = DaDataCh
        ' Elenco registro carico/scarico, eventuali nuove giacenze in periodo chiuso, partita doppia
        If DaDataComp < DaDataCh Then
            ' A start date inside the closed period is moved to the first open day, and the user
            ' is told.
            DaDataComp = DaDataCh
            Messaggio("Non possono essere elaborati dati relativi ad un periodo chiuso" & vbCrLf & "Per fare questo occorre modificare temporaneamente la data di chiusura nelle impostazioni" & vbCrLf & "verificando che i movimenti del periodo precedente non siano stati rimossi durante le operazioni di chiusura")
        End If


        '************************************************************
        '********* STAMPA *******************************************
        '************************************************************
        Dim TPrint = MyBase.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Report, PDF)
        ' When no printer object is returned, nothing is printed and 0 is returned.
        If TPrint Is Nothing Then
            Return (0)
        End If
        ' Titolo
        TPrint.PDoc.DocumentName = [Global].Traduci("Stampa Schede Articoli con movimenti") + " " + Conv(ADataCh, VariantType.String) + "-" + Conv(ADataComp, VariantType.String)

        TPrint.ChrPerRow = RowlenStampa

        Riga = ""
        Try

            Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Codice"), 19, False)
            Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Var."), 5, False)
            Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Descrizione"), 17, False)
            Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Carico"), 13, True)
            Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Scarico"), 13, True)
            Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Giacenza"), 13, True)
            ' The heading mirrors the column widths of the summary lines printed in the loop.
            TPrint.AddRow(Riga, ClsB_Base.Printer.TypeOfRow.GroupLine)

            ' *** Query che porta tutti i Mov Magaz
            Dim Strwhere As String = ""
            Dim StrWhereDett As String = ""

            ' The summary query starts at the first open day (ADataCh equals DaDataCh), not at
            ' DaDataComp. Totals therefore include movements between the closing and the requested
            ' start; the requested window affects only the detail section.
            Strwhere = Strwhere & "WHERE 0 = 0 AND "
            ' Movimenti passati dell'ultimo periodo
            Strwhere = Strwhere & " ( MM_DATAMOV BETWEEN " & CSQL([Global].Conv(ADataCh, VariantType.Date), ConvSQL.DataS)
            Strwhere = Strwhere & " AND " & CSQL([Global].Conv(ADataComp, VariantType.Date), ConvSQL.DataS)
            Strwhere = Strwhere & " ) "
            ' 1) Magazzino/i
            If SoloMagaz <> "" Then
                Strwhere = Strwhere & " AND ( MM_MAGAZ = " & CSQL([Global].Conv(SoloMagaz, VariantType.String), ConvSQL.Str) & " ) "
            End If
            ' 2) Da Codice - A Codice
            Dim WDACOD As String = DaCod
            Dim WACOD As String = ACod
            ' Applied when either bound is given. Both bounds are used as they are, so an empty
            ' bound enters BETWEEN as an empty string.
            If WDACOD <> "" Or WACOD <> "" Then
                StrWhereDett = StrWhereDett & " AND MM_CODART BETWEEN " & CSQL([Global].Conv(WDACOD, VariantType.String), ConvSQL.Str)
                StrWhereDett = StrWhereDett & " AND " & CSQL([Global].Conv(WACOD, VariantType.String), ConvSQL.Str)
            End If
            ' 3) Famiglia di magazzino
            If SoloFamiglia <> "" Then
                ' Family, category and type filters use MA_ANAG columns, available through the
                ' join built below.
                Strwhere = Strwhere & " AND ( MA_FAMIGLIA = " & CSQL([Global].Conv(SoloFamiglia, VariantType.String), ConvSQL.Str) & " ) "
            End If
            ' 4) Categoria di magazzino
            If SoloCateg <> "" Then
                Strwhere = Strwhere & " AND ( MA_CATEG = " & CSQL([Global].Conv(SoloCateg, VariantType.String), ConvSQL.Str) & " ) "
            End If
            ' 5) Tipo di Articolo
            If SoloTipoArt <> "" Then
                Strwhere = Strwhere & " AND ( MA_TIPO = " & CSQL([Global].Conv(SoloTipoArt, VariantType.String), ConvSQL.Str) & " ) "
            End If

            Dim SQLSELECT As String = ""
            ' The article join supplies the description and the family, category and type used by
            ' the filters and the GROUP BY.
            Dim Table1 As String = DBCreaJoin("MM_MOV", "MA_ANAG", "MM_MOV.MM_CODART = MA_ANAG.MA_COD")
            SQLSELECT = "SELECT MM_CODART, MA_DESCRI, MM_VAR, SUM(MM_QTACAR) AS TOTCARICO, SUM(MM_QTASCAR) AS TOTSCARICO, MA_FAMIGLIA, MA_CATEG, MA_TIPO FROM " & Table1 & " "
            SQLSELECT = SQLSELECT & Strwhere & StrWhereDett
            SQLSELECT = SQLSELECT & " GROUP BY MM_CODART, MA_DESCRI, MM_VAR, MA_FAMIGLIA, MA_CATEG, MA_TIPO"
            SQLSELECT = SQLSELECT & " ORDER BY MM_CODART, MM_VAR"

            Dim RR As New ClsB_Base.DBReader(, , SQLSELECT)
            Do While RR.Read

                ' On the desktop, DoEvents keeps the window responsive during a long report.
                If Not IsWebProject() Then System.Windows.Forms.Application.DoEvents()

                ' Totals are rounded with GBL_ARROTONDAMENTO_EURO before the balance is computed,
                ' and the balance is rounded again.
                Dim ImportoCar As Double = Arrotonda([Global].Conv(RR.FieldValue("TOTCARICO"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                Dim ImportoSca As Double = Arrotonda([Global].Conv(RR.FieldValue("TOTSCARICO"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                Dim Giacenza As Double = Arrotonda(ImportoCar - ImportoSca, Gea.GBL_ARROTONDAMENTO_EURO)

                Riga = ""
                Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(RR.FieldValue("MM_CODART"), VariantType.String), 19, False)
                Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(RR.FieldValue("MM_VAR"), VariantType.String), 4, False) & " "
                Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(RR.FieldValue("MA_DESCRI"), VariantType.String), 17, False)
                Riga = Riga & [Global].ConvNSFormat(ImportoCar, 2, 13, True, True)
                Riga = Riga & [Global].ConvNSFormat(ImportoSca, 2, 13, True, True)
                Riga = Riga & [Global].ConvNSFormat(Giacenza, 2, 13, True, True)
                TPrint.AddRow(Riga)

                ' Stampa dettagliata dei movimenti
                Try
                    ' With Dettagli, each article gets its own block: a separator, a heading, an
                    ' optional opening balance, then each movement with a running balance.
                    If Dettagli Then
                        TPrint.AddRow("          " & "".PadLeft(RowlenStampa - 10, "-"))

                        ' Intestazione
                        Riga = ""
                        Riga = Riga & [Global].ConvSSFixedLength("", 10, False)
                        Riga = Riga & [Global].ConvSSFixedLength("Data Mov.", 11, False)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Cod. Magazzino"), 25, False)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("N.Mov."), 7, False)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Num.Doc."), 10, False)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Data Doc."), 11, False)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Causale"), 14, False)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Carico"), 13, True)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Scarico"), 13, True)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Giacenza"), 13, True)
                        TPrint.AddRow(Riga)

                        Dim Giacenza2 As Double = 0
                        ' *** Giacenza Al ultimo periodo chiuso
                        Dim SQLSELECTMag As String = ""
                        Dim Table2 As String = Me.Table_Details_Righe
                        ' The opening line is printed only when the requested start is after the
                        ' first open day. Example: DaDataCh 01/01/2024 and DaDataComp 01/03/2024
                        ' give an opening period from 01/01/2024 to 29/02/2024, whose net starts
                        ' Giacenza2.
                        If DaDataComp > DaDataCh Then
                            SQLSELECTMag = "SELECT MM_CODART, MM_VAR, SUM(MM_QTACAR) AS IMPCARICO, SUM(MM_QTASCAR) AS IMPSCARICO FROM " & Table2 & " WHERE 0 = 0 "
                            Dim DaDataChMag As Date = [Global].Conv(DaDataCh, VariantType.Date)
                            Dim ADataChMag As Date = [Global].Conv(DaDataComp.AddDays(-1), VariantType.Date)
                            SQLSELECTMag = SQLSELECTMag & " AND (MM_DATAMOV Between " & CSQL(DaDataChMag, ConvSQL.DataS) & " And " & CSQL(ADataChMag, ConvSQL.DataS) & ") "
                            SQLSELECTMag = SQLSELECTMag & " AND (MM_CODART = " & CSQL(RR.FieldValue("MM_CODART"), ConvSQL.Str) & ") "
                            SQLSELECTMag = SQLSELECTMag & " AND (MM_VAR = " & CSQL(RR.FieldValue("MM_VAR"), ConvSQL.Str) & ") "
                            If SoloMagaz <> "" Then
                                SQLSELECTMag = SQLSELECTMag & " AND ( MM_MAGAZ = " & CSQL([Global].Conv(SoloMagaz, VariantType.String), ConvSQL.Str) & " ) "
                            End If
                            SQLSELECTMag = SQLSELECTMag & " GROUP BY MM_CODART, MM_VAR"
                            SQLSELECTMag = SQLSELECTMag & " ORDER BY MM_CODART, MM_VAR"
                            Dim RRMag As New ClsB_Base.DBReader(, , SQLSELECTMag)
                            If RRMag.Read Then
                                Dim DescrMag As String = "Periodo " + [Global].Conv(DaDataChMag, VariantType.String) + " - " + [Global].Conv(ADataChMag, VariantType.String)
                                Dim ImportoCarMag As Double = Arrotonda([Global].Conv(RRMag.FieldValue("IMPCARICO"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                                Dim ImportoScaMag As Double = Arrotonda([Global].Conv(RRMag.FieldValue("IMPSCARICO"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                                ' Giacenza2 starts from 0 per article, so without an opening line
                                ' the running balance counts only movements inside the window.
                                Giacenza2 += Arrotonda(ImportoCarMag - ImportoScaMag, Gea.GBL_ARROTONDAMENTO_EURO)

                                Riga = ""
                                Riga = Riga & [Global].ConvSSFixedLength("", 52, False)
                                Riga = Riga & [Global].ConvSSFixedLength(DescrMag, 36, False)
                                Riga = Riga & [Global].ConvNSFormat(ImportoCarMag, 2, 13, True, True)
                                Riga = Riga & [Global].ConvNSFormat(ImportoScaMag, 2, 13, True, True)
                                Riga = Riga & [Global].ConvNSFormat(Giacenza2, 2, 13, True, True)
                                TPrint.AddRow(Riga)
                            End If
                            RRMag.Close() : RRMag = Nothing
                        End If

                        Dim Table3 As String = DBCreaJoin("MM_MOV", "TA_CAUSALE", "MM_MOV.MM_CAUSALE = TA_CAUSALE.TA_COD")
                        Table3 = DBCreaJoin(Table3, "AN_ANAG", "MM_MOV.MM_MAGAZ = AN_ANAG.AN_COD")
                        SQLSELECTMag = "SELECT MM_MOV.*, AN_ANAG.AN_RAGSOC, TA_CAUSALE.TA_DESCRI FROM " & Table3 & " "
                        SQLSELECTMag = SQLSELECTMag & " WHERE MM_DATAMOV BETWEEN " & CSQL([Global].Conv(DaDataComp, VariantType.Date), ConvSQL.DataS)
                        SQLSELECTMag = SQLSELECTMag & " AND " & CSQL([Global].Conv(ADataComp, VariantType.Date), ConvSQL.DataS)
                        SQLSELECTMag = SQLSELECTMag & " AND MM_CODART = " & CSQL(RR.FieldValue("MM_CODART"), ConvSQL.Str)
                        SQLSELECTMag = SQLSELECTMag & " AND MM_VAR = " & CSQL(RR.FieldValue("MM_VAR"), ConvSQL.Str)
                        If SoloMagaz <> "" Then
                            SQLSELECTMag = SQLSELECTMag & " AND ( MM_MAGAZ = " & CSQL([Global].Conv(SoloMagaz, VariantType.String), ConvSQL.Str) & " ) "
                        End If
                        SQLSELECTMag = SQLSELECTMag & " ORDER BY MM_DATAMOV, MM_NUMERO "

                        ' Movements are replayed by date, then by movement number, so the running
                        ' balance follows the order in which stock changed.
                        Dim RRMag2 As New ClsB_Base.DBReader(, , SQLSELECTMag)
                        Do While RRMag2.Read

                            Dim ImportoCarMag As Double = Arrotonda([Global].Conv(RRMag2.FieldValue("MM_QTACAR"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                            Dim ImportoScaMag As Double = Arrotonda([Global].Conv(RRMag2.FieldValue("MM_QTASCAR"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                            ' Each movement adds load minus unload to the running balance.
                            ' Example: opening 10, then load 5 and unload 3 give 15 and then 12.
                            Giacenza2 += Arrotonda(ImportoCarMag - ImportoScaMag, Gea.GBL_ARROTONDAMENTO_EURO)

                            Dim NumDoc As String = ""
                            NumDoc = NumDoc + [Global].Conv(RRMag2.FieldValue("MM_TIPODOC"), VariantType.String)
                            NumDoc = NumDoc + [Global].Conv(RRMag2.FieldValue("MM_NUMDOC"), VariantType.String)

                            Dim Causale As String = ""
                            Causale = Causale + [Global].Conv(RRMag2.FieldValue("MM_CAUSALE"), VariantType.String) + " "
                            Causale = Causale + [Global].Conv(RRMag2.FieldValue("TA_CAUSALE.TA_DESCRI"), VariantType.String)

                            Riga = ""
                            Riga = Riga & [Global].ConvSSFixedLength("", 10, False)
                            Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(RRMag2.FieldValue("MM_DATAMOV"), VariantType.String), 11, False)
                            Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(RRMag2.FieldValue("MM_MAGAZ"), VariantType.String), 5, False) & " "
                            Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(RRMag2.FieldValue("AN_ANAG.AN_RAGSOC"), VariantType.String), 18, False) & " "
                            Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(RRMag2.FieldValue("MM_NUMERO"), VariantType.String), 7, False)
                            Riga = Riga & [Global].ConvSSFixedLength(NumDoc.PadLeft(9), 9, False) & " "
                            Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(RRMag2.FieldValue("MM_DATADOC"), VariantType.String), 11, False)
                            Riga = Riga & [Global].ConvSSFixedLength(Causale, 14, False)

                            Riga = Riga & [Global].ConvNSFormat(ImportoCarMag, 2, 13, True, True)
                            Riga = Riga & [Global].ConvNSFormat(ImportoScaMag, 2, 13, True, True)
                            Riga = Riga & [Global].ConvNSFormat(Giacenza2, 2, 13, True, True)
                            TPrint.AddRow(Riga)

                        Loop
                        RRMag2.Close() : RRMag2 = Nothing

                        TPrint.AddRow("          " & "".PadLeft(RowlenStampa - 10, "-"))
                        TPrint.AddRow("")
                    End If
                Catch ex As Exception
                    ' non fa nulla!
                End Try
            Loop

            RR.Close()
            RR = Nothing
        Catch ex As Exception
            ' A failure outside the per-article block stops the listing; whatever was added to
            ' TPrint is still shown below.
            ErroreGestito(Me.NomePagina, "Stampa Schede", ErrInt.NoPrinter, "Errore di impostazione stampa")
        End Try

        '************************************************************
        '********* ANTEPRIMA/STAMPA *********************************
        '************************************************************
        MyBase.Stampa_DbClassEseguiStampa(TPrint, False)

        ' The result is 0 even after errors, which are reported through ErroreGestito or swallowed
        ' per article.
        Return 0
    End Function

    ' ***************************************************************************
    ' **** Registro Carico/Scarico SETTORE TABACCHI *****************************
    ' ***************************************************************************
    Public Function RegistroCaricoScarico_SettoreTabacchi(NomeFile As String, SoloMagaz As String, DaCod As String, ACod As String, DaDataComp As Date, ADataComp As Date _
                                    , SoloFamiglia As String _
                                    , SoloCateg As String _
                                    , SoloTipoArt As String _
                                    ) As Integer
        Dim Riga As String
        ' Decimals shown in the quantity columns: 2, or 0 when the configured company name
        ' contains a specific marker.
        Dim DaDecimal As Integer = 2
        If InStr(UCase(COMPANY_NAME), "VELMARO") > 0 Then
            DaDecimal = 0
        End If
        ' Collects ;-separated lines that mirror the printed ones. They are written to NomeFile at
        ' the end, when a name is given.
        Dim RowAttach As New ArrayList

        Dim Rowlen As Integer = 132

        '************************************************************
        '********* FISCALITA` *******************************************
        '************************************************************
        Dim NsCodPresso As String = ""
        ' The tax code printed in each article heading comes from the selected warehouse's record.
        ' Without a warehouse filter it stays empty.
        If SoloMagaz <> "" Then
            Dim AnagMagaz As Anag = Gea.GetAnag(SoloMagaz)
            NsCodPresso = AnagMagaz.NsCodPressoCliente
        End If

        '************************************************************
        '********* CHIUSURE *****************************************
        '************************************************************
        Dim DataChMagazMa1 As Date = Gea.GetGBL_DATACH_MAGAZ
        DataChMagazMa1 = DataChMagazMa1.AddDays(1)
        Dim DaDataCh As Date = DataChMagazMa1.Date
        Dim ADataCh As Date = DaDataCh
        ' Elenco registro carico/scarico, eventuali nuove giacenze in periodo chiuso, partita doppia
        If DaDataComp < DaDataCh Then
            DaDataComp = DaDataCh
            Messaggio("Non possono essere elaborati dati relativi ad un periodo chiuso" & vbCrLf & "Per fare questo occorre modificare temporaneamente la data di chiusura nelle impostazioni" & vbCrLf & "verificando che i movimenti del periodo precedente non siano stati rimossi durante le operazioni di chiusura")
        End If

        ' Passed to the printer setup as a note stating which articles will be printed.
        Dim NOTA As String = "Saranno stampate le schede di carico/scarico di tutti gli articoli che hanno almeno un movimento dal " & [Global].Conv(DaDataComp, VariantType.String) & " al " & [Global].Conv(ADataComp, VariantType.String)

        '************************************************************
        '********* STAMPA *******************************************
        '************************************************************
        Dim TPrint = MyBase.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Report, False, , True, , NOTA)
        If TPrint Is Nothing Then
            Return (0)
        End If
        ' Titolo
        TPrint.PDoc.DocumentName = [Global].Traduci("Registro Carico Scarico e Rimanenze") & " " & Conv(DaDataComp, VariantType.String) & "-" & Conv(ADataComp, VariantType.String)

        TPrint.ChrPerRow = Rowlen

        Riga = ""
        Try

            Dim SQLSELECT As String = ""
            Dim Table4 As String = ""
            Dim Strwhere As String = ""
            Dim StrWhereDett As String = ""

            Strwhere = Strwhere & "WHERE 0 = 0 AND "
            ' Movimenti passati dell'ultimo periodo
            Strwhere = Strwhere & " ( MM_DATAMOV BETWEEN " & CSQL([Global].Conv(ADataCh, VariantType.Date), ConvSQL.DataS)
            Strwhere = Strwhere & " AND " & CSQL([Global].Conv(ADataComp, VariantType.Date), ConvSQL.DataS)
            Strwhere = Strwhere & " ) "
            ' 1) Magazzino/i
            If SoloMagaz <> "" Then
                Strwhere = Strwhere & " AND ( MM_MAGAZ = " & CSQL([Global].Conv(SoloMagaz, VariantType.String), ConvSQL.Str) & " ) "
            End If
            ' 2) Da Codice - A Codice
            Dim WDACOD As String = DaCod
            Dim WACOD As String = ACod
            If WDACOD <> "" Or WACOD <> "" Then
                StrWhereDett = StrWhereDett & " AND MM_CODART BETWEEN " & CSQL([Global].Conv(WDACOD, VariantType.String), ConvSQL.Str)
                StrWhereDett = StrWhereDett & " AND " & CSQL([Global].Conv(WACOD, VariantType.String), ConvSQL.Str)
            End If
            ' 3) Famiglia di magazzino
            If SoloFamiglia <> "" Then
                Strwhere = Strwhere & " AND ( MA_FAMIGLIA = " & CSQL([Global].Conv(SoloFamiglia, VariantType.String), ConvSQL.Str) & " ) "
            End If
            ' 4) Categoria di magazzino
            If SoloCateg <> "" Then
                Strwhere = Strwhere & " AND ( MA_CATEG = " & CSQL([Global].Conv(SoloCateg, VariantType.String), ConvSQL.Str) & " ) "
            End If
            ' 5) Tipo di Articolo
            If SoloTipoArt <> "" Then
                Strwhere = Strwhere & " AND ( MA_TIPO = " & CSQL([Global].Conv(SoloTipoArt, VariantType.String), ConvSQL.Str) & " ) "
            End If

            Dim Table1 As String = "MM_MOV"
            Table1 = DBCreaJoin(Table1, "MA_ANAG", "MM_MOV.MM_CODART = MA_ANAG.MA_COD")
            SQLSELECT = "SELECT MM_CODART, MA_DESCRI, MA_CODRFID, MA_PESOSPECIFICO, MM_VAR, SUM(MM_QTACAR) AS TOTCARICO, SUM(MM_QTASCAR) AS TOTSCARICO, MA_FAMIGLIA, MA_CATEG, MA_TIPO "
            ' MAX(MM_DATAMOV) is selected only for SQL Server-like and Access-like databases; on
            ' other databases ULTIMOMM is not in the query.
            If DBFunct.GetTipo_IsSQLServerLike() Or DBFunct.GetTipo_IsAccessLike() Then
                SQLSELECT = SQLSELECT & ", MAX(MM_DATAMOV) AS ULTIMOMM "
            End If
            SQLSELECT = SQLSELECT & " FROM " & Table1 & " "
            SQLSELECT = SQLSELECT & Strwhere & StrWhereDett
            SQLSELECT = SQLSELECT & " GROUP BY MM_CODART, MA_DESCRI, MA_CODRFID, MA_PESOSPECIFICO, MM_VAR, MA_FAMIGLIA, MA_CATEG, MA_TIPO"
            SQLSELECT = SQLSELECT & " ORDER BY MM_CODART, MM_VAR"

            Dim Primo As Boolean = True

            Dim RR As New ClsB_Base.DBReader(, , SQLSELECT)
            Do While RR.Read

                If Not IsWebProject() Then System.Windows.Forms.Application.DoEvents()

                Dim DataUltMovim As Date = [Global].Conv(RR.FieldValue("ULTIMOMM"), VariantType.Date)
                ' A last-movement date before 2000 is replaced with DaDataComp, so the test below
                ' does not skip the article.
                If DataUltMovim < #1/1/2000# Then
                    DataUltMovim = DaDataComp
                End If
                Dim ImportoCar As Double = Arrotonda([Global].Conv(RR.FieldValue("TOTCARICO"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                Dim ImportoSca As Double = Arrotonda([Global].Conv(RR.FieldValue("TOTSCARICO"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                Dim Giacenza As Double = Arrotonda(ImportoCar - ImportoSca, Gea.GBL_ARROTONDAMENTO_EURO)

                ' Stampa dettagliata dei movimenti
                Try
                    ' Articles whose last movement is before DaDataComp are skipped. They appear
                    ' in the query only because it starts at the first open day.
                    If DataUltMovim >= DaDataComp Then

                        ' Each article after the first starts on a new page.
                        If Primo Then
                            Primo = False
                        Else
                            TPrint.AddAfterPage()
                        End If

                        Dim Codice As String = [Global].Conv(RR.FieldValue("MA_CODRFID"), VariantType.String)
                        ' Testata(1) to Testata(4) keep the heading lines, so they can be repeated
                        ' after a forced page break further down.
                        Dim Testata(4) As String

                        Riga = ""
                        Riga = Riga & "Codice del Prodotto .... : "
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(Codice, VariantType.String), 60, False)
                        Testata(1) = Riga
                        TPrint.AddRow(Riga)
                        ' Each printed heading line has an export counterpart in label;value form.
                        RowAttach.Add("Codice del Prodotto;" & [Global].Conv(Codice, VariantType.String))

                        Riga = ""
                        Riga = Riga & "Descrizione del Prodotto : "
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(RR.FieldValue("MA_DESCRI"), VariantType.String), 60, False)
                        TPrint.AddRow(Riga)
                        Testata(2) = Riga
                        RowAttach.Add("Descrizione del Prodotto;" & [Global].Conv(RR.FieldValue("MA_DESCRI"), VariantType.String))

                        Riga = ""
                        Riga = Riga & "Codice Imposta ......... : "
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(NsCodPresso, VariantType.String), 60, False)
                        TPrint.AddRow(Riga)
                        Testata(3) = Riga
                        RowAttach.Add("Codice Imposta;" & [Global].Conv(NsCodPresso, VariantType.String))

                        Riga = ""
                        Riga = Riga & [Global].ConvSSFixedLength("", 3, False)
                        Riga = Riga & [Global].ConvSSFixedLength("N.P ", 4, False)
                        Riga = Riga & [Global].ConvSSFixedLength("Data Mov.", 11, False)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Causale"), 35, False)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("  Num.Confez."), 13, True)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci(" Cap.Conf(ml)"), 13, True)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci(" Qta tot.(ml)"), 13, True)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Carico"), 13, True)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Scarico"), 13, True)
                        Riga = Riga & [Global].ConvSSFixedLength([Global].Traduci("Giacenza"), 13, True)
                        Testata(4) = Riga

                        TPrint.AddRow("   " & "".PadLeft(Rowlen - 3, "-"))
                        TPrint.AddRow(Riga)
                        TPrint.AddRow("   " & "".PadLeft(Rowlen - 3, "-"))
                        ' The export header names the nine columns that each data line writes, in
                        ' the same order.
                        RowAttach.Add("N.P;Data Mov.;Causale;Num.Confezioni;Cap.Confezione (ml);Qta totale(ml);Carico;Scarico;Giacenza")

                        Dim DescrMag As String = ""
                        Dim ImportoCarMag As Double = 0
                        Dim ImportoScaMag As Double = 0
                        Dim NumConfeMag As Integer = 0
                        Dim SommaConfeMag As Double
                        ' The specific weight fills the capacity column and multiplies each
                        ' quantity to give the total column.
                        Dim PesoSpecifico As Single = [Global].Conv(RR.FieldValue("MA_PESOSPECIFICO"), VariantType.Single)
                        Dim Giacenza2 As Double = 0
                        Dim SQLSELECTMag As String = ""
                        ' Opening line covering the first open day up to the day before
                        ' DaDataComp. It is printed with DaDataComp as its date.
                        If DaDataComp > DaDataCh Then
                            SQLSELECTMag = "SELECT MM_CODART, MM_VAR, SUM(MM_QTACAR) AS IMPCARICO, SUM(MM_QTASCAR) AS IMPSCARICO FROM " & Me.Table_Details_Righe & " WHERE 0 = 0 "
                            Dim DaDataChMag As Date = [Global].Conv(DaDataCh, VariantType.Date)
                            Dim ADataChMag As Date = [Global].Conv(DaDataComp.AddDays(-1), VariantType.Date)
                            SQLSELECTMag = SQLSELECTMag & " AND (MM_DATAMOV Between " & CSQL(DaDataChMag, ConvSQL.DataS) & " And " & CSQL(ADataChMag, ConvSQL.DataS) & ") "
                            SQLSELECTMag = SQLSELECTMag & " AND (MM_CODART = " & CSQL([Global].Conv(RR.FieldValue("MM_CODART"), VariantType.String), ConvSQL.Str) & ") "
                            SQLSELECTMag = SQLSELECTMag & " AND (MM_VAR = " & CSQL([Global].Conv(RR.FieldValue("MM_VAR"), VariantType.String), ConvSQL.Str) & ") "
                            If SoloMagaz <> "" Then
                                SQLSELECTMag = SQLSELECTMag & " AND ( MM_MAGAZ = " & CSQL([Global].Conv(SoloMagaz, VariantType.String), ConvSQL.Str) & " ) "
                            End If
                            SQLSELECTMag = SQLSELECTMag & " GROUP BY MM_CODART, MM_VAR"
                            SQLSELECTMag = SQLSELECTMag & " ORDER BY MM_CODART, MM_VAR"
                            Dim RRMag As New ClsB_Base.DBReader(, , SQLSELECTMag)
                            If RRMag.Read Then
                                DescrMag = "Giacenza Periodo Precedente "
                                ImportoCarMag = Arrotonda([Global].Conv(RRMag.FieldValue("IMPCARICO"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                                ImportoScaMag = Arrotonda([Global].Conv(RRMag.FieldValue("IMPSCARICO"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                                Giacenza2 += Arrotonda(ImportoCarMag - ImportoScaMag, 0.01)

                                ' Saldo is the absolute net quantity; the balance column keeps the
                                ' sign. Example: a net of −12 with specific weight 0.5 gives Saldo
                                ' 12 and a total of 6.
                                Dim Saldo As Double = Arrotonda(ImportoCarMag - ImportoScaMag, 0.01)
                                If Saldo < 0 Then Saldo = Saldo * -1

                                SommaConfeMag = Arrotonda(PesoSpecifico * Saldo, 0.01)

                                ' NumConfeMag numbers the printed lines in the N.P column; the
                                ' opening line counts as the first.
                                NumConfeMag += 1
                                Riga = ""
                                Riga = Riga & [Global].ConvSSFixedLength("", 3, False)
                                Riga = Riga & [Global].ConvSSFixedLength([Global].ConvNSConSpazi(NumConfeMag, 3), 4, False)
                                Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(DaDataComp, VariantType.String), 11, False)
                                Riga = Riga & [Global].ConvSSFixedLength(DescrMag, 35, False)
                                Riga = Riga & [Global].ConvNSFormat(Saldo, DaDecimal, 13, True, True)
                                Riga = Riga & [Global].ConvNSFormat(PesoSpecifico, DaDecimal, 13, True, True)
                                Riga = Riga & [Global].ConvNSFormat(SommaConfeMag, DaDecimal, 13, True, True)
                                Riga = Riga & [Global].ConvSSFixedLength("", 13, False)
                                Riga = Riga & [Global].ConvSSFixedLength("", 13, False)
                                Riga = Riga & [Global].ConvNSFormat(Giacenza2, DaDecimal, 13, True, True)
                                TPrint.AddRow(Riga)

                                Dim RO As String = ""
                                RO = RO & [Global].Conv([Global].ConvNSConSpazi(NumConfeMag, 3), VariantType.String) & ";"
                                RO = RO & [Global].Conv([Global].Conv(DaDataComp, VariantType.String), VariantType.String) & ";"
                                RO = RO & [Global].Conv(DescrMag, VariantType.String) & ";"
                                RO = RO & [Global].Conv(Saldo, VariantType.String) & ";"
                                RO = RO & [Global].Conv(PesoSpecifico, VariantType.String) & ";"
                                RO = RO & [Global].Conv(SommaConfeMag, VariantType.String) & ";"
                                RO = RO & [Global].Conv("", VariantType.String) & ";"
                                RO = RO & [Global].Conv("", VariantType.String) & ";"
                                RO = RO & [Global].Conv(Giacenza2, VariantType.String) & ";"
                                RowAttach.Add(RO)
                            End If
                            RRMag.Close() : RRMag = Nothing
                        End If

                        Dim Table3 As String = DBCreaJoin("MM_MOV", "TA_CAUSALE", "MM_MOV.MM_CAUSALE = TA_CAUSALE.TA_COD")
                        Table3 = DBCreaJoin(Table3, "AN_ANAG", "MM_MOV.MM_MAGAZ = AN_ANAG.AN_COD")
                        SQLSELECTMag = "SELECT MM_MOV.*, AN_ANAG.AN_RAGSOC, TA_CAUSALE.TA_DESCRI FROM " & Table3 & " "
                        SQLSELECTMag = SQLSELECTMag & " WHERE MM_DATAMOV BETWEEN " & CSQL([Global].Conv(DaDataComp, VariantType.Date), ConvSQL.DataS)
                        SQLSELECTMag = SQLSELECTMag & " AND " & CSQL([Global].Conv(ADataComp, VariantType.Date), ConvSQL.DataS)
                        SQLSELECTMag = SQLSELECTMag & " AND MM_CODART = " & CSQL([Global].Conv(RR.FieldValue("MM_CODART"), VariantType.String), ConvSQL.Str)
                        SQLSELECTMag = SQLSELECTMag & " AND MM_VAR = " & CSQL([Global].Conv(RR.FieldValue("MM_VAR"), VariantType.String), ConvSQL.Str)
                        If SoloMagaz <> "" Then
                            SQLSELECTMag = SQLSELECTMag & " AND ( MM_MAGAZ = " & CSQL([Global].Conv(SoloMagaz, VariantType.String), ConvSQL.Str) & " ) "
                        End If
                        SQLSELECTMag = SQLSELECTMag & " ORDER BY MM_DATAMOV, MM_NUMERO "

                        Dim RRMag2 As New ClsB_Base.DBReader(, , SQLSELECTMag)
                        Do While RRMag2.Read

                            Dim ImportoCarMag2 As Double = Arrotonda([Global].Conv(RRMag2.FieldValue("MM_QTACAR"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                            Dim ImportoScaMag2 As Double = Arrotonda([Global].Conv(RRMag2.FieldValue("MM_QTASCAR"), VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
                            ' The running balance is rounded to 0.01 here, while the loaded and
                            ' unloaded amounts use GBL_ARROTONDAMENTO_EURO.
                            Giacenza2 += Arrotonda(ImportoCarMag2 - ImportoScaMag2, 0.01)

                            Dim Saldo1 As Double = Arrotonda(ImportoCarMag2 - ImportoScaMag2, 0.01)
                            If Saldo1 < 0 Then Saldo1 = Saldo1 * -1
                            Dim SOMMA As Double = Arrotonda(PesoSpecifico * Saldo1, 0.01)

                            Dim NumDoc As String = ""
                            NumDoc = NumDoc & [Global].Conv(RRMag2.FieldValue("MM_TIPODOC"), VariantType.String)
                            NumDoc = NumDoc & [Global].Conv(RRMag2.FieldValue("MM_NUMDOC"), VariantType.String)

                            Dim Causale As String = ""
                            Causale = Causale & [Global].Conv(RRMag2.FieldValue("MM_CAUSALE"), VariantType.String) & " "
                            Causale = Causale & [Global].Conv(RRMag2.FieldValue("TA_CAUSALE.TA_DESCRI"), VariantType.String)

                            ' For the marked company, a page break is inserted before the next
                            ' line when NumConfeMag is a positive multiple of 90, and the four
                            ' saved heading lines are repeated. 90 gives Int(1)*90 = 90 and
                            ' breaks; 91 gives Int(1.01)*90 = 90 ≠ 91 and does not.
                            If InStr(UCase(COMPANY_NAME), "VELMARO") > 0 Then
                                ' Driver con codice del prodotto fisso
                                Dim CodeBarraF As Boolean = False
                                If NumConfeMag > 0 Then
                                    Const RowsePerPage = 90
                                    If NumConfeMag = Int(NumConfeMag / RowsePerPage) * RowsePerPage Then
                                        CodeBarraF = True
                                    End If
                                End If
                                If CodeBarraF Then
                                    TPrint.AddRow("   " & "".PadLeft(Rowlen - 3, "-"))

                                    TPrint.AddAfterPage()
                                    TPrint.AddRow(Testata(1))
                                    TPrint.AddRow(Testata(2))
                                    TPrint.AddRow(Testata(3))
                                    TPrint.AddRow("   " & "".PadLeft(Rowlen - 3, "-"))

                                    TPrint.AddRow(Testata(4))
                                    TPrint.AddRow("   " & "".PadLeft(Rowlen - 3, "-"))
                                End If
                            End If

                            NumConfeMag += 1
                            Riga = ""
                            Riga = Riga & [Global].ConvSSFixedLength("", 3, False)
                            Riga = Riga & [Global].ConvSSFixedLength([Global].ConvNSConSpazi(NumConfeMag, 3), 4, False)
                            Riga = Riga & [Global].ConvSSFixedLength([Global].Conv(RRMag2.FieldValue("MM_DATAMOV"), VariantType.String), 11, False)
                            Riga = Riga & [Global].ConvSSFixedLength(Causale, 35, False)
                            Riga = Riga & [Global].ConvNSFormat(Saldo1, DaDecimal, 13, True, True)
                            Riga = Riga & [Global].ConvNSFormat(PesoSpecifico, DaDecimal, 13, True, True)
                            Riga = Riga & [Global].ConvNSFormat(SOMMA, DaDecimal, 13, True, True)
                            ' Unlike the opening line, movement lines also print the raw load and
                            ' unload amounts.
                            Riga = Riga & [Global].ConvNSFormat(ImportoCarMag2, DaDecimal, 13, True, True)
                            Riga = Riga & [Global].ConvNSFormat(ImportoScaMag2, DaDecimal, 13, True, True)
                            Riga = Riga & [Global].ConvNSFormat(Giacenza2, DaDecimal, 13, True, True)
                            TPrint.AddRow(Riga)

                            Dim RO As String = ""
                            RO = RO & [Global].Conv([Global].ConvNSConSpazi(NumConfeMag, 3), VariantType.String) & ";"
                            RO = RO & [Global].Conv([Global].Conv(RRMag2.FieldValue("MM_DATAMOV"), VariantType.String), VariantType.String) & ";"
                            RO = RO & [Global].Conv(Causale, VariantType.String) & ";"
                            RO = RO & [Global].Conv(Saldo1, VariantType.String) & ";"
                            RO = RO & [Global].Conv(PesoSpecifico, VariantType.String) & ";"
                            RO = RO & [Global].Conv(SOMMA, VariantType.String) & ";"
                            RO = RO & [Global].Conv(ImportoCarMag2, VariantType.String) & ";"
                            RO = RO & [Global].Conv(ImportoScaMag2, VariantType.String) & ";"
                            RO = RO & [Global].Conv(Giacenza2, VariantType.String) & ";"
                            RowAttach.Add(RO)

                        Loop
                        RRMag2.Close() : RRMag2 = Nothing

                        TPrint.AddRow("   " & "".PadLeft(Rowlen - 3, "-"))
                        TPrint.AddRow("")

                        ' An empty export line separates the articles.
                        RowAttach.Add("")
                    End If
                Catch ex As Exception
                    ' non fa nulla!
                End Try
            Loop

            RR.Close()
            RR = Nothing
        Catch ex As Exception
            ErroreGestito(Me.NomePagina, "Registro Carico Scarico", ErrInt.NoPrinter, "Errore di impostazione stampa")
        End Try

        If NomeFile <> "" Then
            ' The export file is written after the Try, so it is written even if printing failed
            ' partway through.
            IOWriteTextFile(NomeFile, RowAttach)
        End If

        '************************************************************
        '********* ANTEPRIMA/STAMPA *********************************
        '************************************************************
        MyBase.Stampa_DbClassEseguiStampa(TPrint, False)

        Return 0
    End Function

    ''' <summary>
    ''' Ritorn un elenco composto da una colonna che riporta le matricole disponibili per almeno un Diff.Prezzo o Prezzo riferiti ad un cliente.
    ''' </summary>
    ''' <param name="iMagaz">Magazzino</param>
    ''' <param name="iCodArt">Codice Articolo</param>
    ''' <param name="iVar">Variante</param>
    ''' <param name="iCodCli">Cod.Cli per diff.prezzo/sconto da applicare</param>
    ''' <returns>Collection dei valori</returns>
    ''' <remarks></remarks>
    Public Function GeneraElencoMatricoleDisponibili(iMagaz As String, iCodArt As String, iVar As String, iCodCli As String) As Collection
        ' Replays every movement that carries serials for one warehouse, article and variant, in
        ' date order, and keeps the serials still present. A load adds its serials, removing any
        ' earlier copy first; an unload removes them. Example: S1 loaded and later unloaded is not
        ' listed, and S2 loaded twice is listed once.
        Dim ArrayAllMatr As New ArrayList : ArrayAllMatr.Clear()
        Try
            Dim SQLSELECT As String = "SELECT * FROM MM_MOV "
            SQLSELECT = SQLSELECT & " WHERE MM_MAGAZ = " & CSQL(iMagaz, ConvSQL.Str)
            SQLSELECT = SQLSELECT & " AND MM_CODART = " & CSQL(iCodArt, ConvSQL.Str)
            SQLSELECT = SQLSELECT & " AND MM_VAR = " & CSQL(iVar, ConvSQL.Str)
            ' Only movements with a non-empty serial field are read, since the others cannot
            ' change the list.
            SQLSELECT = SQLSELECT & " AND MM_MATR <> " & CSQL("", ConvSQL.Str)
            ' The special value "VENDITA" restricts the movements to the purchase causali returned
            ' by GetElencoCausaliAcquisto, when that list is not empty.
            If [Global].Conv(iCodCli, VariantType.String) = "VENDITA" Then
                Dim CausaleX As String = Gea.GetElencoCausaliAcquisto()
                If CausaleX <> "" Then
                    SQLSELECT = SQLSELECT & " AND " & CausaleX
                End If
            End If
            ' Order matters: a later unload must be applied after the load it cancels.
            SQLSELECT = SQLSELECT & " ORDER BY MM_DATAMOV, MM_NUMERO"
            Dim RR As New ClsB_Base.DBReader(, , SQLSELECT)
            Dim DataUltimaEntrata As Long = 0
            Do While RR.Read
                Dim AggiungiM As Boolean = False
                Dim RemoveM As Boolean = False
                ' **** ATTIVO MAS DATA E` PIU ALTO
                Dim ProgrEntrata As Long = 0
                Dim Magaz As String = [Global].Conv(RR.FieldValue("MM_MAGAZ"), VariantType.String)
                Dim MagazCon As String = [Global].Conv(RR.FieldValue("MM_CONMAGAZ"), VariantType.String)
                Dim QtaC As Double = [Global].Conv(RR.FieldValue("MM_QTACAR"), VariantType.Double)
                Dim QtaS As Double = [Global].Conv(RR.FieldValue("MM_QTASCAR"), VariantType.Double)
                Dim MATR As String = [Global].Conv(RR.FieldValue("MM_MATR"), VariantType.String)
                ' A load counts when no customer is given, when the counterpart warehouse equals
                ' the customer code, or when the code is "VENDITA".
                If [Global].Conv(Magaz, VariantType.String) = [Global].Conv(iMagaz, VariantType.String) And QtaC > 0 Then
                    ' SOLO SE PART MAG SI E` VERAMENTE CONFERMATO CHE ARRIVANO IN MAGAZZINO, 
                    ' Quindi o forzamente la causale di acq o la memorizzazione del codice cliente della prima
                    ' che ha creato tutte le operaz, oppure assegnazione contromagaz e contromagaz=compagno 
                    ' pari al cliente
                    If [Global].Conv(iCodCli, VariantType.String) = "" Then
                        AggiungiM = True
                    Else
                        If [Global].Conv(iCodCli, VariantType.String) = [Global].Conv(MagazCon, VariantType.String) Then
                            AggiungiM = True
                        End If
                        If [Global].Conv(iCodCli, VariantType.String) = "VENDITA" Then
                            AggiungiM = True
                        End If
                    End If
                End If
                ' An unload in the warehouse removes its serials whatever the customer, so a row
                ' with both quantities adds and then removes the same serials.
                If [Global].Conv(Magaz, VariantType.String) = [Global].Conv(iMagaz, VariantType.String) And QtaS > 0 Then
                    RemoveM = True
                End If
                If AggiungiM Or RemoveM Then
                    Dim StrMatr As String = ""
                    Dim NRighe As Integer = [Global].NRigheCampoMemo(MATR)
                    Dim K As Integer
                    For K = 1 To NRighe
                        StrMatr = [Global].Conv([Global].RigaCampoMemo(MATR, K), VariantType.String)
                        Try
                            If AggiungiM Then
                                Try
                                    ' Removing before adding keeps a single copy of a serial that
                                    ' is loaded more than once.
                                    ArrayAllMatr.Remove(StrMatr)
                                Catch ex As Exception
                                    ' Non fa nulla
                                End Try
                                ArrayAllMatr.Add(StrMatr)
                            End If
                            If RemoveM Then
                                ArrayAllMatr.Remove(StrMatr)
                            End If
                        Catch ex As Exception
                            ' Non fa nulla
                        End Try
                    Next

                End If
            Loop
            RR.Close() : RR = Nothing
        Catch ex As Exception
            ' Non fa nulla
        End Try
        ' The result is sorted as text, not in the order the serials arrived.
        ArrayAllMatr.Sort()
        Dim NewCollectionOfMatr As New Collection : [Global].ClearCollection(NewCollectionOfMatr)
        Dim Matr1 As String = ""
        For Each Matr1 In ArrayAllMatr
            NewCollectionOfMatr.Add(Matr1)
        Next
        Return (NewCollectionOfMatr)

    End Function

    ' ***************************************************************************
    ' **** Import Da File CSV *****************************************
    ' ***************************************************************************
    Public Function ImportaRighe_DaCSV(Optional FileCSV As String = "" _
        ) As Long
        ' A missing file shows a message and imports nothing.
        If Not IOExist(FileCSV) Then
            Messaggio(FileCSV & " : " & Traduci("File non trovato"))
            Return 0
        End If

        Dim ArrayList As New ArrayList
        ArrayList = IOReadTextFile_ArrayList(FileCSV)
        ' Salto intestazione:

        Dim Righe As Integer = ArrayList.Count
        Dim x1, xImportator As Integer
        Dim ImportAll As Boolean = False
        xImportator = 0
        ' Starting at 2 skips the header line. The list is zero-based, hence x1 − 1.
        For x1 = 2 To Righe
            Dim Riga1 As String = ArrayList(x1 - 1)
            Debug.Print(x1)
            ' Expected columns, separated by semicolons: article, variant, load quantity, unload
            ' quantity, unit cost.
            Dim ArticoloRead As String = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 1, ";"), VariantType.String)
            Dim VariRead As String = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 2, ";"), VariantType.String)
            Dim QtaCar As Single = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 3, ";"), VariantType.Single)
            Dim QtaScar As Single = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 4, ";"), VariantType.Single)
            Dim CostoU As Double = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 5, ";"), VariantType.Double)
            ' On the desktop, the first data line is shown for confirmation. Answering No returns
            ' 0 before any row is added.
            If x1 = 2 Then
                ' Controllo Campi Opzionali
                If Not IsWebProject() Then
                    Dim Msg2 As String = Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente") & vbCrLf
                    Msg2 = Msg2 & "Codice : " & ArticoloRead & vbCrLf
                    Msg2 = Msg2 & "Variante : " & VariRead & vbCrLf
                    Msg2 = Msg2 & "Qta Carico : " & QtaCar & vbCrLf
                    Msg2 = Msg2 & "Qta Scarico : " & QtaScar & vbCrLf
                    Msg2 = Msg2 & "Costo : " & CostoU & vbCrLf
                    Msg2 = Msg2 & Traduci("Si vuole procedere ?") & vbCrLf
                    If GlobalF35.Wpf_MessageBox(Msg2, Traduci("Conferma"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.No Then Return 0
                End If
            End If
            ' A line is imported only when it has an article code, a quantity above 0, and an
            ' article that exists. Other lines are skipped without being counted.
            If ArticoloRead <> "" Then
                If QtaCar > 0 Or QtaScar > 0 Then
                    Dim Maga1 As New MagaRead(ArticoloRead)
                    If Maga1.Exist Then

                        Dim NuovaRiga As New MovimentiMagazzino_Riga()
                        NuovaRiga.SetDefault()

                        NuovaRiga.Art = ArticoloRead
                        NuovaRiga.Var = VariRead
                        NuovaRiga.QtaCar.Qta = QtaCar
                        NuovaRiga.QtaCar.Qta_TC = QtaCar
                        ' Both quantities take the article's first unit of measure.
                        NuovaRiga.QtaCar.UnMis = Maga1.UnMis1
                        NuovaRiga.QtaScar.Qta = QtaScar
                        NuovaRiga.QtaScar.Qta_TC = QtaScar
                        NuovaRiga.QtaScar.UnMis = Maga1.UnMis1
                        NuovaRiga.CostoUnitario = CostoU

                        ' Rows are appended to the collection in memory; nothing is saved here.
                        ' The caller saves the movement.
                        Me.MovimentiMagazzino_Righe.Add(NuovaRiga)

                        xImportator = xImportator + 1

                    End If
                End If
            End If

        Next

        ' Returns the number of rows added, not the number of lines read.
        Return (xImportator)

    End Function

    ' ***************************************************************************
    ' **** Registrazione Carico/Scarico Interno *********************************
    ' ***************************************************************************
    Public Function ImportaDaCSV(FileCSV As String, Optional ByVal LabelCounter As Object = Nothing, Optional ByVal VerificaFormato As Boolean = True _
        ) As Integer
        If Not IOExist(FileCSV) Then
            ' Exit Function returns 0, the default of the Integer result.
            Exit Function
        End If
        Dim ArrayList As New ArrayList
        ArrayList = IOReadTextFile_ArrayList(FileCSV)

        Dim Righe As Integer = ArrayList.Count
        Dim xRead As Integer = 0
        Dim xImportator As Integer = 0
        Dim Salto_XRead As Integer = 0
        ' The document number of the last group. The starting value only has to differ from the
        ' first line's number.
        Dim PivotNumDoc As String = "????"
        Do
            xRead = xRead + 1
            If xRead > Righe Then
                Exit Do
            End If
            Dim Riga1 As String = ArrayList(xRead - 1)
            Try
                Dim NumDoc As String = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 1, ";"), VariantType.String)
                Dim DataDoc As Date = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 2, ";"), VariantType.Date)
                ' A line starts a group when its date is after 1/1/2020 and its document number
                ' differs, ignoring case, from the previous group's. Any other line is skipped.
                If DataDoc > #1/1/2020# Then
                    If UCase(NumDoc) <> UCase(PivotNumDoc) Then
                        PivotNumDoc = UCase(NumDoc)
                        Dim ArtDDTRead As String = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 3, ";"), VariantType.String)
                        Dim Var1 As String = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 4, ";"), VariantType.String)
                        Dim Car1 As Single = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 5, ";"), VariantType.Single)
                        Dim Scar1 As Single = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 6, ";"), VariantType.Single)

                        Dim ImportaFattura As Boolean = True
                        ' On the desktop, the first group is shown for confirmation once;
                        ' VerificaFormato is then cleared. Answering No returns 0, even if earlier
                        ' groups were saved.
                        If Not IsWebProject() And VerificaFormato Then
                            Dim Msg2 As String = Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente") & vbCrLf
                            Msg2 = Msg2 & vbCrLf
                            Msg2 = Msg2 & "Numero Doc. : " & NumDoc & vbCrLf
                            Msg2 = Msg2 & "Data : " & DataDoc & vbCrLf
                            Msg2 = Msg2 & "Codice Articolo : " & ArtDDTRead & vbCrLf
                            Msg2 = Msg2 & "Qta Carico : " & Car1 & vbCrLf
                            Msg2 = Msg2 & "Qta Scarico : " & Scar1 & vbCrLf
                            Msg2 = Msg2 & vbCrLf
                            Msg2 = Msg2 & Traduci("Si vuole procedere ?") & vbCrLf
                            If GlobalF35.Wpf_MessageBox(Msg2, Traduci("Conferma"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.No Then
                                Exit Function
                            End If
                            VerificaFormato = False
                        End If

                        ' Each group becomes a separate movement, saved at once. This instance is
                        ' not modified.
                        Dim MovGea As MovimentoMagazzino = New MovimentoMagazzino()
                        MovGea.DataMov = [Global].Conv(DataDoc, VariantType.Date)
                        MovGea.NumDoc.Numero = [Global].Conv(NumDoc, VariantType.Integer)
                        MovGea.NumDoc.Data = [Global].Conv(DataDoc, VariantType.Date)
                        ' Imported movements use the processing causale and the default warehouse
                        ' as both source and destination.
                        MovGea.Causale = Gea.GetGBL_CAUSALI_LAVORAZIONE()
                        MovGea.MagazProv = Gea.GetGBL_MAGAZ()
                        MovGea.MagazDest = Gea.GetGBL_MAGAZ()

                        ' Consistentizza la collection
                        MovGea.MovimentiMagazzino_Righe.Clear()
                        ' The first line of the group becomes the first row. The quantity text is
                        ' set to the same value as the number.
                        Dim NuovaRiga As New MovimentiMagazzino_Riga()
                        NuovaRiga.SetDefault()
                        NuovaRiga.Art = ArtDDTRead
                        NuovaRiga.Var = Var1
                        NuovaRiga.QtaCar = Gea.GEAQTA_SetQta(NuovaRiga.QtaCar, Car1, Car1)
                        NuovaRiga.QtaScar = Gea.GEAQTA_SetQta(NuovaRiga.QtaScar, Scar1, Scar1)
                        MovGea.MovimentiMagazzino_Righe.Add(NuovaRiga)

                        ' è ok continua
                        Do
                            ' Following lines join the group while their document number matches,
                            ' ignoring case; their dates are not checked. The first line that
                            ' differs is stepped back, so the outer loop starts the next group
                            ' with it.
                            xRead = xRead + 1
                            If xRead > Righe Then
                                Exit Do
                            End If
                            Riga1 = ArrayList(xRead - 1)
                            NumDoc = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 1, ";"), VariantType.String)
                            If UCase(NumDoc) <> UCase(PivotNumDoc) Then
                                xRead = xRead - 1 ' Corregge
                                Exit Do
                            End If
                            ArtDDTRead = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 3, ";"), VariantType.String)
                            ' Aggiunge riga
                            ' Specifico Progettuale
                            Var1 = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 4, ";"), VariantType.String)
                            Car1 = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 5, ";"), VariantType.Single)
                            Scar1 = [Global].Conv(CampoMemoRigaColonna(Riga1, 1, 6, ";"), VariantType.Single)
                            NuovaRiga = New MovimentiMagazzino_Riga()
                            NuovaRiga.SetDefault()
                            NuovaRiga.Art = ArtDDTRead
                            NuovaRiga.Var = Var1
                            NuovaRiga.QtaCar = Gea.GEAQTA_SetQta(NuovaRiga.QtaCar, Car1, Car1)
                            NuovaRiga.QtaScar = Gea.GEAQTA_SetQta(NuovaRiga.QtaScar, Scar1, Scar1)
                            MovGea.MovimentiMagazzino_Righe.Add(NuovaRiga)
                            ' Counts continuation lines, used by the progress text.
                            Salto_XRead = Salto_XRead + 1
                        Loop

                        ' scrive
                        If MovGea.Salva(True, , , , True) = 0 Then
                            xImportator += 1
                        End If
                        ' Skipped = lines read − groups saved − continuation lines. Example: 10
                        ' lines, 3 groups saved, 4 continuation lines give 3 skipped. A group
                        ' whose save fails adds its first line to the skipped count.
                        [Global].LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " : " & xImportator & " e " & Salto_XRead & " righe, Saltate : " & xRead - xImportator - Salto_XRead & " (Tot." & Righe & ")", True)

                    End If
                End If

            Catch ex As Exception
                Dim Errore As New ClsB_Base.Errore
                ' An exception is logged with the line index and the loop goes on with the next
                ' line.
                Errore.ManagedInternalError("", Me.[GetType]().ToString(), ErrInt.DbInsertFailed, [Global].Traduci("Operazione fallita") & " Errore sulla riga " & xRead)
            End Try

        Loop

        [Global].LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " : " & xImportator, True)
        ' Returns the number of movements saved, not the number of lines.
        Return (xImportator)

    End Function


End Class
