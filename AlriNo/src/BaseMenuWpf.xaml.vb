' Runs the application's main menu window: the constructor drives the whole startup, including TLS
' setup, a check for the required libraries, global settings, a splash screen, the news download,
' company and user loading, a database structure check and the licence display. The functional
' menu is a tree of add-in groups. Each group is loaded by reflection from a DLL (or from the
' executable for the base module), and commands are "Module.Form" tags that EseguiComando turns
' into a form start. Recently used commands are kept in six HKCU registry slots, and five of them
' are shown as shortcut buttons. Most state lives in shared globals from ClsB_Base, LormeTo and
' GarroNor, and the order of calls matters: download before display, company before user,
' permissions before the tree. On closing, the minutes of use are added to a saved counter and,
' when due, the Access database is zipped into a backup folder.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Imaging
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.IO
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor

Partial Public Class BaseMenuWpf

    ''' <summary>
    ''' Created together with the window; CreaNotifyIcon fills its menu and makes it visible, and
    ''' the Closing handler disposes it so the tray icon does not outlive the window.
    ''' </summary>
    Dim NotifyIcon1 As System.Windows.Forms.NotifyIcon = New System.Windows.Forms.NotifyIcon
    Private bRIAVVIARE As Boolean = False
    ''' <summary>
    ''' Makes CaricaImpostazioni run the licence acceptance and company-data checks only on its
    ''' first pass in this process; later passes, such as a reload after a user change, go straight
    ''' to the identification code check.
    ''' </summary>
    Private bPRIMOGIRO As Boolean = True

    'Calcolo Tempo Accesso
    Private W_TimeAccess As Date = Now

    ''' <summary>
    ''' SetAzienda sets this to True while it runs and back to False at its end, so an activation
    ''' during loading skips the to-do refresh.
    ''' </summary>
    Dim BaseMenuWpf_Activated_DisabledHelp As Boolean = False

    ''' <summary>
    ''' Remote address of the news page, built by DownLoad_LASTINFO from VENDOR_SITE; ShowNews and
    ''' ShowNews_Esegui open it externally.
    ''' </summary>
    Dim W_URL_LASTINFO As String = ""
    ''' <summary>
    ''' Local path of the downloaded news page, set by DownLoad_LASTINFO even when offline, so
    ''' VisualizzaNovita can still show a copy saved in an earlier session.
    ''' </summary>
    Dim W_LOCAL_LASTINFO As String = ""
    ''' <summary>
    ''' True only when this session downloaded a changed copy of the news page; it decides whether
    ''' the "Novità" label is shown.
    ''' </summary>
    Dim W_LOCAL_LASTINFO_NEW As Boolean = False

    ''' <summary>
    ''' Lets CaricaImpostazioni force the login dialog only once for a user whose name matches the
    ''' Windows account. It is cleared before IdentifyUser runs, so re-entering through CaricaUtente
    ''' does not prompt again.
    ''' </summary>
    Private PRIMOGIRO_UTENTE As Boolean = True

    ''' <summary>
    ''' Registers a bubbling routed event named "Tap" with this window as owner; nothing in this
    ''' class raises it.
    ''' </summary>
    Public Shared ReadOnly TapEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Tap", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(BaseMenuWpf))

    ''' <summary>
    ''' Startup runs entirely inside the constructor, so the window appears only after company,
    ''' user, database and licence have been handled, or after one of those steps has ended the
    ''' process.
    ''' </summary>
    Public Sub New()

        Try
            ' A failure here does not stop startup: the user is warned that cloud databases or
            ' email may be refused, a help page is opened, and loading continues.
            SetSecurityProtocol("TLS 1.2")
        Catch ex As Exception
            Dim WMsg As String
            WMsg = "Non è possibile utilizzare il protocollo Tls1.2, aggiornare Framework .Net" & vbCrLf
            WMsg = WMsg & "L'accesso a database in cloud o l'invio di email potrebbe essere inibito in base al provider utilizzato"
            Messaggio(WMsg)
            ExecuteWinCmd("https://blog.vendor.example/2022/07/01/nuovo-alrino-pro-6-1d-e-protocollo-tls-1-2/")
        End Try

        ' The library check only warns and never stops the sequence; New_SetMe then does the real
        ' initialisation.
        New_VerificaCartellaDiStart()
        New_SetMe()

    End Sub

    ''' <summary>
    ''' Checks the three libraries in the startup folder and, if any is missing, shows one combined
    ''' message. When the folder name ends exactly with "Desktop", the message also advises using a
    ''' shortcut instead of a copied executable.
    ''' </summary>
    Public Sub New_VerificaCartellaDiStart()
        'Verifica che esistano le librerie necessarie
        Dim WW_StartupPath As String = System.Windows.Forms.Application.StartupPath
        ' Starts as True and is cleared by any missing file, so one message covers all three
        ' checks.
        Dim WVerificaLibrerie As Boolean = True
        If New_VerifyIfDllExist(WW_StartupPath & "\ClsB_Base.dll") = False Then WVerificaLibrerie = False
        If New_VerifyIfDllExist(WW_StartupPath & "\LormeTo.dll") = False Then WVerificaLibrerie = False
        If New_VerifyIfDllExist(WW_StartupPath & "\GarroNor.dll") = False Then WVerificaLibrerie = False
        If WVerificaLibrerie = False Then
            Dim WMsg As String = "Librerie non trovate nella cartella " & WW_StartupPath & vbCrLf & vbCrLf
            WMsg = WMsg & "Per funzionare correttamente tutte le librerie necessarie devono essere presenti nella cartella " & WW_StartupPath & vbCrLf & vbCrLf
            WMsg = WMsg & "Se l'applicazione è stata copiata a mano deve essere riposizionata nella cartella di origine" & vbCrLf & vbCrLf
            ' Right(path, 7) compares the last seven characters, so a path such as "...\Desktop"
            ' matches while "...\Desktop\App" does not.
            If Right(WW_StartupPath, 7) = "Desktop" Then
                WMsg = WMsg & "Se si vuole eseguire l'applicazione dal desktop è possibile creare un collegamento ma 'alrino.exe' deve essere lasciato nella cartella di origine" & vbCrLf & vbCrLf
            End If
            MsgBox(WMsg)
        End If

    End Sub

    ''' <summary>
    ''' Returns FileInfo.Exists, which is False both for a missing path and for a folder with that
    ''' name.
    ''' </summary>
    Public Function New_VerifyIfDllExist(ByVal FileName As String) As Boolean

        Dim FileInfo As New System.IO.FileInfo(FileName)
        If (FileInfo.Exists) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Runs the loading sequence. Step_EseguiStep records the last stage entered, so the error text
    ''' names where an exception stopped it. After a failure the remaining stages are skipped, but
    ''' the splash screen still closes, APPLICATION_LOADING is reset and the tooltips are still set.
    ''' </summary>
    Public Sub New_SetMe()

        APPLICATION_PATH = System.Windows.Forms.Application.StartupPath
        APPLICATION_NAME = System.Windows.Forms.Application.ProductName
        APPLICATION_VERSION = System.Windows.Forms.Application.ProductVersion
        APPLICATION_VERSION_INT_REVISION = ""

        ' GBL_VDB is the lowest database structure version VerificaStatoDB accepts. The table and
        ' field pair names a column that VerificaStatoDB probes to confirm that the structure has
        ' been updated.
        GBL_VDB = 507
        GBL_VDB_ULTIMOCAMPODATABASE_TABLENAME = "OR_DETTAGLIO"
        GBL_VDB_ULTIMOCAMPODATABASE_FIELDNAME = "DO_SSCC"

        'Per iniziare
        GBL_IsWpfApp = True
        ' The edition defaults to "Pro" and becomes "Start" when the optional functions contain
        ' START; CaricaImpostazioni repeats this test after the licence data is reloaded.
        APPLICATION_NAME_VERSION = "Pro"

        Dim br As Boolean = Init_VerifyIfIsStartVersion()
        If br = True Then APPLICATION_NAME_VERSION = "Start"

        ' "___" is the company name the code treats as "no company data entered yet" (compare
        ' CaricaImpostazioni). Only in that state does a TRANSLATE.TXT file in the application
        ' folder switch on APPLICATION_TRANSLATE.
        If COMPANY_NAME = "___" Then
            Dim fta As String = APPLICATION_PATH & "\TRANSLATE.TXT"
            Dim gx As Boolean = IOExist(fta)
            If gx = True Then APPLICATION_TRANSLATE = True
        End If

        ' Stays True for the whole sequence and is set back to False after the splash screen
        ' closes, including after a failed stage.
        APPLICATION_LOADING = True
        AlriNoTP.SetTerzeParti()

        'SplashScreen
        Dim fInfo As Info = New Info
        fInfo.IsSplashScreen = True
        fInfo.Show()
        ' Without this call the splash window would stay blank until the constructor returns.
        ClsB_Base.Form.DoEvents()

        Dim Step_EseguiStep As Integer = 0

        Try
            Step_EseguiStep = 0

            ' Runs before InitializeComponent and before any control exists; it only sets the
            ' fields that VisualizzaNovita reads at step 9.
            DownLoad_LASTINFO()

            Step_EseguiStep = 1
            InitializeComponent()

            Step_EseguiStep = 2
            ' Registers this window with GlobalF35 right after the XAML is built and before any
            ' later stage opens its own dialogs.
            GlobalF35.SetWindow(Me)
            GlobalF35.WPF_MENU_WINDOW = Me
            Step_EseguiStep = 3
            ' The config file path is remembered per installation folder, under a value named
            ' "ConfigFile_" plus APPLICATION_PATH, and is used only if that file still exists.
            ' IdentifyEnterprise writes this value and CaricaImpostazioni deletes it when the
            ' database cannot be opened.
            Dim StrTmp As String = Conv(ClsB_Base.Global.Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & ClsB_Base.Global.APPLICATION_NAME, "ConfigFile_" & APPLICATION_PATH), VariantType.String, "")
            If ClsB_Base.IO.IOExist(StrTmp) = True Then APPLICATION_CONFIG = StrTmp
            ' SetAzienda catches and reports its own exceptions, so a failure inside it does not
            ' reach this Try and the sequence goes on to step 4.
            SetAzienda()

            Step_EseguiStep = 4
            ' SetWindowsControls builds the menu bar; it runs after SetAzienda because
            ' CreaBarraMenu reads GBLUSER_ADMIN, which the user load sets.
            SetWindowsControls()
            Step_EseguiStep = 5
            ' InitializeApplication has an empty body; it only marks step 5.
            InitializeApplication()

            'Proprietà finestra
            Step_EseguiStep = 6
            ' The window state comes from a global option, so Maximized or Normal overrides
            ' whatever the XAML declares.
            If ClsB_Base.Global.GBL_WPF_MAXIMIZED_WINDOWS = True Then
                WindowState = System.Windows.WindowState.Maximized
            Else
                WindowState = System.Windows.WindowState.Normal
            End If

            LabelImpostazioni.Text = ClsB_Base.Global.Traduci("Impostazioni")
            LabelProfilo.Text = ClsB_Base.Global.Traduci("Profilo")
            LabelNome.FontWeight = FontWeights.Bold
            LabelUser.FontWeight = FontWeights.Bold
            LabelAzienda.FontWeight = FontWeights.Bold
            ' The hover shadow handlers from GlobalF35 are attached to the five header labels only
            ' when shadows are enabled globally.
            If GBL_WPF_SHADOW_ENABLED = True Then
                AddHandler LabelNome.MouseEnter, AddressOf GlobalF35.Wpf_Handler_MouseEnterControl
                AddHandler LabelNome.MouseLeave, AddressOf GlobalF35.Wpf_Handler_MouseLeaveControl
                AddHandler LabelUser.MouseEnter, AddressOf GlobalF35.Wpf_Handler_MouseEnterControl
                AddHandler LabelUser.MouseLeave, AddressOf GlobalF35.Wpf_Handler_MouseLeaveControl
                AddHandler LabelAzienda.MouseEnter, AddressOf GlobalF35.Wpf_Handler_MouseEnterControl
                AddHandler LabelAzienda.MouseLeave, AddressOf GlobalF35.Wpf_Handler_MouseLeaveControl
                AddHandler LabelImpostazioni.MouseEnter, AddressOf GlobalF35.Wpf_Handler_MouseEnterControl
                AddHandler LabelImpostazioni.MouseLeave, AddressOf GlobalF35.Wpf_Handler_MouseLeaveControl
                AddHandler LabelProfilo.MouseEnter, AddressOf GlobalF35.Wpf_Handler_MouseEnterControl
                AddHandler LabelProfilo.MouseLeave, AddressOf GlobalF35.Wpf_Handler_MouseLeaveControl
            End If

            Step_EseguiStep = 7
            ' With the clone option, all five header labels take the title style. LabelNome's
            ' triggers are cleared first, so its XAML triggers no longer change its look alongside
            ' the new style.
            If VENDOR_GEANETCLONE = True Then
                MainBorder.Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.BorderBackground))
                Dim StT1 As Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.TextBlock_Titolo))
                LabelNome.Triggers.Clear()
                LabelNome.Style = StT1
                LabelUser.Style = StT1
                LabelAzienda.Style = StT1
                LabelImpostazioni.Style = StT1
                LabelProfilo.Style = StT1
            End If

            Step_EseguiStep = 8
            ' Fills the five shortcut buttons from the registry; VisualizzaNovita then shows the
            ' news page prepared at step 0.
            CatturaDalRegistry()
            Step_EseguiStep = 9
            ' This is the last stage inside the Try; an exception here leaves the news area
            ' hidden, because VisualizzaNovita hides it first.
            VisualizzaNovita()

            'Controllo lingua
            If Mid(GBLPERS_CULTURE, 1, 2) <> "it" Then
                ' Only the first two letters of the culture name are checked, so "it-CH" passes
                ' while "en-US" triggers the warning.
                Messaggio(Traduci("Attenzione !!") & vbCrLf & Traduci("Le opzioni internazionali non sono settate su italiane") & " (" & GBLPERS_CULTURE & ")")
            End If

        Catch ex As Exception
            ' The same text, with step number, message and stack trace, goes both to the user and
            ' to the Errore log. For example, "Step 3" means the failure happened while reading
            ' the config path or inside SetAzienda.
            Dim StrEsito As String
            StrEsito = "BaseMenuWpf.New : Errore durante il caricamento - Step " & Step_EseguiStep & vbCrLf
            StrEsito = StrEsito & ex.Message & vbCrLf
            StrEsito = StrEsito & ex.StackTrace()
            Messaggio(StrEsito)
            Dim EL As New Errore
            EL.UnExpectedError(ErrInt.Generic, StrEsito)
        End Try

        ' Always reached, because the Try above catches everything; without this call the splash
        ' screen would stay open on top of the menu.
        fInfo.Close()

        APPLICATION_LOADING = False

        ' Tooltips and captions are set after the Try, so they appear even when a loading stage
        ' failed.
        ShowTODO.ToolTip = ClsB_Base.Global.Traduci("Attività Pianificate")
        BtnGNW.ToolTip = "AlriNo Web"
        BtnAssTelef.ToolTip = ClsB_Base.Global.Traduci("Richiedi Assistenza Telefonica")
        BtnAssEMail.ToolTip = ClsB_Base.Global.Traduci("Richiedi Assistenza")
        BtnForum.ToolTip = ClsB_Base.Global.Traduci("Forum")
        BtnVideoCorsi.ToolTip = ClsB_Base.Global.Traduci("Tutorial")
        BtnNews.ToolTip = ClsB_Base.Global.Traduci("Documentazione")
        BtnHelp.ToolTip = ClsB_Base.Global.Traduci("Guida")
        BtnInfo.ToolTip = ClsB_Base.Global.Traduci("Informazioni")

        ImageLicDisable.ToolTip = ClsB_Base.Global.Traduci("Assistenza non attiva / Ticket non disponibili")

        BtnBrowserHome.ToolTip = ClsB_Base.Global.Traduci("Info e Offerte AlriNo")
        BtnBrowserSearch.ToolTip = ClsB_Base.Global.Traduci("Cerca su Guida in linea di AlriNo")
        LabelNovita.Text = ClsB_Base.Global.Traduci("Novità")
        LabelCercaSuHelpAlriNo.Text = ClsB_Base.Global.Traduci("Cerca su Guida in Linea")

        ' The premium licence is checked against the web services once the window is fully built.
        GeaPRM.VerifyPREMIUMLicToWebServices(True)

    End Sub

    ''' <summary>
    ''' Each time the window is activated, the to-do button's opacity is refreshed, so a task list
    ''' written from another window shows up when the user returns here.
    ''' </summary>
    Private Sub BaseMenuWpf_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated

        If BaseMenuWpf_Activated_DisabledHelp = True Then Exit Sub
        VerificaSeEsisteToDoList()

    End Sub

    ''' <summary>
    ''' Shows a welcome note for a new company. SetAzienda calls it when IsNewUserAlriNo is true and
    ''' fewer than three master records exist.
    ''' </summary>
    Public Sub AiutoNuovoUtente()

        'Messaggio di assistenza nuovo utente
        Dim Messaggio As String = ""
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbTab & Traduci("Per iniziare devi inserire clienti e fornitori accedendo alla funzione 'Anagrafiche'") & vbCrLf
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbTab & Traduci("In seguito potrai inserire prodotti e componenti con la funzione 'Articoli'") & vbCrLf
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbTab & Traduci("Quindi creare i documenti attivi dal modulo 'Vendite' e utilizzare tutte le altre funzioni") & vbCrLf
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbTab & Traduci("Accedendo alle varie funzioni potrai sempre disporre di un help contestuale facendo click sull'icona arancione (?)") & vbCrLf
        Messaggio = Messaggio & vbTab & Traduci("ma puoi anche accedere alla documentazione e ai tutorial presenti al link") & vbCrLf
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbTab & vbTab & vbTab & "http://www.software.example/Download.htm#DOCUMENTAZIONE" & vbCrLf
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbTab & Traduci("Come nuovo utente puoi usufruire di un corso gratuito da remoto con un tecnico che ti fornirà utili suggerimenti") & vbCrLf
        Messaggio = Messaggio & vbTab & Traduci("Se sei interessato puoi prenotarti scrivendo a") & " " & ClsB_Base.Global.VENDOR_EMAIL
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbCrLf
        Messaggio = Messaggio & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & ClsB_Base.Global.Traduci("BUON LAVORO") & vbCrLf
        Messaggio = Messaggio & vbCrLf

        ' ItmNum starts at 1 and is set to 5 when the registry group is found.
        Dim ItmNum As Integer = 1
        Dim IT As TreeViewItem
        Dim IT2 As TreeViewItem
        Try
            For Each IT In TreeView1.Items
                For Each IT2 In IT.Items
                    Debug.Print(UCase(IT2.Tag))
                    ' Expands the group that holds the command whose tag contains "ALRINO.ANAG11".
                    ' Exit For leaves only the inner loop, so the outer loop still visits the
                    ' remaining groups. Any exception, such as a child that is not a TreeViewItem,
                    ' is swallowed.
                    If InStr(UCase(IT2.Tag), "ALRINO.ANAG11") > 0 Then
                        IT.IsExpanded = True
                        ItmNum = 5
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            Dim StrApp As String = "??"
        End Try

        ' Shown as a 750 by 400 note; the tree expansion above is done first, so the group is
        ' already open when the note appears.
        ClsB_Base.Global.Messaggio_PostIt(Messaggio, "Benvenuto ..", 750, 400, 0, 0, System.Windows.Media.Brushes.WhiteSmoke)

    End Sub

    ''' <summary>
    ''' Refreshes the local copy of the news page. The paths are assigned before the connectivity
    ''' check, so an offline start still points VisualizzaNovita at a copy downloaded earlier.
    ''' </summary>
    Public Sub DownLoad_LASTINFO()

        ' The remote page and the local copy share the file name, one under VENDOR_SITE and one
        ' under the application path.
        W_URL_LASTINFO = VENDOR_SITE & "/LASTINFO.HTM"
        W_LOCAL_LASTINFO = GetAPPLICATION_PATH() & "\LASTINFO.HTM"

        ' Offline: W_LOCAL_LASTINFO_NEW stays False, so an old copy can be shown but the "Novità"
        ' label stays hidden.
        If IsWebAvailable() = False Then Exit Sub

        '------------------------------------------
        ' Recupera lastinfo
        '------------------------------------------

        Dim ILocal As Long = IOFileProperty_Length(W_LOCAL_LASTINFO)
        Dim IWeb As Long = WebDownloadFile_GetDownloadSize(W_URL_LASTINFO)
        ' A change is detected by size alone. A remote size of 10240 against a local 10240
        ' downloads nothing, even if the content differs, and a remote size of 0 never triggers a
        ' download.
        If IWeb <> 0 And IWeb <> ILocal Then
            'Se la dimensione non è identica il file è modificato
            WebDownloadFile(W_URL_LASTINFO, W_LOCAL_LASTINFO)
            W_LOCAL_LASTINFO_NEW = True
        End If

    End Sub

    ''' <summary>
    ''' Hides the label, the home button and the browser, then shows the browser and the button only
    ''' when the local copy exists; the label appears only if the copy was downloaded in this
    ''' session. Any exception leaves all three hidden.
    ''' </summary>
    Public Sub VisualizzaNovita()

        Try
            LabelNovita.Visibility = Visibility.Hidden
            BtnBrowserHome.Visibility = Visibility.Hidden
            Browser1.Visibility = Visibility.Hidden

            ' Navigating to a local file path shows a copy saved earlier even when the web is
            ' unreachable.
            If IOExist(W_LOCAL_LASTINFO) = True Then
                Browser1.Navigate(W_LOCAL_LASTINFO)
                BtnBrowserHome.Visibility = Visibility.Visible
                Browser1.Visibility = Visibility.Visible
                If W_LOCAL_LASTINFO_NEW = True Then LabelNovita.Visibility = Visibility.Visible
            End If
        Catch ex As Exception
            Dim Prova As String = ""
        End Try

    End Sub

    ''' <summary>
    ''' Brings the embedded browser back to the local news copy after the user has followed links
    ''' away from it.
    ''' </summary>
    Private Sub BrowserHome(sender As Object, e As RoutedEventArgs)
        Browser1.Navigate(W_LOCAL_LASTINFO)
    End Sub

    ''' <summary>
    ''' Opens the remote page through ExecuteWinCmd, outside the embedded browser; the "Novità" menu
    ''' item uses this method.
    ''' </summary>
    Private Sub ShowNews_Esegui()
        ExecuteWinCmd(W_URL_LASTINFO)
    End Sub

    ''' <summary>
    ''' Adjusts the layout for narrow screens and hides licence labels and the menu for restricted
    ''' modes, then checks for polls once the window has loaded.
    ''' </summary>
    Private Sub BaseMenuWpf_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        Try
            ' When the first column is wider than the screen minus 40, the window takes the full
            ' screen width and the tree gets the screen width minus 80. For example, with an 800
            ' screen and a 780 column (780 > 760), the width becomes 800 and the tree 720.
            If ColDef1.Width.Value > (APPLICATION_SCREEN_WIDTH - 40) Then
                Width = APPLICATION_SCREEN_WIDTH
                TreeView1.Margin = New Thickness(0, 0, 0, 0)
                TreeView1.Width = APPLICATION_SCREEN_WIDTH - 80
            End If

            ' The PDA and external-user modes hide the same three elements; CreaTreeview also
            ' gives these modes a single module group.
            If APPLICATION_ISPDA = True Then
                LabelLicenza.Visibility = Visibility.Hidden
                LabelLicenza2.Visibility = Visibility.Hidden
                MenuPrinc.Visibility = Visibility.Hidden
            End If
            If APPLICATION_ISEXTERNALUSER = True Then
                LabelLicenza.Visibility = Visibility.Hidden
                LabelLicenza2.Visibility = Visibility.Hidden
                MenuPrinc.Visibility = Visibility.Hidden
            End If

        Catch ex As Exception
            Dim StrEsito As String
            StrEsito = "BaseMenuWpf.Loaded : Errore durante il caricamento" & vbCrLf
            StrEsito = StrEsito & ex.Message & vbCrLf
            StrEsito = StrEsito & ex.StackTrace()
            Messaggio(StrEsito)
            Dim EL As New Errore
            EL.UnExpectedError(ErrInt.Generic, StrEsito)
        End Try

        ' Runs after the layout try block, so a layout error does not prevent the poll check.
        DownLoad_SONDAGGIO()

    End Sub

    ''' <summary>
    ''' Offers at most one poll per start. The counter tested here is in minutes, because
    ''' Closing_SaveUsedTime adds whole minutes to it.
    ''' </summary>
    Public Sub DownLoad_SONDAGGIO()

        Try

            ' No connectivity or fewer than 10 recorded minutes of use means no poll at all.
            If IsWebAvailable() = False Then Exit Sub
            ' For example, an install used for 9 minutes in total skips both poll sources until a
            ' later session pushes the counter to 10 or more.
            If APPLICATION_COUNTER_USEDTIME < 10 Then Exit Sub

            '------------------------------------------
            ' Recupera sondaggi
            '------------------------------------------

            Dim WUrl As String = ""
            Dim WFileLocal As String = ""
            Dim ILocal As Long
            Dim IWeb As Long

            WUrl = VENDOR_SITE & "/LASTPOLL.TXT"
            WFileLocal = GetAPPLICATION_PATH() & "\LASTPOLL.TXT"
            ILocal = IOFileProperty_Length(WFileLocal)
            IWeb = WebDownloadFile_GetDownloadSize(WUrl)
            If IWeb <> 0 And IWeb <> ILocal Then
                'Se la dimensione non è identica il file è modificato
                WebDownloadFile(WUrl, WFileLocal)

                Dim ArrRecord As ArrayList = IOReadTextFile_ArrayList(WFileLocal, False)
                ' The four lines are read by index, so the file is expected to hold at least four
                ' lines.
                Dim LastPoll As String = Conv(ArrRecord(0), VariantType.String, "")
                Dim WtxtTit As String = Conv(ArrRecord(1), VariantType.String, "")
                Dim WSoGG As Integer = Conv(ArrRecord(2), VariantType.Integer, "")
                Dim WSaGG As Integer = Conv(ArrRecord(3), VariantType.Integer, "")

                ' A last minute of 0 means no upper limit. For example, lines "30" and "0" apply
                ' from 30 minutes of use onward.
                If WSaGG = 0 Then WSaGG = 99999999

                If LastPoll <> "" AndAlso IsWebLink(LastPoll) Then
                    ' Both bounds are inclusive: with bounds 30 and 120, counters 30 and 120 both
                    ' qualify.
                    If APPLICATION_COUNTER_USEDTIME >= WSoGG And APPLICATION_COUNTER_USEDTIME <= WSaGG Then
                        Dim AA As String = WtxtTit
                        ' The title "SONDAGGIO" is replaced by the standard invitation text. Any
                        ' other title is shown as it is, and an empty title shows no message but
                        ' still opens the link.
                        If AA = "SONDAGGIO" Then
                            AA = ""
                            AA = AA & Traduci("Ti chiediamo di partecipare ad un breve sondaggio per migliorare il nostro servizio") & vbCrLf
                            AA = AA & Traduci("La tua identità rimarrà segreta ma se non vuoi partecipare chiudi pure la pagina web che sarà aperta ora") & vbCrLf & vbCrLf
                        End If

                        If AA <> "" Then Messaggio(AA)

                        ExecuteWinCmd(LastPoll)
                    End If
                End If

                ' Whenever a changed LASTPOLL.TXT was downloaded, the method ends here, so the
                ' POLLS.TXT list is not checked in the same start.
                Exit Sub
            End If

            ' The poll list is offered only to installs without a valid identification code.
            If GeaPRM.IsValid_CodiceIdentificazione = False Then

                '------------------------------------------
                ' Recupera lista poll (Sondaggio)
                '------------------------------------------

                WUrl = VENDOR_SITE & "/POLLS.TXT"
                WFileLocal = GetAPPLICATION_PATH() & "\POLLS.TXT"
                ILocal = IOFileProperty_Length(WFileLocal)
                IWeb = WebDownloadFile_GetDownloadSize(WUrl)
                ' Same size-based change check as above, but here the list is read even when
                ' nothing was downloaded, so a local copy from an earlier start is used.
                If IWeb <> 0 And IWeb <> ILocal Then
                    WebDownloadFile(WUrl, WFileLocal)
                End If

                ' Each line is "first;last;link", split on ";" into three columns; as above, a
                ' last minute of 0 means no limit.
                Dim ArrRig As ArrayList = IOReadTextFile_ArrayList(WFileLocal, False)
                For Each Rig As String In ArrRig
                    Dim SoGG As Integer = Conv(CampoMemoRigaColonna(Rig, 1, 1, ";"), VariantType.Integer, "")
                    Dim SaGG As Integer = Conv(CampoMemoRigaColonna(Rig, 1, 2, ";"), VariantType.Integer, "")
                    Dim Link As String = Conv(CampoMemoRigaColonna(Rig, 1, 3, ";"), VariantType.String, "")
                    If SaGG = 0 Then SaGG = 99999999
                    ' A line qualifies only when its link is an absolute http or https address and
                    ' the usage counter lies within its bounds.
                    If IsWebLink(Link) AndAlso (APPLICATION_COUNTER_USEDTIME >= SoGG And APPLICATION_COUNTER_USEDTIME <= SaGG) Then
                        Dim WCN As String = "WndSondaggio_" & Link
                        ' The registry value name contains the whole link, so each poll is
                        ' remembered separately, and a poll answered once is never offered again.
                        If Conv(Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, WCN, False), VariantType.Boolean, "") = False Then
                            Dim AA As String = ""
                            AA = AA & Traduci("Ti chiediamo di partecipare ad un breve sondaggio per migliorare il nostro servizio") & vbCrLf
                            AA = AA & Traduci("La tua identità rimarrà segreta ma se non vuoi partecipare chiudi pure la pagina web che sarà aperta ora") & vbCrLf & vbCrLf
                            AA = AA & Traduci("Si vuole procedere ?") & vbCrLf & vbCrLf
                            ' No is the default button. The registry flag is written only after
                            ' Yes, so a poll declined with No comes back on a later start.
                            If GlobalF35.Wpf_MessageBox(AA, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                                ExecuteWinCmd(Link)
                                GeaPRM.GNWebService_GetPremiumKey(Me.Name, "**Poll**")
                                Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, WCN, True)
                            End If
                            ' Stops at the first eligible poll whatever the answer, so one start
                            ' asks about one poll at most.
                            Exit For
                        End If
                    End If

                Next

            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Accepts only absolute URIs with the http or https scheme; relative text or another scheme,
    ''' such as file or mailto, returns False, so such poll lines are ignored.
    ''' </summary>
    Private Function IsWebLink(ByVal Link As String) As Boolean
        Dim WUri As Uri = Nothing
        If Uri.TryCreate(Link, UriKind.Absolute, WUri) = False Then Return False
        Return WUri.Scheme = Uri.UriSchemeHttp OrElse WUri.Scheme = Uri.UriSchemeHttps
    End Function

    ''' <summary>
    ''' Applies the theme styles, the window icon and the side image, and builds the menu bar.
    ''' </summary>
    Public Sub SetWindowsControls()
        ' The border style is set both before and after CreaBarraMenu, using the same resource key
        ' each time.
        MainBorder.Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.BorderBackground))

        Try
            ' Icon and image failures are caught separately, so a bad icon file does not prevent
            ' loading the image.
            If IOExist(APPLICATION_ICONA) Then
                Try
                    Me.Icon = GlobalF35.Wpf_SetIcon(APPLICATION_ICONA)
                Catch ex As Exception
                End Try
            End If
            If IOExist(APPLICATION_IMMAGINE) Then
                Try
                    Immagine.Source = GlobalF35.Wpf_SetJpegImage(APPLICATION_IMMAGINE)
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try

        CreaBarraMenu()

        MainBorder.Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.BorderBackground))

        LabelNome.Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.TextBlock_Titolo))
        LabelAzienda.Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.TextBlock_Titolo))
        LabelUser.Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.TextBlock_Titolo))

        ' When GetWindowStyle maps BorderBackground to a key other than the default
        ' "BorderBackground", LabelNome's triggers are cleared so they do not override the
        ' alternative title style.
        If GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.BorderBackground) <> "BorderBackground" Then
            LabelNome.Triggers.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Called as step 5 of New_SetMe; the body is empty.
    ''' </summary>
    Public Sub InitializeApplication()

    End Sub
    ''' <summary>
    ''' Saves the usage time before the backup, so the minutes are stored even if the backup fails
    ''' or takes long; the tray icon is disposed last.
    ''' </summary>
    Private Sub BaseMenuWpf_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'Su finestra Base
        Closing_SaveUsedTime()
        ' It may show a splash screen and zip the database while the window is closing.
        Closing_BackupDatabase()
        Try
            NotifyIcon1.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' End terminates the whole process after logging, so any other windows still open, such as
    ''' add-in forms, close with it.
    ''' </summary>
    Private Sub BaseMenuWpf_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        Dim XLog As New Log("Closed")
        End
    End Sub

    ''' <summary>
    ''' Loads the company: main initialisation, config file, service data, logo check, user and
    ''' to-do state. Step_EseguiStep names the stage reached in the error text.
    ''' </summary>
    Public Sub SetAzienda()

        ' Blocks the Activated handler until the end of this method; the flag is reset even after
        ' an exception, because the Catch does not leave the method.
        BaseMenuWpf_Activated_DisabledHelp = True

        Dim Step_EseguiStep As Integer = 0
        Try

            Step_EseguiStep = 1
            HAVE_INIZIALIZE_Start = False
            HAVE_INIZIALIZE_Finish = False
            ' The current user name is kept aside and, if it was not empty, written back after
            ' MainWpf, so reloading a company keeps the logged user.
            Dim StUserName As String = GBLUSER_NAME

            ALRINO_MAIN.MainWpf()

            ' If the name was empty before the call, whatever MainWpf left in GBLUSER_NAME stays.
            If Conv(StUserName, VariantType.String, "") <> "" Then GBLUSER_NAME = StUserName
            Step_EseguiStep = 2
            ' With no XML in the DATI folder, SaveConfig is called so that a configuration gets
            ' written; otherwise a missing APPLICATION_CONFIG only produces a warning, and loading
            ' continues.
            Dim HA As Boolean = HaAziende()
            If HA = False Then
                Dim NS As String = APPLICATION_PATH & "\DATI\CONFIG.XML"
                SaveConfig()
            Else
                ' Only warns, and loading goes on with whatever configuration is in memory.
                If IOExist(APPLICATION_CONFIG) = False Then
                    GlobalF35.Wpf_MessageBox(APPLICATION_CONFIG & ", " & Traduci("File non trovato"))
                End If
            End If

            Step_EseguiStep = 5
            ' GetCOMPANY_NAME is used here, while ConfigDatiAnag later shows COMPANY_NAME
            ' directly.
            LabelAzienda.Text = GetCOMPANY_NAME()

            ' Reads the service data for the current identification code and stores it locally
            ' before the user and licence are loaded.
            LormeTo.GeaPRM.GNWebService_SERVICE_ReadFileAndSaveToLocal(APPLICATION_CODIDENT)

            ' The logo path from the profile is resolved against the application path before
            ' checking it; an empty path skips the check.
            If ClsB_Base.Global.GetCOMPANY_LOGO <> "" Then
                If ClsB_Base.IO.IOExist(ClsB_Base.IO.IO_GetFileName_AppPath(ClsB_Base.Global.GetCOMPANY_LOGO)) = False Then
                    Messaggio(Traduci("File non trovato") & vbCrLf & ClsB_Base.Global.GetCOMPANY_LOGO & vbCrLf & vbCrLf & Traduci("Il file Logo definito nel Profilo (Dati Anagrafici) non è stato trovato") & vbCrLf & Traduci("Copiare il file o rivedere le impostazioni prima di continuare"))
                End If
            End If

            Step_EseguiStep = 6
            ' Counters are reset before CaricaUtente, which reloads them. The welcome note appears
            ' only for a new user with fewer than three master records, for example 0, 1 or 2.
            LormeTo.Gea.GBL_TOTALI_AzzeraContatori()
            CaricaUtente()
            ' The note is shown only after CaricaUtente has built the tree, because
            ' AiutoNuovoUtente expands a node in it.
            If LormeTo.Gea.IsNewUserAlriNo() = True Then
                If LormeTo.Gea.GBL_TOTALI_NUMANAG < 3 Then
                    AiutoNuovoUtente()
                End If
            End If
            Step_EseguiStep = 7
            VerificaSeEsisteToDoList()
            Step_EseguiStep = 8

        Catch ex As Exception
            Dim StrEsito As String
            StrEsito = "SetAzienda.Setting : Errore durante il caricamento - Step " & Step_EseguiStep & vbCrLf
            StrEsito = StrEsito & ex.Message & vbCrLf
            StrEsito = StrEsito & ex.StackTrace()
            Messaggio(StrEsito)
            Dim EL As New Errore
            EL.UnExpectedError(ErrInt.Generic, StrEsito)
        End Try

        ' Re-enables the Activated handler. VerificaSeEsisteToDoList has already run at step 7, so
        ' the button is current.
        BaseMenuWpf_Activated_DisabledHelp = False

    End Sub

    ''' <summary>
    ''' Only a Nothing result counts as "no companies", so an empty array returned by IOGetFileList
    ''' still gives True.
    ''' </summary>
    Public Function HaAziende() As Boolean
        Dim ArrAz() As String
        ArrAz = IOGetFileList(APPLICATION_PATH & "\DATI", "XML")
        If ArrAz Is Nothing = True Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Loads the current user. CaricaImpostazioni may open the login dialog and, on success, call
    ''' CaricaUtente again from inside it. In that case the inner call completes the whole sequence,
    ''' and this outer call then repeats the DB check and licence display.
    ''' </summary>
    Public Sub CaricaUtente()

        CaricaImpostazioni()
        ' Cleared here, and again by AggiornoDB after a structure import.
        GEA_DB_VERSION = ""
        VerificaStatoDB()
        VisualizzaLicenza()

        Dim XLog As New Log("Starting")
    End Sub

    ''' <summary>
    ''' The button is fully visible when either of the two to-do files exists (NomeFile_ToDoList
    ''' with False or True) and dimmed to 0.4 when neither does.
    ''' </summary>
    Public Sub VerificaSeEsisteToDoList()
        If IOExist(ToDoList.NomeFile_ToDoList(False)) = True Or IOExist(ToDoList.NomeFile_ToDoList(True)) = True Then
            ShowTODO.Opacity = 1
        Else
            ShowTODO.Opacity = 0.4
        End If
    End Sub

    ''' <summary>
    ''' Checks the database structure in two ways, then offers an update, sends a report or ends the
    ''' process. Whatever happens in the Try, the Access write check at the end still runs.
    ''' </summary>
    Public Sub VerificaStatoDB()

        Try
            Dim Ris As Boolean = True
            Dim StrEsito As String = ""

            'Controllo Versione Struttura DB
            Dim VersioneDB As Integer
            ' The version range is checked only when company data exists; the column probe below
            ' runs in every case.
            If COMPANY_NAME <> "___" Then
                'Verifica la prima volta che la versione del DB sia sufficiente
                VersioneDB = Conv(GetDBVersion(), VariantType.Integer, "")
                If VersioneDB < GBL_VDB Then
                    Ris = False
                    StrEsito = "Versione DB non riconosciuta"
                End If
                ' Accepted versions run from GBL_VDB to 2000: 506 is "not recognised", 2500 is
                ' "not valid".
                If VersioneDB > 2000 Then
                    Ris = False
                    StrEsito = "Versione DB non valida"
                End If

            End If

            'Legge l'ultimo campo aggiunto per verificare se la struttura del database è aggiornata
            Dim StulSQL As String = "select " & GBL_VDB_ULTIMOCAMPODATABASE_FIELDNAME & " from " & GBL_VDB_ULTIMOCAMPODATABASE_TABLENAME & " WHERE 1 = 0"
            ' The query built above uses WHERE 1 = 0, so it returns no rows but still fails when
            ' the table or the column is missing; any result other than ErrInt.NoErr marks the
            ' structure as outdated.
            Dim errConn As Object = DBFunct.ExecuteSQL(StulSQL)
            If errConn <> ErrInt.NoErr Then
                Ris = False
                StrEsito = "Alcune Tabelle/Campi sono mancanti."
            End If

            ' Each failed check replaces StrEsito, so when several checks fail only the text of
            ' the last one survives before the common explanation is added.
            If StrEsito <> "" Then
                StrEsito = StrEsito & vbCrLf & Traduci("La struttura del database non è corretta e deve essere aggiornata oppure è danneggiata")
            End If

            If Ris = False Then

                ' When the service allows conversion, the table and column lists are downloaded
                ' over the local XML files. AggiornoDB also needs LIST_INDEXES.XML, so without it
                ' the import prompt does not appear.
                If GeaPRM.GNWebService_SERVICE_AllowConvDB = True Then
                    Dim DownloadAllFiles As Boolean = False
                    Dim WFileTable As String = APPLICATION_PATH & "\LIST_TABLES.XML"
                    Dim WFileColumns As String = APPLICATION_PATH & "\LIST_COLUMNS.XML"
                    If WebDownloadFile(VENDOR_SITE & "/LIST_TABLES_LIGHT.XML", WFileTable) = True AndAlso WebDownloadFile(VENDOR_SITE & "/LIST_COLUMNS_LIGHT.XML", WFileColumns) = True Then DownloadAllFiles = True
                    If DownloadAllFiles = False Then
                        Dim W_ALERT_MSG As String = StrEsito & vbCrLf & "Non sono riuscito a scaricare i files di script per l'aggiornamento del database." & vbCrLf & "Richiederli a " & ClsB_Base.Global.VENDOR_EMAIL & " e copiarli nella cartella " & APPLICATION_PATH
                        Messaggio(W_ALERT_MSG)
                    End If

                Else
                    Dim W_ALERT_MSG As String = StrEsito & vbCrLf & "Contattare l'assistenza"
                    If GeaPRM.GNWebService_SERVICE_AllowConvDB_MancaTagServizio = True Then W_ALERT_MSG = W_ALERT_MSG & vbCrLf & "Tipo servizio non riconosciuto o azienda non identificata"
                    Messaggio(W_ALERT_MSG)
                End If

                ' Runs whether or not conversion was allowed. A confirmed import reloads the
                ' variables with Setup_Variable and clears the failure, so the ending dialog below
                ' is skipped.
                If AggiornoDB() = True Then
                    Setup_Variable()
                    Ris = True
                End If

            End If

            ' Whichever button the user picks, the process ends inside this block.
            If Ris = False Then

                Dim strdb As String = StrEsito & vbCrLf & "Si necessita di assistenza ?"
                Dim esito As System.Windows.Forms.DialogResult = GlobalF35.Wpf_MessageBox(strdb, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)
                ' Yes sends a report with company details, version, identification code and
                ' connection string, then ends the process.
                If esito = System.Windows.Forms.DialogResult.Yes Then

                    'Invio email per segnalazione errore
                    '------------------------------------------------
                    'Prepara messaggio di Start
                    '------------------------------------------------
                    Dim StrMessaggio As String = ""
                    StrMessaggio = StrMessaggio & "Errore : Struttura Database non corretta" & vbCrLf
                    StrMessaggio = StrMessaggio & "Si prega comunicare le modalità per eseguire l'aggiornamento del database" & vbCrLf
                    StrMessaggio = StrMessaggio & vbCrLf
                    StrMessaggio = StrMessaggio & "Ragione sociale : " & COMPANY_NAME & vbCrLf
                    StrMessaggio = StrMessaggio & "   " & COMPANY_ADDRESS & vbCrLf
                    StrMessaggio = StrMessaggio & "   " & COMPANY_CAP & " " & COMPANY_CITY & " (" & COMPANY_PROV & ")" & vbCrLf
                    StrMessaggio = StrMessaggio & "Email : " & COMPANY_EMAIL & vbCrLf
                    StrMessaggio = StrMessaggio & "Web : " & COMPANY_SITE & vbCrLf
                    StrMessaggio = StrMessaggio & "Partita IVA : " & COMPANY_PIVA & vbCrLf
                    StrMessaggio = StrMessaggio & "Codice Fiscale : " & COMPANY_CFISC & vbCrLf
                    StrMessaggio = StrMessaggio & "Settore : " & GetCOMPANY_SETTORE() & vbCrLf
                    StrMessaggio = StrMessaggio & "Telefono : " & COMPANY_TEL & vbCrLf
                    StrMessaggio = StrMessaggio & "Fax : " & COMPANY_FAX & vbCrLf
                    StrMessaggio = StrMessaggio & vbCrLf
                    StrMessaggio = StrMessaggio & "Data : " & Conv(Now, VariantType.String, "") & vbCrLf
                    StrMessaggio = StrMessaggio & "Software : " & APPLICATION_NAME & vbCrLf
                    StrMessaggio = StrMessaggio & "Versione : " & APPLICATION_VERSION & vbCrLf
                    StrMessaggio = StrMessaggio & "Codice ID : " & APPLICATION_CODIDENT & vbCrLf
                    StrMessaggio = StrMessaggio & vbCrLf
                    StrMessaggio = StrMessaggio & "ConnectionString : " & Conv(APPLICATION_DBCONNSTRING, VariantType.String, "") & vbCrLf
                    StrMessaggio = StrMessaggio & "Database Name : " & Conv(APPLICATION_DBNAME, VariantType.String, "") & vbCrLf
                    StrMessaggio = StrMessaggio & vbCrLf

                    ' The report is sent from COMPANY_EMAIL to VENDOR_EMAIL.
                    InvioEMail(COMPANY_EMAIL, VENDOR_EMAIL, "Struttura Database non corretta", StrMessaggio)

                    End

                End If

                ' On No, the licence is checked and the company settings dialog is shown before
                ' the process ends.
                GeaPRM.VerifyPREMIUMLicToWebServices(True)

                Dim Lates As New CompanySettingsWindow
                Lates.ShowDialog()

                End

            End If

        Catch ex As Exception
        End Try

        ' For Access-like databases the file must be writable; a read-only file only produces a
        ' warning and loading continues.
        If DBFunct.GetTipo_IsAccessLike = True Then
            'Verifica diritti di scrittura sul database (Access)
            Dim DBName As String = DBFunct.GetDatabaseFileName(APPLICATION_DBCONNSTRING)
            If DBName <> "" Then
                If IOIsWriteable(DBName) = False Then
                    Messaggio(Traduci("Attenzione !!") & vbCrLf & Traduci("Non si possiedono i diritti di scrittura sul database") & vbCrLf & vbCrLf &
                          Traduci("Per poter inserire nuove registrazioni o apportare modifiche accedere a 'Esplora file' di Windows e togliere 'Sola Lettura' dalle proprietà del file") & vbCrLf & Conv(DBName, VariantType.String, ""))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the licence labels, opens the database, resolves permissions and the login, handles
    ''' the first-run licence and company data, then sets the title, builds the tree and offers a
    ''' structure update.
    ''' </summary>
    Public Sub CaricaImpostazioni()

        'Visualizza utente
        LabelLicenza.Text = ""
        LabelLicenza2.Text = ""

        LabelUser.Text = "User : " & GBLUSER_NAME

        Try
            'Apre Connessione al DB
            Dim CN As Object = DBFunct.ApriConnection
            If CN Is Nothing Then
                GlobalF35.Wpf_MessageBox(Traduci("Database non Trovato") & " / " & Traduci("Connessione errata") & vbCrLf & DBFunct.GBL_UTL_APRICONNECTION_ERROR)
                ConfigDatiAnag()
                GlobalF35.Wpf_MessageBox("Riavviare " & APPLICATION_NAME)
                Registry_Delete(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "ConfigFile_" & APPLICATION_PATH)
                End
            End If
        Catch ex As Exception
        End Try

        ' Set to True first, then decided below by whether the users table manages users.
        APPLICATION_FORMPERMIT_ENABLED = True

        'Se in configurazione non vuole le password
        Dim APPLICATION_FORMPERMIT_WITHOUT_PASSWORD As Boolean = True

        'Verifica se gestita utenza
        Dim PM As New Permessi("")
        ' Without user management, form permits are off and everyone is an administrator. With it,
        ' a user missing from the table gets low permissions and the login dialog.
        If PM.IsUserManaged() = False Then
            'Utenza non gestita
            APPLICATION_FORMPERMIT_ENABLED = False
            GBLUSER_ADMIN = True
        Else
            APPLICATION_FORMPERMIT_ENABLED = True
            Dim X As New Permessi(Conv(GBLUSER_NAME, VariantType.String, ""))
            X.LoadUserData()
            If X.Exist Then
                Dim UserWin As String = GetMyIdentity_UserName()
                ' The Windows account name and the configured name are compared
                ' case-insensitively. A match with a password other than "WINDAUTH" forces a login
                ' once; a "WINDAUTH" match or a different name continues without a dialog.
                If UCase(UserWin) = UCase(GBLUSER_NAME) Then
                    If X.Password <> "WINDAUTH" Then
                        ' The flag is cleared before IdentifyUser, because a successful login
                        ' calls CaricaUtente and therefore comes back into this method.
                        If PRIMOGIRO_UTENTE = True Then
                            PRIMOGIRO_UTENTE = False
                            X.SetLowPermission()
                            IdentifyUser(Me, Nothing)
                            Exit Sub
                        End If
                    End If
                End If
            Else
                ' Cleared here as well, and this branch does not test the flag, so a user missing
                ' from the table is sent to the login dialog on every pass.
                PRIMOGIRO_UTENTE = False

                X.SetLowPermission()
                IdentifyUser(Me, Nothing)
                Exit Sub
            End If
        End If

        ' First pass with no company data: licence acceptance, then the company-data loop. Every
        ' other case checks the identification code instead.
        If bPRIMOGIRO = True Then

            bPRIMOGIRO = False
            If COMPANY_NAME = "___" Then

                'Verifica due volte licenza se non presente azienda
                If VENDOR_GEANETCLONE = True Then

                    Dim VendorName As String = UCase(APPLICATION_NAME)
                    Select Case VendorName
                        Case "Vendor.Net"
                            Dim LicenzaFile As String = APPLICATION_PATH & "\licenza.txt"
                            If IOExist(LicenzaFile) = False Then
                                Messaggio(LicenzaFile & ", " & Traduci("File non trovato"))
                            Else
                                ExecuteWinCmd(LicenzaFile) 'Visualizza
                                Dim LICENSE_TERMS_STRING As String = ""
                                LICENSE_TERMS_STRING = LICENSE_TERMS_STRING & Traduci("Accetto i termini di licenza") & vbCrLf

                                Try
                                    If (GlobalF35.Wpf_MessageBox(LICENSE_TERMS_STRING, Window1.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Exclamation, MessageBoxResult.No) = System.Windows.Forms.DialogResult.No) Then
                                        End
                                    End If
                                Catch ex As Exception
                                    Dim Aa As String = ""
                                End Try
                            End If
                    End Select

                Else

                    ' Outside the clone case, the licence window opens while the HKCU value
                    ' WndLicense_Accettata does not read True (False is passed as its fallback).
                    Dim bLicense As Boolean = Conv(Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "WndLicense_Accettata", False), VariantType.Boolean, "")
                    If bLicense = False Then
                        Dim Lic As New WndLicense
                        Lic.ShowDialog()
                        Lic.Close()
                    End If

                End If

