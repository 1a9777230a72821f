' Imports attendance data into the program, either from a hand-made CSV of time cards and absences
' or from a file produced by time clocks, optionally running an external clock-download program
' first. On load the window restores the flow type, data file and downloader path from the current
' user's registry key under APPLICATION_NAME. On closing it writes them back, so the last choices
' carry over to the next session. The flow-type text drives both the layout, through its
' TextChanged handler, and the import path: the menu bar's go event and the confirm button both
' reach ConfirmAndStartImport, which validates, asks for confirmation and hands off to
' Acquisizione.
Imports ClsB_Base
Imports System.ComponentModel
Imports ClsB_Base.Global
Imports System.Windows
Imports System.Windows.Controls

Imports System.Windows.Media.TextFormattingMode
Imports System.Windows.Input
Imports System.IO
Imports Microsoft.Win32
Imports ClsB_BaseUC
Imports ClsB_BaseUC.UCWPF_MenuBar
Imports ClsB_BaseUC.UCWPF_DataRow
Imports GarroNor.GeaForm

Public Class AttendanceImportWindow
    Inherits System.Windows.Window
    ''' <summary>
    ''' Controls are hidden right after InitializeComponent; the menu bar is only configured later,
    ''' in the Loaded handler.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        UC_MenuBar.Loading_HideControls()

    End Sub

    Private Sub PRES09_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(CType(Me, System.Windows.Window), "Acquisizione Timbrature", True)
        VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard)
        ' Hooking FGo here means the menu bar's go action and BtnConfirm_Importa run the same
        ' confirmation path.
        AddHandler UC_MenuBar.FGo, AddressOf ConfirmAndStartImport

        SuperTextExeScaricoOrologi.SetControl(UCWPF_SuperText.TypeOfText.File, "Seleziona Software Scarico Orologi", GlobalFileType.Exe)

        ' Setting Text can already raise TextChanged here, before the file path below is restored,
        ' so the layout is refreshed again further down.
        TextBoxTipoFlusso.Text = Registry_Read(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES09_TipoFileTimbrature")

        SuperTextFileTimbrature.TextBase = Registry_Read(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES09_FileTimbrature")

        ' Month and year default to today; only the plain CSV import receives them.
        TextBoxMese.Text = Now.Month
        TextBoxAnno.Text = Now.Year
        SuperTextExeScaricoOrologi.TextBase = Registry_Read(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES09_ExeScaricoOrologi")


        ' Recomputes the layout now that the saved file path is in place, so the contact note
        ' reflects the restored path. Both arguments are ignored by the handler.
        TextBoxTipoFlusso_TextChanged(Me, Nothing)

        'set tooltip
        If GetGBL_MSG_TOOLTIP_SHOW() Then

            TextBoxTipoFlusso.ToolTip = "Indicare 'CSV' per acquisire le timbrature il file in formato CSV creato a mano" & vbCrLf & "oppure inserire il codice comunicato dal servizio di assistenza associato all'orologio marcatempo in dotazione"
            Dim Msg As String = "Se sul file CSV non sono espressamente indicati il Mese e l'Anno di riferimento" & vbCrLf
            Msg += "viene associato in automatico il mese qui indicato altrimenti questo dato viene ignorato"
            TextBoxAnno.ToolTip = Msg
            TextBoxMese.ToolTip = Msg
            SuperTextFileTimbrature.ToolTip = "Indicare il file CSV delle timbrature o il file generato dall'orologio." & vbCrLf & "Per conoscere il tracciato premi F1 e consulta la guida."
            SuperTextExeScaricoOrologi.ToolTip = "Indicare l'applicazione che si fà carico di prelevare i dati dagli orologi." & vbCrLf & "Questa può anche essere lanciata autonomamente prima di questa funzione."

        End If

    End Sub

    ''' <summary>
    ''' Settings are saved on every close, whether or not an import ran.
    ''' </summary>
    Private Sub PRES09_WPF_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' save parameter
        Registry_Write(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES09_FileTimbrature", SuperTextFileTimbrature.TextBase)
        Registry_Write(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES09_TipoFileTimbrature", TextBoxTipoFlusso.Text)
        Registry_Write(Registry.CurrentUser, "software\" & APPLICATION_NAME, "PRES09_ExeScaricoOrologi", SuperTextExeScaricoOrologi.TextBase)

    End Sub


    ''' <summary>
    ''' Shared entry point for both triggers; nothing is imported unless the file exists and the
    ''' user answers Yes.
    ''' </summary>
    Public Sub ConfirmAndStartImport()


        Dim Msg As String
        Dim IsCSV As Boolean
        Dim TipoFlusso As String

        'esce se file non esiste
        If Not IOExist(Conv(SuperTextFileTimbrature.TextBase, VariantType.String)) Then
            Messaggio(Traduci("File non trovato") & vbCrLf & Conv(SuperTextFileTimbrature.TextBase, VariantType.String))
            Exit Sub
        End If


        TipoFlusso = TextBoxTipoFlusso.Text

        IsCSV = True
        ' The comparison is case-insensitive, so "csv_sit" counts as CSV. Any other value,
        ' including an empty one, is treated as a clock code. The initial True is always
        ' overwritten by one of the branches.
        Select Case UCase(TipoFlusso)
            Case "CSV", "CSV_SIT"
                IsCSV = True
            Case Else
                IsCSV = False
        End Select

        'richiesta di conferma

        Msg = ""


        If IsCSV Then
            Msg += Traduci("Si stanno per acquisire gli orari dei cartellini e le assenze da file CSV") & vbCrLf
            Msg += vbCrLf
            Msg += Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf
        Else
            Msg += Traduci("Si stanno per acquisire le timbrature dagli orologi marcatempo") & vbCrLf
        End If
        Msg += vbCrLf
        Msg += Traduci("Si vuole procedere ?") & vbCrLf


        ' Only an explicit Yes continues; any other result leaves without importing.
        If Wpf_MessageBox(Msg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Call Acquisizione(IsCSV)

    End Sub


    ''' <summary>
    ''' Shows the wait cursor for the whole run and resets the progress bar and cursor at the end,
    ''' on both the success and the error branch.
    ''' </summary>
    Public Sub Acquisizione(ByVal IsCSV As Boolean)

        Dim ErrMsg As String
        Dim Presenze As New PresenzeGiornata

        Me.Cursor = Input.Cursors.Wait

        ''''''''''''''''''''''''''''''''''''''''
        'scarico orologi
        ''''''''''''''''''''''''''''''''''''''''
        If Not IsCSV Then

            ' The downloader runs only if its path exists; the following message is shown either
            ' way.
            If IOExist(Conv(SuperTextExeScaricoOrologi.TextBase, VariantType.String)) Then
                ExecuteWinCmd(Conv(SuperTextExeScaricoOrologi.TextBase, VariantType.String), "", True, True)
            End If
            Messaggio("Continuare solo al termine delle operazioni di scarico")

        End If
        ''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''

        If IsCSV Then
            ErrMsg = ""

            ' The flow type is re-read from the text box. CSV_SIT ignores month and year, while
            ' plain CSV gets them converted to integers, e.g. "3" and "2024".
            Select Case UCase(TextBoxTipoFlusso.Text)


                Case "CSV_SIT"
                    ErrMsg = Presenze.AcquisizioneDaCSV_SIT(Conv(SuperTextFileTimbrature.TextBase, VariantType.String), UC_MenuBar.ProgressBar1)

                Case Else
                    ErrMsg = Presenze.AcquisizioneDaCSV(Conv(SuperTextFileTimbrature.TextBase, VariantType.String), Conv(TextBoxMese.Text, VariantType.Integer), Conv(TextBoxAnno.Text, VariantType.Integer), UC_MenuBar.ProgressBar1)


            End Select

            ' An empty returned string means success; otherwise the string itself is shown as the
            ' error.
            If ErrMsg = "" Then
                Messaggio("Operazione eseguita correttamente")
            Else

                Messaggio(ErrMsg)

            End If
        Else

            ' The flow code is passed through unchanged, so PresenzeGiornata decides how to read
            ' the clock file.
            ErrMsg = Presenze.AcquisizioneTimbrature(Conv(SuperTextFileTimbrature.TextBase, VariantType.String), Conv(TextBoxTipoFlusso.Text, VariantType.String), UC_MenuBar.ProgressBar1)

            If ErrMsg = "" Then

                Dim Msg As String = "Operazione eseguita correttamente" & vbCrLf & "Ora verranno visualizzati gli errori di timbratura."
                Messaggio(Msg)
                ' Only after a successful clock import is the time-card error list opened.
                Dim TimbERR As New TimeCardErrorsWindow
                GlobForm.LanciaWindow(TimbERR)

            Else

                Messaggio(ErrMsg)

            End If

        End If

        ProgressBar_SetValue(UC_MenuBar.ProgressBar1, 0)


        Me.Cursor = Nothing


    End Sub

    ''' <summary>
    ''' Only "CSV" gives the CSV layout and file filter; every other value, CSV_SIT included, gets
    ''' the clock-file layout with the downloader panel shown.
    ''' </summary>
    Private Sub TextBoxTipoFlusso_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxTipoFlusso.TextChanged

        Select Case UCase(TextBoxTipoFlusso.Text)

            Case "CSV"

                SuperTextFileTimbrature.SetControl(UCWPF_SuperText.TypeOfText.File, "Seleziona File Importazione Cartellini e Assenze", GlobalFileType.PresenzeCSV)
                PanelExeAcqDaCSV.Visibility = Visibility.Visible
                PanelExeScaricoOrologi.Visibility = Visibility.Hidden
                LabelNote.Text = ""
            Case Else

                SuperTextFileTimbrature.SetControl(UCWPF_SuperText.TypeOfText.File, "Seleziona File Timbrature", GlobalFileType.PresenzeTimb)
                PanelExeAcqDaCSV.Visibility = Visibility.Hidden
                PanelExeScaricoOrologi.Visibility = Visibility.Visible
                LabelNote.Text = ""
                ' The vendor contact note appears only when no data file has been chosen yet;
                ' otherwise it stays cleared.
                If Conv(SuperTextFileTimbrature.TextBase, VariantType.String, "") = "" Then
                    Dim Msg As String = ""

                    Msg += "L'acquisizione delle timbrature dipende dal modello e dalla configurazione dell'orologio marcatempo." & vbCrLf
                    Msg += "Per avere l'add-on  personalizzato contattare :" & vbCrLf
                    Msg += VENDOR_NAME & vbCrLf
                    Msg += VENDOR_ADDRESS & vbCrLf
                    Msg += VENDOR_CITY & vbCrLf
                    Msg += "Telefono " & VENDOR_TEL & vbCrLf
                    Msg += "EMail " & VENDOR_EMAIL & vbCrLf
                    Msg += "Sito Web " & VENDOR_SITE & vbCrLf

                    LabelNote.Text = Msg
                End If


        End Select


    End Sub

    ''' <summary>
    ''' Same path as the menu bar's go event.
    ''' </summary>
    Private Sub BtnConfirm_Importa_Click(sender As Object, e As RoutedEventArgs) Handles BtnConfirm_Importa.Click

        ConfirmAndStartImport()

    End Sub

End Class
