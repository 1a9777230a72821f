' A WPF dialog for creating or editing one order-type record, identified by a code, with insert or
' edit chosen by the caller. On load it routes the menu bar's save, exit, delete and print events
' to this window's handlers, fills the causale combo and binds the record's fields to the
' controls. Saving checks the code, binds the controls back into the record object created at
' load, may ask for confirmation (warning of an overwrite on insert when the key already exists),
' then calls Salva. A successful save or delete closes the dialog with DialogResult True.
Imports ClsB_Base.Global
Imports ClsB_BaseUC
Imports LormeTo
Imports ClsB_Base
Imports System.Windows
Imports System.Windows.Controls

Public Class OrderTypeWindow

    Private KeyCod As String
    ''' <summary>
    ''' When False, the key panel is disabled and the key is never read back from TxtCod.
    ''' </summary>
    Private IsInsert As Boolean

    ''' <summary>
    ''' Created by the Input pass of AssociaControlli and reused by output binding, printing and the
    ''' menu bar link; EliminaRecord replaces it with a fresh instance.
    ''' </summary>
    Dim ClsObj As TipoOrdine
    Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        MyBase.New()
        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    Private Sub TABE08TO_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Call SetWindow(Me, "Gestione Tipo Ordine", True, True)
        Call GarroNor.GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(IsInsert, New TipoOrdine(""), False, Nothing, False, False, False, False)

        ' Save and exit close the dialog through DialogResult, so the caller sees True only after
        ' a save succeeds.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint


        Call Gea.SetComboBox_CausaleMagaz(ComboCausale)

        Call AssociaControlliKey(GlobalIOMode.Input)
        Call AssociaControlli(GlobalIOMode.Input, True)

        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        If IsFormPermit(Me.Name, "", FormPermit_Verify.Salva) = False Then
            btnOk.Visibility = Visibility.Hidden
        End If

    End Sub

    Private Sub btnCancel_Click()

        Me.DialogResult = False

    End Sub

    Private Sub btnOk_Click()
        ' A failed save leaves the dialog open; on success the code is published through the
        ' global for the caller.
        If FSave(True) = False Then Exit Sub
        GBL_W_CODICE_MODIFICATO = TxtCod.Text
        Me.DialogResult = True
    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        ' A blank code stops the save before any field is bound back.
        If Conv(TxtCod.Text, VariantType.String, "") = "" Then
            Wpf_MessageBox("Inserire il codice", "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Return False
        End If

        Call AssociaControlliKey(GlobalIOMode.Output)
        Return AssociaControlli(GlobalIOMode.Output, ChiediConferma)

    End Function

    Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' On Output the key is copied from TxtCod into KeyCod only in insert mode, so edit mode
        ' keeps the original key.
        If Direction = GlobalIOMode.Input Or IsInsert = True Then
            Call BindControl(Direction, KeyCod, TxtCod, 2, "", "")
        End If
    End Sub


    Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        If Direction = GlobalIOMode.Input Then

            ClsObj = New TipoOrdine(KeyCod)

        ElseIf Direction = GlobalIOMode.Output Then

            ' A separate fresh instance is used only to test Exist, so the overwrite warning
            ' reflects the stored record rather than ClsObj.
            Dim TmpClsObj As New TipoOrdine(KeyCod)

            If ChiediConferma = True Then
                Dim StrMsg$ = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Italian, True, True, False)
                If IsInsert = True Then
                    If TmpClsObj.Exist = True Then
                        StrMsg = ""
                        StrMsg += Traduci("Attenzione !!", GlobalLanguage.Italian, True, True, False) + " " + Traduci("Esiste già una registrazione con lo stesso codice o chiave", GlobalLanguage.Italian, True, True, False) + " : " + Conv(KeyCod, VariantType.String, "") + Chr(13) + Chr(10)
                        StrMsg += Traduci("Si vuole sovrascrivere ?", GlobalLanguage.Italian, True, True, False)
                    End If
                End If
                ' Button2 makes No the default. Answering No leaves the function returning False,
                ' so nothing is bound back or saved.
                If Wpf_MessageBox(StrMsg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(Forms.MessageBoxDefaultButton.Button2, MessageBoxResult), False, False) = Forms.DialogResult.Yes Then
                Else
                    Exit Function
                End If
            End If

        End If

        ' Input must have run first, because Output writes into the ClsObj created there.
        Call BindControl(Direction, ClsObj.Descri, TxtDescri, 30, "", "TA_DESCRI")
        Call BindControl(Direction, ClsObj.Serie, TxtSerie, 1, "", "TA_SERIE")
        Call BindControl(Direction, ClsObj.Modulo, TxtModulo, 10, "", "TA_MODULO")
        Call BindControl(Direction, ClsObj.ModuliAlternativi, TextModuliAlternativi, 0, "", "TA_MODULI_ALTERNATIVI")
        Call BindControl(Direction, ClsObj.PASSIVI, CheckBoxPassivi, 0, "", "TA_PASSIVI")
        Call BindControl(Direction, ClsObj.Causale, ComboCausale, 2, "", "TA_CAUSALE")


        If Direction = GlobalIOMode.Output Then
            ' A positive result from Salva is treated as failure and keeps the dialog open. The
            ' key is passed from TxtCod.
            Dim Risp As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""))
            If Risp > 0 Then
                Return False
            End If
        End If

        ' Runs after both loading and a successful save, so the menu bar always points at the
        ' current object.
        UC_MenuBar.SetClsLink(ClsObj)

        AssociaControlli = True
    End Function

    Function FPrint() As Boolean

        ' Saves first, asking only in insert mode, so the print matches the screen. If the save
        ' fails, nothing is printed and the result stays False.
        If FSave(IsInsert) = True Then

            ClsObj.Print("Base", "", Nothing, Nothing)
            FPrint = True

        Else


        End If

    End Function

    Sub EliminaRecord()
        ' In insert mode this takes the key from TxtCod first, so the record deleted is the one
        ' whose code is shown.
        Call AssociaControlliKey(GlobalIOMode.Output)
        ClsObj = New TipoOrdine(KeyCod)

        Dim Ris% = ClsObj.Elimina(KeyCod, True, Nothing, True)
        ' A positive result shows the object's error and keeps the dialog open; any other result
        ' closes it with True.
        If Ris > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If
    End Sub

End Class
