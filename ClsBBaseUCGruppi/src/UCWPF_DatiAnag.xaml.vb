' A WPF user control for an address block: company name, two address lines, postal code, town,
' province, country, phone, fax, email and web. SetControl sets which field groups are visible,
' fills the country combo and sets up the email and web super-text boxes. SetDatiAnag then copies
' a Global_DatiAnag record into the fields, converting each value to a string with an empty
' default. Two button handlers read the fields back, one to show a map and one to look up an
' Italian municipality. The public properties expose the inner controls so callers can read or
' replace them.
Imports System.Windows
Imports System.Windows.Controls

Public Class UCWPF_DatiAnag
    ''' <summary>
    ''' Both flags default to True, so a call with no arguments shows every field. Combo_Naz is
    ''' filled here, while SetDatiAnag only sets its Text.
    ''' </summary>
    Public Sub SetControl(Optional ShowTel As Boolean = True, Optional ShowWeb As Boolean = True)

        Me.ShowWebControl(ShowTel, ShowWeb)

        ClsB_Base.Form.SetComboBox_Nazione(Me.Combo_Naz)

        Me.SuperText_Email.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.EmailAddress, "", Nothing, Nothing)
        Me.SuperText_Web.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.WebPage, "", Nothing, Nothing)

    End Sub
    Public Sub ShowWebControl(Optional ShowTel As Boolean = True,
                              Optional ShowWeb As Boolean = True)

        ' Hidden rather than Collapsed keeps the space of the hidden fields in the layout, so the
        ' rest of the form does not shift.
        Dim Vis As Visibility = Visibility.Hidden

        If ShowTel Then Vis = Visibility.Visible
        Me.Label7.Visibility = Vis
        Me.Label9.Visibility = Vis
        Me.Text_Telefono.Visibility = Vis
        Me.Text_Fax.Visibility = Vis

        ' Vis is reset because it may still be Visible from the phone group.
        Vis = Visibility.Hidden
        If ShowWeb Then Vis = Visibility.Visible
        Me.Label8.Visibility = Vis
        Me.Label10.Visibility = Vis
        Me.SuperText_Email.Visibility = Vis
        Me.SuperText_Web.Visibility = Vis


    End Sub
    Public Sub SetDatiAnag(DatiAnag As ClsB_Base.Global.Global_DatiAnag)

        Me.Txt_RagSoc.Text = ClsB_Base.Global.Conv(DatiAnag.RagSoc, VariantType.String, "")
        Me.Txt_RagSoc2.Text = ClsB_Base.Global.Conv(DatiAnag.RagSoc2, VariantType.String, "")
        Me.txt_Indi.Text = ClsB_Base.Global.Conv(DatiAnag.Indi, VariantType.String, "")
        Me.txt_Indi2.Text = ClsB_Base.Global.Conv(DatiAnag.Indi2, VariantType.String, "")
        Me.txt_CAP.Text = ClsB_Base.Global.Conv(DatiAnag.CAP, VariantType.String, "")
        ' TxtCAP returns txt_CAP, so a non-empty Zip overwrites the CAP written just above. For
        ' example, CAP "20100" with an empty Zip keeps "20100", while a Zip of "SW1A" replaces it.
        If ClsB_Base.Global.Conv(DatiAnag.Zip, VariantType.String, "") <> "" Then
            Me.TxtCAP.Text = ClsB_Base.Global.Conv(DatiAnag.Zip, VariantType.String, "")
        End If

        Me.txt_Com.Text = ClsB_Base.Global.Conv(DatiAnag.Com, VariantType.String, "")
        Me.txt_Prov.Text = ClsB_Base.Global.Conv(DatiAnag.Prov, VariantType.String, "")
        Me.Combo_Naz.Text = ClsB_Base.Global.Conv(DatiAnag.Naz, VariantType.String, "")
        Me.Text_Telefono.Text = ClsB_Base.Global.Conv(DatiAnag.Telefono, VariantType.String, "")
        Me.Text_Fax.Text = ClsB_Base.Global.Conv(DatiAnag.Fax, VariantType.String, "")
        ' Email and web values go to TextBase instead of Text, the value property of the
        ' super-text control.
        Me.SuperText_Email.TextBase = ClsB_Base.Global.Conv(DatiAnag.EMail, VariantType.String, "")
        Me.SuperText_Web.TextBase = ClsB_Base.Global.Conv(DatiAnag.Web, VariantType.String, "")

    End Sub

    Private Sub BtnMap_Click(sender As Object, e As RoutedEventArgs)
        ' This local variable shadows the inherited ToString inside this method. For example, "Via
        ' Roma" and "12" with town "Milano" give "Via Roma 12, Milano". The text is passed to the
        ' map call with zero for both coordinates.
        Dim ToString As String
        ToString = ClsB_Base.Global.Conv(Me.TxtIndi.Text, VariantType.String, "") + " " + ClsB_Base.Global.Conv(Me.TxtIndi2.Text, VariantType.String, "")
        If ClsB_Base.Global.Conv(ToString, VariantType.String, "") <> "" Then ToString = ToString + ", "
        ToString = ToString + ClsB_Base.Global.Conv(Me.TxtCom.Text, VariantType.String, "")
        ClsB_Base.Reflection.BingMaps_MostraMappa_Coordinate(ToString, 0, 0)

    End Sub
    '-------------------------
    '------- PROPERTY --------
    '-------------------------
    Public Property TxtRagSoc As TextBox
        Get
            Return Txt_RagSoc
        End Get
        Set(value As TextBox)
            Txt_RagSoc = value
        End Set
    End Property
    Public Property TxtRagSoc2 As TextBox
        Get
            Return Txt_RagSoc2
        End Get
        Set(value As TextBox)
            Txt_RagSoc2 = value
        End Set
    End Property

    Public Property TxtIndi As TextBox
        Get
            Return txt_Indi
        End Get
        Set(value As TextBox)
            txt_Indi = value
        End Set
    End Property

    Public Property TxtIndi2 As TextBox
        Get
            Return txt_Indi2
        End Get
        Set(value As TextBox)
            txt_Indi2 = value
        End Set
    End Property

    Public Property TxtCAP As TextBox
        Get
            Return Me.txt_CAP
        End Get
        Set(value As TextBox)
            Me.txt_CAP = value
        End Set
    End Property

    Public Property TxtCom As TextBox
        Get
            Return Me.txt_Com
        End Get
        Set(value As TextBox)
            Me.txt_Com = value
        End Set
    End Property
    Public Property TxtProv As TextBox
        Get
            Return Me.txt_Prov
        End Get
        Set(value As TextBox)
            Me.txt_Prov = value
        End Set
    End Property
    Public Property ComboNaz As ComboBox
        Get
            Return Me.Combo_Naz
        End Get
        Set(value As ComboBox)
            Me.Combo_Naz = value
        End Set
    End Property
    Public Property TextTelefono As TextBox
        Get
            Return Me.Text_Telefono
        End Get
        Set(value As TextBox)
            Me.Text_Telefono = value
        End Set
    End Property
    Public Property TextFax As TextBox
        Get
            Return Me.Text_Fax
        End Get
        Set(value As TextBox)
            Me.Text_Fax = value
        End Set
    End Property
    ''' <summary>
    ''' The properties from here on are typed Object, so callers must cast the result to reach the
    ''' control's members.
    ''' </summary>
    Public Property SuperTextWeb As Object
        Get
            Return Me.SuperText_Web
        End Get
        Set(value As Object)
            Me.SuperText_Web = value
        End Set
    End Property
    Public Property SuperTextEmail As Object
        Get
            Return Me.SuperText_Email
        End Get
        Set(value As Object)
            Me.SuperText_Email = value
        End Set
    End Property
    Public Property LabelNaz As Object
        Get
            Return Me.Label_Naz
        End Get
        Set(value As Object)
            Me.Label_Naz = value
        End Set
    End Property
    Public Property LabelRagSoc As Object
        Get
            Return Me.Label_RagSoc
        End Get
        Set(value As Object)
            Me.Label_RagSoc = value
        End Set
    End Property
    Public Property LabelIndi As Object
        Get
            Return Me.Label_Indi
        End Get
        Set(value As Object)
            Me.Label_Indi = value
        End Set
    End Property

    Private Sub BtnRicComune_Click(sender As Object, e As RoutedEventArgs) Handles BtnRicComune.Click

        ' DoEvents lets the wait cursor show before the lookup runs on the UI thread.
        Me.Cursor = System.Windows.Input.Cursors.Wait
        ' Evita Blocco dello schermo
        ClsB_Base.Form.DoEvents()

        ' The variable is cleared and given its default values, so it has known contents even if
        ' no search branch fills it.
        Dim DatiComuni As ClsB_Base.Global.Global_ComuniItaliani : DatiComuni = Nothing : DatiComuni.SetDefault()

        ' The search uses the town name only when the CAP field converts to 0 and a town is typed;
        ' otherwise it uses the CAP. For example, an empty CAP with "Roma" searches by name, while
        ' "00100" searches by CAP even if a town is present. VB's And evaluates both conditions.
        If ClsB_Base.Global.Conv(Me.txt_CAP.Text, VariantType.Long, "") = 0 And
                                    ClsB_Base.Global.Conv(Me.txt_Com.Text, VariantType.String, "") <> "" Then

            DatiComuni = ClsB_Base.Global.RicercaComuneItaliano(Me.txt_Com.Text, 2, True)
            ' An empty NomeComune means no match, and in that case the fields are left unchanged.
            If DatiComuni.NomeComune <> "" Then
                Dim CodCAP As String = UCase(DatiComuni.CodCAP)
                ' Each X in the returned CAP becomes an underscore, so "001XX" is shown as
                ' "001__".
                CodCAP = CodCAP.Replace("X", "_")
                Me.txt_CAP.Text = UCase(CodCAP)
                Me.txt_Prov.Text = DatiComuni.Provincia
            End If

        Else

            DatiComuni = ClsB_Base.Global.RicercaComuneItaliano(Me.txt_CAP.Text, 6, True)
            ' When the search is by CAP, the town is filled upper-cased, and the province is taken
            ' as returned.
            If DatiComuni.NomeComune <> "" Then
                Me.txt_Com.Text = UCase(DatiComuni.NomeComune)
                Me.txt_Prov.Text = DatiComuni.Provincia
            End If
        End If

        ' Setting the cursor to Nothing restores the default cursor after the wait cursor.
        Me.Cursor = Nothing
    End Sub

End Class
