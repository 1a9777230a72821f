' Edits the size ("T") and colour ("C") lists: two combo boxes pick an existing code or a new one,
' and the chosen list's row descriptions appear one per line in a text box for editing. Picking in
' either combo stores the type and code in PK_TC and PK_Cod, clears the other combo and shows the
' edit panel, while GoSelezionaTC empties both fields and hides the panel again. Save and delete
' come from the menu bar; each asks for confirmation, writes through a TaglieColori object,
' empties the shared combo caches, then reloads the combos and returns to the selection state.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports System.ComponentModel
Imports System.Windows
Imports LormeTo
Imports GarroNor

Partial Public Class TaglieColoriWindow
    Public TableManagerFunctions As New Collection

    Dim ListFields As FieldDataGrid() = Nothing

    ''' <summary>
    ''' "T" or "C" for the list being edited, or "" when nothing is selected, in which case Conferma
    ''' refuses to save or delete.
    ''' </summary>
    Private PK_TC As String = ""
    Private PK_Cod As String = ""

    Public Sub New()
        InitializeComponent()
        ListFields = New FieldDataGrid(0) {}
    End Sub
    Private Sub TABE02TC_WPF_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
    End Sub
    Private Sub TABE02TC_WPF_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Taglie e Colori", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(False, New TaglieColori("T", "", True, Nothing, Nothing, False, Nothing), False, Nothing, False, True, False, False)

        ' The menu bar's save, exit and delete events drive this window, so these handlers are the
        ' only paths to writing or deleting a list.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord

        CaricaListe()
        GoSelezionaTC()
        If Not Form.IsFormPermit(Name, "", FormPermit_Verify.Visualizza) Then
            btnCancel.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub
    Public Sub CaricaListe()
        Gea.SetComboBox_TaglieColori(ComboBoxTC_Taglie, "T")
        ' Overwrites the first entry with the "* NUOVO *" marker, which the SelectionChanged
        ' handlers treat as a request to type a new code.
        ComboBoxTC_Taglie.Items(0) = "* NUOVO *"
        Gea.SetComboBox_TaglieColori(ComboBoxTC_Colori, "C")
        ComboBoxTC_Colori.Items(0) = "* NUOVO *"
    End Sub
    Private Sub ComboBoxTC_Taglie_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTC_Taglie.SelectionChanged
        ' Clearing the selection in code, as GoGestisciTC and GoSelezionaTC do, raises this event
        ' with no item, so returning here prevents a loop.
        If ComboBoxTC_Taglie.SelectedItem Is Nothing Then
            Exit Sub
        End If
        Dim pk As String = ""
        ' The first attempt reads a late-bound Text member of the selected value, and the second
        ' overwrites it with the value itself when that converts to a string; errors in either are
        ' swallowed, leaving pk as the last value that succeeded, or "".
        Try
            pk = ComboBoxTC_Taglie.SelectedValue.text
        Catch ex As Exception
        End Try
        Try
            pk = ComboBoxTC_Taglie.SelectedValue
        Catch ex As Exception
        End Try
        If pk = "* NUOVO *" Then
            ' An empty answer cancels the new code and resets the window to the selection state.
            pk = Wpf_InputBox("Inserire il Codice", "", "", False)
            If pk = "" Then
                GoSelezionaTC()
                Exit Sub
            End If
        End If
        PK_TC = "T"
        PK_Cod = pk
        GoGestisciTC()
    End Sub
    Private Sub ComboBoxTC_Colori_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTC_Colori.SelectionChanged
        If ComboBoxTC_Colori.SelectedItem Is Nothing Then
            Exit Sub
        End If
        Dim pk As String = ""
        Try
            pk = ComboBoxTC_Colori.SelectedValue.text
        Catch ex As Exception
        End Try
        Try
            pk = ComboBoxTC_Colori.SelectedValue
        Catch ex As Exception
        End Try
        If pk = "* NUOVO *" Then
            pk = Wpf_InputBox("Inserire il Codice", "", "", False)
            If pk = "" Then
                GoSelezionaTC()
                Exit Sub
            End If
        End If
        PK_TC = "C"
        PK_Cod = pk
        GoGestisciTC()
    End Sub
    Public Sub GoGestisciTC()
        If PK_TC = "T" Then
            ' Only one list is edited at a time, so the other combo is cleared; its handler then
            ' exits on the empty selection.
            ComboBoxTC_Colori.SelectedItem = Nothing
        Else
            ComboBoxTC_Taglie.SelectedItem = Nothing
        End If


        ' Lettura T/C - Riferimento altri campi
        Dim T_C As New TaglieColori(PK_TC, PK_Cod, True, Nothing, Nothing, False, Nothing)

        TextEleTC.Text = ""
        Dim riga As TaglieColori_Riga = Nothing
        For Each riga In T_C.TaglieColori_Righe
            ' Each row is followed by a newline, so rows "S" and "M" produce "S", newline, "M",
            ' newline, with a trailing line break.
            TextEleTC.Text = TextEleTC.Text + riga.Descri + vbNewLine
        Next


        PanelKey.IsEnabled = True
        PanelDesc.Visibility = Windows.Visibility.Visible
    End Sub
    Public Sub GoSelezionaTC()
        PK_TC = ""
        PK_Cod = ""
        ComboBoxTC_Taglie.SelectedItem = Nothing
        ComboBoxTC_Colori.SelectedItem = Nothing


        PanelKey.IsEnabled = True
        PanelDesc.Visibility = Windows.Visibility.Collapsed
    End Sub
    Private Sub btnCancel_Click()

        ' When the menu bar disables closing, the window is detached and hidden rather than ending
        ' the dialog.
        If UC_MenuBar.DisableClose Then
            Me.Owner = Nothing
            Me.Hide()
        Else
            Me.DialogResult = False
        End If
    End Sub
    Public Function Conferma() As Boolean
        If PK_TC = "" Then
            Messaggio("Selezionare il codice Taglia/Colore da gestire", "", True, False, False)
            Return False
        End If
        Dim mex As String = ""
        mex += Traduci("Attenzione !!", [Global].GlobalLanguage.Corrente, True, True, False) + vbNewLine
        mex += vbNewLine
        mex += Traduci("Modificare o eliminare la lista delle Taglie/Colori ha effetto su tutti gli articoli a cui essa è associata.", [Global].GlobalLanguage.Corrente, True, True, False) + vbNewLine
        mex += Traduci("Cambiando l'ordine o eliminando le voci, le quantità associate agli articoli potrebbero non essere più corrette.", [Global].GlobalLanguage.Corrente, True, True, False) + vbNewLine
        mex += Traduci("Dopo avere confermato l'operazione è necessario riavviare l'ERP perchè le modifiche siano acquisite.", [Global].GlobalLanguage.Corrente, True, True, False) + vbNewLine
        mex += vbNewLine
        mex += Traduci("Si vuole procedere ?", [Global].GlobalLanguage.Corrente, True, True, False)

        ' The default button is No, so pressing Enter does not confirm the change.
        If Wpf_MessageBox(mex, "Aggiornamento", Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No, False, False) = Windows.Forms.DialogResult.Yes Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub btnOk_Click()


        If Conferma() = False Then
            Exit Sub
        End If


        ' The record is loaded first and its rows then cleared, so the text box fully replaces the
        ' list and its line order becomes the row order.
        Dim T_C As New TaglieColori(PK_TC, PK_Cod, True, Nothing, Nothing, False, Nothing)

        ' Prima eliminiamo le righe esistenti
        T_C.TaglieColori_Righe.Clear()

        Dim campomemo As String = TextEleTC.Text

        Dim NRighe As Integer = NRigheCampoMemo(campomemo)

        ' Memo lines are read with 1-based indexes, from 1 to the count NRigheCampoMemo returns.
        For i As Integer = 1 To NRighe
            Dim rigaMemo As String = Conv(RigaCampoMemo(campomemo, i), VariantType.String, "")
            Dim riga As New TaglieColori_Riga
            riga.Descri = rigaMemo
            T_C.TaglieColori_Righe.Add(riga)
        Next

        T_C.Salva(True, Nothing, Nothing, "", True)

        ' Both caches are emptied so that CaricaListe rebuilds the combos from the saved data
        ' instead of stale lists.
        Form.GBL_COMBOSAVED.Clear()
        Gea.GetTagliaColori_List.Clear()

        CaricaListe()
        GoSelezionaTC()

    End Sub
    Public Sub EliminaRecord()

        If Conferma() = False Then
            Exit Sub
        End If


        Dim T_C As New TaglieColori(PK_TC, PK_Cod, True, Nothing, Nothing, False, Nothing)
        ' Deletes by the current code; PK_TC only selects which kind of list is loaded beforehand.
        T_C.Elimina(PK_Cod, Nothing, True, Nothing)

        Form.GBL_COMBOSAVED.Clear()
        Gea.GetTagliaColori_List.Clear()


        CaricaListe()
        GoSelezionaTC()

    End Sub
End Class
