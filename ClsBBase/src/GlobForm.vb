' Opens the application's forms, WPF windows, file and folder dialogs and a search form, and loads
' a folder tree into a TreeView. Outside WPF mode, forms share one MDI container held in MDIBase.
' The first launch creates that container and then blocks in its ShowDialog; later launches only
' add children to it. In WPF mode, forms go to LanciaForm and windows are owned by
' WPF_MENU_WINDOW. Each launcher runs the same user and permission gate when VerifyUser is set,
' and the open/save helpers all build their filters through Dialog_SetFilter.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Forms
Imports System.Drawing

Public Module GlobForm

    ''' <summary>
    ''' Has no As clause, so it is typed Object and the member calls made on it below are
    ''' late-bound. It stays Nothing until the first non-WPF LanciaFormInMDI call creates the
    ''' container, and every later MDI child reuses that instance as its parent.
    ''' </summary>
    Public MDIBase = Nothing


    ''' <summary>
    ''' Entry point for a form-based executable. It prepares the base first, then launches F in the
    ''' MDI container with VerifyUser False, so the start form never goes through the permission
    ''' gate. Any exception is reported together with the form name.
    ''' </summary>
    Sub StartEXE(F As System.Windows.Forms.Form, Optional FileIcona As String = "")
        Try

            ' Runs before the launch so that whatever SetBase prepares already exists when the
            ' first form is shown.
            SetBase(Nothing, False) 'creazione graphics

            LanciaFormInMDI(F, False, FileIcona)
        Catch ex As Exception
            Dim gestoreErrore As New ClsB_Base.Errore
            gestoreErrore.UnExpectedError(ClsB_Base.ErrInt.NoConfSetting, "FormName : " & F.Name, ex, True, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lancia Uno MDI FORM
    ''' </summary>
    ''' <param name="F"></param>
    ''' <param name="VerifyUser">se true verifica se la gestione della password è attiva e se l'utente è abilitato a lanciare il form</param>
    ''' <remarks></remarks>
    Sub LanciaFormInMDI(F As System.Windows.Forms.Form, Optional ByVal VerifyUser As Boolean = True, Optional ByVal FileIcona As String = "")
        ' In WPF mode there is no MDI container. The form goes to LanciaForm with the same
        ' arguments, and that path does not set VENDOR_SITE_HELP_PAGETOVIEW.
        If GBL_IsWpfApp Then
            LanciaForm(F, VerifyUser, FileIcona)
            Exit Sub
        End If

        Try

            'MDIBase serve come MDI Parent per evitare che il form vada sotto al menu
            Dim MustMax As Boolean = False
            ' MustMax is True only for the call that creates the container. That call later
            ' maximizes F, sets the icon and blocks in ShowDialog; every other call returns right
            ' after Show.
            If MDIBase Is Nothing Then
                MDIBase = New System.Windows.Forms.Form()
                MDIBase.IsMdiContainer = True
                MDIBase.Text = APPLICATION_NAME
                MustMax = True
            End If

            'verifica permessi
            If VerifyUser And GetAPPLICATION_FORMPERMIT_ENABLED() Then
                ' The outer condition uses And rather than AndAlso, so
                ' GetAPPLICATION_FORMPERMIT_ENABLED is evaluated even when VerifyUser is False. An
                ' empty or missing user name stops the launch with a message before any permission
                ' lookup.
                If Conv(GBLUSER_NAME, VariantType.String, "") = "" Then
                    Messaggio("Utente non identificato", "", True, False, False)
                    Exit Sub
                End If

                ' Permission is looked up by the form's Name with AllowEnter. A denial builds a
                ' Log entry, reports a handled NoPermission error and returns without showing F.
                If Not Form.IsFormPermit(F.Name, "", FormPermit_Verify.AllowEnter) Then
                    Dim Logg As New ClsB_Base.Log(GBLUSER_NAME & " ACCESS DENIED at form " & F.Name, Log.LogType.LTInfo, "", #1/1/1900#, "")
                    ErroreGestito(F.Name, "LanciaFormInMDI", ErrInt.NoPermission, Traduci("Accesso non autorizzato", GlobalLanguage.Unknown, True, True, False) & " : L'utente " & GBLUSER_NAME & " potrebbe non avere i requisiti necessari per accedere alla funzione.", Nothing)
                    Exit Sub
                End If
            End If

            'Verifica pagina autoMenu
            VENDOR_SITE_HELP_PAGETOVIEW = UCase(Conv(F.Name, VariantType.String, ""))
            ' The help page key is the upper-cased form name with every "_WPF" and "_SH" removed.
            ' For example, "frmClienti_WPF_SH" becomes "FRMCLIENTI_WPF_SH", then "FRMCLIENTI_SH",
            ' then "FRMCLIENTI". InStr returns a position, and any non-zero position counts as
            ' True.
            If InStr(VENDOR_SITE_HELP_PAGETOVIEW, "_WPF") Then VENDOR_SITE_HELP_PAGETOVIEW = VENDOR_SITE_HELP_PAGETOVIEW.Replace("_WPF", "")
            If InStr(VENDOR_SITE_HELP_PAGETOVIEW, "_SH") Then VENDOR_SITE_HELP_PAGETOVIEW = VENDOR_SITE_HELP_PAGETOVIEW.Replace("_SH", "")

            ' MdiParent must be set before Show so that the form opens inside the container
            ' instead of as a separate top-level window.
            F.MdiParent = MDIBase
            F.Show()

            If MustMax Then
                ' Only the child launched by the creating call is maximized. Later children keep
                ' whatever WindowState they already have.
                F.WindowState = FormWindowState.Maximized
                Try
                    ' Only the container receives the icon here. A missing file leaves the default
                    ' icon, and a failure while loading the icon is swallowed.
                    If IOExist(FileIcona) Then
                        MDIBase.Icon = New System.Drawing.Icon(FileIcona)
                    End If
                Catch ex As Exception
                End Try

                Dim cntErr As Integer = 0
                ' ShowDialog blocks until the container is closed, which keeps StartEXE waiting
                ' for the whole session. Exit Do is reached only when ShowDialog returns without
                ' throwing, so each exception reopens the container. From the eleventh failure
                ' onward, every further failure also raises an unexpected-error report.
                Do
                    Try
                        ' The title is set again before each reopening of the container.
                        MDIBase.Text = APPLICATION_NAME
                        MDIBase.ShowDialog()
                        Exit Do
                    Catch ex As Exception
                        cntErr += 1
                        If cntErr > 10 Then
                            Dim gestoreErrore As New ClsB_Base.Errore
                            gestoreErrore.UnExpectedError(ClsB_Base.ErrInt.NoOpenForm, "Errore di gestione della memoria. Si consiglia di chiudere l'applicazione.", ex, True, True)
                        End If
                    End Try
                Loop
            End If
        Catch ex As Exception
            Dim gestoreErrore As New ClsB_Base.Errore
            gestoreErrore.UnExpectedError(ClsB_Base.ErrInt.NoOpenForm, "FormName : " & F.Name, ex, True, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lancia un form NON MDI
    ''' </summary>
    ''' <param name="F"></param>
    ''' <param name="VerifyUser">se true verifica se la gestione della password è attiva e se l'utente è abilitato a lanciare il form</param>
    ''' <remarks></remarks>
    Sub LanciaForm(F As System.Windows.Forms.Form, Optional ByVal VerifyUser As Boolean = True, Optional ByVal FileIcona As String = "")

        Try
            'verifica permessi
            If VerifyUser And GetAPPLICATION_FORMPERMIT_ENABLED() Then
                If Conv(GBLUSER_NAME, VariantType.String, "") = "" Then
                    Messaggio("Utente non identificato", "", True, False, False)
                    Exit Sub
                End If

                If Not Form.IsFormPermit(F.Name, "", FormPermit_Verify.AllowEnter) Then
                    Dim Logg As New ClsB_Base.Log(GBLUSER_NAME & " ACCESS DENIED at form " & F.Name, Log.LogType.LTInfo, "", #1/1/1900#, "")
                    ErroreGestito(F.Name, "LanciaForm", ErrInt.NoPermission, Traduci("Accesso non autorizzato", GlobalLanguage.Unknown, True, True, False) & vbCrLf & "L'utente " & GBLUSER_NAME & " potrebbe non avere i requisiti necessari per accedere alla funzione.", Nothing)
                    Exit Sub
                End If
            End If

            ' Icon precedence is FileIcona, then APPLICATION_ICONA; if neither file exists, F
            ' keeps its own icon.
            If IOExist(FileIcona) Then
                F.Icon = New System.Drawing.Icon(FileIcona)
            Else
                If IOExist(APPLICATION_ICONA) Then
                    F.Icon = New System.Drawing.Icon(APPLICATION_ICONA)
                End If
            End If

            F.WindowState = FormWindowState.Maximized
            ' When GBL_WPF_LANCIAFORM_NOTAB is set, the form is modeless and the call returns at
            ' once. Otherwise ShowDialog blocks the caller until the form closes.
            If GBL_WPF_LANCIAFORM_NOTAB Then
                F.Show()
            Else
                F.ShowDialog()
            End If

        Catch ex As Exception
            Dim gestoreErrore As New ClsB_Base.Errore
            gestoreErrore.UnExpectedError(ClsB_Base.ErrInt.NoOpenForm, "FormName : " & F.Name, ex, True, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lancia una Window
    ''' </summary>
    ''' <param name="F"></param>
    ''' <param name="VerifyUser"></param>
    ''' <param name="FileIcona"></param>
    ''' <remarks></remarks>
    Sub LanciaWindow(F As Window, Optional ByVal VerifyUser As Boolean = True, Optional ByVal FileIcona As String = "")
        Try
            'verifica permessi
            If VerifyUser And GetAPPLICATION_FORMPERMIT_ENABLED() Then
                If Conv(GBLUSER_NAME, VariantType.String, "") = "" Then
                    Messaggio("Utente non identificato", "", True, False, False)
                    Exit Sub
                End If

                If Not Form.IsFormPermit(F.Name, "", FormPermit_Verify.AllowEnter) Then
                    Dim Logg As New ClsB_Base.Log(GBLUSER_NAME & " ACCESS DENIED at form " & F.Name, Log.LogType.LTInfo, "", #1/1/1900#, "")
                    ErroreGestito(F.Name, "LanciaWindow", ErrInt.NoPermission, Traduci("Accesso non autorizzato", GlobalLanguage.Unknown, True, True, False) & vbCrLf & "L'utente " & GBLUSER_NAME & " potrebbe non avere i requisiti necessari per accedere alla funzione.", Nothing)
                    Exit Sub
                End If
            End If

            ' Ownership ties the window to the WPF menu window. When no menu window is registered,
            ' the message names the setup step, but the window is still shown, unowned.
            If WPF_MENU_WINDOW IsNot Nothing Then
                F.Owner = WPF_MENU_WINDOW
            Else
                Messaggio("Inserire 'WPF_MENU_WINDOW = Me' durante il BaseMenuWpf.New()", "", True, False, False)
            End If

            VENDOR_SITE_HELP_PAGETOVIEW = UCase(Conv(F.Name, VariantType.String, ""))
            If InStr(VENDOR_SITE_HELP_PAGETOVIEW, "_WPF") Then VENDOR_SITE_HELP_PAGETOVIEW = VENDOR_SITE_HELP_PAGETOVIEW.Replace("_WPF", "")
            If InStr(VENDOR_SITE_HELP_PAGETOVIEW, "_SH") Then VENDOR_SITE_HELP_PAGETOVIEW = VENDOR_SITE_HELP_PAGETOVIEW.Replace("_SH", "")

            ' GBL_WPF_MAXIMIZED_WINDOWS decides the state before Show. The window is always
            ' modeless, so the call never waits for it to close.
            If GBL_WPF_MAXIMIZED_WINDOWS Then
                F.WindowState = WindowState.Maximized
            Else
                F.WindowState = WindowState.Normal
            End If
            F.Show()

        Catch ex As Exception
            Dim gestoreErrore As New ClsB_Base.Errore
            gestoreErrore.UnExpectedError(ClsB_Base.ErrInt.NoOpenForm, "FormName : " & F.Name, ex, True, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the chosen file, "" on cancel, or FileName unchanged if building or showing the
    ''' dialog throws. With GlobalFileType.Folder, it returns the folder browser's SelectedPath.
    ''' </summary>
    Function OpenDialog(FileName As String,
                        Optional Title As String = "",
                        Optional Filter_FileType As GlobalFileType = GlobalFileType.None) As String
        Dim r As String
        r = Dialog_OpenAndSave("OPEN", FileName, Title, Filter_FileType)
        Return r
    End Function

    ''' <summary>
    ''' Same contract as OpenDialog, but it uses a SaveFileDialog. With GlobalFileType.Folder it
    ''' still opens the folder browser.
    ''' </summary>
    Function SaveDialog(FileName As String,
                        Optional Title As String = "",
                        Optional Filter_FileType As GlobalFileType = GlobalFileType.None) As String
        Dim r As String
        r = Dialog_OpenAndSave("SAVE", FileName, Title, Filter_FileType)
        Return r
    End Function

    ''' <summary>
    ''' Returns every selected path, or Nothing on cancel, error or a Folder request, so callers
    ''' must test for Nothing rather than for an empty array.
    ''' </summary>
    Function OpenDialog_Multiselect(FileName As String,
                        Optional Title As String = "",
                        Optional Filter_FileType As GlobalFileType = GlobalFileType.None) As String()
        Dim r() As String
        r = Dialog_OpenAndSave_Multiselect("OPEN", FileName, Title, Filter_FileType)
        Return r
    End Function

    ''' <summary>
    ''' Builds a FileDialog filter as description|pattern pairs separated by "|". Each case ends
    ''' with a "|" so that the catch-all pair can follow. For example, Zip yields "File Zip
    ''' (*.zip)|*.zip|Tutti i file|*.*". None or any unlisted type yields only the catch-all pair.
    ''' Because the callers set FilterIndex to 1, the first listed type is preselected.
    ''' </summary>
    Private Function Dialog_SetFilter(
                           Optional ByVal Filter_FileType As _
                               GlobalFileType = GlobalFileType.None) As String
        Dim Filtro As String = ""
        Select Case Filter_FileType
            Case GlobalFileType.Text
                Filtro += "File txt (*.txt)|*.txt|"
            Case GlobalFileType.Image
                Filtro += "File jpg (*.jpg)|*.jpg|"
                Filtro += "File jpg (*.png)|*.png|"
                Filtro += "File gif (*.gif)|*.gif|"
                Filtro += "File tif (*.tif)|*.tif|"
                Filtro += "File bitmap (*.bmp)|*.bmp|"
            Case GlobalFileType.Exe
                Filtro += "File exe (*.exe)|*.exe|"
            Case GlobalFileType.Mdb
                Filtro += "File mdb (*.mdb)|*.mdb|"
            Case GlobalFileType.Zip
                Filtro += "File Zip (*.zip)|*.zip|"
            Case GlobalFileType.XML
                Filtro += "File XML (*.XML)|*.XML|"
            Case GlobalFileType.PDF
                Filtro += "File PDF (*.PDF)|*.PDF|"
            Case GlobalFileType.HTML
                Filtro += "File htm (*.htm)|*.htm|"
                Filtro += "File html (*.html)|*.html|"
            Case GlobalFileType.Doc
                Filtro += "File Microsoft Word (*.DOCX)|*.DOCX|"
                Filtro += "File Microsoft Word 2000 (*.DOC)|*.DOC|"
            Case GlobalFileType.CSV
                Filtro += "File txt (*.CSV)|*.CSV|"
            Case GlobalFileType.Excel
                Filtro += "File Microsoft Excel (*.XLSX)|*.XLSX|"
                Filtro += "File Microsoft Excel 2000 (*.XLS)|*.XLS|"
            Case GlobalFileType.Gif
                Filtro += "File gif (*.gif)|*.gif|"
                Filtro += "File jpg (*.jpg)|*.jpg|"
            Case GlobalFileType.XLSX_or_CSV
                Filtro += "File Microsoft Excel (*.XLSX)|*.XLSX|"
                Filtro += "File CSV (*.CSV)|*.CSV|"
            Case GlobalFileType.XML_or_P7M
                Filtro += "File XML (*.XML)|*.XML|"
                Filtro += "File P7M (*.P7M)|*.P7M|"
        End Select
        Filtro += "Tutti i file|*.*"
        Return Filtro
    End Function

    Private Function Dialog_OpenAndSave(TIPODIALOG As String, FileName As String,
                           Optional Title As String = "",
                           Optional Filter_FileType As GlobalFileType = GlobalFileType.None) As String
        Dim Filtro As String
        ' A folder request bypasses the filter entirely. SelectedPath is returned without checking
        ' the dialog result, so a cancel returns the path the box still holds, which starts as
        ' FileName.
        If Filter_FileType = GlobalFileType.Folder Then
            Dim a As System.Windows.Forms.FolderBrowserDialog
            Dim r As System.Windows.Forms.DialogResult
            a = New System.Windows.Forms.FolderBrowserDialog
            Try
                ' A failure while presetting the path or description is ignored, and the box opens
                ' with its defaults.
                a.SelectedPath = FileName
                a.Description = Title
            Catch ex As Exception

            End Try

            r = a.ShowDialog()
            Return a.SelectedPath
        Else

            Dim a As System.Windows.Forms.FileDialog
            ' The match is exact and case-sensitive: only "SAVE" gives a save dialog, and any
            ' other value gives an open dialog.
            Select Case TIPODIALOG
                Case "SAVE"
                    a = New System.Windows.Forms.SaveFileDialog
                Case Else
                    a = New System.Windows.Forms.OpenFileDialog
            End Select
            Try
                Filtro = Dialog_SetFilter(Filter_FileType)
                a.Filter = Filtro
                a.FilterIndex = 1

                'gestione del path
                Try
                    ' FileName is split into a folder and a file name to preset the dialog. If the
                    ' split fails, the dialog opens at its default location with no preset name.
                    a.InitialDirectory = IOFileProperty_Path(FileName)
                    a.FileName = IOFileProperty_Name(FileName)
                Catch ex As Exception

                End Try

                'gestione titolo
                If Title <> "" Then
                    a.Title = Title
                End If

                If a.ShowDialog = DialogResult.OK Then
                    Return a.FileName
                End If
                ' Cancel returns "". The outer Catch at 310 instead hands back the caller's
                ' FileName, so that a failure leaves the previous value in place.
                Return ""
            Catch
                Return FileName
            End Try


        End If
    End Function

    Private Function Dialog_OpenAndSave_Multiselect(TIPODIALOG As String, FileName As String,
                           Optional Title As String = "",
                           Optional Filter_FileType As GlobalFileType = GlobalFileType.None) As String()
        Dim Filtro As String

        ' Multiple selection is offered only for opening files. Folder and "SAVE" requests show a
        ' message and return Nothing.
        If Filter_FileType = GlobalFileType.Folder Then
            Messaggio("Funzione non disponibile", "", True, False, False)
            Return Nothing
        End If


        Dim a As System.Windows.Forms.OpenFileDialog
        Select Case TIPODIALOG
            Case "SAVE"
                Messaggio("Funzione non disponibile", "", True, False, False)
                Return Nothing
            Case Else
                a = New System.Windows.Forms.OpenFileDialog
        End Select
        Try
            Filtro = Dialog_SetFilter(Filter_FileType)
            a.Filter = Filtro
            a.FilterIndex = 1
            a.Multiselect = True

            'gestione del path
            Try
                a.InitialDirectory = IOFileProperty_Path(FileName)
                a.FileName = IOFileProperty_Name(FileName)
            Catch ex As Exception

            End Try

            'gestione titolo
            If Title <> "" Then
                ' The suffix tells the user that several files can be picked. It is added only
                ' when a Title is given; otherwise the dialog keeps its default title.
                a.Title = Title & " - Selezione Multipla : ABILITATA"
            End If

            If a.ShowDialog = DialogResult.OK Then
                Return a.FileNames
            End If
            Return Nothing
        Catch
            Return Nothing
        End Try
    End Function


    ''' <summary> Lancia un form di ricerca </summary>
    ''' <param name="TableName">Nome della tabella o della SELECT (se case quando i campi sono due)</param>
    ''' <param name="CodeFieldName">Nome del campo codice</param>
    ''' <param name="DescFieldName"> Nome del campo descrizione</param>
    ''' <param name="ValueCod"> se popolato ricerca di default</param>
    ''' <param name="ValueDesc"> se popolato ricerca di default</param>
    ''' <param name="Caption"> Titolo</param>
    ''' <param name="ExternalWhere"> Condizione permanente</param>
    ''' <param name="OwnerWindow"></param>
    ''' <param name="FormHandle"></param>
    ''' <param name="DescHeader">Descrizione Intestazione griglia di selezione</param>
    ''' <param name="NomeCampi"> Nome dei campi da visualizzare</param>
    ''' <param name="LunghezzaCampi">Percentuale lunghezza visualizzazione colonne</param>
    ''' <param name="ValueRitorno">Nome dei campi il cui rilascio verrà effettuato al caller alla chiusura dello search form</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function LoadSearchForm(ByVal TableName As String,
                            ByVal CodeFieldName As String, ByVal DescFieldName As String,
                            ByVal ValueCod As String, ByVal ValueDesc As String,
                            ByVal Caption As String,
                            Optional ByVal ExternalWhere As String = "",
                            Optional OwnerWindow As Window = Nothing,
                            Optional FormHandle As Object = Nothing,
                            Optional ByRef DescHeader() As String = Nothing,
                            Optional ByRef NomeCampi() As String = Nothing,
                            Optional ByRef LunghezzaCampi() As Integer = Nothing,
                            Optional ByRef ValueRitorno() As String = Nothing) As String
        Try

            ' Column parameters are checked only when DescHeader is supplied. NomeCampi and
            ' ValueRitorno are then required, and all three arrays must have the same Count;
            ' LunghezzaCampi is not checked.
            If DescHeader IsNot Nothing Then
                If NomeCampi Is Nothing Then
                    Wpf_MessageBox("Inserire elenco campi (EleCampi)", "", MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
                    Return ""
                End If
                If ValueRitorno Is Nothing Then
                    Wpf_MessageBox("Inserire array valori di ritorno (ValueRitorno)", "", MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
                    Return ""
                End If

                If Not DescHeader.Count = NomeCampi.Count Then
                    Wpf_MessageBox("Dimensione Array disallineata (DescHeader-EleCampi)", "", MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
                    Return ""
                End If
                If Not DescHeader.Count = ValueRitorno.Count Then
                    Wpf_MessageBox("Dimensione Array disallineata (DescHeader-ValueRitorno)", "", MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
                    Return ""
                End If

            End If

            Dim a As Boolean


            a = True 'numericWithoutDecimal è un optional nell'uc_SearchForm e per evitare tutta la parola si assegna True
            ' The search form lives in a DLL loaded from the application folder at run time.
            Dim AssemblyFile As String = APPLICATION_PATH & "\ClsB_BaseUC_Gruppi.DLL"

            Try
                Dim AssemblyDll As Assembly = LoadAssembly(AssemblyFile)

                Dim FullType As String
                ' The class name is the DLL file name without extension plus ".RicercaCodice",
                ' giving "ClsB_BaseUC_Gruppi.RicercaCodice". This works only while the namespace
                ' matches the file name.
                FullType = IOFileProperty_NameWithoutExt(AssemblyFile)
                'prepara la class da istanziare
                FullType = FullType & ".RicercaCodice"
                ' If the type is not found, GetType returns Nothing and CreateInstance throws.
                ' That exception is swallowed, and the function falls through to return "".
                Dim dllType As Type = AssemblyDll.GetType(FullType)
                'Crea un istanza della classe
                Dim instance As Object = Activator.CreateInstance(dllType)

                With instance
                    ' Ricerca is called late-bound on an Object, so its signature is checked only
                    ' at run time. A missing member or wrong arguments also end in the silent ""
                    ' return.
                    Return .Ricerca(TableName, CodeFieldName, DescFieldName, ValueCod, ValueDesc, Caption, ExternalWhere, OwnerWindow, FormHandle, DescHeader, NomeCampi, LunghezzaCampi, ValueRitorno)
                End With
            Catch ex As Exception

            End Try
        Catch ex As Exception
        End Try

        Return ""
    End Function


    ''' <summary>
    ''' Load o aggiorna la collection del table Manager
    ''' </summary>
    ''' <param name="DGM"></param>
    ''' <param name="TypeColl"></param>
    ''' <param name="TypeSel"></param>
    ''' <param name="ClsBiz">Nome delle classi di collegamento utilizzate per il salvataggio o la cancellazione</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function LoadCollectionManager(Optional ByVal DGM As DataGridManager = Nothing,
                             Optional ByVal TypeColl As _
                                       String = "M",
                             Optional ByVal TypeSel As String = "", Optional ByVal ClsBiz As DBClass = Nothing) As Boolean

        Try
            Dim IsVB6 As Boolean = True

            ' Passes the four arguments through and adds two Nothing arguments. Any exception
            ' becomes a False result.
            Return GlobalF35.LoadCollectionManagerWpf(DGM, TypeColl, TypeSel, ClsBiz, Nothing, Nothing)


        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Verifica la Code Access Security
    ''' </summary>
    ''' <remarks></remarks>
    ' The WPF box stands apart, so that the check runs where WPF is missing.
    Private Sub VerificaCodeAccessSecurity_Wpf(ByVal Comando As String)
        Wpf_MessageBox(Comando, "Comando", MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, True, False)
    End Sub

    ''' <summary>
    ''' Returns True unless reading the command-line arguments throws. In that case it returns False
    ''' and offers the user a command that grants full trust to the startup folder.
    ''' </summary>
    Function VerificaCodeAccessSecurity() As Boolean
        Dim localPath As String = System.Windows.Forms.Application.StartupPath
        Dim Programma As String = "C:\WINDOWS\Microsoft.NET\Framework\v2.0.50727\CasPol.exe"
        ' The URL is the startup folder with "\*" appended. For example, a startup path of D:\App
        ' gives "-url D:\App\* FullTrust -name ClassNet".
        Dim Parametri As String = "-m -ag 1.2 -url " & localPath & "\* FullTrust -name ClassNet"

        Dim EsitoVerifica = True
        Dim Loop_flg As Integer = 0

        ' The loop runs exactly once, so Loop_flg is always 1 inside it and the full message is
        ' always built on failure.
        For Loop_flg = 1 To 1
            Try
                Dim arguments() As String = System.Environment.GetCommandLineArgs()

            Catch ex As Exception
                EsitoVerifica = False
                Dim TestoMessaggio As String
                TestoMessaggio = Traduci("Attenzione !!", GlobalLanguage.Unknown, True, True, False) & vbCrLf

                If Loop_flg = 1 Then
                    TestoMessaggio += "Per poter funzionare correttamente, " & APPLICATION_NAME & " deve poter scrivere nella cartella " & localPath & vbCrLf
                    TestoMessaggio += "Code Access Security non è stato configurato per consentire queste operazioni." & vbCrLf
                    TestoMessaggio += vbCrLf
                    TestoMessaggio += "Se l'utente loggato è un amministatore, può eseguire il comando sotto riportato da 'Avvio'." & vbCrLf
                    TestoMessaggio += "Se l'utente loggato non è un amministatore e il software è stato installato in C:\PROGRAM\FILES l'applicazione deve essere installata in un altra cartella." & vbCrLf
                    TestoMessaggio += "In tutti gli altri casi si prega di contattare l'amministratore di sistema." & vbCrLf
                    TestoMessaggio += vbCrLf
                    TestoMessaggio += "Comando : " & Programma & " " & Parametri & vbCrLf
                    TestoMessaggio += vbCrLf
                    TestoMessaggio += "Copiare il comando ?" & vbCrLf
                    ' Answering Yes shows the command in the WPF box. If that throws, the command
                    ' is shown through Messaggio instead.
                    If MsgBox(TestoMessaggio, MsgBoxStyle.YesNo, "Verifica Code Addess Security") = vbYes Then
                        Try
                            VerificaCodeAccessSecurity_Wpf(Programma & " " & Parametri)
                        Catch ex2 As Exception
                            Messaggio(Programma & " " & Parametri, "", True, False, False)
                        End Try
                    End If
                End If
            End Try
        Next

        Return EsitoVerifica

    End Function

    ''' <summary>
    ''' Carica le info del filesystem in un treeview
    ''' </summary>
    ''' <param name="Path"></param>
    ''' <param name="iNodes"></param>
    ''' <param name="LoadOrigin">True = itera solo sulle sottocartelle dell'origine. FALSE = prend tutto l'albero</param>
    ''' <remarks></remarks>
    Function LoadPathOnTreeView(ByVal Path As String, ByVal iNodes As TreeNodeCollection, Optional ByVal LoadOrigin As Boolean = False) As Boolean
        ' A missing path exits early with the default value False. Recursive calls always pass
        ' True, so only the top call decides the layout. With Path C:\A holding subfolder B (with
        ' x.txt) and file y.txt, False gives [B[x.txt], y.txt] directly in iNodes, and True gives
        ' [A[B[x.txt], y.txt]].
        Try

            If IOPathExist(Path) = False Then Exit Function

            Dim allSubDirs As New Collection

            Dim curRoot As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Path)

            'variabili creazioni child
            Dim idx As Integer = 0

            'Carica le cartelle
            Dim NomeCartella As String = IOPathProperty_Name(Path)
            Dim dirNode As New TreeNode(NomeCartella)

            Dim StartNodes = curRoot.GetDirectories
            ' The return values of the recursive calls are ignored. A subfolder whose call fails
            ' contributes what it added before failing, and its sibling folders are still loaded.
            For Each i As System.IO.DirectoryInfo In StartNodes

                If LoadOrigin Then
                    LoadPathOnTreeView(i.FullName, dirNode.Nodes, True)
                Else
                    LoadPathOnTreeView(i.FullName, iNodes, True)
                End If


            Next

            ' dirNode is added after its subfolders are filled. Files added below still show,
            ' because the collection holds the node itself. With LoadOrigin False the files go
            ' straight into iNodes.
            If LoadOrigin Then iNodes.Add(dirNode)

            'Carica i files
            Dim StartFiles = curRoot.GetFiles
            Dim ite As String
            For Each fi As System.IO.FileInfo In StartFiles
                ite = fi.Name
                Dim filenode As New TreeNode(ite)
                If LoadOrigin Then dirNode.Nodes.Add(filenode) Else iNodes.Add(filenode)
            Next


            Return True
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Popola la array list con i files dal treeview
    ''' </summary>
    ''' <param name="Path"></param>
    ''' <param name="iNodes"></param>
    ''' <param name="aList">arraylist ritornata</param>
    ''' <remarks></remarks>
    Function GetCheckedFilesFromTreeView(ByVal Path As String, ByVal iNodes As TreeNodeCollection, ByVal aList As ArrayList) As Boolean

        ' The result is left in aList. The function value is True once the nodes are walked.
        Dim iNode As TreeNode

        ' A node's path is Path plus each ancestor's Text joined by "\". For a tree loaded with
        ' LoadOrigin False, pass the origin folder; for one loaded with True, pass its parent
        ' folder. For example, with Path "C:\A", a checked B holding a checked x.txt appends
        ' "C:\A\B" and then "C:\A\B\x.txt".
        For Each iNode In iNodes
            Dim curPath As String = Path & "\" & iNode.Text
            ' Checked folders are listed as well as files, and children are walked whether or not
            ' their parent is checked. aList is appended to, never cleared, so it must already
            ' exist.
            If iNode.Checked = True Then aList.Add(curPath)
            GetCheckedFilesFromTreeView(curPath, iNode.Nodes, aList)
        Next
        Return True


    End Function

End Module
