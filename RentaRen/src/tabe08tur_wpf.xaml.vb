' Edits one shift (Turni) record in a dialog, identified by the key given to the constructor,
' either as a new record (insert mode) or an existing one. On load, the key is shown in TxtCod and
' the record is loaded into the controls. Saving, printing and deleting come from the menu bar or
' the OK button. Save and print go through FSave and AssociaControlli, which copy the controls
' back into the same ClsObj and store it. The dialog closes with DialogResult True after a
' successful save or delete, and False on cancel.
Imports System.Windows.Controls
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_BaseUC
Imports ClsB_Base.Form
Imports GarroNor.GeaForm
Imports LormeTo

Public Class ShiftWindow
    ''' <summary>
    ''' Key of the record being edited; in insert mode it is read back from TxtCod before saving or
    ''' deleting.
    ''' </summary>
    Private KeyCod As String
    Private IsInsert As Boolean
    ''' <summary>
    ''' Record object created by the display pass and written back on save; EliminaRecord replaces
    ''' it with a freshly loaded one.
    ''' </summary>
    Private ClsObj As Turni

    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()
        Me.KeyCod = iKeyCod
        Me.IsInsert = iIsInsert
    End Sub

    Private Sub TABE08TUR_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        SetWindow(Me, "Gestione Turni", True)
        VerificaCodiceIdentificazione()
        UC_MenuBar.SetControl(Me.IsInsert, New Turni, False, Nothing, False)
        'Associazione del gestore degli Events della barra menu con i bottoni
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, Function() FPrint()
        'Associazione campi-controlli
        AssociaControlliKey(GlobalIOMode.OM_Display)
        AssociaControlli(GlobalIOMode.OM_Display, True)
        ' In edit mode the key cannot be changed, which matches AssociaControlliKey reading it
        ' back only when inserting.
        If IsInsert = False Then PanelKey.IsEnabled = False
        If IsFormPermit(Me.Name) = False Then btnOk.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If FSave() = False Then Exit Sub
        ' Leaves the saved code in the shared global before the dialog closes as accepted.
        GBL_W_CODICE_MODIFICATO = TxtCod.Text
        Me.DialogResult = True
    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' An empty code stops the save before any binding, prompt or write.
        If Conv(TxtCod.Text, VariantType.String) = "" Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("Inserire il codice")
            Return False
        End If
        'Associazione campi-controlli
        AssociaControlliKey(GlobalIOMode.OM_Save) 'X Salvataggio e/o Stampa con ENTER da tastiera
        'Associazione campi-controlli
        Return AssociaControlli(GlobalIOMode.OM_Save, ChiediConferma)
    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' Display always fills TxtCod from KeyCod; the save direction runs only when inserting, so
        ' in edit mode the original key is kept.
        If Direction = GlobalIOMode.OM_Display Or Me.IsInsert = True Then
            BindControl(Direction, KeyCod, TxtCod)
        End If
    End Sub

    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        If Direction = GlobalIOMode.OM_Display Then ClsObj = New Turni(KeyCod)
        If Direction = GlobalIOMode.OM_Save Then
            ' This separate object is read only to test whether the key already exists; the loaded
            ' ClsObj is the one that gets saved.
            Dim ClsObjLocal As New Turni(KeyCod)
            If ChiediConferma = True Then
                Dim Msg As String
                Msg = Traduci("Si vuole salvare la registrazione ?")
                If IsInsert = True Then
                    ' Inserting with a key such as T1 that already exists turns the plain
                    ' confirmation into an overwrite warning naming T1.
                    If ClsObjLocal.Exist Then
                        Msg = ""
                        Msg += Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(KeyCod, VariantType.String) + vbNewLine
                        Msg += Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                If Wpf_MessageBox(Msg, Title, System.Windows.Forms.MessageBoxButtons.YesNo, , System.Windows.MessageBoxResult.Yes) <> System.Windows.Forms.DialogResult.Yes Then
                    ' Answering anything but Yes leaves with the default False and saves nothing.
                    Exit Function
                End If
            End If
        End If
        '----Codice ----
        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" + vbNewLine + "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"
        '----Descri ----
        BindControl(Direction, ClsObj.Descri, TxtDescri, , , "La descrizione indicata può comparire sulla stampa dei documenti")
        BindControl(Direction, ClsObj.Ent, TimeEnt, , , "")
        BindControl(Direction, ClsObj.Ent_Taglio, TimeEnt_TAGLIO, , , "")
        BindControl(Direction, ClsObj.Ent_TollDa, TimeEnt_TOLLDA, , , "")
        BindControl(Direction, ClsObj.Ent_TollA, TimeEnt_TOLLA, , , "")

        BindControl(Direction, ClsObj.Usc, TimeUsc, , , "")
        BindControl(Direction, ClsObj.Usc_Taglio, TimeUsc_TAGLIO, , , "")
        BindControl(Direction, ClsObj.Usc_TollDa, TimeUsc_TOLLDA, , , "")
        BindControl(Direction, ClsObj.Usc_TollA, TimeUsc_TOLLA, , , "")

        BindControl(Direction, ClsObj.TettoMax, TxtTettoMax, , , "")
        BindControl(Direction, ClsObj.ArrotInf, TxtArrotInf, , , "")
        BindControl(Direction, ClsObj.Compens_Ent_Usc, CheckBoxCompens_Ent_Usc, , , "")

        '-- Conversione su stringa delle chiave data ........
        If Direction = GlobalIOMode.OM_Save Then
            ' The string copies of the time fields are filled from the values just read back from
            ' the controls.
            ClsObj.Ent_S = ConvOS(ClsObj.Ent)
            ClsObj.Ent_Taglio_S = ConvOS(ClsObj.Ent_Taglio)
            ClsObj.Ent_TollDa_S = ConvOS(ClsObj.Ent_TollDa)
            ClsObj.Ent_TollA_S = ConvOS(ClsObj.Ent_TollA)
            ClsObj.Usc_S = ConvOS(ClsObj.Usc)
            ClsObj.Usc_Taglio_S = ConvOS(ClsObj.Usc_Taglio)
            ClsObj.Usc_TollDa_S = ConvOS(ClsObj.Usc_TollDa)
            ClsObj.Usc_TollA_S = ConvOS(ClsObj.Usc_TollA)
        End If
        If Direction = GlobalIOMode.OM_Save Then
            Dim RetSave As Integer
            RetSave = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String))
            ' A positive result from Salva means the save failed, so the caller keeps the window
            ' open; a result of 0 goes on to True.
            If RetSave > 0 Then
                Return False
            End If
        End If
        ' Reached after display and after a successful save, so the menu bar is linked to the
        ' current ClsObj in both cases.
        UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function

    Function FPrint() As Boolean
        ' The record is saved first, with a prompt only in insert mode, so the print reflects what
        ' is stored; a failed save skips printing and returns False.
        If FSave(IsInsert) = True Then
            ClsObj.Print("Base")
            Return True
        Else
            Exit Function
        End If
    End Function

    Sub EliminaRecord()
        AssociaControlliKey(GlobalIOMode.OM_Save)
        ' The record is reloaded from the key, so unsaved edits in the controls play no part in
        ' the delete.
        ClsObj = New Turni(KeyCod)
        Dim RetDelete As Integer
        RetDelete = ClsObj.Elimina(KeyCod)
        ' A positive result shows the error and keeps the window open; otherwise the dialog closes
        ' as accepted.
        If RetDelete > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If
    End Sub
End Class
