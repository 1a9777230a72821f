' Provides a requirements-calculation window: loading sets defaults for the warehouse, the
' extraction date and a wide from/to date range, then hides the grid and adds a "Funzioni" menu.
' The menu bar's FGo event runs RefreshRequirements, which can recompute requirements after
' confirmation and then always reloads the grid for the number in txtNumero. The first refresh
' also adds a grid context-menu item that shows committed and ordered quantities for the selected
' row. Generating purchase orders is refused unless the grid is visible.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports Global_Base = ClsB_Base.[Global]

''' <summary>
''' Interaction logic for Prod12_WPF.xaml
''' </summary>
Partial Public Class RequirementsWindow

    Private Tipo_Estrazione As String = ""
    ''' <summary>
    ''' Guards the context-menu item so that repeated refreshes add it to UC_ListWiew only once.
    ''' </summary>
    Private MenuImpegnatoAggiunto As Boolean = False

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()

    End Sub

    Private Sub PROD12_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Calcolo Fabbisogno (OBSOLETO)", True)
        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing)

        ' The Go action of the menu bar is the only route into RefreshRequirements shown here.
        AddHandler UC_MenuBar.FGo, AddressOf RefreshRequirements

        Gea.TemporaryExtractForm_Lock(Me.Name)

        ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino", "", True, True)
        ' Preselects the global default warehouse code, which RefreshRequirements passes on when
        ' recomputing.
        LinkTableMagaz.TxtCod.Text = Gea.GBL_MAGAZ

        DateTimeDataEstr.DateValue = Global_Base.Conv(Now(), VariantType.Date)
        CheckBoxEstrai.IsChecked = True
        CheckBoxDistBase.IsChecked = True

        ' The from/to range runs from 1901 to 2100, so by default it does not narrow the
        ' calculation by date.
        DateTimeDaDataCons.DateValue = Global_Base.Conv("01/01/1901", VariantType.Date)
        DateTimeADataCons.DateValue = Global_Base.Conv("31/12/2100", VariantType.Date)

        CreaBarraMenu()

        '...inizializzazioni griglia
        UC_ListWiew.Visibility = Visibility.Hidden

    End Sub

    Sub CreaBarraMenu()

        Dim m1 As MenuItem
        Dim Visible As Boolean = True

        m1 = GlobalF35.Wpf_SetMenuItem("Funzioni")

        '...genera Ordine per i fornitori
        m1.Items.Add(GlobalF35.Wpf_SetMenuItem("Genera Ordini di Acquisto", AddressOf GeneraOrdFor))

        UC_MenuBar.AddMenu(m1)

    End Sub

    Sub GeneraOrdFor(sender As Object, e As EventArgs)

        Dim lObjGeaMsg As String

        ' Comparisons evaluate left to right, so this reads as (Visibility = Visible) = False and
        ' is true whenever the grid is hidden or collapsed.
        If UC_ListWiew.Visibility = Visibility.Visible = False Then
            Call Global_Base.Messaggio("Per procedere deve essere visualizzata la griglia del fabbisogno")
            Exit Sub
        End If

        '...richiesta di conferma

        lObjGeaMsg = ""
        lObjGeaMsg &= Global_Base.Traduci("Saranno generati gli ordini a fornitore per i prodotti non disponibile a magazzino") & Chr(13) & Chr(10)
        lObjGeaMsg &= Global_Base.Traduci("L'ordine verrà emesso solo per gli articoli che hanno un fornitore abituale") & Chr(13) & Chr(10)
        lObjGeaMsg &= Global_Base.Traduci("Si vuole procedere ?") & Chr(13) & Chr(10)

        ' Button2 (No) is the default, so pressing Enter cancels; any answer other than Yes exits
        ' without generating orders.
        If GlobalF35.Wpf_MessageBox(lObjGeaMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Me.Cursor = System.Windows.Input.Cursors.Wait '...attendere

        ' The number typed in txtNumero is converted to Long and passed as the identifier whose
        ' requirements drive order generation, the same value used to load the grid.
        Call ALRINO_Prod.CalcolaFabbisogno_GeneraOrdiniAcquisto(Global_Base.Conv(txtNumero.Text, VariantType.Long))

        Me.Cursor = Nothing

        '...end waiting
        Call Global_Base.Messaggio("Ordini di acquisto generati correttamente")

    End Sub

    Sub RefreshRequirements()

        Dim lObjGeaMsg As String
        Dim M1 As MenuItem
        Dim lObjOrdineCli As OrdineClienti

        lObjOrdineCli = New OrdineClienti(Nothing, False, Nothing, Nothing, Nothing, Nothing)

        '...estrazione del Fabbisogno e Regola codici
        If CheckBoxEstrai.IsChecked = True Then

            lObjGeaMsg = ""
            lObjGeaMsg &= Global_Base.Traduci("Sarà ricalcolato il fabbisogno e la disponibilità al") & " " & Global_Base.Conv(DateTimeDataEstr.DateValue.Date, VariantType.String) & Chr(13) & Chr(10)
            lObjGeaMsg &= Global_Base.Traduci("Se questa operzione è appena stata eseguita si consiglia di non ripeterla") & Chr(13) & Chr(10)
            lObjGeaMsg &= Global_Base.Traduci("L'operazione potrebbe durare alcuni minuti") & Chr(13) & Chr(10)
            lObjGeaMsg &= Global_Base.Traduci("Si vuole procedere ?") & Chr(13) & Chr(10)

            ' Declining skips only the recalculation; execution falls through and the grid is
            ' still reloaded from the previously computed data.
            If GlobalF35.Wpf_MessageBox(lObjGeaMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then

                Me.Cursor = System.Windows.Input.Cursors.Wait '...attendere

                '...estrazione del Fabbisogno
                Call ALRINO_Prod.UCWPF_SLV_CalcolaFabbisogno(Me.DateTimeDataEstr.DateValue, Me.DateTimeDaDataCons.DateValue, Me.DateTimeADataCons.DateValue, Me.LinkTableMagaz.TxtCod.Text, Me.CheckBoxDistBase.IsChecked, 0, Me.UC_MenuBar.ProgressBar1)

                Me.Cursor = Nothing
                '...end waiting

            End If

        End If

        '...caricamento griglia con fab calcolato
        Call ALRINO_Prod.UCWPF_SLV_CalcolaFabbisogno2ListView(Me.UC_ListWiew, Global_Base.Conv(Me.txtNumero.Text, VariantType.Long))

        '...inserimento del menu per visualizzare l'impegnato da OC
        If Not MenuImpegnatoAggiunto Then
            M1 = New MenuItem
            M1.Header = Global_Base.Traduci("Visualizza Impegnato da Ordini Clienti / Ordinato Fornitori")
            ' The lambda drops the sender and event arguments because VisuaImpegnato reads the
            ' selection straight from the grid.
            AddHandler M1.Click, Sub() Call VisuaImpegnato()
            UC_ListWiew.AddContextMenu(M1)
            MenuImpegnatoAggiunto = True
        End If

    End Sub

    Sub VisuaImpegnato()

        Dim lObjOC_ART As String
        Dim lObjOC_VAR As String
        Dim lObjGeaMsg As String
        Dim lObjMaga As Maga
        Dim lObjGEAQTA As GEA_Quantita
        Dim lObjRow As System.Data.DataRowView


        Try

            ' If no row is selected, lObjRow is Nothing and the next line throws. The Catch
            ' then shows the error message.
            lObjRow = Me.UC_ListWiew.ListView1.SelectedItem
            ' Each grid row is expected to expose an OC_ART column holding the article code used
            ' to build the Maga object.
            lObjOC_ART = Global_Base.Conv(lObjRow.Item("OC_ART"), VariantType.String)

            lObjOC_VAR = ""
            ' The OC_VAR variant column is read only when variants are enabled globally; otherwise
            ' the variant stays an empty string.
            If Gea.GBL_VARIANTI Then
                lObjOC_VAR = Global_Base.Conv(lObjRow.Item("OC_VAR"), VariantType.String)
            End If

            lObjMaga = New Maga(lObjOC_ART, False, False, Nothing, Nothing, Nothing)

            lObjGeaMsg = "Articolo : " & Global_Base.Conv(lObjMaga.Codice, VariantType.String) & " " & Global_Base.Conv(lObjMaga.Descri, VariantType.String) & Chr(13) & Chr(10)

            ' The variant line is added only for a non-empty variant, so articles without variants
            ' show just article, committed and ordered lines.
            If Global_Base.Conv(lObjOC_VAR, VariantType.String) <> "" Then
                lObjGeaMsg &= "Variante : " & Global_Base.Conv(lObjOC_VAR, VariantType.String) & Chr(13) & Chr(10)
            End If

            ' Committed and ordered quantities are both queried up to 31 December 2100, with an
            ' empty second argument, and both are shown in the article's first unit of measure.
            lObjGEAQTA = lObjMaga.GetImpegnato_GEAQTA(lObjOC_VAR, "", #12/31/2100#)
            lObjGeaMsg &= "Impegnato : " & Global_Base.Conv(lObjGEAQTA.Qta, VariantType.String) & " " & Global_Base.Conv(lObjMaga.UnMis1, VariantType.String) & Chr(13) & Chr(10)

            lObjGEAQTA = lObjMaga.GetOrdinato_GEAQTA(lObjOC_VAR, "", #12/31/2100#)
            lObjGeaMsg &= "Ordinato : " & Global_Base.Conv(lObjGEAQTA.Qta, VariantType.String) & " " & Global_Base.Conv(lObjMaga.UnMis1, VariantType.String) & Chr(13) & Chr(10)

            Call Global_Base.Messaggio(lObjGeaMsg)

        Catch ex As Exception
            ' Any failure, including a missing selection or column, is reported as a message
            ' instead of propagating.
            Call Global_Base.Messaggio(ex.Message)
        End Try

    End Sub

End Class
