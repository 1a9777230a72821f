' Edits the company profile in a WPF dialog: registry and tax data, e-mail sending parameters,
' business sector, database connection and license codes, plus a menu of maintenance utilities.
' The constructor builds the menus, fills the combos and copies global configuration values into
' the controls through AssociaControlli in BindGet mode. btnOk_Click validates the form, copies
' the controls back with BindSet, derives APPLICATION_DBNAME from the connection string and calls
' SaveConfig. Settings are held in module-level globals (COMPANY_*, APPLICATION_*, GBL_*), which
' several handlers read or change directly rather than through the form. Two fields steer the
' flow: one keeps the sector combo handler quiet during loading, and the other lets TestInvioEmail
' save without closing the window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.GlobForm
Imports ClsB_Base.Form
Imports ClsB_Base.DBFunct
Imports ClsB_Base.IO
Imports ClsB_Base.ToDoList
Imports ClsB_BaseUC
Imports LormeTo
Imports LormeTo.Gea
Imports LormeTo.GeaPRM
Imports GarroNor.GeaForm

''' <summary>
''' Dialog whose controls mirror global configuration values. DialogResult becomes True only after
''' btnOk_Click has validated and saved, and becomes False on Cancel.
''' </summary>
Public Class CompanySettingsWindow

    ''' <summary>
    ''' Stays False while the constructor loads values, so SelectionChanged events raised while
    ''' ComboConfigBase is filled or bound do not overwrite the GBL_ feature flags. It is set True
    ''' as the constructor's last step.
    ''' </summary>
    Private ModificaImpostazioniConfig As Boolean = False

    ''' <summary>
    ''' When True, btnOk_Click saves but returns before setting DialogResult, so the window stays
    ''' open. TestInvioEmail raises it around its own call.
    ''' </summary>
    Private btnOK_NON_USCIRE As Boolean = False

    ''' <summary>
    ''' Order matters here. Controls exist only after InitializeComponent, and the combos are filled
    ''' before AssociaControlli so that bound values can be selected in them.
    ''' ModificaImpostazioniConfig is raised only at the very end.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        ' Impostazione di base della Form
        SetWindow(Me, "Gestione Profilo - Dati Anagrafici", True)

        ' Verifica del Codice Identificativo
        VerificaCodiceIdentificazione()

        ' Assigned before the menu is built, because the Guida entry of that menu calls Help.
        VENDOR_SITE_HELP_PAGETOVIEW = "UTIL01"

        ' Creazione della Barra Menu
        CreaBarraMenu()

        ' Only the first company name and address lines are used. The second lines are hidden and
        ' the first ones widened to 465 to fill the space.
        UC_DatiAnag1.SetControl(True)           'UserControl Gruppi
        UC_DatiAnag1.TxtRagSoc2.Visibility = Visibility.Hidden
        UC_DatiAnag1.TxtIndi2.Visibility = Visibility.Hidden
        UC_DatiAnag1.TxtRagSoc.Width = 465
        UC_DatiAnag1.TxtIndi.Width = 465
        ' Radio index 0 means male and 1 means female. AssociaControlli relies on this order when
        ' it maps COMPANY_DITTAIND_SESSO.
        SetRadioButton_Sesso(UC_DI_Sesso)
        SetComboBox_EmailSecurityProtocol(ComboSecurityProtocol)
        ' The SSL box is hidden but still goes through both binding directions in
        ' AssociaControlli, so the user cannot change its value from this window.
        CheckBoxUsaSSL.Visibility = Visibility.Hidden

        ' Creazione Flags per selezionare Logo
        SuperTextLogo.SetControl(UCWPF_SuperText.TypeOfText.File, "Seleziona Logo", GlobalFileType.Immagine)
        SuperTextSkype.SetControl(UCWPF_SuperText.TypeOfText.Skype)


        ' The database, license and feature-code panels start locked. Only ModificaTutto unlocks
        ' them, and it shows a warning first.
        PanelDB.IsEnabled = False
        PanelLicenza.IsEnabled = False
        PanelFunzioni.Visibility = Visibility.Hidden

        'Caricamento Combo del Settore
        SetComboBox_Settore(ComboConfigBase)

        ' Loads the current global values into the controls. The matching BindSet pass happens
        ' only in btnOk_Click, once validation has passed.
        AssociaControlli(GlobalIOMode.BindGet)

        ' Called by hand so the sole-proprietor panel matches the value just loaded, whatever
        ' events the binding did or did not raise.
        CheckBoxDittaIndividuale_Checked(Me, Nothing)

        ' These texts must match the Case labels in BtnCreaDB_Click character for character. An
        ' entry without a matching label falls to Case Else.
        ComboTipoDB.Items.Clear()
        ComboTipoDB.Items.Add("Access")
        ComboTipoDB.Items.Add("SQL Server")
        ComboTipoDB.Items.Add("SQL Server (LocalDB)")
        ComboTipoDB.Items.Add("SQL Server (Attach diretto)")
        ComboTipoDB.Items.Add("MySQL")
        ComboTipoDB.Items.Add("SQLite")
        ComboTipoDB.Items.Add("Postgre SQL")
        ComboTipoDB.Items.Add("Oracle")
        ComboTipoDB.Items.Add("AlriNo DbService (Access Aruba)")
        ComboTipoDB.Items.Add("AlriNo DbService (MSSQL Aruba)")
        ComboTipoDB.Items.Add("[UDL]")

        ' From here on, any change of sector in ComboConfigBase immediately rewrites the eight
        ' GBL_ feature flags.
        ModificaImpostazioniConfig = True

    End Sub



    ''' <summary>
    ''' Builds two top-level menus and the Alt+F12 shortcut. Which Utility entries appear depends on
    ''' GBLUSER_ADMIN and IsStartVersion.
    ''' </summary>
    Public Sub CreaBarraMenu()

        ' Alt+F12 apre la gestione della struttura del database
        Dim wCmdStruttura As New RoutedCommand()
        ' The binding is added to the window's CommandBindings, so the gesture works from any
        ' focused control inside the window. GestioneStruttura takes no parameters and is accepted
        ' as the handler through Visual Basic's relaxed delegate conversion.
        wCmdStruttura.InputGestures.Add(New KeyGesture(Key.F12, ModifierKeys.Alt))
        Me.CommandBindings.Add(New CommandBinding(wCmdStruttura, AddressOf GestioneStruttura))

        Dim wMenuItem As MenuItem

        ' Gestione
        wMenuItem = Wpf_SetMenuItem("Comandi")

        ' Modifica Valori
        wMenuItem.Items.Add(Wpf_SetMenuItem("Modifica Valori Protetti (sconsigliato)", AddressOf ModificaTutto, "unlock.png"))

        ' Attivazione Premium
        wMenuItem.Items.Add(Wpf_SetMenuItem("Attiva Premium Pack", AddressOf ConfigAttivaPP, "AssEMail.png"))

        wMenuItem.Items.Add(New Separator())

        wMenuItem.Items.Add(Wpf_SetMenuItem(GBL_MSG_TODOLIST, AddressOf ViewToDoList, "TODO.png"))


        wMenuItem.Items.Add(Wpf_SetMenuItem("Guida", AddressOf Help, "help.png", "", AddressOf Help, Me, "F1"))
        wMenuItem.Items.Add(New Separator())

        ' e Infine il pulsante per chiudere il programma
        wMenuItem.Items.Add(Wpf_SetMenuItem("Esci", AddressOf Me.Close, "exit.png", "", AddressOf Me.Close, Me, "ESC"))

        MenuPrinc.Items.Add(wMenuItem)

        ' Utility
        wMenuItem = Wpf_SetMenuItem("Utility")

        ' wAbilitato narrows in two steps: non-admins lose every gated entry, and a start version
        ' also loses the four database tools. An admin on a start version therefore still sees the
        ' update entry, but none of the database tools.
        Dim wAbilitato As Boolean = True
        If Not GBLUSER_ADMIN Then wAbilitato = False

        ' Verifica e Aggiornamento
        If wAbilitato Then wMenuItem.Items.Add(Wpf_SetMenuItem("GN_Update, Aggiorna la versione all'ultima disponibile", AddressOf UtUpdate, "INew.png"))

        If IsStartVersion() Then wAbilitato = False

        If wAbilitato Then
            ' Repair dBase
            wMenuItem.Items.Add(Wpf_SetMenuItem("GN_MDBRepair, Compatta e Ripristina Database Access", AddressOf UtMDBRepair, "IService.png"))

            ' Upgrade dBase
            wMenuItem.Items.Add(Wpf_SetMenuItem("Converti Database Access (v2000)", AddressOf UtMDBConvert, "IService.png"))

            ' Ping al WS
            wMenuItem.Items.Add(Wpf_SetMenuItem("LinkWCF, Test Connessione a AlriNo DbService", AddressOf UtLinkWCF, "INet.png"))

            ' Back-up dal WS
            wMenuItem.Items.Add(Wpf_SetMenuItem("Copia Database da AlriNo DbService", AddressOf UtBackupFromDbService, "LW_SAVE_CONFIG.gif"))
        End If

        ' Unisce piu file PDF in un unico file
        wMenuItem.Items.Add(Wpf_SetMenuItem("Unisci PDF", AddressOf UtlMargePDF, "pdf.png"))

        ' The PDF merge and e-mail test entries sit outside both gates, so every user gets them.
        wMenuItem.Items.Add(Wpf_SetMenuItem("Test Invio Email", AddressOf TestInvioEmail, "Mail.png"))

        MenuPrinc.Items.Add(wMenuItem)

    End Sub



    ''' <summary>
    ''' Wraps Help in a routed-event signature so it can be attached as an event handler.
    ''' </summary>
    Private Sub ShowHelp(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Help()
    End Sub




    ''' <summary>
    ''' Collects PDF paths one dialog at a time until the user cancels. It then merges them into a
    ''' file whose name the user picks and opens the result through the shell.
    ''' </summary>
    Public Sub UtlMargePDF()

        Dim cnt As Integer = 0

        ' The array starts with one empty slot. ReDim Preserve grows it to cnt+1 slots, so each
        ' new path lands at index cnt and the first pick overwrites the empty slot.
        Dim wFileList(0) As String
        Dim wStartFile As String = ""
        Do

            Dim wFile As String = OpenDialog(wStartFile, "Selezionare il file da aggiungere o premere Annulla per terminare", GlobalFileType.Pdf)
            If wFile = "" Then Exit Do
            ReDim Preserve wFileList(cnt)
            wFileList(cnt) = wFile
            cnt += 1

        Loop

        ' After n picks UBound is n-1, except that zero picks still leave the single empty slot at
        ' UBound 0. So 0 or 1 files give UBound 0 and stop here, while 3 files give UBound 2 and
        ' go on.
        If UBound(wFileList) < 1 Then
            Messaggio("Devono essere selezionati almeno 2 file")
            Exit Sub
        End If

        ' Cancelling the save dialog returns an empty string and ends the merge with nothing
        ' written.
        Dim wNewFile As String = SaveDialog(GetPath_Export & "\MERGE.PDF", "Nome del File da Creare", GlobalFileType.Pdf)
        If wNewFile = "" Then Exit Sub

        MergePdfFiles(wFileList, wNewFile)

        ExecuteWinCmd(wNewFile)

    End Sub




    ''' <summary>
    ''' Test routine. It builds a PDF document with a title line, a QR code and a MAV slip filled
    ''' with fixed sample values for the record GetAnag returns for key "2", then writes it to a
    ''' fixed path under C:.
    ''' </summary>
    Public Sub TestStampa()

        Dim FILE_PDF As String = "C:" + "\_DA FARE\test.pdf"

        Dim PR As New PrinterDoc(PrinterDoc.TypePrint.Pdf)
        PR.PDoc.DocumentName = "Stampa di prova"
        PR.AddText("TEST STAMPA MAV", 5, 10, 0, 0, "Courier", 0, True)
        PR.AddQRCode("Questo QRCODE di TEST STAMPA MAV", 5, 12)

        Dim wAnag As Anag = GetAnag("2")
        ' The due date is always one day after the moment of the run. The amount, invoice text and
        ' code are fixed literals.
        StampaBollettinoMAV(PR,
                            3212.45,
                            Now.AddDays(1),
                            "Ft. 1 del 01/01/2023",
                            "05034300000001227",
                            wAnag.DatiAnag,
                            "",
                            "",
                            "",
                            True)

        PR.PrintDoc_Office(FILE_PDF, DocRtfPdf.TypeDoc.Pdf)

    End Sub


    ''' <summary>
    ''' Same pattern as TestStampa. It prints a postal payment slip of 9000.0 for GetAnag("1"), due
    ''' the next day, to the same fixed PDF path.
    ''' </summary>
    Public Sub TestStampa_BollettinoPostale()

        Dim FILE_PDF As String = "C:" + "\_DA FARE\test.pdf"

        Dim PR As New PrinterDoc(PrinterDoc.TypePrint.Pdf)
        PR.PDoc.DocumentName = "Stampa di prova"
        PR.AddText("TEST STAMPA BOLLETTINO POSTALE", 5, 10, 0, 0, "", 0, False)

        Dim wAnag As Anag = GetAnag("1")
        StampaBollettinoPostale(PR,
                                9000.0,
                                "Causale Pagamento",
                                wAnag.DatiAnag,
                                Now.AddDays(1),
                                "",
                                "",
                                True)

        PR.PrintDoc_Office(FILE_PDF, DocRtfPdf.TypeDoc.Pdf)

    End Sub

    ''' <summary>
    ''' Saves the form first with btnOK_NON_USCIRE raised, so btnOk_Click stores the settings
    ''' without closing the window. It then sends a test message from COMPANY_EMAIL to the address
    ''' entered.
    ''' </summary>
    Public Sub TestInvioEmail()

        btnOK_NON_USCIRE = True
        btnOk_Click(Me, Nothing)
        ' Lowered straight away so that a later real OK click closes the window again. btnOk_Click
        ' returns early when validation fails, and the recipient prompt still follows in that
        ' case.
        btnOK_NON_USCIRE = False

        Dim Email As String = Wpf_InputBox("Destinatario", "invio Email di Test", GetCOMPANY_EMAIL)
        ' An empty recipient sends nothing.
        If Email <> "" Then
            InvioEMail(COMPANY_EMAIL, Email, "Test", "Msg di Test")
        End If


    End Sub

    ''' <summary>
    ''' A start version only opens the download page through the shell. Otherwise the updater runs
    ''' in-process under a wait cursor.
    ''' </summary>
    Public Sub UtUpdate()
        If IsStartVersion() Then
            ExecuteWinCmd(VENDOR_SITE + "/Download.htm#AGGIORNAMENTO")
        Else
            Me.Cursor = Cursors.Wait
            GarroNor.ALRINO.Tools_EseguiUpdateAlriNo()
            ' Assigning Nothing drops the window-level cursor override and returns to the default
            ' cursor.
            Me.Cursor = Nothing
        End If
    End Sub

    Public Sub UtMDBRepair()
        GarroNor.ALRINO.Tools_EseguiMDBRepair()
    End Sub

    ''' <summary>
    ''' Passes the connection string as currently typed in the box. Until OK is pressed, that text
    ''' may differ from the saved APPLICATION_DBCONNSTRING.
    ''' </summary>
    Public Sub UtMDBConvert()
        Me.Cursor = Cursors.Wait
        GarroNor.ALRINO.Tools_EseguiMDBConvert(txtDBConnectionString.Text)
        Me.Cursor = Nothing
    End Sub


    Public Sub UtLinkWCF()
        GarroNor.ALRINO.Tools_EseguiLinkWCF()
    End Sub


    ''' <summary>
    ''' Like UtMDBConvert, this works from the unsaved text in the connection box.
    ''' </summary>
    Public Sub UtBackupFromDbService()
        Me.Cursor = Cursors.Wait
        GarroNor.ALRINO.Tools_BackupAccessFromDbService(txtDBConnectionString.Text)
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Refused on the demo test database. Otherwise it shows a warning and unlocks the three
    ''' protected panels for the rest of the window's life.
    ''' </summary>
    Public Sub ModificaTutto()

        If VENDOR_DATABASEDITEST Then
            Messaggio("Dati anagrafici non modificabili in ambiente demo (DB di test)")
            Exit Sub
        End If

        Dim Msg As String = ""
        Msg &= Traduci("Attenzione !!") & vbCrLf
        Msg &= "La modifica dei valori protetti potrebbe causare gravi danni e " & vbCrLf
        Msg &= "RENDERE IMPOSSIBILE L'AVVIO DELL'APPLICAZIONE " & vbCrLf
        Wpf_MessageBox(Msg)

        PanelDB.IsEnabled = True
        PanelLicenza.IsEnabled = True
        PanelFunzioni.Visibility = Visibility.Visible

    End Sub


    ''' <summary>
    ''' After AttivaPremiumPack the two license boxes are reloaded with BindGet so they show the
    ''' newly stored codes. The size limits and tooltips repeat those in AssociaControlli and should
    ''' be kept identical.
    ''' </summary>
    Private Sub ConfigAttivaPP()
        AttivaPremiumPack()
        BindControl(GlobalIOMode.BindGet, APPLICATION_CODIDENT, TxtLicenza, 30, "",
                    "Codice di identificazione con cui l'utente è riconusciuto dal Servizio di Assistenza" & vbCrLf &
                    "Questo codice deve essere rilasciato dal Servizio e non deve essere modificato o distribuito a terzi")
        BindControl(GlobalIOMode.BindGet, APPLICATION_OPTIONAL_FUNCTION, TxtFunzioni, 90, "",
                    "Codice di attivazioni delle funzioni PREMIUM" & vbCrLf &
                    "Questo codice deve essere rilasciato dal Servizio e non deve essere modificato o distribuito a terzi")
    End Sub

    ''' <summary>
    ''' btnOk_Click runs first with btnOK_NON_USCIRE off. If validation passes, the settings are
    ''' saved and DialogResult is set to True before the structure tool opens. If validation fails,
    ''' only the message appears and the tool still opens.
    ''' </summary>
    Public Sub GestioneStruttura()

        btnOk_Click(Me, Nothing)

        GarroNor.ALRINO.FormGestioneToolsStrutturaDB("")

    End Sub



    ''' <summary>
    ''' Returns an empty string when compaction may proceed, otherwise a message for the first
    ''' failed condition. The conditions, in order: premium active, Access-type connection, not a
    ''' web service, file present with MDB extension (compared in upper case), and no lock file.
    ''' </summary>
    Public Function DBAccessCompattabile_Verifica(ByVal NomeDb As String) As String

        If Not IsPremiumVersion() Then Return "Funzioni PREMIUM non Attivate"

        If Not GetTipo_IsAccessLike() Then
            Return "La compattazione è disponibile solo per database Access"
        End If

        If WS_IsWebService Then
            Return "La compattazione è disponibile solo per database Locali"
        End If

        If IOExist(NomeDb) Then
            If UCase(IOFileProperty_Extension(NomeDb)) <> "MDB" Then

                Return NomeDb & " : estensione non corretta"

            End If
        Else
            Return NomeDb & " non trovato"
        End If

        ' The lock file sits beside the database with the extension swapped. For example,
        ' C:\DATI\AZIENDA.MDB gives C:\DATI\AZIENDA.LDB.
        Dim wDB As String
        wDB = NomeDb
        wDB = System.IO.Path.ChangeExtension(wDB, ".LDB")

        ' The global connection is closed before the lock file is tested, so this process's own
        ' connection is shut first. GC.Collect runs before the close, and any error from closing
        ' is ignored. This side effect happens on every call that gets this far, including
        ' successful ones.
        Try
            GC.Collect()
            CN_GlobalConnection.close()
        Catch ex As Exception
        End Try

        ' A lock file still present after the close is treated as the database being locked, and
        ' compaction is refused.
        If IOExist(wDB) Then
            Return "Compattazione non possibile : Database Lockato"
        End If


        Return ""

    End Function

    ''' <summary>
    ''' Runs the check, then asks for confirmation with No as the default. On Yes it compacts
    ''' APPLICATION_DBNAME and terminates the application.
    ''' </summary>
    Public Sub CompattaDB(ByVal sender As Object, ByVal e As EventArgs)

        If DBAccessCompattabile_Verifica(APPLICATION_DBNAME) = "" Then

            Dim str As String

            str = ""
            str &= Traduci("Attenzione !!") & " " & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf
            str &= "Sta per essere eseguita la compattazione del database." & vbCrLf
            str &= "Questa operazione potrebbe comportare la perdita di dati." & vbCrLf
            str &= "Procedere solo se l'utility 'MDBRepair' disponibile sulla barra comandi non ha avuto successo." & vbCrLf
            str &= vbCrLf
            str &= "Si vuole procedere alla compattazione del file " & vbCrLf & APPLICATION_DBNAME & " ?"

            If Wpf_MessageBox(str, "Compattazione Database", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = System.Windows.Forms.DialogResult.Yes Then

                Messaggio("Ora sarà eseguita la compattazione del database e al termine l'applicazione verrà chiusa.")

                Me.Cursor = Cursors.Wait

                Wait(1)

                ' After CompactDatabase, the End statement stops the process at once, without
                ' closing windows or running normal shutdown code. The earlier message warns the
                ' user of this.
                CompactDatabase(APPLICATION_DBNAME)

                End

            End If

        Else
            ' The failure path calls the check a second time only to get its message for display.
            Wpf_MessageBox(DBAccessCompattabile_Verifica(APPLICATION_DBNAME))
        End If

    End Sub



    ''' <summary>
    ''' RB is typed Object, so these calls are late-bound and resolved at run time. Any failure,
    ''' such as a control without these members, is swallowed and leaves the radio unconfigured.
    ''' </summary>
    Public Sub SetRadioButton_Sesso(ByVal RB As Object)

        Try
            RB.SetControl(UCWPF_RadioButton.TypeOfRadioButton.Standard, "Sesso")
            RB.SetDescription("Maschile", 0)
            RB.SetDescription("Femminile", 1)
        Catch ex As Exception

        End Try


    End Sub


    '--------------------------------------------------------------------------
    ' Area di Binding dei controlli della Maschera sui TAG dell'oggetto Static
    '--------------------------------------------------------------------------
    Public Sub AssociaControlli(ByVal Direction As GlobalIOMode)

        ' The same list of BindControl calls serves both directions. The constructor passes
        ' BindGet, and btnOk_Click passes BindSet just before SaveConfig, so adding a setting
        ' means adding one call here. Each call pairs a global with a control, a size argument (5
        ' for CAP, 2 for province, 0 for checkboxes, combos, the date and the port boxes) and a
        ' tooltip. wValori holds the sex as a radio index.
        Dim wValori As Integer

        ' Associazione Dati dell'Azienda Fiscale
        BindControl(Direction, COMPANY_NAME, UC_DatiAnag1.TxtRagSoc, 90, "",            'Dato Obbligatorio
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_ADDRESS, UC_DatiAnag1.TxtIndi, 90, "",            'Dato Obbligatorio
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_CAP, UC_DatiAnag1.TxtCAP, 5, "",                  'Dato Obbligatorio
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_CITY, UC_DatiAnag1.TxtCom, 90, "",                'Dato Obbligatorio
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_PROV, UC_DatiAnag1.TxtProv, 2, "",                'Dato Obbligatorio
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_NAZ, UC_DatiAnag1.ComboNaz, 20, "",
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")


        BindControl(Direction, COMPANY_TEL, UC_DatiAnag1.TextTelefono, 90, "",          'Dato Obbligatorio
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_FAX, UC_DatiAnag1.TextFax, 90, "",
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_EMAIL, UC_DatiAnag1.SuperTextEmail, 90, "",           'Dato Obbligatorio
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_SITE, UC_DatiAnag1.SuperTextWeb, 90, "",
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_SKYPE, SuperTextSkype, 90, "",
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_PIVA, TextPIVA, 30, "",                           'Dato Obbligatorio
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_CFISC, TextCFisc, 30, "",
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_ALTRIDATIFISC, TextAltriDatiFisc, 1500, "",
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")


        BindControl(Direction, COMPANY_DITTASERVIZI, CheckBoxDittaServizi, 0, "",
                    "Indicare se si tratta di fornitore abituale di servizi" & vbCrLf &
                    "In caso contrario si intederà fornitori di beni" & vbCrLf &
                    "Utilizzato su registri contabili come registri IVA o Esterometro")

        BindControl(Direction, COMPANY_DITTAIND, CheckBoxDittaIndividuale, 0, "",
                    "Se si tratta di una ditta individuale è importante indicare anche i dati del titolare " & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_DITTAIND_COGNOME, TxtDICognome, 40, "",
                    "Se si tratta di una ditta individuale è importante indicare anche i dati del titolare " & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_DITTAIND_NOME, TxtDINome, 40, "",
                    "Se si tratta di una ditta individuale è importante indicare anche i dati del titolare " & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        ' Worked mapping: a stored "F" gives 1, and anything else, including an empty value, gives
        ' 0. After the call, the Select maps whatever wValori holds back: 1 becomes "F" and any
        ' other value "M". So on loading, an empty or unknown value turns the global into "M".
        wValori = 0
        If COMPANY_DITTAIND_SESSO = "F" Then wValori = 1
        BindControl(Direction, wValori, UC_DI_Sesso, 0, "",
                    "Se si tratta di una ditta individuale è importante indicare anche i dati del titolare " & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Select Case wValori

            Case 1
                COMPANY_DITTAIND_SESSO = "F"
            Case Else
                COMPANY_DITTAIND_SESSO = "M"

        End Select


        BindControl(Direction, COMPANY_DITTAIND_DATANASC, UC_DI_DataNasc, 0, "",
                    "Se si tratta di una ditta individuale è importante indicare anche i dati del titolare " & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_DITTAIND_COMUNENASC, TxtDIComuneNasc, 40, "",
                    "Se si tratta di una ditta individuale è importante indicare anche i dati del titolare " & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_DITTAIND_PROVINCIANASC, TxtDIProvNasc, 2, "",
                    "Se si tratta di una ditta individuale è importante indicare anche i dati del titolare " & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_FPA_REGIMEFISCALE, TxtFPA_REGIMEFISCALE, 30, "", "Regime fiscale dell'azienda da indicare sulle fatture elettroniche emesse")

        BindControl(Direction, COMPANY_CODICEATECO2007, TxtATECO2007, 30, "",
                    "Codice di Classificazione delle attività economiche ATECO2007" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_CODICEJOLLY, TxtSettore, 30, "", "A disposizione dell'utente")

        BindControl(Direction, COMPANY_REA_UFFICIO, TextREA_Ufficio, 90, "",
                    "Indicare i dati di iscrizione al registro delle imprese" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_REA_UFFICIO_PROV, TextREA_Ufficio_PROV, 4, "",
                    "Indicare i dati di iscrizione al registro delle imprese" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_REA_NUMERO, TextREA_Numero, 90, "",
                    "Indicare i dati di iscrizione al registro delle imprese" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_REA_CAPITALE_SOCIALE, TextREA_CapSociale, 90, "",
                    "Indicare i dati di iscrizione al registro delle imprese" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        BindControl(Direction, COMPANY_REA_SOCIO_UNICO, CheckREA_SocioUnico, 0, "",
                    "Indicare i dati di iscrizione al registro delle imprese" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")


        BindControl(Direction, COMPANY_INLIQUIDAZIONE, CheckInLiquidazione, 0, "",
                    "Indicare se l'azienda è in liquidazione" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")


        BindControl(Direction, COMPANY_ALTREINFO, TextAltreInfo, 1500, "",
                    "AlriNo utilizza questo campo per memorizzare alcune configurazioni speciali" & vbCrLf &
                    "L'utente può utilizzarlo per archiviare dati personali che non saranno riportati sui documenti")

        BindControl(Direction, COMPANY_LOGO, SuperTextLogo, 90, "",
                    "Se presente il file 'Logo' viene stampato sui documenti emessi" & vbCrLf &
                    "Per essere stampato correttamente non può essere usato un formato protetto da Royalty" & vbCrLf &
                    "come normalmente accade se si usa un software come Photoshop" & vbCrLf &
                    "Se sul documento non appare il logo aprire e risalvare il file con MSPaint" & vbCrLf &
                    "Il file deve essere archiviato nella cartella alrino\bin" & vbCrLf &
                    "qui deve essere indicato solo il nome (non tutto il percorso)")

        BindControl(Direction, COMPANY_EMAIL_USERNAME, TextEmailUserName, 90, "",
                    "Parametri per l'invio automatico della posta elettronica" & vbCrLf &
                    "Deve essere stato precedentemente attivato e configurato" & vbCrLf &
                    "il provider che si fa carico dell'invio delle email" & vbCrLf &
                    "Per non inviare le mail automaticamente valorizzare la cella Server SMTP='FORM'")

        BindControl(Direction, COMPANY_EMAIL_PASSWORD, TextEmailPassword, 90, "",
                    "Parametri per l'invio automatico della posta elettronica" & vbCrLf &
                    "Deve essere stato precedentemente attivato e configurato" & vbCrLf &
                    "il provider che si fa carico dell'invio delle email" & vbCrLf &
                    "Per non inviare le mail automaticamente valorizzare la cella Server SMTP='FORM'")

        BindControl(Direction, COMPANY_SMTP, TextSMTP, 90, "",
                    "Parametri per l'invio automatico della posta elettronica" & vbCrLf &
                    "Deve essere stato precedentemente attivato e configurato" & vbCrLf &
                    "il provider che si fa carico dell'invio delle email" & vbCrLf &
                    "Per non inviare le mail automaticamente valorizzare la cella Server SMTP='FORM'")

        BindControl(Direction, COMPANY_POP3, TextPOP3, 90, "",
                    "Parametri per l'invio automatico della posta elettronica" & vbCrLf &
                    "Deve essere stato precedentemente attivato e configurato" & vbCrLf &
                    "il provider che si fa carico dell'invio delle email" & vbCrLf &
                    "Per non inviare le mail automaticamente valorizzare la cella Server SMTP='FORM'")

        BindControl(Direction, COMPANY_SMTPPORT, TextSMTP_Port, 0, "",
                    "Parametri per l'invio automatico della posta elettronica" & vbCrLf &
                    "Deve essere stato precedentemente attivato e configurato" & vbCrLf &
                    "il provider che si fa carico dell'invio delle email" & vbCrLf &
                    "Per non inviare le mail automaticamente valorizzare la cella Server SMTP='FORM'")

        BindControl(Direction, COMPANY_POP3PORT, TextPOP3_Port, 0, "",
                    "Parametri per l'invio automatico della posta elettronica" & vbCrLf &
                    "Deve essere stato precedentemente attivato e configurato" & vbCrLf &
                    "il provider che si fa carico dell'invio delle email" & vbCrLf &
                    "Per non inviare le mail automaticamente valorizzare la cella Server SMTP='FORM'")

        BindControl(Direction, COMPANY_EMAIL_SECURITY_PROTOCOL, ComboSecurityProtocol, 0, "",
                    "Parametri per l'invio automatico della posta elettronica" & vbCrLf &
                    "Deve essere stato precedentemente attivato e configurato" & vbCrLf &
                    "il provider che si fa carico dell'invio delle email" & vbCrLf &
                    "Per non inviare le mail automaticamente valorizzare la cella Server SMTP='FORM'")

        BindControl(Direction, COMPANY_EMAIL_USACONNSSL_PEC, CheckBoxUsaSSL, 0, "",
                    "La Connessione Protetta SSL viene ormai usata da quasi tutti i provider anche per gli indirizzi non PEC" & vbCrLf &
                    "Tutti i sistemi di Posta Elettronica Certificata usano SSL")

        BindControl(Direction, COMPANY_EMAIL_USA_SYSTEM_WEB_MAIL, CheckBoxUsaSystemWebMail, 0, "",
                    "Se l'invio automatico non lavora correttamente provare ad attivare System.Web.Mail come sistema di invio" & vbCrLf &
                    "Solitamente deve essere attivato se si usa la porta SMTP 465")

        BindControl(Direction, COMPANY_EMAIL_RICEVUTARITORNO, CheckBoxEmailRicevutaRitorno, 0, "",
                    "Può essere richiesto di ricevere un messaggio di notifica che la email inviata è stata ricevuta" & vbCrLf &
                    "Tuttavia questo non è garanzia che sia stata letta e non tutti i sistemi inviano la ricevuta")


        ' Associazione Dati Configurazione di Base
        BindControl(Direction, COMPANY_SETTORE, ComboConfigBase, 30, "",
                    "Definisce le impostazioni di base di AlriNo")

        ' The same combo is bound twice, to COMPANY_SETTORE and to GBL_CONFIGBASE. On BindSet the
        ' company sector is then forced equal to GBL_CONFIGBASE, so the two never disagree after a
        ' save.
        BindControl(Direction, GBL_CONFIGBASE, ComboConfigBase, 0, "", "")
        If Direction = GlobalIOMode.BindSet Then COMPANY_SETTORE = GBL_CONFIGBASE


        ' Associazione connessione database
        BindControl(Direction, APPLICATION_DBCONNSTRING, txtDBConnectionString, 500, "",
                    "La ConnectionString serve a AlriNo per creare un collegamento con il database aziendale" & vbCrLf &
                    "Nella configurazione base non deve essere indicato nulla e sarà utilizzato alrino\bin\AZIENDA.MDB" & vbCrLf &
                    "Per attivare una connessione di rete o su server remoto consultare la Guida Utente o contattare il servizio di Assistenza")

        BindControl(Direction, GBLUSER_NEWSLETTER, CheckBoxNewsLetter, 0, "",
                    "Iscriversi alla newsletter consente di rimanere aggiornato sulle nuove funzionalità e sulle offerte.")

        ' Associazione numero seriale
        Dim wToolTipText As String = "Nome e versione del software (non modificabile)"
        BindControl(Direction, APPLICATION_NAME, TxtSoftware, 90, "", wToolTipText)
        BindControl(Direction, APPLICATION_VERSION, TxtVersion, 90, "", wToolTipText)
        ' The database version is display-only and bound only when loading. Nothing is written
        ' back for it on save.
        If Direction = GlobalIOMode.BindGet Then BindControl(Direction, "x90" + Conv(GetDBVersion, VariantType.String), TxtVersionDB, 90, "", wToolTipText)

        BindControl(Direction, APPLICATION_OPTIONAL_MODULE, TxtModuli, 30, "",
                    "Codice riservato a versioni personalizzate")

        BindControl(Direction, COMPANY_LICENZA_ID, TxtLicenza_ID, 90, "",
                    "Codice riservato a versioni personalizzate")

        BindControl(Direction, APPLICATION_CODIDENT, TxtLicenza, 30, "",
                    "Codice di identificazione con cui l'utente è riconusciuto dal Servizio di Assistenza" & vbCrLf &
                    "Questo codice deve essere rilasciato dal Servizio e non deve essere modificato o distribuito a terzi")

        BindControl(Direction, APPLICATION_OPTIONAL_FUNCTION, TxtFunzioni, 90, "",
                    "Codice di attivazioni delle funzioni PREMIUM" & vbCrLf &
                    "Questo codice deve essere rilasciato dal Servizio e non deve essere modificato o distribuito a terzi")

        ' When loading with no feature code stored, the first line of COUPON.TXT in the
        ' application folder is used if it starts with "GN". The license box gets its first 9
        ' characters and the feature box gets the whole line. A missing or unreadable file is
        ' ignored by the empty Catch, and an empty file is skipped by the Count test.
        If Direction = GlobalIOMode.BindGet Then
            If Conv(TxtFunzioni.Text, VariantType.String) = "" Then

                Try
                    Dim wFileFunctionUser As String = APPLICATION_PATH + "\COUPON.TXT"
                    Dim wFileLines As String() = IOReadTextFile(wFileFunctionUser)

                    If wFileLines.Count > 0 Then
                        Dim wFunctionList As String = Conv(wFileLines(0), VariantType.String)

                        If Mid(wFunctionList, 1, 2) = "GN" Then
                            TxtLicenza.Text = Mid(wFunctionList, 1, 9)
                            TxtFunzioni.Text = wFunctionList
                        End If
                    End If

                Catch ex As Exception
                End Try

            End If
        End If

    End Sub


    ''' <summary>
    ''' Closes with DialogResult False and no BindSet pass, so the bound globals keep their old
    ''' values. GBL_ flags already changed by the sector combo are not restored here.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Me.DialogResult = False

    End Sub

    ''' <summary>
    ''' Validates every field and collects all messages into one text, so the user sees them
    ''' together. Any message blocks the save. Only when the text is empty does the method write
    ''' back, derive APPLICATION_DBNAME, save and close.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If VENDOR_DATABASEDITEST Then
            Messaggio("Dati anagrafici non modificabili in ambiente demo (DB di test)")
            Exit Sub
        End If


        ' While the company name equals the literal "___", a COMPANY_VDB row holding GBL_VDB is
        ' inserted into TA_CONFIG before validation. This runs on every OK click for as long as
        ' the name stays that literal.
        If COMPANY_NAME = "___" Then
            Dim SQL As String
            SQL = "INSERT INTO TA_CONFIG (FIELDNAME, DESCFIELDNAME, VALORE) VALUES ('COMPANY_VDB', 'COMPANY_VDB', " & CSQL(GBL_VDB, ConvSQL.None) & ")"
            ExecuteSQL(SQL)
        End If

        ' This is only an information message: port 465 without System.Web.Mail ticked does not
        ' block the save.
        If Conv(CheckBoxUsaSystemWebMail.IsChecked, VariantType.Boolean) = False Then
            If Conv(TextSMTP_Port.Text, VariantType.Integer) = 465 Then
                Messaggio("Per l'invio sulla porta SMTP 465 sarà usato System.Web.Mail ")
            End If
        End If

        Dim Msg As String
        Msg = ""
        ' Mail password, server and port are required only when a user name is given. An empty
        ' user name skips all three checks.
        If Conv(TextEmailUserName.Text, VariantType.String) <> "" Then
            If Conv(TextEmailPassword.Password, VariantType.String) = "" Then
                Msg = Msg & "Indicare Password Posta Elettronica" & vbCrLf
            End If

            If Conv(TextSMTP.Text, VariantType.String) = "" Then
                Msg = Msg & "Indicare Nome del Server SMTP" & vbCrLf
            End If

            If Conv(TextSMTP_Port.Text, VariantType.String) = "" Then
                Msg = Msg & "Indicare N.Porta del Server SMTP" & vbCrLf
            End If
        End If

        ' A non-empty connection string is checked against licensing. Outside trial it needs LAN
        ' enabled; without it, the message blocks the save and the services page opens. In trial,
        ' a missing feature code only produces a warning and the save goes on.
        If txtDBConnectionString.Text <> "" Then

            If Not GeaPRM.IsTrialVersion() Then

                ' Verifica che la versione attivata sia utilizzabile
                If Not GeaPRM.IsLANEnabled() Then
                    Msg &= "Funzioni Premium non disponibili o in versione monoutenza" & vbCrLf &
                           "Può essere utilizzato solo un database Access in configurazione locale" & vbCrLf &
                           vbCrLf &
                           "Attiva ora PREMIUM PACK o aggiornalo pagando solo la differenza"

                    ExecuteWinCmd(VENDOR_SITE_SERVICES + "#ASSANN_TAB")
                End If
            Else
                If APPLICATION_OPTIONAL_FUNCTION = "" Then
                    Messaggio("La DBConnectionString inserita richiede che al termine del periodo di prova siano attivate le Funzioni Premium")
                End If
            End If
        End If

        ' The "___" literal is removed before the checks, so a name made only of it counts as
        ' missing. Names shorter than 3 characters, such as "AB", fail.
        UC_DatiAnag1.TxtRagSoc.Text = UC_DatiAnag1.TxtRagSoc.Text.Replace("___", "")
        If UC_DatiAnag1.TxtRagSoc.Text = "" Then
            Msg &= Traduci("Ragione Sociale mancante") & vbCrLf
        Else
            If Len(UC_DatiAnag1.TxtRagSoc.Text) < 3 Then
                Msg &= Traduci("Ragione Sociale non valida, deve essere almeno lunga 3 caratteri") & vbCrLf
            End If
        End If
        If UC_DatiAnag1.TxtIndi.Text = "" Then Msg = Msg & Traduci("Indirizzo mancante") & vbCrLf
        If UC_DatiAnag1.TxtCom.Text = "" Then Msg = Msg & Traduci("Comune mancante") & vbCrLf
        If UC_DatiAnag1.TxtCAP.Text = "" Then Msg = Msg & Traduci("CAP mancante") & vbCrLf
        If UC_DatiAnag1.TxtProv.Text = "" Then Msg = Msg & Traduci("Provincia mancante") & vbCrLf
        If UC_DatiAnag1.TextTelefono.Text = "" Then Msg = Msg & Traduci("Telefono mancante") & vbCrLf

        ' E-Mail obbligatoria
        If UC_DatiAnag1.SuperTextEmail.TextBase = "" Then
            Msg &= Traduci("Indirizzo E-Mail mancante") & vbCrLf
        Else
            ' ControllaEmail runs only when an address is present; an empty address gets the
            ' missing-address message instead.
            If Not ControllaEmail(UC_DatiAnag1.SuperTextEmail.TextBase) Then
                Msg &= "Indirizzo EMail non corretto (non deve contenere spazi)" & vbCrLf
            End If
        End If

        ' Partita IVA obbligatoria e controllo sulla PIVA italiana

        If TextPIVA.Text = "" Then
            Msg &= Traduci("Partita IVA mancante") & vbCrLf
        Else
            ' Italian rules apply when the nation is empty or begins with "ITA" in any letter
            ' case, such as "Italia". Any other nation skips the VAT and tax-code checks and only
            ' copies the VAT number into an empty tax code.
            Dim xWNaz As String = UC_DatiAnag1.ComboNaz.Text
            If xWNaz = "" Or UCase(Mid(xWNaz, 1, 3)) = "ITA" Then
                Dim wStatoAppartenenza As String = " (oppure indicare lo stato di appartenenza se diverso da ITALIA)"
                If Not ControllaPIVA(TextPIVA.Text) Then
                    Msg = Msg & "Partita IVA non corretta" & wStatoAppartenenza & vbCrLf
                End If
                ' An empty tax code takes the VAT number. An 11-character code is validated as a
                ' VAT number, and any other length goes to ControllaCFis; a 16-character personal
                ' code, for example, is checked by ControllaCFis.
                If TextCFisc.Text = "" Then
                    TextCFisc.Text = TextPIVA.Text
                Else
                    Dim wCFisc As String = TextCFisc.Text
                    If wCFisc.Length = 11 Then
                        If Not ControllaPIVA(wCFisc) Then
                            Msg = Msg & "Codice Fiscale non corretto" & wStatoAppartenenza & vbCrLf
                        End If
                    Else
                        If Not ControllaCFis(wCFisc) Then
                            Msg = Msg & "Codice Fiscale non corretto" & wStatoAppartenenza & vbCrLf
                        End If
                    End If
                End If
            Else
                If TextCFisc.Text = "" Then TextCFisc.Text = TextPIVA.Text
            End If
        End If

        ' Configurazione di Base obbligatoria
        If ComboConfigBase.Text = "" Then
            Msg &= Traduci("Settore mancante") & vbCrLf
        End If

        If TxtFPA_REGIMEFISCALE.Text = "" Then Msg = Msg & Traduci("Regime Fiscale obbligatorio") & vbCrLf

        ' Any collected message stops here. Nothing is bound back or saved, and the window stays
        ' open for corrections.
        If Msg <> "" Then
            Msg = Traduci("Verifica non superata") & " :" & vbCrLf & Msg
            Messaggio(Msg)
            Exit Sub
        End If

        ' These characters are removed only after validation has passed, so the saved company name
        ' never contains a backslash, slash or colon.
        UC_DatiAnag1.TxtRagSoc.Text = UC_DatiAnag1.TxtRagSoc.Text.Replace("\", "")
        UC_DatiAnag1.TxtRagSoc.Text = UC_DatiAnag1.TxtRagSoc.Text.Replace("/", "")
        UC_DatiAnag1.TxtRagSoc.Text = UC_DatiAnag1.TxtRagSoc.Text.Replace(":", "")

        ' Writes every control back into its global before the derived values below and SaveConfig
        ' use them.
        AssociaControlli(GlobalIOMode.BindSet)

        If IsCloudConnection() Then
            APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = False
        End If

        ' Default path, kept unless an Access-style file name is found in the connection string
        ' below.
        APPLICATION_DBNAME = APPLICATION_PATH + "\DATI\AZIENDA.MDB"

        'Aggiorna il valore della variabile Globale APPLICATION_DBNAME
        Dim wI As Integer
        ' Worked example for "Provider=X;Data Source=C:\a.mdb;". "DATA SOURCE=" starts at 12, so
        ' wI becomes 24, the "C". ".MD" is found at 28, so wF becomes 32 and Mid takes 8
        ' characters, "C:\a.mdb". The search is case-insensitive through UCase, while the slice
        ' comes from the original text and keeps its case.
        wI = InStr(UCase(APPLICATION_DBCONNSTRING), "DATA SOURCE=")
        If wI > 0 Then
            wI += "DATA SOURCE=".Length
            Dim wF As Integer
            ' Without ".MD", InStr gives 0 and wF becomes 4, which is never beyond wI (at least
            ' 13). So a string such as "Data Source=localhost" keeps the default path.
            wF = InStr(UCase(APPLICATION_DBCONNSTRING), ".MD")
            wF += 4
            If wF > wI Then
                APPLICATION_DBNAME = Mid(APPLICATION_DBCONNSTRING, wI, wF - wI)
            End If
        End If

        ' Persists the configuration only after all the globals above are up to date.
        SaveConfig()

        ' This is where TestInvioEmail's call stops, so the window stays open.
        If btnOK_NON_USCIRE Then Exit Sub

        Me.DialogResult = True

    End Sub


    ''' <summary>
    ''' IsChecked is nullable, and an unset state counts as not checked, which hides the panel.
    ''' Hidden keeps the panel's layout space, unlike Collapsed.
    ''' </summary>
    Private Sub CheckBoxDittaIndividuale_Checked(sender As Object, e As RoutedEventArgs)
        If CheckBoxDittaIndividuale.IsChecked Then
            PanelDittaIndividuale.Visibility = Visibility.Visible
        Else
            PanelDittaIndividuale.Visibility = Visibility.Hidden
        End If
    End Sub


    ''' <summary>
    ''' Builds a connection string for the chosen database type and puts it in the text box; nothing
    ''' is saved until OK. For prompt-based types, the current text supplies the default values
    ''' shown, or a built-in template does when the box is empty.
    ''' </summary>
    Private Sub BtnCreaDB_Click(sender As Object, e As RoutedEventArgs)

        Select Case ComboTipoDB.Text

            Case "Access"

                Dim wFileToLoad As String
                ' Cancelling the file dialog returns an empty string and leaves the current text
                ' untouched. The same holds for the other file-based cases.
                wFileToLoad = OpenDialog("", "Seleziona file Access", GlobalFileType.Database)
                If wFileToLoad <> "" Then
                    txtDBConnectionString.Text = "Provider=Microsoft.Jet.OleDb.4.0;Data Source=" & wFileToLoad & ";"
                End If

            Case "SQL Server"

                Dim wCS As String = Conv(txtDBConnectionString.Text, VariantType.String)

                If wCS = "" Then
                    wCS = "Provider=SQLOleDb.1;Integrated Security=SSPI;Persist Security Info=False;User ID=sa;Data Source=localhost;Initial Catalog=GEA;Password=;Initial File Name=;Current Language=English;"
                End If

                ' The prompts map in order to Values(1) through Values(4): Data Source, Initial
                ' Catalog, User ID, Password. Starting from the template with no edits, this
                ' yields localhost, GEA, sa and an empty password.
                Dim Values As InputBoxMulti() = CreaDB_InputValue(wCS, "Data Source", "Initial Catalog", "User ID", "Password", "")
                txtDBConnectionString.Text = "Provider=SQLOleDb.1;Integrated Security=SSPI;Persist Security Info=False;Data Source=" & Values(1).Value & ";Initial Catalog=" & Values(2).Value & ";User ID=" & Values(3).Value & ";Password=" & Values(4).Value & ";Initial File Name=;Current Language=English;"

                Messaggio(Traduci("Attenzione !!" & vbCrLf &
                                  "Se la versione di SQL Server è in inglese non è possibile utilizzare 'Current Language=Italian'"), , True)

            Case "SQL Server (LocalDB)"

                Dim wFileToLoad As String
                wFileToLoad = OpenDialog("", "Seleziona file Sql Server (*.mdf)", GlobalFileType.DataBase_SqlServer)
                If wFileToLoad <> "" Then
                    ' The LocalDB instance name is fixed in this string; only the attached file
                    ' path comes from the dialog.
                    txtDBConnectionString.Text = "Provider=SQLOleDb.1;Server=(LocalDB)\v11.0; Integrated Security=true;AttachDBFilename=" & wFileToLoad & ";Current Language=English;"
                    Messaggio(Traduci("Attenzione !!" & vbCrLf &
                                      "Se la versione di SQL Server è in inglese non è possibile utilizzare 'Current Language=Italian'"), , True)
                End If

            Case "SQL Server (Attach diretto)"

                Dim wFileToLoad As String
                wFileToLoad = OpenDialog("", "Seleziona file Sql Server (*.mdf)", GlobalFileType.DataBase_SqlServer)
                If wFileToLoad <> "" Then
                    txtDBConnectionString.Text = "Provider=SQLOleDb.1;Integrated Security=SSPI;Data Source=.\SQLEXPRESS;AttachDBFilename=" & wFileToLoad & ";Current Language=English;"
                    Messaggio(Traduci("Attenzione !!" & vbCrLf &
                                      "Se la versione di SQL Server è in inglese non è possibile utilizzare 'Current Language=Italian'"), , True)
                End If

            Case "MySQL"

                Dim wCS As String = Conv(txtDBConnectionString.Text, VariantType.String)
                If wCS = "" Then wCS = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=localhost;PORT=3306;DATABASE=AlriNo;USER=root;PASSWORD=;OPTION=3"
                Dim Values As InputBoxMulti() = CreaDB_InputValue(wCS, "SERVER", "PORT", "DATABASE", "USER", "PASSWORD")
                ' The rebuilt string always sets OPTION to its own fixed value, whatever OPTION
                ' the previous text held.
                txtDBConnectionString.Text = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=" & Values(1).Value & ";PORT=" & Values(2).Value & ";DATABASE=" & Values(3).Value & ";USER=" & Values(4).Value & ";PASSWORD=" & Values(5).Value & ";OPTION=18475"

                Messaggio(Traduci("Attenzione !!" & vbCrLf &
                                  "Per poter operare correttamente deve essere installato MySQL Connector/ODBC 3.51 o successivi." & vbCrLf &
                                  "Se si presentano problemi in sede di connessione creare un DSN da 'Pannello di controllo' e 'DSN=[nomeDSN];' nel campo 'ConnectionString'."), , True)

            Case "SQLite"

                Dim wFileToLoad As String
                wFileToLoad = OpenDialog("", "Seleziona file Sqlite", GlobalFileType.DataBase_SqlServer)
                If wFileToLoad <> "" Then
                    txtDBConnectionString.Text = "Driver=SQLite3 ODBC Driver; Database=" & wFileToLoad & ";"

                    Messaggio(Traduci("Attenzione !!" & vbCrLf &
                                      "Per poter operare correttamente deve essere installato il Driver ODBC di SQLite." & vbCrLf &
                                      "Si devono installare sia i driver 32 che 64 bit." & vbCrLf &
                                      "Possono essere scaricati da http://www.ch-werner.de/sqliteodbc/ "), , True)
                End If


            Case "Postgre SQL"

                Dim wCS As String = Conv(txtDBConnectionString.Text, VariantType.String)
                If wCS = "" Then wCS = "Driver={PostgreSQL ANSI};Password=;User ID=postgres;Data Source=localhost;Location=GEA;"
                ' Values(1) through Values(4) are password, user, data source and location, in the
                ' same order in which they are written back.
                Dim Values As InputBoxMulti() = CreaDB_InputValue(wCS, "Password", "User ID", "Data Source", "Location", "")
                txtDBConnectionString.Text = "Driver={PostgreSQL ANSI};Password=" & Values(1).Value & ";User ID=" & Values(2).Value & ";Data Source=" & Values(3).Value & ";Location=" & Values(4).Value & ";"

                Messaggio(Traduci("Attenzione !!" & vbCrLf &
                                  "Per poter operare correttamente deve essere installato il Driver ODBC di PostgreSQL." & vbCrLf &
                                  "Se si presentano problemi di connessione creare un DSN da 'Pannello di controllo' e inserire 'DSN=[nomeDSN];' in 'DbConnectionString'." & vbCrLf &
                                  Traduci("Se si usa UDB per importare la struttura del database, i campi data dovranno essere inseriti manualmente (tipo 'date' o 'time without time zone') .") & vbCrLf), , True)

            Case "Oracle"

                Dim wCS As String = Conv(txtDBConnectionString.Text, VariantType.String)
                If wCS = "" Then wCS = "Driver={Oracle in XE};pwd=;UID=system;Data Source=localhost;"
                ' Only three tags are passed, so Values(4) and Values(5) stay empty and unused.
                Dim Values As InputBoxMulti() = CreaDB_InputValue(wCS, "pwd", "UID", "Data Source", "", "")
                txtDBConnectionString.Text = "Driver={Oracle in XE};pwd=" & Values(1).Value & ";UID=" & Values(2).Value & ";Data Source=" & Values(3).Value & ";"

                Messaggio(Traduci("Attenzione !!" & vbCrLf &
                                  "Per poter operare correttamente deve essere installato il Driver ODBC di Oracle." & vbCrLf &
                                  "La sintassi per la gestione delle date è prevista per la versione italiana. Se si possiede una diversa versione del database si deve intervenire sulla funzione ConvertSQLDate." & vbCrLf &
                                  "Se si presentano problemi in sede di connessione creare un DSN da 'Pannello di controllo' e 'DSN=[nomeDSN];' nel campo 'ConnectionString'." & vbCrLf &
                                  Traduci("Attenzione !!") & " " &
                                  Traduci("Se si usa UDB per importare la struttura del database, i campi memo, boolean e data dovranno essere inseriti manualmente (tipo 'VARCHAR', 'NUMBER' e 'DATE' o 'TIMESTAMP'.")), , True)

            Case "AlriNo DbService (Access Aruba)"

                Dim wCS As String = Conv(txtDBConnectionString.Text, VariantType.String)
                If wCS = "" Then wCS = "WS;SERVICE=https://dbservice.example/dbservice.asmx; TIPODB=A;NOMEDB=DEMO;USER=ADMIN;PASSWORD=ADMIN;"
                Dim Values As InputBoxMulti() = CreaDB_InputValue(wCS, "SERVICE", "NOMEDB", "USER", "PASSWORD", "")
                ' TIPODB is fixed in the string. Only service, database name, user and password
                ' come from the prompt.
                txtDBConnectionString.Text = "WS;SERVICE=" & Values(1).Value & "; TIPODB=A;NOMEDB=" & Values(2).Value & ";USER=" & Values(3).Value & ";PASSWORD=" & Values(4).Value & ";"

            Case "AlriNo DbService (MSSQL Aruba)"

                Dim wCS As String = Conv(txtDBConnectionString.Text, VariantType.String)
                If wCS = "" Then wCS = "WS;SERVICE=https://dbservice.example/dbservice.asmx; TIPODB=S;CONNECTIONSTRING=Persist Security Info=True;User ID=MSSqlXXXXX;Password=XXXXXXXX;Initial Catalog=MSSqlXXXXX;Data Source=xxx.xxx.xxx.xxx;|"
                Dim Values As InputBoxMulti() = CreaDB_InputValue(wCS, "SERVICE", "Initial Catalog", "Password", "Data Source", "")
                ' Values(2), prompted as Initial Catalog, is written both as User ID and as
                ' Initial Catalog. Values(3) is the password and Values(4) the data source.
                txtDBConnectionString.Text = "WS;SERVICE=" & Values(1).Value & "; TIPODB=S;CONNECTIONSTRING=Persist Security Info=True;User ID=" & Values(2).Value & ";Password=" & Values(3).Value & ";Initial Catalog=" & Values(2).Value & ";Data Source=" & Values(4).Value & ";|"

            Case "[UDL]"

                ' The current string is written into a fresh TEST.UDL file, opened through the
                ' shell so the user can edit it, then read back. Each loop pass overwrites the
                ' text box, so the last line of the file becomes the connection string, which is
                ' then tested at once.
                Dim wTestUDL As String = APPLICATION_PATH + "\TEST.UDL"
                IOKill(wTestUDL, True)
                IOWriteFileUdl(wTestUDL, txtDBConnectionString.Text)
                ExecuteWinCmd(wTestUDL, "", True)
                Dim wArr As ArrayList = IOReadTextFile_ArrayList(wTestUDL)
                For Each wRec As String In wArr
                    txtDBConnectionString.Text = wRec
                Next
                BtnVerCN_Click(Me, Nothing)

            Case Else
                ' Also reached when no type is selected, since the empty text matches no label.
                Messaggio("Selezionare il tipo database")

        End Select

    End Sub


    ''' <summary>
    ''' Fills slots 1 to 5 with the value between "Tag=" and the next ";" in wCS, labels them with
    ''' the tags, and lets the user edit them all in one dialog. Slot 0 is never used, and an empty
    ''' Tag4 or Tag5 leaves that slot's value unset. For example, wCS "SERVER=db1;PORT=3306;" with
    ''' Tag1 "SERVER" gives Values(1).Value "db1".
    ''' </summary>
    Public Function CreaDB_InputValue(ByVal wCS As String, ByVal Tag1 As String, ByVal Tag2 As String, ByVal Tag3 As String, ByVal Tag4 As String, ByVal Tag5 As String) As InputBoxMulti()

        Dim Values(5) As InputBoxMulti

        Values(1).Value = GetStringBetween(wCS, Tag1 + "=", ";")
        Values(2).Value = GetStringBetween(wCS, Tag2 + "=", ";")
        Values(3).Value = GetStringBetween(wCS, Tag3 + "=", ";")
        If Tag4 <> "" Then Values(4).Value = GetStringBetween(wCS, Tag4 + "=", ";")
        If Tag5 <> "" Then Values(5).Value = GetStringBetween(wCS, Tag5 + "=", ";")
        Values(1).Description = Tag1
        Values(2).Description = Tag2
        Values(3).Description = Tag3
        Values(4).Description = Tag4
        Values(5).Description = Tag5

        ' The array returned by the dialog replaces the local one. Callers index it from 1.
        Values = Wpf_InputBoxMulti("DbConnectionString", Values)

        Return Values

    End Function


    ''' <summary>
    ''' Clears WS_ServizioDatabase, WS_LoginDataService and the last error text before the attempt.
    ''' It then tries the string in the box, not the saved one. A Nothing result reports whatever
    ''' text ApriConnection left in GBL_UTL_APRICONNECTION_ERROR.
    ''' </summary>
    Private Sub BtnVerCN_Click(sender As Object, e As RoutedEventArgs)
        WS_ServizioDatabase = Nothing
        WS_LoginDataService = Nothing
        Me.Cursor = Cursors.Wait
        GBL_UTL_APRICONNECTION_ERROR = ""
        If ApriConnection(txtDBConnectionString.Text) Is Nothing Then
            Messaggio(Traduci("Connessione errata") & vbCrLf & GBL_UTL_APRICONNECTION_ERROR, , True)
        Else
            Messaggio(Traduci("Connessione verificata con successo" + vbCrLf &
                   Traduci("Dopo avere salvato le impostazioni, riavviare l'applicazione per rendere definitivo il collegamento al database")), , True)
        End If
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Maps the chosen sector to eight GBL_ feature flags. Every local flag starts False and all
    ''' eight globals are written on each change, so switching sectors also clears the previous
    ''' sector's flags. A sector not listed leaves all eight False. For example, GEA_SETTORE_TESSILE
    ''' sets wDistinta, wVarianti, wLotti and wTagliaColori and nothing else. The flags change
    ''' immediately, not at OK.
    ''' </summary>
    Private Sub ComboConfigBase_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboConfigBase.SelectionChanged

        If Not ModificaImpostazioniConfig Then Exit Sub

        Dim wProvvigioni As Boolean = False
        Dim wPromozioni As Boolean = False
        Dim wVarianti As Boolean = False
        Dim wDistinta As Boolean = False
        Dim wImballi As Boolean = False
        Dim wLotti As Boolean = False
        Dim wSottoScorta As Boolean = False
        Dim wTagliaColori As Boolean = False

        Dim wSettore As String = GetComboBox_Value(ComboConfigBase)

        Select Case wSettore

            Case GEA_SETTORE_METALMECCANICA, GEA_SETTORE_MECCATRONICA, GEA_SETTORE_CERAMICO, GEA_SETTORE_CHIMICA, GEA_SETTORE_ZOOTECNIA, GEA_SETTORE_FARMACI

                wDistinta = True
                wVarianti = True
                wLotti = True

            Case GEA_SETTORE_TESSILE, GEA_SETTORE_ABBIGLIAMENTO

                wDistinta = True
                wVarianti = True
                wLotti = True
                wTagliaColori = True

            Case GEA_SETTORE_ALIMENTARE

                wDistinta = True
                wVarianti = True
                wLotti = True
                wImballi = True

            Case GEA_SETTORE_COMMERCIO

                wSottoScorta = True
                wProvvigioni = True
                wPromozioni = True

            Case GEA_SETTORE_GRANDEDISTRIBUZIONE

                wSottoScorta = True
                wPromozioni = True

            Case GEA_SETTORE_AGRICOLTURA

                wLotti = True

        End Select

        GBL_PROVVIGIONI = wProvvigioni
        GBL_PROMOZIONI = wPromozioni
        GBL_DISTINTABASE = wDistinta
        GBL_VARIANTI = wVarianti
        GBL_IMBALLI = wImballi
        GBL_LOTTI = wLotti
        GBL_SOTTOSCORTA = wSottoScorta
        GBL_TAGLIECOLORI = wTagliaColori

    End Sub

    ''' <summary>
    ''' Looks up server settings from the e-mail user name and fills the mail fields only when a
    ''' server is found; otherwise the fields keep their values. DoEvents lets the wait cursor
    ''' appear before the lookup runs.
    ''' </summary>
    Private Sub BtnRicSMTP_Click(sender As Object, e As RoutedEventArgs) Handles BtnRicSMTP.Click
        Dim wSMTP As New Global_ServerSMTP
        Me.Cursor = Cursors.Wait
        DoEvents()
        wSMTP = RicercaServerSMTP(TextEmailUserName.Text)
        If wSMTP.SMTP_Server <> "" Then
            TextSMTP.Text = wSMTP.SMTP_Server
            TextSMTP_Port.Text = wSMTP.SMTP_Port
            TextPOP3.Text = wSMTP.POP3_Server
            TextPOP3_Port.Text = wSMTP.POP3_Port
            ComboSecurityProtocol.Text = wSMTP.SecurityProtocol
            CheckBoxUsaSystemWebMail.IsChecked = False
            ' Port "465" ticks System.Web.Mail, matching the note btnOk_Click shows for that port.
            ' Any other port leaves the box cleared.
            If wSMTP.SMTP_Port = "465" Then
                CheckBoxUsaSystemWebMail.IsChecked = True
            End If

        End If
        Me.Cursor = Nothing
    End Sub

    ''' <summary>Compacts the Access file through the Jet engine into a copy, then puts the copy in its place.</summary>
    Private Sub CompactDatabase(ByVal FileMDB As String)
        ' Compaction writes to a temporary file beside the original, such as
        ' AZIENDA.MDB.compact.tmp. A leftover file is deleted first because Jet compaction needs a
        ' destination that does not yet exist.
        Dim Tmp As String = FileMDB & ".compact.tmp"
        If System.IO.File.Exists(Tmp) Then System.IO.File.Delete(Tmp)
        Dim JRO As Object = CreateObject("JRO.JetEngine")
        JRO.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FileMDB, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Tmp)
        ' The original is overwritten only after compaction has succeeded. An exception from
        ' CompactDatabase leaves the original file untouched.
        System.IO.File.Copy(Tmp, FileMDB, True)
        System.IO.File.Delete(Tmp)
    End Sub

End Class
