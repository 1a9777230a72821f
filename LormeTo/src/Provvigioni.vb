' Keeps a commission settlement for one agent: a header row in FA_TPROVV (agent, settlement date,
' period, total, notes) and its detail rows in FA_DPROVV, held in the Provvigioni_Righe
' collection. Loading, saving and deleting go through the DBClass base: the Trattà overrides bind
' columns to fields, while the ComponiFromJoin functions and WhereProvvigioni_Righe build the SQL.
' Valorizza recomputes each row's commission and the header total; Salva calls it before writing
' TF_IMP_PROVV and can also create a payable due date in SC_SCADENZIARIO, which Elimina removes by
' the same number. ArchiviazioneScadenze builds whole settlements from invoice rows, one per agent
' and one per subagent. The print overrides lay out header fields and turn each row into
' fixed-width text lines.
Imports ClsB_Base.Global
Imports System.Web
Imports ClsB_Base
Imports ClsB_BaseUC.UCWPF_SuperListView
Imports System.ServiceModel
Imports ClsB_BaseUC
Imports DorroVo
Imports VBCollection = Microsoft.VisualBasic.Collection

''' <summary>
''' Header fields are public and bound to FA_TPROVV columns in TrattaListaCampi; the key is
''' W_Numero, exposed read-only through Numero; rows live in Provvigioni_Righe as Provvigioni_Riga
''' items.
''' </summary>
Public Class Provvigioni
  Inherits ClsB_Base.DBClass
#Region "Variabili Generiche della classe"
  ' Attributi interni della classe DBClass
  Private Table_Details_Righe As String = "FA_DPROVV"

  ' Stringa di Join di campi che identificano la chiave principale
  Protected W_Numero As Long

  ' Elenco dei campi utilizzati 
  Public Agente As String
  ''' <summary>
  ''' Filled from AN_ANAG.AN_RAGSOC through the join on TF_AGENTE = AN_COD that ComponiFromJoin
  ''' adds, so it names the agent whose code is in Agente.
  ''' </summary>
  Public Agente_Desc As String
  ''' <summary>
  ''' Salva truncates this to its date part; it becomes both the due date and the document date of
  ''' the payable that Salva may create, and ArchiviazioneScadenze uses it to find the settlements
  ''' to replace.
  ''' </summary>
  Public Data_Provvigioni As Date
  Public Data_Inizio As Date
  Public Data_Fine As Date
  ''' <summary>
  ''' Recomputed by Valorizza as the sum of the rows' ImpProvvAg, each rounded to
  ''' GBL_ARROTONDAMENTO_EURO; Salva writes it to TF_IMP_PROVV with a separate UPDATE.
  ''' </summary>
  Public Importo_Provvigioni As Double
  Public Note As String

  ' Impostare a True per ignorare l'eccezione del campo DataGridMaster nelle Save dei dettagli
  Private IgnoraDGMInScritturaDettagli As Boolean = False

#End Region

#Region "Variabili specifiche della classe"
    ' Collection dei Dettagli
    Public Provvigioni_Righe As New VBCollection
    ' Classe in cui viene caricato il dettaglio Corrente (identificata da riga selezionata o cliccata)
    Public Provvigioni_Riga_Current As Provvigioni_Riga
    ' Listview di Riferimento
    Private Provvigioni_Righe_LV As Object = Nothing
    ' Elenco dei campi da estrarre in caso di Refresh dell'afterInsert su File di provenienza
    Public Provvigioni_Righe_LV_SoloCampi() As String = Nothing
    ' Obbligatorio: Parametro che si può utilizzare nell'XML come stampa da utilizzare
    Private sModuloStampa As String = "Provvigioni"
    ''' <summary>
    ''' When True, Salva_ValidaClasse adds a validation error for the header.
    ''' </summary>
    Private BErroreSuInsertImpegnato As Boolean = False
#End Region

    Private W_DATA As Date = Now
    ''' <summary>
    ''' Cache of FatturaClienti objects keyed by the invoice id as text, filled while rows are
    ''' written so that rows of the same invoice load it from the database once; entries stay for
    ''' the life of this object.
    ''' </summary>
    Private cELEFATT As New VBCollection
    ''' <summary>
    ''' The primary key is the single column TF_NUMERO, bound to W_Numero; 0 means no number yet,
    ''' and Salva_SettaProprietaClasse then assigns one.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' Chiave principale
        TrattaCampi(TIPO, ListPrimaryKeys, "TF_NUMERO", W_Numero, 0, 10, _
                    "#ID", _
                    "")
    End Sub

    ''' <summary>
    ''' Order matters: the father's transaction object is shared first, so reads join its
    ''' transaction. Table must be set before ReadTable, and the header is read only when a number
    ''' is given. Rows are loaded only when LoadDetails is True. A given list view triggers
    ''' RefreshListView_Righe(False), which reloads the rows from the database with the restricted
    ''' column set.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub New(Optional ByVal Numero As Long = 0, Optional ByVal LoadDetails As Boolean = False, _
                   Optional ByVal NOT_USED As Object = Nothing, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing, _
                   Optional ByVal NOTUSED_2 As Object = Nothing, Optional ByVal iProvvigioni_Righe_LV _
                   As UCWPF_SuperListView = Nothing)
        ' Inizializza e forza le variabili di comodo del padre
        If ClsFather IsNot Nothing Then
            Me.SetTransactionObject(ClsFather)
        End If

        Me.SetPropertiesDefault()

        ' Dichiara la tabella principale
        Table = "FA_TPROVV"

        W_Numero = Numero

        ' Descriptive label for this object in the base class, built from the number at
        ' construction time; it is not updated when a number is assigned later.
        DescrizioneOggettoDBClass = "Provvigioni N.Int." & Me.W_Numero

        ' Carica i dati se necessario
        If W_Numero <> 0 Then
            Me.ReadTable()
        End If

        ' Aggiunta nel 2016
        If LoadDetails Then
            LoadProvvigioni_Righe()
            CaricaDettagliProvvigioni_Riga()
        End If

        ' Gestione Dettagli
        Provvigioni_Righe_LV = iProvvigioni_Righe_LV
        If Provvigioni_Righe_LV IsNot Nothing Then
            RefreshListView_Righe(False)
        End If

    End Sub
#Region "Gestione Aggiornamento Dettaglio su Controlli esterni"
    ''' <summary>
    ''' ReloadDataSetOnly=True only rebinds the list view to the rows in memory; False first reloads
    ''' them from FA_DPROVV. TuttiICampi=False limits the view to the columns in ArrCampi and
    ''' selects only FA_DPROVV columns; True clears that limit and selects every joined column with
    ''' "*". Nothing happens when no list view was given to the constructor.
    ''' </summary>
    Public Sub RefreshListView_Righe(Optional ByVal ReloadDataSetOnly As Boolean = True, _
                                     Optional ByVal TuttiICampi As Boolean = False)
        Dim EleCampi As String = "*"
        If Provvigioni_Righe_LV IsNot Nothing Then
            If TuttiICampi Then
                Provvigioni_Righe_LV_SoloCampi = Nothing
            Else
                Dim ArrCampi() As String = {"DF_ART", "DF_DESCRART", "DF_VAR", "DF_QTA", "DF_QTA_TC", "DF_IMPORTORIGA_INEURO", "DF_PROVVAG", "DF_IMPPROVVAG"}
                ' The table-qualified "*" drops the joined header and article columns from the row
                ' query, matching the restricted column list set just below.
                EleCampi = Table_Details_Righe & ".*"
                Provvigioni_Righe_LV_SoloCampi = ArrCampi
            End If

            If Not ReloadDataSetOnly Then
                ' Carica il dettaglio aggiornato dal DB
                IgnoreLinkTableDetails = False
                LoadProvvigioni_Righe(, EleCampi)
            End If

            Me.LoadWPFListView_Details(Provvigioni_Righe_LV, Me.Provvigioni_Righe, Provvigioni_Riga_Current, _
                                     Provvigioni_Righe_LV_SoloCampi, ReloadDataSetOnly)
        End If
    End Sub

    ''' <summary>
    ''' Binds the given list view straight to a fresh query instead of the in-memory rows.
    ''' WhereOption is appended verbatim after the FROM part, so it must carry its own WHERE
    ''' keyword; an empty string returns every row of every settlement. The final call with
    ''' WPF_LISTVIEW_FIXEDCOLUMN declares the columns and adds the quantity column of the view.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub RefreshListView_Righe_FixedColumn(ByVal WPF_SuperListView As ClsB_BaseUC.UCWPF_SuperListView, ByVal WhereOption As String)
        CurrentWPF_ListView = WPF_SuperListView

        ' Carica il dettaglio aggiornato dal DB
        IgnoreLinkTableDetails = False

        Dim SQLTOT As String = "SELECT FA_DPROVV.* " & Me.ComponiFromJoinProvvigioni_Righe(True) & " " & WhereOption

        Dim DBR As New ClsB_Base.DBMaster()
        DBR.Open("", Nothing, SQLTOT)

        CurrentWPF_ListView.SetControl(DBR.DS)

        ' The reader is closed after SetControl has received its DataSet, so the view keeps the
        ' data already read.
        DBR.Close()
        DBR = Nothing

        TrattaDettagliListaCampi(TipoTrattaCampi.WPF_LISTVIEW_FIXEDCOLUMN, Provvigioni_Riga_Current)
    End Sub

