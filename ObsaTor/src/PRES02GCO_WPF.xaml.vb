' Edits the note and minutes of one compensation row held in Riga, which must be assigned before
' the window loads. Loaded pushes both values into the text boxes through AssociaControlli, and
' the menu bar's save and exit events call the OK and cancel handlers. OK runs the Save pass to
' copy the text boxes back into Riga and closes with DialogResult True; cancel closes with False
' without reading them.
Imports System.Windows.Input
Imports ClsB_Base.GlobalF35
Public Class CompensationDialog


    '************************************************
    '* Dim
    '************************************************
    '
    Public Riga As PresenzeGiornata_Compens
    '

    '************************************************
    '* Eventi
    '************************************************
    '
    'Carica Finestra
    '
    Private Sub MAGA01DB_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'Setta Dimensioni Finestra
        ClsB_Base.GlobalF35.SetWindow(Me, "", True, True)

        'Setta Control
        UC_MenuBarPopup.SetControl(False, True, False)

        'Rimappa Btn
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        '
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.Load)

        'Set Focus
        TxtNote.Focus()

    End Sub
    '
    'Annulla
    '
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub
    '
    'Memorizza
    '
    Private Sub btnOk_Click()

        'Legge i Dati
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.Save)

        'Wait
        ClsB_Base.Global.Wait(0.1F)

        'OK
        Me.DialogResult = True
    End Sub
    '
    'Associa Controlli
    '
    Public Sub AssociaControlli(ByVal Verso As ClsB_Base.Global.GlobalIOMode)
        '
        ClsB_Base.Global.BindControl(Verso, Riga.Note, TxtNote, 0, "", "")
        '
        ClsB_Base.Global.BindControl(Verso, Riga.Minuti, TxtMinuti, 0, "", "")
    End Sub
    ''' <summary>
    ''' Holding the left button anywhere on the window surface drags the window.
    ''' </summary>
    Private Sub PRES02GCO_WPF_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

End Class
