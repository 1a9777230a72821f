Imports ClsB_Base, ClsB_Base.Global, ClsB_Base.GlobalF35
Imports ClsB_BaseUC
Imports GarroNor.GeaForm

#Region "TABE08OROL_WPF"
''' <summary>
''' Dialog for editing one Orologi record, identified by KeyCod; IsInsert chooses between creating a
''' new record and editing an existing one, and the window closes with DialogResult True after a
''' successful save or delete.
''' </summary>
Public Class ClockEditWindow
#Region "Variabili"
    ''' <summary>
    ''' Key of the record being edited; in insert mode AssociaControlliKey overwrites it with the
    ''' text of TxtCod before saving or deleting.
    ''' </summary>
    Private KeyCod As String
    Private IsInsert As Boolean
    ''' <summary>
    ''' Set by AssociaControlli when loading the form, then reused when saving so the edited values
    ''' go onto the loaded object; EliminaRecord replaces it.
    ''' </summary>
    Private ClsObj As Orologi
#End Region

#Region "New"
    Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()

        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub
#End Region

#Region "Form Spefici"
    Private Sub TABE08OROL_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'IMPOSTO PERSONALIZZAZIONI
        SetWindow(Me, "Gestione Orologi", True, True)

        'CONTROLLO LIMITE LICENZA
        VerificaCodiceIdentificazione(False)

        ' The menu bar's save, exit, delete and print buttons are routed to this window's methods
        ' below.
        UC_MenuBar.SetControl(IsInsert, New Orologi(""), False, Nothing, False, False, False, False)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        'ASSOCIO  CONTROLLI KEY
        AssociaControlliKey(GlobalIOMode.ToForm)
        'Associo controlli
        AssociaControlli(GlobalIOMode.ToForm, True)

        ' When editing, the key panel is locked, so the key cannot change; AssociaControlliKey
        ' also skips reading the key back in that mode.
        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        If Not Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Write) Then
            btnOk.Visibility = Visibility.Hidden
        End If
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' FSave returns False when the code is empty, the user answers anything but Yes, or Salva
        ' reports errors, so the window stays open.
        If FSave(True) = False Then Exit Sub

        GBL_W_CODICE_MODIFICATO = TxtCod.Text
        'Esco mettendo a true il dialog result
        Me.DialogResult = True
    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' The empty-code check comes before the key is read back, and exiting here leaves the
        ' default return value False.
        If Conv(TxtCod.Text, VariantType.String, "") = "" Then
            Wpf_MessageBox("Inserire il codice", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Exit Function
        End If

        'ASSOCIO I CONTOLLI 
        AssociaControlliKey(GlobalIOMode.ToClass)
        'ASSOCIO AL DB E SALVO
        FSave = AssociaControlli(GlobalIOMode.ToClass, ChiediConferma)
    End Function
#End Region

#Region "AssociaControlliKey"
    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        'MULTIKEY
        'KEY PRIMARIA
        If (Direction = GlobalIOMode.ToForm) Or (IsInsert = True) Then BindControl(Direction, KeyCod, TxtCod, 2, "", "")
    End Sub
#End Region

#Region "AssociaControlli"
    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        'infatti cerca il vado solo se sono in schermata, mentre se forzo in clas lo creo e basta
        If Direction = GlobalIOMode.ToForm Then
            ' The record is loaded from KeyCod only when filling the form; for ToClass the
            ' existing ClsObj keeps its state and receives the control values.
            ClsObj = New Orologi(KeyCod)
        End If

        If Direction = GlobalIOMode.ToClass Then
            ' Separate lookup with the current KeyCod, used only to check whether a record with
            ' that key already exists.
            Dim DBclass As New Orologi(KeyCod)

            'nel caso di inserimento, se esiste un record con la stessa chiave
            'avviso l'utente e gli chiedo se vuole sovrascrivere
            If ChiediConferma = True Then
                Dim strMessage As String = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.PrimaLingua, True, True, False)

                If IsInsert = True Then
                    ' In insert mode with an existing key, the plain confirmation is replaced by
                    ' an overwrite warning that shows the key.
                    If DBclass.Exist Then
                        strMessage = ""
                        strMessage &= Traduci("Attenzione !!", GlobalLanguage.PrimaLingua, True, True, False) & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave", GlobalLanguage.PrimaLingua, True, True, False) & " : " & Conv(KeyCod, VariantType.String, "") & vbCrLf
                        strMessage &= Traduci("Si vuole sovrascrivere ?", GlobalLanguage.PrimaLingua, True, True, False)
                    End If
                End If

                ' Button2 (No) is the default; any answer other than Yes returns False without
                ' saving.
                If Wpf_MessageBox(strMessage, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
                    Exit Function
                End If
            End If
        End If

        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbCrLf & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

        ' The same BindControl calls fill the controls (ToForm) or copy them into ClsObj
        ' (ToClass).
        BindControl(Direction, ClsObj.Descri, TxtDescri, 30, "", "TA_DESCRI")
        BindControl(Direction, ClsObj.IsTempi, CheckBoxLavorazione, 0, "", "TA_TEMPI")
        BindControl(Direction, ClsObj.IsMensa, CheckBoxMensa, 0, "", "TA_MENSA")

        If Direction = GlobalIOMode.ToClass Then
            ' A positive error count from Salva means the save failed, and the function returns
            ' False.
            Dim lError As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, CStr(Conv(TxtCod.Text, VariantType.String, "")))
            If lError > 0 Then
                AssociaControlli = False
                Exit Function
            End If
        End If

        DirectCast(UC_MenuBar, UCWPF_MenuBarGestione).SetClsLink(ClsObj)

        AssociaControlli = True
    End Function
#End Region

#Region "FPrint"
    Public Function FPrint() As Boolean
        ' Saving comes first: in edit mode ChiediConferma is False, so no prompt appears; printing
        ' runs only if the save succeeded.
        If FSave(IsInsert) = True Then
            ClsObj.Print("Base", "", Nothing, Nothing)
            FPrint = True
        Else
            Exit Function
        End If
    End Function
#End Region

#Region "Elimina"
    Public Sub EliminaRecord()
        AssociaControlliKey(GlobalIOMode.ToClass)

        'cancello il record
        ClsObj = New Orologi(KeyCod)
        Dim lError As Integer = ClsObj.Elimina(KeyCod, True, Nothing, True)

        ' On error the window stays open and shows the errors; otherwise it closes with
        ' DialogResult True.
        If lError > 0 Then
            'avevo un errore in cancellazione                
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If
    End Sub
#End Region
End Class
#End Region
