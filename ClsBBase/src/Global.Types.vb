''' <summary>
''' Enums, structures and interfaces of the Global module that the files use and nothing declared.
''' </summary>
Partial Public Module [Global]

    Public Enum GlobalLanguage
        Unknown = 0
        Automatic = Unknown
        Italian = 1
        English = 2
        Franch = 3
        German = 4
        Spanish = 5
        Portuguese = 6
        Greek = 7
        Corrente = Unknown
        Italiano = Italian
        Current = Unknown
        Language_IT = Italian
        User = Unknown
        ITA = Italian
        ENG = English
        L_Base = Unknown
        Auto = Unknown
        NomeFunzione = Unknown
        Automatic_Translation = Unknown
        [Default] = Unknown
        NTROLL = Unknown
        GBL_LNG_ITALIAN = Italian
        tedesco = German
        LBL_company_info_form = Unknown
        Glb_Lng_Warning = Unknown
        GCS_Italiano = Italian
        LinguaCorrente = Unknown
        GL_ITALIANO = Italian
        Lng_I = Italian
        ITL = Italian
        CurrentLanguage = Unknown
        ITALIAN_Sigla = Italian
        [I] = Italian
        ENG_ITA = Unknown
        UserLanguage = Unknown
        LINGUA_DEFAULT = Unknown
        Inglese = English
        BASIC = Unknown
        eItaliano = Italian
        Undefined = Unknown
        PrimaLingua = Unknown
        gslDefault = Unknown
        l98 = Unknown
        [IT] = Italian
        Lng_Italiano = Italian
        LINGUA_CORRENTE = Unknown
        EnglishLanguage = English
        vbItaliano = Italian
        FormAutoTraduz = Unknown
        E_GB = English
        Stampa_Dinamiche = Unknown
        Nessuna = Unknown
        Indefinito = Unknown
        GB = English
        DE = German
        FR = Franch
        ES = Spanish
        TuttiIComuni = Unknown
        Lingua_Utente = Unknown
        MovMag_NonGenerato = Unknown
        French = Franch
        Spain = Spanish
        LingDefault = Unknown
        Nessuno = Unknown
        Language98 = Unknown
        User_DB = Unknown
        [Database] = Unknown
        Generale = Unknown
        LG_ITA = Italian
    End Enum

    Public Const GBL_LAN_ITALIAN As GlobalLanguage = GlobalLanguage.Italian

    ''' <summary>
    ''' Input copies a variable into its control, Output copies the control back into the variable.
    ''' </summary>
    Public Enum GlobalIOMode
        Input = 1
        Output = 2
        [Write] = Output
        [Read] = Input
        [Save] = Output
        [OUT] = Input
        [IN] = Output
        Visualizza = Input
        Scrivi = Output
        Display = Input
        Bind_to_Control = Input
        ToClass = Output
        [Load] = Input
        Aggiorna = Output
        Modify = Input
        OV_and_CK_ToControls = Output
        BindFromControl = Input
        BindFromVariables = Output
        [Verify] = Output
        Bind_to_Object = Output
        Carica = Input
        Salva = Output
        DA_CONTROLLO = Input
        A_CONTROLLO = Output
        OM_Save = Output
        IO_OUT = Output
        ControlToClass = Output
        FromVideoToRecord = Output
        TORead = Input
        FInput = Input
        FOutput = Output
        SetFormControls = Input
        SaveFormControlsOnClass = Output
        [Fill] = Input
        [Assign] = Output
        IOM_INPUT = Output
        FromDb = Input
        ReadClass = Input
        WriteClass = Output
        IO_Output = Input
        IO_Input = Output
        Leggi = Input
        [SET] = Output
        BindToControl = Input
        BindToClass = Output
        ClassToForm = Input
        FormToClass = Output
        BindId_ToControl = Input
        BindControl_ToId = Output
        VideoToMemory = Output
        DirectionForm_to_DB = Output
        FromControls = Output
        ModeDB = Output
        Lettura2Oggetto = Output
        READWRITE = Output
        CtrlToDb = Output
        AGGIORNA_DA_MASCHERA_A_CLASSE = Output
        FromControlToClass = Output
        ToDBase = Output
        FormToDB = Output
        ToObject = Output
        FillClass = Output
        IO_IN = Input
        GUI2CLS = Output
        ControlToObj = Output
        Bind2Cls = Output
        SaveToDB_ControlliForm = Output
        IOControlToClass = Input
        FromControl = Output
        FromRecordToVideo = Input
        [Change] = Output
        OUT_CONTROL = Output
        ToWrite = Output
        UI_2_DB = Output
        SET_CONTROL = Input
        UControls = Input
        BindGet = Input
        IOM_OUTPUT = Input
        ToDb = Output
        [GET] = Input
        ToForm = Input
        [Show] = Input
        MemoryToVideo = Input
        DirectionDB_to_Form = Input
        OM_Display = Input
        ToControls = Input
        ModeInput = Input
        Oggetto2Video = Input
        DbToCtrl = Input
        LEGGE_CONTROLLI = Input
        FromClassToControl = Input
        DBtoForm = Input
        ToWpf = Input
        FillControl = Input
        CLS2GUI = Input
        ObjToControl = Input
        Bind2Video = Input
        LoadFromDB_ControlliForm = Input
        ToControl = Input
        [UNBIND] = Output
        IN_CONTROL = Input
        DB_2_UI = Input
        ObjToUC = Input
        IOMode_WRITE = Output
        FROM_CONTROL = Output
        InOut = Output
        IOLeggiProprieta = Input
        ReadStructure = Input
        [BIND] = Input
        GET_CONTROL = Output
        Assegna = Input
        Associa = Output
        IM_LOAD = Input
        UCToObj = Output
        READ_ONLY = Input
        IOMode_REFRESH = Input
        IOLeggiForm = Output
        eSave = Output
        OP_CHECK = Output
        TO_INI = Output
        OBJtoCTRL = Input
        CTRLtoOBJ = Output
        PassValueToForm = Input
        GetValueFromForm = Output
        Dati_a_Controllo = Input
        GetValue = Output
        SetControl = Input
        ControlsToFormData = Output
        Reading = Input
        Writing = Output
        IOMode_IO = Input
        IOMode_O = Output
        BindFieldToControl = Output
        BindSet = Output
        [Init] = Input
        AsKey = Output
        vtc = Input
        vtr = Output
        TO_CONTROL = Input
        eRead = Input
        Controllo_a_Dati = Output
        formDataToControls = Input
        Modifica = Output
        WriteStructure = Output
        LoadFromFile = Input
        SaveToFile = Output
        [UI] = Input
        KeyRead = Output
        SHOWING = Input
        SAVING = Output
        Elimina = Output
        Mem_to_Form = Input
        Form_to_Mem = Output
        LoadControl = Input
        SaveControl = Output
        BindControlToField = Input
        IOFromDB2Control = Input
        IOFromControl2DB = Output
        ModeControlToVariant = Input
        [Edit] = Input
    End Enum

    Public Enum GlobalFileType
        None = 0
        Text
        Image
        Exe
        Mdb
        Zip
        XML
        PDF
        HTML
        Doc
        CSV
        Excel
        Gif
        XLSX_or_CSV
        XML_or_P7M
        Folder
        Importa = 100
        [All] = None
        Unknown = None
        Nessuno = None
        TXT = Text
        GBL_XML = XML
        AMX_EXCEL = Excel
        File_XX = 101
        DataBase_SqlServer = 102
        ExportCSV = CSV
        TypeCSV = CSV
        AllFile = None
        MicrosoftExcelAltroFormato = Excel
        Testo_XLSColonneSeparatoDaVirgole = 103
        OrdineClienti = 104
        Assistenza = 105
        GBL_FOR_CONTI = 106
        TypeXLS = Excel
        GlobalFileTye_XmlFattElettronica = XML
        FT_ALL = None
        CommaSeparati = CSV
        ExportFile = 107
        TypeLottiAcquisto = 108
        [Table] = 109
        Piano_Prod = 110
        Costante = 111
        PresenzeCSV = CSV
        PresenzeTimb = 112
        curriculum = 113
        DBfile = Mdb
        Esterno = 114
        DBFiles = Mdb
        Documents = 115
        ARTI = 116
        Xls = Excel
        AllTypes = None
        PDF_Reader = PDF
        AMX_XML = XML
        AMX_HTML = HTML
        AMX_CSV = CSV
        CRM_Lavorazioni = 117
        COMANDI_SQL = 118
        File_TXT = Text
        File_HTML = HTML
        Magazz = 119
        TipoXML = XML
        TipoXML_EFatt_clone = XML
        ePaginaNonDefinito = None
        eXML = XML
        IMG = Image
        ExcelFile = Excel
        PREINT_MOD_RIGHE = 120
        Type_Excel = Excel
        Type_Listain = 121
        Type_CSV = CSV
        NonDefinito = None
        SaveAF7_QR = 122
        WORD_DOCX = Doc
        Maga = 123
        LogoArticolo = Image
        Immagine = Image
        [Database] = Mdb
    End Enum

    Public Enum GlobalManagementFunction
        Insert = 1
        Delete = 2
        Modify = 3
        MF_Insert = Insert
        MF_Delete = Delete
        MF_Modify = Modify
        [Add] = Insert
        [Edit] = Modify
        Selection_Click_NRiga = 100
        Modifica = Modify
        [Update] = Modify
        [Change] = Modify
        SELECTION = 101
        InsertNewRow = 102
        Management_Select = 103
        GMF_SELECTION = 104
        EditCurrentRow = Modify
        EditRow = Modify
        [SET] = 105
        GetDataFromRow = 106
        [Fill] = 107
        [Open] = 108
        KEY_SELECTED = 109
        KEY_UPDATE = Modify
        Nuovo = Insert
        ADDNEW = Insert
        Management_New = Insert
        Insert_Blank = 110
        ToClick = 111
        ToNew = Insert
        [None] = 112
        AggiornaDopoModifica = 113
        Cancel = 114
        GMF_INSERT = Insert
        FVedi = 115
        FDel = Delete
        InsertRow = Insert
        [Nothing] = 116
        NewSetDefault = 117
        GetReadToComplete = 118
        [New] = Insert
        KEY_LOST_FOCUS_ADD_ROW_FROM_ZERO = 119
        KEY_ADD = Insert
        KEY_REFRESH = 120
        Del = Delete
        HIDE_INSROWFAST = 121
        Cancella = Delete
        Ins_Mod = 122
        NewWithBlankLine = 123
        Management_Delete = Delete
        GMF_DELETE = Delete
        Elimina = Delete
        Insert_Data = Insert
        FAdd = Insert
        ValidateEQuit = 124
        Saved = 125
        DeleteRow = Delete
        Duplicate = 126
        GoNext = 127
        RowNew = Insert
        RefreshColor = 128
        ToModify = Modify
    End Enum

    Public Enum WEB_CRLF
        Unknown = 0
        WIN_CRLF = 1
        HTML_BR = 2
        HTML_Encode = 3
        'nomi usati dai chiamanti
        Brs = HTML_BR
        Cap = Unknown
    End Enum

    ''' <summary>Value of a detail key field that WriteRecordsDetails replaces with the row's progressive.</summary>
    Public Const GBL_StringGetCodeFromTable As String = "*PROGR*"

    ''' <summary>
    ''' One named parameter of a stored procedure; an empty ParName is skipped.
    ''' </summary>
    Public Structure StoredProcedureParameters
        Dim ParName As String
        Dim ParValue As Object
    End Structure

    ''' <summary>
    ''' One row of the Wpf_InputBoxMulti dialog: the label shown and the value typed.
    ''' </summary>
    Public Structure InputBoxMulti
        Dim Description As String
        Dim Value As String
        Public Sub Setdefault()
            Description = ""
            Value = ""
        End Sub
    End Structure

    ''' <summary>
    ''' One menu entry of an add-in module: Level is its depth in the menu tree.
    ''' </summary>
    Public Structure Global_AddInModule_Command
        Dim Command As String
        Dim Description As String
        Dim Level As Integer
        Dim NotAllowed As Boolean
    End Structure

    ''' <summary>
    ''' One event written by Calendar_WriteFileICS.
    ''' </summary>
    Public Structure Calendar_WriteEvent
        Dim TitoloEvento As String
        Dim DescrizioneEvento As String
        Dim LuogoEvento As String
        Dim DateStart As Date
        Dim DateEnd As Date
        Dim GiornataIntera As Boolean
        Dim DurataEventoInMinuti As Integer
        Dim DurataEventoInGiorni As Integer

        ''' <summary>An event from its start: lasting Minuti minutes, or with none and a start without time of day the whole day(s) (DTEND the day after the last).</summary>
        Public Sub SetDefault(ByVal Data As Date, ByVal Minuti As Integer, ByVal Giorni As Integer, ByVal Titolo As String, ByVal Descrizione As String, ByVal Luogo As String)
            DateStart = Data
            DurataEventoInMinuti = Minuti
            DurataEventoInGiorni = Giorni
            TitoloEvento = Titolo
            DescrizioneEvento = Descrizione
            LuogoEvento = Luogo
            GiornataIntera = (Minuti <= 0 And Data.TimeOfDay.Ticks = 0)
            If GiornataIntera Then
                DateEnd = Data.Date.AddDays(Math.Max(Giorni, 1))
            Else
                DateEnd = Data.AddMinutes(Minuti)
            End If
        End Sub
    End Structure

    ''' <summary>
    ''' A bank account: bank, branch, IBAN and its Italian parts (ABI, CAB, account number), BIC.
    ''' </summary>
    Public Structure Global_ContiCorrente
        Dim Banca As String
        Dim Sportello As String
        Dim IBAN As String
        Dim BIC As String
        Dim Abi As String
        Dim Cab As String
        Dim NumCC As String

        ''' <summary>The Italian IBAN built from ABI, CAB and account: check digits, CIN, ABI, CAB, account.</summary>
        Public Sub GetIban_FromAbiCabCC()
            If Conv(Abi, VariantType.String, "") = "" Or Conv(Cab, VariantType.String, "") = "" Or Conv(NumCC, VariantType.String, "") = "" Then Exit Sub
            Dim BBAN As String = Right("00000" & Abi, 5) & Right("00000" & Cab, 5) & Right("000000000000" & UCase(NumCC), 12)
            BBAN = ControllaMyCod_GetCIN(BBAN) & BBAN
            ' Check digits: the BBAN followed by IT00, letters as 10..35, modulo 97.
            Dim Resto As Integer = 0
            For Each C As Char In BBAN & "IT00"
                Dim V As Integer = If(Char.IsDigit(C), AscW(C) - 48, AscW(C) - 55)
                Resto = (Resto * If(V > 9, 100, 10) + V) Mod 97
            Next
            IBAN = "IT" & Right("0" & CStr(98 - Resto), 2) & BBAN
        End Sub

        ''' <summary>ABI, CAB and account read back from an Italian IBAN of 27 characters.</summary>
        Public Sub GetAbiCabCC_FromIBAN()
            If Len(IBAN) <> 27 Then Exit Sub
            Abi = Mid(IBAN, 6, 5)
            Cab = Mid(IBAN, 11, 5)
            NumCC = Mid(IBAN, 16, 12)
        End Sub
    End Structure

    ''' <summary>How anagraphics and articles are searched: by code, by description or both.</summary>
    Public Enum GlobalTipologiaRicercaCodeDesc
        Codice = 0
        Descrizione = 1
        CodiceDescrizione = 2
    End Enum

    ''' <summary>Text of the information windows: the system, the program's threads, its folders.</summary>
    Public Function GetInfo_System() As String
        Return "Sistema operativo : " & Environment.OSVersion.VersionString & vbCrLf &
               "Computer : " & Environment.MachineName & vbCrLf &
               "Utente : " & Environment.UserName & vbCrLf &
               "Processori : " & Environment.ProcessorCount & vbCrLf &
               "Framework : " & Environment.Version.ToString & vbCrLf &
               "Memoria in uso (KB) : " & (Environment.WorkingSet \ 1024) & vbCrLf &
               "Applicazione : " & APPLICATION_NAME & " " & APPLICATION_VERSION
    End Function

    Public Function GetInfo_Thread(Optional ByVal Filtro As String = "") As String
        Dim S As String = ""
        For Each T As System.Diagnostics.ProcessThread In System.Diagnostics.Process.GetCurrentProcess.Threads
            Dim Riga As String = T.Id & " : " & T.ThreadState.ToString
            If Filtro = "" OrElse InStr(Riga, Filtro, CompareMethod.Text) > 0 Then S = S & Riga & vbCrLf
        Next
        Return S
    End Function

    Public Function GetInfo_SystemFolder() As String
        Return "Programma : " & APPLICATION_PATH & vbCrLf &
               "Database : " & APPLICATION_DBPATH & vbCrLf &
               "Immagini : " & APPLICATION_IMAGEPATH & vbCrLf &
               "Temporanei : " & System.IO.Path.GetTempPath
    End Function

    ''' <summary>An Italian town: name, postcode (CAP) and province.</summary>
    Public Structure Global_ComuniItaliani
        Dim NomeComune As String
        Dim CodCAP As String
        Dim Provincia As String
        Public Sub SetDefault()
            NomeComune = "" : CodCAP = "" : Provincia = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Looks a town up in COMUNI.CSV (NomeComune;CodCAP;Provincia a line) in the program's folder:
    ''' Modo 2 by the town's name, 6 by its CAP. An empty NomeComune when nothing is found.
    ''' </summary>
    Public Function RicercaComuneItaliano(ByVal Testo As String, ByVal Modo As Integer, Optional ByVal NOT_USED As Boolean = False) As Global_ComuniItaliani
        Dim R As Global_ComuniItaliani = Nothing : R.SetDefault()
        Dim NomeFile As String = System.IO.Path.Combine(APPLICATION_PATH, "COMUNI.CSV")
        If Trim(Testo) = "" Or Not System.IO.File.Exists(NomeFile) Then Return R
        For Each Riga As String In System.IO.File.ReadAllLines(NomeFile)
            Dim C() As String = Riga.Split(";"c)
            If C.Length < 3 Then Continue For
            If (Modo = 2 And UCase(Trim(C(0))) = UCase(Trim(Testo))) Or (Modo = 6 And Trim(C(1)) = Trim(Testo)) Then
                R.NomeComune = Trim(C(0)) : R.CodCAP = Trim(C(1)) : R.Provincia = Trim(C(2))
                Exit For
            End If
        Next
        Return R
    End Function

    Public Structure Global_DatiAnag
        Dim RagSoc As String
        Dim RagSoc2 As String
        Dim Indi As String
        Dim Indi2 As String
        Dim CAP As Long
        Dim Zip As String
        Dim Com As String
        Dim Prov As String
        Dim Naz As String
        Dim Telefono As String
        Dim Fax As String
        Dim Cell As String
        Dim EMail As String
        Dim Web As String
        Public Sub SetDefault()
            RagSoc = "" : RagSoc2 = "" : Indi = "" : Indi2 = "" : CAP = 0 : Zip = "" : Com = "" : Prov = "" : Naz = ""
            Telefono = "" : Fax = "" : Cell = "" : EMail = "" : Web = ""
        End Sub

        ''' <summary>The address for an envelope, five lines: names, street lines, "CAP Town (Prov)".</summary>
        Public Function IndirizzoPerBuste() As String
            Dim CapTxt As String = Conv(Zip, VariantType.String, "")
            If CapTxt = "" And Conv(CAP, VariantType.Long, "") > 0 Then CapTxt = CAP.ToString("00000")
            Dim Citta As String = Trim(CapTxt & " " & Conv(Com, VariantType.String, ""))
            If Conv(Prov, VariantType.String, "") <> "" Then Citta &= " (" & Prov & ")"
            Return Conv(RagSoc, VariantType.String, "") & vbCrLf & Conv(RagSoc2, VariantType.String, "") & vbCrLf &
                   Conv(Indi, VariantType.String, "") & vbCrLf & Conv(Indi2, VariantType.String, "") & vbCrLf & Citta
        End Function
    End Structure

    ''' <summary>
    ''' What the program passes to an add-in module.
    ''' </summary>
    Public Class Global_AddInModule_Marshall
    End Class

    ''' <summary>
    ''' An add-in module: the program asks it for its menu and starts its forms by name.
    ''' </summary>
    Public Interface iBF_AddInModule
        Function GetMenu_Wpf(ByVal Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command()
        Sub SetMenu(ByVal Menu As System.Windows.Forms.MenuItem, ByVal Treeview1 As System.Windows.Forms.TreeView, ByVal Mashall As Global_AddInModule_Marshall)
        Function SetSearch(ByVal FormName As String, ByVal ExternalWhere As String, ByVal Mashall As Global_AddInModule_Marshall) As String
        Function StartForm(ByVal FormName As String, ByVal Parameters As String, ByVal Mashall As Global_AddInModule_Marshall) As String
        Function DoSomething(ByVal ActionName As String, ByVal ActionObject As Object, ByVal Mashall As Global_AddInModule_Marshall) As String
    End Interface

    ''' <summary>
    ''' Appends a menu entry; entry 0 stays empty, the list starts at 1. Espandi (the caller's group
    ''' shown open) is not kept: the menu tree opens its nodes by Wpf_TreeView_AddNode's ExpandNode;
    ''' entries are made NotAllowed by VerPermit_DRATAVIO_Command.
    ''' </summary>
    Public Sub Add_DRATAVIO_Command(ByRef Commands() As Global_AddInModule_Command, ByVal Description As String, ByVal Command As String, ByVal Level As Integer, Optional ByVal Espandi As Boolean = False)
        Dim N As Integer = 1
        If Not Commands Is Nothing Then N = UBound(Commands) + 1
        ReDim Preserve Commands(N)
        Commands(N).Description = Description
        Commands(N).Command = Command
        Commands(N).Level = Level
    End Sub

    ''' <summary>
    ''' Marks NotAllowed the entries whose form the user may not enter.
    ''' </summary>
    Public Sub VerPermit_DRATAVIO_Command(ByRef Commands() As Global_AddInModule_Command)
        If Commands Is Nothing Then Exit Sub
        For i As Integer = 1 To UBound(Commands)
            If Conv(Commands(i).Command, VariantType.String, "") <> "" AndAlso Not Form.IsFormPermit(Commands(i).Command) Then Commands(i).NotAllowed = True
        Next
    End Sub

    ''' <summary>
    ''' What DBReader (a query) and XMLXPathReader (an XML file) have in common.
    ''' </summary>
    Public Interface iBF_DataReader
        Sub Open(Optional ByVal FileName As String = "", Optional ByVal NOT_USED As Object = Nothing, Optional ByVal QueryString As String = "", Optional ByVal QueryString_Contain_Child As Boolean = False, Optional ByVal NOT_USED2 As StoredProcedureParameters() = Nothing)
        Function Read() As Boolean
        Function FieldValue(ByVal FieldName As Object) As Object
        Function GetFieldValue(ByVal FieldName As Object) As Object
        Sub Close()
    End Interface

    ''' <summary>
    ''' Shows a progress text in a label (Content) or a text box / text block (Text); nothing when
    ''' there is no label.
    ''' </summary>
    ' The WPF type stands apart, so that LabelEstr_SetText runs where WPF is missing.
    Private Function LabelEstr_IsContentControl(ByVal Label As Object) As Boolean
        Return TypeOf Label Is System.Windows.Controls.ContentControl
    End Function

    Public Sub LabelEstr_SetText(ByVal Label As Object, Optional ByVal Text As String = "", Optional ByVal NOT_USED As Boolean = False)
        If Label Is Nothing Then Exit Sub
        If LabelEstr_IsContentControl(Label) Then
            Label.Content = Text
        Else
            Label.Text = Text
        End If
    End Sub

    ''' <summary>
    ''' Moves a progress bar (WPF or WinForms) to Value, shown or hidden; nothing when there is no bar.
    ''' </summary>
    Public Sub ProgressBar_SetValue(ByVal ProgressBar As Object, ByVal Value As Double, Optional ByVal Visibile As Boolean = True)
        If ProgressBar Is Nothing Then Exit Sub
        Value = Math.Max(ProgressBar.Minimum, Math.Min(ProgressBar.Maximum, Value))
        If TypeOf ProgressBar Is System.Windows.Forms.Control Then
            ProgressBar.Value = CInt(Value)
            ProgressBar.Visible = Visibile
        Else
            ProgressBar_SetValue_Wpf(ProgressBar, Value, Visibile)
        End If
    End Sub

    ' Kept apart so that the WPF types are loaded only when a WPF bar is passed.
    Private Sub ProgressBar_SetValue_Wpf(ByVal ProgressBar As Object, ByVal Value As Double, ByVal Visibile As Boolean)
        ProgressBar.Value = Value
        ProgressBar.Visibility = If(Visibile, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed)
    End Sub

    ''' <summary>
    ''' The control drawn as a PNG image, scaled down so its longer side is at most MaxDimension
    ''' pixels (0 keeps its size).
    ''' </summary>
    Public Function ConvControlToByteArray(ByVal Control As System.Windows.FrameworkElement, Optional ByVal MaxDimension As Long = 0) As Byte()
        Dim Lato As Double = Math.Max(Math.Max(Control.ActualWidth, Control.ActualHeight), 1)
        Dim Scala As Double = 1
        If MaxDimension > 0 AndAlso Lato > MaxDimension Then Scala = MaxDimension / Lato
        Dim RTB As New System.Windows.Media.Imaging.RenderTargetBitmap(CInt(Math.Max(1, Control.ActualWidth * Scala)), CInt(Math.Max(1, Control.ActualHeight * Scala)), 96 * Scala, 96 * Scala, System.Windows.Media.PixelFormats.Pbgra32)
        RTB.Render(Control)
        Dim Enc As New System.Windows.Media.Imaging.PngBitmapEncoder
        Enc.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(RTB))
        Using MS As New System.IO.MemoryStream
            Enc.Save(MS)
            Return MS.ToArray
        End Using
    End Function

End Module
