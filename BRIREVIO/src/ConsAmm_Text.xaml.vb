' Dockable panel that shows a string either as read-only text or in an editable box, hiding both
' panels first so only the chosen one is visible.
Imports System.Windows
Imports System.Windows.Controls 
Imports System.Windows.Data.CollectionViewSource
Imports DockingLibrary
Imports ClsB_BaseUC.clsbaseuc
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Xml.Serialization
Imports System.Windows.Threading

<System.CLSCompliant(False)>
Public Class ConsAmm_Text
    Inherits DockableContent
  
    'Nasconde tutto
    Private Sub NascondiTutto()
        ' Hidden, not Collapsed, so both panels keep their layout space while unseen.
        Me.PanelTextBlock.Visibility = Windows.Visibility.Hidden
        Me.PanelTextBox.Visibility = Windows.Visibility.Hidden
    End Sub

    'Visualizza Text Block
    Public Sub ViewTextBlock(Testo As String)
        ' Hiding first ensures the text box panel is off even if it was showing.
        Me.NascondiTutto()
        Me.TxtBlock.Text = Testo
        Me.PanelTextBlock.Visibility = Windows.Visibility.Visible
    End Sub

    'Visualizza Text Box
    Public Sub ViewTextBox(Testo As String)
        Me.NascondiTutto()
        ' Replaces any text the user had typed.
        Me.TxtBox.Text = Testo
        Me.PanelTextBox.Visibility = Windows.Visibility.Visible
    End Sub



End Class
