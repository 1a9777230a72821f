'SCELTA TRA OPZIONI: caption and one radio button per option, index 0 to MaxIndex
Public Class UCWPF_RadioButton

    Enum TypeOfRadioButton
        Standard = 1 'due opzioni: 0 e 1
    End Enum

    ' SetControl(2, "Priorità") gives options 0, 1 and 2; SetDescription names each one.
    Public Sub SetControl(ByVal MaxIndex As Integer, Optional ByVal Caption As String = "")
        Label_Desc.Text = Caption
        PanelOpzioni.Children.Clear()
        Dim Gruppo As String = "RB" & Me.GetHashCode
        For i As Integer = 0 To MaxIndex
            PanelOpzioni.Children.Add(New RadioButton With {.GroupName = Gruppo, .Content = CStr(i), .Margin = New Thickness(0, 0, 8, 0), .VerticalAlignment = VerticalAlignment.Center})
        Next
    End Sub

    Public Sub SetDescription(ByVal Description As String, ByVal Index As Integer)
        CType(PanelOpzioni.Children(Index), RadioButton).Content = Description
    End Sub

    '*******************************************************************************
    ' PROPRIETA':  SelectedIndex | Opzione scelta (-1 se nessuna)
    Public Property SelectedIndex() As Integer
        Get
            For i As Integer = 0 To PanelOpzioni.Children.Count - 1
                If CType(PanelOpzioni.Children(i), RadioButton).IsChecked = True Then Return i
            Next
            Return -1
        End Get
        Set(ByVal value As Integer)
            For i As Integer = 0 To PanelOpzioni.Children.Count - 1
                CType(PanelOpzioni.Children(i), RadioButton).IsChecked = (i = value)
            Next
        End Set
    End Property
End Class
