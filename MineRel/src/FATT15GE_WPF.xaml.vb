' Dialog that edits one agent commission row keyed by agent, family, category, payment and
' starting discount. The caller passes the key, and on load the combos are filled and a record
' built from that key is bound to the controls. Confirming requires an agent, rebinds the
' controls, rebuilds the record, then deletes or saves it and closes with DialogResult True.
Imports System.Windows

Public Class AgentCommissionWindow2
    Dim KeyList As LormeTo.Listino_ProvvAgente_XSconto_Chiave
    Dim ClsList As LormeTo.Listino_ProvvAgente_XSconto
    Public Sub New(ByVal iKeyID As LormeTo.Listino_ProvvAgente_XSconto_Chiave)
        InitializeComponent()
        KeyList = iKeyID
    End Sub


    Private Sub FATT15GE_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles FATT15GE_WPF.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        LormeTo.Gea.SetComboBox_CliFor(ComboAgente, LormeTo.Gea.GetGBL_LISTE_TIPOLOGIAANAG_AGENTE, 0)
        LormeTo.Gea.SetComboBox_Pagamento(ComboPagam)
        LormeTo.Gea.SetComboBox_Famiglia(ComboFamiglia)
        LormeTo.Gea.SetComboBox_Categoria(ComboCategoria, "")

        ' Must exist before AssociaControlli runs, since it binds ClsList.ProvvAg to TxtProvv.
        ClsList = New LormeTo.Listino_ProvvAgente_XSconto(KeyList)
        ClsList.SetDefaultListaChiavi()

        AssociaControlli(1)

        ComboAgente.Focus()
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If ClsB_Base.Form.GetComboBox_Value(ComboAgente, True) = "" Then
            ClsB_Base.Global.Messaggio("Agente obbligatorio", "", True, False, False)
            Exit Sub
        End If
        AssociaControlli(2)
        ClsB_Base.Global.Wait(0.1)

        ' The record is rebuilt from the key after the first binding, so the controls are bound
        ' again to set ProvvAg on the new object from TxtProvv.
        ClsList = New LormeTo.Listino_ProvvAgente_XSconto(KeyList)
        AssociaControlli(2)
        ' A negative commission such as -1 deletes the row, while zero or more saves it.
        If ClsList.ProvvAg < 0 Then
            '--- Cancello la riga scon finale
            ClsList.Elimina(Nothing)
        Else
            ClsList.Salva(True, Nothing, Nothing)
        End If

        Me.DialogResult = True
    End Sub

    Public Sub AssociaControlli(ByVal Verso As Global.ClsB_Base.Global.GlobalIOMode)
        Global.ClsB_Base.Global.BindControl(Verso, KeyList.CodAge, ComboAgente, 5, "", "TA_AGENTE")
        Global.ClsB_Base.Global.BindControl(Verso, KeyList.Famiglia, ComboFamiglia, 18, "", "TA_FAMIGLIA")
        Global.ClsB_Base.Global.BindControl(Verso, KeyList.Categoria, ComboCategoria, 18, "", "TA_CATEG")
        Global.ClsB_Base.Global.BindControl(Verso, KeyList.Pagam, ComboPagam, 3, "", "TA_PAGAM")

        Global.ClsB_Base.Global.BindControl(Verso, KeyList.DaSconto, TxtDaSconto, 0, "", "TA_DASCONTO")
        Global.ClsB_Base.Global.BindControl(Verso, ClsList.ProvvAg, TxtProvv, 0, "", "TA_PROVV")
    End Sub
End Class