#End Region
    ''' <summary>
    ''' Each call binds one FA_TPROVV column to a field, with its default, length and caption.
    ''' AN_RAGSOC comes from the AN_ANAG link table rather than from FA_TPROVV. The three dates
    ''' default to today, and DATAULTMOD to the current time.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "TF_AGENTE", Agente, "", 5, "Cod.Agente", "", "")
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", Agente_Desc, "", 30, "Agente", "AN_ANAG", "", True)

        TrattaCampi(TIPO, ListFields, "TF_DATAPROVV", Data_Provvigioni, Now.Date, 10, _
                    "Data Liquidazione", _
                    "")

        TrattaCampi(TIPO, ListFields, "TF_DATAINIZIO_PERIODO", Data_Inizio, Now.Date, 10, _
                    "Data Inizio Periodo", _
                    "")

        TrattaCampi(TIPO, ListFields, "TF_DATAFINE_PERIODO", Data_Fine, Now.Date, 10, _
                    "Data Fine Periodo", _
                    "")

        TrattaCampi(TIPO, ListFields, "TF_IMP_PROVV", Importo_Provvigioni, 0, 11, "Totale Provvigioni", "", "", , , GetGBL_FORMAT_DOUBLE_S())
        TrattaCampi(TIPO, ListFields, "TF_NOTE", Note, "", 32000, "Note", "", "")
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.", "", "")
    End Sub

    ''' <summary>
    ''' Returns "FROM FA_TPROVV" plus an AN_ANAG join on the agent code when the base enables that
    ''' link table, so header reads can fill Agente_Desc.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim SQLTOT As String

        SQLTOT = Table
        SQLTOT = Me.ComponiFromJoin_TestLinkTable_Master(SQLTOT, "AN_ANAG", Table & ".TF_AGENTE = AN_ANAG.AN_COD")

        SQLTOT = "FROM " & SQLTOT
        Return SQLTOT
    End Function
#Region "Salvataggio"
    ''' <summary>
    ''' Save hook of the base class. A header without a number gets the next value from
    ''' AssegnaProgr. If the number is still 0 afterwards, the save is reported as DbCommandFailed;
    ''' otherwise the operator and the modification time are stamped. The success path falls through
    ''' and returns 0 by default.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' Numero Progressivo se non valorizzato
        If W_Numero = 0 Then
            W_Numero = AssegnaProgr()
        End If
        ' Operatore, Data Ult.Modifica = Adesso Operatore, Creazione
        If W_Numero = 0 Then
            ' Crea Impostazione Creazione Oggetto
            Return ErrInt.DbCommandFailed
        Else
            ' In caso di modifica, aggiorna Operatore = LoggedOperatore e Data.ultmod = ora
            Operatore = GetSiglaOperatore()
            DataUltMod = Now
        End If
    End Function
    ''' <summary>
    ''' Save hook that recomputes the row commissions and Importo_Provvigioni before the header is
    ''' written; it returns 0 by default.
    ''' </summary>
    Protected Overrides Function Salva_EseguiMetodiClasse() As Integer
        Me.Valorizza()
    End Function
    ''' <summary>
    ''' ValidateOnError and ValidateError are reset first, so only the messages of this save are
    ''' returned. Each failed check appends a message through ErroreValidazione. NoValidate is
    ''' returned if any check failed; otherwise the function falls through and returns 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If BErroreSuInsertImpegnato Then
            ErroreValidazione("Impegnato non inserito correttamente")
        End If

        ' Test sui dati principali
        If Data_Provvigioni < Conv("01/01/2001", VariantType.Date) Then
            ' Any date before 01/01/2001 is rejected, which includes a Date field that was never
            ' set: for example, Date.MinValue (01/01/0001) fails this check.
            ErroreValidazione("Inserire una data valida")
        End If

        If Agente = "" Then
            ErroreValidazione("Agente mancante")
        End If
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function
    ''' <summary>
    ''' Detail validation hook: the table name is stored in CurrentTableDatails, and for FA_DPROVV
    ''' rows with no object passed, the row at position Riga (1-based in the collection) is taken.
    ''' NoValidate is returned only if ValidateOnError was set.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer

        ' Esegue Classe di Riferimento se indicato
        ValidateOnError = False
        ValidateError = ""


        CurrentTableDatails = Tabella
        Select Case CurrentTableDatails
            Case Table_Details_Righe
                Dim W_Provvigioni_Riga As Provvigioni_Riga = CurrentObject
                If CurrentObject Is Nothing And Riga > 0 Then
                    W_Provvigioni_Riga = Provvigioni_Righe.Item(Riga)
                End If

        End Select

        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function
#End Region

    ''' <summary>
    ''' Reads and advances the "FP" progressive in TA_PRGEST and stores it in W_Numero as well as
    ''' returning it; the caller checks W_Numero for 0 to detect failure.
    ''' </summary>
    Private Function AssegnaProgr() As String

        W_Numero = LeggiScriviTabellaProgressivi("TA_PRGEST", "FP", True, 0, 0)

        Return W_Numero
    End Function
    ''' <summary>
    ''' Save flow: NumInp, if not 0, forces the record number, and the settlement date is cut to its
    ''' date part. Salva_Start runs the standard header save. Rows are written only when SaveDetails
    ''' is True. Valorizza then recomputes the total from the rows in memory, and an UPDATE stores
    ''' it in TF_IMP_PROVV, so the stored total matches those rows. Errors from each step are summed
    ''' into DBCLASS_ULTERR, and Salva_Stop returns the outcome.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, _
                                Optional ByVal LabelValidate As Object = Nothing, _
                                Optional ByVal NumInp As Long = 0, _
                                Optional ByVal SaveDetails As Boolean = False _
                                ) As Integer
        ' DESCRIZIONE: Procedura di salvataggio su database. Prima di richiamare il salvataggio
        ' devono essere completate tutte le variabili da inserire nello stesso record
        ' Parametri attesi: 
        ' NoVerify = Se impostato (di default) fa il controllo prima di salvare il file
        ' ERRORI RESTITUITI: -2 se lo stato attuale non permette il salvataggiio
        ' 210 se sono stati inseriti dati incompleti o non corretti. il campo Validate contiene la descrizione dell'errore
        ' DBCLASS_ULTERR = Se impostato contiene l'errore rilevato. (Utile nell'accodamento dine errori)
        ' 0 se non risulta errore
        ' NumInp = Se indicato imposta il numero del record da salvare

        ' Inserire le variabili da salvare

        If NumInp <> 0 Then
            W_Numero = NumInp
        End If

        Data_Provvigioni = Data_Provvigioni.Date

        ' ** Procedura di salvataggio standard **
        Salva_Start(NoVerify, DBM, LabelValidate)

        If SaveDetails Then
            ' NumInp is passed on; when it is 0, SaveProvvigioni_Righe keeps the W_Numero that
            ' Salva_Start may have just assigned.
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveProvvigioni_Righe(NumInp))
        End If
        Valorizza()
        ' The total is written in a separate statement after the rows are saved and re-valued. It
        ' uses the same transaction objects (DBC_Command, DBC_CN) as the rest of the save.
        Dim SQLTOT As String = "UPDATE " & Table & " SET TF_IMP_PROVV = " & CSQL(Importo_Provvigioni, ConvSQL.Currency)
        SQLTOT = SQLTOT & " WHERE TF_NUMERO = " & CSQL(W_Numero)
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ExecuteSQL(SQLTOT, DBC_Command, , DBC_CN))
        If DBCLASS_ULTERR > 0 Then
            ErroreValidazione("Totali Fattura non salvati. Il database può essere danneggiato.")
        End If
        Try
            ' Only when the global option is on, a passive due date is created for the agent. It
            ' uses the payment mode and bank of the agent's registry data, the settlement date as
            ' due date, the rounded total as amount in euro at rate 1, and RifProvvigioni set to
            ' this number, which Elimina later uses to delete it.
            If GetGBL_PROVVIGIONI_SCADENZEDASTORICO() Then
                Dim W_SCADENZARIO As Scadenzario
                Dim SCHIAVEScadenzario As New Scadenzario_Chiave

                ' GetAnagFromList and GetPagam are reached inside the Try, so a failure on an
                ' unknown agent or payment code lands in the Catch below instead of stopping the
                ' save.
                Dim W_ANAGAGE As Anag = GetAnagFromList(Agente)
                Dim W_PAGDESCR As Pagamento = GetPagam(W_ANAGAGE.Pagam_F)
                Dim W_MODPAG As String = W_PAGDESCR.Modalita
                Dim W_CCIBAN As Global_ContiCorrente = W_ANAGAGE.BANCAAPP

                SCHIAVEScadenzario.Tipo = GEA_TipoScadenze.Passive
                SCHIAVEScadenzario.DataScad = Data_Provvigioni
                SCHIAVEScadenzario.CliFor = Agente
                SCHIAVEScadenzario.TipoDoc = ""
                SCHIAVEScadenzario.NumDoc = 0
                SCHIAVEScadenzario.DataDoc = Data_Provvigioni

                W_SCADENZARIO = New Scadenzario(SCHIAVEScadenzario)
                W_SCADENZARIO.RifFatt = 0
                W_SCADENZARIO.RifFattForn = 0
                W_SCADENZARIO.RifProvvigioni = W_Numero
                W_SCADENZARIO.Importo = Arrotonda(Me.Importo_Provvigioni, GBL_ARROTONDAMENTO_EURO)
                W_SCADENZARIO.ImportoPagato = 0
                W_SCADENZARIO.Valuta = GetGBL_EURO()
                W_SCADENZARIO.Cambio = 1
                W_SCADENZARIO.Modalita = W_MODPAG
                W_SCADENZARIO.DescriPagam = ""
                W_SCADENZARIO.ContoCorrente = ""
                W_SCADENZARIO.BANCAAPP = W_CCIBAN
                W_SCADENZARIO.Presentato = False
                W_SCADENZARIO.Operatore = Operatore
                ' The due date's own save result is added to the error sum, so a failure there
                ' also makes Salva_Stop report an error.
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, W_SCADENZARIO.Salva())

            End If


        Catch ex As Exception
            ' Any exception in this block is caught, and the message is always raised.
            ErroreValidazione("Scadenze non salvate. Il database può essere danneggiato.")
        End Try

        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

