' Shows and edits the size/colour bill of materials for one item code in a WPF window. The
' constructor or SetUpdate stores the key and the insert flag. On Loaded, the menu bar's save,
' exit, delete and print events are wired to this window, and CaricaControlli binds the key text
' box and builds the Distinta_TC object that fills the list view. Row clicks and row key actions
' open a SizeColorRangeWindow for the current row and pass its result back to Distinta_TC, which
' rebuilds and redraws the rows. Saving runs the same binding in Output direction, may ask for
' confirmation, and calls Salva. Deleting rebuilds the object from the key and calls Elimina.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor

Public Class DistintaBaseWindow


    ''' <summary>
    ''' Record key for the whole window; SetUpdate treats a key that converts to an empty string as
    ''' a new record.
    ''' </summary>
    Private KeyCod As String

    Private IsInsert As Boolean

    ''' <summary>
    ''' Live data object behind the list view; it is replaced on every Input binding and by
    ''' EliminaRecord.
    ''' </summary>
    Private ClsObj As LormeTo.Distinta_TC

    Public Sub New(iKeyCod As String, iIsInsert As Boolean)

        ' Chiamata richiesta dal designer.
        InitializeComponent()

        ' Inserire le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        KeyCod = iKeyCod
        IsInsert = iIsInsert

    End Sub

    ''' <summary>
    ''' Lets the window be reused for another key without a new instance. IsInsert and the editable
    ''' key panel are turned on only when the key is empty, and then the controls are reloaded.
    ''' </summary>
    Sub SetUpdate(ByVal iKeyCod As String)

        KeyCod = iKeyCod
        IsInsert = False

        PanelKey.IsEnabled = False
        If ClsB_Base.Global.Conv(iKeyCod, VariantType.String) = "" Then
            IsInsert = True
            PanelKey.IsEnabled = True
        End If

        ' With closing disabled, EliminaRecord hides the window instead of setting DialogResult.
        UC_MenuBar.DisableClose = True
        WindowStyle = Windows.WindowStyle.None

        CaricaControlli()

    End Sub

    Sub CaricaControlli()
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Input)
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.Input)
    End Sub

    Private Sub MAGA08_WPF_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

        ' The window stays nearly transparent while it is set up; opacity is restored at the end
        ' of this handler.
        Opacity = 0.05

        GlobalF35.SetWindow(Me, "Generatore di Distinta Base", True)

        GeaForm.VerificaCodiceIdentificazione()

        ' The menu bar starts with a blank Distinta_TC; AssociaControlli later links the loaded
        ' one through SetClsLink.
        Me.UC_MenuBar.SetControl(IsInsert, New LormeTo.Distinta_TC("", "", 1, 1))
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, Function() FPrint()

        AddHandler Me.UC_ListWiewDistintaBase.Selection_Click_NRiga, AddressOf LV_Selection_Click_NDistinta
        AddHandler Me.UC_ListWiewDistintaBase.Row_KeyManagement, AddressOf ListView_Distinta_KeyManagement

        CaricaControlli()

        ' An existing record's key cannot be changed.
        If Not IsInsert Then
            PanelKey.IsEnabled = False
        End If

        ' Without permission for this form's name, the OK button is hidden, but the menu bar's
        ' save event is still wired.
        If Not ClsB_Base.Form.IsFormPermit(Me.Name) Then btnOk.Visibility = Windows.Visibility.Hidden

        Opacity = 1

    End Sub

    Public Sub LV_Selection_Click_NDistinta(NRiga As Integer)

        ' Re-entry guard: clicks that arrive while a row is being edited are ignored until the
        ' edit returns.
        If Not ClsObj.ListView_Row_EventRowClickEnabled Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False

        ListView_Distinta_KeyManagement(ClsB_Base.Global.GlobalManagementFunction.EditRow, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True

    End Sub

    Public Sub ListView_Distinta_KeyManagement(Funct As ClsB_Base.Global.GlobalManagementFunction, Riga As String)

        Try

            ' ClsObj is only created by AssociaControlli in Input mode, so row events before
            ' loading are ignored.
            If ClsObj Is Nothing Then Exit Sub

            ' A new row starts from the current row with defaults applied.
            Select Case Funct
                Case ClsB_Base.Global.GlobalManagementFunction.InsertRow
                    ClsObj.DistBase_Gen_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.DistBase_Gen_Current)

            End Select

            Dim Recur As Boolean = False

            Dim VerificaQta_ = False

            ' Recur marks the edit of an existing row, so a cancelled dialog leaves the list
            ' unchanged.
            If Funct = ClsB_Base.Global.GlobalManagementFunction.EditRow Then Recur = True

            Select Case Funct
                Case ClsB_Base.Global.GlobalManagementFunction.EditRow, ClsB_Base.Global.GlobalManagementFunction.InsertRow

                    ' A row number past the end is handled as a new default row. For example, with
                    ' 3 rows, Riga "4" clears Recur. If that dialog is cancelled, the row goes to
                    ' Load_WpfListView_RowManagement with Funct and is then passed again with
                    ' DeleteRow.
                    If ClsB_Base.Global.Conv(Riga, VariantType.Integer) > ClsObj.DistBase_Gens.Count Then
                        ClsObj.DistBase_Gen_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.DistBase_Gen_Current)
                        Recur = False
                    ElseIf Funct = ClsB_Base.Global.GlobalManagementFunction.EditRow Then
                        ClsObj.DistBase_Gen_Current = ClsObj.DistBase_Gens(ClsB_Base.Global.Conv(Riga, VariantType.Integer))
                    End If

                    Opacity = 0.5

                    ' The item read with key and "*" is handed to the dialog as the parent item.
                    Dim Articoli As New LormeTo.MagaRead(KeyCod, "*")

                    Dim Applic As New SizeColorRangeWindow
                    Applic.Riga = ClsObj.DistBase_Gen_Current
                    Applic.ClsMagaPadre = Articoli
                    Applic.Owner = Me

                    ' ShowDialog returns a nullable result, so closing without a result counts as
                    ' a cancel.
                    If Applic.ShowDialog().GetValueOrDefault() Then
                        ClsObj.DistBase_Gen_Current = Applic.Riga
                    Else
                        VerificaQta_ = True
                        If Recur Then
                            Opacity = 1
                            Exit Sub
                        End If
                    End If

                    Opacity = 1


            End Select

            ' The row list is rebuilt from the function, the row number and the current row, then
            ' redrawn below.
            ClsObj.DistBase_Gens = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.DistBase_Gens, ClsObj.DistBase_Gen_Current)

            If VerificaQta_ Then
                ClsObj.DistBase_Gens = ClsObj.Load_WpfListView_RowManagement(ClsB_Base.Global.GlobalManagementFunction.DeleteRow, Riga, ClsObj.DistBase_Gens, ClsObj.DistBase_Gen_Current)
            End If

            ClsObj.RefreshListView_Distinta(True)

            Exit Sub

        Catch ex As Exception

            ' On error the list is not refreshed; only opacity is restored and the message is
            ' shown.
            Opacity = 1
            ClsB_Base.Global.Messaggio(ex.Message)
            Exit Sub

        End Try

    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' DialogResult, which closes the modal window, is set only after a successful save.
        If Not FSave() Then Exit Sub
        DialogResult = True
        Exit Sub
    End Sub

    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean

        ' The window is disabled during the save, and its earlier state is put back instead of
        ' forcing it on.
        Dim PrevStat As Boolean = IsEnabled

        IsEnabled = False

        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Output)

        FSave = AssociaControlli(ClsB_Base.Global.GlobalIOMode.Output, ChiediConferma)

        IsEnabled = PrevStat

    End Function

    Sub AssociaControlliKey(ByVal Direction As ClsB_Base.Global.GlobalIOMode)

        ' The key is bound on every load, but on save only in insert mode, so an existing record's
        ' key is never written from the text box.
        If Direction = ClsB_Base.Global.GlobalIOMode.Input Or IsInsert Then

            ClsB_Base.Global.BindControl(Direction, KeyCod, TxtCod)

        End If

    End Sub

    Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean

        Dim DBDistBase As LormeTo.Distinta_TC

        If Direction = ClsB_Base.Global.GlobalIOMode.Input Then

            ' Every Input binding creates a new object tied to the list view, discarding unsaved
            ' row edits.
            ClsObj = New LormeTo.Distinta_TC(KeyCod, "", 1, 1, False, True, ListViewWpf_Maga_Distinta:=UC_ListWiewDistintaBase)

        End If

        If Direction = ClsB_Base.Global.GlobalIOMode.Output Then

            If ChiediConferma Then

                Dim Testo As String

                Testo = ClsB_Base.Global.Traduci("Stanno per essere create le distinte base per ogni articolo Taglia/Colore") & vbCrLf
                Testo &= ClsB_Base.Global.Traduci("Questa operazione potrebbe richiedere diversi secondi") & vbCrLf & ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?")

                ' In insert mode an existing key stops the save before any prompt; Exit Function
                ' then returns False.
                If IsInsert Then

                    DBDistBase = New LormeTo.Distinta_TC(KeyCod, "", 1, 1)

                    If DBDistBase.Exist Then
                        Testo = ""
                        Testo &= ClsB_Base.Global.Traduci("Attenzione !!") & " " & ClsB_Base.Global.Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & ClsB_Base.Global.Conv(KeyCod, VariantType.String) & vbCrLf
                        Testo &= ClsB_Base.Global.Traduci("Inserimento impossibile !")
                        ClsB_Base.Global.Messaggio(Testo)
                        Exit Function
                    End If

                End If

                ' The default button is the second one (No); any answer other than Yes returns
                ' False without saving.
                If GlobalF35.Wpf_MessageBox(Testo, Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then
                    Exit Function
                End If

            End If

        End If

        Me.Cursor = Windows.Input.Cursors.Wait

        Dim Errore As Integer
        ' Errore stays 0 in Input mode, so a load always returns True.
        If Direction = ClsB_Base.Global.GlobalIOMode.Output Then Errore = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, CodInput:=ClsB_Base.Global.Conv(TxtCod.Text, VariantType.String), SaveDetailsGen:=True)
        ' A positive error count from Salva means failure; the cursor is reset on both paths.
        If Errore > 0 Then
            Me.Cursor = Nothing
            Return False
        End If

        Me.Cursor = Nothing

        ' The menu bar is relinked to the current object after each successful load or save.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True

    End Function

    Function FPrint() As Boolean

        ' Printing first saves, with a prompt only in insert mode; if the save fails, nothing is
        ' printed and False is returned.
        If FSave(IsInsert) Then

            ClsObj.Print("Base")

            Return True

        End If

    End Function

    Sub EliminaRecord()

        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Output)

        ' Deletion uses a new object built from the key, which replaces ClsObj; failures are shown
        ' through WPF_VisuaErrore.
        ClsObj = New LormeTo.Distinta_TC(KeyCod, "", 1, 1)

        Dim Errore As Integer
        Errore = ClsObj.Elimina(KeyCod)
        If Errore > 0 Then
            ClsObj.WPF_VisuaErrore()

        Else
            ' Windows opened through SetUpdate are hidden and detached from their owner; other
            ' windows close through DialogResult.
            If UC_MenuBar.DisableClose Then
                Me.Owner = Nothing
                Me.Hide()
            Else

                DialogResult = True
            End If
        End If

    End Sub

End Class
