' Modal dialog that asks how to print: direct print, preview or PDF, by button or by the A, S and
' P keys. Each choice stores a one-letter code in SCELTA, calls SaveParam to copy the two checkbox
' options into globals and the registry, and closes with DialogResult True. Cancelling closes with
' False and leaves SCELTA empty. The constructor restores the checkboxes from the same registry
' values that SaveParam writes.
Imports System.Windows
Imports System.Windows.Input

Public Class Wpf_SelectPrintType
    ''' <summary>
    ''' Result code: "S" print, "A" preview, "P" PDF; it stays "" when the dialog closes without a
    ''' choice.
    ''' </summary>
    Public SCELTA As String = ""
    Public NomeFilePDF As String = ""
    Public Sub New(ByVal Msg As String, ByVal PDF_FileName_Default As String, ByVal SelectPrintType As String)


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        txtHeader.Text = APPLICATION_NAME
        ' Only the exact value "ASK_NOPDF" hides the PDF button, which also turns off the P
        ' shortcut.
        If SelectPrintType = "ASK_NOPDF" Then
            btnPRINTPDF.Visibility = Windows.Visibility.Hidden
        End If

        ' With no caller message, the prompt appended below is the only text, so it is enlarged
        ' and centred; the text still begins with a line break.
        If Msg = "" Then
            txtMsg.FontSize = 18
            txtMsg.TextAlignment = Windows.TextAlignment.Center

        End If

        Msg = Msg + vbCrLf + Traduci("Selezionare il Tipo di Stampa desiderato", GlobalLanguage.Unknown, True, True, False)

        txtMsg.Text = Msg
        NomeFilePDF = PDF_FileName_Default


        SetWindow(Me, "", True, False)

        '-----------------------------------
        'gestione font BOLD
        Me.CheckBoxFontBoldStampa.IsChecked = False
        Dim Vallog As String
        ' Only the stored string "True" checks the box; a missing value or any other string leaves
        ' it unchecked.
        Vallog = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "SelectPrintType_FONT_BOLD_STAMPA", Nothing)
        If Vallog = "True" Then
            Me.CheckBoxFontBoldStampa.IsChecked = True
        End If
        ' The bold option is restored but stays hidden until Show_CheckBoxFontBoldStampa is
        ' called; SaveParam saves it either way.
        Me.CheckBoxFontBoldStampa.Visibility = Windows.Visibility.Hidden
        '-----------------------------------
        Me.CheckBoxStampaPDF_NoShowPDF.IsChecked = False
        Vallog = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "SelectPrintType_NoShowPDF", Nothing)
        If Vallog = "True" Then
            Me.CheckBoxStampaPDF_NoShowPDF.IsChecked = True
        End If
        txtHeader.Foreground = Media.Brushes.LightGray
    End Sub

    Public Sub Show_CheckBoxFontBoldStampa()
        CheckBoxFontBoldStampa.Visibility = Windows.Visibility.Visible
    End Sub
    Private Sub Wpf_SelectPrintType_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

    ''' <summary>
    ''' Shortcuts mirror the buttons, and P is ignored while the PDF button is hidden; the handlers
    ''' are passed Nothing because they never read e.
    ''' </summary>
    Private Sub Wpf_MsgBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        Select Case e.Key
            Case Key.A
                btnPRINTPREVIEW_Click(Me, Nothing)
            Case Key.S
                BTNPRINT_Click(Me, Nothing)
            Case Key.P
                If btnPRINTPDF.Visibility = Windows.Visibility.Visible Then
                    btnPRINTPDF_Click(Me, Nothing)
                End If
        End Select
    End Sub

    Private Sub BTNPRINT_Click(sender As Object, e As RoutedEventArgs) Handles BTNPRINT.Click
        SCELTA = "S"
        SaveParam()
        Me.DialogResult = True
    End Sub

    Private Sub btnPRINTPDF_Click(sender As Object, e As RoutedEventArgs) Handles btnPRINTPDF.Click
        SCELTA = "P"
        ' Settings are saved before the file dialog, so they are kept even if the user cancels it.
        SaveParam()
        '------------------------------------------
        If NomeFilePDF = "" Then
            NomeFilePDF = GetPath_Archivio("") + "\STAMPA.PDF"
        End If
        NomeFilePDF = SaveDialog(NomeFilePDF, "Nome File PDF", GlobalFileType.PDF)
        ' An empty name from SaveDialog counts as cancel: the window stays open with SCELTA
        ' already "P" and NomeFilePDF empty, so another PDF click starts again from the archive
        ' default.
        If NomeFilePDF = "" Then
            Exit Sub
        End If

        'non opera come una ShowDialog e mi esce subito
        Me.DialogResult = True
    End Sub


    Private Sub btnPRINTPREVIEW_Click(sender As Object, e As RoutedEventArgs) Handles btnPRINTPREVIEW.Click
        SCELTA = "A"
        SaveParam()
        Me.DialogResult = True
    End Sub


    Public Sub SaveParam()

        GBL_FONT_BOLD_STAMPA = False

        If Me.CheckBoxFontBoldStampa.IsChecked Then
            GBL_FONT_BOLD_STAMPA = True
        End If
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "SelectPrintType_FONT_BOLD_STAMPA", Conv(Me.CheckBoxFontBoldStampa.IsChecked, VariantType.String, ""))

        GBL_PRINTPDF_NOOPEN = False
        If Me.CheckBoxStampaPDF_NoShowPDF.IsChecked Then
            GBL_PRINTPDF_NOOPEN = True
        End If
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "SelectPrintType_NoShowPDF", Conv(Me.CheckBoxStampaPDF_NoShowPDF.IsChecked, VariantType.String, ""))

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
    End Sub
End Class
