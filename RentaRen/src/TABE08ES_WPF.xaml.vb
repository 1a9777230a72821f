' Edits one exemption record, keyed by a code, in a modal dialog. On load, the window builds the
' record for KeyCod and binds its fields to the controls in READ direction. Save, print and delete
' from the menu bar all go back through AssociaControlliKey and AssociaControlli in READWRITE
' direction. ClsObj is shared state: it is created on load and reused by later saves, printing and
' deletion. The dialog result is True after a successful save or delete and False on cancel.
Imports System.Windows
Imports ClsB_Base, ClsB_Base.Global, ClsB_Base.GlobalF35, LormeTo, LormeTo.GlobalF35, ClsB_Base.Form

Partial Public Class ExemptionEditWindow
    ''' <summary>
    ''' IsInsert chooses between creating a record and editing one, and decides whether the key can
    ''' be edited and written back.
    ''' </summary>
    Private KeyCod As String, IsInsert As Boolean
    Private ClsObj As LormeTo.Esenzione

    '***************************************************************************
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        MyBase.New
        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    '***************************************************************************
    Private Sub TABE08ES_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Call SetWindow(Me, "Gestione Esenzioni")

        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        'comando principale
        Call UC_MenuBar.SetControl(IsInsert, New LormeTo.Esenzione(""), False)
        ' Menu bar actions are routed to this window's handlers, so a save from the menu takes the
        ' same path as the OK button.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ' The key is bound before the fields because the READ pass of AssociaControlli builds
        ' ClsObj from KeyCod.
        Call AssociaControlliKey(GlobalIOMode.READ)
        Call AssociaControlli(GlobalIOMode.READ)

        ' When editing an existing record, the key panel is locked, since the code identifies the
        ' record.
        If Not IsInsert Then PanelKey.IsEnabled = False

        If Not IsFormPermit(Name) Then
            btnOk.Visibility = Visibility.Hidden
        End If
    End Sub

    '***************************************************************************
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub


    '***************************************************************************
    Private Sub btnOk_Click()
        If Not FSave() Then Exit Sub

        ' The saved code is stored in GBL_W_CODICE_MODIFICATO before the dialog closes with True.
        GBL_W_CODICE_MODIFICATO = TxtCod.Text

        Me.DialogResult = True
    End Sub


	'***************************************************************************
	Function FSave(Optional ChiediConferma As Boolean = True) As Boolean
        ' An empty code stops the save with a message and returns False, so nothing is bound or
        ' written.
        If Conv(TxtCod.Text, VariantType.String) = "" Then
            Wpf_MessageBox("Inserire il codice")
            Return False
        End If


        ' The key is written first because the confirmation step builds its existence check from
        ' KeyCod.
        AssociaControlliKey(GlobalIOMode.READWRITE)
        Return AssociaControlli(GlobalIOMode.READWRITE, ChiediConferma)
    End Function

    '***************************************************************************
	Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
		' The key is bound when reading, but when writing only in insert mode; for an existing
		' record, KeyCod stays as passed to the constructor.
		If (Direction = GlobalIOMode.READ Or IsInsert) Then
            Call BindControl(Direction, KeyCod, TxtCod, 4)
        End If
    End Sub

    '***************************************************************************
    Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean
        Dim TmpMsg As String

        '#Stile lettura
        If Direction = GlobalIOMode.READ Then
            ClsObj = New LormeTo.Esenzione(KeyCod)
        End If

        '#Stile scrittura dati su db
        If Direction = GlobalIOMode.READWRITE Then
            ' ClsTmp is a fresh lookup by KeyCod, used only to check whether the code exists;
            ' ClsObj keeps the edited values.
            Dim ClsTmp As LormeTo.Esenzione = New LormeTo.Esenzione(KeyCod)

            If ChiediConferma Then
                TmpMsg = Traduci("Si vuole salvare la registrazione ?")
                ' For example, inserting a code that already exists replaces the plain question
                ' with a warning that names the key and asks whether to overwrite.
                If IsInsert Then
                    If ClsTmp.Exist Then
                        TmpMsg = ""
                        TmpMsg = TmpMsg + Traduci("Attenzione !!") + " " + Traduci("Esiste già una registrazione con lo stesso codice o chiave") + " : " + Conv(KeyCod, VariantType.String) + vbNewLine
                        TmpMsg = TmpMsg + Traduci("Si vuole sovrascrivere ?")
                    End If
                End If

                ' Any answer other than Yes returns False before any field is bound, so nothing is
                ' saved; with ChiediConferma False, no question is asked.
                If Wpf_MessageBox(TmpMsg, , Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes) = Forms.DialogResult.Yes Then
                Else
                    Return False
                End If
            End If
        End If

        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" + vbNewLine + "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"
        ' The same calls serve both directions, so a field added here is both loaded and saved.
        Call BindControl(Direction, ClsObj.Descrizione, TxtDescri, 30, , "TA_DESCRI")
        Call BindControl(Direction, ClsObj.Esente, CheckBoxEsente, , , "TA_ESENTE")
        Call BindControl(Direction, ClsObj.NonImpon, CheckBoxNonImpon, , , "TA_NONIMPON")
        Call BindControl(Direction, ClsObj.PercIVA, TxtPercIVA, , , "TA_PERCIVA")
        Call BindControl(Direction, ClsObj.EscludiDaIVP, CheckBoxEscludiF3000, , , "TA_ESCLUDI_DA_ELENCO_FATTURE_3000E")
        Call BindControl(Direction, ClsObj.EsenteDaBollo, CheckBoxEscludiDaBollo, , , "Esente da Bollo")
        Call BindControl(Direction, ClsObj.FPA_Natura, TxtFPA_Natura, 5, , "TA_FPA_NATURA")

        '#Salvataggio dati nel DB
        If Direction = GlobalIOMode.READWRITE Then
            Dim ErrNum As Integer

            ' Salva returns an error number, and any nonzero value makes the save fail and keeps
            ' the dialog open.
            ErrNum = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String))
            If ErrNum Then Return False
        End If

        ' The menu bar is linked to ClsObj after every successful read or save.
        Call UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function

	'***************************************************************************
	Function FPrint() As Boolean
		' Printing saves, asking for confirmation only in insert mode, and prints only if the
		' save succeeds; otherwise the function returns False.
		If FSave(IsInsert) = True Then
			ClsObj.Print("Base")
			Return True
        End If
    End Function

    '***************************************************************************
    Sub EliminaRecord()
        Dim ErrNum As Integer

        '#Record has saved?
        Call AssociaControlliKey(GlobalIOMode.READWRITE)
        ' ClsObj is rebuilt from the current KeyCod, replacing the object bound on load.
        ClsObj = New LormeTo.Esenzione(KeyCod)

        '#delete zero or one recordset
        ErrNum = ClsObj.Elimina(KeyCod) 'cerca per chiave 1 e toglie
        ' A positive error number shows the error and keeps the window open; otherwise the dialog
        ' closes with True.
        If ErrNum > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If

        Me.DialogResult = True
    End Sub
End Class
