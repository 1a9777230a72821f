' Lists inventories in a window, filtered by a date range and an optional warehouse, and opens a
' management dialog for a new or selected record. On load the window wires menu-bar and list
' events, fills the extraction-type combo and sets default filter values. It then either fills the
' grid at once or leaves it waiting. FGo builds the WHERE clause with ComponiSELEZ and passes it
' to an Inventario object, which fills the list with inventory rows or line rows depending on the
' combo. A dialog that closes with True triggers a refresh.
Imports System.Windows

Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_BaseUC
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor
Imports GarroNor.ALRINO


Public Class InventoryListWindow

    ''' <summary>
    ''' Column list used only when loading inventory rows, not line rows.
    ''' </summary>
    Dim SoloCampi() As String = {"MM_COD", "MM_DATA", "MM_MAGAZ", "AN_ANAG.AN_RAGSOC", "MM_DIFFERENZA_INVENTARIALE"}
    ''' <summary>
    ''' Readable description of the current filter, rebuilt on each ComponiSELEZ call, such as "dal
    ''' &lt;from&gt; al &lt;to&gt;, Magaz. &lt;code&gt;".
    ''' </summary>
    Dim Tipo_Estrazione As String = ""

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Visibility.Collapsed
    End Sub

    Private Sub MAGA49_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Elenco Inventari", True)
        GeaForm.VerificaCodiceIdentificazione()
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager)

        AddHandler UC_MenuBar.FGo, AddressOf Me.FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord

        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ComboBoxTipoEstr.Items.Clear()
        ComboBoxTipoEstr.Items.Add(Traduci("Inventari"))
        ComboBoxTipoEstr.Items.Add(Traduci("Righe"))
        ComboBoxTipoEstr.SelectedIndex = 0

        SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino")

        ' A profile limited to one warehouse fixes its code in the filter and disables the
        ' selector, so every query adds MM_MAGAZ = that code.
        If Profili_VisualizzaSoloMagaz() <> "" Then
            LinkTableMagaz.TxtCod.Text = Profili_VisualizzaSoloMagaz()
            LinkTableMagaz.IsEnabled = False
        End If
        ' The default range starts the day after GBL_DATACH_MAGAZ and ends on 31 December of the
        ' current year.
        DateTimeDaDataDoc.DateValue = GBL_DATACH_MAGAZ.AddDays(1)
        DateTimeADataDoc.DateValue = Conv("31/12/" & Now.Year.ToString, VariantType.Date)

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
        End If
        PanelSel.Visibility = Visibility.Visible

        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            ' The first automatic load passes False, so the collection manager is not loaded.
            FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    Sub FNewRecord()
        GestioneRecord("", True)
    End Sub
    Sub FOpenRecord()

        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As System.Data.DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If


    End Sub
    Public Sub LV_Selection_Click(DRV As System.Data.DataRowView)
        Dim Codice As String = ""
        Try
            Codice = Conv(DRV("MM_COD"), VariantType.String)

        Catch ex As Exception
            ' Reading the code lands here when it fails, most often when the MM_COD column is not among the user's
            ' visible columns.
            Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
            Return

        End Try

        Try
            GestioneRecord(Codice, False)
        Catch ex As Exception
            Messaggio(ex.Message)
        End Try

    End Sub
    Sub GestioneRecord(ByVal Codice As String, ByVal IsInsert As Boolean)

        Dim FRM As New InventoryManagementWindow(Codice, IsInsert)
        FRM.Owner = Me
        ' ShowDialog returns a nullable Boolean, and only True reloads. With inventory rows
        ' selected, ReloadDataSetOnly routes the reload to LoadGridWpf_ReloadDataSet.
        If FRM.ShowDialog() Then
            FGo(False, True)
        End If
    End Sub

    Function ComponiSELEZ() As String
        Dim Ris As String

        ' "0 = 0" lets every later condition start with AND. BETWEEN includes both dates, and a
        ' start after the end matches no rows.
        Ris = "WHERE 0 = 0"

        Ris = Ris & " AND MM_DATA BETWEEN " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date))
        Ris = Ris & " AND " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date))
        Tipo_Estrazione = ""
        Tipo_Estrazione += "dal " + Conv(DateTimeDaDataDoc.DateValue, VariantType.String)
        Tipo_Estrazione += " al " + Conv(DateTimeADataDoc.DateValue, VariantType.String)

        Dim Str As String = LinkTableMagaz.TxtCod.Text
        If Str <> "" Then
            Ris = Ris & " AND MM_MAGAZ = " & CSQL(Str, ConvSQL.Stringa)
            Tipo_Estrazione += ", Magaz. " + Conv(Str, VariantType.String)
        End If


        Ris += " ORDER BY MM_DATA DESC"

        Return Ris
    End Function
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        Dim BS As New Inventario("", False, Nothing)


        Dim SELEZ As String = ComponiSELEZ()



        ' Any choice other than the translated "Inventari" label, in practice "Righe", takes the
        ' line-row path, which ignores both optional arguments.
        If ComboBoxTipoEstr.SelectedItem <> Traduci("Inventari") Then


            BS.RefreshListView_Righe_FixedColumn(UC_ListWiew, SELEZ)

            UC_ListWiew.SetGrigliaAttiva()

        Else

            If ReloadDataSetOnly Then
                BS.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi, Nothing, "")
            Else
                BS.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager)
            End If


        End If
    End Sub

End Class
