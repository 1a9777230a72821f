' Shows ten "jolly" values of the record returned by Gea.GetAnag, with captions taken from Gea's
' global settings. SetControl must be called once with a UCWPF_Documenti_CliFor control. That call
' sets the captions, copies the control's IsCliente flag and subscribes CambioCliForFatt to its
' CodCliForFattChanged event. From then on, each code change reloads the record and fills the ten
' text boxes. The TxtANJolly properties expose those boxes to outside code.
Imports System.Windows.Controls
Imports LormeTo
Imports ClsB_Base

Partial Public Class UCWPF_Documenti_Jolly
    Inherits UserControl

    ''' <summary>
    ''' Backing field for IsCliente, written only by the property setter, which SetControl uses.
    ''' </summary>
    Dim _IsCliente As Boolean

    ''' <summary>
    ''' A caption is replaced only when its global value is non-empty; otherwise the label keeps the
    ''' text it already has. IsCliente is copied once here, so later changes in the source control
    ''' are not reflected. Each call adds another handler, so calling this twice makes every code
    ''' change run CambioCliForFatt twice.
    ''' </summary>
    Public Sub SetControl(ByVal UC_Documenti_CliFor1 As UCWPF_Documenti_CliFor)

        If Gea.GBL_ANJOLLY1 <> "" Then LabelANJolly1.Text = Gea.GBL_ANJOLLY1
        If Gea.GBL_ANJOLLY2 <> "" Then LabelANJolly2.Text = Gea.GBL_ANJOLLY2
        If Gea.GBL_ANJOLLY3 <> "" Then LabelANJolly3.Text = Gea.GBL_ANJOLLY3
        If Gea.GBL_ANJOLLY4 <> "" Then LabelANJolly4.Text = Gea.GBL_ANJOLLY4
        If Gea.GBL_ANJOLLY5 <> "" Then LabelANJolly5.Text = Gea.GBL_ANJOLLY5
        If Gea.GBL_ANJOLLY6 <> "" Then LabelANJolly6.Text = Gea.GBL_ANJOLLY6
        If Gea.GBL_ANJOLLY7 <> "" Then LabelANJolly7.Text = Gea.GBL_ANJOLLY7
        If Gea.GBL_ANJOLLY8 <> "" Then LabelANJolly8.Text = Gea.GBL_ANJOLLY8
        If Gea.GBL_ANJOLLY9 <> "" Then LabelANJolly9.Text = Gea.GBL_ANJOLLY9
        If Gea.GBL_ANJOLLY10 <> "" Then LabelANJolly10.Text = Gea.GBL_ANJOLLY10

        IsCliente = UC_Documenti_CliFor1.IsCliente

        AddHandler UC_Documenti_CliFor1.CodCliForFattChanged, AddressOf CambioCliForFatt

    End Sub


    Sub CambioCliForFatt(ByVal NewCode As String)
        ' Short codes are ignored so that the lookup runs only on a long enough code. With
        ' GBL_MINCAR_ANAG = 3, "12" (length 2) exits and "123" is looked up. A limit of 0 or less
        ' turns the check off.
        If Gea.GBL_MINCAR_ANAG > 0 And NewCode.Length < Gea.GBL_MINCAR_ANAG Then Exit Sub
        Dim ClsAnag As Anag
        ClsAnag = Gea.GetAnag(NewCode)
        ' When no record exists the boxes are left unchanged, so they keep the values loaded for
        ' the previous code.
        If ClsAnag.Exist Then
            TxtANJolly1.Text = ClsAnag.Jolly.J1
            TxtANJolly2.Text = ClsAnag.Jolly.J2
            TxtANJolly3.Text = ClsAnag.Jolly.J3
            TxtANJolly4.Text = ClsAnag.Jolly.J4
            TxtANJolly5.Text = ClsAnag.Jolly.J5
            TxtANJolly6.Text = ClsAnag.Jolly.J6
            TxtANJolly7.Text = ClsAnag.Jolly.J7
            TxtANJolly8.Text = ClsAnag.Jolly.J8
            TxtANJolly9.Text = ClsAnag.Jolly.J9
            TxtANJolly10.Text = ClsAnag.Jolly.J10
        End If
    End Sub


#Region "Proprietà Pubbliche"
    Public Property IsCliente() As Boolean
        Set(ByVal value As Boolean)
            _IsCliente = value

        End Set
        Get
            Return _IsCliente
        End Get
    End Property

    ''' <summary>
    ''' The getter and setter work on the Txt_ANJolly1 field; the other nine properties follow the
    ''' same pattern, each for its own field.
    ''' </summary>
    Public Property TxtANJolly1() As TextBox
        Set(ByVal value As TextBox)
            Txt_ANJolly1 = value
        End Set
        Get
            Return Txt_ANJolly1
        End Get
    End Property

    Public Property TxtANJolly2() As TextBox
        Set(ByVal value As TextBox)
            Txt_ANJolly2 = value
        End Set
        Get
            Return Txt_ANJolly2
        End Get
    End Property

    Public Property TxtANJolly3() As TextBox
        Set(ByVal value As TextBox)
            Txt_ANJolly3 = value
        End Set
        Get
            Return Txt_ANJolly3
        End Get
    End Property

    Public Property TxtANJolly4() As TextBox
        Set(ByVal value As TextBox)
            Txt_ANJolly4 = value
        End Set
        Get
            Return Txt_ANJolly4
        End Get
    End Property

    Public Property TxtANJolly5() As TextBox
        Set(ByVal value As TextBox)
            Txt_ANJolly5 = value
        End Set
        Get
            Return Txt_ANJolly5
        End Get
    End Property

    Public Property TxtANJolly6() As TextBox
        Set(ByVal value As TextBox)
            Txt_ANJolly6 = value
        End Set
        Get
            Return Txt_ANJolly6
        End Get
    End Property

    Public Property TxtANJolly7() As TextBox
        Set(ByVal value As TextBox)
            Txt_ANJolly7 = value
        End Set
        Get
            Return Txt_ANJolly7
        End Get
    End Property

    Public Property TxtANJolly8() As TextBox
        Set(ByVal value As TextBox)
            Txt_ANJolly8 = value
        End Set
        Get
            Return Txt_ANJolly8
        End Get
    End Property

    Public Property TxtANJolly9() As TextBox
        Set(ByVal value As TextBox)
            Txt_ANJolly9 = value
        End Set
        Get
            Return Txt_ANJolly9
        End Get
    End Property

    Public Property TxtANJolly10() As TextBox
        Set(ByVal value As TextBox)
            Txt_ANJolly10 = value
        End Set
        Get
            Return Txt_ANJolly10
        End Get
    End Property

#End Region


End Class
