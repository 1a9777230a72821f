' Provides a panel for entering a document's external number: series, number, document date and an
' extension text. SetControl lays out the date and extension columns from the panel's current
' width and a long-date option, and relabels the captions from a heading. Numero_Esterno copies
' values between the inner controls and a stored GEA_Numero_Esterno, and the other properties
' expose those controls.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC

Public Class NumDocPanel
    Inherits UserControl
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub


    Private Num_Es As GEA_Numero_Esterno

    ''' <summary>
    ''' Layout reads Me.Width at call time. A DimCtrlExt of 1000 means the caller gave no explicit
    ''' extension width.
    ''' </summary>
    Public Sub SetControl(Optional ByVal Intestazione As String = "", Optional ByVal IsCtrlData_FormatLong As Boolean = False, _
            Optional ByVal DimCtrlExt As Integer = 1000)
        'DimCtrlExt>0 non 0 altrimenti si vede il ctrl
        Dim PosiXCtrlExt As Integer = 110
        Dim PosiXCtrlData As Integer = 230

        If Intestazione <> "" Then
            LabelData.Text = Traduci("Data " & Intestazione)
            ' UCase makes the match case-insensitive. Any other heading leaves the number caption
            ' unchanged.
            Select Case UCase(Intestazione)
                Case "PARTITA" : LabelNumero.Text = Traduci("N.Partita")
                Case "PROTOCOLLO" : LabelNumero.Text = Traduci("Num.Prot.")
            End Select
        End If
        ' The long date format is dropped when the panel is narrower than 330.
        If Me.Width < 330 Then IsCtrlData_FormatLong = False

        ' DataDoc <> CtrlData (>1 word) <> CtrlExt

        If IsCtrlData_FormatLong Then
            Dim SizeCtrlData As Integer = 100
            PosiXCtrlExt += SizeCtrlData
            PosiXCtrlData += SizeCtrlData
            LabelExt.Width -= SizeCtrlData
            Txt_Ext.Width -= SizeCtrlData
        End If

        LabelData.Width = PosiXCtrlExt
        DT_DataDoc.Width = PosiXCtrlExt
        LabelExt.Margin = New Thickness(PosiXCtrlData, LabelExt.Margin.Top, 0, LabelExt.Margin.Bottom)
        Txt_Ext.Margin = New Thickness(PosiXCtrlData, Txt_Ext.Margin.Top, 0, Txt_Ext.Margin.Bottom)

        ' Example: at width 400 in short format, the extension gets 400 - 230 - 10 = 160. Negative
        ' results are clamped to 0 below.
        If DimCtrlExt = 1000 And Me.Width < 440 Then DimCtrlExt = CInt(Me.Width - PosiXCtrlData - 10)

        If DimCtrlExt < 0 Then DimCtrlExt = 0
        'Gest Max di lunghezza x evitare che il ctrl non si veda
        If DimCtrlExt < 1000 Then
            LabelExt.Width = DimCtrlExt
            Txt_Ext.Width = DimCtrlExt
        End If

    End Sub

    Public Property Numero_Esterno As GEA_Numero_Esterno
        Get
            ' Each read refreshes the stored Num_Es from the controls. Anno is always taken from
            ' the date's year.
            Num_Es.Serie = CStr(Conv(Txt_Serie.Text, VariantType.String))
            Num_Es.Numero = CInt(Conv(Txt_Numero.Text, VariantType.Long))
            Num_Es.Data = CDate(Conv(DT_DataDoc.DateValue, VariantType.Date))
            Num_Es.Ext = CStr(Conv(Txt_Ext.Text, VariantType.String))
            Num_Es.Anno = DT_DataDoc.DateValue.Year
            Return Num_Es
        End Get
        Set(NumEs As GEA_Numero_Esterno)
            Txt_Serie.Text = CStr(Conv(NumEs.Serie, VariantType.String))
            Txt_Numero.Text = CStr(Conv(NumEs.Numero, VariantType.String))
            Txt_Ext.Text = CStr(Conv(NumEs.Ext, VariantType.String))
            DT_DataDoc.DateValue = CDate(Conv(NumEs.Data, VariantType.Date))
            ' Anno has no control of its own. It is kept here until the next read recomputes it
            ' from the date.
            Num_Es = NumEs
        End Set
    End Property
    ''' <summary>
    ''' This setter and the other control setters only replace the field reference that this class's
    ''' code uses.
    ''' </summary>
    Public Property TxtSerie() As TextBox
        Get
            Return Txt_Serie
        End Get
        Set(ByVal val As TextBox)
            Txt_Serie = val
        End Set
    End Property
    Public Property TxtNumero() As TextBox
        Get
            Return Txt_Numero
        End Get
        Set(ByVal val As TextBox)
            Txt_Numero = val
        End Set
    End Property
    Public Property TxtExt() As TextBox
        Get
            Return Txt_Ext
        End Get
        Set(ByVal val As TextBox)
            Txt_Ext = val
        End Set
    End Property
    <CLSCompliant(False)>
    Public Property DateDataDoc() As UCWPF_Date
        Get
            Return DT_DataDoc
        End Get
        Set(ByVal val As UCWPF_Date)
            DT_DataDoc = val
        End Set
    End Property

End Class
