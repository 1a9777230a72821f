Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports GarroNor.ALRINO
Imports ClsB_BaseUC
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports System.Windows.Input.Mouse
Imports IxleTro
Imports System.Windows

''' <summary>
''' Riga must be assigned before the window loads, because Loaded fills the controls from it and OK
''' writes the edits back into the same object for the caller to read.
''' </summary>
Public Class BomItemEditWindow
    ' Dati prcincipali
    Public Riga As Maga_DistintaBase
    Public Sub New()
        InitializeComponent()
    End Sub
#Region "Form Ev"

    Private Sub MAGA01DB_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MAGA01DB_WPF.Loaded
        SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)
        ' The popup menu bar's save and exit events are routed to the same handlers as OK and
        ' Cancel, so both paths end the dialog the same way.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        SetLinkTables(LinkTableCodFiglio, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", "", True, True, False)
        LinkTableCodFiglio.TxtDesc.Background = Media.Brushes.White
        ' Matches the 50-character limit bound to Descri in AssociaControlli.
        LinkTableCodFiglio.TxtDesc.MaxLength = 50

        ' The controls are filled only after the link table is configured, so the text boxes
        ' already exist and carry their limits when Riga's values arrive.
        AssociaControlli(GlobalIOMode.Mem_to_Form)
        LinkTableCodFiglio.Focus()

    End Sub

    Private Sub btnCancel_Click()
        ' Setting DialogResult on a window opened with ShowDialog closes it, so Riga keeps
        ' whatever it held before, unless OK already copied the edits into it.
        DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' Edits are copied into Riga first, so the existence check uses the code just typed.
        AssociaControlli(GlobalIOMode.Form_to_Mem)
        Wait(0.1F)
        ' The article is looked up by the edited child code, and its Exist flag decides whether to
        ' offer creating it.
        Dim articolo As New Maga(Riga.CodFiglio, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        ' If the user answers No, the dialog still returns True with a code that has no article.
        If articolo.Exist = False Then
            Dim msg As String = Traduci("Si vuole inserire su database il nuovo articolo", GlobalLanguage.Corrente, True, True, False) + " " + Riga.CodFiglio
            If Wpf_MessageBox(msg, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then
                ' The new article gets only the row's description.
                articolo.Descri = Riga.Descri
                articolo.Salva(True, Nothing, Nothing, "", False, True)
            End If
        End If
        DialogResult = True
    End Sub

    ''' <summary>
    ''' The same field-to-control pairs serve both directions, so adding a field here makes it load
    ''' and save together.
    ''' </summary>
    Public Sub AssociaControlli(ByVal Verso As GlobalIOMode)
        BindControl(Verso, Riga.CodFiglio, LinkTableCodFiglio.TxtCod, 18, "", "")
        BindControl(Verso, Riga.Descri, LinkTableCodFiglio.TxtDesc, 50, "", "")
        BindControl(Verso, Riga.Note, TxtNote, 0, "", "")
        BindControl(Verso, Riga.Qta, TxtQta, 0, "", "")
        BindControl(Verso, Riga.PosDis, TxtPosDis, 200, "", "")
    End Sub

    Private Sub MAGA01DB_WPF_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' DragMove is called only from a left-button-down handler, which it requires, and lets the
        ' user drag the window by any free area.
        Me.DragMove()
    End Sub

#End Region

End Class