#Region "Eliminazione"
    ''' <summary>
    ''' Sets the key from NumInp and deletes the FA_DPROVV rows, unless DeleteDetails is False. For
    ''' a positive number it then deletes the due dates whose SC_RIFPROVVIGIONE equals this number.
    ''' An exception during that deletion is caught and does not change the error sum that
    ''' Elimina_Stop returns.
    ''' </summary>
    Public Function Elimina(ByVal NumInp As Long, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        Elimina_Start(LabelValidate)


        ' Chiave principale
        W_Numero = Conv(NumInp, VariantType.Long)
        If DeleteDetails Then
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteProvvigioni_Righe(W_Numero))
        End If

        ' Chiave principale

        Try
            If W_Numero > 0 Then
                Dim DBC_RS As Integer = 0
                ' Matches the RifProvvigioni value that Salva writes on the payable, so both the
                ' due date and the settlement are removed together.
                Dim SQLRS_PP As String = "DELETE FROM SC_SCADENZIARIO WHERE SC_RIFPROVVIGIONE = " & CSQL(W_Numero)

                ExecuteSQL(SQLRS_PP, Nothing, , , , , DBC_RS, 10)
            End If
        Catch ex As Exception

        End Try
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

#End Region


#Region "Function & Properties"
    Public ReadOnly Property Numero() As Long
        Get
            Numero = W_Numero
        End Get
    End Property

#End Region

