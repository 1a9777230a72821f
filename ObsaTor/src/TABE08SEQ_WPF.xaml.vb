' Edits one day of a shift sequence in a WPF dialog, keyed by a three-character sequence code plus
' a day number. The constructor splits the incoming key, and the Loaded handler fills the shift
' combos and reads the record through TurniSequenza. The menu bar's save, exit, delete and print
' events go to the same handlers as the buttons. Saving checks the key, writes the key controls
' only in insert mode, then copies the form into the loaded TurniSequenza and calls Salva. A
' positive result from Salva or Elimina means failure, and setting DialogResult closes the dialog.
Imports System.Windows
Imports System.Windows.Controls
Imports System.IO.Packaging
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form
Imports GarroNor.GeaForm
Imports LormeTo

Public Class ShiftSequenceWindow
    Private KeyCodSeq As String
    Private KeyProgr As Integer
    Private IsInsert As Boolean
    Private ClsObj As TurniSequenza

    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        Me.InitializeComponent()
        ' The first three characters are the sequence code and the rest is the day number, so
        ' "ABC12" gives code "ABC" and day 12.
        Me.KeyCodSeq = Mid(iKeyCod, 1, 3)
        Me.KeyProgr = Conv(Mid(iKeyCod, 4), VariantType.Integer, "")
        Me.IsInsert = iIsInsert
    End Sub
    Private Sub TABE08SEQ_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call SetWindow(Me, "Gestione Sequenza Turni")
        VerificaCodiceIdentificazione()
        UC_MenuBar.SetControl(Me.IsInsert, New TurniSequenza("", 0))

        AddHandler Me.UC_MenuBar.FSave, AddressOf Me.btnOk_Click
        AddHandler Me.UC_MenuBar.FExit, AddressOf Me.btnCancel_Click
        AddHandler Me.UC_MenuBar.FDelete, AddressOf Me.EliminaRecord
        AddHandler Me.UC_MenuBar.FPrint, AddressOf Me.FPrint

        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno1)
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno2)
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno3)

        ' The key fields are read before AssociaControlli, which builds ClsObj from KeyCodSeq and
        ' KeyProgr.
        Call AssociaControlliKey(GlobalIOMode.Read)
        Call AssociaControlli(GlobalIOMode.Read)

        If Me.IsInsert = False Then
            ' In edit mode the key cannot be changed, which matches AssociaControlliKey writing
            ' the key only when inserting.
            Me.PanelKey.IsEnabled = False
        End If

        If IsFormPermit(Me.Name) = False Then
            Me.btnOk.Visibility = Windows.Visibility.Hidden
        End If

    End Sub
    Private Sub btnCancel_Click() Handles btnCancel.Click

        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click() Handles btnOk.Click
        If Me.FSave() = False Then
            Exit Sub
        End If
        ' Only the sequence code, not the day, is put in the global for the caller.
        GBL_W_CODICE_MODIFICATO = TxtCod.Text
        Me.DialogResult = True
    End Sub

    Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        If Conv(Me.TxtCod.Text, VariantType.String, "") = "" Then
            Wpf_MessageBox("Inserire il codice")
            Return False
        End If

        ' The day number must convert to a nonzero integer.
        If Conv(Me.TxtProgr.Text, VariantType.Integer, "") = 0 Then
            Wpf_MessageBox("Inserire il giorno")
            Return False
        End If

        Call AssociaControlliKey(GlobalIOMode.Write)
        Return AssociaControlli(GlobalIOMode.Write, ChiediConferma)
    End Function
    Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)

        ' On Write the key controls are bound only when inserting, so in edit mode the key given
        ' to the constructor is kept.
        If Direction = GlobalIOMode.Read Or Me.IsInsert Then
            Call BindControl(Direction, Me.KeyCodSeq, Me.TxtCod, 3, , _
             "Codice che identifica la sequenza.")
            Call BindControl(Direction, Me.KeyProgr, Me.TxtProgr, , , _
             "Numero del giorno della sequenza" + vbNewLine + _
             "La sequenza avrà una rotazione sul numero di giorni determinati dal valore più alto" + vbNewLine + _
             "Tutti le giornate intermedie non attibuite si intendono di riposo.")

        End If

    End Sub

    Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim fReturn0 As Integer

        If Direction = GlobalIOMode.Read Then
            ' Read loads ClsObj from the current key, and later writes reuse this same instance.
            Me.ClsObj = New TurniSequenza(Me.KeyCodSeq, Me.KeyProgr)
        End If

        If Direction = GlobalIOMode.Write Then
            ' This local instance only tests whether the key already exists; the values are bound
            ' into and saved from the field ClsObj.
            Dim ClsObj As New TurniSequenza(Me.KeyCodSeq, Me.KeyProgr)

            If ChiediConferma Then
                Dim str1 As String = Traduci("Si vuole salvare la registrazione ?")
                If Me.IsInsert Then
                    If ClsObj.Exist Then
                        str1 = ""
                        str1 += Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " + Conv(Me.KeyCodSeq, VariantType.String, "") + "/" + Conv(Me.KeyProgr, VariantType.String, "") + vbNewLine
                        str1 += Traduci("Si vuole sovrascrivere ?")
                    End If
                End If

                ' Button2 makes No the default. Any answer but Yes leaves the function with its
                ' default False, so nothing is saved.
                If Wpf_MessageBox(str1, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2) = Forms.DialogResult.Yes Then
                Else
                    Exit Function
                End If
            End If
        End If

        Call BindControl(Direction, Me.ClsObj.Descri, Me.TxtDescri, 30, , "TU_DESCRI")

        Call BindControl(Direction, Me.ClsObj.Orario1, Me.ComboTurno1, 3, , "TU_ORARIO1")
        Call BindControl(Direction, Me.ClsObj.Orario2, Me.ComboTurno2, 3, , "TU_ORARIO2")
        Call BindControl(Direction, Me.ClsObj.Orario3, Me.ComboTurno3, 3, , "TU_ORARIO3")
        Call BindControl(Direction, Me.ClsObj.Note, Me.TextNote, , , "TU_NOTE")
        If Direction = GlobalIOMode.Write Then
            ' Salva gets the key from the text boxes as typed. A positive return is a failure and
            ' skips SetClsLink.
            fReturn0 = Me.ClsObj.Salva(Me.UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(Me.TxtCod.Text, VariantType.String, ""), Conv(Me.TxtProgr.Text, VariantType.Integer, ""))
            If fReturn0 > 0 Then
                Return False
            End If
        End If
        Call Me.UC_MenuBar.SetClsLink(Me.ClsObj)
        Return True

    End Function
    Function FPrint() As Boolean

        ' Printing saves first, asking only in insert mode, and prints only if the save succeeded.
        If Me.FSave(Me.IsInsert) Then
            Me.ClsObj.Print()
            Return True
        Else
            Return False
        End If

    End Function


    Sub EliminaRecord()
        Dim fReturn0 As Integer

        Call AssociaControlliKey(GlobalIOMode.Write)

        ' A fresh instance is built from the key rather than reusing the loaded one.
        ClsObj = New TurniSequenza(Me.KeyCodSeq, Me.KeyProgr)
        'non importa se non c'è
        fReturn0 = ClsObj.Elimina(Me.KeyCodSeq, Me.KeyProgr)
        ' On failure the error is shown and the dialog stays open; on success it closes with True.
        If fReturn0 > 0 Then
            Call ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If
    End Sub
End Class
