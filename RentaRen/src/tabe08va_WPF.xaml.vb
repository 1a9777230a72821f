' Implements a dialog for viewing, inserting, editing, deleting and printing a single currency
' record held in a LormeTo.Valuta object. On load, the key is bound into TxtCod and the record
' fields into the text boxes, and the menu bar's save, exit, delete and print events are routed to
' the handlers here. Saving runs the same binding methods in the FormToDB direction. It must
' follow a DBtoForm load, because ClsObj is only created in that direction. On success the window
' closes with DialogResult True.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

Public Class CurrencyWindow

    Private KeyCod As String
    Private IsInsert As Boolean

    ''' <summary>
    ''' Record being edited; replaced on every DBtoForm binding and before deletion, and written
    ''' through on save.
    ''' </summary>
    Private ClsObj As LormeTo.Valuta

    Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        MyBase.New()

        Me.InitializeComponent()

        Me.KeyCod = iKeyCod
        Me.IsInsert = iIsInsert
    End Sub

    Private Sub TABE08VA_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call GlobalF35.SetWindow(Me, "Gestione Divise", True, True)

        Call GeaForm.VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(Me.IsInsert, New LormeTo.Valuta(""))

        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        Call AssociaControlliKey([Global].GlobalIOMode.DBtoForm)
        Call AssociaControlli([Global].GlobalIOMode.DBtoForm)

        ' In edit mode the key cannot change, which matches AssociaControlliKey never reading
        ' TxtCod back unless inserting.
        If Me.IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        If Form.IsFormPermit(Me.Name) = False Then
            btnOk.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If Me.FSave() = False Then Exit Sub

        ' Publishes the saved code globally before closing, so the caller can read which record
        ' was written.
        [Global].GBL_W_CODICE_MODIFICATO = TxtCod.Text

        Me.DialogResult = True
    End Sub

    Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' A blank code stops the save before anything reaches the record.
        If [Global].Conv(TxtCod.Text) = "" Then
            GlobalF35.Wpf_MessageBox("Inserire il codice")
            Return False
        End If

        Call Me.AssociaControlliKey([Global].GlobalIOMode.FormToDB)

        Return Me.AssociaControlli([Global].GlobalIOMode.FormToDB, ChiediConferma)
    End Function

    Public Sub AssociaControlliKey(ByVal Direction As [Global].GlobalIOMode)
        ' The key is always shown on load but written back only when inserting.
        If Direction = [Global].GlobalIOMode.DBtoForm Or Me.IsInsert = True Then
            Call [Global].BindControl(Direction, Me.KeyCod, TxtCod, 4)
        End If
    End Sub

    Function AssociaControlli(ByVal Direction As [Global].GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        If Direction = [Global].GlobalIOMode.DBtoForm Then
            Me.ClsObj = New LormeTo.Valuta(Me.KeyCod)
        End If

        If Direction = [Global].GlobalIOMode.FormToDB Then
            ' Ctmp is used only to test whether the key already exists. For example, inserting an
            ' existing code swaps the confirmation text for an overwrite warning.
            Dim Ctmp As New LormeTo.Valuta(Me.KeyCod)

            If ChiediConferma = True Then
                Dim MyMsg As String = ""

                MyMsg = [Global].Traduci("Si vuole salvare la registrazione ?")

                If Me.IsInsert = True Then
                    If Ctmp.Exist = True Then
                        MyMsg = ""
                        MyMsg += [Global].Traduci("Attenzione !!") & " " _
                        & [Global].Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " + [Global].Conv(Me.KeyCod) + vbCrLf
                        MyMsg += [Global].Traduci("Si vuole sovrascrivere ?")
                    End If
                End If

                ' The second button is the default, so anything but an explicit Yes returns False
                ' without saving.
                If GlobalF35.Wpf_MessageBox(MyMsg, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    'Ok
                Else
                    Return False
                End If
            End If
        End If

        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbCrLf _
        & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

        ' The same calls serve both directions; Direction decides whether values flow into the
        ' controls or back into ClsObj.
        Call [Global].BindControl(Direction, Me.ClsObj.Descrizione, TxtDescri, 30, "", "TA_DESCRI")
        Call [Global].BindControl(Direction, Me.ClsObj.Cambio, TxtCambio, 0, "", "TA_CAMBIO")
        Call [Global].BindControl(Direction, Me.ClsObj.Arrotondamento, TxtArrot, 0, "", "TA_ARROTBASE") 'Mi sono inventato questo tracciato perchè non trovo quello che corrisponde nell'originale



        If Direction = [Global].GlobalIOMode.FormToDB Then ' Salva registrazione su DB
            ' A positive result from Salva means the save failed, so False keeps the dialog open
            ' through btnOk_Click.
            Dim Errore As Integer = Me.ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , [Global].Conv(TxtCod.Text))

            If Errore > 0 Then
                Return False
            End If
        End If

        ' Runs after both a load and a successful save, so the menu bar always refers to the
        ' current object.
        Call UC_MenuBar.SetClsLink(Me.ClsObj)

        Return True
    End Function

    Public Function FPrint() As Boolean
        ' Printing saves first, asking only in insert mode; if the save fails nothing is printed
        ' and the function returns False by default.
        If Me.FSave(Me.IsInsert) = True Then
            Me.ClsObj.Print("Base")
            Return True
        Else
            'Errore salvataggio.
        End If
    End Function

    Public Sub EliminaRecord()
        Call AssociaControlliKey([Global].GlobalIOMode.FormToDB)

        ' A fresh object is built from the key so deletion does not depend on any earlier load.
        Me.ClsObj = New LormeTo.Valuta(Me.KeyCod)

        Dim Err As Integer = Me.ClsObj.Elimina(Me.KeyCod)

        ' On failure the record reports its own error and the window stays open.
        If Err > 0 Then
            Call Me.ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If
    End Sub



End Class