' Loop target: the company dialog is reopened as long as the name is still "___" and the user
' answers Yes; No ends the process, so the program cannot be used without company data.
Riprova_007:

                ConfigDatiAnag()
                ' Checked after ConfigDatiAnag returns, so cancelling that dialog leaves the
                ' placeholder and leads to the question.
                If COMPANY_NAME = "___" Then
                    Dim LaceAC As String = Traduci("Per poter utilizzare il software è necessario inserire i dati anagrafici dell'azienda utente") & vbCrLf
                    LaceAC = LaceAC & vbCrLf
                    LaceAC = LaceAC & Traduci("Questi potranno essere modificati in qualunque momento") & vbCrLf
                    LaceAC = LaceAC & Traduci("Al momento possono essere inseriti anche dati non veritieri") & vbCrLf
                    LaceAC = LaceAC & vbCrLf
                    LaceAC = LaceAC & Traduci("Vuoi continuare ?")
                    If GlobalF35.Wpf_MessageBox(LaceAC, "", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                        GoTo Riprova_007
                    End If
                    End
                Else

                    ' Once data has been entered outside the clone case, a reachable online form
                    ' makes the program show instructions, open two web pages and end, so the user
                    ' restarts with the new data. If the form cannot be reached, loading
                    ' continues.
                    If VENDOR_GEANETCLONE = True Then

                    Else
                        Dim LastForm As String = "https://docs.google.com/forms/d/e/FORM_ID_PLACEHOLDER/viewform?c=0&w=1"
                        ' COMPANY_NAME_AVVIO gets the new name only on this path, just before the
                        ' process ends.
                        If IsURLExist(LastForm) = True Then
                            COMPANY_NAME_AVVIO = COMPANY_NAME
                            Dim LaceAC As String = ""
                            LaceAC = LaceAC & Traduci("L'inserimento dei dati anagrafici è stato completato correttamente") & vbCrLf
                            LaceAC = LaceAC & Traduci("Ora AlriNo verrà terminato e sul tuo browser verranno aperte un paio di pagine web") & vbCrLf & vbCrLf
                            LaceAC = LaceAC & Traduci("In una troverai informazioni utili per iniziare ad operare con AlriNo e ti consigliamo di stamparla o di memorizzarla") & vbCrLf & vbCrLf
                            LaceAC = LaceAC & Traduci("Nell'altra troverai un breve sondaggio a cui ti chiediamo di partecipare per aiutarci migliorare il servizio") & vbCrLf
                            LaceAC = LaceAC & Traduci("La tua identità rimarrà segreta ma se non vuoi partecipare chiudi pure la pagina web che sarà aperta ora") & vbCrLf & vbCrLf
                            LaceAC = LaceAC & Traduci("Al termine riavvia AlriNo ed inizia subito a lavorare") & vbCrLf & vbCrLf
                            Messaggio(LaceAC)
                            ExecuteWinCmd(VENDOR_SITE & "/help/Base02IN.htm")
                            ExecuteWinCmd(LastForm)
                            End
                        End If
                    End If
                End If

            Else
                'Verifica installazione su versione non riconosciuta
                GeaForm.VerificaCodiceIdentificazione(True)
            End If
        Else
            'Verifica installazione su versione non riconosciuta
            GeaForm.VerificaCodiceIdentificazione(True)
        End If

        ' Repeats the edition test from New_SetMe, because the licence data may have changed
        ' during this load.
        If Init_VerifyIfIsStartVersion() = True Then APPLICATION_NAME_VERSION = "Start"

        ' Only the first three characters of the version are shown: for example, a version "1.2.3"
        ' shows "1.2".
        LabelNome.Text = APPLICATION_NAME & " " & APPLICATION_NAME_VERSION & " " & Mid(APPLICATION_VERSION, 1, 3)
        Window1.Title = LabelNome.Text

        ' The tree is rebuilt on every pass, so a change of user or edition is reflected in the
        ' modules offered.
        CreaTreeview()

        ' AggiornoDB asks for a structure import whenever the three list files are present in the
        ' application folder; its result is not used here.
        AggiornoDB()
        Setup_Variable()

    End Sub

    ''' <summary>
    ''' Fills the licence labels and the assistance panel, and may end the process when the install
    ''' does not meet its licence conditions.
    ''' </summary>
    Public Sub VisualizzaLicenza()

        Dim Testo As String = ""
        Dim Testo2 As String = ""

        'Scrive Licenza
        LabelLicenza.Text = ""
        ' Both labels start hidden and empty; the clone case leaves them that way, because it
        ' exits below.
        LabelLicenza.Visibility = Visibility.Hidden
        LabelLicenza2.Text = ""
        LabelLicenza2.Visibility = Visibility.Hidden

        Dim VendorName As String = UCase(APPLICATION_NAME)
        Select Case VendorName
            Case "Vendor.Net"
                LabelLicenza.Text = Testo
                LabelLicenza.Visibility = Visibility.Visible
        End Select

        ' Clone builds skip every licence check and keep the labels hidden.
        If VENDOR_GEANETCLONE = True Then Exit Sub

        ' The variable named IsExpired holds IsTrialVersion(True); the local-install checks run
        ' only when it is False.
        Dim IsExpired As Boolean = GeaPRM.IsTrialVersion(True)
        If IsExpired = False Then

            Dim IsLANEnabled As Boolean = GeaPRM.IsLANEnabled
            ' Without LAN enabling, the install must be local, and each condition below replaces
            ' the message built before it.
            If IsLANEnabled = False Then

                Dim StMsg As String = ""
                ' Any path not starting with "C:", including a UNC path, asks for a move to C:. A
                ' path containing "\DROPBOX" replaces that with the shared-folder warning, and any
                ' non-empty connection string replaces both.
                If UCase(Mid(APPLICATION_PATH, 1, 2)) <> "C:" Then
                    StMsg = "Per continuare è sufficiente spostare " & APPLICATION_PATH & " su disco locale C:" & vbCrLf
                End If
                If InStr(UCase(APPLICATION_PATH), "\DROPBOX") > 0 Then
                    StMsg = "L'installazione su cartella condivisa potrebbe comportare la perdita di dati" & vbCrLf
                End If

                ' For example, a path on D: used with a non-empty connection string ends with only
                ' the connection-string message.
                If APPLICATION_DBCONNSTRING <> "" Then
                    StMsg = "Può essere utilizzato solo un database Access in configurazione locale" & vbCrLf
                    StMsg = StMsg & "Se il servizio Rete/Cloud è già stato rinnovato, provare a riavviare l'applicazione o chiamare l'assistenza" & vbCrLf
                End If

                ' A non-empty message leads to the premium prompt, the licence refresh, the
                ' company settings dialog and then the end of the process.
                If StMsg <> "" Then
                    StMsg = "Funzioni Premium non disponibili o in versione monoutenza" & vbCrLf & StMsg & vbCrLf & vbCrLf
                    StMsg = StMsg & "Attiva ora PREMIUM PACK o aggiornalo pagando solo la differenza"
                    Messaggio(StMsg)
                    LormeTo.GeaPRM.VerifyPREMIUMLicToWebServices(True)
                    LormeTo.GeaPRM.IsPremiumVersion(False, False, "BaseMenuWpf_VL")
                    Dim Lates_01 As New CompanySettingsWindow
                    Lates_01.ShowDialog()
                    End
                End If

            End If

        End If

        ' A licence the service flags as cracked also opens the company settings dialog and ends
        ' the process.
        Dim IsCracked As Boolean = GeaPRM.IsPremiumKeyCracked
        If IsCracked = True Then
            Dim StMsg As String = "Errore di configurazione" & vbCrLf & "Contattare l'assistenza" & vbCrLf
            Messaggio(StMsg)
            Dim Lates_01 As New CompanySettingsWindow
            Lates_01.ShowDialog()
            End
        End If

        'Scrive Codice di Identificazione
        Testo = ""
        ' An empty code and the one fixed code compared here both ask for registration; a valid
        ' code shows "Registrato da" and the company, and any other shows the code itself.
        If APPLICATION_CODIDENT = "" Then
            Testo = Testo & Traduci("ESEGUI REGISTRAZIONE") & vbCrLf
        ElseIf APPLICATION_CODIDENT = "GN5099999" Then
            Testo = Testo & Traduci("ESEGUI REGISTRAZIONE") & vbCrLf
        Else
            Dim IsValid_CodiceIdentificazione As Boolean = GeaPRM.IsValid_CodiceIdentificazione
            If IsValid_CodiceIdentificazione = True Then
                Testo = Testo & Traduci("Registrato da") & " " & COMPANY_NAME & vbCrLf
            Else
                Testo = Testo & "Cod.Id. " & APPLICATION_CODIDENT & " di " & COMPANY_NAME & vbCrLf
            End If
        End If

        ' APPLICATION_FUNZIONI_PREMIUM is read right after this call to fill the second label.
        GeaPRM.IsPremiumVersion(False, False, "BaseMenuWpf_VL")
        Testo2 = ""
        If APPLICATION_FUNZIONI_PREMIUM <> "" Then Testo2 = Testo2 & APPLICATION_FUNZIONI_PREMIUM & vbCrLf

        LabelLicenza.Text = Testo
        LabelLicenza.Visibility = Visibility.Visible
        LabelLicenza2.Text = Testo2
        LabelLicenza2.Visibility = Visibility.Visible

        ' The assistance panel needs a non-empty optional-functions string; its label shows the
        ' first nine characters of the identification code, and without it the label shows
        ' asterisks.
        If Conv(APPLICATION_OPTIONAL_FUNCTION, VariantType.String, "") <> "" Then
            PanelForum.Visibility = Visibility.Visible
            ' Mid(..., 1, 9) keeps at most nine characters, so a shorter code is shown whole.
            LabelCODID.Text = Mid(Conv(APPLICATION_CODIDENT, VariantType.String, ""), 1, 9)

            LabelCODID.ToolTip = ClsB_Base.Global.Traduci("Codice con cui è identificata l'Azienda Utente dal servizio di Assistenza")

            Try
                ImageLicDisable.Visibility = Visibility.Hidden
                ' An expired date takes precedence over exhausted tickets. A suspended service is
                ' checked last, so its tooltip replaces either of the other two.
                If GBL_ASSIST_SCADENZA < Now Then
                    ImageLicDisable.Visibility = Visibility.Visible
                    ImageLicDisable.ToolTip = ClsB_Base.Global.Traduci("Assistenza scaduta il") & " " & GBL_ASSIST_SCADENZA
                Else
                    If GBL_ASSIST_TICKET_ESAURITI = True Then
                        ImageLicDisable.Visibility = Visibility.Visible
                        ImageLicDisable.ToolTip = ClsB_Base.Global.Traduci("Ticket Assistenza Telefonica Esauriti")
                    End If
                End If
                ' Set independently of the date check, so suspension shows the icon even when
                ' assistance has not expired.
                If GBL_ASSIST_SCADENZA_SOSPESA = True Then
                    ImageLicDisable.Visibility = Visibility.Visible
                    ImageLicDisable.ToolTip = ClsB_Base.Global.Traduci("Servizio Sospeso")
                End If
            Catch ex As Exception
            End Try
        Else
            PanelForum.Visibility = Visibility.Hidden
            LabelCODID.Text = "******"
        End If

    End Sub

    ''' <summary>
    ''' Imports the structure only when the table, column and index lists are all present and the
    ''' user confirms; it returns True only after the import call. An exception is logged as
    ''' "Database non aggiornato" and gives False.
    ''' </summary>
    Public Function AggiornoDB() As Boolean

        Try
            Dim WFileTable As String = APPLICATION_PATH & "\LIST_TABLES.XML"
            Dim WFileColumns As String = APPLICATION_PATH & "\LIST_COLUMNS.XML"
            Dim WFileIndexes As String = APPLICATION_PATH & "\LIST_INDEXES.XML"
            ' All three files must exist; VerificaStatoDB downloads only two, so the index list
            ' must already be present.
            If IOExist(WFileTable) = True And IOExist(WFileColumns) = True And IOExist(WFileIndexes) = True Then
                Dim LaceAC As String = ""
                LaceAC = LaceAC & Traduci("Sarà eseguito l'aggiornamento del database") & vbCrLf
                LaceAC = LaceAC & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf
                LaceAC = LaceAC & Traduci("Si vuole procedere ?") & vbCrLf
                If GlobalF35.Wpf_MessageBox(LaceAC, "Importazione struttura", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = System.Windows.Forms.DialogResult.Yes Then
                    ' GEA_DB_VERSION is cleared after the import, just as CaricaUtente clears it
                    ' before checking the version.
                    GarroNor.ALRINO.FormGestioneToolsStrutturaDB("IMPORTSTRUCT")
                    GEA_DB_VERSION = ""
                    Return True
                End If
            End If
        Catch ex As Exception
            Dim EL As New Errore
            EL.UnExpectedError(ErrInt.Generic, "Database non aggiornato", Nothing, True, True)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Starts a form by module and form name. It uses the same file and type resolution as
    ''' EseguiComando, but any failure is swallowed without a message or a log entry.
    ''' </summary>
    Public Sub StartForm(ByVal NomeAddIn As String, ByVal FormName As String)
        ' Both names are required; an empty one makes the call do nothing.
        If NomeAddIn <> "" And FormName <> "" Then
            Dim PathFile As String
            PathFile = APPLICATION_PATH & "\" & NomeAddIn & ".DLL"
            If UCase(NomeAddIn) = "ALRINO" Then PathFile = GetAPPLICATION_PATH() & "\ALRINO.EXE"
            Try
                Dim DLL_Assembly As System.Reflection.Assembly = ClsB_Base.Global.LoadAssembly(PathFile)
                Dim DLL_Type As String = IOFileProperty_NameWithoutExt(PathFile)
                If UCase(NomeAddIn) = "ALRINO" Then
                    DLL_Type = "AlriNo.DRATAVIO_AlriNo"
                Else
                    If NomeAddIn = "GarroNor" Then
                        DLL_Type = DLL_Type & ".DRATAVIO_GeaForm"
                    Else
                        DLL_Type = DLL_Type & "." & DLL_Type
                    End If
                End If
                Dim AddInType As Type = DLL_Assembly.GetType(DLL_Type)
                Dim iBF_AddInModule1 As ClsB_Base.Global.iBF_AddInModule = CType(Activator.CreateInstance(AddInType), ClsB_Base.Global.iBF_AddInModule)
                ' The log entry is written only when StartForm returned without an exception.
                iBF_AddInModule1.StartForm(FormName, "", Nothing)
                Dim XLog As New Log("Start " & FormName & " in " & NomeAddIn)
            Catch ex As Exception
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the menu bar from scratch each time it is called. GBLUSER_ADMIN is read only at
    ''' build time, and CaricaUtente does not call this method, so the admin-only entry reflects the
    ''' user loaded at startup.
    ''' </summary>
    Public Sub CreaBarraMenu()

        ' Clearing first keeps repeated calls from adding a second copy of each menu.
        MenuPrinc.Items.Clear()

        'Opzioni
        Dim Item_Command As Boolean = True
        Dim Menu1 = GlobalF35.Wpf_SetMenuItem("Comandi")

        Menu1.Items.Add(GlobalF35.Wpf_SetMenuItem("Esegui Registrazione", AddressOf ConfigRegistrazione, "INet.png"))
        Menu1.Items.Add(GlobalF35.Wpf_SetMenuItem("Attiva Premium Pack", AddressOf ConfigAttivaPP, "AssEMail.png"))

        Menu1.Items.Add(New System.Windows.Controls.Separator)
        Menu1.Items.Add(GlobalF35.Wpf_SetMenuItem(ToDoList.GBL_MSG_TODOLIST, AddressOf ToDoList.ViewToDoList, "TODO.png"))

        ' The trailing arguments give the same handler, the owning window and a key name; F1 is
        ' passed both here and for "Guida On Line", and ESC closes the window.
        Menu1.Items.Add(GlobalF35.Wpf_SetMenuItem("Guida", AddressOf ClsB_Base.Global.Help, "help.png", , AddressOf ClsB_Base.Global.Help, Me, "F1"))
        Menu1.Items.Add(New System.Windows.Controls.Separator)
        Menu1.Items.Add(GlobalF35.Wpf_SetMenuItem("Esci", AddressOf Close, "exit.png", , AddressOf Close, Me, "ESC"))
        MenuPrinc.Items.Add(Menu1)

        Dim Item_Config As Boolean = True
        Dim Menu2 = GlobalF35.Wpf_SetMenuItem("Configurazione")
        Menu2.Items.Add(GlobalF35.Wpf_SetMenuItem("Profilo - Dati Anagrafici", AddressOf ConfigDatiAnag, "iCard.png", , AddressOf ConfigDatiAnag, Me, "CTRL-D"))
        Menu2.Items.Add(GlobalF35.Wpf_SetMenuItem("Impostazioni", AddressOf ConfigImpostazioni, "iService.png", , AddressOf ConfigImpostazioni, Me, "CTRL-I"))
        MenuPrinc.Items.Add(Menu2)

        Dim Item_Gea As Boolean = True
        Dim Menu3 = GlobalF35.Wpf_SetMenuItem("Funzioni")
        ' The web access item appears only for administrators.
        If GBLUSER_ADMIN = True Then
            Menu3.Items.Add(GlobalF35.Wpf_SetMenuItem("Accedi a AlriNo Web", AddressOf AccediA_AlriNoWeb, "GNW.png"))
        End If
        Dim Item_System As Boolean = True
        Dim Menu32 = GlobalF35.Wpf_SetMenuItem("Sistema")
        Menu32.Items.Add(GlobalF35.Wpf_SetMenuItem("Info Sistema", AddressOf ShowDati1))
        Menu32.Items.Add(GlobalF35.Wpf_SetMenuItem("Cartelle di Sistema", AddressOf ShowDati3))
        Menu32.Items.Add(GlobalF35.Wpf_SetMenuItem("Info Thread", AddressOf ShowDati2))
        Menu3.Items.Add(Menu32)
        MenuPrinc.Items.Add(Menu3)

        Dim Item_Assist As Boolean = True
        Dim Menu4 = GlobalF35.Wpf_SetMenuItem("Assistenza")
        Menu4.Items.Add(GlobalF35.Wpf_SetMenuItem("Info Servizio Assistenza", AddressOf ShowDati4, "InfoAss.png"))
        Menu4.Items.Add(GlobalF35.Wpf_SetMenuItem("Richiedi Assistenza Telefonica", AddressOf ShowServizi_AssTelef, "AssTelef.png"))
        Menu4.Items.Add(GlobalF35.Wpf_SetMenuItem("Richiedi Assistenza", AddressOf ShowServizi_AssEmail, "AssEMail.png"))
        Menu4.Items.Add(GlobalF35.Wpf_SetMenuItem("Forum", AddressOf ShowServizi_Forum, "forum.png"))
        MenuPrinc.Items.Add(Menu4)

        Dim Item_Help As Boolean = True
        Dim Menu5 = GlobalF35.Wpf_SetMenuItem("?")
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Guida On Line", AddressOf ShowHelp, "help.png", , AddressOf ShowHelp, Me, "F1"))

        Menu5.Items.Add(New System.Windows.Controls.Separator)
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Guide Utente", AddressOf ShowServizi_Libri, "registri.png"))
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Tutorial", AddressOf ShowServizi_VideoCorsi, "schoolvideo.png"))
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Documentazione", AddressOf ShowServizi_Documentazione, "school.png"))

        Menu5.Items.Add(New System.Windows.Controls.Separator)
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Visita il sito", AddressOf ShowServizi_Sito, "IWeb.png"))
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Servizi Disponibili", AddressOf ShowServizi_Servizi, "IService.png"))
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Corsi e Formazione", AddressOf ShowServizi_Corsi, "Documenti.png"))
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Iscrizione alla NewsLetter", AddressOf ShowServizi_Newsletter, "Newsletter.png"))
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Novità", AddressOf ShowNews_Esegui, "news.png"))
        Menu5.Items.Add(New System.Windows.Controls.Separator)
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Blog", AddressOf ShowServizi_BLOG, "blog.png"))
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("AlriNo Channel", AddressOf ShowServizi_GNChannel, "youtube.png"))
        Menu5.Items.Add(New System.Windows.Controls.Separator)

        ' Menu5 is attached to the bar here and filled further below; the later items still
        ' appear, at the end of the "?" menu.
        MenuPrinc.Items.Add(Menu5)

        ' The licence and information entries come after the final separator.
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Licenza d'uso", AddressOf ShowLicense))
        Menu5.Items.Add(GlobalF35.Wpf_SetMenuItem("Informazioni su " & APPLICATION_NAME & " ..", AddressOf ShowInfo, "info.png", , AddressOf ShowInfo, Me, "CTRL-Z"))

    End Sub

    ''' <summary>
    ''' Builds a Windows Forms tray menu with guide, news, blog, information and exit; the icon is
    ''' set only when the icon file exists, and any error is swallowed.
    ''' </summary>
    Public Sub CreaNotifyIcon()
        Try
            Dim NotifyIconMenu As New System.Windows.Forms.ContextMenu
            Dim NotifyIconMenuItem As New System.Windows.Forms.MenuItem
            'System icon in the task bar
            NotifyIconMenu.MenuItems.Clear()
            NotifyIconMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Guida", AddressOf ClsB_Base.Global.Help))
            NotifyIconMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Novità", AddressOf ShowNews_Esegui))
            NotifyIconMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Blog", AddressOf ShowServizi_BLOG))
            NotifyIconMenu.MenuItems.Add("-")
            NotifyIconMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Informazioni su " & APPLICATION_NAME & " ..", AddressOf ShowInfo_NI))
            NotifyIconMenu.MenuItems.Add("-")
            NotifyIconMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Esci da " & APPLICATION_NAME, AddressOf Close))
            NotifyIcon1.Text = APPLICATION_NAME
            ' System.Drawing.Icon loads the same file the window uses as its icon.
            If IOExist(APPLICATION_ICONA) = True Then NotifyIcon1.Icon = New System.Drawing.Icon(APPLICATION_ICONA)
            NotifyIcon1.ContextMenu = NotifyIconMenu
            NotifyIcon1.Visible = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adapts ShowDati1 to a call without event arguments by passing this window and Nothing.
    ''' </summary>
    Private Sub ShowDati1_NI()
        ShowDati1(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Opens the vendor's main site through ExecuteWinCmd.
    ''' </summary>
    Private Sub ShowServizi_Sito()
        ExecuteWinCmd(VENDOR_SITE)
    End Sub
    ''' <summary>
    ''' Returns True when characters 5 to 9 of the identification code convert to 0 or 99999 and
    ''' fewer than five master records and fewer than five articles exist. For example, a code
    ''' ending "00000" with 3 customers and 2 articles qualifies; any exception gives False.
    ''' </summary>
    Public Function CorsoGratis() As Boolean

        Try
            'Free
            Dim W_CodAss As String = ""
            ' Mid(code, 5, 5) takes five characters starting at the fifth, so for a nine-character
            ' code this is its tail.
            W_CodAss = Mid(Conv(APPLICATION_CODIDENT, VariantType.String, ""), 5, 5)

            'se trial 00000 o 99999
            If Conv(W_CodAss, VariantType.Long, "") = 0 Or Conv(W_CodAss, VariantType.Long, "") = 99999 Then

                'Se archivi entro 5 Clienti e Articoli
                If GBL_TOTALI_NUMANAG < 5 And GBL_TOTALI_NUMMAGA < 5 Then

                    Return True
                End If
            End If
        Catch ex As Exception
        End Try

        Return False

    End Function
    ''' <summary>
    ''' The free-course note is shown only when CorsoGratis holds; the courses page opens either
    ''' way.
    ''' </summary>
    Private Sub ShowServizi_Corsi()

        If CorsoGratis() = True Then Messaggio("Puoi ancora usufruire del corso GRATUITO First Aid On Line")
        ExecuteWinCmd(VENDOR_SITE_SERVICES & "#CORSI")

    End Sub
    Private Sub ShowServizi_Libri(sender As Object, e As RoutedEventArgs)
        ExecuteWinCmd("http://www.vendor.example/Libri.htm")
    End Sub
    Private Sub ShowServizi_VideoCorsi(sender As Object, e As RoutedEventArgs)
        ExecuteWinCmd(VENDOR_SITE & "/Download.htm#VIDEO")
    End Sub
    Private Sub ShowServizi_Documentazione(sender As Object, e As RoutedEventArgs)
        ExecuteWinCmd(VENDOR_SITE & "/Download.htm#DOCUMENTAZIONE")
    End Sub

    ''' <summary>
    ''' Requires both the identification code and the optional functions; without them only a
    ''' message appears. The mailto link is opened through ExecuteWinCmd, so the default mail
    ''' program builds the message.
    ''' </summary>
    Private Sub ShowServizi_AssEmail()
        If Conv(APPLICATION_CODIDENT, VariantType.String, "") = "" Then
            Messaggio("Codice di identificazione non riconosciuto. ")
        ElseIf Conv(APPLICATION_OPTIONAL_FUNCTION, VariantType.String, "") = "" Then
            Messaggio("Codice di Assistenza non riconosciuto. ")
        Else
            Dim WStr As String = "mailto:" & VENDOR_EMAIL
            WStr = WStr & "?subject=Richiesta di Assistenza"
            ' The last six characters of the optional-functions string are appended to the code;
            ' ShowDati4 shows the same six characters as the forum password.
            WStr = WStr & "&body=" & GBLUSER_NAME & " della società " & GetCOMPANY_NAME() & " (Cod.Assist. " & APPLICATION_CODIDENT & " " & Right(Conv(APPLICATION_OPTIONAL_FUNCTION, VariantType.String, ""), 6) & ")"
            ' "%0d%0a" is the encoded CR LF pair that gives the mail body its line breaks.
            WStr = WStr & "%0d%0autente di " & APPLICATION_NAME & " Pro ver. " & APPLICATION_VERSION & APPLICATION_VERSION_INT_REVISION
            WStr = WStr & "%0d%0arichiede : "
            WStr = WStr & "%0d%0a%0d%0a[*** Indicare qui la richiesta o il problema riscontrato ***] " & "%0d%0a%0d%0aCordiali Saluti%0d%0a" & GetCOMPANY_NAME()
            ExecuteWinCmd(WStr)
        End If
    End Sub
    ''' <summary>
    ''' Asks the user to confirm or edit the identification code, then opens a ticket email whose
    ''' subject contains the answer.
    ''' </summary>
    Private Sub ShowServizi_AssTelef()

        Dim AA As String = "" & vbCrLf
        AA = AA & "Se si è attivato il servizio di assistenza telefonica è possibile chiamare direttamente i numeri telefonici rilasciati al momento dell'attivazione." & vbCrLf
        AA = AA & "Inoltrare la richiesta confermando il proprio Codice ID, sarete ricontattati nel più breve tempo possibile." & vbCrLf
        Dim WResult As String = ""
        ' The box is prefilled with APPLICATION_CODIDENT; an empty answer ends the method without
        ' opening anything.
        WResult = GlobalF35.Wpf_InputBox(AA, "Richiesta di Assistenza Telefonica", APPLICATION_CODIDENT)
        If WResult = "" Then Exit Sub

        Dim WStr As String = "mailto:" & VENDOR_EMAIL
        ' Uri.EscapeDataString encodes the user's text, so spaces or "&" in it do not break the
        ' mailto query.
        WStr = WStr & "?subject=Ticket Richiesta di Assistenza Telefonica : " & Uri.EscapeDataString(WResult)
        WStr = WStr & "&body=" & GBLUSER_NAME & " della società " & GetCOMPANY_NAME() & " (Cod.Assist. " & APPLICATION_CODIDENT & " " & Right(Conv(APPLICATION_OPTIONAL_FUNCTION, VariantType.String, ""), 6) & ")"
        WStr = WStr & "%0d%0autente di " & APPLICATION_NAME & " Pro ver. " & APPLICATION_VERSION & APPLICATION_VERSION_INT_REVISION
        WStr = WStr & "%0d%0a%0d%0arichiede di essere contattato/a al numero telefonico " & GetCOMPANY_TEL()
        WStr = WStr & "%0d%0a%0d%0aDi seguito una breve descrizione della richiesta o del problema riscontrato : "
        WStr = WStr & "%0d%0a[*** Indicare qui la richiesta o il problema riscontrato ***] " & "%0d%0a%0d%0aCordiali Saluti%0d%0a" & GetCOMPANY_NAME()
        ExecuteWinCmd(WStr)

    End Sub
    Private Sub ShowServizi_Forum()
        ExecuteWinCmd(VENDOR_SITE_FORUM)
    End Sub
    Private Sub ShowServizi_BLOG()
        ExecuteWinCmd(VENDOR_SITE_BLOG)
    End Sub
    Private Sub ShowServizi_GNChannel()
        ExecuteWinCmd(VENDOR_SITE_Youtube)
    End Sub
    Private Sub ShowServizi_Servizi()
        ExecuteWinCmd(VENDOR_SITE_SERVICES)
    End Sub
    Private Sub ShowServizi_Newsletter()
        ExecuteWinCmd(VENDOR_SITE_NEWSLETTER)
    End Sub
    ''' <summary>
    ''' Each information dialog is modal and owned by this window; the border is dimmed to 0.66
    ''' while it is open and restored afterwards.
    ''' </summary>
    Private Sub ShowDati1(sender As Object, e As RoutedEventArgs)
        Dim AA As String

        AA = GetInfo_System()

        Dim Info As New Info(True, "1", AA)
        Info.Owner = Me
        ' The dimming is restored only after ShowDialog returns, so the menu stays faded for as
        ' long as the dialog is open.
        MainBorder.Opacity = 0.66
        Info.ShowDialog()
        MainBorder.Opacity = 1
    End Sub
    Private Sub ShowDati2_NI()
        ShowDati2(Me, Nothing)
    End Sub
    Private Sub ShowDati2(sender As Object, e As RoutedEventArgs)
        Dim AA As String
        AA = GetInfo_Thread()

        Dim Info As New Info(True, "2", AA)
        Info.Owner = Me
        MainBorder.Opacity = 0.66
        Info.ShowDialog()
        MainBorder.Opacity = 1
    End Sub
    Private Sub ShowDati3(sender As Object, e As RoutedEventArgs)
        Dim AA As String
        AA = GetInfo_SystemFolder()

        Dim Info As New Info(True, "3", AA)
        Info.Owner = Me
        MainBorder.Opacity = 0.66
        Info.ShowDialog()
        MainBorder.Opacity = 1
    End Sub
    ''' <summary>
    ''' Shows the assistance service data with the identification code and forum password when
    ''' optional functions exist; when every part is empty it shows a message instead of the dialog.
    ''' </summary>
    Private Sub ShowDati4(sender As Object, e As RoutedEventArgs)
        Dim AA As String
        AA = ""
        If Conv(APPLICATION_OPTIONAL_FUNCTION, VariantType.String, "") <> "" Then
            AA = AA & "Codice Id. : " & Mid(Conv(APPLICATION_CODIDENT, VariantType.String, ""), 1, 9) & vbCrLf
            AA = AA & vbCrLf
        End If
        Dim EEE As String
        EEE = GeaPRM.GNWebService_SERVICE_GetData(True, False)
        ' The rename runs before the colon padding. Padding first would turn "Contabilità:" into
        ' "Contabilità :", and the rename would no longer match.
        EEE = EEE.Replace("Contabilità:", "Servizi Supplementari (CNT/PRD):")
        EEE = EEE.Replace(":", " : ")
        AA = AA & EEE
        If Conv(APPLICATION_OPTIONAL_FUNCTION, VariantType.String, "") <> "" Then
            AA = AA & "Password Forum Sez.Assistenza : " & Right(Conv(APPLICATION_OPTIONAL_FUNCTION, VariantType.String, ""), 6) & vbCrLf
        End If
        ' AA is empty only when there are no optional functions and the service returned no data.
        If AA = "" Then
            Messaggio("Informazione non disponibile o servizio non attivato")
            Exit Sub
        End If

        Dim Info As New Info(True, "4", AA)
        Info.Owner = Me
        MainBorder.Opacity = 0.66
        Info.ShowDialog()
        MainBorder.Opacity = 1
    End Sub
    ''' <summary>
    ''' Without a real identification code, meaning an empty one or the one fixed code compared
    ''' here, the user is sent to registration; otherwise the licence is shown.
    ''' </summary>
    Private Sub ShowRegistrazione(sender As Object, e As RoutedEventArgs)
        If APPLICATION_CODIDENT = "" Or APPLICATION_CODIDENT = "GN5099999" Then
            ConfigRegistrazione()
        Else
            ShowLicense(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' MostraSempre is set here, unlike the first-run licence window in CaricaImpostazioni; the
    ''' window is closed explicitly after ShowDialog returns.
    ''' </summary>
    Private Sub ShowLicense(sender As Object, e As RoutedEventArgs)
        Dim License As New WndLicense
        ' The first-run call in CaricaImpostazioni leaves this property unset.
        License.MostraSempre = True
        License.ShowDialog()
        License.Close()
    End Sub
    Private Sub ShowInfo_NI()
        ShowInfo(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Info with kind "0" and empty text is the about window, shown modally with the border dimmed.
    ''' </summary>
    Private Sub ShowInfo(sender As Object, e As RoutedEventArgs)

        Dim Info As New Info(True, "0", "")
        Info.Owner = Me
        MainBorder.Opacity = 0.66
        Info.ShowDialog()
        MainBorder.Opacity = 1

    End Sub
    Private Sub ShowHelp_NI()
        ShowHelp(Me, Nothing)
    End Sub
    Private Sub ShowGNW(sender As Object, e As RoutedEventArgs)
        AccediA_AlriNoWeb()
    End Sub
    ''' <summary>
    ''' Opens the web application, logged in where possible. The database and user come from the
    ''' connection string when it names a service, and from the GEA_APPL_WEB_* settings otherwise.
    ''' </summary>
    Private Sub AccediA_AlriNoWeb()

        If GEA_APPL_WEB = "" Then
            Messaggio("AlriNo Web non è stato configurato")
            Exit Sub
        End If
        Dim WString As String = APPLICATION_DBCONNSTRING
        ' A trailing ";" is added so the last key in the string can also be read up to a ";" by
        ' GetStringBetween.
        If Right(WString, 1) <> ";" Then WString = WString & ";"
        ' A SERVICE key means a database reached through the service; without one, the local-user
        ' branch applies.
        Dim WServiceUrl As String = GetStringBetween(WString, "SERVICE=", ";")
        Dim WDatabaseName As String = ""
        Dim WUserName As String = ""
        Dim WPasswrd As String = ""
        If WServiceUrl <> "" Then
            WDatabaseName = GetStringBetween(WString, "NOMEDB=", ";")
            If WDatabaseName = "" Then WDatabaseName = GEA_APPL_WEB_DATABASE
            'Produce database name behind base url
            WServiceUrl = WServiceUrl.Replace("http://", "")
            ' Both scheme prefixes are removed, so either form of address gives the same result.
            WServiceUrl = WServiceUrl.Replace("https://", "")
            WServiceUrl = WServiceUrl.Replace("/dbservice.asmx", "")
            WServiceUrl = WServiceUrl & "\" & WDatabaseName
            WUserName = GetStringBetween(WString, "USER=", ";")
            If WUserName = "" Then WUserName = GEA_APPL_WEB_USERNAME
            WPasswrd = GetStringBetween(WString, "PASSWORD=", ";")
        Else
            'Utente locale
            If GEA_APPL_WEB_DATABASE <> "" Or GEA_APPL_WEB_USERNAME <> "" Then
                ' Local user: the configured web database and user name are used, when at least
                ' one of them is set.
                WServiceUrl = GEA_APPL_WEB_DATABASE
                WUserName = GEA_APPL_WEB_USERNAME
            End If
        End If

        ' The login path replaces "/default.aspx" in the configured address; an address without
        ' that part opens unchanged.
        Dim StrWebUrl As String = GEA_APPL_WEB
        If WServiceUrl <> "" Then
            Dim StrWebLogon As String = "/Account/LoginGN.aspx?databaseName=" & WServiceUrl & "&userName=" & WUserName
            StrWebUrl = StrWebUrl.Replace("/default.aspx", StrWebLogon)
        End If
        ExecuteWinCmd(StrWebUrl)

    End Sub
    Private Sub ShowTO_DO(sender As Object, e As RoutedEventArgs)
        ToDoList.ViewToDoList()
    End Sub

    ''' <summary>
    ''' Adds one task from an input box; an empty answer writes nothing.
    ''' </summary>
    Private Sub ToDoList_Insert()

        Dim WToDo As String = GlobalF35.Wpf_InputBox("Inserire la nuova attività", ToDoList.GBL_MSG_TODOLIST)
        If WToDo <> "" Then
            ClsB_Base.ToDoList.WriteToDoList(WToDo, True, "", True)
        End If

    End Sub

    Private Sub ShowHelp(sender As Object, e As RoutedEventArgs)
        ClsB_Base.Global.Help()
    End Sub
    ''' <summary>
    ''' Remembers how earlier login dialogs ended: "" at first or after a success, "SI" after the
    ''' first cancel, "NO" after any later cancel.
    ''' </summary>
    Dim IdentifyUser_GetMsg As String = ""
    Private Sub IdentifyUser(sender As Object, e As RoutedEventArgs)

        ' Trace: the first cancel sets "SI"; on the next call the hint about creating a user with
        ' the Windows account name appears if none exists; a second cancel sets "NO", which stays
        ' "NO" until a successful login resets it.
        If IdentifyUser_GetMsg = "SI" Then
            Dim UserWin As String = GetMyIdentity_UserName()
            Dim PM As New Permessi(Conv(UserWin, VariantType.String, ""))
            If PM.Exist = False Then
                Dim StrMsg As String = ""
                StrMsg = StrMsg & "Utente '" & UserWin & "' non presente nella tabella AN_UTENTE" & vbCrLf & vbCrLf
                StrMsg = StrMsg & "Per evitare di inserire sempre la password è possibile creare un utente AlriNo con lo stesso nome dell'Account Windows e attivare l'opzione 'Autenticazione Windows'" & vbCrLf
                GlobalF35.Wpf_MessageBox(StrMsg)
            End If
        End If

        Dim XLog As New Log("Closed")

        Try
            Dim Ch As New ChUser
            MainBorder.Opacity = 0.66
            ' A successful login reloads the whole user sequence through CaricaUtente; a cancel
            ' leaves the current permissions unchanged.
            If Ch.ShowDialog() = True Then
                CaricaUtente()
                IdentifyUser_GetMsg = ""
            Else
                ' Only an empty state moves to "SI", so the hint can appear at most once per run
                ' of cancels.
                If IdentifyUser_GetMsg = "" Then
                    IdentifyUser_GetMsg = "SI"
                Else
                    IdentifyUser_GetMsg = "NO"
                End If
            End If
            MainBorder.Opacity = 1
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Changes company. On success SetAzienda reloads everything and the config path is remembered
    ''' for this installation folder; the licence is checked again whatever the dialog returned.
    ''' </summary>
    Private Sub IdentifyEnterprise(sender As Object, e As RoutedEventArgs)

        Dim XLog As New Log("Closed")
        Dim Ch As New ChEnterprise
        Ch.Owner = Me
        MainBorder.Opacity = 0.66
        If Ch.ShowDialog() = True Then
            SetAzienda()

            ' New_SetMe reads this value at the next start, so that start reopens the chosen
            ' company.
            Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "ConfigFile_" & APPLICATION_PATH, APPLICATION_CONFIG)
        End If
        MainBorder.Opacity = 1

        'Verifica coerenza licenza
        GeaPRM.VerifyPREMIUMLicToWebServices(True)

    End Sub
    ''' <summary>
    ''' Edits the company profile, for administrators only. On OK it saves the configuration,
    ''' updates the company label and refreshes the licence display.
    ''' </summary>
    Private Sub ConfigDatiAnag()

        Try
            If CN_GlobalConnection IsNot Nothing Then
                Dim PM As New Permessi(GBLUSER_NAME)
            End If
        Catch ex As Exception
        End Try

        ' CaricaImpostazioni also calls this method, so a user who is not an administrator cannot
        ' edit the profile even from the first-run loop and just sees the message.
        If GBLUSER_ADMIN = True Then
            'Si può utilizzare
        Else
            'Solo Admin
            Messaggio("Operazione consentita solo agli amministratori")
            Exit Sub
        End If

        Dim OD As New CompanySettingsWindow
        MainBorder.Opacity = 0.66
        ' Nothing is saved when the dialog is cancelled.
        If OD.ShowDialog() = True Then
            SalvaConfigurazione()
            LabelAzienda.Text = COMPANY_NAME
            VisualizzaLicenza()
        End If
        MainBorder.Opacity = 1
    End Sub
    Private Sub SalvaConfigurazione()
        SaveConfig()
    End Sub
    Private Sub ConfigImpostazioni()

        GarroNor.ALRINO.Configurazione_AlriNo(False)

    End Sub
    Private Sub ConfigAttivaPP()
        GeaForm.AttivaPremiumPack()
        VisualizzaLicenza()
    End Sub
    Private Sub ConfigRegistrazione()

        GeaForm.VerificaCodiceIdentificazione_EseguiRegistrazione()

    End Sub
    ''' <summary>
    ''' Creates a new company from a template database and a copy of the current configuration, then
    ''' ends the process. It requires premium, administrator rights, and either the clone option or
    ''' a valid identification code.
    ''' </summary>
    Private Sub CreaNuovaAzienda()

        'Verifica Livello Funzione
        If GeaPRM.IsPremiumVersion(False, True, "CreaNuovaAzienda") = False Then Exit Sub

        ' Administrators still need the clone option or a valid identification code; others are
        ' refused outright.
        If GBLUSER_ADMIN = True Then
            If VENDOR_GEANETCLONE = True Or GeaPRM.IsValid_CodiceIdentificazione = True Then
            Else
                Messaggio("Operazione non consentita" & vbCrLf & "Inserire il Codice di Identificazione")
                Exit Sub
            End If
        Else
            Messaggio("Operazione consentita solo agli amministratori")
            Exit Sub
        End If

        ' The input box defaults to the current company name, which already exists, so the check
        ' below rejects it unless it is changed.
        Dim WAziendaCreare As String = GlobalF35.Wpf_InputBox("Nome Azienda da creare", "", COMPANY_NAME)
        If WAziendaCreare = "" Then Exit Sub

        ' For example, the name "Beta" gives DATI\CONFIG_Beta.XML as the new config file and
        ' DATI_Beta as the data folder.
        Dim WNomeFileConfig As String = APPLICATION_PATH & "\DATI\CONFIG_" & WAziendaCreare & ".XML"
        If IOExist(WNomeFileConfig) = True Then
            Messaggio("Azienda già esistente")
            Exit Sub
        End If

        Dim DB_Vuoti_Zip As String = APPLICATION_PATH & "\DB_Vuoti.zip"
        Dim NewDB As String = APPLICATION_PATH & "\AZIENDA_VUOTO.MDB"

        Dim NewCompanyDirectory As String = APPLICATION_PATH & "\DATI_" & WAziendaCreare
        Dim NewDBName As String = NewCompanyDirectory & "\AZIENDA.MDB"

        Dim NewDBSQL As String = APPLICATION_PATH & "\AZIENDA_VUOTO.mdf" 'MSSql
        Dim NewLDBSQL As String = APPLICATION_PATH & "\AZIENDA_VUOTO_log.ldf" 'MSSql

        Dim NewDBNameSQL As String = NewCompanyDirectory & "\AZIENDA.mdf" 'MSSql
        Dim NewLDBNameSQL As String = NewCompanyDirectory & "\AZIENDA_log.ldf" 'MSSql

        ' A database is provisioned only when the company folder does not exist yet; if it does,
        ' the current connection string is kept and copied into the new configuration.
        If IOPathExist(NewCompanyDirectory) = False Then
            ' First choice: the zip of empty databases, used only when the zip library is also
            ' present; unzipping points the connection at an Access file in the new folder.
            If IOExist(DB_Vuoti_Zip) = True And IOExist(APPLICATION_PATH & "\ICSharpCode.SharpZipLib.dll") = True Then
                Dim WResult As Integer
                WResult = DorroVo.Zip.Unzip(DB_Vuoti_Zip, NewCompanyDirectory, "")
                ' Unzip returns 0 on success; any other value aborts with a message before any
                ' configuration changes.
                If WResult = 0 Then
                    APPLICATION_DBCONNSTRING = "Provider=Microsoft.Jet.OleDb.4.0;Data Source=" & NewDBName & ";"
                    APPLICATION_DBNAME = NewDBName
                Else
                    Messaggio(DB_Vuoti_Zip & vbCrLf & "Operazione fallita")
                    Exit Sub
                End If
            Else
                ' Second choice: copy the empty Access template.
                If IOExist(NewDB) = True Then
                    IOFileCopy(NewDB, NewDBName, True)
                    APPLICATION_DBCONNSTRING = "Provider=Microsoft.Jet.OleDb.4.0;Data Source=" & NewDBName & ";"
                    APPLICATION_DBNAME = NewDBName
                Else
                    ' Third choice: copy the SQL data and log files and attach them through
                    ' LocalDB; with none of the three templates the method stops.
                    If IOExist(NewDBSQL) = True Then
                        IOFileCopy(NewDBSQL, NewDBNameSQL, True)
                        IOFileCopy(NewLDBSQL, NewLDBNameSQL, True)
                        ' The connection string attaches the copied file rather than naming a
                        ' server database.
                        APPLICATION_DBCONNSTRING = "Provider=SQLOleDb.1;Server=(LocalDB)\v11.0; Integrated Security=true;AttachDBFilename=" & NewDBNameSQL & ";Current Language=English;"
                        APPLICATION_DBNAME = NewDBNameSQL
                    Else
                        Messaggio(DB_Vuoti_Zip & "," & NewDB & " " & Traduci("mancanti"))
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' COMPANY_NAME is changed before SaveConfig, so the new configuration is saved under the
        ' new name with the new database settings.
        COMPANY_NAME = WAziendaCreare
        If IOExist(WNomeFileConfig) = False Then
            ' The current configuration is copied first and then saved with the updated globals,
            ' so every other setting is inherited from the company that was open.
            IOFileCopy(APPLICATION_CONFIG, WNomeFileConfig, True)
            APPLICATION_CONFIG = WNomeFileConfig
            SaveConfig()
        End If
        ' The process ends so the next start loads the new company.
        Messaggio(Traduci("Operazione eseguita correttamente") & vbCrLf & APPLICATION_NAME & " " & Traduci("verrà terminato"))
        End

    End Sub
#Region "TreeView1"


    ''' <summary>
    ''' Collapses and expands act only on top-level groups; nested items keep their state.
    ''' </summary>
    Public Sub TreeView1_CollapseAll()
        Dim ITM1 As New TreeViewItem
        For Each ITM1 In TreeView1.Items
            ITM1.IsExpanded = False
        Next
    End Sub
    Public Sub TreeView1_ExpandAll()
        Dim ITM1 As New TreeViewItem
        For Each ITM1 In TreeView1.Items
            ITM1.IsExpanded = True
        Next
    End Sub
    ''' <summary>
    ''' Builds the module tree for the current mode: one group for PDA, one for external users,
    ''' three for Start and the full list otherwise. The groups appear in call order.
    ''' </summary>
    Public Sub CreaTreeview()

        TreeView1.Items.Clear()
        ' PDA mode is checked before external-user mode, so when both flags are set only the PDA
        ' group is built.
        If APPLICATION_ISPDA = True Then
            CaricaAddInModule(Traduci("Palmari (PDA)"), "TALVARIX")
            TreeView1_ExpandAll()
        Else
            If APPLICATION_ISEXTERNALUSER = True Then
                CaricaAddInModule(Traduci("I Miei Documenti"), "BradaLio")
                TreeView1_ExpandAll()
            Else
                ' The edition check ignores case, matching the "Start" value set by New_SetMe and
                ' CaricaImpostazioni.
                If UCase(APPLICATION_NAME_VERSION) = "START" Then
                    CaricaAddInModule(Traduci("Archivi"), "ALRINO")
                    CaricaAddInModule(Traduci("Vendite"), "MelviRo")
                    CaricaAddInModule(Traduci("Acquisti"), "BelneNor")
                    TreeView1_ExpandAll()
                Else
                    CaricaAddInModule(Traduci("Autofficina"), "DRATAVIO_Autoff")
                    CaricaAddInModule("POS", "DRATAVIO_POS")
                    CaricaAddInModule("P1", "DRATAVIO_Person1")
                    CaricaAddInModule(Traduci("Archivi"), "ALRINO")
                    CaricaAddInModule(Traduci("Vendite"), "MelviRo")
                    CaricaAddInModule(Traduci("Acquisti"), "BelneNor")
                    CaricaAddInModule(Traduci("Contabilità"), "SelnoMex")
                    CaricaAddInModule(Traduci("Magazzino"), "MineLia")
                    CaricaAddInModule(Traduci("MRP - Produzione"), "QuaroBex")
                    CaricaAddInModule(Traduci("CRM - Relazioni Commerciali"), "JALNOREN")
                    CaricaAddInModule(Traduci("CPM - Controllo Gestione"), "MineRel")
                    CaricaAddInModule(Traduci("HRM - Risorse Umane"), "ObsaTor")
                    CaricaAddInModule(Traduci("PDA - Palmari"), "TALVARIX")
                    CaricaAddInModule(Traduci("Stakeholder"), "BradaLio")
                    CaricaAddInModule(Traduci("Utilità Database"), "BRIREVIO")
                    CaricaAddInModule("P2", "DRATAVIO_Person2")
                    CaricaAddInModule(Traduci("Grande Distribuzione"), "DRATAVIO_GrDis")
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Loads one module's commands: the base module comes from ALRINO.EXE, and every other module
    ''' from its DLL in the application folder. The module instance supplies its WPF commands, which
    ''' CaricaAddInModule_AggiungiMenu turns into a tree group.
    ''' </summary>
    Public Sub CaricaAddInModule(ByVal LabelMenu As String, ByVal NomeAddIn As String)

        Dim DRATAVIO_Command As Global_AddInModule_Command() = Nothing

        Dim PathFile As String
        PathFile = GetAPPLICATION_PATH() & "\" & NomeAddIn & ".DLL"
        ' The base module test ignores case, and its file is looked up under GetAPPLICATION_PATH.
        If UCase(NomeAddIn) = "ALRINO" Then PathFile = GetAPPLICATION_PATH() & "\ALRINO.EXE"
        Try
            Dim DLL_Assembly As System.Reflection.Assembly
            DLL_Assembly = LoadAssembly(PathFile)
            Dim DLL_Type As String = IOFileProperty_NameWithoutExt(PathFile)
            If UCase(NomeAddIn) = "ALRINO" Then
                DLL_Type = "AlriNo.DRATAVIO_AlriNo"
            Else
                If NomeAddIn = "GarroNor" Then
                    DLL_Type = DLL_Type & ".DRATAVIO_GeaForm"
                Else
                    DLL_Type = DLL_Type & "." & DLL_Type
                End If
            End If
            Dim AddInType As Type = DLL_Assembly.GetType(DLL_Type)
            Dim iBF_AddInModule1 As iBF_AddInModule = CType(Activator.CreateInstance(AddInType), iBF_AddInModule)
            ' Any failure to load, resolve or create the module leaves DRATAVIO_Command as Nothing.
            ' AggiungiMenu then adds no node, so a missing DLL drops that group from the tree
            ' without notice.
            DRATAVIO_Command = iBF_AddInModule1.GetMenu_Wpf(Nothing)
        Catch ex As Exception
            ' Only a failure of the base module is reported, with advice for LAN installs and
            ' local copies.
            If UCase(NomeAddIn) = "ALRINO" Then
                Dim W_ALERT_MSG As String
                W_ALERT_MSG = "Non è stato possibile caricare il Modulo base" & vbCrLf
                W_ALERT_MSG = W_ALERT_MSG & "Se si usa il Framework 4.0 o successivo in configurazione LAN deve essere usato il metodo Unsafe" & vbCrLf
                W_ALERT_MSG = W_ALERT_MSG & "In alternativa è possibile copiare la cartella dell'applicazione su disco  locale." & vbCrLf
                Messaggio(W_ALERT_MSG)
            End If
        End Try

        CaricaAddInModule_AggiungiMenu(LabelMenu, NomeAddIn, DRATAVIO_Command)

    End Sub
    ''' <summary>
    ''' Builds a top-level group: a header with an optional icon and a wrapping caption, handlers
    ''' for hover, expand and command execution, and the command nodes added by GlobalF35.
    ''' </summary>
    Public Sub CaricaAddInModule_AggiungiMenu(ByVal LabelMenu As String, ByVal NomeAddIn As String, ByVal DRATAVIO_Command As Global_AddInModule_Command())

        ' A module that failed to load passes Nothing and gets no group.
        If DRATAVIO_Command Is Nothing Then Exit Sub

        Dim ITM As New TreeViewItem

        Dim TreeViewItemStackPanel As New StackPanel
        TreeViewItemStackPanel.Orientation = System.Windows.Controls.Orientation.Horizontal
        TreeViewItemStackPanel.Margin = New Thickness(2, 1, 0, 1)
        AddHandler TreeViewItemStackPanel.MouseEnter, AddressOf MouseEnter_TreeViewItem
        AddHandler TreeViewItemStackPanel.MouseLeave, AddressOf MouseLeave_TreeViewItem
        AddHandler TreeViewItemStackPanel.KeyDown, AddressOf ExpandCollapseTree
        AddHandler TreeViewItemStackPanel.MouseLeftButtonUp, AddressOf ExpandCollapseTree

        ' The icon is the PNG named like the module in the application folder, drawn at 32 by 32
        ' with a black drop shadow; without the file only the caption appears.
        Dim FileImmagine As String = APPLICATION_PATH & "\" & NomeAddIn & ".png"
        If IOExist(FileImmagine) = True Then
            Dim NewIMG As System.Windows.Controls.Image = GlobalF35.Wpf_CreaImagine(FileImmagine, 32, 32)
            If NewIMG Is Nothing = False Then
                Dim ds1 As New DropShadowEffect()
                ds1.Color = Colors.Black
                NewIMG.Effect = ds1
                TreeViewItemStackPanel.Children.Add(NewIMG)
            End If
        End If
        Dim TextBlock1 As New TextBlock
        TextBlock1.TextWrapping = TextWrapping.Wrap
        TextBlock1.Margin = New Thickness(10, 8, 10, 8)
        TextBlock1.Text = LabelMenu
        TreeViewItemStackPanel.Children.Add(TextBlock1)

        ITM.Header = TreeViewItemStackPanel
        ' The style comes from the application resources under "SimpleTreeItemStyle".
        ITM.Style = Application.Current.Resources("SimpleTreeItemStyle")
        ITM.FontWeight = FontWeights.Bold
        ' Enter goes through PreClickTree and left-click straight to ClickTree; the header panel
        ' has its own handlers that toggle expansion.
        AddHandler ITM.KeyDown, AddressOf PreClickTree
        AddHandler ITM.MouseLeftButtonUp, AddressOf ClickTree
        AddHandler ITM.MouseEnter, AddressOf MouseEnter_TreeViewItem
        AddHandler ITM.MouseLeave, AddressOf MouseLeave_TreeViewItem

        ' Wpf_TreeView_AddNode returns the item to add and may return Nothing, in which case the
        ' group is left out.
        ITM = GlobalF35.Wpf_TreeView_AddNode(ITM, DRATAVIO_Command, LabelMenu, NomeAddIn, Nothing, False, System.Windows.Media.Brushes.LightGray)

        If ITM Is Nothing = False Then
            TreeView1.Items.Add(ITM)
        End If

    End Sub
    Private Sub MouseEnter_TreeViewItem(ByVal sender As Object, ByVal e As RoutedEventArgs)
        GlobalF35.Wpf_MouseEnter_TreeViewItem(sender, Colors.DarkRed)
    End Sub
    Private Sub MouseLeave_TreeViewItem(ByVal sender As Object, ByVal e As RoutedEventArgs)
        GlobalF35.Wpf_MouseLeave_TreeViewItem(sender)
    End Sub
    ''' <summary>
    ''' Only the Return key runs the command; every other key is ignored here.
    ''' </summary>
    Private Sub PreClickTree(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Return Then
            ClickTree(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Runs the selected command and records it among the recent ones. Group nodes, whose tags have
    ''' no dot, do nothing.
    ''' </summary>
    Private Sub ClickTree(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try

            ' SelectedItem is used instead of sender, because the handler sits on the group item
            ' and clicks on child items bubble up to it.
            Dim ITM As TreeViewItem = TreeView1.SelectedItem
            ' InStr returns 0 when there is no dot, so only "Module.Form" tags proceed.
            Dim PP As Integer = InStr(ITM.Tag, ".")
            If PP > 0 Then
                Try
                    AggiungiAlRegistry(ITM.Tag, ITM.Header)
                    EseguiComando(ITM.Tag)
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Toggles the selected item and gives each of its direct children the same state: a collapsed
    ''' group expands together with all its children. Errors, such as having nothing selected, are
    ''' ignored.
    ''' </summary>
    Private Sub ExpandCollapseTree(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Try
            Dim ITM As TreeViewItem = TreeView1.SelectedItem
            Dim WExpand As Boolean = True
            ' The new state is the opposite of the selected item's current state.
            If ITM.IsExpanded = True Then WExpand = False
            ITM.IsExpanded = WExpand
            For Each ITM_1 As TreeViewItem In ITM.Items
                ITM_1.IsExpanded = WExpand
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Runs a "Module.Form" command by loading the module, creating its entry type and calling
    ''' StartForm. A tag without a dot does nothing; any failure is reported as a developer error
    ''' with the exception message.
    ''' </summary>
    Public Sub EseguiComando(ByVal Comando As String)

        Dim PP As Integer = InStr(Comando, ".")
        If PP > 0 Then
            ' The split is at the first dot. Example: "ALRINO.ANAG11" gives module "ALRINO" and
            ' form "ANAG11". Any further dots stay in the form name.
            Dim NomeAddIn As String = Mid(Comando, 1, PP - 1)
            Dim FormCmd As String = Mid(Comando, PP + 1)
            Dim PathFile As String
            PathFile = APPLICATION_PATH & "\" & NomeAddIn & ".DLL"
            If UCase(NomeAddIn) = "ALRINO" Then PathFile = GetAPPLICATION_PATH() & "\ALRINO.EXE"
            Try
                Dim DLL_Assembly As System.Reflection.Assembly
                DLL_Assembly = LoadAssembly(PathFile)
                Dim DLL_Type As String = IOFileProperty_NameWithoutExt(PathFile)
                ' The type name is resolved the same way in StartForm, CaricaAddInModule and here:
                ' "AlriNo.DRATAVIO_AlriNo" for the executable, "GarroNor.DRATAVIO_GeaForm", and
                ' otherwise "Name.Name" (e.g. MelviRo.MelviRo). Change all three together.
                If UCase(NomeAddIn) = "ALRINO" Then
                    DLL_Type = "AlriNo.DRATAVIO_AlriNo"
                Else
                    ' This comparison is case sensitive, while the ALRINO test uses UCase. A
                    ' module called "garronor" would get the "Name.Name" type.
                    If NomeAddIn = "GarroNor" Then
                        DLL_Type = DLL_Type & ".DRATAVIO_GeaForm"
                    Else
                        DLL_Type = DLL_Type & "." & DLL_Type
                    End If
                End If
                ' GetType returns Nothing for an unknown name; the resulting exception lands in
                ' the Catch below.
                Dim AddInType As Type = DLL_Assembly.GetType(DLL_Type)
                Dim iBF_AddInModule1 As iBF_AddInModule = CType(Activator.CreateInstance(AddInType), iBF_AddInModule)
                iBF_AddInModule1.StartForm(FormCmd, "", Nothing)
                Dim XLog As New Log("Start " & FormCmd & " in " & NomeAddIn)
            Catch ex As Exception
                ' The message suggests rebuilding the application, and the exception text is
                ' appended to it.
                Dim EL As New Errore
                EL.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, "Comando non eseguito. Potrebbe essere necessario ricompilare l'applicazione. " & vbCrLf & ex.Message)
            End Try
        End If

    End Sub
#End Region
#Region "Registry"
    '---------------------------------------------------
    ' REGISTRY
    '---------------------------------------------------
    Public Sub AggiungiAlRegistry(ByVal Tag As String, ByVal Header As TextBlock)

        ' Keeps a most-recent-first list in six registry slots, each holding "tag<TAB>caption". An
        ' entry already in any slot leaves the list unchanged.
        Try
            Dim Esegui As String = Conv(Tag & vbTab & Header.Text, VariantType.String, "")
            Dim ComandoLetto As String = ""
            Dim ii As Integer = 0
            ' First pass: any exact match anywhere in the six slots ends the method without
            ' reordering.
            For ii = 1 To 6
                ComandoLetto = Conv(Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "BaseMenuWpf_Command" & ii), VariantType.String, "")
                'Se già presente nessuna azione
                If ComandoLetto = Esegui Then
                    Exit Sub
                End If
            Next
            ' Second pass: each slot receives the value carried from the slot above, and its old
            ' value is carried down. For example, slots A, B, C with new entry X become X, A, B,
            ' C. With all six full, the old sixth value is dropped.
            For ii = 1 To 6
                ComandoLetto = Conv(Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "BaseMenuWpf_Command" & ii), VariantType.String, "")
                Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "BaseMenuWpf_Command" & ii, Esegui)
                If ComandoLetto = "" Then Exit For
                If ComandoLetto = Esegui Then Exit For
                Esegui = ComandoLetto
            Next
        Catch ex As Exception

        End Try

        ' The buttons are refreshed right away, so the new entry shows as the first shortcut.
        CatturaDalRegistry()

    End Sub
    Public Sub CatturaDalRegistry()

        'Legge i collegamenti recenti
        Try

            ' Fills Cmd1 to Cmd5 from slots 1 to 5; slot 6 is stored but never shown. An empty
            ' slot hides its button; otherwise the tag is the text before the tab and the tooltip
            ' the text after it.
            Dim ii As Integer = 0
            Dim LinkStr As String = ""
            For ii = 1 To 5
                LinkStr = Conv(Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "BaseMenuWpf_Command" & ii), VariantType.String, "")
                Dim BtnLink As System.Windows.Controls.Button = Nothing
                Select Case ii
                    Case 1 : BtnLink = Cmd1
                    Case 2 : BtnLink = Cmd2
                    Case 3 : BtnLink = Cmd3
                    Case 4 : BtnLink = Cmd4
                    Case 5 : BtnLink = Cmd5
                End Select
                BtnLink.Visibility = Visibility.Visible

                ' A hidden button still gets an empty tag and tooltip from the empty string.
                If LinkStr = "" Then BtnLink.Visibility = Visibility.Hidden
                BtnLink.Tag = CampoMemoRigaColonna(LinkStr, 1, 1, vbTab)
                BtnLink.ToolTip = CampoMemoRigaColonna(LinkStr, 1, 2, vbTab)

                ' The text before the first "." in the tag names the module, and that name picks
                ' the button icon. Tags without a dot fall back to RentaRen.png.
                Dim NomeAddin As String = "RentaRen"
                Dim PP As Integer = InStr(BtnLink.Tag, ".")
                If PP > 0 Then
                    NomeAddin = Mid(BtnLink.Tag, 1, PP - 1)
                End If

                ' When the icon exists, the button's template becomes a bare 32 by 32 image, so
                ' the button shows only the module icon.
                Dim FileImmagine As String = APPLICATION_PATH & "\" & NomeAddin & ".png"
                If IOExist(FileImmagine) = True Then
                    ' BitmapImage
                    Dim logo As New BitmapImage()
                    logo.BeginInit()
                    logo.UriSource = New Uri(FileImmagine)
                    logo.EndInit()
                    ' create template
                    Dim factoryImage As New FrameworkElementFactory(GetType(System.Windows.Controls.Image))
                    factoryImage.SetValue(System.Windows.Controls.Image.SourceProperty, logo)
                    factoryImage.SetValue(FrameworkElement.HeightProperty, Convert.ToDouble(32))
                    factoryImage.SetValue(FrameworkElement.WidthProperty, Convert.ToDouble(32))
                    ' The template's visual tree is the image alone, without any content
                    ' presenter.
                    Dim factoryImageTemplate As ControlTemplate = New ControlTemplate
                    factoryImageTemplate.VisualTree = factoryImage
                    BtnLink.Template = factoryImageTemplate
                End If

            Next

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' The shortcut buttons run their stored tag directly, without AggiungiAlRegistry, so clicking
    ''' a recent entry does not reorder the list.
    ''' </summary>
    Private Sub Cmd1_Click(sender As Object, e As RoutedEventArgs) Handles Cmd1.Click
        EseguiComando(Cmd1.Tag)
    End Sub
    Private Sub Cmd2_Click(sender As Object, e As RoutedEventArgs) Handles Cmd2.Click
        EseguiComando(Cmd2.Tag)
    End Sub
    Private Sub Cmd3_Click(sender As Object, e As RoutedEventArgs) Handles Cmd3.Click
        EseguiComando(Cmd3.Tag)
    End Sub
    Private Sub Cmd4_Click(sender As Object, e As RoutedEventArgs) Handles Cmd4.Click
        EseguiComando(Cmd4.Tag)
    End Sub
    Private Sub Cmd5_Click(sender As Object, e As RoutedEventArgs) Handles Cmd5.Click
        EseguiComando(Cmd5.Tag)
    End Sub

