' Provides a menu bar and button strip for a record-editing window. It builds the command menu
' from the host window's name, the write permission and the hide flags. Most user actions become
' events that the host handles, so saving, deleting, printing and e-invoice steps stay in the
' host's code. SetControl has to run first, because it records the host window name, the linked
' DBClass and the flags that CreaBarraMenu reads. PDF, email and fax output all go through
' StampaPDF, which runs the host's FPrint handler with shared application globals pointing at a
' file and then polls for that file. Print_Special carries recipient, subject and body between the
' before and after hooks and the send routines.
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form
Imports ClsB_Base.IO
Imports ClsB_Base.GlobForm
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.VisualBasic

Public Class UCWPF_MenuBarGestione
    ''' <summary>
    ''' These events carry no arguments, so the host learns the context from application globals set
    ''' just before each raise, such as APPLICATION_PRINTPREVIEW and APPLICATION_PRINTEROFFICE.
    ''' </summary>
    Public Shadows Event FExit()
    Public Shadows Event FSave()
    Public Shadows Event FDelete()
    Public Shadows Event FPrint()
    Public Shadows Event FPrintDelete()

    Public Shadows Event FEFATT_CreaXml()
    Public Shadows Event FEFATT_InviaPEC()
    Public Shadows Event FEFATT_InviaSDI()
    Public Shadows Event FEFATT_VerificaSDI()

    ''' <summary>
    ''' Public so the host can read it; only the checkable item in the options menu sets it.
    ''' </summary>
    Public SaltaControlliValidazione As Boolean
    ''' <summary>
    ''' Recipient data for email and fax. ClsLink.Print_Special_Before replaces it before each send,
    ''' and the input prompts then edit it in place, using its current value as the default.
    ''' </summary>
    Public Print_Special As ClsB_Base.GestForm_Print_Special

    ''' <summary>
    ''' Linked data class. CreaBarraMenu dereferences it when the options menu is built, and
    ''' attachments, print settings and StampaPDF depend on it, so SetControl or SetClsLink must set
    ''' it before those paths run.
    ''' </summary>
    Private ClsLink As ClsB_Base.DBClass = Nothing
    ''' <summary>
    ''' In insert mode both the Delete button and the Delete menu item are left out.
    ''' </summary>
    Private InsertMode As Boolean = False
    Private PrintDeleteEnabled As Boolean = False

    ''' <summary>
    ''' Extra menu appended after the standard ones; CreaBarraMenu clears MenuPrinc, so calling it
    ''' again on its own drops this menu.
    ''' </summary>
    Private SalvaM1 As MenuItem = Nothing

    ''' <summary>
    ''' Host window name, used for the permission check and to choose the print titles and the
    ''' e-invoice submenu; it stays empty if the window could not be read.
    ''' </summary>
    Private NomeWndPadre As String = ""

    Private HideSave As Boolean = False
    Private HideDelete As Boolean = False
    Private HidePrint As Boolean = False
    Private HideOptions As Boolean = False

    ''' <summary>
    ''' When True, exit hides the host window instead of closing it, and DialogResult is left
    ''' untouched.
    ''' </summary>
    Public DisableClose As Boolean = False

    Private Sub UCWPF_MenuBar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    End Sub


    ''' <summary>
    ''' Order matters here. The host name, flags and ClsLink are stored before CreaBarraMenu runs
    ''' because that method reads all of them, and the extra menu is added afterwards because
    ''' CreaBarraMenu clears the menu bar.
    ''' </summary>
    Public Sub SetControl(iInsertMode As Boolean, ByRef iClsLink As ClsB_Base.DBClass,
                          Optional iPrintDeleteEnabled As Boolean = False, Optional iSalvaM1 As MenuItem = Nothing,
                          Optional iHideDelete As Boolean = False, Optional iHidePrint As Boolean = False,
                          Optional iHideOptions As Boolean = False, Optional iHideSave As Boolean = False)

        InsertMode = iInsertMode
        ClsLink = iClsLink
        PrintDeleteEnabled = iPrintDeleteEnabled

        ' The window is late-bound. If reading Name throws, the empty default name is kept, and
        ' then neither the document titles nor the e-invoice submenu are used.
        Dim MyWnd As Object = GetWindow(BtnSave)
        Try
            NomeWndPadre = MyWnd.Name
        Catch ex As Exception
        End Try

        HideSave = iHideSave
        HideDelete = iHideDelete
        HidePrint = iHidePrint
        HideOptions = iHideOptions

        CreaBarraMenu()

        ' Without write permission, Save and Delete are hidden; Hidden keeps their layout space,
        ' so the strip does not shift.
        If IsFormPermit(NomeWndPadre, "", ClsB_Base.FormPermit_Verify.SCRITTURA) = False Then
            BtnSave.Visibility = Visibility.Hidden
            BtnDelete.Visibility = Visibility.Hidden
        End If

        If HideSave = True Then
            BtnSave.Visibility = Visibility.Hidden
        End If
        ' Delete also disappears in insert mode, matching the menu, which leaves out the Delete
        ' item under the same conditions.
        If InsertMode = True Or HideDelete = True Then
            BtnDelete.Visibility = Visibility.Hidden
        End If

        If HidePrint = True Then
            BtnPrint.Visibility = Visibility.Hidden
            BtnPrintPreview.Visibility = Visibility.Hidden
        End If

        If Not iSalvaM1 Is Nothing Then
            SalvaM1 = iSalvaM1
            AddMenu(SalvaM1)
        End If

        ' The status text starts empty and is set only around long actions, so it reads empty
        ' while idle.
        Attivita.FontSize = 18
        Attivita.Text = ""
    End Sub
    Public Sub SetClsLink(ByRef Cls As ClsB_Base.DBClass)
        ClsLink = Cls
    End Sub

    Public Sub AddMenu(M1 As MenuItem)
        MenuPrinc.Items.Add(M1)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole menu bar from the stored flags. It can be called again after they change,
    ''' but any menu added through AddMenu must then be added again.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim MyWnd As Window = GetWindow(Me)

        MenuPrinc.Items.Clear()

        Dim menuComandi As MenuItem = Wpf_SetMenuItem("Comandi", Nothing)

        'MANTIS 2034
        If IsFormPermit(NomeWndPadre, "", ClsB_Base.FormPermit_Verify.SCRITTURA) = True Then
            If HideSave = False Then
                ' Items with a key label pass their handler a second time, together with the host
                ' window and the key name, as Print, Preview and Help do.
                menuComandi.Items.Add(Wpf_SetMenuItem("Salva", AddressOf BtnSave_Click, "save.png", , AddressOf BtnSave_Click, MyWnd, "F5"))
            End If

            If InsertMode = False And HideDelete = False Then
                menuComandi.Items.Add(Wpf_SetMenuItem("Elimina", AddressOf BtnDelete_Click, "delete.png", , AddressOf BtnDelete_Click, MyWnd, "F8"))
            End If
            menuComandi.Items.Add(New Separator)
        End If

        If HidePrint = False Then
            Dim Title1 As String = "Stampe Scheda"
            Dim Title2 As String = "Invia Email"
            ' For the three document windows the print titles change. For example, "fatt01_wpf" is
            ' upper-cased, matches and gives "Stampe Documento"; any other name keeps "Stampe
            ' Scheda".
            Select Case UCase(NomeWndPadre)
                Case "ORDI01_WPF", "DDT01_WPF", "FATT01_WPF"
                    Title1 = "Stampe Documento"
                    Title2 = "Invia PDF per Email"
                Case Else
            End Select

            Dim menuStampe As MenuItem = Wpf_SetMenuItem(Title1, Nothing, "PRINT.png")
            menuStampe.Items.Add(Wpf_SetMenuItem("Anteprima di Stampa", AddressOf BtnPrintPreview_Click, "PRINTPREVIEW.png", , AddressOf BtnPrintPreview_Click, MyWnd, "Ctrl-F9"))
            menuStampe.Items.Add(Wpf_SetMenuItem("Stampa", AddressOf BtnPrint_Click, "PRINT.png", , AddressOf BtnPrint_Click, MyWnd, "F9"))
            menuStampe.Items.Add(Wpf_SetMenuItem("Stampa PDF", AddressOf BtnPrintPDF_Click, "PDF.png"))
            menuStampe.Items.Add(Wpf_SetMenuItem(Title2, AddressOf BtnPrintEmail_Click, "mail.png"))
            'AS401
            ''PRINT_FAX senza limite
            If APPLICATION_FAX_PRODUCT <> "" Then
                ' Fax is offered only when a fax product is configured, and SendFax additionally
                ' needs a fax folder.
                menuStampe.Items.Add(Wpf_SetMenuItem("Invia Fax", AddressOf BtnPrintFax_Click, "LW_PRINT.gif"))
            End If

            ' The cancel-print item appears only when SetControl received iPrintDeleteEnabled =
            ' True.
            If PrintDeleteEnabled = True Then
                menuStampe.Items.Add(Wpf_SetMenuItem("Annulla Stampa", AddressOf BtnPrintDelete_Click))
            End If
            menuComandi.Items.Add(menuStampe)

            '----------------------------------------------
            Select Case UCase(NomeWndPadre)
                ' The e-invoicing submenu is added only for the invoice window, and only while
                ' printing is not hidden, since this block sits inside the HidePrint check.
                Case "FATT01_WPF"
                    Dim menuEFATT As MenuItem = Wpf_SetMenuItem("Fatturazione Elettronica", Nothing, "MelviRo.png")
                    menuEFATT.Items.Add(Wpf_SetMenuItem("Genera File XML", AddressOf BtnEFATT_CreaXml_Click, "ExpXML.png"))
                    menuEFATT.Items.Add(Wpf_SetMenuItem("Accedi a Fatture e Corrispettivi", AddressOf BtnEFATT_FattureCorrispettivi_Click, "IWeb.png"))
                    menuEFATT.Items.Add(Wpf_SetMenuItem("Invia File XML via Email", AddressOf BtnEFATT_InviaPEC_Click, "mail.png"))
                    menuEFATT.Items.Add(Wpf_SetMenuItem("Invia File XML via Web-Service", AddressOf BtnEFATT_InviaSDI_Click, "IWeb.png"))
                    menuEFATT.Items.Add(Wpf_SetMenuItem("Verifica Esito Invio tramite Web-Service", AddressOf BtnEFATT_VerificaSDI_Click, "INet.png"))
                    menuComandi.Items.Add(menuEFATT)
            End Select
            menuComandi.Items.Add(New Separator)
            '----------------------------------------------
        End If

        ' The to-do list, help and exit items are added whatever the permission and hide flags.
        menuComandi.Items.Add(Wpf_SetMenuItem(ClsB_Base.ToDoList.GBL_MSG_TODOLIST, Sub() ToDoList_Visua(), "TODO.png"))
        menuComandi.Items.Add(Wpf_SetMenuItem("Guida", AddressOf BtnHelp_Click, "help.png", , AddressOf BtnHelp_Click, MyWnd, "F1"))
        menuComandi.Items.Add(New Separator)
        ' The ESC key goes through BtnExit_ESC_Click, which may ask for confirmation, while a
        ' click on the menu item calls BtnExit_Click directly.
        menuComandi.Items.Add(Wpf_SetMenuItem("Uscita", AddressOf BtnExit_Click, "exit.png", , AddressOf BtnExit_ESC_Click, MyWnd, "ESC"))
        MenuPrinc.Items.Add(menuComandi)

        If HideOptions = False Then
            Dim menuOpzioni As MenuItem = Wpf_SetMenuItem("Opzioni", Nothing)
            Dim IsVisible As Boolean = True

            Dim chkSaltaControlliValidazione As New System.Windows.Controls.MenuItem
            ' This item is built by hand rather than with Wpf_SetMenuItem because it needs
            ' IsCheckable and the Checked and Unchecked handlers.
            chkSaltaControlliValidazione.Header = Traduci("Salta Controlli di Validazione", ClsB_Base.Global.GlobalLanguage.Inglese)
            chkSaltaControlliValidazione.IsCheckable = True
            chkSaltaControlliValidazione.Icon = Wpf_CreaImagine(APPLICATION_PATH & "\bug.png", 16, 16)
            ' Checked and Unchecked share one handler that copies IsChecked, so the public flag
            ' follows every toggle.
            AddHandler chkSaltaControlliValidazione.Checked, AddressOf BtnSaltaControlli_Click
            AddHandler chkSaltaControlliValidazione.Unchecked, AddressOf BtnSaltaControlli_Click
            menuOpzioni.Items.Add(chkSaltaControlliValidazione)

            If HidePrint = False Then
                menuOpzioni.Items.Add(Wpf_SetMenuItem("Impostazioni di Stampa", AddressOf BtnPrintSetting_Click, "PrintSetting.png"))
            End If
            ' The attachment commands need ClsLink to report an enabled folder plus write
            ' permission; this permission check uses this control's own name, not the host window
            ' name.
            If ClsLink.Allegati_GetFolder_Enabled = True Then
                If IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.SCRITTURA) = True Then
                    menuOpzioni.Items.Add(New Separator)
                    menuOpzioni.Items.Add(Wpf_SetMenuItem("Importa Allegato", AddressOf BtnImportAllegato_Click, "Import.png"))
                    menuOpzioni.Items.Add(Wpf_SetMenuItem("Cartella Allegati", AddressOf BtnFolderAllegati_Click, "IFolder.png"))
                End If
            End If
            MenuPrinc.Items.Add(menuOpzioni)
        End If
        MenuPrinc.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Shows a guidance message, then opens the online invoicing portal address through
    ''' ExecuteWinCmd.
    ''' </summary>
    Private Sub BtnEFATT_FattureCorrispettivi_Click(sender As Object, e As RoutedEventArgs)
        Dim S As String = ""
        S += "Si sta per accedere al portale 'Fatture e Corrispettivi' dell'Agenzia Delle Entrate" + vbCrLf
        S += "Per importare il file XML della fattura elettronica generato, dopo essersi autenticati, accedere alla Funzione 'Fatturazione elettronica e Conservazione' " + vbCrLf

        ClsB_Base.Global.Messaggio(S)
        Dim URL As String = "https://ivaservizi.agenziaentrate.gov.it/ser/fatturewizard/#/home?v=1638185629424"
        ClsB_Base.Global.ExecuteWinCmd(URL, "", False, True)
    End Sub
    ''' <summary>
    ''' All four e-invoice handlers follow the same pattern. They save the host cursor, show the
    ''' wait cursor, run DoEvents so the change is drawn, raise the event, then restore the cursor;
    ''' the work itself happens in the host's handler.
    ''' </summary>
    Private Sub BtnEFATT_CreaXml_Click(sender As Object, e As RoutedEventArgs)
        Dim MyWnd As Object = GetWindow(Me)
        Dim OldCursor As Cursor = MyWnd.Cursor
        MyWnd.Cursor = Cursors.Wait

        DoEvents()
        RaiseEvent FEFATT_CreaXml()

        MyWnd.Cursor = OldCursor
    End Sub
    Private Sub BtnEFATT_InviaPEC_Click(sender As Object, e As RoutedEventArgs)
        Dim MyWnd As Object = GetWindow(Me)
        Dim OldCursor As Cursor = MyWnd.Cursor
        MyWnd.Cursor = Cursors.Wait

        DoEvents()
        RaiseEvent FEFATT_InviaPEC()

        MyWnd.Cursor = OldCursor
    End Sub
    Private Sub BtnEFATT_InviaSDI_Click(sender As Object, e As RoutedEventArgs)
        Dim MyWnd As Object = GetWindow(Me)
        Dim OldCursor As Cursor = MyWnd.Cursor
        MyWnd.Cursor = Cursors.Wait

        DoEvents()
        RaiseEvent FEFATT_InviaSDI()

        MyWnd.Cursor = OldCursor
    End Sub
    Private Sub BtnEFATT_VerificaSDI_Click(sender As Object, e As RoutedEventArgs)
        Dim MyWnd As Object = GetWindow(Me)
        Dim OldCursor As Cursor = MyWnd.Cursor
        MyWnd.Cursor = Cursors.Wait

        DoEvents()
        RaiseEvent FEFATT_VerificaSDI()

        MyWnd.Cursor = OldCursor
    End Sub

    Private Sub ToDoList_Visua()
        ClsB_Base.ToDoList.ViewToDoList()
    End Sub

    ''' <summary>
    ''' With APPLICATION_CONFERMA_ESC set, ESC asks before leaving without saving and exits only on
    ''' Yes; otherwise it exits straight away.
    ''' </summary>
    Private Sub BtnExit_ESC_Click(sender As Object, e As RoutedEventArgs)
        If APPLICATION_CONFERMA_ESC = True Then
            DoEvents()
            If Wpf_MessageBox("Si vuole uscire senza salvare ?",, Forms.MessageBoxButtons.YesNo) = Forms.DialogResult.Yes Then
                BtnExit_Click(Me, Nothing)
            End If
        Else
            BtnExit_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Raises FExit first so the host can react, then closes the nearest enclosing window found by
    ''' walking Parent upward from this control.
    ''' </summary>
    Private Sub BtnExit_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent FExit()

        Dim Cont As Object = Me
        Try
            ' The walk stops at the first ancestor whose direct base type is Window, that is, a
            ' class derived from Window. If the Parent chain runs out, the late-bound call on
            ' Nothing throws and the outer Catch ends the walk without closing anything.
            While True
                Dim S As String = Cont.GetType.BaseType.ToString
                Select Case S
                    Case "System.Windows.Window"
                        Dim Wnd As Window = Cont
                        Try
                            ' Setting DialogResult throws when the window was not shown as a
                            ' dialog; the separate Try lets Close still run in that case.
                            If Me.DisableClose = False Then Wnd.DialogResult = False
                        Catch ex As Exception
                        End Try
                        Try
                            If Me.DisableClose = False Then
                                Wnd.Close()
                            Else
                                'Disable Close per Preview senza 'Me.Hide', altrimenti l'uscita viene invocata dalla window principale attiva 
                                Wnd.Owner = Nothing
                                Wnd.Hide()
                            End If
                        Catch ex As Exception
                        End Try
                        Exit While
                    Case Else
                        Cont = Cont.Parent
                End Select
            End While
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The status text is set before FSave and cleared after it, so it belongs only to the time the
    ''' host's handler runs.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        Attivita.Text = "Salvataggio in corso ..."

        RaiseEvent FSave()

        Attivita.Text = ""
    End Sub

    ''' <summary>
    ''' FDelete is raised only after the user confirms with Yes; No leaves everything untouched.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As RoutedEventArgs)
        If Wpf_MessageBox("Si vuole eliminare la registrazione ?",, Forms.MessageBoxButtons.YesNo) = Forms.DialogResult.Yes Then
            Attivita.Text = "Eliminazione in corso ..."

            RaiseEvent FDelete()

            Attivita.Text = ""
        End If
    End Sub

    Private Sub BtnHelp_Click(sender As Object, e As RoutedEventArgs)
        [Help]()
    End Sub

    ''' <summary>
    ''' Exposes the XAML button field. Assigning replaces only the reference this class uses, not
    ''' the element in the visual tree.
    ''' </summary>
    Property Btn_Print As Button
        Get
            Return BtnPrint
        End Get
        Set(value As Button)
            BtnPrint = value
        End Set
    End Property
    Property Btn_Delete As Button
        Get
            Return BtnDelete
        End Get
        Set(value As Button)
            BtnDelete = value
        End Set
    End Property

    ''' <summary>
    ''' Print and preview raise the same FPrint event; the host tells them apart by
    ''' APPLICATION_PRINTPREVIEW, which must be set before raising.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As Object, e As RoutedEventArgs)
        APPLICATION_PRINTPREVIEW = False
        Attivita.Text = Traduci("Stampa in corso", ClsB_Base.Global.GlobalLanguage.Inglese)

        Dim MyWnd As Object = GetWindow(Me)
        Dim OldCursor As Cursor = MyWnd.Cursor
        MyWnd.Cursor = Cursors.Wait

        DoEvents()
        RaiseEvent FPrint()

        MyWnd.Cursor = OldCursor
        Attivita.Text = ""
    End Sub
    Private Sub BtnPrintPreview_Click(sender As Object, e As RoutedEventArgs)
        APPLICATION_PRINTPREVIEW = True
        Attivita.Text = Traduci("Anteprima di stampa in corso", ClsB_Base.Global.GlobalLanguage.Inglese)

        Dim MyWnd As Object = GetWindow(Me)
        Dim OldCursor As Cursor = MyWnd.Cursor
        MyWnd.Cursor = Cursors.Wait

        DoEvents()
        RaiseEvent FPrint()

        MyWnd.Cursor = OldCursor
        Attivita.Text = ""
    End Sub
    ''' <summary>
    ''' Uses the same parent walk as BtnExit_Click and returns the first ancestor derived from
    ''' Window, or Nothing when the chain ends.
    ''' </summary>
    Private Function GetWNDParent() As Window
        Dim Cont As Object = Me
        Try
            While True
                Dim S As String = Cont.GetType.BaseType.ToString
                Select Case S
                    Case "System.Windows.Window"
                        Return Cont
                    Case Else
                        Cont = Cont.Parent
                End Select
            End While
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    Private Sub BtnPrintPDF_Click(sender As Object, e As RoutedEventArgs)
        ' PDF output needs a library file in the application folder. If it is absent, the user is
        ' told and pointed to a download page, and nothing is printed.
        Dim FilePDF As String = APPLICATION_PATH & "\itextsharp.dll"
        If IOExist(FilePDF) = False Then
            Messaggio("itextsharp.dll mancante o non compatibile" & vbCrLf & "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione")
            ExecuteWinCmd("http://sourceforge.net/projects/itextsharp/")
            Exit Sub
        End If

        Attivita.Text = "Stampa PDF in corso ..."

        Dim MyWnd As Object = GetWindow(Me)
        Dim OldCursor As Cursor = MyWnd.Cursor
        MyWnd.Cursor = Cursors.Wait

        DoEvents()

        ' The default name goes in the export folder. For example, user name "USER1" gives
        ' "...\STAMPA_USER1.PDF", while an empty user name keeps "STAMPA.PDF".
        Dim PdfName As String = GetPath_Export("") & "\STAMPA.PDF"
        If Conv(GBLUSER_NAME) <> "" Then
            PdfName = GetPath_Export("") + "\STAMPA_" + Conv(GBLUSER_NAME) + ".PDF"
        End If
        Try
            ' If the host window has a late-bound GetPDFName method, its result replaces the
            ' default; if not, the call throws and the default stays.
            Dim MyLink As Object = GetWNDParent()
            If Not MyLink Is Nothing Then
                PdfName = MyLink.GetPDFName()
            End If
        Catch ex As Exception
        End Try

        ' The save dialog lets the user change the name. StampaPDF returns False at once for an
        ' empty name, and here it runs with ViewFile left True.
        PdfName = SaveDialog(PdfName, "Nome File", ClsB_Base.Global.GlobalFileType.PDF_Reader)
        StampaPDF(PdfName)

        MyWnd.Cursor = OldCursor

        Attivita.Text = ""
    End Sub
    ''' <summary>
    ''' The after hook and the success message run only when SendFax reports a produced PDF.
    ''' </summary>
    Private Sub BtnPrintFax_Click(sender As Object, e As RoutedEventArgs)
        Attivita.Text = "Invio FAX In corso ..."

        ''MANTIS 000255
        Dim MyWnd As Object = GetWindow(Me)
        Dim OldCursor As Cursor = MyWnd.Cursor
        MyWnd.Cursor = Cursors.Wait

        DoEvents()
        Try
            ' Print_Special_Before loads the recipient defaults from ClsLink, so it must run
            ' before SendFax prompts for the number.
            Print_Special_Before("FAX")

            'MANTIS 2292
            If SendFax() = True Then
                Print_Special_After("FAX")
                Messaggio("Operazione eseguita correttamente")
            End If
        Catch ex As Exception
            Messaggio("Operazione fallita")
        End Try

        MyWnd.Cursor = OldCursor

        Attivita.Text = ""


    End Sub
    ''' <summary>
    ''' The email path matches the fax one: the library check comes first, then the hooks bracket
    ''' SendEmail, and the cursor is restored even when sending throws, because the exception is
    ''' caught here.
    ''' </summary>
    Private Sub BtnPrintEmail_Click(sender As Object, e As RoutedEventArgs)
        Dim FilePDF As String = APPLICATION_PATH & "\itextsharp.dll"
        If IOExist(FilePDF) = False Then
            Messaggio("itextsharp.dll mancante o non compatibile" & vbCrLf & "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione")
            ExecuteWinCmd("http://sourceforge.net/projects/itextsharp/")

            Exit Sub
        End If

        Attivita.Text = "Invio EMail In corso ..."

        'MANTIS 0000335: Stampe (Email) - Per errore di inserimento dell'indirizzo email, non è possibile rimanere in Attesa
        Dim MyWnd As Object = GetWindow(Me)
        Dim OldCursor As Cursor = MyWnd.Cursor
        MyWnd.Cursor = Cursors.Wait
        DoEvents()

        Try
            Print_Special_Before("EM")

            'MANTIS 2292
            If SendEmail() = True Then
                Print_Special_After("EM")
                Messaggio("Operazione eseguita correttamente")
            End If
        Catch ex As Exception
            Messaggio("Email NON inviata")
        End Try

        MyWnd.Cursor = OldCursor

        Attivita.Text = ""
    End Sub


    Private Sub BtnPrintDelete_Click(sender As Object, e As RoutedEventArgs)
        Dim MyWnd As Object = GetWindow(Me)
        Dim OldCursor As Cursor = MyWnd.Cursor
        MyWnd.Cursor = Cursors.Wait

        DoEvents()
        RaiseEvent FPrintDelete()

        MyWnd.Cursor = OldCursor
    End Sub

    ''' <summary>
    ''' sender is late-bound; the item's IsChecked is copied into the public flag on each toggle.
    ''' </summary>
    Private Sub BtnSaltaControlli_Click(sender As Object, e As RoutedEventArgs)
        SaltaControlliValidazione = sender.IsChecked
    End Sub
    Private Sub BtnPrintSetting_Click(sender As Object, e As RoutedEventArgs)
        FPrintSetting()
    End Sub


    ''' <summary>
    ''' An empty folder stops the import and shows the message supplied by ClsLink.
    ''' </summary>
    Private Sub BtnImportAllegato_Click(sender As Object, e As RoutedEventArgs)
        Dim Dir As String = ClsLink.Allegati_GetFolder
        If Dir = "" Then
            Messaggio(ClsLink.Allegati_MSG_NOTALLOWED)
            Exit Sub
        End If

        Dim Path As String = OpenDialog("", "Seleziona file")
        ClsLink.Allegati_CopyFile(Path)
    End Sub
    Private Sub BtnFolderAllegati_Click(sender As Object, e As RoutedEventArgs)
        ClsLink.Allegati_ShowFolder()
    End Sub

    ''' <summary>
    ''' Returns True only when the fax PDF was created and InvioFax was called. A missing fax folder
    ''' or an empty number leaves it False and no file is made.
    ''' </summary>
    Private Function SendFax() As Boolean

        '------------------------------------
        'MANTIS 2292
        Dim Exit_Sub As Boolean = False
        '------------------------------------

        Try
            If APPLICATION_FAX_FOLDER = "" Then
                Messaggio("Per utilizzare questa funzione è necessario avere installato un Fax server in grado di catturare e spedire un file depositato in una cartella condivisa quindi settare la cartella condivisa da 'Configurazione'.")
                Exit Function
            End If

            Print_Special.FaxNumber = Wpf_InputBox("Inserire il numero di fax del destinatario", GetWindowTitle(Me), Print_Special.FaxNumber)

            ' Strips spaces, slashes and dashes from the number entered at the prompt, e.g.
            ' "02 / 123-45" becomes "0212345". The same value is embedded in the file name.
            Print_Special.FaxNumber = Print_Special.FaxNumber.Replace(" ", "")
            Print_Special.FaxNumber = Print_Special.FaxNumber.Replace("/", "")
            Print_Special.FaxNumber = Print_Special.FaxNumber.Replace("-", "")
            If Print_Special.FaxNumber <> "" Then
                ' The name is built from the fax folder, window title, date stamp and cleaned
                ' number. For example, title "Fattura" and number "0212345" give
                ' "<folder>\Fattura_<stamp>_0212345.PDF".
                Dim PdfName As String = APPLICATION_FAX_FOLDER & "\" & GetWindowTitle(Me) & "_" & ConvD_AAAAMMGG(Now, True) & "_" & Print_Special.FaxNumber & ".PDF"
                ' ViewFile is False, so the PDF is produced for sending and not shown.
                Exit_Sub = StampaPDF(PdfName, False)
                If Exit_Sub = True Then
                    ClsB_Base.Global.InvioFax(Conv(Print_Special.FaxNumber), Conv(Print_Special.Destination), Conv(Print_Special.Subject), Conv(Print_Special.Body), Conv(Print_Special.CliFor), PdfName)
                Else
                    Messaggio("Operazione fallita")
                End If
            End If
        Catch ex As Exception
            Dim Err As New ClsB_Base.Errore
            Err.UnExpectedError(ClsB_Base.ErrInt.err_Shared, "Operazione fallita")
        End Try

        Return Exit_Sub
    End Function

    ''' <summary>
    ''' Returns True only when the PDF was produced and InvioEMail was called; an empty address at
    ''' the prompt skips everything and returns False.
    ''' </summary>
    Private Function SendEmail() As Boolean

        '------------------------------------
        'MANTIS 2292
        Dim Exit_Sub As Boolean = False
        '------------------------------------

        Try
            Print_Special.EMailAddress = Wpf_InputBox("Inserire l'indirizzo EMail", GetWindowTitle(Me), Print_Special.EMailAddress)
            If Print_Special.EMailAddress <> "" Then
                ' The name is built without an extension, and ".PDF" is appended both for printing
                ' and for the attachment, so both point at
                ' "<archive>\<address>_<title>_<stamp>.PDF".
                Dim PdfName As String = GetPath_Archivio("EMAIL") & "\" & Print_Special.EMailAddress & "_" & GetWindowTitle(Me) & "_" & ConvD_AAAAMMGG(Now, True)
                Exit_Sub = StampaPDF(PdfName & ".PDF", False)
                If Exit_Sub = True Then
                    ClsB_Base.Global.InvioEMail(ClsB_Base.Global.COMPANY_EMAIL, Print_Special.EMailAddress, Print_Special.Subject, Print_Special.Body, , , , PdfName & ".PDF", False)
                Else
                    Messaggio("Email NON inviata")
                End If
            End If
        Catch ex As Exception
            Dim Err As New ClsB_Base.Errore
            Err.UnExpectedError(ClsB_Base.ErrInt.err_Shared, "L'email non è stata inviata correttamente")
        End Try

        Return Exit_Sub
    End Function

    'MANTIS VB MEM
    Protected Overridable Sub Print_Special_Before(TypeOfPrint As String)
        Try
            Print_Special = ClsLink.Print_Special_Before()
        Catch ex As Exception
        End Try

        ' In VB, comparing a String to Nothing is also True for an empty string, so the defaults
        ' apply whenever the address is empty or missing.
        If Print_Special.EMailAddress = Nothing Then
            ' The fax number is reset only when missing, so a number supplied by the link
            ' survives.
            If Print_Special.FaxNumber = Nothing Then Print_Special.FaxNumber = ""
            Print_Special.EMailAddress = ""

            Print_Special.CliFor = ""
            Print_Special.Destination = ""

            If Conv(Print_Special.Subject) = "" Then
                ' The subject falls back to the window title, and the body is cleared only if the
                ' subject is still empty after that.
                Print_Special.Subject = GetWindowTitle(Me)
            End If

            If Conv(Print_Special.Subject) = "" Then
                Print_Special.Body = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Overridable hook run after a successful send. It passes ClsLink the target for the channel
    ''' ("EM" gives the email address, "FAX" the fax number) and a text of the form "Body : ...";
    ''' with no ClsLink it does nothing.
    ''' </summary>
    Protected Overridable Sub Print_Special_After(TypeOfPrint As String)
        If Not ClsLink Is Nothing Then
            Dim Target As String = ""
            If TypeOfPrint = "EM" Then
                Target = Print_Special.EMailAddress
            End If
            If TypeOfPrint = "FAX" Then
                Target = Print_Special.FaxNumber
            End If


            Dim TextMail As String = ""
            TextMail += "Body : " & Print_Special.Body & vbCrLf

            ClsLink.Print_Special_After(TypeOfPrint, Print_Special.Subject, Target, Print_Special.CliFor, TextMail, "")
        End If
    End Sub

    'MANTIS VB 0000173: Allegati email se in stampa
    Private Function StampaPDF(NomeFilePDF As String, Optional ViewFile As Boolean = True) As Boolean
        ' Produces the PDF by having the host's FPrint handler print through a PrinterDoc that
        ' ClsLink configures; an empty name returns False with no work.
        If NomeFilePDF = "" Then
            Return False
        End If

        'MANTIS 2290
        Dim Funz_Stampa As Boolean = False
        Dim PrintOff As Object = New ClsB_Base.PrinterDoc
        Try
            ' The host's FPrint handler runs in preview mode here, with the globals below naming
            ' the printer object and the target file.
            APPLICATION_PRINTPREVIEW = True
            'MANTIS 2292
            PrintOff.ViewFile = ViewFile
            ClsLink.SetPrinterOffice(PrintOff, False, NomeFilePDF)

            ' The printing code reads these globals during FPrint. The existing file is then
            ' deleted, so the existence check below succeeds only for a file written by this
            ' print.
            APPLICATION_PRINTEROFFICE = PrintOff
            APPLICATION_PRINTEROFFICE_FILENAME = NomeFilePDF

            'MANTIS AS400_2291
            IOKill(NomeFilePDF)

            Dim MyWnd As Object = GetWindow(Me)
            Dim OldCursor As Cursor = MyWnd.Cursor
            MyWnd.Cursor = Cursors.Wait

            DoEvents()
            RaiseEvent FPrint()

            MyWnd.Cursor = OldCursor

            ' Polls for the file up to six times with Wait(1) between checks, five waits in all;
            ' if the sixth check fails, the result stays False.
            Dim i As Integer = 0
            Do
                If IOExist(NomeFilePDF) = True Then
                    Funz_Stampa = True
                    Exit Do
                End If
                i += 1
                If i > 5 Then
                    Exit Do
                End If

                Wait(1)
            Loop
        Catch ex As Exception
            Messaggio("La stampa non è stata eseguita")
        Finally
            ' Clears the globals even after an error, so later ordinary prints are not redirected
            ' to this file.
            APPLICATION_PRINTEROFFICE = Nothing
            APPLICATION_PRINTEROFFICE_FILENAME = ""
        End Try

        Return Funz_Stampa
    End Function

    ''' <summary>
    ''' Only administrators with a linked class get past the first checks. The module descriptor
    ''' then decides whether settings are edited in a table form or, when they were last saved as
    ''' XML, in a form built from that XML's tables.
    ''' </summary>
    Protected Overridable Function FPrintSetting() As Boolean
        If GBLUSER_ADMIN = False Then
            Messaggio("Operazione consentita solo agli amministratori")
            FPrintSetting = False
            Exit Function
        End If
        If ClsLink Is Nothing Then
            Messaggio("Funzione non abilitata (ClsLink non settato)")
            FPrintSetting = False
            Exit Function
        End If

        Dim LnkMod As New ClsB_Base.DbClass_Module(ClsLink.GetType.ToString, "Base")
        If LnkMod.SettingsByXML = False Then
            Dim PathName As String = APPLICATION_PATH & "\ClsB_BaseUC_Gruppi.dll"
            Try
                ' Loads the settings form by reflection from the assembly in the application
                ' folder and names the type after the file, giving
                ' "ClsB_BaseUC_Gruppi.TABE09_WPF". Any failure, including a missing type, ends in
                ' the message below.
                Dim Ass As System.Reflection.Assembly = LoadAssembly(PathName)

                Dim ResultName As String = IOFileProperty_NameWithoutExt(PathName)
                ResultName = ResultName & ".TABE09_WPF"

                Dim Type As Type = Ass.GetType(ResultName)
                Dim MyLnk As Object = Activator.CreateInstance(Type)
                MyLnk.SetClassName(LnkMod.ClassName)
                '////////////////////////////////////////////////////////////////////////
                MyLnk.FileNameXML = LnkMod.GetFileName
                '////////////////////////////////////////////////////////////////////////
                MyLnk.ShowDialog()
            Catch ex As Exception
                Messaggio(Traduci("Operazione non consentita in questo contesto", ClsB_Base.Global.GlobalLanguage.Inglese) & vbCrLf & PathName & " potrebbe non essere aggiornato")
            End Try
        Else
            'Se l'ultimo salvataggio è avvenuto in XML allora non gestisco la modifica per non corrompere i dati
            'Prima bisogna convertire eventualmente in DB a mano
            Dim PathName As String = APPLICATION_PATH & "\ClsB_BaseUC_Gruppi.dll"
            Try
                Dim Ass As System.Reflection.Assembly = LoadAssembly(PathName)

                Dim ResultName As String = IOFileProperty_NameWithoutExt(PathName)
                ResultName = ResultName & ".TABE00_WPF"

                Dim Type As Type = Ass.GetType(ResultName)
                Dim MyLnk As Object = Activator.CreateInstance(Type)

                ' Without an XML file, no earlier print has saved any settings, so the user is
                ' told and the function returns False.
                If IOExist(LnkMod.GetFileName) = True Then
                    Dim DS As New DataSet
                    DS.ReadXml(LnkMod.GetFileName)
                    For Each DT As DataTable In DS.Tables
                        Dim TAB_ID As String = DT.TableName

                        ' One table is created for each DataTable in the XML. For example, tables
                        ' "A" and "B" give "Mod.A" and "Mod.B", each bound to the same XML file.
                        MyLnk.CreateTable("Mod." & TAB_ID, TAB_ID,,,, , LnkMod.GetFileName)
                    Next

                    MyLnk.ShowDialog()

                    Return True
                Else
                    Messaggio("Non è possibile gestire le impostazioni se prima non è stata fatta una stampa")
                    Return False
                End If
            Catch ex As Exception
                Messaggio(Traduci("Operazione non consentita in questo contesto", ClsB_Base.Global.GlobalLanguage.Inglese) & vbCrLf & PathName & " potrebbe non essere aggiornato.")
            End Try
        End If
    End Function

    ''' <summary>
    ''' Exposes the status TextBlock; this class writes its status messages to whatever is assigned
    ''' here.
    ''' </summary>
    Property LabelEstr As TextBlock
        Get
            Return Attivita
        End Get
        Set(value As TextBlock)
            Attivita = value
        End Set
    End Property
End Class
