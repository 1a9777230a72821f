' Edits one rent record identified by a key code, either as a new entry or as an update of an
' existing one. On load the window builds a RentObj from the key, fills the controls from it, and
' wires the menu bar and price list events to the handlers below. Saving, printing and deleting
' all go back through AssociaControlliKey and AssociaControlli in output mode, which work on the
' shared ClsObj. Price rows are edited one at a time in a RentPriceDialog and merged back into
' ClsObj.Prezzis.
Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC
Imports GarroNor
Public Class RentManagementWindow
    ''' <summary>
    ''' Key passed by the caller. It is used to load ClsObj on input and to check for an existing
    ''' record on output.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' True when creating a new record. It keeps the key panel editable, lets the key be bound on
    ''' output and triggers the overwrite warning on save.
    ''' </summary>
    Private IsInsert As Boolean

    ''' <summary>
    ''' Record shared by every handler. It is created on input in AssociaControlli and replaced by a
    ''' fresh load in EliminaRecord, and it is Nothing until then, which
    ''' ListView_Prezzi_KeyManagement checks.
    ''' </summary>
    Private ClsObj As RentObj

    Public Sub New(iKeyCod As String, iIsInsert As Boolean)
        InitializeComponent()

        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    Private Sub RENT02_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Gestione " + Gea.GBL_RENTOBJ)

        VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(IsInsert, New RentObj)

        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ' Clicking a price row opens it for update, while the key handler receives every other row
        ' request from the list.
        AddHandler UC_ListWiew_Prezzi.Selection_Click_NRiga, AddressOf LV_Selection_Click_NPrezzi
        AddHandler UC_ListWiew_Prezzi.Row_KeyManagement, AddressOf ListView_Prezzi_KeyManagement

        Gea.SetComboBox_Categoria(ComboCategoria, "")

        'CARICO I CONTROLLI CON I DATI SIA NEL CASO DI INSERIMENTO SIA DI MODIFICA
        AssociaControlliKey([Global].GlobalIOMode.Input)
        AssociaControlli([Global].GlobalIOMode.Input)

        ' In edit mode the key panel is locked, and AssociaControlliKey likewise skips the key on
        ' output.
        If Not IsInsert Then
            PanelKey.IsEnabled = False
        End If

        ' Without write permission on this form the OK button is hidden.
        If Not ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Scrittura) Then
            btnOk.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Public Sub LV_Selection_Click_NPrezzi(NRiga As Integer)
        ' The flag stops a second click from reopening the dialog while a row is already being
        ' edited. Exceptions are caught inside the handler, so the flag is always set back.
        If Not ClsObj.ListView_Row_EventRowClickEnabled Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ListView_Prezzi_KeyManagement([Global].GlobalManagementFunction.Update, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub

    ''' <summary>
    ''' Funzione per la gestione della riga del ListView Prezzi 
    ''' </summary>
    Public Sub ListView_Prezzi_KeyManagement(Funct As [Global].GlobalManagementFunction, Riga As String)
        ' Any exception restores full opacity and is shown in a message box rather than
        ' propagated.
        Try
            If ClsObj IsNot Nothing Then
                If Funct = [Global].GlobalManagementFunction.Insert Then
                    ClsObj.Prezzi_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Prezzi_Current)
                End If

                Dim OldNoSave As Boolean = False
                Dim isModify As Boolean = False
                If Funct = [Global].GlobalManagementFunction.Update Then
                    isModify = True
                End If

                If Funct = [Global].GlobalManagementFunction.Insert Or Funct = [Global].GlobalManagementFunction.Update Then

                    ' A row number past the end of Prezzis is treated as a new row. For example,
                    ' with 3 rows, Riga "5" gives 5 > 3, so defaults are loaded and isModify is
                    ' cleared even for an Update.
                    If Conv(Riga, VariantType.Integer) > ClsObj.Prezzis.Count Then
                        ClsObj.Prezzi_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Prezzi_Current)
                        isModify = False
                    End If

                    If isModify Then ClsObj.Prezzi_Current = ClsObj.Prezzis(Conv(Riga, VariantType.Integer))

                    ' The window is dimmed while the modal dialog is open, and every path below,
                    ' including the exception handler, sets it back to 1.
                    Me.Opacity = 0.5

                    Dim xForm As New RentPriceDialog
                    xForm.Riga = ClsObj.Prezzi_Current
                    xForm.Owner = Me
                    If xForm.ShowDialog Then
                        ClsObj.Prezzi_Current = xForm.Riga
                    Else
                        ' Cancelling an update returns here and leaves the list untouched.
                        ' Cancelling an insert falls through, so the row is added and then removed
                        ' again below.
                        OldNoSave = True
                        If isModify Then
                            Me.Opacity = 1
                            Exit Sub
                        End If
                    End If

                    Me.Opacity = 1
                End If

                ' Funct and Riga go straight to the row manager, so requests other than Insert and
                ' Update skip the dialog and act directly on Prezzis.
                ClsObj.Prezzis = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Prezzis, ClsObj.Prezzi_Current) 'Aggiorno legame al DBClass
                If OldNoSave Then ClsObj.Prezzis = ClsObj.Load_WpfListView_RowManagement([Global].GlobalManagementFunction.Delete, Riga, ClsObj.Prezzis, ClsObj.Prezzi_Current) 'Aggiorno legame al DBClass

                'Rinfresco le liste
                ClsObj.RefreshListView_Prezzi(True)
            End If
        Catch ex As Exception
            Me.Opacity = 1
            Wpf_MessageBox(ex.Message, Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.MessageBoxImage.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes a window opened with ShowDialog, and False tells the caller
    ''' nothing was saved.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' The window closes only when FSave returns True. A refused confirmation or a failed save
    ''' leaves it open.
    ''' </summary>
    Private Sub btnOk_Click()
        If Not FSave() Then Exit Sub

        Me.DialogResult = True
    End Sub

    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean

        'Blocco  la form
        Dim Old_Enable As Boolean = Me.IsEnabled
        ' The window stays disabled while the key and fields are written back, then returns to its
        ' previous state.
        Me.IsEnabled = False
        AssociaControlliKey([Global].GlobalIOMode.Output)
        FSave = AssociaControlli([Global].GlobalIOMode.Output, ChiediConferma)
        'Ripristino la form
        Me.IsEnabled = Old_Enable
    End Function

    Public Sub AssociaControlliKey(Direction As [Global].GlobalIOMode)
        ' The key is bound on input in every mode, but on output only when inserting.
        If (Direction = [Global].GlobalIOMode.Input Or IsInsert) Then
            BindControl(Direction, KeyCod, TxtCod)
        End If
    End Sub

    Public Function AssociaControlli(Direction As [Global].GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean
        If Direction = [Global].GlobalIOMode.Input Then
            ' Input rebuilds ClsObj from KeyCod and attaches both list views to it.
            ClsObj = New RentObj(KeyCod, True, , , , UC_ListWiew_Prezzi, UC_ListWiew_Optionals)
        End If

        If Direction = [Global].GlobalIOMode.Output Then
            'Controllo di duplicazione
            Dim xCls As New RentObj(KeyCod)

            'Chiedo conferma
            If ChiediConferma Then
                ' When inserting a key that already exists, the question is replaced by an
                ' overwrite warning. No is the default button, and any answer other than Yes
                ' aborts the save.
                Dim Msg As String = Traduci("Si vuole salvare la registrazione ?", [Global].GlobalLanguage.Auto, True, True, False)
                If IsInsert Then
                    If xCls.Exist Then
                        Msg = ""
                        Msg = Msg + Traduci("Attenzione !!", [Global].GlobalLanguage.Auto, True, True, False) + " " + Traduci("Esiste già una registrazione con lo stesso codice o chiave", [Global].GlobalLanguage.Auto, True, True, False) + " : " + Conv(KeyCod, VariantType.String) + vbCrLf
                        Msg += Traduci("Si vuole sovrascrivere ?", [Global].GlobalLanguage.Auto, True, True, False)
                    End If
                End If
                If Wpf_MessageBox(Msg, Title, System.Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
                    Return False
                End If
            End If
        End If

        ' Each call receives Direction, so this one list serves both loading and saving.
        BindControl(Direction, ClsObj.Codice, TxtCod, 18)
        BindControl(Direction, ClsObj.Descrizione, TxtDescri, 50)
        BindControl(Direction, ClsObj.Categoria, ComboCategoria, 18)
        BindControl(Direction, ClsObj.Costo, TxtCosto, 0)
        BindControl(Direction, ClsObj.Posti, TxtPosti, 0)
        BindControl(Direction, ClsObj.Note, TextNote, 1500)

        If Direction = [Global].GlobalIOMode.Output Then
            ' A positive error count from Salva makes the save fail before the menu bar is
            ' relinked.
            Dim Xnerr As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String), True)
            If Xnerr > 0 Then Return False
        End If
        UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function

    ''' <summary>
    ''' When the save fails, the function reaches its end without a Return and so yields False.
    ''' </summary>
    Public Function FPrint() As Boolean
        ' Printing saves first, asking only in insert mode, and prints only if the save succeeds.
        If FSave(IsInsert) Then
            ClsObj.Print()
            Return True
        End If
    End Function

    Public Sub EliminaRecord()

        ' After the key is bound out, a fresh RentObj is loaded from it, so deletion works on the
        ' stored record rather than on the edited fields.
        AssociaControlliKey([Global].GlobalIOMode.Output)
        ClsObj = New RentObj(KeyCod)

        ' A positive error count shows ClsObj's errors and keeps the window open. Success closes
        ' it with True.
        Dim Xnerr As Integer = ClsObj.Elimina(KeyCod)
        If Xnerr > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If

        Me.DialogResult = True
    End Sub
End Class
