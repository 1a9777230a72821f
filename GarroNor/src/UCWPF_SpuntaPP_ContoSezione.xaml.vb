''' <summary>
''' A tick for one section of a document (the DataContext names it, e.g. "ADE", "WEB", "Allegati"):
''' the tick box, HeightDefault high, carries the short caption TitleAbbr; the full Title stands
''' below it, seen where the control is taller than HeightDefault.
''' </summary>
Partial Public Class UCWPF_SpuntaPP_ContoSezione

    Public Property Title As String
        Get
            Return LabelTitle.Text
        End Get
        Set(ByVal value As String)
            LabelTitle.Text = value
            CheckBoxSpunta.ToolTip = value
        End Set
    End Property

    Public Property TitleAbbr As String
        Get
            Return CheckBoxSpunta.Content
        End Get
        Set(ByVal value As String)
            CheckBoxSpunta.Content = value
        End Set
    End Property

    Public Property HeightDefault As Double
        Get
            Return CheckBoxSpunta.Height
        End Get
        Set(ByVal value As Double)
            CheckBoxSpunta.Height = value
        End Set
    End Property
End Class
