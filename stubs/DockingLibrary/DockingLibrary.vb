' Stand-in for the free WPF docking library (DockingLibrary.dll) that the administration console
' docks its panes with. It is not a docking manager: DockManager is a DockPanel, each shown pane
' is docked on the side asked for (the last one fills the rest), and closing is not offered.
' Only the members the console calls are here.

Public Class DockManager : Inherits System.Windows.Controls.DockPanel
    Public Property ParentWindow As System.Windows.Window
    Public ReadOnly Property Documents As New List(Of DocumentContent)
End Class

''' <summary>The pane around one content: its size and the content it shows.</summary>
Public Class DockablePane
    Private ReadOnly Owner As DockableContent
    Public Sub New(ByVal Content As DockableContent)
        Owner = Content
    End Sub
    Public ReadOnly Property ActiveContent As DockableContent
        Get
            If Owner.Parent Is Nothing Then Return Nothing
            Return Owner
        End Get
    End Property
    Public Property PaneWidth As Double
        Get
            Return Owner.Width
        End Get
        Set(value As Double)
            Owner.Width = value
        End Set
    End Property
    Public Property PaneHeight As Double
        Get
            Return Owner.Height
        End Get
        Set(value As Double)
            Owner.Height = value
        End Set
    End Property
End Class

Public Class DockableContent : Inherits System.Windows.Controls.UserControl
    Public Property DockManager As DockManager
    Public Property Title As String
    Public ReadOnly Property ContainerPane As DockablePane
        Get
            Return New DockablePane(Me)
        End Get
    End Property
    Public Sub Show()
        Show(System.Windows.Controls.Dock.Top)
    End Sub
    Public Sub Show(ByVal Side As System.Windows.Controls.Dock)
        If Parent Is Nothing Then DockManager.Children.Insert(0, Me)
        System.Windows.Controls.DockPanel.SetDock(Me, Side)
    End Sub
End Class

Public Class DocumentContent : Inherits DockableContent
End Class
