' Shows a dialog that loads, saves and deletes one discount and commission record, keyed by a
' Sconti_Chiave (customer or supplier, article type, family, category). The constructor sets
' permissions, connects the menu bar save, exit and delete events, and switches the account lookup
' between sales and purchases. On load, AssociaControlliKey and AssociaControlli copy database
' values into the controls. On save, the key is read back into KeyList first, and then
' AssociaControlli builds a Sconti from that key, asks for confirmation and saves. DialogResult is
' True after a successful save or delete, and False on cancel.
Imports ClsB_BaseUC
Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor.ALRINO
Imports GarroNor.GeaForm

Public Class DiscountManagementWindow
    ''' <summary>
    ''' Shared key for the record; AssociaControlliKey refreshes it from the UI before
    ''' AssociaControlli and EliminaRecord build a Sconti from it.
    ''' </summary>
    Private KeyList As Sconti_Chiave
    Private IsInsert As Boolean
    Private ClsObj As Sconti

    Sub New(ByVal iKeyList As Sconti_Chiave, ByVal iIsInsert As Boolean)
        InitializeComponent()
        KeyList = iKeyList
        IsInsert = iIsInsert
        SetWindow(Me, "Gestione Sconti", True, True)
        VerificaCodiceIdentificazione(False)
        Dim PermitDenied As Boolean = False
        ' Access is denied when the form has no permission or the global price-list update flag is
        ' off; both menu bars receive this flag.
        If IsFormPermit(Me.Name) = False Or GBL_AGGIORNA_LISTINI = False Then PermitDenied = True
        UC_MenuBar.setControl(IsInsert, New Sconti(Nothing), False, , PermitDenied, True, , PermitDenied)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        UC_MenuBarPopup.setControl(False, False, PermitDenied)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        Dim TipoCliFor As String = "Cliente"
        LabelTipo.Text = "VENDITE"
        ' Purchase price lists point the account lookup at suppliers; every other type uses
        ' customers.
        If KeyList.Tipo = Global.LormeTo.GEA_TipoListino.Acquisti Then
            TipoCliFor = "Fornitore"
            LabelTipo.Text = "ACQUISTI"
        End If
        SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, TipoCliFor, , True, True)

        SetComboBox_TipoArt(ComboTipoArt)
        SetComboBox_Famiglia(ComboFamiglia)
        SetComboBox_Categoria(ComboCategoria)

        If GetGBL_NASCONDI_SCONTO_1() Then TextSc1.Visibility = Windows.Visibility.Hidden
        If GetGBL_NASCONDI_SCONTO_2() Then TextSc2.Visibility = Windows.Visibility.Hidden
        If GetGBL_NASCONDI_SCONTO_3() Then TextSc3.Visibility = Windows.Visibility.Hidden
        If GBL_PROVVIGIONI = False Then PanelProvv.Visibility = Windows.Visibility.Hidden
        LabelNote.Text = Traduci("Valori Sconti e Provvigioni : 0 = Lascia quanto indicato su listino base, -1 = Forza valore 0")

        ' In edit mode the key panel is locked so the edited record cannot change identity; ModKey
        ' can unlock it again.
        If IsInsert = False Then PanelKey.IsEnabled = False
        DataUltMod.IsEnabled = False
        If IsFormPermit(Me.Name) = False Or GBL_AGGIORNA_LISTINI = False Then UC_MenuBarPopup.BtnOK.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub LIST02_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Me.AssociaControlliKey(GlobalIOMode.DB_2_UI)
        Me.AssociaControlli(GlobalIOMode.DB_2_UI)
    End Sub

    Public Sub CodCliforChanged(ByVal Cod As String, ByVal DR As System.Data.DataRow)

    End Sub

    Public Sub ModKey()
        PanelKey.IsEnabled = True
    End Sub

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' When editing, UI_2_DB skips the key binding, so KeyList keeps the key the window was
        ' opened with.
        If Direction = GlobalIOMode.DB_2_UI Or IsInsert Then


            BindControl(Direction, KeyList.CliFor, LinkTableCliFor, 5, , "Cliente" & vbCrLf & "Cliente a cui applicare lo sconto (facoltativo)")
            BindControl(Direction, KeyList.TipoArt, ComboTipoArt, 18, , "Tipologia" & vbCrLf & "Tipologia di prodotti a cui applicare lo sconto (facoltativo)")
            BindControl(Direction, KeyList.Famiglia, ComboFamiglia, 18, , "Famiglia" & vbCrLf & "Famiglia di prodotti a cui applicare lo sconto (facoltativo)")
            BindControl(Direction, KeyList.Categ, ComboCategoria, 18, , "Categoria" & vbCrLf & "Categoria di prodotti a cui applicare lo sconto (facoltativo)")
        End If

        Dim Cls As New LormeTo.Sconti(KeyList)


    End Sub


    Public Function AssociaControlli(ByVal Direction As GlobalIOMode) As Boolean
        Dim ClsObj As New Sconti(KeyList)

        If Direction = GlobalIOMode.UI_2_DB Then
            Dim Msg As String = Traduci("Si vuole salvare la registrazione ?")
            If IsInsert Then
                ' When inserting over an existing key, the plain save question becomes an
                ' overwrite warning; the default button is No.
                If ClsObj.Exist Then
                    Msg = ""
                    Msg &= Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & vbCrLf
                    Msg &= Traduci("Si vuole sovrascrivere ?")
                End If
            End If
            If GlobalF35.Wpf_MessageBox(Msg, "Gestione Sconti", Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

            Else
                ' Answering No returns False, so btnOk_Click leaves the window open and nothing is
                ' saved.
                Return False
            End If

        End If
        BindControl(Direction, ClsObj.Pre.Sc1, TextSc1, 0, , "LS_SC1")
        BindControl(Direction, ClsObj.Pre.Sc2, TextSc2, 0, , "LS_SC2")
        BindControl(Direction, ClsObj.Pre.Sc3, TextSc3, 0, , "LS_SC3")
        BindControl(Direction, ClsObj.Pre.ProvvAg, TextProvvAg, 0, , "LS_PROVVAG")
        BindControl(Direction, ClsObj.Pre.ProvvSub, TextProvvSub, 0, , "LS_PROVVSUB")
        ' The last-modified date is only displayed and is never written back.
        If Direction = GlobalIOMode.DB_2_UI Then BindControl(Direction, ClsObj.DataUltMod, DataUltMod)


        If Direction = GlobalIOMode.UI_2_DB Then
            ' A positive result from Salva means the save failed; returning False keeps the dialog
            ' open.
            If ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione) > 0 Then Return False
        End If
        UC_MenuBar.SetClsLink(ClsObj)

        Return True
    End Function

    Public Sub EliminaRecord()
        ' Reads the key from the UI first, because in insert mode the user may have changed it
        ' since load.
        AssociaControlliKey(GlobalIOMode.UI_2_DB)
        Dim ClsObj As New Sconti(KeyList)
        ' A positive result means the delete failed: the error is shown and the window stays open.
        If ClsObj.Elimina() > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        Else
            Me.DialogResult = True
        End If
    End Sub

    Private Sub ComboFamiglia_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        ' Keeps the current category text so it can be restored after the list is rebuilt for the
        ' new family.
        Dim tCat As String = Conv(ComboCategoria.Text, VariantType.String)
        Dim tFam As String = ""

        Try
            ' If there is no selected family, or the value has no text, the error is swallowed and
            ' tFam stays empty.
            tFam = Conv(ComboFamiglia.SelectedValue.text, VariantType.String)
        Catch ex As Exception

        End Try

        LormeTo.Gea.SetComboBox_Categoria(Me.ComboCategoria, tFam)

        Me.ComboCategoria.Text = tCat
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' Disables the window during save to block repeated clicks, then restores its earlier
        ' enabled state whatever the outcome.
        Dim ReEnabled As Boolean = Me.IsEnabled
        Me.IsEnabled = False
        AssociaControlliKey(GlobalIOMode.UI_2_DB)
        Dim Saved As Boolean = AssociaControlli(GlobalIOMode.UI_2_DB)
        Me.IsEnabled = ReEnabled
        If Saved = False Then
            Exit Sub
        End If
        Me.DialogResult = True
    End Sub


End Class
