' Prints a run of numbered pages, each carrying the same user-entered text, with the page number
' and year added to the first text line. The selection panel collects the text, the year and the
' page range. When the menu bar raises FGo, Stampa prepares a printer object from DBClass, fills
' it row by row with page breaks, and sends it to print.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global.GlobalLanguage
Imports ClsB_Base.Global
Imports ClsB_BaseUC.UCWPF_MenuBar
Imports GarroNor.GeaForm

Partial Public Class PageStampWindow
    Inherits Window

    Dim InviaNetSend As Boolean = False
    Public Sub New()
        ' Questa chiamata è richiesta da Progettazione.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        UC_MenuBar.Loading_HideControls()
        ' The selection panel stays hidden until the Loaded handler has set up the window, and
        ' then it becomes visible.
        PanelSel.Visibility = Visibility.Hidden
    End Sub
    ' -----------------------------------------------------------------------------------------------
    Private Sub CONT37_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "Vidimazione Libri Sociali", True, True)
        VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(TypeOfMenuBar.Standard, Nothing, "")
        ' The menu bar's FGo event is the only route into printing here, and each time it is
        ' raised it runs Stampa.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        TextBoxAnno.Text = Year(Now)
        If GetGBL_MSG_TOOLTIP_SHOW() Then PanelSel.ToolTip = Traduci("Definire il testo, l'esercizio e il numero delle pagine da stampare", GlobalLanguage.Italiano, True, True, False)
        PanelSel.Visibility = Visibility.Visible
    End Sub
    Sub FGo()
        Stampa()
    End Sub

    Function NoteChiusura() As String
        Dim Righe As String = ""
        Righe = ""
        Righe += vbCrLf
        Return Righe
    End Function

    Sub Stampa()
        Dim Clx As New DBClass()
        Dim MyPP1 As Object
        ' preparo la stampa
        MyPP1 = Clx.Stampa_DbClassSetPrinter(Printer.TypePrint.Text, False, "", True, "ASK", "", False)
        ' A Nothing result means no printer was prepared, so nothing is printed.
        If MyPP1 Is Nothing Then Exit Sub
        MyPP1.PDoc.DocumentName = "Vidimazione Libri Sociali"
        MyPP1.StampaIntestazione = False
        MyPP1.StampaNPagPiePagina = False
        MyPP1.StampaDataPiePagina = False
        ' VB evaluates the For bounds once. A range of 3 to 5 prints three pages. If the start is
        ' above the end, no rows are added, but the job is still sent at the end.
        For i As Integer = Conv(TextBoxDaPagina.Text, VariantType.Integer, "") To Conv(TextBoxAPagina.Text, VariantType.Integer, "")
            Dim TextLine As String = Conv(TextDescri.Text, VariantType.String, "")
            Dim NR As Integer = NRigheCampoMemo(TextLine)
            For NRiga = 1 To NR
                Dim par As String = Conv(RigaCampoMemo(TextLine, NRiga), VariantType.String, "")
                ' Only the first row of each page gets the tag. With page 3 and year text 2023, it
                ' becomes the fixed-length text followed by " Pag.3/2023".
                If NRiga = 1 Then
                    par = ConvSSFixedLength(par,
                        115, False) _
                        + " Pag." + CStr(i) + "/" + Conv(TextBoxAnno.Text, VariantType.String, "")
                End If
                MyPP1.AddRow(par)
            Next
            ' Breaks are added only between pages, so no page break follows the last page.
            If i <> Conv(TextBoxAPagina.Text, VariantType.Integer, "") Then
                MyPP1.AddAfterPage()
            End If
        Next
        Clx.Stampa_DbClassEseguiStampa(MyPP1, False, True, False, True)
    End Sub

End Class
