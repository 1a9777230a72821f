Imports System.Data.SqlDbType
Imports System.Data
Imports System.Windows.Forms
Imports iTextSharp.text



Partial Public Class DBClass


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Dichiarazioni Struttura Classe Principale
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public NomePagina As String

    ''' <summary>
    ''' Table name this record reads and writes. LoadGridWpf_NomeTabPrincipale copies it when the
    ''' instance is built.
    ''' </summary>
    Public Table As String = ""
    Protected WhereClause As String = ""

    Protected DescrizioneOggettoDBClass As String = ""

    ''''''''''''''''''''
    ' TRANSACTION
    Public DisableTransaction As Boolean = False
    ''' <summary>
    ''' Becomes True only through SetTransactionObject.
    ''' </summary>
    Private InheritsTransaction As Boolean = False

    ' Connessione al Database Come oggetto - nella connessione possono giocare diverse variabili, c'è sempre il tipo iniziale e poi in caso i parametri di connessione
    Protected DBC_CN As Object

    Protected DBC_Trans As Object

    Protected DBC_Command As Object

    ''''''''''''''''''''
    ' Oggetto ClasseChiamante
    Protected MyClsFather As Object
    ''' <summary>
    ''' Becomes True only through SetTransactionObject, together with MyClsFather.
    ''' </summary>
    Protected HasClsFather As Boolean = False

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Ricerche Databases
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ' Associo a ciascuna classe una struttura per la gestione del modo della tabella

    ' Questa variabile serve ad evitare il reinserimento della LinkTable per la tabella Master
    ' Viene utilizzata nella funzione RicercheDB_LinkTable all'interno di 
    ' - LoadListView
    ' - LoadListView_Scad
    ' - LoadForm
    ' - VerificaEsistenzaRecord
    Protected IgnoreLinkTableMaster As Boolean = True
    ''' <summary>
    ''' Default True. LoadListFields_Details sets it to False only for the duration of its details
    ''' load.
    ''' </summary>
    Protected IgnoreLinkTableDetails As Boolean = True


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Gestione Records - PrimaryKeys
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected ListPrimaryKeys As Collection = New Collection

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Gestione Records - Fields e Valori
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected ListFields As Collection = New Collection
    Protected ListFields_Details As Collection = New Collection

    ' Piccola modifica... la lista dei valori dei campi andrebbe trattata come oggetto
    ' Non mi piace aver separato i campi dai valori, deve essere tutto parte dello stesso oggetto
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Gestione Records - Valori dei DBFields
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected PrimaryKeyValues As Collection = New Collection
    Protected FieldValues As Collection = New Collection
    Protected FieldExtValues As New Collection ' Contiene della classe ListFields la parte AggiuntiviFlag, utilizzata per le proprietà aggiuntive

    Protected Ext_PropertyToForm As New Collection

    ''''''''''''''''''''''''''''''''''''
    ' Recordset per update
    ' --- Mi serve in quaklhe modo una struttura unica per effettuare update sulle tabelle con valori messi a DBNull
    ' --- se metto a dbNull un record, da escludere dall'Update altrimenti provoca valori errati
    Protected DBR_Salva As DBReader

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Risultante dalla funzione WRITE_QUERY per le insert
    Private Current_FieldExtValues As Cls_ListFields

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Gestione AutoIncrement
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected PrimaryKey_AutoIncr As Boolean = False
    Protected PrimaryKey_AutoIncr_GetIdentity As Boolean = False

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Property ReadOnly
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private _BOF As Boolean = True
    ''' <summary>
    ''' Starts True together with _BOF, so Exist is False until a record is read or ForceExist runs.
    ''' </summary>
    Private _EOF As Boolean = True


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' VALIDATE DEFINITION
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''
    ' Aggiunta la gestione per il servizio
    ' Add error and validate property
    ''

    Public Validate As Boolean = True
    Public ValidateError As String = "" ' in caso di errore di Validate contiene il dettaglkio dell'errore
    Public ValidateError_ForService As String = "" ' in caso di errore di Validate contiene il dettaglkio dell'errore
    Protected ValidateOnError As Boolean = False
    Protected ErrorProvider_WinForm As ErrorProvider = Nothing


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Gestione autoincrement
    Protected AutoIncrementNo As Long = 0

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Per verificare che la classe che la contiene abbai il diritto di accesso
    ' alla tabella effettuo il controllo all'interno della Classe DbClass
    ' ogni qualvolta sia coninvolta una tabella
    Protected VerifyAuthorization As Boolean = True

    ' Contiene il messaggio di errore collegato all'ultima linea della tabella
    Private ErroreSullaRiga As String = ""

    ' Il nome da popolare della tabella Details ( WPF )
    Public CurrentTableDatails As String

    ' Controllo WPF corrente per la gestione dei dettagli
    Public CurrentWPF_ListView As Object

    ' Gestisce all'interno delle scritture il valore dell'ultimo Datarow trattato
    Protected DataRow_Salva As DataRow

    ' Variabile utilizzata per stabilire quale campo ha dato problemi tra quelli sconosciuti
    Private UltimoCampoTrattato As String

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' SQL
    Private LastCommand As SQLCommandType

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' DataGridManager

    ' Struttura per DataGridManager
    Private LoadGrid As DataGridManager = Nothing
    Private LoadGrid_Control As Object = Nothing
    Private LoadGrid_DataReader As DBReader = Nothing

    ' Questa variabile serve a gestire la tipologia particolare di ListView WIN che contiene solo una chiave indicata
    ' PER UNA GESTIONE PARTICOLARE 
    ' Da valutare la sottoporzione delle righe solo se non estremamente complicate
    ' ovvero la creazione SQL
    Protected LoadGrid_ListViewItem As ListViewItem = Nothing

    ' consente di mettere una una LoadGrid (PER ORA SOLO SU WPF) una whereclause
    Private LoadGridWhereClause As String = ""
    Private LoadGridIsDetails As Boolean = False
    Public LoadGridViewOnly() As String = Nothing
    Public LoadGridViewOnly_Total() As String = Nothing
    ' LoadGridViewOnly_GroupBy NON ORA NON VIENE PIU GESTITO
    Public LoadGridViewOnly_GroupBy() As String = Nothing
    Public LoadGridViewOnly_Order() As String = Nothing
    Public LoadGridViewOnly_Order_DESC() As Boolean = Nothing
    Public LoadGridViewOnly_SortColumn() As String = Nothing

    Public LoadGridWpf_QueryString As String = ""

    Private LoadGridTable As String = ""
    Private LoadGridFormSelectField As Boolean = False

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' DataGridManager WPF DEFINIZIONI per WPF
    '
    ' LoadGridWpf_UC_ListView = Controllo ListView da popolare
    '
    Protected LoadGridWpf_UC_ListView As Object = Nothing
    Private LoadGridWpfDetails_DataTable As DataTable = Nothing
    Private LoadGridWpfDetails_DataRow As DataRow = Nothing

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Permette di effettuare l'elaborazione solo di un campo modificandolo
    Private W_TrattaSoloCampo As String = ""

    ' Utilizzate nella gestione del trattamento solo di determinati campi
    Private W_TrattaSoloCampo_CampiTrattati As Collection = New Collection

    ' Utilizzare nella gestione dell'inserimento DETAILS, per definire da quale referimento
    ' di campo devono essere allineate le righe inserite
    Protected SaveDetails_OnlyInsert_FromRow As Integer = 0

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Comodo per l'inserimento nella where della Join tra tabelle
    Private CampoPrecedenteInWhere As Boolean = False
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Utilizzato per la gestione delle label di testo
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Error_LabelValidate As Object = Nothing

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' In questa collection viene inserita la Primary Key dell'ultimo record gestito
    ' Questo per ovviare ad un problema se ho una chiave di vari campi non posso fare
    ' asociazioni
    Private StringKeyValue As String

    ' Aggiunto nella gestione del campo incrementale nei dettagli. In Salva dopo l'insert TrattCampi
    ' l'AutoIncrementNo deve associarsene alla chiave
    Private UltimoRecordGestito As Collection = New Collection

    Private ListaCampiChiave As String = ""
    Protected ListaCampiSelect As String = ""

    Public ListaCampi_Desc() As Cls_ListFields_Desc = Nothing

    ' spina nella gestione dell'errore
    Protected DBCLASS_ULTERR As Integer = 0


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' PRINT HELPER - Nella classe base sono inserite le funzioni di stampa
    ' Per ogni campo da stampare devo avere il rispettivo valore nell'ordine del field presente nella lista
    '
    Protected PrintListField As Collection = New Collection
    Protected PrintListField_Detail As Collection = New Collection ' descrizione del dettaglio
    ' - questa collezione potrebbe non servire dato che posso ricavare il Dettaglio dalla funzione TrattaDettagli_ListFields
    Protected PrintListField_FieldNameOrderByPriority() As String = New String(0) {} ' rocovo l'elenco completo ma solo per leggerlo dal name della tabella

    Protected PrintCollectionValue As Collection = New Collection
    Protected PrintCollectionValue_Detail As Collection = New Collection 'valore della riga per stapare la riga di dett

    Protected Print_DetailHeader As String 'testata di colonne del dettaglio
    Protected Print_DetailLine As Collection = New Collection 'conterr+ le il numero dei caratteri da mettere per ogni colonna
    Protected Print_DetailLine_PerPage() As String

    ' Parte nuova, aggiunta per poter inserire dei tipi di stampa con la possibilità di stampare un'immagine
    Protected Print_Image_Text As Collection = New Collection ' Elementi da aggiungere nel testo così come sono
    Protected Print_Image As Collection = New Collection

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Nuova manipolazione stampa attraverso PrinterOffice
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected PrinterOffice As Object = Nothing ' Variabile letta dalla classe PrinterOffice
    Protected PrinterOffice_PDF As Boolean = False
    Protected PrinterOffice_StampaMultipla As Boolean = False
    Protected PrinterOffice_FileName As String = ""
    Protected PrinterOffice_PaginaWeb As Object = Nothing
    Protected PrinterOffice_IndirizzoEmailDestinatario As String = ""
    Protected PrinterOffice_EmailSubject As String = ""
    Protected PrinterOffice_EmailBody As String = ""

    ''' <summary>
    ''' Height in centimetres for one line of standard text. Print_WidthStandardFont gives the
    ''' character width in the same unit.
    ''' </summary>
    Protected Print_HeightStandardFont As Single = 0.3F ' Misura in centimetri
    Private Print_WidthStandardFont As Single = 0.2F ' Misura in centimetri
    Protected Print_HeightStandardFont_Detail As Single = 0.3F

    Public Lingua As GlobalLanguage = GlobalLanguage.Italian


    ' UTENTE CONNESSO
    Public Operatore As String
    ''' <summary>
    ''' Set to the time the instance is built, not the time of a save.
    ''' </summary>
    Public DataUltMod As DateTime = Now

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Contiene le coppie di sostituzioni di stringa all'interno di un documento
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected WordCollReplaceText As Collection = New Collection
    Protected WordCollReplaceText_RT As Object 'Collection temporanea che contiene una sola coppia stringa/sostituzione da aggiungere

    Private EsportaXML_Where As String = ""

    Protected ImportaXML_collNewPK As Collection = New Collection

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' EventRowClick ( Setta per cisacuyna riga se il bottone è abilitato )
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public ListView_Row_EventRowClickEnabled As Boolean = True
    Public ListView_Scad_EventRowClickEnabled As Boolean = True

    ' Buffer per la generazione del PDF da parte della classe figlia
    Public PrintDocument_Buffer() As Byte = Nothing

    ' Collegamento al DataSet per l'esportazione delle chiavi esterne
    Public ExpDS As DataSet = Nothing

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' WINDOW GEN - Esegue il programma che tratta la specifica DBClass
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Variabili che determinano l'esecuzione della Funzione
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public WindowGestione_DLL As String = ""
    Public WindowGestione_Nome As String = ""
    Public Windowricerca_Nome As String = ""
    Public WindowGestione_OrderByGriglia As String = ""
    Public WindowGestione_SoloCampiInGriglia() As String = Nothing
    Public WindowGestione_PKey As String = ""
    Public WindowGestione_NomeTabella As String = ""
    Public WindowGestione_NomeLabel As String = ""

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Sistema dei datarow
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private CopyToDataRow_IncludeFieldJoin As Boolean = False

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Collection da overloadare in caso di controlli sui dettagli della scheda
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Salva_ValidaClasseDettagli_ErroriRiga As New ArrayList

    ''' <summary>
    ''' Field initializers run in declaration order before any constructor body. This therefore
    ''' takes Table's initial "" and does not follow later changes to Table.
    ''' </summary>
    Private LoadGridWpf_NomeTabPrincipale As String = Table

    ' =============================================================
    ' GESTIONE STAMPA PREPARACAMPO ( VALORE )
    ' =============================================================
    Private Print_PreparaCampo_Valore As Object = Nothing

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Verifica che prima di uscire dalla funzione LoadListView_RowManagement sulla singola riga
    ' sia già avvenuto il GrantAccess Almeno una volta per settare le variabili di ambiente
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public LoadListView_RowManagement_Accesso_Avvenuto As Boolean = False

    ' Variabile da utilizzare per il lancio della Stampa
    Private Stampa_DbClassEseguiStampa_PrinterObject As Object = Nothing

    ' Non chiede se uscire nell'anteprima di stampa
    Private Stampa_DbClassEseguiStampa_DontAskIfPreview As Boolean = False

    ' Blob
    Public Blob As String = ""

    ''' <summary>
    ''' Text shown when an attachment action is requested before the record has been confirmed.
    ''' </summary>
    Public Allegati_MSG_NOTALLOWED As String = "Operazione non consentita" & vbCrLf & "Questa funzione sarà disponibile solo dopo aver confermato la scheda"


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''
    ''         ESISTE        ''
    ''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Utilizzata per verificare se il datareader ha letto un record ( quindi esiste )
    '
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Utilizzata per Forzare l'esistenza del recordset
    Private Sub ForceExist()

        _EOF = False
        _BOF = False

    End Sub

    ''' <summary>
    ''' A record counts as missing only while EOF and BOF are both True. Both start True, so a fresh
    ''' instance reports Exist = False until a read or ForceExist clears them.
    ''' </summary>
    Public ReadOnly Property Exist() As Boolean
        Get
            ' Se EOF e BOF sono attivi VuoI dire che non c'è nessun campo
            If _EOF And _BOF Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            Return _EOF
        End Get
    End Property

    Public ReadOnly Property BOF() As Boolean
        Get
            Return _BOF
        End Get
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Settaggio dell'oggetto Transaction in base alla classe superiore
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Sub SetTransactionObject(ByVal ClsFather As DBClass)

        HasClsFather = True
        MyClsFather = ClsFather

        ' These copy the parent's object references as they stand now. The child works on the same
        ' connection, transaction and command, so the parent must have opened them before this
        ' call. If the parent later assigns new objects, the child keeps the old ones.
        DBC_CN = ClsFather.DBC_CN
        DBC_Trans = ClsFather.DBC_Trans
        DBC_Command = ClsFather.DBC_Command
        ' InheritsTransaction and HasClsFather are set to True only here. A record that never
        ' calls this keeps its own connection fields.
        InheritsTransaction = True

    End Sub

    Protected Sub SetPropertiesDefault()

        ' A failure while setting defaults is reported, not rethrown. UltimoCampoTrattato holds
        ' the last field handled, so the faulty field is the one after it.
        Try
            TrattaListaCampi(TipoTrattaCampi.SetDefault)
        Catch ex As Exception
            Dim Err As New Errore
            Err.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, _
                                     "La proprietà del campo successivo a " & UltimoCampoTrattato & _
                                     " non può essere inizializzata. Probabilmente c'è un errore nella funzione TrattaListaCampi", _
                                     Nothing, False)
        End Try

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' CARICA LISTA DEI CAMPI E AVVIA LA CLASSE SU LISTA CAMPI BASE
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' LinkAllTable
    ' In caso di disabilitazione del collegamento alla tabella Master
    ''
    Public Sub LoadListFields(Optional ByVal LinkAllTable As Boolean = False)

        ' IgnoreLinkTableMaster is switched off here and never restored by this method. Later
        ' loads on the same instance keep linking the master table.
        If LinkAllTable Then
            Dim Est_LinkAllTable = True
            ' Est_LinkAllTable is a local. Only IgnoreLinkTableMaster carries the choice beyond
            ' this method.
            Me.IgnoreLinkTableMaster = False
        End If

        ' Reinizializzazione campi che la funzione opera unicamente una volta
        ListaCampiSelect = ""
        ListaCampi_Desc = New Cls_ListFields_Desc() {}

        ' Carica la tab Principale
        TrattaListaChiavi(TipoTrattaCampi.LoadListFields)
        TrattaListaCampi(TipoTrattaCampi.LoadListFields)

    End Sub

    Public Sub LoadListFields_Details(Optional ByVal LinkAllTable As Boolean = False, _
                                       Optional ByVal StruttDetails As Object = Nothing)

        If LinkAllTable Then
            Dim Est_LinkAllTable = True
            Me.IgnoreLinkTableMaster = False
        End If

        ' Reinizializzazione campi che la funzione opera unicamente una volta
        ListaCampiSelect = ""
        ListaCampi_Desc = New Cls_ListFields_Desc() {}

        ' The details flag is forced to False only for the details load and then put back. It is
        ' restored only if TrattaDettagliListaCampi returns normally.
        Dim IgnoreDett As Boolean = Me.IgnoreLinkTableDetails
        Me.IgnoreLinkTableDetails = False

        ' Carica la tab Principale
        TrattaDettagliListaCampi(TipoTrattaCampi.LoadListFields, StruttDetails, "")

        Me.IgnoreLinkTableDetails = IgnoreDett

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Trasforma FieldObject da collection a stringa a
    ' a seconda del verso delle operazioni ( input / oputput )
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub TrattaCampi_CastCollection(ByVal Verso As GlobalIOMode, ByRef FieldObject As Object, _
                                                ByRef FieldObjectCollection As Collection)

        ' Input builds the string from the collection, and Output rebuilds the collection from the
        ' string.
        Select Case Verso

            ' Dalla variabile di appoggio viene popolata la collection
            Case GlobalIOMode.Input

                ' Each item is wrapped in angle brackets and followed by CRLF. For example, {"A",
                ' "B"} gives "<A>" & vbCrLf & "<B>" & vbCrLf. An empty collection gives "".
                Dim StringAppoggio As String = ""
                For Each Riga As Object In FieldObjectCollection

                    StringAppoggio = StringAppoggio + "<" + Conv(Riga, VariantType.String, "") + ">" + vbCrLf

                Next

                FieldObject = StringAppoggio

                ' Dalla collection viene popolata la variabile di appoggio
            Case GlobalIOMode.Output

                ' The target collection is emptied first, so Output replaces its content rather
                ' than appending.
                ClearCollection(FieldObjectCollection)

                Dim stringa As String = Conv(FieldObject, VariantType.String, "")

                Dim nRig As Integer = NRigheCampoMemo(stringa)
                For Count As Integer = 1 To nRig

                    Dim Riga As String = Conv(RigaCampoMemo(stringa, Count), VariantType.String, "")

                    ' Only one pair of enclosing brackets is removed. "<A>" becomes "A", "<>"
                    ' becomes "", and a line without both brackets is added unchanged.
                    If Mid(Riga, 1, 1) = "<" And Mid(Riga, Len(Riga), 1) = ">" Then
                        Riga = Mid(Riga, 2, Len(Riga) - 2)
                    End If

                    FieldObjectCollection.Add(Riga)

                Next

        End Select

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' WINDOW GESTIONE
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overridable Function WindowGestione_Esegui(DRow As DataRow) As Boolean

        ' With no row the window opens on a new record. Otherwise the key values are read from the
        ' row through DataRow_Salva.
        If DRow Is Nothing Then
            WindowGestione_PKey = "*NEW*"
        Else
            DataRow_Salva = DRow
            TrattaListaChiavi(TipoTrattaCampi.CopyFromDataRow)
        End If

        ' When a table name is set, the key takes the form table;label;key. For example,
        ' "Clienti;Cliente;*NEW*". The prefixed form is stored back into WindowGestione_PKey.
        If Conv(WindowGestione_NomeTabella, VariantType.String, "") <> "" Then

            WindowGestione_PKey = Conv(WindowGestione_NomeTabella, VariantType.String, "") + ";" + Conv(WindowGestione_NomeLabel, VariantType.String, "") + ";" + WindowGestione_PKey

        End If

        ' Only the exact result "SAVED" counts as success. Any other value returned by the form
        ' gives False.
        Dim Retern As String = StartFormFromAssembly(WindowGestione_DLL, WindowGestione_Nome, WindowGestione_PKey)
        If Retern = "SAVED" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Ritorna il valore di Stringkeyvalue
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Function GetStringKeyValue() As String

        ' Reset before the keys are appended, so a previous call's value cannot leak into this
        ' one.
        StringKeyValue = ""

        ' The final character, the trailing separator, is cut off. For example, "A-B-" becomes
        ' "A-B". With no keys the string is empty, Mid gets a length of -1 and throws, and the
        ' method returns "".
        Try

            TrattaListaChiavi(TipoTrattaCampi.Utility_GetStringKeyValue)

            ' Tolgo l'ultimo -
            StringKeyValue = Mid(StringKeyValue, 1, Len(StringKeyValue) - 1)

        Catch ex As Exception

        End Try

        Return StringKeyValue

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Ritorna una Collection di stringhe da sostituire
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' CONTENUTO
    ' #COMPANY_NAME#
    ' #COMPANY_ADDRESS#
    ' #COMPANY_CAP#
    ' #COMPANY_CITY#
    ' ECC
    ''''''''''''
    Public Function Get_WordCollReplaceText(ByVal RT As Object) As Collection

        ' Azzera la Collection
        ClearCollection(WordCollReplaceText)

        ' Setta le coppie iniziali
        WordCollReplaceText_RT = RT

        ' The six company placeholders are set first, then key and field values are added by the
        ' two passes below.
        WordCollReplaceText_RT.OldString = "#COMPANY_NAME#"
        WordCollReplaceText_RT.NewString = Conv(GetCOMPANY_NAME, VariantType.String, "")
        WordCollReplaceText.Add(WordCollReplaceText_RT)

        WordCollReplaceText_RT.OldString = "#COMPANY_ADDRESS#"
        WordCollReplaceText_RT.NewString = Conv(COMPANY_ADDRESS, VariantType.String, "")
        WordCollReplaceText.Add(WordCollReplaceText_RT)

        WordCollReplaceText_RT.OldString = "#COMPANY_CAP#"
        WordCollReplaceText_RT.NewString = Conv(COMPANY_CAP, VariantType.String, "")
        WordCollReplaceText.Add(WordCollReplaceText_RT)

        WordCollReplaceText_RT.OldString = "#COMPANY_CITY#"
        WordCollReplaceText_RT.NewString = Conv(COMPANY_CITY, VariantType.String, "")
        WordCollReplaceText.Add(WordCollReplaceText_RT)


        WordCollReplaceText_RT.OldString = "#COMPANY_EMAIL#"
        WordCollReplaceText_RT.NewString = Conv(COMPANY_EMAIL, VariantType.String, "")
        WordCollReplaceText.Add(WordCollReplaceText_RT)

        WordCollReplaceText_RT.OldString = "#COMPANY_SITE#"
        WordCollReplaceText_RT.NewString = Conv(COMPANY_SITE, VariantType.String, "")
        WordCollReplaceText.Add(WordCollReplaceText_RT)

        ' Errors from the key and field passes are ignored, so the company pairs are still
        ' returned even if those passes fail.
        Try

            ' Keys are handled before fields, so key pairs come before field pairs in the
            ' collection.
            TrattaListaChiavi(TipoTrattaCampi.Utility_CollReplaceText)

            TrattaListaCampi(TipoTrattaCampi.Utility_CollReplaceText)


        Catch ex As Exception

        End Try

        Return WordCollReplaceText

    End Function

End Class
