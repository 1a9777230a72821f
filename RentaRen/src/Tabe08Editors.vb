''' <summary>
''' Plain windows the add-in opens for TABE08CAUCBI_WPF, TABE08PC_WPF and TABE08PG_WPF (the management windows
''' CausaleCBI, ProgrCont and ProgrGest name; no XAML of theirs stands anywhere): the code and one box per field
''' of the record, read, saved and deleted through the record's own class.
''' </summary>
Public MustInherit Class Tabe08FieldsEditor
    Inherits Window
    ''' <summary>
    ''' Holds the record key and is editable only on insert, so on edit its text always stays the
    ''' code the window was opened with.
    ''' </summary>
    Private TxtCod As New TextBox
    ''' <summary>
    ''' Campi and Boxes run in parallel: Boxes(i) edits the property whose name is Campi(i), and
    ''' both save and load rely on that shared index order.
    ''' </summary>
    Private Campi() As String
    Private Boxes As New List(Of TextBox)

    ''' <summary>The record of the given code (a blank one for "").</summary>
    Protected MustOverride Function Record(ByVal Cod As String) As Object

    ''' <summary>
    ''' Etichette must be at least as long as iCampi, since it is indexed by the same counter.
    ''' Record is called here from the base constructor, so an override may use only its argument.
    ''' </summary>
    Protected Sub New(ByVal Titolo As String, ByVal iKeyCod As String, ByVal iIsInsert As Boolean, ByVal iCampi() As String, ByVal Etichette() As String)
        Campi = iCampi
        Dim P As New StackPanel With {.Margin = New Thickness(8)}
        TxtCod.Text = iKeyCod : TxtCod.IsEnabled = iIsInsert
        Riga(P, "Codice", TxtCod)
        Dim R As Object = Record(iKeyCod)
        For i As Integer = 0 To Campi.Length - 1
            ' Each property is read by name through late binding and shown as text.
            Dim T As New TextBox With {.Text = Conv(CallByName(R, Campi(i), CallType.Get), VariantType.String, "")}
            Boxes.Add(T) : Riga(P, Etichette(i), T)
        Next
        Dim Bottoni As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(0, 8, 0, 0)}
        ' Salva is the default so Enter saves, Elimina is off on insert, and Annulla needs no
        ' handler because IsCancel closes the dialog with DialogResult False.
        Dim B() As Button = {New Button With {.Content = Traduci("Salva"), .IsDefault = True}, New Button With {.Content = Traduci("Elimina"), .IsEnabled = Not iIsInsert}, New Button With {.Content = Traduci("Annulla"), .IsCancel = True}}
        AddHandler B(0).Click, AddressOf Salva_Click
        AddHandler B(1).Click, AddressOf Elimina_Click
        For Each x As Button In B
            x.Width = 90 : x.Margin = New Thickness(0, 0, 8, 0) : Bottoni.Children.Add(x)
        Next
        P.Children.Add(Bottoni)
        Content = P
        SizeToContent = SizeToContent.WidthAndHeight
        GlobalF35.SetWindow(Me, Titolo, True, True)
    End Sub

    Private Sub Riga(ByVal P As StackPanel, ByVal Etichetta As String, ByVal T As TextBox)
        Dim S As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(0, 2, 0, 2)}
        S.Children.Add(New TextBlock With {.Text = Traduci(Etichetta), .Width = 160})
        T.Width = 300 : S.Children.Add(T)
        P.Children.Add(S)
    End Sub

    Private Sub Salva_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim Cod As String = Conv(TxtCod.Text, VariantType.String, "")
        If Cod = "" Then
            GlobalF35.Wpf_MessageBox("Inserire il codice")
            Exit Sub
        End If
        ' A fresh record is loaded for the code and only the listed properties are overwritten, so
        ' other stored fields keep their values.
        Dim R As Object = Record(Cod)
        For i As Integer = 0 To Campi.Length - 1
            CallByName(R, Campi(i), CallType.Let, Boxes(i).Text)
        Next
        ' A positive result is a failure: the class has shown it, the window stays open.
        If R.Salva(False, Nothing, Nothing, Cod) > 0 Then Exit Sub
        ' The code is published only after a successful save, just before the dialog closes.
        [Global].GBL_W_CODICE_MODIFICATO = Cod
        DialogResult = True
    End Sub

    Private Sub Elimina_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Uses the box text as the key, which on edit is the opened code because the box is
        ' disabled.
        Dim R As Object = Record(TxtCod.Text)
        If R.Elimina(TxtCod.Text) > 0 Then
            R.WPF_VisuaErrore()
            Exit Sub
        End If
        DialogResult = True
    End Sub
End Class

Public Class Tabe08CaucBiEditor
    Inherits Tabe08FieldsEditor
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        ' Property names and labels are paired by position, four each.
        MyBase.New("Gestione Causali CBI", iKeyCod, iIsInsert, {"Descri", "CAUS_MOVCONT", "Controp", "CAUS_CSV_RICONCILIAZIONE"}, {"Descrizione", "Causale Contabilità", "Contropartita", "Causale File CSV"})
    End Sub
    Protected Overrides Function Record(ByVal Cod As String) As Object
        Return New LormeTo.CausaleCBI(Cod)
    End Function
End Class

Public Class Tabe08PcEditor
    Inherits Tabe08FieldsEditor
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        ' Shares its field list with Tabe08PgEditor, differing only in title and record class.
        MyBase.New("Gestione Progressivi Contabili", iKeyCod, iIsInsert, {"Descri", "Valore"}, {"Descrizione", "Valore"})
    End Sub
    Protected Overrides Function Record(ByVal Cod As String) As Object
        Return New LormeTo.ProgrCont(Cod)
    End Function
End Class

Public Class Tabe08PgEditor
    Inherits Tabe08FieldsEditor
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        MyBase.New("Gestione Progressivi Gestionali", iKeyCod, iIsInsert, {"Descri", "Valore"}, {"Descrizione", "Valore"})
    End Sub
    Protected Overrides Function Record(ByVal Cod As String) As Object
        Return New LormeTo.ProgrGest(Cod)
    End Function
End Class
