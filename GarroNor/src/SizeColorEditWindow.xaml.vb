' A WPF dialog edits one size or color entry (type code "T" or "C") identified by a key, together
' with its list of description rows. On load it fills the key textbox, builds the working
' TaglieColori object tied to the list view, and wires the menu bar's save, exit, delete and print
' events and the list view's row events. Row clicks and new-row requests open a DescriptionWindow
' on the current row and feed the result back into the object's row list. A successful save or
' delete closes the dialog with DialogResult True, and exit closes it with False.
Imports GarroNor.GeaForm
Imports LormeTo.TaglieColori
Imports LormeTo
Imports ClsB_Base.Global
Imports ClsB_Base
Imports ClsB_Base.GlobalF35

Partial Public Class SizeColorEditWindow
    Dim KeyCod As String
    Dim IsInsert As Boolean 'Inserimento o modifica
    Public TypeCode As String = ""
    Public TC_Desc As String = ""


    Private ClsObj As TaglieColori

    Public Sub New(ByVal iTC As String, ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        TypeCode = iTC
        ' Any code other than "C" or "T" leaves TC_Desc empty, so the window title then carries
        ' only its fixed prefix.
        Select Case TypeCode
            Case "C"
                TC_Desc = "Colori"
            Case "T"
                TC_Desc = "Taglie"
        End Select


        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    Private Sub TABE08_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        GlobalF35.SetWindow(Me, "Gestione Descrizione " & TC_Desc, True)

        VerificaCodiceIdentificazione()
        UC_MenuBar.SetControl(IsInsert, New TaglieColori("T"), , , , True, True, False)

        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement


        ' The key is bound before AssociaControlli runs, because that call creates ClsObj from
        ' KeyCod; until ClsObj exists the row handlers exit at once.
        AssociaControlliKey(GlobalIOMode.ToControl)
        AssociaControlli(GlobalIOMode.ToControl)


        ' In edit mode the key panel is disabled so the record key cannot be changed.
        If Not IsInsert Then PanelKey.IsEnabled = False
        If Not Form.IsFormPermit(Me.Name) Then btnOk.Visibility = Windows.Visibility.Hidden

    End Sub

    Public Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)
        ' The flag is cleared while the description dialog is open so a second click cannot start
        ' a nested edit; the handler below catches its own exceptions, so the flag is always
        ' restored.
        If Not ClsObj.ListView_Row_EventRowClickEnabled Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ListView_Row_KeyManagement(GlobalManagementFunction.ToClick, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub

    Public Sub ListView_Row_KeyManagement(ByVal Funct As ClsB_Base.Global.GlobalManagementFunction, ByVal Riga As String)
        Try

            If IsNothing(ClsObj) Then Exit Sub

            If Funct = ClsB_Base.Global.GlobalManagementFunction.ToNew Then
                ClsObj.TaglieColori_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.TaglieColori_Riga_Current)
            End If

            Dim InsertPar As Boolean = False
            Dim IsRecordToModify As Boolean = False
            ' InsertPar marks a click on an existing row; with 3 rows, a click on row "4" resets
            ' the current row to defaults and clears InsertPar, so it behaves like a new row.
            If Funct = ClsB_Base.Global.GlobalManagementFunction.ToClick Then InsertPar = True
            Select Case Funct
                Case ClsB_Base.Global.GlobalManagementFunction.ToClick, ClsB_Base.Global.GlobalManagementFunction.ToNew
                    If ClsB_Base.Global.Conv(Riga, VariantType.Integer) > ClsObj.TaglieColori_Righe.Count Then
                        ClsObj.TaglieColori_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.TaglieColori_Riga_Current)
                        InsertPar = False
                    End If

                    If Funct <> ClsB_Base.Global.GlobalManagementFunction.ToNew AndAlso ClsB_Base.Global.Conv(Riga, VariantType.Integer) <= ClsObj.TaglieColori_Righe.Count Then ClsObj.TaglieColori_Riga_Current = ClsObj.TaglieColori_Righe.Item(ClsB_Base.Global.Conv(Riga, VariantType.Integer))


                    Me.Opacity = 0.5
                    Dim frm As New DescriptionWindow()
                    frm.Riga = ClsObj.TaglieColori_Riga_Current
                    frm.Owner = Me
                    Dim DialogResult As Boolean? = frm.ShowDialog()
                    ' Cancelling on an existing row exits without touching the list, while
                    ' cancelling a new or out-of-range row still runs the row update plus a
                    ' ToModify pass on the unchanged current row.
                    If DialogResult Then
                        ClsObj.TaglieColori_Riga_Current = frm.Riga
                    Else
                        Me.Opacity = 1
                        IsRecordToModify = True
                        If InsertPar Then Exit Sub
                    End If
                    Me.Opacity = 1
            End Select

            ' Functions other than ToClick and ToNew skip the dialog and come straight here with
            ' the current row as it stands.
            ClsObj.TaglieColori_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.TaglieColori_Righe, ClsObj.TaglieColori_Riga_Current)
            If IsRecordToModify Then
                ClsObj.TaglieColori_Righe = ClsObj.Load_WpfListView_RowManagement(ClsB_Base.Global.GlobalManagementFunction.ToModify, Riga, ClsObj.TaglieColori_Righe, ClsObj.TaglieColori_Riga_Current)
            End If
            ClsObj.RefreshListView_Righe(True, False)
        Catch ex As Exception
            ' The dialog path dims the window, so an error must restore full opacity before the
            ' message is shown.
            Me.Opacity = 1
            Messaggio(ex.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If Not FSave() Then Exit Sub
        Me.DialogResult = True
    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' An empty key stops the save and returns the default False, so btnOk_Click leaves the
        ' dialog open.
        If Conv(TxtCod.Text, VariantType.String) = "" Then Wpf_MessageBox("Inserire il codice della tabella") : Exit Function

        ' The previous enabled state is restored rather than forcing True, so an already disabled
        ' window stays disabled.
        Dim OldAbi As Boolean = Me.IsEnabled
        Me.IsEnabled = False
        AssociaControlliKey(GlobalIOMode.FromControl)
        FSave = AssociaControlli(GlobalIOMode.FromControl, ChiediConferma)
        Me.IsEnabled = OldAbi
    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' On load the key always goes to the textbox, but it is read back only for new records,
        ' because in edit mode the key is fixed.
        If (Direction = GlobalIOMode.ToControl) Or IsInsert Then
            BindControl(Direction, KeyCod, TxtCod)
        End If
    End Sub

    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim Messaggio As String
        If Direction = GlobalIOMode.ToControl Then
            ' Only the ToControl direction replaces ClsObj; the FromControl direction builds a
            ' separate object solely to check whether the key already exists.
            ClsObj = New TaglieColori(TypeCode, KeyCod, , , , , UC_ListWiew)
        End If

        If Direction = GlobalIOMode.FromControl Then
            Dim ClsNew As New TaglieColori(TypeCode, KeyCod)
            If ChiediConferma Then
                Messaggio = Traduci("Si vuole salvare la registrazione ?")
                If IsInsert Then
                    If ClsNew.Exist Then
                        Messaggio = ""
                        Messaggio &= Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(KeyCod, VariantType.String) & vbCrLf
                        Messaggio &= Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                ' No is the default button, and any answer other than Yes returns False without
                ' saving.
                If Wpf_MessageBox(Messaggio, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then Return False
            End If
        End If
        If Direction = GlobalIOMode.FromControl Then
            ' A positive result from Salva counts as failure; the key is passed again from the
            ' textbox text.
            If (ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String), True) > 0) Then Return False
        End If
        ' The menu bar is relinked to ClsObj both after loading and after a successful save.
        UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function

    Public Function FPrint() As Boolean
        Messaggio("Opzione non disponibile")
        Return False
    End Function

    Sub EliminaRecord()
        Dim ErroreDescrizione As String
        AssociaControlliKey(GlobalIOMode.FromControl)

        ' Deleting replaces the list-bound ClsObj with a fresh object for the key; on an error
        ' code above zero the window stays open and shows ValidateError only if it is not empty.
        ClsObj = New TaglieColori(TypeCode, KeyCod)
        Dim ErroreCodice As Integer = ClsObj.Elimina(KeyCod)

        If ErroreCodice > 0 Then
            ErroreDescrizione = Conv(ClsObj.ValidateError, VariantType.String)
            If ErroreDescrizione <> "" Then Messaggio(ErroreDescrizione)
        Else
            Me.DialogResult = True
        End If
    End Sub


End Class
