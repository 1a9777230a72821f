Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Edits one LormeTo.Cespite_Variazione entry. Riga must be set before the window loads, because
''' Loaded binds it straight away.
''' </summary>
Public Class VariazioneWindow
    ' ----------------------------------------------------------------------------------------------
    ' Oggetto da inizializzare
    ' ----------------------------------------------------------------------------------------------
    Public Riga As LormeTo.Cespite_Variazione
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
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ' ----------------------------------------------------------------------------------------------
        '      Associa i controlli con l'oggetto
        ' ----------------------------------------------------------------------------------------------
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.Assegna)

        ' ----------------------------------------------------------------------------------------------
        ' Mette il Focus sul controllo Data
        ' ----------------------------------------------------------------------------------------------
        UC_DataAmm.Focus()
    End Sub

    Private Sub btnCancel_Click()
        ' This closes the window without calling AssociaControlli, so this window copies nothing
        ' typed into Riga.
        DialogResult = False
    End Sub
    ' -------------------------------------------------------------------------------------------
    '   PREMI TASTO OK
    ' -------------------------------------------------------------------------------------------
    Private Sub btnOk_Click()
        ' Write back first, because the caller reads Riga only after ShowDialog returns True.
        Call AssociaControlli(ClsB_Base.Global.GlobalIOMode.Associa)
        ClsB_Base.Global.Wait(0.1)
        ' Setting DialogResult closes the window and is valid only when it was opened with
        ' ShowDialog.
        DialogResult = True
    End Sub
    ' -------------------------------------------------------------------------------------------
    '   Funzione per la Associazione o la Assegnazione degli oggetti cui si riferisce la form
    '   con i controlli contenuti nella form.
    ' -------------------------------------------------------------------------------------------
    Public Sub AssociaControlli(ByVal Verso As ClsB_Base.Global.GlobalIOMode)

        ' Riga

        Call ClsB_Base.Global.BindControl(Verso, Riga.Data, UC_DataAmm, 0, "", "")
        Call ClsB_Base.Global.BindControl(Verso, Riga.Variazione, TxtVariaz, 0, "", "")
        ' The 40 matches MaxLength="40" on TxtDescri in the XAML, so change both together. The
        ' other bindings pass 0.
        Call ClsB_Base.Global.BindControl(Verso, Riga.Descri, TxtDescri, 40, "", "")

    End Sub


End Class