#End Region

    Private Sub ShowAssTelef(sender As Object, e As RoutedEventArgs)
        ShowServizi_AssTelef()
    End Sub
    Private Sub ShowAssEMail(sender As Object, e As RoutedEventArgs)
        ShowServizi_AssEmail()
    End Sub
    Private Sub ShowForum(sender As Object, e As RoutedEventArgs)
        ShowServizi_Forum()
    End Sub
    Private Sub ShowBlog(sender As Object, e As RoutedEventArgs)
        ShowServizi_BLOG()
    End Sub
    Private Sub ShowNews(sender As Object, e As RoutedEventArgs)
        ExecuteWinCmd(W_URL_LASTINFO)
    End Sub
    ''' <summary>
    ''' Opens the remote news page externally and marks the event handled, so the hyperlink does not
    ''' navigate inside the window.
    ''' </summary>
    Private Sub OnNavigationRequest_VediNovita(sender As Object, e As System.Windows.Navigation.RequestNavigateEventArgs)
        ShowNews(Me, Nothing)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Searches the vendor's help pages through a web search limited to that site; an empty box
    ''' only shows a message.
    ''' </summary>
    Private Sub CercaSuHelpAlriNo(sender As Object, e As RoutedEventArgs)

        Dim StrRicerca As String = TextCercaSuHelpAlriNo.Text
        StrRicerca = Conv(StrRicerca, VariantType.String, "")
        If StrRicerca = "" Then
            Messaggio("Inserire l'argomento che si desidera ricercare")
            Exit Sub
        End If

        ' The search text is escaped, so spaces and symbols reach the query intact.
        Dim StrCmd As String = "https://www.google.it/search?hl=it&as_sitesearch=" & VENDOR_SITE & "/help&q=" & Uri.EscapeDataString(StrRicerca)
        ExecuteWinCmd(StrCmd)

    End Sub

    ''' <summary>
    ''' Adds this session's minutes to the persistent usage counter that DownLoad_SONDAGGIO uses to
    ''' time polls.
    ''' </summary>
    Public Sub Closing_SaveUsedTime()

        'Salva il tempo di uso del programma a fine utilizzo
        Try
            ' Measured from the window's creation time, so a session from 09:00 to 10:30 adds 90
            ' minutes.
            Dim X As TimeSpan = Now - W_TimeAccess
            Dim N_TotalMinutes As Long = Conv(X.TotalMinutes, VariantType.Long, "")
            ' A negative span (the clock moved back) or one above 600 minutes counts as 10. For
            ' example, a window left open for 12 hours, 720 minutes, adds only 10.
            If N_TotalMinutes < 0 Then N_TotalMinutes = 10
            If N_TotalMinutes > 600 Then N_TotalMinutes = 10
            APPLICATION_COUNTER_USEDTIME += Conv(N_TotalMinutes, VariantType.Integer, "")

            ' The total is reset to 0 if it falls below 0 or exceeds 9999999.
            If APPLICATION_COUNTER_USEDTIME < 0 Then APPLICATION_COUNTER_USEDTIME = 0
            If APPLICATION_COUNTER_USEDTIME > 9999999 Then APPLICATION_COUNTER_USEDTIME = 0
            ' Only this one variable is written to the configuration.
            Gea.SaveConfig_SoloUnaVariabile("APPLICATION_COUNTER_USEDTIME", APPLICATION_COUNTER_USEDTIME)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Takes a periodic local backup when the window closes, only for administrators, only when the
    ''' due date has arrived, and only for Access-like databases. A copy is made, the old zip is
    ''' kept as OldBackup.zip, the new zip is written, and the next due date is set from the year's
    ''' document count.
    ''' </summary>
    Public Sub Closing_BackupDatabase()

        Try

            ' Databases reached through the vendor's hosted database service are never backed up
            ' here.
            If InStr(UCase(APPLICATION_DBCONNSTRING), "://WWW.VENDOR.EXAMPLE/DBSERVICE.ASMX") > 0 Then Exit Sub

            Dim WNomeAzienda As String = GetCOMPANY_NAME()

            Dim DirBack As String = GetAPPLICATION_DBPATH() & "\Backup\" & WNomeAzienda
            ' On a developer station the backups go to a fixed temp folder instead of the database
            ' folder.
            If GeaPRM.IsDeveloperStation Then DirBack = "C:\temp\Backup\" & WNomeAzienda

            ' Only administrators trigger a backup.
            If ClsB_Base.Global.GetGBLUSER_ADMIN = True Then

                ' The comparison uses the date without the time, so the backup runs at the first
                ' close on or after the due day.
                If Now.Date >= Gea.GBL_DATA_PROX_BACKUP Then

                    ' Any other database type skips the whole backup, splash screen included.
                    If DBFunct.GetTipo_IsAccessLike = True Then

                        'Create Backup folder
                        IOPathCreate(DirBack)

                        Dim W_SplashScreen As Info = New Info
                        W_SplashScreen.IsSplashScreen = True
                        W_SplashScreen.LabelCaricamento.Text = "Non spegnere il PC"
                        W_SplashScreen.Show()
                        W_SplashScreen.txtCompanyVendor.Text = "Sto eseguendo copie locali dei dati ma esse sono da considerare" & vbCrLf
                        W_SplashScreen.txtCompanyVendor.Text = W_SplashScreen.txtCompanyVendor.Text & "NON sostitutive di quelle pianificate dall'amministratore" & vbCrLf & vbCrLf

                        Dim BKDBNAME As String = DirBack & "\AZIENDA.MDB"
                        Try

                            ' A connection string starting "WS;" downloads the database from the
                            ' service into AZIENDA_<name>.MDB; otherwise the current database file
                            ' is copied under its own name.
                            If Mid(APPLICATION_DBCONNSTRING, 1, 3) <> "WS;" Then
                                W_SplashScreen.txtCompanyVendor.Text = W_SplashScreen.txtCompanyVendor.Text & "Copia locale in corso .."
                                Wait(0.1)
                                Dim CurDB As String = DBFunct.GetDatabaseFileName
                                BKDBNAME = DirBack & "\" & IOFileProperty_Name(CurDB)
                                IOKill(BKDBNAME, True, True)
                                IOFileCopy(CurDB, BKDBNAME, True)
                            Else
                                W_SplashScreen.txtCompanyVendor.Text = W_SplashScreen.txtCompanyVendor.Text & "Download Database in corso .."
                                Wait(0.1)
                                ' The service database name is read between "NOMEDB=" and the next
                                ' ";".
                                Dim WServiceDBName As String = GetStringBetween(APPLICATION_DBCONNSTRING, "NOMEDB=", ";")
                                WServiceDBName = "AZIENDA_" & WServiceDBName & ".MDB"
                                BKDBNAME = DirBack & "\" & WServiceDBName
                                IOKill(BKDBNAME, True, True)
                                Dim WRisultatoDownload As String = GarroNor.ALRINO.Tools_BackupAccessFromDbService(APPLICATION_DBCONNSTRING, BKDBNAME)
                                If WRisultatoDownload <> "" Then
                                    Messaggio(WRisultatoDownload)
                                    Exit Sub
                                End If
                            End If

                        Catch ex As Exception
                            Messaggio("Il database non può essere copiato nella cartella di backup" & vbCrLf & "Operazione fallita")
                            Exit Sub
                        End Try

                        'Rinomina il vecchio file con Old
                        Dim BKZip As String = DirBack & "\Backup.zip"
                        Dim BKOld As String = DirBack & "\OldBackup.zip"
                        ' Only two archives are kept: the previous Backup.zip replaces
                        ' OldBackup.zip before the new zip is written.
                        If IOExist(BKZip) = True Then
                            Try
                                W_SplashScreen.txtCompanyVendor.Text = W_SplashScreen.txtCompanyVendor.Text & " V" & vbCrLf & "Sto spostando Backup.zip in OldBackup.zip .."
                                Wait(0.1)
                                IOKill(BKOld, True, True)
                                IOFileRename(BKZip, BKOld)
                            Catch ex As Exception
                                Messaggio("La vecchia copia non può essere rinominata" & vbCrLf & "Operazione fallita")
                                Exit Sub
                            End Try
                        End If

                        'Zippa il file appena creato
                        Dim WFase As Integer = 0
                        Try
                            W_SplashScreen.txtCompanyVendor.Text = W_SplashScreen.txtCompanyVendor.Text & " V" & vbCrLf & "Compressione database in Backup.zip .."
                            Wait(0.1)
                            WFase = 1
                            ' The copied database is compressed into Backup.zip.
                            DorroVo.Zip.ZipFile(BKZip, BKDBNAME, 6, 0, "")
                        Catch ex As Exception
                            Messaggio("Il database non può essere copiato " & WFase & vbCrLf & "Operazione fallita")
                            Exit Sub
                        End Try

                        Try
                            W_SplashScreen.txtCompanyVendor.Text = W_SplashScreen.txtCompanyVendor.Text & " V" & vbCrLf & "Definizione data prossima copia .."
                            Wait(0.1)
                            ' The next backup is due in 7 days for more than 1000 documents in the
                            ' last year, 15 days for more than 500, and 30 otherwise; for example,
                            ' 700 documents gives 15 days. A sum of zero is recounted from the
                            ' database.
                            Dim WNumDoc As Integer = GBL_TOTALI_NUMORD_ULTIMOANNO + GBL_TOTALI_NUMDDT_ULTIMOANNO + GBL_TOTALI_NUMFAT_ULTIMOANNO + GBL_TOTALI_NUMFF_ULTIMOANNO
                            If WNumDoc = 0 Then WNumDoc = CalcolaDocumentiUltimoAnno(Now.Date)
                            ' Boundaries are strict: exactly 1000 gives 15 days and exactly 500
                            ' gives 30.
                            Select Case WNumDoc
                                Case Is > 1000
                                    GBL_DATA_PROX_BACKUP = Now.AddDays(7)
                                Case Is > 500
                                    GBL_DATA_PROX_BACKUP = Now.AddDays(15)
                                Case Else
                                    GBL_DATA_PROX_BACKUP = Now.AddDays(30)
                            End Select
                            SaveConfig_SoloUnaVariabile("GBL_DATA_PROX_BACKUP", GBL_DATA_PROX_BACKUP)
                        Catch ex As Exception

                        End Try

                        W_SplashScreen.Close()

                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>The Start edition is the one the registration names among the optional functions.</summary>
    Private Function Init_VerifyIfIsStartVersion() As Boolean
        ' The test ignores case and matches a substring, so any optional-functions text containing
        ' "start" in any case makes this True.
        Return InStr(UCase(Conv(APPLICATION_OPTIONAL_FUNCTION, VariantType.String, "")), "START") > 0
    End Function

    ''' <summary>Orders, delivery notes, invoices and supplier invoices dated in the year up to Data.</summary>
    Private Function CalcolaDocumentiUltimoAnno(ByVal Data As Date) As Integer
        ' Sums four counts, one per table and date column pair, over a one-year window: Data minus
        ' one year is excluded and Data itself is included.
        Dim Tot As Integer = 0
        Dim CN As Object = ApriConnection("")
        Try
            ' Each "table|column" string is split on "|" into the table name and its date column.
            For Each TD As String In {"OR_TESTATA|TO_DATAORD", "BO_TESTATA|TB_DATABOL", "FA_TFAT|TF_DATAFAT", "FF_TFAT|TF_DATAFAT"}
                Dim P() As String = TD.Split("|"c)
                ' Table and column names come from the fixed list above, and the two dates are
                ' bound as parameters in @p0, @p1 order.
                Dim CMD As Object = ApriCommand("SELECT COUNT(*) FROM " & P(0) & " WHERE " & P(1) & " > @p0 AND " & P(1) & " <= @p1", CN)
                For Each PV As Object() In {New Object() {"@p0", Data.AddYears(-1)}, New Object() {"@p1", Data}}
                    Dim Par As Object = CMD.CreateParameter()
                    Par.ParameterName = PV(0)
                    Par.Value = PV(1)
                    CMD.Parameters.Add(Par)
                Next
                ' Each scalar count is converted to Integer and added to the total.
                Tot += Conv(CMD.ExecuteScalar(), VariantType.Integer, "")
            Next
        Finally
            ' The connection is closed in Finally, so a failing query still releases it; the
            ' exception then propagates to the caller, where Closing_BackupDatabase's Try catches
            ' it.
            ChiudiConnection(CN)
        End Try
        Return Tot
    End Function

End Class
