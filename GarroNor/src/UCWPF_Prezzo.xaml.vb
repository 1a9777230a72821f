' Backs a WPF price-entry control in which a price box and three discount boxes feed a held
' GEA_Prezzi record, and the amount computed from that record is shown in the amount box and
' reported to the host. Every text change in the price or discount boxes runs CImp, which copies
' the four boxes into Pre and recomputes the amount. A change to a discount box also raises the
' combined discount. Wrapper properties let the host reach the inner boxes, toggle discount
' visibility and size the inner panel.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports LormeTo


Partial Public Class UCWPF_Prezzo
    ''' <summary>
    ''' Price record shared by the Prezzo property and CImp; CImp overwrites its four fields from
    ''' the boxes on every edit.
    ''' </summary>
    Dim Pre As GEA_Prezzi

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Global settings can collapse each discount label and box by giving it zero width,
        ' independently of the Visibility properties below.
        If Gea.GetGBL_NASCONDI_SCONTO_1() Then LabelSc1.Width = 0 : Txt_Sc1.Width = 0
        If Gea.GetGBL_NASCONDI_SCONTO_2() Then LabelSc2.Width = 0 : Txt_Sc2.Width = 0
        If Gea.GetGBL_NASCONDI_SCONTO_3() Then LabelSc3.Width = 0 : Txt_Sc3.Width = 0
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Carries the amount from Gea.CalcolaImporto called with 0 as its third argument, unlike the
    ''' displayed amount, which uses the decimals-based value from CImp.
    ''' </summary>
    Public Event TotChanged(Value As Double)


    ''' <summary>
    ''' Carries the combined discount built by RaiseEvent_CambioSconto.
    ''' </summary>
    Public Event ScontiChanged(Value As Single)


    ''' <summary>
    ''' Chains the three discounts, each applied to the share the earlier ones left: S1 + (100 - S1)
    ''' / 100 * next. With 10, 10 and 10 the running value is 10, then 10 + 0.9 * 10 = 19, then 19 +
    ''' 0.81 * 10 = 27.1, which is the value raised.
    ''' </summary>
    Public Sub RaiseEvent_CambioSconto()
        Dim S1 As Single = [Global].Conv(TxtSc1.Text, VariantType.Single, "")
        Dim S2 As Single = (100 - S1) / 100 * [Global].Conv(TxtSc2.Text, VariantType.Single, "")
        S1 = S1 + S2
        Dim S3 As Single = (100 - S1) / 100 * [Global].Conv(TxtSc3.Text, VariantType.Single, "")
        S1 = S1 + S3

        RaiseEvent ScontiChanged(S1)
    End Sub

    ''' <summary>
    ''' Rebuilds Pre from the four boxes and recomputes the amount. It runs on every price or
    ''' discount text change, so each intermediate keystroke is computed too.
    ''' </summary>
    Private Sub CImp()
        Pre.Prezzo = [Global].Conv(TxtPrezzo.Text, VariantType.Double, "")
        Pre.Sc1 = [Global].Conv(TxtSc1.Text, VariantType.Single, "")
        Pre.Sc2 = [Global].Conv(TxtSc2.Text, VariantType.Single, "")
        Pre.Sc3 = [Global].Conv(TxtSc3.Text, VariantType.Single, "")


        ' Starts from the global value and replaces it with 10^-n when prices use 3, 4 or 5
        ' decimals, so a setting of 4 gives 0.0001. Any other decimals setting keeps the global
        ' value.
        Dim Arr As Single = Gea.GBL_ARROTONDAMENTO_EURO
        Select Case Gea.GBL_DECIMALI_PREZZI
            Case 3
                Arr = 0.001
            Case 4
                Arr = 0.0001
            Case 5
                Arr = 0.00001
        End Select

        ' The box shows the amount computed with Arr, while TotChanged reports the result of a
        ' separate call that passes 0 instead.
        TxtImporto.Text = Gea.CalcolaImporto(Pre, 1, Arr).ToString
        RaiseEvent TotChanged(Gea.CalcolaImporto(Pre, 1, 0))
    End Sub
    ''' <summary>
    ''' The setter fills the boxes before it stores value in Pre. Each assignment that changes a
    ''' box's text fires that box's TextChanged handler, so CImp, TotChanged and ScontiChanged
    ''' already run here, against the Pre held before the assignment.
    ''' </summary>
    Public Property Prezzo As GEA_Prezzi
        Set(value As GEA_Prezzi)
            TxtPrezzo.Text = value.Prezzo
            TxtSc1.Text = value.Sc1
            TxtSc2.Text = value.Sc2
            TxtSc3.Text = value.Sc3
            Pre = value
        End Set
        Get
            Return Pre
        End Get
    End Property

    ''' <summary>
    ''' Setting any of these wrappers swaps the field the code-behind reads; it does not move the
    ''' box within the layout.
    ''' </summary>
    Property TxtImporto As TextBox
        Get
            Return Txt_Importo
        End Get
        Set(value As TextBox)
            Txt_Importo = value
        End Set
    End Property

    Property TxtPrezzo As TextBox
        Get
            Return Txt_Prezzo
        End Get
        Set(value As TextBox)
            Txt_Prezzo = value
        End Set
    End Property

    Property TxtSc1 As TextBox
        Get
            Return Txt_Sc1
        End Get
        Set(value As TextBox)
            Txt_Sc1 = value
        End Set
    End Property

    Property TxtSc2 As TextBox
        Get
            Return Txt_Sc2
        End Get
        Set(value As TextBox)
            Txt_Sc2 = value
        End Set
    End Property

    Property TxtSc3 As TextBox
        Get
            Return Txt_Sc3
        End Get
        Set(value As TextBox)
            Txt_Sc3 = value
        End Set
    End Property


    ' Callers hide the discount labels and boxes, and size the inner row, from their XAML.
    Public Property LblSconto1_Visibility() As Visibility
        Get
            Return LabelSc1.Visibility
        End Get
        Set(ByVal value As Visibility)
            LabelSc1.Visibility = value
        End Set
    End Property
    Public Property LblSconto2_Visibility() As Visibility
        Get
            Return LabelSc2.Visibility
        End Get
        Set(ByVal value As Visibility)
            LabelSc2.Visibility = value
        End Set
    End Property
    Public Property LblSconto3_Visibility() As Visibility
        Get
            Return LabelSc3.Visibility
        End Get
        Set(ByVal value As Visibility)
            LabelSc3.Visibility = value
        End Set
    End Property
    Public Property TxtSc1_Visibility() As Visibility
        Get
            Return Txt_Sc1.Visibility
        End Get
        Set(ByVal value As Visibility)
            Txt_Sc1.Visibility = value
        End Set
    End Property
    Public Property TxtSc2_Visibility() As Visibility
        Get
            Return Txt_Sc2.Visibility
        End Get
        Set(ByVal value As Visibility)
            Txt_Sc2.Visibility = value
        End Set
    End Property
    Public Property TxtSc3_Visibility() As Visibility
        Get
            Return Txt_Sc3.Visibility
        End Get
        Set(ByVal value As Visibility)
            Txt_Sc3.Visibility = value
        End Set
    End Property
    ''' <summary>
    ''' Sizes PanelPrezzo, not the control itself.
    ''' </summary>
    Public Property UCWPF_Prezzo_Width() As Double
        Get
            Return PanelPrezzo.Width
        End Get
        Set(ByVal value As Double)
            PanelPrezzo.Width = value
        End Set
    End Property
    Public Property UCWPF_Prezzo_Height() As Double
        Get
            Return PanelPrezzo.Height
        End Get
        Set(ByVal value As Double)
            PanelPrezzo.Height = value
        End Set
    End Property

    ''' <summary>
    ''' A price edit only recomputes the amount; discount edits go through ScontoCambiato instead.
    ''' </summary>
    Private Sub TxtPrezzo_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Txt_Prezzo.TextChanged
        CImp()
    End Sub

    ''' <summary>
    ''' Recomputes the amount before raising the combined discount, so TotChanged fires ahead of
    ''' ScontiChanged.
    ''' </summary>
    Sub ScontoCambiato()
        CImp()
        RaiseEvent_CambioSconto()
    End Sub


    ''' <summary>
    ''' Each box hands itself to GlobalF35.TextBox_SelectAll on focus, on keyboard focus and on
    ''' mouse capture, so the call runs whether the box is reached by tab or by click.
    ''' </summary>
    Private Sub Txt_Prezzo_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txt_Prezzo.GotFocus
        GlobalF35.TextBox_SelectAll(Txt_Prezzo)
    End Sub

    Private Sub Txt_Prezzo_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs) Handles Txt_Prezzo.GotKeyboardFocus
        GlobalF35.TextBox_SelectAll(Txt_Prezzo)
    End Sub


    Private Sub Txt_Prezzo_GotMouseCapture(sender As Object, e As Input.MouseEventArgs) Handles Txt_Prezzo.GotMouseCapture
        GlobalF35.TextBox_SelectAll(Txt_Prezzo)
    End Sub

    Private Sub Txt_Sc1_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txt_Sc1.GotFocus
        GlobalF35.TextBox_SelectAll(Txt_Sc1)
    End Sub

    Private Sub Txt_Sc1_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs) Handles Txt_Sc1.GotKeyboardFocus
        GlobalF35.TextBox_SelectAll(Txt_Sc1)
    End Sub

    Private Sub Txt_Sc1_GotMouseCapture(sender As Object, e As Input.MouseEventArgs) Handles Txt_Sc1.GotMouseCapture
        GlobalF35.TextBox_SelectAll(Txt_Sc1)
    End Sub

    Private Sub Txt_Sc2_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txt_Sc2.GotFocus
        GlobalF35.TextBox_SelectAll(Txt_Sc2)
    End Sub

    Private Sub Txt_Sc2_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs) Handles Txt_Sc2.GotKeyboardFocus
        GlobalF35.TextBox_SelectAll(Txt_Sc2)
    End Sub

    Private Sub Txt_Sc2_GotMouseCapture(sender As Object, e As Input.MouseEventArgs) Handles Txt_Sc2.GotMouseCapture
        GlobalF35.TextBox_SelectAll(Txt_Sc2)
    End Sub

    Private Sub Txt_Sc3_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txt_Sc3.GotFocus
        GlobalF35.TextBox_SelectAll(Txt_Sc3)
    End Sub

    Private Sub Txt_Sc3_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs) Handles Txt_Sc3.GotKeyboardFocus
        GlobalF35.TextBox_SelectAll(Txt_Sc3)
    End Sub

    Private Sub Txt_Sc3_GotMouseCapture(sender As Object, e As Input.MouseEventArgs) Handles Txt_Sc3.GotMouseCapture
        GlobalF35.TextBox_SelectAll(Txt_Sc3)
    End Sub

    ''' <summary>
    ''' All three discount boxes share ScontoCambiato, so any one of them changing recomputes both
    ''' the amount and the combined discount.
    ''' </summary>
    Private Sub Txt_Sc1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Txt_Sc1.TextChanged
        ScontoCambiato()
    End Sub

    Private Sub Txt_Sc2_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Txt_Sc2.TextChanged
        ScontoCambiato()
    End Sub

    Private Sub Txt_Sc3_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Txt_Sc3.TextChanged
        ScontoCambiato()
    End Sub
End Class
