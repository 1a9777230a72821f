' Shows a list control in a window whose title the caller supplies. The title given to the
' constructor is stored and handed to SetWindow when the window loads. SetTitolo changes the title
' later. The embedded list control is exposed through an untyped property, so callers can reach or
' replace it.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Form
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_BaseUC.UCWPF_SuperListView
Public Class ListViewWindow
    Dim Titolo As String = "Elenco"
    Public Sub New(Optional ByVal iTitolo As String = "Elenco")
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        Titolo = iTitolo
        ' Aggiungere il codice di inizializzazione dopo la chiamata InitializeComponent().
    End Sub

    Private Sub SuperListViewWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        SetWindow(Me, Titolo, True, True)
    End Sub
    Public Property ListWiew1() As Object
        Get
            Return UC_ListWiew1
        End Get
        Set(ByVal Value As Object)
            UC_ListWiew1 = Value
        End Set
    End Property
    Public Sub SetTitolo(iTitolo As String)
        Titolo = iTitolo
        Me.Title = Titolo
        DoEvents()
    End Sub

    Private Sub UC_ListWiew1_Loaded(sender As Object, e As RoutedEventArgs) Handles UC_ListWiew1.Loaded
    End Sub
End Class
