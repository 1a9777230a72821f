' A WPF dialog that edits one service-user record, identified by a code, through a WWW_Permessi
' object. On load it wires the menu bar's save, exit, delete and print events to this window's
' handlers, fills the profile combo, and copies the record into the controls (GlobalIOMode.Out).
' Saving goes btnOk_Click → FSave → AssociaControlliKey and AssociaControlli with GlobalIOMode.In,
' which asks for confirmation, writes the controls into ClsObj and calls Salva. If the edited user
' is the one in a service connection string, the new password is also written there and the config
' is saved. ClsObj is shared by save, print and delete, and DialogResult True tells the caller
' that a save or delete happened.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ClsB_Base
Imports GarroNor
Imports ClsB_BaseUC
Imports LormeTo

Partial Public Class ServiceUserWindow

    ''' <summary>
    ''' Record code, passed with TxtCod to BindControl by AssociaControlliKey and used to load,
    ''' check and delete the record.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' True when creating a record: the key stays editable and is read back on save, an existing
    ''' code triggers an overwrite warning, and printing asks for confirmation.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Created only by the Out pass of AssociaControlli and by EliminaRecord, so that Out pass must
    ''' run before any save or print binds into it.
    ''' </summary>
    Private ClsObj As WWW_Permessi

    Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.KeyCod = iKeyCod
        Me.IsInsert = iIsInsert

    End Sub

    ''' <summary>
    ''' The combo is filled before the fields are bound so that the bound profile value has items to
    ''' match, and the Out pass creates ClsObj.
    ''' </summary>
    Private Sub TABE08UWEB_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Call SetWindow(Me, "Gestione Utenti Servizio GN DbService", True, True)
        Call GeaForm.VerificaCodiceIdentificazione()

        ' The menu bar starts with an empty-key object; the loaded record is linked later through
        ' SetClsLink at the end of AssociaControlli.
        UC_MenuBar.SetControl(Me.IsInsert, New WWW_Permessi(""))
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        Call CreaBarraMenu()

        Call SetComboBox_Profilo_UserWeb(ComboProfilo)

        Call AssociaControlliKey(GlobalIOMode.Out)
        Call AssociaControlli(GlobalIOMode.Out)

        ' An existing record's code cannot be changed, which matches AssociaControlliKey reading
        ' the key back only in insert mode.
        If Me.IsInsert = False Then

            PanelKey.IsEnabled = False

        End If

        If Form.IsFormPermit(Me.Name) = False Then

            btnOk.Visibility = Visibility.Hidden

        End If

    End Sub

    Sub CreaBarraMenu()

        Dim MenuPadre As MenuItem

        MenuPadre = Wpf_SetMenuItem("Funzioni")
        MenuPadre.Items.Add(Wpf_SetMenuItem("Crea Cartella Dati Utente per Modulo Stakeholder di AlriNo", AddressOf CreaConfig))

        UC_MenuBar.AddMenu(MenuPadre)

    End Sub

    ''' <summary>
    ''' Builds a copy of the current connection string carrying the code and password typed in this
    ''' window. For example, with "SERVER=x;USER=a;PASSWORD=b", TxtCod "u1" and TxtPassword "p1", it
    ''' becomes "SERVER=x;USER=u1;PASSWORD=p1". A ";" is appended before extracting so that a last
    ''' pair without a terminator is still found.
    ''' </summary>
    Private Sub CreaConfig(ByVal sender As System.Object, ByVal e As EventArgs)

        Dim AttuaConnString As String
        Dim User As String
        Dim Password As String
        Dim TmpConnString As String
        Dim TmpUser As String
        Dim TmpPassword As String
        Dim Msg As String
        Dim Cartella As String

        AttuaConnString = [Global].APPLICATION_DBCONNSTRING

        User = GetStringBetween(AttuaConnString & ";", "USER=", ";")
        Password = GetStringBetween(AttuaConnString & ";", "PASSWORD=", ";")

        TmpConnString = [Global].APPLICATION_DBCONNSTRING
        TmpUser = TxtCod.Text
        TmpPassword = TxtPassword.Text

        ' With no USER or no PASSWORD in the current string there is nothing to substitute, so the
        ' operation is refused.
        If User = "" Or Password = "" Then

            Call [Global].Messaggio("Operazione non consentita in questo contesto")

        Else

            TmpConnString = TmpConnString.Replace("USER=" & User, "USER=" & TmpUser)
            TmpConnString = TmpConnString.Replace("PASSWORD=" & Password, "PASSWORD=" & TmpPassword)

            ' Default folder is APPLICATION_PATH\USER_<code>\DATI; the user may edit it, and
            ' clearing the input box cancels.
            Cartella = [Global].APPLICATION_PATH & "\" & "USER_" & Conv(TmpUser, VariantType.String) & "\" & "DATI"
            Msg = Traduci("Questa funzione crea la cartella DATI da distribuire all'utente.") & vbCrLf
            Msg = Msg & Traduci("Cartella da creare")
            Cartella = Wpf_InputBox(Msg, , Cartella)

            If Conv(Cartella, VariantType.String) <> "" Then

                ' The global string is swapped only around XMLSerialize, so the written CONFIG.XML
                ' holds the new credentials while the running application gets its own string
                ' back.
                [Global].APPLICATION_DBCONNSTRING = TmpConnString

                XMLConfSet_Index = -1
                SetGlobalVarList(GlobalIOMode.In)
                Call XMLSerialize(Cartella & "\" & "CONFIG.XML")

                [Global].APPLICATION_DBCONNSTRING = AttuaConnString

                ' Copies every file matching ClsB_*.XML and ClsB_*.XSD from the database path into
                ' the new folder.
                Call IOFileCopy_Multipli([Global].APPLICATION_DBPATH, Cartella, "ClsB_*.XML")
                Call IOFileCopy_Multipli([Global].APPLICATION_DBPATH, Cartella, "ClsB_*.XSD")

                Call [Global].Messaggio("Creata " & Cartella)

            End If

        End If

    End Sub

    Private Sub btnCancel_Click()

        Me.DialogResult = False

    End Sub

    ''' <summary>
    ''' On a failed save the window stays open; on success the saved code is left in
    ''' GBL_W_CODICE_MODIFICATO for the caller.
    ''' </summary>
    Private Sub btnOk_Click()

        If FSave() = False Then

            Exit Sub

        End If

        GBL_W_CODICE_MODIFICATO = TxtCod.Text

        Me.DialogResult = True

    End Sub

    ''' <summary>
    ''' Returns False, its default, when the code is empty; otherwise it returns AssociaControlli's
    ''' result. ChiediConferma False skips the yes/no prompt.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        If Conv(TxtCod.Text, VariantType.String) = "" Then

            Call Wpf_MessageBox("Inserire il codice")
            Exit Function

        End If

        Call AssociaControlliKey(GlobalIOMode.In)
        FSave = AssociaControlli(GlobalIOMode.In, ChiediConferma)

    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)

        ' The key is always shown on Out, but it is read on In only when inserting.
        If Direction = GlobalIOMode.Out Or IsInsert = True Then

            Call BindControl(Direction, Me.KeyCod, TxtCod, 50)

        End If

    End Sub

    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        Dim Errore As Integer
        Dim Msg As String
        Dim ApCloudServiceConnString As String
        Dim ApCloudServiceKsearch As String
        Dim AttuaUser As String
        Dim AttuaPassword As String

        If Direction = GlobalIOMode.Out Then

            ' ClsObj is loaded only when the window opens. On save BindControl writes into that same object
            ' before Salva. Obj below is used only for the existence check.
            ClsObj = New WWW_Permessi(Me.KeyCod)

        End If

        If Direction = GlobalIOMode.In Then

            Dim Obj As WWW_Permessi

            Obj = New WWW_Permessi(Me.KeyCod)

            ' The plain "save?" question is replaced by an overwrite warning when inserting a code
            ' that already exists. No is the default button, and any answer but Yes returns False
            ' before anything is bound or saved.
            If ChiediConferma = True Then

                Msg = Traduci("Si vuole salvare la registrazione ?")

                If IsInsert = True Then

                    If Obj.Exist = True Then

                        Msg = ""

                        Msg = Msg & Traduci("Attenzione !!") & " "
                        Msg = Msg & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(Me.KeyCod, VariantType.String) & vbCrLf
                        Msg = Msg & Traduci("Si vuole sovrascrivere ?")

                    End If

                End If

                If Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                Else

                    Exit Function

                End If

            End If

        End If

        Me.TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbCrLf
        Me.TxtCod.ToolTip = Me.TxtCod.ToolTip & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

        Call BindControl(Direction, ClsObj.Nome, TxtDescri, 50, , "AN_NOME")
        Call BindControl(Direction, ClsObj.Password, TxtPassword, 50, , "AN_PASSWORD")
        Call BindControl(Direction, ClsObj.Admin, CheckBoxAdmin, , , "AN_ADMIN")
        Call BindControl(Direction, ClsObj.Profilo, ComboProfilo, 10, , "AN_PROFILO")

        If Direction = GlobalIOMode.In Then

            ' A positive error count from Salva returns False, so the dialog stays open and the
            ' connection-string step is skipped.
            Errore = ClsObj.Salva(Me.UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String))

            If Errore > 0 Then

                Exit Function

            End If

        End If

        'Verifica se é stata modificata la Password e, se si, lo memorizza nella opportuna stringa di connessione qualore
        'si è in presenza di una Connessione a servizio
        If Direction = GlobalIOMode.In Then

            If IsCloudConnection() = True Then

                ApCloudServiceConnString = [Global].APPLICATION_DBCONNSTRING

                If Right(ApCloudServiceConnString, 1) <> ";" Then

                    ApCloudServiceConnString = ApCloudServiceConnString & ";"

                End If

                ApCloudServiceKsearch = GetStringBetween(ApCloudServiceConnString, "SERVICE=", ";")
                AttuaUser = ""
                AttuaPassword = ""

                If ApCloudServiceKsearch <> "" Then

                    AttuaUser = GetStringBetween(ApCloudServiceConnString, "USER=", ";")
                    AttuaPassword = GetStringBetween(ApCloudServiceConnString, "PASSWORD=", ";")

                    ' The string is rewritten only when it has a SERVICE entry, its USER is this
                    ' record's code, and the stored password differs from the saved one.
                    If Conv(AttuaUser, VariantType.String) = Conv(KeyCod, VariantType.String) Then

                        If Conv(AttuaPassword, VariantType.String) <> Conv(ClsObj.Password, VariantType.String) Then

                            ApCloudServiceConnString = ApCloudServiceConnString.Replace("PASSWORD=" & Conv(AttuaPassword, VariantType.String) & ";", _
                                                                                               "PASSWORD=" & Conv(ClsObj.Password, VariantType.String) & ";")
                            If Right([Global].APPLICATION_DBCONNSTRING, 1) <> ";" Then ApCloudServiceConnString = ApCloudServiceConnString.Substring(0, ApCloudServiceConnString.Length - 1)
                            [Global].APPLICATION_DBCONNSTRING = ApCloudServiceConnString

                            Call SaveConfig()
                            Call [Global].Messaggio("L'Utente e la Password modificati sono quelli che consentono l'accesso ai dati pertanto è stata modificata anche la ConnectionString")

                        End If

                    End If

                End If

            End If

        End If

        ' Reached after a load or a successful save; it links the current record to the menu bar
        ' and is the only path that returns True.
        Call Me.UC_MenuBar.SetClsLink(ClsObj)
        AssociaControlli = True

    End Function

    Public Function FPrint() As Boolean

        ' Printing first saves, asking only in insert mode, and prints only if the save succeeded.
        If FSave(IsInsert) = True Then

            ' ClsObj already holds the values just saved by FSave.
            Call ClsObj.Print("Base")

            FPrint = True

        Else

        End If

    End Function

    ''' <summary>
    ''' Deletes with no confirmation prompt in this window. It reads the key, reloads the record and
    ''' calls Elimina; on errors it shows them and stays open, otherwise it closes with DialogResult
    ''' True.
    ''' </summary>
    Public Sub EliminaRecord()

        Dim Errore As Integer

        Call AssociaControlliKey(GlobalIOMode.In)

        ClsObj = New WWW_Permessi(Me.KeyCod)

        Errore = ClsObj.Elimina(Me.KeyCod)

        If Errore > 0 Then

            Call ClsObj.WPF_VisuaErrore()
            Exit Sub

        End If

        Me.DialogResult = True

    End Sub

    Private Sub TxtCod_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtCod.TextChanged

        Call ScriviLabelUtente()

    End Sub

    Private Sub ComboProfilo_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboProfilo.SelectionChanged

        Call ScriviLabelUtente()

    End Sub

    ''' <summary>
    ''' Runs on every code keystroke and every profile change, and shows details only for the SELLER
    ''' and CUSTOMER profiles.
    ''' </summary>
    Public Sub ScriviLabelUtente()

        Dim Prof As String
        Dim Obj As AnagRead
        Dim KeyCod As String
        Dim MsgRed As String

        LabelUtente.Text = ""

        Prof = ""

        Try

            ' Any exception reading the selection, such as when nothing is selected, is swallowed
            ' and leaves Prof empty, so the label stays blank.
            Prof = Conv(ComboProfilo.SelectedValue.text, VariantType.String)

        Catch ex As Exception

        End Try

        If Prof = "SELLER" Or Prof = "CUSTOMER" Then

            KeyCod = TxtCod.Text

            ' Looks up a record by the typed code; when one exists, its name, address and place
            ' are shown in black, otherwise a convention warning is shown in red.
            Obj = GetAnagRead(KeyCod)

            If Obj.Exist = True Then

                LabelUtente.Text = Obj.DatiAnag.RagSoc & vbCrLf
                LabelUtente.Text = LabelUtente.Text & Obj.DatiAnag.Indi & vbCrLf
                LabelUtente.Text = LabelUtente.Text & Obj.DatiAnag.Com

                LabelUtente.Foreground = Brushes.Black

            Else

                MsgRed = Traduci("Attenzione !!") & " "
                MsgRed = MsgRed & Traduci("Per convenzione il codice dell'Utente deve corrispondere con un Codice Anagrafico (Cliente, Fornitore, Agente).") & vbCrLf
                MsgRed = MsgRed & "Gli utenti (temporanei) il cui codice inizia con 'E' sono CUSTOMER in fase di registrazione sul web."

                LabelUtente.Text = MsgRed
                LabelUtente.Foreground = Brushes.Red

            End If

        Else

        End If

    End Sub

End Class
