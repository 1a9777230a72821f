Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_Base.Form
Imports ClsB_Base.DBFunct
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Global
Imports ClsB_Base.Connection
Imports GarroNor
Imports LormeTo
Imports LormeTo.Gea
Imports ClsB_BaseUC

Partial Public Class DiscountListWindow


    ''' <summary>
    ''' Lists discount records in a grid filtered by client/supplier, list type, article type,
    ''' family, category and an optional free SQL condition. It also opens a modal detail window to
    ''' add or edit one record, and applies bulk discount or commission updates to the filtered
    ''' rows. ComponiSELEZ turns the filter controls into a "WHERE … ORDER BY" string and fills the
    ''' ListKey field as it goes. FGo resets ListKey, calls ComponiSELEZ and hands the string, with
    ''' SoloCampi as the column list, to a Sconti instance that fills UC_ListWiew. The edit window
    ''' and both bulk buttons finish by calling FGo(False, True), so only the grid's data set is
    ''' reloaded.
    ''' </summary>
    Private SoloCampi() As String = New String() {"LS_CLIFOR", "AN_ANAG.AN_RAGSOC", "LS_TIPOART", "LS_FAMIGLIA", "LS_CATEG", "LS_SC1", "LS_SC2", "LS_SC3", "LS_PROVVAG", "LS_PROVVSUB"}
    Private SoloCampi_Salva() As String
    Private UltimaForceTableName As String = ""
    Private LoadGridWpf_QueryString As String = "" 'Indica all'utente il comando SQL generato per la raccolta dati temporaneo
    ''' <summary>
    ''' Reset to its default value at each FGo and then filled by ComponiSELEZ with every filter
    ''' value that is set.
    ''' </summary>
    Dim ListKey As Sconti_Chiave
    Dim AccessDenied As Boolean = False

    ''' <summary>
    ''' The selection and bulk-update panels start hidden. Loaded shows PanelSel once the combos are
    ''' filled, and SetPanelAggListino alone decides whether PanelAggListino is shown.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da finestra di progettazione WPF.
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
        PanelAggListino.Visibility = Windows.Visibility.Hidden

    End Sub

    ''' <summary>
    ''' Order matters here: the menu bar is set up before its events are wired, and the combos are
    ''' filled before index 0 is selected. The grid is then loaded, or left waiting, according to
    ''' APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO.
    ''' </summary>
    Private Sub LIST12_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        SetWindow(Me, "Sconti", True, True)
        Call VerificaCodiceIdentificazione(False)
        VENDOR_SITE_HELP_PAGETOVIEW = "LIST12"


        '------------ParentMenuBar-----------------
        'ATTENZIONE deve 'SEMPRE' essere inserito prima di Me.DialogButtonOK.Visibility, ALTRIMENTI IL VISIBLE SETTATO DOPO VIENE RIMESSO A FALSE
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")

        'Eventi standard Menubar
        AddHandler UC_MenuBar.FGo, AddressOf Me.FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord

        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click
        '-----------fine ParentMenuBar---------

        Call Gea.SetComboBox_TipoListino(ComboListino)
        Call GarroNor.ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente/Fornitore", "", True, True, False)
        Call Gea.SetComboBox_TipoArt(ComboTipoArt)
        Call Gea.SetComboBox_Famiglia(ComboFamiglia)
        Call Gea.SetComboBox_Categoria(ComboCategoria, "")

        ComboListino.SelectedIndex = 0 '"VENDITE"
        ' Applies the checkbox's initial state to the bulk-update panel, which the constructor
        ' left hidden.
        SetPanelAggListino()

        ListKey = ListKey.GetKeyDefaultValue()

        ' The text typed here ends up in ComponiSELEZ, where it is wrapped in parentheses and
        ' ANDed with the other filters.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.NonDefinito, New Sconti(Nothing, Nothing))

        ' Tooltips are set only when the global tooltip option is on; otherwise the controls keep
        ' whatever tooltip XAML gives them.
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            'Aiutino per utente base

            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", 98, True, True, False)

            Dim TIP_MsgAgg As String = Traduci("Consente di fare operazioni massive di aggiornamento condizioni", 98, True, True, False) & vbCrLf &
                                       Traduci("Se non si conosce esattamente il funzionamento dei comandi prima di procedere su tutte le registrazioni", 98, True, True, False) & vbCrLf &
                                       Traduci("si consiglia di eseguire l'operazione solo su un piccolo numero di righe filtrandone la ricerca", 98, True, True, False) & vbCrLf &
                                       Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", 98, True, True, False)
            CheckBoxAggListino.ToolTip = TIP_MsgAgg
            PanelAggListino.ToolTip = TIP_MsgAgg


            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", 98, True, True, False) & vbCrLf &
                                          Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", 98, True, True, False)

        End If

        PanelSel.Visibility = Windows.Visibility.Visible

        ' Called with ReloadDataSetOnly = False so the first load goes through LoadGridWpf rather
        ' than the data-set-only reload.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            Me.FGo(False, False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    ''' <summary>
    ''' Builds the key of a grid row. The list type comes from the combo: exactly "ACQUISTI" gives
    ''' Acquisti, any other text (including "VENDITE" or empty) gives Vendite. For each other part,
    ''' the filter control's value is written first and then overwritten by the row's column. If
    ''' reading the row throws (for example, DRV is Nothing or the column is missing), the Catch
    ''' keeps the control's value.
    ''' </summary>
    Public Function GetPKSconti(ByVal DRV As System.Data.DataRowView) As Sconti_Chiave

        GetPKSconti = New Sconti_Chiave
        If ComboListino.Text = "ACQUISTI" Then
            GetPKSconti.Tipo = GEA_TipoListino.Acquisti
        Else
            GetPKSconti.Tipo = GEA_TipoListino.Vendite
        End If

        Try
            GetPKSconti.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
            GetPKSconti.CliFor = Conv(DRV.Item("LS_CLIFOR"), VariantType.String, "")
        Catch ex As Exception
        End Try

        Try
            GetPKSconti.TipoArt = Conv(ComboTipoArt.Text, VariantType.String, "")
            GetPKSconti.TipoArt = Conv(DRV.Item("LS_TIPOART"), VariantType.String, "")
        Catch ex As Exception
        End Try

        Try
            GetPKSconti.Famiglia = Conv(ComboFamiglia.Text, VariantType.String, "")
            GetPKSconti.Famiglia = Conv(DRV.Item("LS_FAMIGLIA"), VariantType.String, "")
        Catch ex As Exception
        End Try

        Try
            GetPKSconti.Categ = Conv(ComboCategoria.Text, VariantType.String, "")
            GetPKSconti.Categ = Conv(DRV.Item("LS_CATEG"), VariantType.String, "")
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' A new record starts from the default key, not from the current filter values.
    ''' </summary>
    Public Sub FNewRecord()

        Dim ListKey_Local As Sconti_Chiave = New Sconti_Chiave
        ListKey_Local = ListKey_Local.GetKeyDefaultValue

        Call GestioneRecord(ListKey_Local, True)

    End Sub
    ''' <summary>
    ''' Opening the selected row takes the same path as clicking it. With no selection
    ''' (SelectedIndex -1), the user is asked to pick a row.
    ''' </summary>
    Public Sub FOpenRecord()

        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim currentItem As DataRowView = UC_ListWiew.ListView1.SelectedItem
            Call LV_Selection_Click(currentItem)
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If


    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)

        Dim ListKeySel As Sconti_Chiave = New Sconti_Chiave
        ListKeySel = GetPKSconti(DRV)

        Call GestioneRecord(ListKeySel, False)

    End Sub

    ''' <summary>
    ''' Shows the detail window modally with this window as owner. DialogResult is a nullable
    ''' Boolean, so the grid is refreshed only when it is True; False or Nothing leaves the grid as
    ''' it was.
    ''' </summary>
    Public Sub GestioneRecord(ByVal PK As Sconti_Chiave, ByVal IsInsert As Boolean)

        Dim CliForForm As DiscountManagementWindow = New DiscountManagementWindow(PK, IsInsert)

        'Setto la finestra proprietaria in modo tale da farla comparire con il medesimo tema e nel giusto posto
        CliForForm.Owner = Me
        CliForForm.ShowDialog()

        'Ricarico i valori tornati dalla gestione
        If CliForForm.DialogResult Then
            Call FGo(False, True)
        End If

    End Sub

    ''' <summary>
    ''' Starting from "WHERE 0 = 0" lets every filter be appended as " AND …" without checking
    ''' whether it is the first. Empty controls add nothing. The list type is always added. Example:
    ''' client "C1" with "ACQUISTI" gives "WHERE 0 = 0 AND LS_CLIFOR = &lt;C1 via CSQL&gt; AND
    ''' LS_TIPO = &lt;Acquisti via CSQL&gt; ORDER BY …".
    ''' </summary>
    Public Function ComponiSELEZ() As String

        ComponiSELEZ = "WHERE 0 = 0"

        Dim CNOME As String = LinkTableCliFor.TxtCod.Text
        If CNOME <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND LS_CLIFOR = " & CSQL(CNOME, ConvSQL.CHAR_CV, False)
            ListKey.CliFor = CNOME
        End If

        If ComboListino.Text = "ACQUISTI" Then
            ComponiSELEZ = ComponiSELEZ & " AND LS_TIPO = " & CSQL(GEA_TipoListino.Acquisti, ConvSQL.give_Intero, False)
            ListKey.Tipo = GEA_TipoListino.Acquisti
        Else
            ComponiSELEZ = ComponiSELEZ & " AND LS_TIPO = " & CSQL(GEA_TipoListino.Vendite, ConvSQL.give_Intero, False)
            ListKey.Tipo = GEA_TipoListino.Vendite
        End If


        CNOME = GetComboBox_Value(ComboTipoArt, True)
        If CNOME <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND LS_TIPOART = " & CSQL(CNOME, ConvSQL.CHAR_CV, False)
            ListKey.TipoArt = CNOME
        End If

        ' Family and category are read from SelectedItem, while article type goes through
        ' GetComboBox_Value.
        CNOME = ComboFamiglia.SelectedItem
        If CNOME <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND LS_FAMIGLIA = " & CSQL(CNOME, ConvSQL.CHAR_CV, False)
            ListKey.Famiglia = CNOME
        End If

        CNOME = ComboCategoria.SelectedItem
        If CNOME <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND LS_CATEG = " & CSQL(CNOME, ConvSQL.CHAR_CV, False)
            ListKey.Categ = CNOME
        End If

        CNOME = Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")

        If CNOME <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND (" & CNOME & ")"
        End If

        ' BtnAggSconti and BtnAggProvv cut the string back at "ORDER BY", so this clause must stay
        ' last.
        ComponiSELEZ = ComponiSELEZ & " ORDER BY LS_CLIFOR, LS_TIPOART, LS_FAMIGLIA, LS_CATEG"


    End Function

    ''' <summary>
    ''' ReloadDataSetOnly = True refreshes only the data set through LoadGridWpf_ReloadDataSet and
    ''' ignores LoadCollectionManager. False does a full LoadGridWpf and passes
    ''' LoadCollectionManager on.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        If AccessDenied Then
            Messaggio("Operazione non consentita", "", True, False, False)
            Close()
            Exit Sub
        End If

        ListKey = ListKey.GetKeyDefaultValue


        Dim SELEZ As String = ComponiSELEZ()

        If SELEZ = "" Then Exit Sub

        Dim SConti_DB As New Sconti(Nothing, Nothing)

        If ReloadDataSetOnly Then
            SConti_DB.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi, Nothing, "")
        Else
            SConti_DB.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager, False, Nothing, "")
        End If

        ' Keeps the SQL that the Sconti instance actually generated, so the user can be shown it.
        LoadGridWpf_QueryString = SConti_DB.LoadGridWpf_QueryString


    End Sub

    Private Sub CheckBoxAggListino_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxAggListino.Unchecked
        SetPanelAggListino()
    End Sub
    Private Sub CheckBoxAggListino_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxAggListino.Checked
        SetPanelAggListino()
    End Sub
    ''' <summary>
    ''' Each time the box is checked, the five value boxes are reset to "0", so old values never
    ''' carry over. The commission button is hidden when GBL_PROVVIGIONI is off.
    ''' </summary>
    Public Sub SetPanelAggListino()
        If CheckBoxAggListino.IsChecked Then
            PanelAggListino.Visibility = Windows.Visibility.Visible
            TxtSc1.Text = "0"
            TxtSc2.Text = "0"
            TxtSc3.Text = "0"

            TxtProvvAg.Text = "0"
            TxtProvvSub.Text = "0"

            If Not GBL_PROVVIGIONI Then BtnAggProvv.Visibility = Windows.Visibility.Hidden
        Else
            PanelAggListino.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    ''' <summary>
    ''' Refills the category combo for the chosen family, then restores the category text typed
    ''' before the refill. If SelectedValue is Nothing, the late-bound .text throws, the Catch
    ''' swallows it, and ValueFami stays "", which is passed to the refill as the family.
    ''' </summary>
    Private Sub ComboFamiglia_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged

        Dim ValueCateg As String = Conv(ComboCategoria.Text, VariantType.String, "")
        Dim ValueFami As String = ""
        Try
            ValueFami = Conv(ComboFamiglia.SelectedValue.text, VariantType.String, "")
        Catch ex As Exception
        End Try

        Call Gea.SetComboBox_Categoria(ComboCategoria, ValueFami)
        ComboCategoria.Text = ValueCateg

    End Sub

    ''' <summary>
    ''' Applies the three discount values to every row matching the current filter, but only after
    ''' the user answers Yes; the default button is No.
    ''' </summary>
    Private Sub BtnAggSconti_Click(sender As Object, e As RoutedEventArgs) Handles BtnAggSconti.Click

        Dim SELEZ As String = ComponiSELEZ()

        If SELEZ = "" Then Exit Sub

        Dim MSG As String = Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", 98, True, True, False) & vbCrLf
        MSG = MSG & Traduci("Stanno per essere modificati gli sconti su tutte le righe visualizzate", 98, True, True, False) & vbCrLf
        MSG = MSG & Traduci("Si vuole procedere ?", 98, True, True, False) & vbCrLf

        If Wpf_MessageBox(MSG, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        ' InStr is 1-based, so Mid(SELEZ, 1, P - 1) keeps everything before "ORDER BY". For
        ' example, if it starts at position 40, characters 1–39 remain, leaving only the WHERE
        ' clause for AggiornaSconti.
        Dim P As Integer = InStr(SELEZ, "ORDER BY")
        If P > 0 Then
            SELEZ = Mid(SELEZ, 1, P - 1)
        End If

        Dim GeaSconti_DB As Sconti = New Sconti(Nothing, Nothing)
        GeaSconti_DB.AggiornaSconti(SELEZ, Conv(TxtSc1.Text, VariantType.Single, ""), Conv(TxtSc2.Text, VariantType.Single, ""), Conv(TxtSc3.Text, VariantType.Single, ""))

        'Recupero gli elementi nella LV
        Call FGo(False, True)

    End Sub

    ''' <summary>
    ''' Same flow as BtnAggSconti, but passes the agent and sub-agent commission boxes to
    ''' AggiornaProvvigioni.
    ''' </summary>
    Private Sub BtnAggProvv_Click(sender As Object, e As RoutedEventArgs) Handles BtnAggProvv.Click

        Dim SELEZ As String = ComponiSELEZ()

        If SELEZ = "" Then Exit Sub

        Dim MSG As String = Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", 98, True, True, False) & vbCrLf
        MSG = MSG & Traduci("Stanno per essere modificate le provvigioni su tutte le righe visualizzate", 98, True, True, False) & vbCrLf
        MSG = MSG & Traduci("Si vuole procedere ?", 98, True, True, False) & vbCrLf
        If Wpf_MessageBox(MSG, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        Dim P As Integer = InStr(SELEZ, "ORDER BY")
        If P > 0 Then
            SELEZ = Mid(SELEZ, 1, P - 1)
        End If

        Dim GeaSconti_DB As Sconti = New Sconti(Nothing, Nothing)
        GeaSconti_DB.AggiornaProvvigioni(SELEZ, Conv(TxtProvvAg.Text, VariantType.Single, ""), Conv(TxtProvvSub.Text, VariantType.Single, ""))

        'Recupero gli elementi nella LV
        Call FGo(False, True)

    End Sub


    ''' <summary>
    ''' Gives access to the list-type combo. The setter replaces the field that ComponiSELEZ and
    ''' GetPKSconti read.
    ''' </summary>
    Public Property ComboBoxListino As ComboBox
        Get
            Return ComboListino
        End Get
        Set(ByVal Value As ComboBox)
            ComboListino = Value
        End Set
    End Property

End Class
