' Builds a window that selects supplier invoices with a nonzero TF_RITACC or TF_RITENASARCO in a
' date range, optionally for one supplier. The Loaded handler sets defaults, links the menu bar's
' FGo event to FGo and adds a print menu. FGo and CertificatoVersamento both build their queries
' on the shared ComponiSELEZ filter and pass them to Contab_StampeElenchi, one to fill the list
' and one to print certificates.
Imports ClsB_Base
Imports LormeTo
Imports GarroNor.ALRINO
Imports GarroNor.GeaForm
Imports ClsB_BaseUC
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.DBFunct

Partial Public Class WithholdingTaxWindow
    Inherits Window

    Dim Tipo_Estrazione As String = ""

    Public Sub New()
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()

        ' The selection panel stays hidden until the Loaded handler has set its defaults, then is
        ' shown at the end of that handler.
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub SCAD15_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Call SetWindow(Me, "Ritenute Professionisti", True, True)

        Call VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(0)

        AddHandler UC_MenuBar.FGo, AddressOf FGo

        Call SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Fornitore", "", True, True, False)

        ' The default range is the whole current year, from 01/01 to 31/12.
        DateTimeDaDataScad.DateValue = CDate(Conv("01/01/" + Now.Year.ToString, VariantType.Date))
        DateTimeADataScad.DateValue = CDate(Conv("31/12/" + Now.Year.ToString, VariantType.Date))

        UC_ListWiew.Visibility = Windows.Visibility.Hidden

        CreaBarraMenu()

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
        End If

        PanelSel.Visibility = Windows.Visibility.Visible

    End Sub

    Sub CreaBarraMenu()
        Dim Ok_Print As Boolean = True

        Dim MI_ST As MenuItem = Wpf_SetMenuItem("Stampe")

        MI_ST.Items.Add(Wpf_SetMenuItem("Certificati di Versamento Ritenute d'Acconto", New RoutedEventHandler(Sub() CertificatoVersamento())))

        Call UC_MenuBar.AddMenu(MI_ST)
    End Sub
    Function ComponiSELEZ(Optional ByVal RAGGRUPPA As Boolean = False) As String
        ' The date condition is grouped in one parenthesis so that its OR cannot escape the
        ' withholding test. A row passes if its payment date is in the range, or it has no payment
        ' date and its invoice date is in the range.
        Dim Selezione As String = "WHERE (TF_RITACC <> 0 OR TF_RITENASARCO <> 0) "

        Selezione = Selezione + " AND (SC_DATAEFFPAG BETWEEN " + CSQL(Conv(DateTimeDaDataScad.DateValue, VariantType.Date), ConvSQL.Data)
        Selezione = Selezione + " AND " + CSQL(Conv(DateTimeADataScad.DateValue, VariantType.Date), ConvSQL.Data)

        ' Example: with the range 01/01 to 31/12, an unpaid invoice dated in March is still
        ' selected through TF_DATAFAT.
        Selezione = Selezione + " OR (SC_DATAEFFPAG IS NULL AND TF_DATAFAT BETWEEN " + CSQL(Conv(DateTimeDaDataScad.DateValue, VariantType.Date), ConvSQL.Data)
        Selezione = Selezione + " AND " + CSQL(Conv(DateTimeADataScad.DateValue, VariantType.Date), ConvSQL.Data) + "))"

        Tipo_Estrazione = ""
        Tipo_Estrazione = Tipo_Estrazione + "dal " + Conv(DateTimeDaDataScad.DateValue, VariantType.String)
        Tipo_Estrazione = Tipo_Estrazione + " al " + Conv(DateTimeADataScad.DateValue, VariantType.String)

        Dim CodClienteAss As String = LinkTableCliFor.TxtCod.Text

        ' An empty supplier code leaves out the supplier condition, so all suppliers are listed.
        If CodClienteAss <> "" Then
            Selezione = Selezione + " AND TF_FORN = " + CSQL(CodClienteAss, ConvSQL.Stringa)
            Tipo_Estrazione = Tipo_Estrazione + ", Cod.Cliente " + Conv(CodClienteAss, VariantType.String)
        End If

        ' Rows with a paid amount of zero are dropped. Rows where the LEFT JOIN found no schedule
        ' entry have NULL here and are kept.
        Selezione += " AND (SC_IMPPAGATO <> 0 OR SC_IMPPAGATO IS NULL) "

        Return Selezione
    End Function
    Sub FGo()

        Cursor = Input.Cursors.Wait
        Dim Sql_Query As String = ""

        ' W_DATASCAD and W_DATAPAG both take SC_DATAEFFPAG. TOTFAT adds taxable amount and tax,
        ' e.g. 1000 + 220 = 1220.
        Sql_Query += "SELECT *, SC_DATAEFFPAG AS W_DATASCAD, SC_DATAEFFPAG AS W_DATAPAG, '' AS W_NUMERO_ES, (TF_IMPONVAL + TF_IMPOSVAL) AS TOTFAT, TF_RITACC AS W_RITACC, TF_RITENASARCO AS W_RITENASARCO FROM FF_TFAT LEFT JOIN SC_SCADENZIARIO ON FF_TFAT.TF_NUMERO = SC_SCADENZIARIO.SC_RIFFATTFORN "

        Sql_Query += ComponiSELEZ(True)

        ' Ordinamento finale
        Sql_Query += " ORDER BY SC_DATAEFFPAG "

        Dim ObjStampeElenchi As New Contab_StampeElenchi
        ' The list is filled by Contab_StampeElenchi and made visible only after the extraction
        ' returns.
        Call ObjStampeElenchi.UCWPF_SLV_EstraiScadenzeRitenuteAcconto(UC_ListWiew, Sql_Query)
        UC_ListWiew.Visibility = Windows.Visibility.Visible

        Cursor = Nothing

    End Sub
    Sub CertificatoVersamento()

        Try

            Dim Ok_Print As Boolean = True

            Dim Sql_Query As String = ""

            Sql_Query += "SELECT * FROM FF_TFAT LEFT JOIN SC_SCADENZIARIO ON FF_TFAT.TF_NUMERO = SC_SCADENZIARIO.SC_RIFFATTFORN "

            Sql_Query += ComponiSELEZ(True)

            ' Ordinamento finale
            Sql_Query += " ORDER BY TF_FORN, TF_DATAFAT "

            ' The printed filter text shows only the date range, even when a supplier code is set.
            Dim Filtri As String = "dal " + Conv(DateTimeDaDataScad.DateValue, VariantType.String) + " al " + Conv(DateTimeADataScad.DateValue, VariantType.String)

            Dim ObjStampeElenchi As New Contab_StampeElenchi
            Call ObjStampeElenchi.Stampa_CertificatoRitenuteAcconto(Sql_Query, Filtri)

        Catch ex As Exception
            ' Any exception from building or printing shows the same generic message.
            Call Messaggio("Operazione fallita")
        End Try

    End Sub


End Class
