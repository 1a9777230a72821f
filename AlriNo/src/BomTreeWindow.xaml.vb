' Shows a tree built from the item code in Codice and lets the user open an editor for any node.
' The Loaded handler sets up the menu bar, wires the tree's mouse and key handlers, and fills
' TreeViewDB through a Maga object built from Codice. Left-button release or Return on a selected
' node opens ArticleEditWindow modally for the code stored in that node's Tag. The menu bar's save
' and exit events end the dialog with a True or False result.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports GarroNor.ALRINO
Imports ClsB_BaseUC
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports System.Windows.Input.Mouse
Imports System.Windows.Threading
Imports System.Windows

Public Class BomTreeWindow

    ''' <summary>
    ''' Read only in the Loaded handler, so it must be set before the window is shown; changing it
    ''' later does not rebuild the tree.
    ''' </summary>
    Public Codice As String

#Region "Form Ev"

    Private Sub MAGA01DB_ALB_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MAGA01DB_ALB_WPF.Loaded
        '****************************************************************************
        'Setto la finestra (titolo, icona, e se abilito su barra Windows, 
        'proprietà in questo caso minimizza disabilitata, bottoni e stile)
        '****************************************************************************
        SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        AddHandler TreeViewDB.MouseEnter, New Input.MouseEventHandler(AddressOf MouseEnter_TreeViewItem)
        AddHandler TreeViewDB.MouseLeave, New Input.MouseEventHandler(AddressOf MouseLeave_TreeViewItem)

        AddHandler TreeViewDB.KeyDown, AddressOf PreClickTreeDB
        AddHandler TreeViewDB.MouseLeftButtonUp, AddressOf ClickTreeDB

        ' Only the button is hidden; the FExit handler stays wired.
        UC_MenuBarPopup.BtnCancel.Visibility = Visibility.Hidden

        Me.Cursor = Input.Cursors.Wait
        ' DoEvents lets the wait cursor and the visible tree render before the load runs
        ' synchronously on the UI thread.
        TreeViewDB.Visibility = Visibility.Visible : ClsB_Base.Form.DoEvents()
        Dim articolo As New Maga(Codice, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        articolo.CaricaTreeViewWpf_DistintaBase(TreeViewDB, Nothing)
        Me.Cursor = Nothing

    End Sub

    Private Sub btnCancel_Click()
        ' Setting DialogResult closes a window opened with ShowDialog and hands this value back to
        ' the caller.
        DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        DialogResult = True
    End Sub

    Private Sub PreClickTreeDB(ByVal sender As Object, ByVal e As Input.KeyEventArgs)
        ' Return goes through the same path as a mouse click, so both open the same editor.
        If e.Key = Input.Key.Return Then ClickTreeDB(sender, e)
    End Sub

    Private Sub ClickTreeDB(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            ' With no node selected, trv is Nothing and the click ends silently.
            Dim trv As TreeViewItem = TreeViewDB.SelectedItem
            If trv Is Nothing Then Exit Sub
            ' Conv falls back to "", so a node whose Tag gives no code opens nothing.
            Dim cod_id As String = Conv(trv.Tag, VariantType.String, "")
            If cod_id <> "" Then
                Dim callForm As New ArticleEditWindow(cod_id, False)
                callForm.Owner = Me
                ' The editor blocks this window until it closes, and the tree is not reloaded
                ' afterwards.
                callForm.ShowDialog()
            End If
        Catch ex As Exception
            ' Any error from opening the editor is shown with this window's title instead of
            ' propagating.
            MessageBox.Show(Me, ex.Message, Me.Title, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub MouseEnter_TreeViewItem(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Wpf_MouseEnter_TreeViewItem(sender, Nothing)
    End Sub
    Private Sub MouseLeave_TreeViewItem(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Wpf_MouseLeave_TreeViewItem(sender)
    End Sub

#End Region

End Class
