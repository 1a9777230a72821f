Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Edits one LormeTo.Cespite_Ammortamento entry. The caller must set Riga before the window loads,
''' because Loaded reads it at once through AssociaControlli.
''' </summary>
Public Class AmmortamentoWindow
    ' ----------------------------------------------------------------------------------------------
    ' Oggetto da inizializzare
    ' ----------------------------------------------------------------------------------------------
    Public Riga As LormeTo.Cespite_Ammortamento
    '
    Private Sub CESP01AM_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' ----------------------------------------------------------------------------------------------
        ' Qualche comando generico... e' buona norma farli SEMPRE.
        ' ----------------------------------------------------------------------------------------------
        ClsB_Base.GlobalF35.SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)

        ' ----------------------------------------------------------------------------------------------
        ' Importante!!! Associa al momento giusto le azioni PREMI Ok o PREMI Cancel
        ' ----------------------------------------------------------------------------------------------
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        ' Ok and Cancel are reached only through these menu bar events, which are wired here when
        ' the window loads.
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ' ----------------------------------------------------------------------------------------------
        '      Associa i controlli con l'oggetto
        ' ----------------------------------------------------------------------------------------------
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.Assegna)

        ' ----------------------------------------------------------------------------------------------
        ' Disabilita i controlli non visibili agli utenti
        ' ----------------------------------------------------------------------------------------------
        Me.TxtRifMovCont.IsEnabled = False

        ' ----------------------------------------------------------------------------------------------
        ' Mette il Focus sul controllo Data
        ' ----------------------------------------------------------------------------------------------
        UC_DataAmm.Focus()
    End Sub

    Private Sub btnCancel_Click()
        ' Cancel never calls AssociaControlli, so nothing typed in the boxes is copied into Riga
        ' by this window.
        DialogResult = False
    End Sub
    ' -------------------------------------------------------------------------------------------
    '   PREMI TASTO OK
    ' -------------------------------------------------------------------------------------------
    Private Sub btnOk_Click()
        ' Copy the boxes back into Riga before setting DialogResult. Setting it closes the window,
        ' and the caller reads Riga after ShowDialog returns True.
        Call AssociaControlli(ClsB_Base.Global.GlobalIOMode.Associa)
        ClsB_Base.Global.Wait(0.1)
        DialogResult = True
    End Sub
    ' -------------------------------------------------------------------------------------------
    '   Funzione per la Associazione o la Assegnazione degli oggetti cui si riferisce la form
    '   con i controlli contenuti nella form.
    ' -------------------------------------------------------------------------------------------
    Public Sub AssociaControlli(ByVal Verso As ClsB_Base.Global.GlobalIOMode)

        ' Riga

        Call ClsB_Base.Global.BindControl(Verso, Riga.Data, UC_DataAmm, 0, "", "")
        ' The same list serves both directions, so a field added or removed here changes both
        ' filling and saving.
        Call ClsB_Base.Global.BindControl(Verso, Riga.PERC_AO, TxtPERC_AO, 0, "", "")
        Call ClsB_Base.Global.BindControl(Verso, Riga.Valore_AO, TxtVALORE_AO, 0, "", "")
        Call ClsB_Base.Global.BindControl(Verso, Riga.PERC_AA, TxtPERC_AA, 0, "", "")
        Call ClsB_Base.Global.BindControl(Verso, Riga.Valore_AA, TxtVALORE_AA, 0, "", "")
        ' Loaded disables this box, but it stays in the list, so its content is still passed back
        ' on Ok.
        Call ClsB_Base.Global.BindControl(Verso, Riga.RIFMOVCONT, TxtRifMovCont, 0, "", "")

    End Sub


End Class
