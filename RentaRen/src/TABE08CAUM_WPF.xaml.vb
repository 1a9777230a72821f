' Edits one LormeTo.CausaleMagazzino record, identified by a key code, in either insert or edit
' mode. On load the window wires the menu bar's save, exit, delete and print events to its own
' handlers, then binds the key and then the record's fields to the controls in the ToWpf
' direction. Saving runs the other way: the code must be non-empty, the key is read back in insert
' mode only, the user confirms, the fields are bound in the ToObject direction and Salva is
' called. OK, cancel and a successful delete close the window through DialogResult.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form
Imports LormeTo.Gea
Imports GarroNor.GeaForm
Imports ClsB_BaseUC


''' <summary>
''' Logica di interazione per TABE08CAUM_WPF.xaml
''' </summary>
Partial Public Class CausaleMagazzinoWindow
    ''' <summary>
    ''' Key of the record being edited; in insert mode it is overwritten from TxtCod before each
    ''' save or delete.
    ''' </summary>
    Dim KeyCod As String
    Dim IsInsert As Boolean
    ''' <summary>
    ''' Created by the ToWpf load and reused by every later save, so AssociaControlli(ToWpf) must
    ''' run before any ToObject call.
    ''' </summary>
    Dim ClsObj As LormeTo.CausaleMagazzino

    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)

        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    Private Sub TABE08CAUM_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Gestione Causale Magazzino")
        VerificaCodiceIdentificazione(False)
        ' Passes a fresh, empty CausaleMagazzino, not ClsObj, which is only created further down.
        UC_MenuBar.SetControl(IsInsert, New LormeTo.CausaleMagazzino, False)


        'Imposto la gestione dei pulsanti della toolbar
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        SetComboBox_Tipofattura(ComboTipoFattura)

        ' The key is bound before the fields because AssociaControlli builds ClsObj from KeyCod.
        AssociaControlliKey(GlobalIOMode.ToWpf)
        AssociaControlli(GlobalIOMode.ToWpf)

        ' In edit mode the key cannot be changed, which matches AssociaControlliKey skipping the
        ' key on ToObject.
        If IsInsert = False Then PanelKey.IsEnabled = False
        If IsFormPermit(Name) = False Then btnOk.Visibility = Windows.Visibility.Hidden

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If FSave() = False Then Exit Sub
        ' Publishes the saved code in a shared global for the caller once the save has succeeded.
        GBL_W_CODICE_MODIFICATO = TxtCod.Text
        Me.DialogResult = True
    End Sub

    Function FSave(Optional ChiediConferma As Boolean = True) As Boolean

        If Conv(TxtCod.Text) = "" Then
            Wpf_MessageBox("Inserire il codice")
            Return False
        End If

        AssociaControlliKey(GlobalIOMode.ToObject)
        ' The key is read first so that the existence check and Salva both see the code typed in
        ' insert mode.
        Return AssociaControlli(GlobalIOMode.ToObject, ChiediConferma)

    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' The key is bound on every load, but on save only in insert mode; in edit mode KeyCod
        ' keeps its constructor value.
        If Direction = GlobalIOMode.ToWpf Or IsInsert = True Then
            BindControl(Direction, KeyCod, TxtCod, 2)
        End If
    End Sub

    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean

        If Direction = GlobalIOMode.ToWpf Then ClsObj = New LormeTo.CausaleMagazzino(KeyCod)


        If Direction = GlobalIOMode.ToObject Then
            ' Loaded separately from ClsObj only to test Exist, so the overwrite warning reflects
            ' the stored record rather than the edited one.
            Dim ClsObjC As New LormeTo.CausaleMagazzino(KeyCod)

            If ChiediConferma = True Then
                Dim scrivi As String
                scrivi = Traduci("Si vuole salvare la registrazione ?")
                If IsInsert = True Then
                    If ClsObjC.Exist = True Then
                        scrivi = ""
                        scrivi += Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(KeyCod) & vbCrLf
                        scrivi += Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                ' The default button is No; any answer other than Yes leaves through Exit
                ' Function, which returns False and skips Salva.
                If Wpf_MessageBox(scrivi, Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Else
                    Exit Function
                End If
            End If
        End If

        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbCrLf _
                        & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

        BindControl(Direction, ClsObj.Descri, TxtDescri, 30, , "TA_DESCRI")


        BindControl(Direction, ClsObj.Carico, CheckBoxCarico, , , "TA_CARICO")
        BindControl(Direction, ClsObj.Scarico, CheckBoxScarico, , , "TA_SCARICO")

        BindControl(Direction, ClsObj.VENDITA, CheckBoxVendita, , , "TA_VENDITA")
        BindControl(Direction, ClsObj.VALORIZZAZIONE, CheckBoxValorizzazione, , , "TA_VALORIZZAZIONE")

        BindControl(Direction, ClsObj.TIPOFATTURA_GENERATA, ComboTipoFattura, 2, , "TA_TIPOFATTURA_GENERATA")

        BindControl(Direction, ClsObj.SERIE, TxtSerie, 1, , "TA_SERIE")
        BindControl(Direction, ClsObj.TipoDocumento, TxtTipoDoc, 20, , "TA_TIPODOCUMENTO")
        BindControl(Direction, ClsObj.Modulo, TxtModulo, 10, , "TA_MODULO")
        BindControl(Direction, ClsObj.ModuliAlternativi, TextModuliAlternativi, , , "TA_MODULI_ALTERNATIVI")

        If Direction = GlobalIOMode.ToObject Then
            Dim lErrNum As Integer = 0
            ' The typed code is passed to Salva, and any error number above zero makes the save
            ' report failure.
            lErrNum = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text))
            If lErrNum > 0 Then Return False
        End If

        ' Runs after both load and save, so the menu bar always holds the current object.
        UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function

    Function FPrint() As Boolean
        ' Printing saves first, asking only in insert mode. If the save fails, nothing is printed
        ' and False is returned.
        If FSave(IsInsert) = True Then
            ClsObj.Print("Base")
            Return True
        Else

        End If
    End Function

    Sub EliminaRecord()
        ' In insert mode this takes the key from TxtCod; a fresh object is then built for that
        ' key, replacing the edited one.
        AssociaControlliKey(GlobalIOMode.ToObject)
        ClsObj = New LormeTo.CausaleMagazzino(KeyCod)
        Dim lErrNum As Integer = ClsObj.Elimina(KeyCod, True)

        ' On failure the window stays open and shows the object's error; on success it closes with
        ' True.
        If lErrNum > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If

    End Sub


End Class
