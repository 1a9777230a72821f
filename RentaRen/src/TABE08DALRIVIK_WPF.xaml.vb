Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports LormeTo
Imports GarroNor

Class WorkCenterWindow
    Private KeyCod As String
    Private IsInsert As Boolean
    Private ClsObj As DALRIVIK


#Region " Form Control "

    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    Private Sub TABE08DALRIVIK_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Gestione Centri di Lavorazione", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(IsInsert, New DALRIVIK(""), False, Nothing, False, False, False, False)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        AssociaControlliKey([Global].GlobalIOMode.InPut)
        AssociaControlli([Global].GlobalIOMode.InPut, True)

        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        If ClsB_Base.Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Modifica) = False Then
            btnOk.Visibility = Windows.Visibility.Hidden
        End If

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If Me.FSave() = False Then Exit Sub
        ' Set only after a successful save.
        [Global].GBL_W_CODICE_MODIFICATO = TxtCod.Text
        Me.DialogResult = True
    End Sub

#End Region

#Region " Save Record "

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        If Conv(TxtCod.Text, VariantType.String, "") = "" Then
            GlobalF35.Wpf_MessageBox("Inserire il codice", "", Windows.Forms.MessageBoxButtons.OK, Windows.MessageBoxImage.None, Windows.MessageBoxResult.None, False, False)
            Return False
        End If

        ' Bind the key before the other fields, because the existence check below builds a DALRIVIK
        ' from KeyCod.
        AssociaControlliKey([Global].GlobalIOMode.OutPut)
        Return AssociaControlli([Global].GlobalIOMode.OutPut, ChiediConferma)
    End Function

    Public Sub AssociaControlliKey(ByVal Direction As [Global].GlobalIOMode)
        ' On edit the key is not read back on save, so the record keeps the key it was opened
        ' with.
        If Direction = [Global].GlobalIOMode.InPut Or IsInsert = True Then
            BindControl(Direction, KeyCod, TxtCod, 5, "", "")
        End If
    End Sub

    Public Function AssociaControlli(ByVal Direction As [Global].GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim W_MsgTxt As String
        Dim W_Result As Integer

        If Direction = [Global].GlobalIOMode.InPut Then
            ' ClsObj is created only on load, so a save pass relies on the load pass in
            ' Loaded having run first.
            ClsObj = New DALRIVIK(KeyCod)
        End If

        If Direction = [Global].GlobalIOMode.OutPut Then
            Dim ClsObj1 As DALRIVIK
            ClsObj1 = New DALRIVIK(KeyCod)

            If ChiediConferma = True Then
                W_MsgTxt = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Corrente, True, True, False)
                If IsInsert = True Then
                    ' Only in insert mode is an existing code reported; the usual confirmation
                    ' text is replaced by an overwrite warning.
                    If ClsObj1.Exist = True Then
                        W_MsgTxt = ""
                        W_MsgTxt = W_MsgTxt + Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) + " " + Traduci("Esiste già un Centro di Lavorazione con codice", GlobalLanguage.Corrente, True, True, False) + " " + Conv(KeyCod, VariantType.String, "") + vbNewLine
                        W_MsgTxt = W_MsgTxt + Traduci("Si vuole sovrascrivere ?", GlobalLanguage.Corrente, True, True, False)
                    End If
                End If

                ' Button2 makes No the default; any answer but Yes cancels the save.
                If GlobalF35.Wpf_MessageBox(W_MsgTxt, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then
                Else
                    Return False
                End If

            End If

        End If

        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" + vbCrLf + "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

        BindControl(Direction, ClsObj.Descri, TxtDescri, 30, "", "AN_DESCRI")
        BindControl(Direction, ClsObj.CostoMinuto, TxtCostoMinuto, 0, "", "AN_COSTOMINUTO")

        If Direction = [Global].GlobalIOMode.OutPut Then
            ' A result above zero means the save failed, and the window stays open.
            W_Result = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""))
            If W_Result > 0 Then
                Return False
            End If
        End If

        ' This replaces the blank DALRIVIK given to the menu bar in Loaded with the loaded or saved
        ' record.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True
    End Function

    Function FPrint() As Boolean
        ' Saves first, asking only in insert mode; if the save fails, nothing is printed and the
        ' function returns False by default.
        If FSave(IsInsert) Then
            ClsObj.Print("Base", "", Nothing, Nothing)
            Return True
        Else
        End If
    End Function

#End Region

#Region " Delete Record "

    Sub EliminaRecord()
        Dim W_Result As Integer

        AssociaControlliKey([Global].GlobalIOMode.OutPut)
        ' A fresh DALRIVIK is built from the key just bound, so the delete targets that code.
        ClsObj = New DALRIVIK(KeyCod)
        W_Result = ClsObj.Elimina(KeyCod, True, Nothing, True)
        If W_Result > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If

        Me.DialogResult = True
    End Sub

#End Region

End Class
