' Edits one entry of the CEE chart of accounts, keyed by a code, in a dialog that either inserts a
' new entry or edits an existing one. On load the entry for KeyCod is read into ClsObj and copied
' to the controls. Saving first binds the key, then copies the controls into that same ClsObj and
' calls Salva. Menu-bar save, exit, delete and print events are routed to the dialog's own
' methods, which close the dialog by setting DialogResult.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports GarroNor.GeaForm

Class PianoCeeEditWindow

    Dim KeyCod As String
    ''' <summary>
    ''' True for a new entry: the key panel stays editable, the key is bound back on save, and the
    ''' overwrite check runs.
    ''' </summary>
    Dim IsInsert As Boolean
    ''' <summary>
    ''' Entry loaded when the window loads; saves write into this instance rather than a fresh one,
    ''' and delete replaces it.
    ''' </summary>
    Dim ClsObj As LormeTo.PianoCEE

    Public Sub New(ByVal iKeyCod As String, iIsInsert As Boolean)
        InitializeComponent()

        'Completo la lista degli argomenti, con quello che mi serve
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    Private Sub TABE08PCCEE_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        SetWindow(Me, "Gestione Piano dei Conti CEE")

        VerificaCodiceIdentificazione()


        ' The menu bar first gets an empty entry; AssociaControlli later links the real one
        ' through SetClsLink.
        UC_MenuBar.SetControl(IsInsert, New LormeTo.PianoCEE(""))

        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint


        CreaBarraMenu()

        ' The XBRL taxonomy stays read-only until the user picks it from the Modifica menu and has
        ' seen the warning in ModificaXBRL.
        TextTassionomiaXBRL.IsEnabled = False
        ' The key is bound before the fields because AssociaControlli loads ClsObj by KeyCod.
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.FromClassToControl)
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.FromClassToControl)

        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        ' Without permission only the OK button is hidden; the menu-bar handlers added above stay
        ' attached.
        If ClsB_Base.Form.IsFormPermit(Me.Name) = False Then
            Me.btnOk.Visibility = Windows.Visibility.Hidden
        End If

    End Sub

    Public Sub CreaBarraMenu()
        Dim Men As MenuItem

        Men = Wpf_SetMenuItem("Modifica")
        Men.Items.Add(Wpf_SetMenuItem("Tassionomia XBRL", AddressOf ModificaXBRL))
        UC_MenuBar.AddMenu(Men)

    End Sub

    Public Sub ModificaXBRL(sender As Object, e As EventArgs)
        Dim sMsg As String
        sMsg = "La tassionomia Xbrl è definita sul sito http://www2.xbrl.org" & vbCrLf
        sMsg += "Intervenire nella modifica di questo valore solo se si è a conoscenza di come deve essere valorizzato" & vbCrLf
        sMsg += "Se si dispone dell'assistenza è possibile richiedere la tabella del Piano Conti CEE aggiornata" & vbCrLf
        Messaggio(sMsg, , , True)
        TextTassionomiaXBRL.IsEnabled = True
    End Sub


    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()

        ' On an empty code, a declined confirmation or a save error the dialog stays open.
        If FSave(True) = False Then
            Return
        End If

        ' The global is set only after a successful save, to the code as typed.
        GBL_W_CODICE_MODIFICATO = TxtCod.Text
        Me.DialogResult = True

    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        If Conv(TxtCod.Text, VariantType.String, "") = "" Then
            Wpf_MessageBox("Inserire il codice")
            Return False
        End If

        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.FromControlToClass)
        Return AssociaControlli(ClsB_Base.Global.GlobalIOMode.FromControlToClass, ChiediConferma)

    End Function

    Public Sub AssociaControlliKey(ByVal Direction As ClsB_Base.Global.GlobalIOMode)

        ' When saving an existing entry the key is not bound back, so the disabled TxtCod does not
        ' take part in the save.
        If Direction = ClsB_Base.Global.GlobalIOMode.FromClassToControl Or IsInsert Then
            ClsB_Base.Global.BindControl(Direction, KeyCod, TxtCod, 10)
        End If

    End Sub

    Public Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim Tmp_ClsObj As LormeTo.PianoCEE, MsgBuilder As String

        If Direction = ClsB_Base.Global.GlobalIOMode.FromClassToControl Then
            ' Only the load direction reloads the entry; saving reuses the instance loaded here.
            ClsObj = New LormeTo.PianoCEE(KeyCod)
        End If

        If Direction = ClsB_Base.Global.GlobalIOMode.FromControlToClass Then

            ' This second instance only serves the existence check and is never saved.
            Tmp_ClsObj = New LormeTo.PianoCEE(KeyCod)

            If ChiediConferma = True Then
                MsgBuilder = Traduci("Si vuole salvare la registrazione ?", ClsB_Base.Global.GlobalLanguage.ITALIANO)

                If IsInsert = True Then
                    ' For example, inserting a code that already exists replaces the plain save
                    ' question with an overwrite warning that names KeyCod.
                    If Tmp_ClsObj.Exist = True Then
                        MsgBuilder = ""
                        MsgBuilder += Traduci("Attenzione !!", ClsB_Base.Global.GlobalLanguage.ITALIANO) + " " + Traduci("Esiste già una registrazione con lo stesso codice o chiave", ClsB_Base.Global.GlobalLanguage.ITALIANO) + " : " + Conv(KeyCod, VariantType.String) + vbCrLf
                        MsgBuilder += Traduci("Si vuole sovrascrivere ?", ClsB_Base.Global.GlobalLanguage.ITALIANO)
                    End If
                End If

                ' No is the default button; the empty Yes branch falls through to the save, and
                ' any other answer cancels.
                If Wpf_MessageBox(MsgBuilder, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                Else
                    Return False
                End If
            End If
        End If

        ClsB_Base.Global.BindControl(Direction, ClsObj.Descri, TxtDescri, 60)
        ClsB_Base.Global.BindControl(Direction, ClsObj.IsMastro, CheckBoxIsMastro)
        ClsB_Base.Global.BindControl(Direction, ClsObj.TassionomiaXBRL, TextTassionomiaXBRL)
        ClsB_Base.Global.BindControl(Direction, ClsObj.Note, TextNote)

        If Direction = ClsB_Base.Global.GlobalIOMode.FromControlToClass Then

            ' A result above zero counts as failure, which returns before SetClsLink runs.
            If ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String, "")) > 0 Then
                Return False
            End If
        End If

        UC_MenuBar.SetClsLink(ClsObj)
        Return True

    End Function

    Public Function FPrint() As Boolean
        'Apro la form dei parametri di stampa
        If FSave(IsInsert) = True Then
            ClsObj.Print()
            Return True
        Else
            Return False
        End If

    End Function

    Public Sub EliminaRecord()
        ' On an Elimina error the error is shown and the dialog stays open.
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.FromControlToClass)
        ClsObj = New LormeTo.PianoCEE(KeyCod)
        Dim Errore As Integer = ClsObj.Elimina(KeyCod)
        If Errore > 0 Then
            ClsObj.WPF_VisuaErrore()
            Return
        End If
        Me.DialogResult = True
    End Sub

End Class
