' A WPF user control for a document's shipping data: carrier, transport radio choice, port and
' resa combos, route text, and boxes for aspect, packages, weight, SSCC code and CONAI percentage.
' SetControl must run first. It copies the customer flag from the given client/supplier control,
' subscribes to its destination-code change and fills the combos and radio button. After that,
' each code change can overwrite the shipping fields from the matching Anag record. The properties
' expose the inner XAML controls so the host form can read and write their values.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports DorroVo

Public Class UCWPF_Documenti_DatiSped

    Public Event CalcolaAspettoColliPeso()

    Public Sub SetControl(ByVal UC_Documenti_CliFor1 As UCWPF_Documenti_CliFor)
        ' The flag is copied once, so later changes to the other control's IsCliente are not seen
        ' here; calling SetControl again also adds the handler again, so each code change then
        ' runs CambioCliForDest twice.
        IsCliente = UC_Documenti_CliFor1.IsCliente

        AddHandler UC_Documenti_CliFor1.CodCliForDestChanged, AddressOf CambioCliForDest

        Gea.SetComboBox_CliFor(ComboBoxVettore, Gea.GetGBL_LISTE_TIPOLOGIAANAG_VETTORE(), 0)
        Gea.SetComboBox_Porto(ComboPorto)
        Gea.SetComboBox_Resa(ComboResa)
        BtnInsCalcola.ToolTip = "Calcola Peso, Colli, Aspetto Beni"
        Gea.SetRadioButton_TrasportoACura(SuperRadioButton_TrasportoACura)
    End Sub

    ''' <summary>
    ''' Fields are left untouched when the code matches no record or the document is for a supplier;
    ''' only customers get their stored carrier, transport choice, port, resa and route applied.
    ''' </summary>
    Public Sub CambioCliForDest(ByVal NewCode As String)
        Dim Guardia As Anag = Gea.GetAnag(NewCode)
        If Guardia.Exist Then
            If IsCliente Then
                ClsB_Base.Form.SetComboBox_Value(ComboBoxVettore, Guardia.Vettore)
                ' MEZZO is used directly as the radio index, so its stored value must follow the
                ' option order set by Gea.SetRadioButton_TrasportoACura.
                SuperRadioButton_TrasportoACura.SelectedIndex = Guardia.MEZZO
                ComboPorto.Text = Guardia.PORTO
                ComboResa.Text = Guardia.RESA
                Txt_Via.Text = Guardia.SPED
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stays False until SetControl runs, so code changes before then never fill any field.
    ''' </summary>
    Property IsCliente As Boolean

    ''' <summary>
    ''' These setters only swap the field reference; the new control is not placed into the visual
    ''' tree.
    ''' </summary>
    <CLSCompliant(False)>
    Public Property Combo_Vettore As System.Windows.Controls.ComboBox
        Get
            Return ComboBoxVettore
        End Get
        Set(ByVal value As System.Windows.Controls.ComboBox)
            ComboBoxVettore = value
        End Set
    End Property

    Property TxtVia As System.Windows.Controls.TextBox
        Get
            Return Txt_Via
        End Get
        Set(ByVal value As System.Windows.Controls.TextBox)
            Txt_Via = value
        End Set
    End Property

    <CLSCompliant(False)>
    Property SuperRadioButton_TrasportoACura As UCWPF_RadioButton
        Get
            Return Super_RadioButton_TrasportoACura
        End Get
        Set(ByVal value As UCWPF_RadioButton)
            Super_RadioButton_TrasportoACura = value
        End Set
    End Property
    <CLSCompliant(False)>
    Public Property DateTimePicker_DatiSped As UCWPF_Date
        Get
            Return DateTime_Picker_DatiSped
        End Get
        Set(ByVal value As UCWPF_Date)
            DateTime_Picker_DatiSped = value
        End Set
    End Property
    Public Property ComboPorto As System.Windows.Controls.ComboBox
        Get
            Return Combo_Porto
        End Get
        Set(value As System.Windows.Controls.ComboBox)
            Combo_Porto = value
        End Set
    End Property
    Public Property ComboResa As System.Windows.Controls.ComboBox
        Get
            Return Combo_Resa
        End Get
        Set(value As System.Windows.Controls.ComboBox)
            Combo_Resa = value
        End Set
    End Property
    Public Property TxtAspetto As System.Windows.Controls.TextBox
        Get
            Return Txt_Aspetto
        End Get
        Set(value As System.Windows.Controls.TextBox)
            Txt_Aspetto = value
        End Set
    End Property
    Public Property TxtColli As System.Windows.Controls.TextBox
        Get
            Return Txt_Colli
        End Get
        Set(value As System.Windows.Controls.TextBox)
            Txt_Colli = value
        End Set
    End Property
    Public Property TxtPeso As System.Windows.Controls.TextBox
        Get
            Return Txt_Peso
        End Get
        Set(value As System.Windows.Controls.TextBox)
            Txt_Peso = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is computed here; the host must handle CalcolaAspettoColliPeso and fill TxtAspetto,
    ''' TxtColli and TxtPeso itself.
    ''' </summary>
    Private Sub BtnInsCalcola_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnInsCalcola.Click
        RaiseEvent CalcolaAspettoColliPeso()
    End Sub

    Public Property TxtCodSSCC As System.Windows.Controls.TextBox
        Get
            Return Txt_CodSSCC
        End Get
        Set(value As System.Windows.Controls.TextBox)
            Txt_CodSSCC = value
        End Set
    End Property

    Public Property TxtPercConai As System.Windows.Controls.TextBox
        Get
            Return Txt_PercConai
        End Get
        Set(value As System.Windows.Controls.TextBox)
            Txt_PercConai = value
        End Set
    End Property

    <CLSCompliant(False)>
    Public Property PanelDDT As System.Windows.Controls.WrapPanel
        Get
            Return Panel_DDT
        End Get
        Set(value As System.Windows.Controls.WrapPanel)
            Panel_DDT = value
        End Set
    End Property


    ''' <summary>
    ''' Passes the SSCC box's text exactly as it is, empty or not.
    ''' </summary>
    Private Sub BtnGoTrasportoMerce_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnGoTrasportoMerce.Click
        ALRINO.FormGestioneTrasportoVendita(Txt_CodSSCC.Text)
    End Sub
End Class
