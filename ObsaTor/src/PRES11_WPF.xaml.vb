Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo

Public Class CollaboratorListWindow
    ''' <summary>
    ''' Column list handed to the grid loaders in FGo; ComponiSELEZ overwrites it with a longer list
    ''' that adds the three deadline columns, and since FGo always calls ComponiSELEZ before
    ''' loading, the grid always receives that longer list.
    ''' </summary>
    Dim SoloCampi As String() = {"AN_COD", "AN_COGNOME", "AN_NOME", "AN_BADGE", "AN_DALRIVIK"}
    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' The filter panel stays hidden until the Loaded handler has filled the combos and dates,
        ' and is made visible again there.
        Me.PanelSel.Visibility = Visibility.Hidden
    End Sub

    Private Sub PRES11_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Elenco Collaboratori", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")
        ' Menu-bar and list events are wired on Loaded, so Go, New and Open route to FGo,
        ' FNewRecord and FOpenRecord, and a row click routes to LV_Selection_Click.
        AddHandler UC_MenuBar.FGo, AddressOf Me.FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf Me.LV_Selection_Click
        Gea.SetComboBox_Ruolo(ComboRuolo)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK)
        ' When the profile restricts the view to one value, the combo is set to it and locked, so
        ' ComponiSELEZ always adds that AN_DALRIVIK condition.
        If Gea.Profili_VisualizzaSoloDALRIVIK <> "" Then
            Form.SetComboBox_Value(ComboDALRIVIK, Gea.Profili_VisualizzaSoloDALRIVIK)
            ComboDALRIVIK.IsEnabled = False
        End If
        ' The default deadline window runs from a fixed start date to today plus 30 days, so
        ' deadlines due in the coming month are included.
        DateTimeDaDataUltRev.DateValue = Conv("01/01/2021", VariantType.Date)
        DateTimeADataUltRev.DateValue = Now.Date.AddDays(30)
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.Costante, New Dipendente("", False))
        Me.PanelSel.Visibility = Visibility.Visible
        ' Either loads the grid at once, without the collection manager, or leaves it in its
        ' waiting state until the user presses Go.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            Call FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            Me.PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            Me.SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & vbCrLf & Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If
    End Sub
    Sub FNewRecord()
        Call GestioneRecord("", True)
    End Sub
    Sub FOpenRecord()
        ' An index of -1 means no row is selected; otherwise opening follows the same path as
        ' clicking the row.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = CType(UC_ListWiew.ListView1.SelectedItem, DataRowView)
            Call LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub
    Public Sub LV_Selection_Click(DRV As DataRowView)
        Dim Cod As String = ""
        Try
            ' A failure reading AN_COD, for example when that column is not among the displayed
            ' ones, is swallowed and leaves Cod empty, so the message below explains what to
            ' select.
            Try
                Cod = Conv(DRV("AN_COD"), VariantType.String)
            Catch ex As Exception

            End Try
            If Cod = "" Then
                Call Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
                Exit Sub
            End If
            Call GestioneRecord(Cod, False)
        Catch ex2 As Exception
            Call Messaggio(ex2.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Opens the employee window modally, owned by this one, with an empty code for an insert; only
    ''' a True dialog result triggers a dataset-only reload of the grid.
    ''' </summary>
    Sub GestioneRecord(Cod As String, IsInsert As Boolean)
        Dim Riga As New EmployeeWindow(Cod, IsInsert)
        Riga.Owner = Me
        If Riga.ShowDialog() Then
            Call FGo(False, True)
        End If
    End Sub
    ''' <summary>
    ''' Builds the WHERE and ORDER BY clause; starting from "WHERE 0 = 0" lets each filter simply
    ''' append " AND ...". The code and surname ranges apply only when both bounds are filled.
    ''' </summary>
    Function ComponiSELEZ() As String
        SoloCampi = {"AN_COD", "AN_COGNOME", "AN_NOME", "AN_BADGE", "AN_DALRIVIK", "AN_SCADENZA_1", "AN_SCADENZA_2", "AN_SCADENZA_3"}
        Dim SQL As String = "WHERE 0 = 0"
        If Conv(txtDaCod.Text, VariantType.String) <> "" And Conv(txtACod.Text, VariantType.String) <> "" Then
            SQL = SQL & " AND CA_ANAG.AN_COD BETWEEN " & CSQL(Conv(txtDaCod.Text, VariantType.String))
            SQL = SQL & " AND " & CSQL(Conv(txtACod.Text, VariantType.String))
        End If
        If Conv(TxtDaRagSoc.Text, VariantType.String) <> "" And Conv(TxtARagSoc.Text, VariantType.String) <> "" Then
            SQL = SQL & " AND CA_ANAG.AN_COGNOME BETWEEN " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String))
            SQL = SQL & " AND " & CSQL(Conv(TxtARagSoc.Text, VariantType.String))
        End If
        Dim Codi As String = Form.GetComboBox_Value(ComboRuolo, True)
        If Codi <> "" Then
            SQL = SQL & " AND CA_ANAG.AN_RUOLO = " & CSQL(Codi)
        End If
        Codi = Form.GetComboBox_Value(ComboDALRIVIK, True)
        If Codi <> "" Then
            SQL = SQL & " AND CA_ANAG.AN_DALRIVIK = " & CSQL(Codi)
        End If
        Dim DaData As String = CSQL(DateTimeDaDataUltRev.DateValue, ConvSQL.Data)
        Dim AData As String = CSQL(DateTimeADataUltRev.DateValue, ConvSQL.Data)
        Dim SQL_Tipo As String = ""
        ' The deadline conditions are OR-ed inside a group that starts false, so only ticked
        ' checkboxes can match rows.
        SQL_Tipo &= " AND ( 0 = 1  "
        If ChkVisitaMedica.IsChecked Then
            SQL_Tipo &= " or (AN_SCADENZA_1 Between " & DaData & " And " & AData & ") "
        End If
        If ChkDPI.IsChecked Then
            SQL_Tipo &= " or (AN_SCADENZA_2 Between " & DaData & " And " & AData & ") "
        End If
        If ChkPatentino.IsChecked Then
            SQL_Tipo &= " or (AN_SCADENZA_3 Between " & DaData & " And " & AData & ") "
        End If
        SQL_Tipo &= ") "
        ' With no checkbox ticked the group is just " AND ( 0 = 1  ) ", 16 characters, so it is
        ' dropped; any ticked box pushes the length past 20 and the group is appended.
        If SQL_Tipo.Length > 20 Then
            SQL &= SQL_Tipo
        End If

        ' The free SQL text is wrapped in parentheses so that an OR inside it stays within its own
        ' AND term.
        Codi = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If Codi <> "" Then
            SQL = SQL & " AND (" & Codi & ")"
        End If

        SQL = SQL & " ORDER BY CA_ANAG.AN_COGNOME"
        Return SQL
    End Function
    ''' <summary>
    ''' ReloadDataSetOnly is used after a record edit to refresh only the data. ComponiSELEZ runs
    ''' first because it also sets SoloCampi before that list is passed on.
    ''' </summary>
    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        Dim Dip As New Dipendente("", False)
        Dim SELEZ As String = ComponiSELEZ()
        If ReloadDataSetOnly Then
            Dip.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi, Nothing, "")
        Else
            Call Dip.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager, False, Nothing, "")
        End If
    End Sub
#Region "debug new menu"
    ''' <summary>
    ''' Builds a "MyMenu" entry holding one translated item whose click shows an "OK" message.
    ''' </summary>
    Function NuovaVoceMenu() As MenuItem
        Dim lmenu As New MenuItem
        lmenu.Header = "MyMenu"
        Dim lmenuSpese As New MenuItem
        lmenuSpese.Header = Traduci("MyFunct")
        AddHandler lmenuSpese.Click, AddressOf MyFunct
        lmenu.Items.Add(lmenuSpese)
        Return lmenu
    End Function
    Private Sub MyFunct(sender As Object, e As RoutedEventArgs)
        Call Messaggio("OK")
    End Sub
#End Region
End Class
