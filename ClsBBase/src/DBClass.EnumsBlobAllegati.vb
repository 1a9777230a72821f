' Defines the processing modes and result codes shared by DBClass, a text "Blob" that holds extra
' field values as "Name:Value" lines, and helpers for a per-record attachments folder. CopiaInBlob
' appends lines to the class-level Blob string and CopiaDaBlob looks them up by name, so a value
' must be written before it can be read back. Empty or default values are never written, so
' reading them back gives "". The attachment methods all derive their folder from
' WindowGestione_Nome, WindowGestione_PKey and the company id, and treat an empty folder path as
' "not permitted". Many TipoTrattaCampi members are aliases with the same number as another
' member, so code that branches on the value cannot tell an alias from its target.
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports NSDB


Partial Public Class DBClass


    ''' <summary>
    ''' Kind of caller. Values start at 1, so a zero value matches no member.
    ''' </summary>
    Public Enum PageType As Integer
        Win32 = 1
        WebForm = 2
        Routine = 3
    End Enum

    ''' <summary>
    ''' Main passes take 0 to 13, service modes take 14 to 23, and modes used only by derived
    ''' classes take 24 to 32. Every alias further down reuses one of these numbers.
    ''' </summary>
    Public Enum TipoTrattaCampi As Integer
        SetDefault = 0
        GetDefault = 1
        CopyFromDB = 2
        CopyToDB = 3
        CopyFromForm = 4
        CopyToForm = 5
        CopyFromDataRow = 6
        CopyToDataRow = 7

        LoadDataGridManagerFields = 8
        LoadListFields = 9
        PrintSetting = 10
        PrintCapture = 11
        LoadListViewCaption = 12
        LoadListViewRows = 13


        'di servizio, non passano da TrattaCampi
        Utility_GetStringKeyValue = 14
        Utility_CollReplaceText = 15
        Utility_AddPKListaCampiSelect = 16
        Utility_AddPKListaCampiChiave = 17
        MergeFromDataRow = 18
        LoadListViewRows_FromObject = 19
        LoadGridWpf = 20
        LoadGridWpf_AddDataColumn = 21
        LoadGridWpf_AddDataRow = 22
        LoadGridWpf_AddColumn = 23

        'nomi usati dalle classi derivate per gli stessi trattamenti
        CREAZIONE = SetDefault
        ''' <summary>
        ''' From here on each alias equals an existing member, so Create, AddNew and SetDefault all
        ''' compare equal to 0.
        ''' </summary>
        Create = SetDefault
        AddNew = SetDefault
        DefValues = SetDefault
        SETPROPERTIES = SetDefault
        'scrittura su DB (il Blob si compone prima del campo BLOB)
        Salva = CopyToDB
        Scrittura = CopyToDB
        Update = CopyToDB
        Copy = CopyToDB
        WriteData = CopyToDB
        WRITE_RECORDSDETAIL = CopyToDB
        ScritturaRecordDocumento = CopyToDB
        SaveVariazioni = CopyToDB
        SIMULAZIONE = CopyToDB
        SCARICADATI = CopyToDB
        RiempiLista = CopyToDB
        InserisciBlob = CopyToDB
        InizializzaInBlob = CopyToDB
        COPIA_IN_BLOB = CopyToDB
        Scrive_Campi_nel_Blob = CopyToDB
        PassaggioGridAlDB = CopyToDB
        LinkTableBlob_Riconvert_save = CopyToDB
        'lettura da DB (il Blob si scompone dopo il campo BLOB)
        Legge = CopyFromDB
        ReadData = CopyFromDB
        LetturaRecordDocumento = CopyFromDB
        Car_Campi = CopyFromDB
        CaricaForm = CopyFromDB
        CARICADATI = CopyFromDB
        RECORDSET = CopyFromDB
        LoadFields = CopyFromDB
        Convert = CopyFromDB
        LeggiBlob = CopyFromDB
        LeggiDaBlob = CopyFromDB
        COPIA_DA_BLOB = CopyFromDB
        SOLOLetturaDaBlob = CopyFromDB
        Legge_Campi_dal_Blob = CopyFromDB
        PassaggioDBAGrid = CopyFromDB
        LinkTableRead = CopyFromDB
        Costruzione = CopyFromDB
        SOLOLetturaCampiNonDB = CopyFromDB
        MakeObject = CopyFromDB
        Clone = CopyFromDB
        Dup = CopyFromDB
        DupPK = CopyFromDB
        ''' <summary>
        ''' Unlike Legge and ReadData, Lettura maps to CopyFromDataRow (6), not to CopyFromDB (2).
        ''' </summary>
        Lettura = CopyFromDataRow
        'valori di riga per la stampa (PrintCollectionValue_Detail)
        Stampa = PrintCapture
        Text = PrintCapture
        PRINT_DETAIL = PrintCapture
        CampiDettDocCli = PrintCapture
        PrintCollectionValue_Detail = PrintCapture
        'riga di ListView (LoadGrid_ListViewItem) dall'oggetto di dettaglio
        LoadListViewItem = LoadListViewRows_FromObject
        CaricaGrigliaRow = LoadListViewRows_FromObject
        LoadGrid_ListViewItem = LoadListViewRows_FromObject
        TrattaDati_da_DB_al_ListView = LoadListViewRows_FromObject
        'colonne di CurrentWPF_ListView dopo SetControl(DataSet)
        Tutti = LoadGridWpf_AddColumn
        SelectAll = LoadGridWpf_AddColumn
        SetControls = LoadGridWpf_AddColumn
        SetDataTable = LoadGridWpf_AddColumn
        CurrentWPF = LoadGridWpf_AddColumn
        CurrentWPF_ListView_SelectedItem = LoadGridWpf_AddColumn
        SetControl_ListView_Row = LoadGridWpf_AddColumn
        CvsSuGridView = LoadGridWpf_AddColumn
        Delete_DETAILS = LoadGridWpf_AddColumn
        TrattaDati_DataSet_SqlServer = LoadGridWpf_AddColumn
        WPF_LISTVIEW_FIXEDCOLUMN = LoadGridWpf_AddColumn
        LoadWPFListView = LoadGridWpf_AddColumn
        LoadWPFListView_Fixed = LoadGridWpf_AddColumn
        SoloLettura = LoadGridWpf_AddColumn
        SoloLetturaCongelato = LoadGridWpf_AddColumn
        ID = LoadGridWpf_AddColumn
        ChiaveForzata = LoadGridWpf_AddColumn
        PrimaPagina = LoadGridWpf_AddColumn
        Impostazioni = LoadGridWpf_AddColumn
        TrovaAutoincremento = LoadGridWpf_AddColumn
        LinkTableDetails = LoadGridWpf_AddColumn
        Automatic = LoadGridWpf_AddColumn
        ESPORTA_DATI = LoadGridWpf_AddColumn
        IMPORTA_DATI = LoadGridWpf_AddColumn
        POST_COPIA_DA_BLOB = LoadGridWpf_AddColumn
        Copia_TC_A_NTC = LoadGridWpf_AddColumn

        'trattamenti propri delle classi derivate, che le chiamano da sé
        CodiceAuto = 24
        ''' <summary>
        ''' New numbers resume at 24, right after the last service mode, so they don't collide with
        ''' any alias.
        ''' </summary>
        LoadListView = 25
        APRI_LISTA = 26
        LinkTableMaster = 27
        Aggiorna_PrimaryKeys = 28
        PrimaryKey = 29
        CREATE_RECORDSDETAIL = 30
        TrovaAutoincrementNonSalvati = 31
        LeggiCampiPK = 32
    End Enum

    'Esiti delle funzioni di salvataggio (Salva_SettaProprietaClasse, Salva_ValidaClasse): > 0 ferma il salvataggio
    Public Enum RitornoFunzioni As Integer
        ''' <summary>
        ''' The numbers come from ErrInt, so they follow whatever values ErrInt assigns.
        ''' </summary>
        ERRORE_CAMPI_CHIAVE_MANCANTI = ErrInt.NoVerify
        ERRORE_CONTROLLO_DATI = ErrInt.NoValidate
    End Enum

    Public Enum SalvaValidateResult As Integer
        [ERROR] = ErrInt.NoValidate
    End Enum

    Public Enum SQLCommandType As Integer
        TypeSelect = 1
        TypeInsert = 2
        TypeUpdate = 3
        TypeDelete = 4
    End Enum

    ''' <summary>
    ''' Because aliases share values, any alias of CopyFromDB or PrintCapture (for example Legge,
    ''' LeggiBlob or Stampa) also returns True. LoadGridWpf_AddColumn and its aliases, such as
    ''' SetControls, return False.
    ''' </summary>
    Private Function TrattaCampi_AncheCampiJoin(ByVal TIPO As TipoTrattaCampi) As Boolean
        '-------------------------------------------------------------
        'Ritorna TRUE se, per il tipo TIPO, bisogna trattare tutti i campi (di tabella e di join), ovvero solo i campi di tabella

        Select Case TIPO
            Case TipoTrattaCampi.LoadListFields, TipoTrattaCampi.LoadGridWpf
                TrattaCampi_AncheCampiJoin = True
            Case TipoTrattaCampi.CopyFromDB, TipoTrattaCampi.PrintCapture
                TrattaCampi_AncheCampiJoin = True
            Case Else
                TrattaCampi_AncheCampiJoin = False

        End Select
        '-------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Default values (empty string, zero number, False, placeholder dates) are dropped.
    ''' CopiaDaBlob then returns "" for them, the same as for a name that was never written.
    ''' </summary>
    Public Sub CopiaInBlob(ByVal NomeCampo As String, ByVal ValCampo As Object)
        '-------------------------------------------------------------
        'Aggiunge una coppia "NomeCampo/ValCampo" alla stringa "Blob" usata per campi nascosti
        'non visibili a video e non salvati su DB
        'Ogni singolo campo della riga ha terminatore CR/LF
        Dim Operazione_Normale As Boolean
        Dim VAR_Decl As String

        ' A Nothing value adds nothing, so it also reads back as "".
        If ValCampo Is Nothing Then Exit Sub
        Operazione_Normale = True
        ' If a conversion throws, the empty Catch leaves Operazione_Normale as it was, usually
        ' True, and the value is still appended.
        Try
            VAR_Decl = ValCampo.GetType.ToString()
            Select Case VAR_Decl
                Case "System.String"
                    If Conv(ValCampo, VariantType.String, "") = "" Then Operazione_Normale = False
                ' The match uses the runtime type name from GetType. Types not listed here, such
                ' as Byte, fall through and are appended even when they are zero.
                Case "System.Int16", "System.Int32", "System.Int64", "System.Long", "System.Integer"
                    If Conv(ValCampo, VariantType.Integer, "") = 0 Then Operazione_Normale = False
                Case "System.Single", "System.Double", "System.Decimal", "System.Currency"
                    If Conv(ValCampo, VariantType.Double, "") = 0 Then Operazione_Normale = False
                Case "System.Boolean"
                    If Conv(ValCampo, VariantType.Boolean, "") = False Then Operazione_Normale = False
                Case "System.DateTime"
                    Dim DATE_PROBLEM As Date
                    DATE_PROBLEM = CType(Conv(ValCampo, VariantType.Date, ""), Date)
                    DATE_PROBLEM = DATE_PROBLEM.Date
                    ' The time part is removed first. A value from 1900-01-01 to 1900-01-04, at
                    ' any hour, is skipped, and so is 0001-01-01.
                    If DATE_PROBLEM.Year = 1900 And DATE_PROBLEM.Month = 1 And DATE_PROBLEM.Day < 5 Then Operazione_Normale = False
                    If DATE_PROBLEM.Year = 1 And DATE_PROBLEM.Month = 1 And DATE_PROBLEM.Day = 1 Then Operazione_Normale = False
            End Select
        Catch ex As Exception
        End Try
        ' For example, CopiaInBlob("CODICE", 12) appends "CODICE:12" followed by CRLF. Names
        ' aren't checked for duplicates, so a second call with the same name adds another line.
        If Operazione_Normale Then Blob = Blob + NomeCampo + ":" + Conv(ValCampo, VariantType.String, "") + vbCrLf
    End Sub

    ''' <summary>
    ''' Scans the Blob line by line and returns the text after "NomeCampo:" on the first matching
    ''' line. If no line matches, it returns "".
    ''' </summary>
    Public Function CopiaDaBlob(ByVal NomeCampo As String) As String
        Dim colonna As Integer
        Dim Righe As Integer
        Dim RigaCorrente As String
        Dim XL As Integer

        'ESEMPIO:
        'NomeCampo = "CODICE"

        XL = Len(NomeCampo)
        CopiaDaBlob = ""
        Righe = NRigheCampoMemo(Blob)
        For colonna = 1 To Righe
            RigaCorrente = CStr(Conv(RigaCampoMemo(Blob, colonna), VariantType.String, ""))
            ' With NomeCampo "CODICE", XL is 6, and the first 7 characters are compared with
            ' "CODICE:". The line "CODICE:12" gives Mid from position 8, which is "12". Because
            ' the colon must follow the name, "COD" does not match "CODICE:12". If a name was
            ' written twice, the earlier line wins.
            If (Mid(RigaCorrente, 1, XL + 1) = NomeCampo & ":") Then
                'trovato
                CopiaDaBlob = Mid(RigaCorrente, XL + 2)
                Exit For
            End If
        Next
    End Function

    '*****************************************************************
    '*****************************************************************
    '*****************************************************************
    '*****************************************************************
    '*****************************************************************

    Public Function Allegati_GetFolder_Enabled() As Boolean
        ' Checks only the window name, not the key. It can return True while Allegati_GetFolder
        ' returns "" for a key of "" or "0".
        If Conv(WindowGestione_Nome, VariantType.String, "") = "" Then Return False
        Return True
    End Function
    ''' <summary>
    ''' An empty result means attachments are not allowed. Allegati_ShowFolder and Allegati_CopyFile
    ''' both depend on this.
    ''' </summary>
    Public Function Allegati_GetFolder() As String
        'Ritorna un folder completo oppure nulla se non permesso
        If Conv(WindowGestione_Nome, VariantType.String, "") = "" Then Return ""

        'elimino le chiavi 0
        If (Conv(WindowGestione_PKey, VariantType.String, "") = "" Or Conv(WindowGestione_PKey, VariantType.String, "") = "0") Then Return ""

        Dim FOLDER_REL As String
        Dim FOLDER_FULL As String

        ' The whole relative path is upper-cased. For example, name "Clienti" with key "15"
        ' becomes "ALLEGATI\<company id>\CLIENTI\15" before GetPath_Archivio turns it into a full
        ' path.
        FOLDER_REL = UCase("Allegati\" & GetCOMPANY_PIVA() & "\" & WindowGestione_Nome & "\" & WindowGestione_PKey)
        FOLDER_FULL = GetPath_Archivio(FOLDER_REL)
        Return FOLDER_FULL
    End Function
    Public Sub Allegati_ShowFolder()
        Dim folder As String
        folder = Allegati_GetFolder()

        'permesso non concesso
        If folder = "" Then
            ' The message is the only feedback when the folder is refused. The folder is not
            ' opened.
            Messaggio(Allegati_MSG_NOTALLOWED, "", True, False, False)
            Exit Sub
        End If

        ExecuteWinCmd(folder, "", False, True)
    End Sub

    Public Sub Allegati_CopyFile(ByVal FILE2IMP As String)
        ' An empty file name exits silently, before the permission check runs.
        If FILE2IMP = "" Then Exit Sub

        Dim folder As String
        folder = Allegati_GetFolder()

        If folder = "" Then
            Messaggio(Allegati_MSG_NOTALLOWED, "", True, False, False)
            Exit Sub
        End If

        ' A missing source file also exits silently. Only a refused folder shows a message.
        If Not IOExist(FILE2IMP) Then Exit Sub
        ' The copy keeps the source file's own name inside the record's attachment folder.
        FileCopy(FILE2IMP, folder & "\" & IOFileProperty_Name(FILE2IMP))

        ' The folder is opened after the copy, in the same way Allegati_ShowFolder opens it.
        ExecuteWinCmd(folder, "", False, True)
    End Sub

    '---------------------------------------------------------
End Class