#Region "Tratta Collection Dettagli Temporanea"
    ''' <summary>
    ''' Binds detail fields for one row, for the operation named by TIPO (read, write, print, list
    ''' view). When no object is passed, a new Provvigioni_Riga is created for FA_DPROVV, and any
    ''' other detail table is reported as a developer error. The branch is then chosen from the
    ''' runtime type name unless ValueType names it. Besides binding, it recomputes the row amount,
    ''' the euro amount and the commission, and on write it builds the reference note from the
    ''' source invoice.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        Dim Pos As Integer
        Dim S As String

        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Righe
                        Dim W_Provvigioni_Riga As New Provvigioni_Riga
                        CurrentObject = W_Provvigioni_Riga
                    Case Else
                        ' After this error CurrentObject stays Nothing, ValueType stays empty, and
                        ' no Case matches below, so no field is bound.
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String) + ")")
                End Select
            End If
            If Not CurrentObject Is Nothing Then
                ValueType = CurrentObject.GetType.ToString
            End If
        End If

        ' Only the text after the first dot of the type name is compared. For example,
        ' "LormeTo.Provvigioni_Riga" gives "Provvigioni_Riga".
        Pos = InStr(ValueType, ".")
        S = ValueType
        If Pos > 0 Then
            S = Mid(ValueType, Pos + 1)
        End If

        Select Case S
            Case "Provvigioni_Riga"
                Dim W_Provvigioni_Riga As Provvigioni_Riga = CurrentObject
                CurrentTableDatails = Table_Details_Righe
                Dim FATDESCR As String = ""
                Dim FATDATA As String = ""
                Dim CLIDESCR As String = ""

                Dim CLIRAGSOC As String = ""
                Dim TOTFATT As String = ""
                ' Currency used for the euro conversion: on write it becomes the invoice's
                ' currency when the invoice exists, otherwise it is taken from the row at the
                ' branch below.
                Dim ValutaFatt As String = GetGBL_EURO()

                ' Only on write is the source invoice loaded, through the cELEFATT cache, to
                ' collect number, date, customer and total for the reference note. If loading
                ' fails, the exception is caught and the invoice fields stay empty, so the note is
                ' left blank.
                If TIPO = TipoTrattaCampi.WRITE_RECORDSDETAIL Then
                    Try
                        Dim ChiaveElenco As String = Conv(W_Provvigioni_Riga.RifFatt, VariantType.String)
                        Dim CURRFATT As FatturaClienti
                        If cELEFATT.Contains(ChiaveElenco) = False Then
                            CURRFATT = New FatturaClienti(W_Provvigioni_Riga.RifFatt)
                            cELEFATT.Add(CURRFATT, ChiaveElenco)
                        Else
                            CURRFATT = cELEFATT.Item(ChiaveElenco)
                        End If

                        If CURRFATT.Exist Then

                            ' The invoice number text joins series, number and extension with no
                            ' separator, and is later cut or padded to 8 characters in the note.
                            FATDESCR = Conv(CURRFATT.Num_Es.Serie, VariantType.String) + Conv(CURRFATT.Num_Es.Numero, VariantType.String) + _
                                       Conv(CURRFATT.Num_Es.Ext, VariantType.String)


                            FATDATA = Conv(CURRFATT.Num_Es.Data, VariantType.String)
                            CLIDESCR = Conv(CURRFATT.CliForFat, VariantType.String)
                            CLIRAGSOC = Conv(CURRFATT.DatiAnagSped.RagSoc, VariantType.String)
                            TOTFATT = ConvNSFormat(CURRFATT.GetTotFat, 2, 11, True, True)
                            ValutaFatt = Conv(CURRFATT.Valuta, VariantType.String)

                        End If
                    Catch ex As Exception
                        Dim S2 As String = ""
                    End Try
                End If

                ' On row creation DF_NUMERO is declared with no value; the base then either keeps
                ' the current id or assigns a new one.
                If TIPO = TipoTrattaCampi.CREATE_RECORDSDETAIL Then
                    ' Procedura che permette di dafault di inserire un nuovo ID se vuoto o di lasciare quello attuale (nuovo ID se non è quello attuale)
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMERO", Nothing, Nothing, 10, "?")
                End If

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_ART", W_Provvigioni_Riga.Prodotto.Art, "", 18, "Codice Articolo" & vbCrLf & _
                                    "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & _
                                    "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & _
                                    "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", "", "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_DESCRART", W_Provvigioni_Riga.Prodotto.DescrArt, "", 50, "Articolo" & vbCrLf & _
                                    "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & _
                                    "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & _
                                    "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", "", "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_VAR", W_Provvigioni_Riga.Prodotto.Var, "", 4, "Variante" & vbCrLf & _
                                    "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & _
                                    "Se non presente si intende il prodotto finito", "", "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_UNMIS", W_Provvigioni_Riga.Prodotto.Qta.UnMis, "", 3, "U.M.", "", "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_QTA", W_Provvigioni_Riga.Prodotto.Qta.Qta, 0, 9, "Quantità", "", "", , , , GetGBL_FORMAT_SINGLE_S())
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_QTA_TC", W_Provvigioni_Riga.Prodotto.Qta.Qta_TC, "", 32000, "?")

                ' Only the fixed-column list view gets the extra quantity column linking DF_ART,
                ' DF_QTA and DF_QTA_TC.
                If TIPO = TipoTrattaCampi.WPF_LISTVIEW_FIXEDCOLUMN Then
                    CurrentWPF_ListView.AddQty_TC("DF_ART", "DF_QTA", "DF_QTA_TC")
                End If

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PREZZO", W_Provvigioni_Riga.Prodotto.Pre.Prezzo, 0, 11, "Prezzo", "", "", , , , GetGBL_FORMAT_DOUBLE_S())
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_SC1", W_Provvigioni_Riga.Prodotto.Pre.Sc1, 0, 5, "Sc.1", "", "", , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_SC2", W_Provvigioni_Riga.Prodotto.Pre.Sc2, 0, 5, "Sc.2", "", "", , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_SC3", W_Provvigioni_Riga.Prodotto.Pre.Sc3, 0, 5, "Sc.3", "", "", , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_VALUTA", W_Provvigioni_Riga.Valuta, GetGBL_EURO, 4, "Divisa", "", "")
                ' The default to euro is applied to the object after the DF_VALUTA binding, so a
                ' row read with an empty currency holds euro for the conversion below and for
                ' later saves.
                If Conv(W_Provvigioni_Riga.Valuta) = "" Then
                    W_Provvigioni_Riga.Valuta = GetGBL_EURO()
                End If

                If TIPO <> TipoTrattaCampi.WRITE_RECORDSDETAIL Then
                    ValutaFatt = W_Provvigioni_Riga.Valuta
                End If

                ' Collegati con il prodotto da acquisire
                W_Provvigioni_Riga.Prodotto.Importo = GEA.CalcolaImporto(W_Provvigioni_Riga.Prodotto.Pre, W_Provvigioni_Riga.Prodotto.Qta.Qta, 0)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPORTORIGA", W_Provvigioni_Riga.Prodotto.Importo, 0, 11, "Importo", "", "", , , , GetGBL_FORMAT_DOUBLE())

                W_Provvigioni_Riga.Prodotto.Importo_InEuro = ConvertiValutaEuro(W_Provvigioni_Riga.Prodotto.Importo, ValutaFatt)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPORTORIGA_INEURO", W_Provvigioni_Riga.Prodotto.Importo_InEuro, 0, 11, "Importo in Euro", "", "", , , , GetGBL_FORMAT_DOUBLE())

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PROVVAG", W_Provvigioni_Riga.Prodotto.Pre.ProvvAg, 0, 5, "% Provv.Agente", "", "", , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPPROVV_SEGNALATORE", W_Provvigioni_Riga.Prodotto.ImpProvv_Segnalatore, 0, 11, "Imp.Provv.Segnalatore", "", "", , , , GetGBL_FORMAT_DOUBLE_S())

                ' The commission is recomputed only when the percentage is not zero; a row with
                ' percentage 0 keeps its stored fixed amount, which is how ArchiviazioneScadenze
                ' preserves margin-based amounts. Example: euro amount 200, referrer amount 20
                ' with the deduction option on, 5% → (200−20)×5/100 = 9.00.
                If W_Provvigioni_Riga.Prodotto.Pre.ProvvAg Then
                    Dim W_Imponibile As Double = Conv(W_Provvigioni_Riga.Prodotto.Importo_InEuro, VariantType.Double)
                    If GetGBL_PROVVIGIONI_DETRAI_IMPSEGNALATORE() Then
                        W_Imponibile = W_Imponibile - Conv(W_Provvigioni_Riga.Prodotto.ImpProvv_Segnalatore, VariantType.Double)
                    End If
                    W_Provvigioni_Riga.Prodotto.Pre.ImpProvvAg = Arrotonda(W_Imponibile * W_Provvigioni_Riga.Prodotto.Pre.ProvvAg / 100, GBL_ARROTONDAMENTO_EURO)
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPPROVVAG", W_Provvigioni_Riga.Prodotto.Pre.ImpProvvAg, 0, 11, _
                                    "Imp.Maturato", "", "", , , , GetGBL_FORMAT_DOUBLE_S())

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_RIFFATT", W_Provvigioni_Riga.RifFatt, 0, 11, "ID Fattura", "", "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_TIPOBOL", W_Provvigioni_Riga.RifBol.Tipo, "", 1, "Serie DDT", "", "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMBOL", W_Provvigioni_Riga.RifBol.Num, 0, 8, "Num.DDT", "", "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_TIPOBOLEXT", W_Provvigioni_Riga.RifBol.TipoBolExt, "", 50, "Estensione Num.DDT", "", "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_DATABOL", W_Provvigioni_Riga.RifBol.Data, Now.Date, 10, "Data DDT", "", "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_RIFORD", W_Provvigioni_Riga.RifOrd, 0, 10, "ID Ord.", "", "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NOTE", W_Provvigioni_Riga.Note, "", 32000, "Note", "", "")

                ' On write, the reference note is rebuilt as four fixed-width lines (invoice
                ' number, date, currency and total, customer code and name) when the invoice was
                ' found, and set to empty when it was not.
                If TIPO = TipoTrattaCampi.WRITE_RECORDSDETAIL Then
                    Dim NoteRif As String = ""
                    If FATDESCR <> "" Then
                        NoteRif = NoteRif & "Fattura N. " & ConvSSFixedLength(FATDESCR, 8) & vbCrLf
                        NoteRif = NoteRif & "del " & ConvSSFixedLength(Conv(FATDATA, VariantType.String), 10) & vbCrLf
                        NoteRif = NoteRif & "Tot.Fattura : " & ConvSSFixedLength(ValutaFatt, 4) & ConvSSFixedLength(TOTFATT, 11) & vbCrLf
                        NoteRif = NoteRif & "Cliente : " & ConvSSFixedLength(CLIDESCR, 5) & " " & ConvSSFixedLength(CLIRAGSOC, 30) & vbCrLf
                    End If
                    W_Provvigioni_Riga.NoteRiferimento = NoteRif
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NOTE_RIFERIMENTO", W_Provvigioni_Riga.NoteRiferimento, "", 32000, "Note Riferimento", "", "")


                ' CurrentObject is ByRef, so the caller gets back the row with its recomputed
                ' amounts, currency default and note.
                CurrentObject = W_Provvigioni_Riga
        End Select

    End Sub
#End Region

#Region "Gestione Esportazione XML"
    ''' <summary>
    ''' Relates the exported detail table to the header through DF_NUMERO = TF_NUMERO, so rows nest
    ''' under their settlement in the XML.
    ''' </summary>
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As System.Data.DataSet)
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "DF_NUMERO", "TF_NUMERO")
    End Sub
#End Region

#Region "Metodi DATA LINK TABLE DETTAGLIO (STANDARD)"

    ''' <summary>
    ''' A non-zero NumInp first switches this object to that number. Rows are read in DF_PROGR order
    ''' into Provvigioni_Righe, replacing the collection contents through ReadTableDetails, with
    ''' Provvigioni_Riga_Current used as the work object.
    ''' </summary>
    Public Sub LoadProvvigioni_Righe(Optional ByVal NumInp As Long = 0, Optional ByVal EleCampi As String = "*")
        ' Carica le impostazioni del parametro di riferimento su vettore (Attenzione Redim M_Provvigioni_Righe(r =. Numrighe definite))
        If NumInp Then W_Numero = NumInp
        Dim SQLPP As String = ""
        SQLPP = SQLPP & "SELECT " & EleCampi & " " & Me.ComponiFromJoinProvvigioni_Righe(True) & " " & Me.WhereProvvigioni_Righe & " ORDER BY DF_PROGR"
        ReadTableDetails(SQLPP, Provvigioni_Righe, Provvigioni_Riga_Current, Table_Details_Righe)
    End Sub

    ''' <summary>
    ''' A WhereClause set on the base replaces the default filter on DF_NUMERO, and it is shared by
    ''' load, delete and save of the rows, so setting it changes which rows all three touch.
    ''' </summary>
    Private Function WhereProvvigioni_Righe() As String
        If WhereClause = "" Then
            WhereProvvigioni_Righe = "WHERE DF_NUMERO = " & CSQL(Numero)
        Else
            WhereProvvigioni_Righe = WhereClause
        End If
    End Function

    ''' <summary>
    ''' IsDetails adds the join to the FA_TPROVV header on DF_NUMERO = TF_NUMERO. The MA_ANAG
    ''' article join is added when the base enables that link table, or always when ForceJoin is
    ''' True.
    ''' </summary>
    Public Function ComponiFromJoinProvvigioni_Righe(Optional ByVal IsDetails As Boolean = False, Optional ByVal ForceJoin As Boolean = False) As String
        Dim SQLTOT As String
        SQLTOT = Table_Details_Righe
        If IsDetails Then
            SQLTOT = DBCreaJoin(SQLTOT, Table, Table_Details_Righe & ".DF_NUMERO = " & Table & ".TF_NUMERO")
        End If
        SQLTOT = ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, SQLTOT, "MA_ANAG", Table_Details_Righe & ".DF_ART = MA_ANAG.MA_COD", ForceJoin)

        ComponiFromJoinProvvigioni_Righe = "FROM " & SQLTOT
    End Function

    ''' <summary>
    ''' Deletes the FA_DPROVV rows matched by WhereProvvigioni_Righe, after switching to NumInp when
    ''' it is not 0; "Dettagli non eliminati" is the message used on failure.
    ''' </summary>
    Private Function DeleteProvvigioni_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp Then W_Numero = NumInp
        DeleteProvvigioni_Righe = DeleteRecordsDetails(Table_Details_Righe, Me.WhereProvvigioni_Righe, "Dettagli non eliminati")
    End Function

    ''' <summary>
    ''' Writes the in-memory rows to FA_DPROVV within the WhereProvvigioni_Righe filter. ELE gives
    ''' the values set on every row: DF_NUMERO is the header number and DF_PROGR receives the
    ''' literal "*PROGR*" handed to WriteRecordsDetails. The header number must therefore be
    ''' assigned before this runs, as Salva does by calling Salva_Start first.
    ''' </summary>
    Public Function SaveProvvigioni_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp Then W_Numero = NumInp
        ' Aggiorna i dettagli salvati sequenzialmente
        Dim FK1, FK2, FC As String

        FC = Table_Details_Righe
        FK1 = Me.WhereProvvigioni_Righe
        Dim ELE As New VBCollection
        ELE.Add(New Cls_ListFields With {.FieldName = "DF_NUMERO", .FieldObject = Numero})
        ELE.Add(New Cls_ListFields With {.FieldName = "DF_PROGR", .FieldObject = "*PROGR*"})
        Return WriteRecordsDetails(Provvigioni_Righe, Provvigioni_Riga_Current, ELE, FC, FK1)
    End Function
#End Region
    Public Sub CaricaDettagliProvvigioni_Riga()
        Dim ERRORE As String

        Try

        Catch ex As Exception
            ERRORE = ""
        End Try

    End Sub
    ''' <summary>
    ''' Valorizza runs first so the printed total matches the rows. A non-empty TipoStampa replaces
    ''' the print module only for this call; the default module name is restored afterwards.
    ''' </summary>
    Public Sub Stampa(Optional ByVal TipoStampa As String = "")
        Dim HoldTipoStampa As String

        ' Ricalcola i totali prima della stampa
        Me.Valorizza()

        HoldTipoStampa = sModuloStampa
        If TipoStampa <> "" Then
            sModuloStampa = TipoStampa
        End If
        Print(sModuloStampa, Table_Details_Righe, Provvigioni_Righe)
        sModuloStampa = HoldTipoStampa
    End Sub

    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)
        ' Selezione in base alla stampa (Facoltativa - se non è presente un differenziazione di stampe)
        Select Case NameOfPrint
            ' The "LABEL" print receives no default header fields.
            Case "LABEL"
                ' Fine Stampa Condizionata
                Exit Sub
        End Select

        Me.SetPrintFieldValue(Table & ".TF_AGENTE", 1, 1, 9.8, 1.8, 0, 1, 0, "Cod.", 0, True, , , True, True, , , 8, False, True)
        Me.SetPrintFieldValue("AN_ANAG.AN_RAGSOC", 2.3, 1, 9.8, 1.8, 0, 1, 30, "Agente", 0, True, , , False, True, , , 8, False, True)

        Me.SetPrintFieldValue(Table & ".TF_DATAPROVV", 10, 1, 12.8, 1.8, 0, 1, 15, "Dt.Liq.Provv.", 0, True, , , True, True, , , 8, False, True)

        Me.SetPrintFieldValue(Table & ".TF_DATAINIZIO_PERIODO", 13, 1, 19.5, 1.8, 0, 1, 11, "Periodo dal", 0, True, , , True, True, , , 8, False, True)
        Me.SetPrintFieldValue(Table & ".TF_DATAFINE_PERIODO", 16, 1, 19.5, 1.8, 0, 1, 0, "al", 0, True, , , False, True, , , 8, False, True)

        ' The "COLL.DETAILSPACE" entry reserves the area where the detail lines built by
        ' Print_LoadDetailsPrintLine are placed.
        Me.SetPrintFieldValue("COLL.DETAILSPACE", 1, 2, 19.5, 24.8, 0, 100, 0, "RIGHE", 0, False, "", 7, True, True, True, "", 7, False, True)

        Me.SetPrintFieldValue(Table & ".TF_NOTE", 1, 25, 11.8, 26.8, 0, 4, 45, "Note", 0, True, , , True, True, , , 8, False, True)

        Me.SetPrintFieldValue(Table & ".TF_IMP_PROVV", 15, 26, 19.5, 26.8, 0, 1, 20, "Totale Provvigioni", 0, True, , , True, True, True, , 8, False, True)
        Me.SetPrintFieldValue("COLL.LIBERO_001", 18, 26.3, 16.8, 26.8, 0, 1, 30, "EUR", 0, True, , , False, True, True, , 10, False, True)
    End Sub
    ''' <summary>
    ''' Default detail print columns. Their position value decides the left-to-right order that
    ''' Print_LoadDetailsPrintLine follows when it builds each line; DF_NOTE_RIFERIMENTO is the
    ''' multi-line column.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_Detail_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)
        Me.SetPrintFieldValue("DETAIL.PREZZOSCONTATO", 0, 0, 0, 0, 0, 1, 9, "Prz.Scon.", 0, True, , , True, True, , , 8, True, False)

        Me.SetPrintFieldValue("DETAIL.DF_NOTE_RIFERIMENTO", 1, 0, 0, 0, 0, 2, 50, "Note Riferimento", 0, True, , , True, True, , , 8, True, True)

        Me.SetPrintFieldValue("DETAIL.DF_ART", 2, 0, 0, 0, 0, 1, 18, "Cod.Articolo", 0, True, , , True, True, , , 8, True, True)

        Me.SetPrintFieldValue("DETAIL.DF_DESCRART", 3, 0, 0, 0, 0, 1, 22, "Descrizione", 0, True, , , True, True, , , 8, True, True)

        Me.SetPrintFieldValue("DETAIL.DF_VAR", 0, 0, 0, 0, 0, 1, 4, "Var.", 0, True, , , True, True, , , 8, True, True)

        Me.SetPrintFieldValue("DETAIL.DF_IMPORTORIGA_INEURO", 4, 0, 0, 0, 0, 1, 11, "Impon.(EUR)", 0, True, , , True, True, , , 8, True, True)

        Me.SetPrintFieldValue("DETAIL.DF_IMPPROVVAG", 5, 0, 0, 0, 0, 1, 11, "Imp.Provv.", 0, True, , , True, True, , , 8, True, True)

    End Sub


#Region "Valorizzazione"
    ''' <summary>
    ''' Total starts from 0 and adds each row's ImpProvvAg, rounding the running sum each time. Rows
    ''' with a non-zero percentage first get amount, euro amount (in the row's own currency) and
    ''' commission recomputed; rows with percentage 0 add their stored amount. Example: two rows
    ''' with 9.00 and 2.50 give 11.50. An empty collection gives 0.
    ''' </summary>
    Public Sub Valorizza()
        Dim Provvigioni_Riga As Provvigioni_Riga

        ' Valorizzazione dei totali di fattura
        Importo_Provvigioni = 0
        For Each Provvigioni_Riga In Provvigioni_Righe
            If Provvigioni_Riga.Prodotto.Pre.ProvvAg Then
                Provvigioni_Riga.Prodotto.Importo = GEA.CalcolaImporto(Provvigioni_Riga.Prodotto.Pre, Provvigioni_Riga.Prodotto.Qta.Qta, 0)
                Provvigioni_Riga.Prodotto.Importo_InEuro = ConvertiValutaEuro(Provvigioni_Riga.Prodotto.Importo, Provvigioni_Riga.Valuta)
                Dim W_Imponibile As Double = Conv(Provvigioni_Riga.Prodotto.Importo_InEuro, VariantType.Double)
                If GetGBL_PROVVIGIONI_DETRAI_IMPSEGNALATORE() Then
                    W_Imponibile = W_Imponibile - Conv(Provvigioni_Riga.Prodotto.ImpProvv_Segnalatore, VariantType.Double)
                End If
                Provvigioni_Riga.Prodotto.Pre.ImpProvvAg = Arrotonda(W_Imponibile * Provvigioni_Riga.Prodotto.Pre.ProvvAg / 100, GBL_ARROTONDAMENTO_EURO)

            End If
            Importo_Provvigioni = Arrotonda(Importo_Provvigioni + Provvigioni_Riga.Prodotto.Pre.ImpProvvAg, GBL_ARROTONDAMENTO_EURO)
        Next
    End Sub
#End Region
    ''' <summary>
    ''' Regenerates the settlements dated DataProvv from invoice rows. First every existing
    ''' settlement with that TF_DATAPROVV is deleted with its rows and due dates, so a rerun
    ''' replaces rather than duplicates. Then two passes read invoice rows filtered by
    ''' FILTROPERIODO: one for agents using the DF_PROVVAG and DF_IMPPROVVAG columns, one for
    ''' subagents using DF_PROVVSUB and DF_IMPPROVVSUB. Each pass saves one new settlement per code
    ''' through ArchiviazioneScadenze_ScriviProvv.
    ''' </summary>
    Public Sub ArchiviazioneScadenze(ByVal DataProvv As Date, ByVal DataInizio As Date, ByVal FILTROPERIODO As String, ByVal CalcoloProvvSulMargine As Boolean)
        DataProvv = Conv(DataProvv, VariantType.Date)
        DataProvv = DataProvv.Date
        DataInizio = Conv(DataInizio, VariantType.Date)
        DataInizio = DataInizio.Date

        Dim CollValFields As New VBCollection
        Dim RigaProvvigioni_Riga As Provvigioni_Riga
        RigaProvvigioni_Riga = Nothing
        Dim SQLELEPROVV As String = "SELECT * FROM " & Me.Table
        SQLELEPROVV = SQLELEPROVV & " WHERE TF_DATAPROVV = " & CSQL(DataProvv, ClsB_Base.ConvSQL.DateA)
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ExecuteSQL(SQLELEPROVV))
        Dim DBRPROVVMASTER As New ClsB_Base.DBReader(, , SQLELEPROVV)
        Dim WPROVV As Long
        While DBRPROVVMASTER.Read()
            WPROVV = Conv(DBRPROVVMASTER.FieldValue("TF_NUMERO"), VariantType.String)
            ' Each old settlement is loaded with its rows before Elimina deletes it and its due
            ' dates.
            Dim PROVVCLASSE As New Provvigioni(WPROVV, True)
            PROVVCLASSE.Elimina(WPROVV)
        End While

        DBRPROVVMASTER.Close()
        DBRPROVVMASTER = Nothing

        Dim SQLELE_Master As String = ""
        Dim SQLELE_Detail As String = ""
        Dim MastTable As String = "FA_DFAT"
        Dim SQLJOIN_Master As String = MastTable

        SQLJOIN_Master = DBCreaJoin(SQLJOIN_Master, "FA_TFAT", MastTable & ".DF_NUMERO = FA_TFAT.TF_NUMERO")
        SQLJOIN_Master = DBCreaJoin(SQLJOIN_Master, "MA_ANAG", MastTable & ".DF_ART = MA_ANAG.MA_COD")


        ' SQL Master dettagliato fino ai particolari
        SQLELE_Master = "SELECT FA_DFAT.*, FA_TFAT.*, MA_ANAG.MA_COSTO FROM " & SQLJOIN_Master & " WHERE " & "0 = 0 " & FILTROPERIODO
        ' FILTROPERIODO is appended after "WHERE 0 = 0 ", so it must be empty or begin with " AND
        ' ...". Invoice rows are joined to their header FA_TFAT for agent, type and currency, and
        ' to MA_ANAG for the article cost used by the margin calculation.
        Dim WAGENTESAL As String = ""
        ' Carica le righe di fattura con provvigioni degli agenti
        ClearCollection(CollValFields)

        SQLELE_Detail = SQLELE_Master & " AND TF_AGENTE <> " & CSQL("", ConvSQL.Text)

        ' Ordering by agent groups each agent's rows together, which the change-of-code check
        ' below depends on.
        SQLELE_Detail = SQLELE_Detail & " ORDER BY TF_AGENTE "
        Dim DBR As New ClsB_Base.DBReader(, , SQLELE_Detail)
        While DBR.Read = True
            Dim Cod As String = Conv(DBR.FieldValue("TF_AGENTE"), VariantType.String)
            ' Control break: rows are collected per code, and when the code changes the previous
            ' code's collection is saved and cleared. Example: agents A, A, B → at the first B
            ' row, A's two rows are saved, and B's rows are saved after the loop. A code with no
            ' qualifying rows leaves the collection empty and is skipped.
            If Cod <> WAGENTESAL And CollValFields.Count > 0 Then
                ' Cambio di pagina
                ArchiviazioneScadenze_ScriviProvv(WAGENTESAL, DataProvv, DataInizio, CollValFields)
                ClearCollection(CollValFields)
            End If
            WAGENTESAL = Cod

            ' A row is taken only when it has a non-zero commission percentage or a non-zero fixed
            ' commission amount; empty values are converted with "" as default.
            If CBool(Conv(DBR.FieldValue("DF_PROVVAG"), VariantType.Single, "") <> 0) _
                Or CBool(Conv(DBR.FieldValue("DF_IMPPROVVAG"), VariantType.Double, "") <> 0) _
                Then
                ' Converte da Master a Detail
                RigaProvvigioni_Riga.SetDefault()
                RigaProvvigioni_Riga.Prodotto.Art = Conv(DBR.FieldValue("DF_ART"), VariantType.String)
                RigaProvvigioni_Riga.Prodotto.DescrArt = Conv(DBR.FieldValue("DF_DESCRART"), VariantType.String)
                RigaProvvigioni_Riga.Prodotto.Var = Conv(DBR.FieldValue("DF_VAR"), VariantType.String)
                RigaProvvigioni_Riga.Prodotto.Qta.UnMis = Conv(DBR.FieldValue("DF_UNMIS"), VariantType.String)
                RigaProvvigioni_Riga.Prodotto.Qta.Qta = Conv(DBR.FieldValue("DF_QTA"), VariantType.Single)
                RigaProvvigioni_Riga.Prodotto.Qta.Qta_TC = Conv(DBR.FieldValue("DF_QTA_TC"), VariantType.String)

                ' Credit notes flip a positive quantity to negative, in both Qta and Qta_TC. For
                ' example, 3 becomes −3; quantities already negative are left as they are.
                If IsNotaDiCredito(Conv(DBR.FieldValue("TF_TIPO"), VariantType.String)) Then
                    If RigaProvvigioni_Riga.Prodotto.Qta.Qta > 0 Then
                        ' Se la causale è a segno negativo inverte la qta
                        RigaProvvigioni_Riga.Prodotto.Qta.Qta = RigaProvvigioni_Riga.Prodotto.Qta.Qta * -1
                        RigaProvvigioni_Riga.Prodotto.Qta.Qta_TC = GEAQTA_Moltiplica(RigaProvvigioni_Riga.Prodotto.Qta.Qta_TC, -1)
                    End If
                End If
                ' Self-invoices set a positive quantity to 0, in both Qta and Qta_TC.
                If IsAutoFatturaFromTipo(Conv(DBR.FieldValue("TF_TIPO"), VariantType.String)) Then
                    If RigaProvvigioni_Riga.Prodotto.Qta.Qta > 0 Then
                        ' Le autofatture azzerano la qta
                        RigaProvvigioni_Riga.Prodotto.Qta.Qta = RigaProvvigioni_Riga.Prodotto.Qta.Qta * 0
                        RigaProvvigioni_Riga.Prodotto.Qta.Qta_TC = GEAQTA_Moltiplica(RigaProvvigioni_Riga.Prodotto.Qta.Qta_TC, 0)
                    End If
                End If

                RigaProvvigioni_Riga.Prodotto.Pre.Prezzo = Conv(DBR.FieldValue("DF_PREZZO"), VariantType.Double)
                RigaProvvigioni_Riga.Prodotto.Pre.Sc1 = Conv(DBR.FieldValue("DF_SC1"), VariantType.Single)
                RigaProvvigioni_Riga.Prodotto.Pre.Sc2 = Conv(DBR.FieldValue("DF_SC2"), VariantType.Single)
                RigaProvvigioni_Riga.Prodotto.Pre.Sc3 = Conv(DBR.FieldValue("DF_SC3"), VariantType.Single)
                RigaProvvigioni_Riga.Prodotto.Pre.ProvvAg = Conv(DBR.FieldValue("DF_PROVVAG"), VariantType.Single)
                RigaProvvigioni_Riga.Prodotto.Pre.ImpProvvAg = Conv(DBR.FieldValue("DF_IMPPROVVAG"), VariantType.Double)
                ' Margin mode: the commission is taken on amount minus quantity × MA_COSTO.
                ' Example: amount 100, quantity 2, cost 30, 5% → (100−60)×5/100 = 2.00. The
                ' percentage is then set to 0, so Valorizza and TrattaDettagliListaCampi keep this
                ' fixed amount instead of recomputing it from the full amount.
                If CalcoloProvvSulMargine Then
                    ' Reimposta l'importo provvigione sull'importo, decurtandolo del costo (QTA*MA_COSTO)
                    If RigaProvvigioni_Riga.Prodotto.Pre.ProvvAg > 0 Then
                        RigaProvvigioni_Riga.Prodotto.Importo = GEA.CalcolaImporto(RigaProvvigioni_Riga.Prodotto.Pre, RigaProvvigioni_Riga.Prodotto.Qta.Qta, 0)
                        Dim IMP As Double = RigaProvvigioni_Riga.Prodotto.Importo - (RigaProvvigioni_Riga.Prodotto.Qta.Qta * Conv(DBR.FieldValue("MA_COSTO"), VariantType.Double))
                        RigaProvvigioni_Riga.Prodotto.Pre.ImpProvvAg = Arrotonda(IMP * RigaProvvigioni_Riga.Prodotto.Pre.ProvvAg / 100, GBL_ARROTONDAMENTO_EURO)
                        RigaProvvigioni_Riga.Prodotto.Pre.ProvvAg = 0
                    End If
                End If
                RigaProvvigioni_Riga.Prodotto.ImpProvv_Segnalatore = Conv(DBR.FieldValue("DF_IMPPROVV_SEGNALATORE"), VariantType.Double)
                RigaProvvigioni_Riga.Valuta = Conv(DBR.FieldValue("TF_VALUTA"), VariantType.String)

                ' The source invoice id, which TrattaDettagliListaCampi later uses to load the
                ' invoice for the reference note when the row is written.
                RigaProvvigioni_Riga.RifFatt = Conv(DBR.FieldValue("DF_NUMERO"), VariantType.Long)
                RigaProvvigioni_Riga.RifOrd = Conv(DBR.FieldValue("DF_NUMORD"), VariantType.Long)
                RigaProvvigioni_Riga.RifBol.Tipo = Conv(DBR.FieldValue("DF_TIPOBOL"), VariantType.String)
                RigaProvvigioni_Riga.RifBol.Num = Conv(DBR.FieldValue("DF_NUMBOL"), VariantType.Long)
                RigaProvvigioni_Riga.RifBol.TipoBolExt = Conv(DBR.FieldValue("DF_TIPOBOLEXT"), VariantType.String)
                RigaProvvigioni_Riga.RifBol.Data = Conv(DBR.FieldValue("DF_DATABOL"), VariantType.Date)

                ' Collection delle righe da passare
                CollValFields.Add(RigaProvvigioni_Riga)

            End If

        End While
        ' Saves the last code's rows, which no change of code triggers; with no rows read,
        ' WAGENTESAL is empty and the call returns without saving.
        ArchiviazioneScadenze_ScriviProvv(WAGENTESAL, DataProvv, DataInizio, CollValFields)
        ClearCollection(CollValFields)

        DBR.Close()
        DBR = Nothing

        WAGENTESAL = ""
        ClearCollection(CollValFields)
        ' Carica le righe di fattura con provvigioni dei subagenti
        SQLELE_Detail = SQLELE_Master & " AND TF_SUBAGENTE <> " & CSQL("", ConvSQL.Text)

        ' Second pass, grouped by subagent with the same control break. Here the subagent
        ' percentage and amount fill the ProvvAg and ImpProvvAg fields, and the margin
        ' recalculation of the agent pass is not applied.
        SQLELE_Detail = SQLELE_Detail & " ORDER BY TF_SUBAGENTE "
        DBR = New ClsB_Base.DBReader(, , SQLELE_Detail)
        While DBR.Read = True
            Dim Cod As String = Conv(DBR.FieldValue("TF_SUBAGENTE"), VariantType.String)
            If Cod <> WAGENTESAL And CollValFields.Count > 0 Then
                ' Cambio di pagina
                ArchiviazioneScadenze_ScriviProvv(WAGENTESAL, DataProvv, DataInizio, CollValFields)
                ClearCollection(CollValFields)
            End If
            WAGENTESAL = Cod

            If CBool(Conv(DBR.FieldValue("DF_PROVVSUB"), VariantType.Single, "") <> 0) _
                Or CBool(Conv(DBR.FieldValue("DF_IMPPROVVSUB"), VariantType.Double, "") <> 0) _
                Then


                ' Converte da Master a Detail
                RigaProvvigioni_Riga.SetDefault()
                RigaProvvigioni_Riga.Prodotto.Art = Conv(DBR.FieldValue("DF_ART"), VariantType.String)
                RigaProvvigioni_Riga.Prodotto.DescrArt = Conv(DBR.FieldValue("DF_DESCRART"), VariantType.String)
                RigaProvvigioni_Riga.Prodotto.Var = Conv(DBR.FieldValue("DF_VAR"), VariantType.String)
                RigaProvvigioni_Riga.Prodotto.Qta.UnMis = Conv(DBR.FieldValue("DF_UNMIS"), VariantType.String)
                RigaProvvigioni_Riga.Prodotto.Qta.Qta = Conv(DBR.FieldValue("DF_QTA"), VariantType.Single)
                RigaProvvigioni_Riga.Prodotto.Qta.Qta_TC = Conv(DBR.FieldValue("DF_QTA_TC"), VariantType.String)

                If IsNotaDiCredito(Conv(DBR.FieldValue("TF_TIPO"), VariantType.String)) Then
                    If RigaProvvigioni_Riga.Prodotto.Qta.Qta > 0 Then
                        ' Se la causale è a segno negativo inverte la qta
                        RigaProvvigioni_Riga.Prodotto.Qta.Qta = RigaProvvigioni_Riga.Prodotto.Qta.Qta * -1
                        RigaProvvigioni_Riga.Prodotto.Qta.Qta_TC = GEAQTA_Moltiplica(RigaProvvigioni_Riga.Prodotto.Qta.Qta_TC, -1)
                    End If
                End If
                If IsAutoFatturaFromTipo(Conv(DBR.FieldValue("TF_TIPO"), VariantType.String)) Then
                    If RigaProvvigioni_Riga.Prodotto.Qta.Qta > 0 Then
                        ' Le autofatture azzerano la qta
                        RigaProvvigioni_Riga.Prodotto.Qta.Qta = RigaProvvigioni_Riga.Prodotto.Qta.Qta * 0
                        RigaProvvigioni_Riga.Prodotto.Qta.Qta_TC = GEAQTA_Moltiplica(RigaProvvigioni_Riga.Prodotto.Qta.Qta_TC, 0)
                    End If
                End If
                RigaProvvigioni_Riga.Prodotto.Pre.Prezzo = Conv(DBR.FieldValue("DF_PREZZO"), VariantType.Double)
                RigaProvvigioni_Riga.Prodotto.Pre.Sc1 = Conv(DBR.FieldValue("DF_SC1"), VariantType.Single)
                RigaProvvigioni_Riga.Prodotto.Pre.Sc2 = Conv(DBR.FieldValue("DF_SC2"), VariantType.Single)
                RigaProvvigioni_Riga.Prodotto.Pre.Sc3 = Conv(DBR.FieldValue("DF_SC3"), VariantType.Single)
                RigaProvvigioni_Riga.Prodotto.Pre.ProvvAg = Conv(DBR.FieldValue("DF_PROVVSUB"), VariantType.Single)
                RigaProvvigioni_Riga.Prodotto.Pre.ImpProvvAg = Conv(DBR.FieldValue("DF_IMPPROVVSUB"), VariantType.Double)
                RigaProvvigioni_Riga.Prodotto.ImpProvv_Segnalatore = Conv(DBR.FieldValue("DF_IMPPROVV_SEGNALATORE"), VariantType.Double)

                RigaProvvigioni_Riga.Valuta = Conv(DBR.FieldValue("TF_VALUTA"), VariantType.String)

                RigaProvvigioni_Riga.RifFatt = Conv(DBR.FieldValue("DF_NUMERO"), VariantType.Long)
                RigaProvvigioni_Riga.RifOrd = Conv(DBR.FieldValue("DF_NUMORD"), VariantType.Long)
                RigaProvvigioni_Riga.RifBol.Tipo = Conv(DBR.FieldValue("DF_TIPOBOL"), VariantType.String)
                RigaProvvigioni_Riga.RifBol.Num = Conv(DBR.FieldValue("DF_NUMBOL"), VariantType.Long)
                RigaProvvigioni_Riga.RifBol.TipoBolExt = Conv(DBR.FieldValue("DF_TIPOBOLEXT"), VariantType.String)
                RigaProvvigioni_Riga.RifBol.Data = Conv(DBR.FieldValue("DF_DATABOL"), VariantType.Date)

                ' Collection delle righe da passare
                CollValFields.Add(RigaProvvigioni_Riga)

            End If
        End While
        ' Saves the last subagent's rows, as at the end of the agent pass.
        ArchiviazioneScadenze_ScriviProvv(WAGENTESAL, DataProvv, DataInizio, CollValFields)
        ClearCollection(CollValFields)

        DBR.Close()
        DBR = Nothing


    End Sub
    ''' <summary>
    ''' Builds and saves one new settlement for CodAg, whose period runs from DataInizio to
    ''' DataProvv, with the given rows. With an empty code nothing is saved. The number is assigned
    ''' by the save; Salva is called with SaveDetails True, so the rows are written and valued. A
    ''' positive error is added to this object's error sum and reported with the agent code.
    ''' </summary>
    Private Sub ArchiviazioneScadenze_ScriviProvv(ByVal CodAg As String, ByVal DataProvv As Date, _
                                                  ByVal DataInizio As Date, ByVal cRigheProvv As VBCollection)
        If CodAg = "" Then Exit Sub

        Dim CLSPROVV As New Provvigioni
        CLSPROVV.Agente = Conv(CodAg, VariantType.String)
        CLSPROVV.Data_Provvigioni = DataProvv
        CLSPROVV.Data_Inizio = DataInizio
        CLSPROVV.Data_Fine = DataProvv
        CLSPROVV.Provvigioni_Righe = cRigheProvv

        Dim ErrProvv As Integer = CLSPROVV.Salva(, , , , True)
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrProvv)
        If ErrProvv > 0 Then
            ErroreValidazione("Provvigioni Agente " + Conv(CodAg, VariantType.String) + " non Archiviate. Il database può essere danneggiato.")
        End If
    End Sub

#Region "Stampa Modulare"
    ''' <summary>
    ''' Builds the text lines for the printed rows. First it orders the detail print fields by their
    ''' position value, from 1 upward. Then, for each row, it places every field's value in slot
    ''' P(position), padded to the field length, and joins the filled slots with spaces into one
    ''' line. The reference note, wrapped to its length, adds continuation lines indented under its
    ''' column.
    ''' </summary>
    Protected Overrides Sub Print_LoadDetailsPrintLine(Optional ByVal NameOfPrint As String = "Base", Optional ByVal CMD As DbClass_Module = Nothing, Optional ByVal NOT_USED As String = "", Optional ByVal NOT_USED2 As VBCollection = Nothing)
        Dim Ele As ClsB_Base.DbClass_Module_Struct
        Dim PrintListField_Detail_FromPosX As New VBCollection
        Dim Y As Integer
        ' Carico gli Header di ogni pagina
        Y = 0
        ' For each position Y from 1 to 100, the first field at that position is taken. The scan
        ' stops at the first Y with no field that is also above the highest position seen.
        ' Example: fields at 1–5 → Y = 6 finds nothing and exceeds 5, so the loop ends. Gaps below
        ' the highest position are skipped.
        For Y = 1 To 100
            Dim FoundH As Boolean = False
            Dim MaxPosX As Integer = 0
            For Each Ele In PrintListField_Detail
                Try
                    If Ele.POSX_IN = Y Then
                        PrintListField_Detail_FromPosX.Add(Ele)
                        FoundH = True
                        Exit For
                    ElseIf Ele.POSX_IN > MaxPosX Then
                        MaxPosX = Ele.POSX_IN
                    End If
                Catch ex As Exception
                End Try
            Next
            If Y > MaxPosX Then
                If FoundH = False Then
                    Exit For
                End If
            End If
        Next


        If CMD Is Nothing Then
            ' With no module passed, the detail module is named after this type plus NameOfPrint &
            ' "_DETAIL", and CaptureValue reads each field value from it.
            CMD = New ClsB_Base.DbClass_Module(Me.GetType.ToString, NameOfPrint & "_DETAIL")
        End If
        CurrentTableDatails = Table_Details_Righe

        ' Libera il Detail Line
        ClearCollection(Print_DetailLine)
        Dim Provvigioni_Riga As Provvigioni_Riga
        Dim Y1 As Integer
        Dim HoldColl As String
        Dim MAXY As Integer
        Dim RigaProvv As String
        For Each Provvigioni_Riga In Provvigioni_Righe
            ' Libera il Detail Line
            ClearCollection(PrintCollectionValue_Detail)


            ' Binding the row with PRINT_DETAIL also recomputes its amounts and commission before
            ' their values are captured for printing.
            TrattaDettagliListaCampi(TipoTrattaCampi.PRINT_DETAIL, Provvigioni_Riga)

            HoldColl = ""
            MAXY = 0
            RigaProvv = ""
            Dim P(200) As String

            ' Prepara i campi di dettaglio variabili
            ' Da sostituire Y = 1T0200 Con il numero max di riga gestibile da ogni report (attuale 200)
            Try
                For Each Ele In PrintListField_Detail_FromPosX
                    Ele = CMD.CaptureValue(Ele, , )
                    If Ele.POSX_IN > 0 Then
                        ' A field with length 0 is printed 10 characters wide.
                        If Ele.Length = 0 Then
                            Ele.Length = 10
                        End If
                        Dim A As String = ""
                        ' The note is wrapped to the field length. Only its first line goes in
                        ' this row's slot, and MAXY keeps the note column position for indenting
                        ' the following lines.
                        If Ele.FieldName = "DETAIL.DF_NOTE_RIFERIMENTO" Then
                            HoldColl = ""
                            HoldColl = Conv(Provvigioni_Riga.NoteRiferimento, VariantType.String)
                            MAXY = Ele.POSX_IN
                            HoldColl = ConvSMultilineMaxChr(HoldColl, Ele.Length, True)
                            A = RigaCampoMemo(HoldColl, 1)
                        Else
                            A = Print_PreparaCampo(Ele, , True, 2)

                            If Ele.FieldName = "DETAIL.DF_QTA" Then
                                A = Print_PreparaCampo(Ele, , True, GetGBL_DECIMALI_QTA())
                            ElseIf Ele.FieldName = "DETAIL.PREZZOSCONTATO" Then
                                Dim ARROT As Single = GBL_ARROTONDAMENTO_EURO
                                Dim IMP As Double = 0
                                If Ele.FieldName = "DETAIL.PREZZOSCONTATO" Then
                                    IMP = Arrotonda(CalcolaImporto(Provvigioni_Riga.Prodotto.Pre, 1, 0), ARROT)
                                End If
                                A = ConvNSFormat(IMP, 2, Ele.Length, True, Ele.ViewZero)
                            End If

                        End If

                        ' Slot index is the field position; P holds 201 entries, so the text
                        ' placed in it is cut or padded to the field length.
                        P(Ele.POSX_IN) = ConvSSFixedLength(A, Ele.Length)
                    End If
                Next
            Catch ex As Exception
            End Try

            ' Prepara la riga intera
            ' Label concatenata
            Dim L As String = ""
            ' Variabile per il programma
            Dim i As Integer
            ' Prepara la riga intera

            ' *** CICLO PER PREPARARE LE COLONNE DI LABEL SOLO SE PIENE SE NO SPAZI
            ' Label concatenata
            If RigaProvv = "" Then
                ' The indent for continuation lines is a blank of the same width as each filled
                ' slot before the note column, plus one separator space. Example: slots 1 and 2 of
                ' 18 and 22 characters before a note at 3 give 19 + 23 = 42 characters.
                For i = 1 To MAXY - 1
                    If Not P(i) Is Nothing Then
                        L = L & ConvSSFixedLength("", Len(P(i))) & " "
                    End If
                Next
                RigaProvv = L
            End If
            ' Decide se Rigare il Prodotto con Descrizione Aggiuntiva Speciale.

            ' Esegue il normale ciclo e questa parte dipende dalla struttura della riga leggendo un eventuale sequenza.
            L = ""

            L = ""
            ' The row line is every filled slot from 1 upward joined with a trailing space; P(0)
            ' is never printed.
            For i = 1 To UBound(P)
                If Not P(i) Is Nothing Then
                    L = L & P(i) & " "
                End If
            Next
            Print_DetailLine.Add(L)
            ' Esegue un For e aggiunge le righe successive del campo memo
            Dim MaxNR As Integer = NRigheCampoMemo(HoldColl)
            For Y1 = 2 To MaxNR
                L = RigaProvv & RigaCampoMemo(HoldColl, Y1)
                Print_DetailLine.Add(L)
            Next
        Next


    End Sub
#End Region

End Class
