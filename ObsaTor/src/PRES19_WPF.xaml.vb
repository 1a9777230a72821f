Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_BaseUC
Imports GarroNor
Imports System.ComponentModel
Imports System.Windows
Imports Microsoft.Win32

Public Class PayrollExportWindow

    Public Sub New()
        InitializeComponent()
        ' Hides the menu bar controls while the window is built; the Loaded handler configures the
        ' bar later through SetControl.
        UC_MenuBar.Loading_HideControls()
    End Sub

    Private Sub PRES19_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Esportazione Software Paghe", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' The menu bar's FGo event and the confirm button both call the same FGo, so both go
        ' through one confirmation before exporting.
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        SuperTextFileTimbrature.SetControl(UCWPF_SuperText.TypeOfText.File, "Seleziona File Timbrature", GlobalFileType.Text, Nothing)
        ' Restores the file path saved under the current user's registry key for APPLICATION_NAME;
        ' the Closing handler writes it back.
        SuperTextFileTimbrature.TextBase = Registry_Read(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES19_FilePaghe", Nothing)
        ' When nothing was saved (the value converts to an empty string), it falls back to
        ' PAGHE.TXT in the export folder.
        If Conv(SuperTextFileTimbrature.TextBase, VariantType.String, "") = "" Then
            SuperTextFileTimbrature.TextBase = GetPath_Export("") & "\PAGHE.TXT" ' provvisorio 
        End If

        TextBoxTipoFlusso.Text = Registry_Read(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES19_TipoFilePaghe", Nothing)

        ' Defaults to the previous month; in January, AddMonths(-1) lands in December of the prior
        ' year, so the month becomes 12 and the year drops by one together.
        TextBoxMese.Text = Month(Now.AddMonths(-1))
        TextBoxAnno.Text = Year(Now.AddMonths(-1))

        LabelNote.Text = ""
        ' This reads the registry again rather than the text box, because the box already holds
        ' the fallback path; the note therefore shows only until a first close has stored a path.
        If Conv(Registry_Read(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES19_FilePaghe", Nothing), VariantType.String, "") = "" Then
            Dim aw As String = ""

            aw += "L'esportazione dei totali mensili dipende dal modello e dalla configurazione del software di gestione paghe." & vbCrLf
            aw += "Per avere l'add-on  personalizzato contattare :" & vbCrLf
            aw += VENDOR_NAME & vbCrLf
            aw += VENDOR_ADDRESS & vbCrLf
            aw += VENDOR_CITY & vbCrLf
            aw += "Telefono " & VENDOR_TEL & vbCrLf
            aw += "EMail " & VENDOR_EMAIL & vbCrLf
            aw += "Sito Web " & VENDOR_SITE & vbCrLf

            LabelNote.Text = aw
        End If
    End Sub

    Private Sub PRES09_WPF_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Runs on every close, so even the fallback path and an empty flow type become the stored
        ' values next time.
        Registry_Write(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES19_FilePaghe", SuperTextFileTimbrature.TextBase)
        Registry_Write(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES19_TipoFilePaghe", TextBoxTipoFlusso.Text)
    End Sub

    Public Sub FGo()
        Dim aw As String

        aw = ""

        aw = ""
        aw += Traduci("Verrà creato un flusso per il software di gestione paghe", GlobalLanguage.Current, True, True, False) & vbCrLf
        aw += vbCrLf
        aw += Traduci("Si vuole procedere ?", GlobalLanguage.Current, True, True, False) & vbCrLf

        ' Button2 (No) is the default, so the export runs only on an explicit Yes.
        If GlobalF35.Wpf_MessageBox(aw, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then

            Esportazione()
        End If
    End Sub


    Public Sub Esportazione()
        Dim aw As String
        Dim C As PresenzeMese

        ' The instance is built with an empty code and zero values; it is used only to call
        ' EsportaSWPaghe.
        C = New PresenzeMese("", 0, 0, True, Nothing, Nothing, Nothing, Nothing)
        Me.Cursor = System.Windows.Input.Cursors.Wait

        aw = ""
        ' The export returns an empty string on success and message text otherwise, and it reports
        ' progress through the menu bar's progress bar.
        aw = C.EsportaSWPaghe(SuperTextFileTimbrature.TextBase, CStr(Conv(TextBoxTipoFlusso.Text, VariantType.String, "")), CInt(Conv(TextBoxAnno.Text, VariantType.Integer, "")), CInt(Conv(TextBoxMese.Text, VariantType.Integer, "")), UC_MenuBar.ProgressBar1)
        If aw = "" Then
            Messaggio("Operazione eseguita correttamente", "", True, False, False)
        Else
            Messaggio(aw, "", True, False, False)
        End If

        Me.Cursor = Nothing
    End Sub

    Private Sub BtnConfirm_Esegui_Click(sender As Object, e As RoutedEventArgs) Handles BtnConfirm_Esegui.Click
        FGo()
    End Sub
End Class
