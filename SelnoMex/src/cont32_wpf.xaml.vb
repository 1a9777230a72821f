' Collects the parameters for printing the VAT registers and the period liquidation, shows the
' figures carried over from the previous liquidation, and passes everything to
' Liquidazione.Stampa_Registri when the menu bar raises FGo. Picking a liquidation date runs
' DataLiq_DateChanged, which asks Liquidazione.GetDateLiquidazione for the period dates. It then
' loads the row, page and amount counters from a Liquidazione built on the previous liquidation
' date, and finally runs the Calcola* methods. Those methods fill the suspended-VAT and
' cash/document-date difference boxes through Contab_StampeElenchi. OldDataLiq and
' VerificareIvaSosp are shared state that keep these steps from repeating or running before the
' dates are set. Some options are kept between sessions as string values in the current user's
' registry.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup

Partial Public Class VatRegistersWindow
    ''' <summary>
    ''' Last liquidation date handled by DataLiq_DateChanged, which ignores a repeat of the same
    ''' date. The 1900 start value differs from the #1/1/2000# placeholder, so the first seeding
    ''' call in the Loaded handler always goes through.
    ''' </summary>
    Dim OldDataLiq As Date = #1/1/1900#
    ''' <summary>
    ''' While False, the three Calcola* methods return at once. DataLiq_DateChanged clears it while
    ''' the dates are being set and sets it again once the carried-forward values are loaded, or
    ''' once loading them fails.
    ''' </summary>
    Dim VerificareIvaSosp As Boolean = True
    ''' <summary>
    ''' Copied into LabelNoteProgr on load and each time ChkStaProva changes state, so the label
    ''' goes back to this text before the Unchecked handler may override it.
    ''' </summary>
    Dim wNoteProgr As String = ""

    ''' <summary>
    ''' The menu bar controls and both selection panels stay hidden until CONT32_WPF_Loaded has set
    ''' defaults and loaded the dates; the panels are shown at its end.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Visibility.Hidden
        PanelTipoSta.Visibility = Visibility.Hidden
    End Sub

    Private Sub CONT32_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Stampa Registri IVA", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard_Print, Nothing, "")
        ' Handlers are attached before the dates are seeded. If setting DateValue also raises
        ' DateChanged, the OldDataLiq guard turns the second call for the same date into a no-op.
        AddHandler DateTimeDataLiq.DateChanged, AddressOf DataLiq_DateChanged
        AddHandler DateTimeDaData.DateChanged, AddressOf DaData_DateChanged
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_ListWiewVentilazione.Selection_Click_NRiga, AddressOf LVVen_Selection_Click_NRiga
        AddHandler UC_ListWiewVentilazione.Row_KeyManagement, AddressOf LVVen_Row_KeyManagement

        LabelNoteProgr.Text = wNoteProgr
        txtIVAACred_Compensazione.Text = "0"
        TextPlafond.Text = "0"
        txtImponDaSosp.Text = "0"
        txtIVADaSosp.Text = "0"
        txtImponPerCassa.Text = "0"
        txtIVAPerCassa.Text = "0"
        txtImponVsFattPerCassa.Text = "0"
        txtIVAVsFattPerCassa.Text = "0"

        ' The cash-VAT setting takes precedence over liquidation by document date. When neither is
        ' set, the labels keep their XAML text.
        If Gea.GetGBL_GESTIONE_IVAXCASSA Then
            LabelDiffLiqIVA1.Text = "INCASSATO da Fatt.con IVA PER CASSA"
            LabelDiffLiqIVA2.Text = "PAGATO su Fatt.con IVA PER CASSA"
        ElseIf Gea.GetGBL_LIQIVAxDATADOC Then
            LabelDiffLiqIVA1.Text = "Diff. su Liq.IVA per Data Doc."
            LabelDiffLiqIVA2.Text = LabelDiffLiqIVA1.Text
        Else
        End If

        ' #1/1/2000# is a placeholder. For this date DataLiq_DateChanged only runs
        ' GetDateLiquidazione on the three pickers and then leaves the Try early. That skips the
        ' carried-forward load and leaves VerificareIvaSosp False, so the Calcola* methods do
        ' nothing until the call below.
        DateTimeDataLiq.DateValue = #1/1/2000#
        DataLiq_DateChanged(DateTimeDataLiq.DateValue)
        ' The previous liquidation date is shown for reference only; DataLiq_DateChanged sets it,
        ' and it selects which saved liquidation supplies the carried-forward values.
        DateTimeDataLiqPrec.IsEnabled = False

        ChkRegVen.IsChecked = True
        ChkRegAcq.IsChecked = True
        Try
            ' Reads the "True"/"False" string that FGo writes. Any other value, a missing key or a
            ' read error leaves the box unchecked.
            Dim Wrk As String = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT32_ChkRegCorr", Nothing)
            If Wrk = "True" Then
                ChkRegCorr.IsChecked = True
            End If
        Catch ex As Exception
        End Try
        ChkStaLiq.IsChecked = True
        Try
            Dim Wrk As String = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT32_ChkVerProt", Nothing)
            If Wrk = "True" Then
                ChkVerProt.IsChecked = True
            End If
        Catch ex As Exception
        End Try
        ChkSalvaDatiLiq.IsChecked = True
        ChkStaProva.IsChecked = True
        ' Restores the interest percentage last saved by FGo, defaulting to "0"; this read has no
        ' Try around it.
        TxtPercImpostaTrim.Text = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT32_IMPOSTATRIM", "0")

        ' Second call, with the date now in DateTimeDataLiq after the placeholder call. It loads
        ' the carried-forward values, sets VerificareIvaSosp back to True and runs the
        ' calculations.
        DataLiq_DateChanged(DateTimeDataLiq.DateValue)

        ' Default number of rows per page, passed to Liquidazione.MaxRigheDaStamparePerPagina in
        ' FGo.
        TxtRighePerPagina.Text = "95"

        TextTotCorrPerVentilazione.Text = "0"
        ' The ventilation grid holds one row per VAT rate (IVA) with its purchase percentage
        ' (PERC). With sorting off, the displayed rows stay in table order, which
        ' LVVen_Row_KeyManagement relies on when it turns a 1-based row number into a table index.
        UC_ListWiewVentilazione.SetControl(Nothing, False, True, "AllowInsDel", "", Nothing, 24)
        UC_ListWiewVentilazione.AllowSort = False
        UC_ListWiewVentilazione.AddColumn("IVA", 60, "Aliq.IVA", GetType(System.Single), True, "", Nothing, Nothing, "", True)
        UC_ListWiewVentilazione.AddColumn("PERC", 60, "% Acquisti", GetType(System.String), True, "", Nothing, Nothing, "", True)
        UC_ListWiewVentilazione.table.Rows.Clear()

        ' Tooltips are built only when the global tooltip option is on. Every text goes through
        ' Traduci for the current language.
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelDate.ToolTip = Traduci("La data di liquidazione corrisponde solitamente all'ultimo giorno del mese (o del trimestre)", GlobalLanguage.Current, True, True, False) & vbCrLf & Traduci("La data di liquidazione precedente viene riconosciuta come quella con data maggiore tra tutte quelle già stampate", GlobalLanguage.Current, True, True, False) & vbCrLf & Traduci("La data di inizio periodo è il giorno successivo alla data di liquidazione precedente", GlobalLanguage.Current, True, True, False)
            PanelProgr.ToolTip = Traduci("Progressivi derivati dalla stampa dei Registri del periodo precedente" & vbCrLf &
                                         "I dati sono stati salvati durante la stampa precedente ma possono essere modificati dall'operatore" & vbCrLf &
                                         "La prima stampa dell'anno non riporta i progressivi ma riparte da zero", GlobalLanguage.Current, True, True, True)
            PanelProgr2.ToolTip = Traduci("Progressivi derivati dalla stampa dei Registri del periodo precedente" & vbCrLf &
                                         "I dati sono stati salvati durante la stampa precedente ma possono essere modificati dall'operatore" & vbCrLf &
                                         "La prima stampa dell'anno non riporta i progressivi ma riparte da zero", GlobalLanguage.Current, True, True, True)

            Dim WrkContab_StampeElenchi_ToolTip As String = Traduci("Le funzioni di stampa riportano l'elenco degli importi associati ai relativi documenti", GlobalLanguage.Current, True, True, False) & vbCrLf &
                                                            Traduci("Anche se non obbligatorio, si consiglia di eseguire la stampa, verificarne il contenuto e allegarla ai registri IVA", GlobalLanguage.Current, True, True, False)

            PanelDiffIVASosp.ToolTip = Traduci("Imponibile e IVA incassati nel periodo derivati da fatture con IVA in Sospensione" & vbCrLf &
                                         WrkContab_StampeElenchi_ToolTip, GlobalLanguage.Current, True, True, False)
            If Gea.GetGBL_GESTIONE_IVAXCASSA Then
                PanelDiffLiqIVA1.ToolTip = Traduci("Imponibile e IVA del periodo derivati da fatture con IVA per cassa", GlobalLanguage.Current, True, True, False) & vbCrLf &
                                            Traduci("Il calcolo viene eseguito in base a quanto indicato nelle scadenze pagate/incassate", GlobalLanguage.Current, True, True, False) & vbCrLf &
                                            WrkContab_StampeElenchi_ToolTip
                PanelDiffLiqIVA2.ToolTip = PanelDiffLiqIVA1.ToolTip
            ElseIf Gea.GetGBL_LIQIVAxDATADOC Then
                PanelDiffLiqIVA1.ToolTip = Traduci("Differenze Imponibile/IVA per Liquidazione IVA", GlobalLanguage.Current, True, True, False) & vbCrLf &
                                            Traduci("verranno escluse (valore negativo) le fatture registrate nel periodo ma con data documento precedente", GlobalLanguage.Current, True, True, False) & vbCrLf &
                                            Traduci("ed incluse (valore positivo) le fatture con data documento compresa nel periodo ma registrate successivamente", GlobalLanguage.Current, True, True, False) & vbCrLf &
                                            WrkContab_StampeElenchi_ToolTip
                PanelDiffLiqIVA2.ToolTip = PanelDiffLiqIVA1.ToolTip
            Else
            End If

            PanelVentilazione.ToolTip = Traduci("La ventilazione è una semplificazione utilizzabile solo da alcune tipologie di aziende", GlobalLanguage.Current, True, True, False) & vbCrLf &
                                        Traduci("Determina la ripartizione delle aliquote IVA sulle vendite dei corrispettivi in riferimento alla ripartizione IVA degli acquisti", GlobalLanguage.Current, True, True, False)

            Dim ToolTipRegistro As String = Traduci("Consente di stampare solo alcuni registri IVA (Vendite, Acquisti, Corrispettivi)", GlobalLanguage.Current, True, True, False) & vbCrLf &
                                            Traduci("Il calcolo dei valori di liquidazione viene determinato in modo corretto anche se non si esegue la stampa di alcuni registri", GlobalLanguage.Current, True, True, False)
            ChkRegVen.ToolTip = ToolTipRegistro
            ChkRegAcq.ToolTip = ToolTipRegistro
            ChkRegCorr.ToolTip = ToolTipRegistro

            ChkStaLiq.ToolTip = ToolTipRegistro
            ChkVerProt.ToolTip = Traduci("Consente la verifica della numerazione progressiva dei numeri protocollo sulle fatture di acquisto", GlobalLanguage.Current, True, True, False)
            ChkSalvaDatiLiq.ToolTip = Traduci("Salva i totali del periodo di liquidazione per consentire la stampa del riepilogo delle liquidazioni", GlobalLanguage.Current, True, True, False) & vbCrLf &
                                      Traduci("Se tutte le fatture del periodo sono inserite è consigliato salvare i totali anche se si tratta di una stampa di prova", GlobalLanguage.Current, True, True, False)
            ChkStaProva.ToolTip = Traduci("La stampa non in prova segna come definitivi i movimenti di prima nota riportati sul registro" & vbCrLf &
                                      "Ogni modifica successiva a questi movimenti è possibile solo con l'opzione 'Salta controli di Validazione'" & vbCrLf &
                                      "Una stampa non in prova poò essere rieseguita anche in caso di modifiche successive", GlobalLanguage.Current, True, True, True)
        End If

        ' The Funzioni menu is added before the panels become visible, so the window appears
        ' complete.
        CreaBarraMenu()

        PanelSel.Visibility = Visibility.Visible
        PanelTipoSta.Visibility = Visibility.Visible
    End Sub

    Private Sub CONT32_WPF_Closing(Sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    End Sub

    ''' <summary>
    ''' Builds the Funzioni menu. The two lambdas adapt the parameterless RiepilogoLiqudazioni and
    ''' Print_XMLTrimastrale to the click handler signature, while GestioneLiquidazioni already has
    ''' that signature.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim MenuF As MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)
        MenuF.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Liquidazioni", AddressOf GestioneLiquidazioni, "Imoney.png", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        MenuF.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa Riepilogo Liquidazioni IVA", Sub(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) RiepilogoLiqudazioni(), "Registri.png", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        MenuF.Items.Add(GlobalF35.Wpf_SetMenuItem("Comunica Liquidazioni IVA (XML)", Sub(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Print_XMLTrimastrale(), "ExpXML.png", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        UC_MenuBar.AddMenu(MenuF)
    End Sub

    ''' <summary>
    ''' Runs when the menu bar raises FGo. Only an invalid PREMIUM date or a start date after the
    ''' liquidation date stops the print; every other check inside the Try just shows a warning and
    ''' goes on.
    ''' </summary>
    Public Sub FGo()
        Dim DataLiq As Date = DateTimeDataLiq.DateValue
        If Not GeaPRM.IsValidDateFunction(DataLiq.Date) Then Messaggio("Data di Liquidazione non compatibile con codice funzioni PREMIUM", "", True, False, False) : Exit Sub

        If DateTimeDataLiq.DateValue.Date < DateTimeDaData.DateValue.Date Then
            Messaggio("La Data di Inizio Periodo non può essere maggiore della Data di Liquidazione (o data Fine Periodo)", "", True, False, False)
            Exit Sub

        End If

        Try
            ' Warning only: the liquidation date is compared with UltimoDelMese for its own month
            ' and year.
            If DateTimeDataLiq.DateValue.Date <> UltimoDelMese(Month(DateTimeDataLiq.DateValue.Date), Year(DateTimeDataLiq.DateValue.Date)) Then
                Messaggio(Traduci("Attenzione !!", GlobalLanguage.Current, True, True, False) & vbCrLf &
                          Traduci("La data liquidazione non è l'ultimo giorno del mese", GlobalLanguage.Current, True, True, False), "", True, False, False)
            End If
            If DateTimeDaData.DateValue.Date.Day <> 1 Then
                Messaggio(Traduci("Attenzione !!", GlobalLanguage.Current, True, True, False) & vbCrLf &
                          Traduci("La data inizio periodo non è il primo giorno del mese", GlobalLanguage.Current, True, True, False), "", True, False, False)
            End If

            Dim JustTrim As Boolean = False
            Dim DiffMesi As Integer
            ' DiffMesi holds a count of days. For example, 1 Jan to 31 Jan gives 30 (monthly), 1
            ' Feb to 28 Feb gives 27 (monthly), and 1 Jan to 31 Mar gives 89 (quarterly, JustTrim
            ' set). Both ranges are exclusive: 26–34 and 86–94.
            DiffMesi = DateDiff(DateInterval.Day, DateTimeDaData.DateValue.Date, DateTimeDataLiq.DateValue.Date)
            Dim MesiValido As Boolean = False
            If DiffMesi > 25 And DiffMesi < 35 Then
                MesiValido = True
            End If
            If DiffMesi > 85 And DiffMesi < 95 Then
                MesiValido = True : JustTrim = True
            End If
            If Not MesiValido Then
                Messaggio(Traduci("Attenzione !!", GlobalLanguage.Current, True, True, False) & " " & Traduci("Liquidazione non mensile/trimestrale", GlobalLanguage.Current, True, True, False), "", True, False, False)
            End If
            ' A positive interest percentage triggers a warning when the period is not recognised
            ' as quarterly, or when it is quarterly and ends in December. The print still goes
            ' ahead.
            If Conv(TxtPercImpostaTrim.Text, VariantType.Single, "") > 0 Then
                If JustTrim = False Then
                    Messaggio(Traduci("Attenzione !!", GlobalLanguage.Current, True, True, False) & " " & Traduci("Gli Interessi non sono dovuti per la Liquidazione IVA mensile", GlobalLanguage.Current, True, True, False), "", True, False, False)
                Else
                    If Month(DateTimeDataLiq.DateValue.Date) = 12 Then
                        Messaggio(Traduci("Attenzione !!", GlobalLanguage.Current, True, True, False) & " " & Traduci("Gli Interessi non sono dovuti per la Liquidazione IVA del 4' trimestre", GlobalLanguage.Current, True, True, False), "", True, False, False)
                    End If
                End If
            End If

        Catch ex As Exception
        End Try


        '------------------------------------
        Dim Conferma As Boolean = True
        ' Wait cursor for the whole print; it is reset at the end of FGo.
        Me.Cursor = System.Windows.Input.Cursors.Wait

        ' Packs the ventilation grid into one text with one line per row in the form
        ' IVA<tab>PERC<CRLF]. For example, rows (22, 60) and (10, 40) give "22\t60\r\n10\t40\r\n".
        ' This is the same tab-separated layout BTNTOTAL_CalcolaVentilazione_Click reads with
        ' CampoMemoRigaColonna.
        Dim WrkDati As String = ""
        For Each watRow As System.Data.DataRow In UC_ListWiewVentilazione.table.Rows
            Dim wIVA As Single = Conv(watRow.Item("IVA"), VariantType.Single, "")
            Dim wPERC As Single = Conv(watRow.Item("PERC"), VariantType.Single, "")
            WrkDati &= wIVA & vbTab
            WrkDati &= wPERC & vbCrLf
        Next

        ' Saved as strings, so the Loaded handler can compare them with "True" in the next
        ' session.
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT32_ChkRegCorr", Conv(ChkRegCorr.IsChecked, VariantType.String, ""))
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT32_ChkVerProt", Conv(ChkVerProt.IsChecked, VariantType.String, ""))
        ' The percentage is saved unless it is 0 on a December liquidation. A zero entered for
        ' December therefore leaves the saved value in place; for example, a saved 1 stays 1.
        If Conv(TxtPercImpostaTrim.Text, VariantType.Single, "") = 0 And Month(DateTimeDataLiq.DateValue.Date) = 12 Then
        Else
            Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT32_IMPOSTATRIM", TxtPercImpostaTrim.Text)
        End If

        Dim wLiq As Liquidazione
        wLiq = New Liquidazione(DateTimeDataLiq.DateValue.Date, True, Nothing, Nothing)
        wLiq.MaxRigheDaStamparePerPagina = Conv(TxtRighePerPagina.Text, VariantType.Integer, "")
        wLiq.StampaDiProva = Conv(ChkStaProva.IsChecked, VariantType.Boolean, "")
        wLiq.SalvaDatiLiq = Conv(ChkSalvaDatiLiq.IsChecked, VariantType.Boolean, "")

        ' Only the credit less the amount entered as used in compensation reaches Stampa_Registri;
        ' for example, 1500 − 400 = 1100.
        Dim wImposComp As Double = Conv(txtIVAACred.Text, VariantType.Double, "") - Conv(txtIVAACred_Compensazione.Text, VariantType.Double, "")

        ' Every value is read back from the text boxes, so any edit the user made to the
        ' carried-forward counters or amounts is what gets printed, not the values
        ' DataLiq_DateChanged loaded.
        wLiq.Stampa_Registri(DateTimeDaData.DateValue, ChkRegVen.IsChecked.Value, ChkRegAcq.IsChecked.Value, ChkRegCorr.IsChecked.Value, ChkStaLiq.IsChecked.Value, ChkVerProt.IsChecked.Value, Conv(TxtULTPAG_REGIVAVEN.Text, VariantType.Integer, ""), Conv(TxtULTPAG_REGIVAACQ.Text, VariantType.Integer, ""), Conv(TxtULTPAG_REGIVACORR.Text, VariantType.Integer, ""),
                             Conv(TxtULTRIGA_REGIVAVEN.Text, VariantType.Integer, ""), Conv(TxtULTRIGA_REGIVAACQ.Text, VariantType.Integer, ""), Conv(TxtULTRIGA_REGIVACORR.Text, VariantType.Integer, ""),
                             Conv(txtIVAADeb.Text, VariantType.Double, ""), Conv(wImposComp, VariantType.Double, ""), Conv(TxtAcconto.Text, VariantType.Double, ""), Conv(TxtPercImpostaTrim.Text, VariantType.Single, ""),
                             Conv(txtImponDaSosp.Text, VariantType.Double, ""), Conv(txtIVADaSosp.Text, VariantType.Double, ""), Conv(TextPlafond.Text, VariantType.Double, ""), Conv(TextNote.Text, VariantType.String, ""),
                             UC_MenuBar.ProgressBar1, Conv(txtImponPerCassa.Text, VariantType.Double, ""), Conv(txtIVAPerCassa.Text, VariantType.Double, ""), Conv(txtImponVsFattPerCassa.Text, VariantType.Double, ""), Conv(txtIVAVsFattPerCassa.Text, VariantType.Double, ""),
                             Conv(TextTotCorrPerVentilazione.Text, VariantType.Double, ""), WrkDati, Conv(TextULTPAGINE_SEZVEN.Text, VariantType.String, ""), Conv(TextULTPAGINE_SEZACQ.Text, VariantType.String, ""), Conv(TextULTPAGINE_SEZCORR.Text, VariantType.String, "")
                            )

        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Chooses the period dates for a new liquidation date and reloads everything that depends on
    ''' them. Calls for an unchanged date return at once.
    ''' </summary>
    Private Sub DataLiq_DateChanged(ByVal Data As Date)
        If Data = OldDataLiq Then Exit Sub
        OldDataLiq = Data

        Try
            ' Cleared so that DaData_DateChanged, if GetDateLiquidazione changes the start date,
            ' does not recalculate with half-set dates.
            VerificareIvaSosp = False

            Dim wLiq As Liquidazione
            ' This instance, built on a fixed date, is used only to call GetDateLiquidazione on
            ' the three pickers' dates.
            wLiq = New Liquidazione(#1/31/2000#, False, Nothing, Nothing)
            wLiq.GetDateLiquidazione(DateTimeDataLiq.DateValue, DateTimeDaData.DateValue, DateTimeDataLiqPrec.DateValue)
            ' The placeholder date stops here. The window is not disabled yet, and
            ' VerificareIvaSosp stays False.
            If Data = #1/1/2000# Then Exit Sub

            ' Disabled while the previous liquidation is read; re-enabled at the end of the
            ' method.
            Me.IsEnabled = False
            ' Built on the previous liquidation date; its properties supply every carried-forward
            ' value below.
            wLiq = New Liquidazione(DateTimeDataLiqPrec.DateValue, False, Nothing, Nothing)

            ' A period starting on 1 January restarts the row and page counters at 0 and blanks
            ' the section page fields. Credit, debit, plafond and advance are still loaded from
            ' the previous liquidation.
            If DateTimeDaData.DateValue.Day = 1 And DateTimeDaData.DateValue.Month = 1 Then
                TxtULTRIGA_REGIVAVEN.Text = "0"
                TxtULTRIGA_REGIVAACQ.Text = "0"
                TxtULTRIGA_REGIVACORR.Text = "0"
                TxtULTPAG_REGIVAVEN.Text = "0"
                TxtULTPAG_REGIVAACQ.Text = "0"
                TxtULTPAG_REGIVACORR.Text = "0"
                TextULTPAGINE_SEZVEN.Text = ""
                TextULTPAGINE_SEZACQ.Text = ""
                TextULTPAGINE_SEZCORR.Text = ""
            Else
                TxtULTRIGA_REGIVAVEN.Text = Conv(wLiq.ULTRIGA_REGIVAVEN, VariantType.String, "")
                TxtULTRIGA_REGIVAACQ.Text = Conv(wLiq.ULTRIGA_REGIVAACQ, VariantType.String, "")
                TxtULTRIGA_REGIVACORR.Text = Conv(wLiq.ULTRIGA_REGIVACORR, VariantType.String, "")
                TxtULTPAG_REGIVAVEN.Text = Conv((wLiq.ULTPAG_REGIVAVEN), VariantType.String, "")
                TxtULTPAG_REGIVAACQ.Text = Conv((wLiq.ULTPAG_REGIVAACQ), VariantType.String, "")
                TxtULTPAG_REGIVACORR.Text = Conv((wLiq.ULTPAG_REGIVACORR), VariantType.String, "")
                TextULTPAGINE_SEZVEN.Text = Conv((wLiq.ULTPAGINE_SEZVEN), VariantType.String, "")
                TextULTPAGINE_SEZACQ.Text = Conv((wLiq.ULTPAGINE_SEZACQ), VariantType.String, "")
                TextULTPAGINE_SEZCORR.Text = Conv((wLiq.ULTPAGINE_SEZCORR), VariantType.String, "")
            End If

            txtIVAACred.Text = Conv((wLiq.IVAACREDITO), VariantType.String, "")
            txtIVAADeb.Text = Conv((wLiq.IVAADEBITO), VariantType.String, "")
            TextPlafond.Text = Conv((wLiq.PLAFOND_ART8C), VariantType.String, "")
            TxtAcconto.Text = Conv((wLiq.ACCONTO), VariantType.String, "")

            ' Turned back on before the calculations so they actually run. The suspended-VAT
            ' totals are always recalculated; the two difference totals only when cash VAT or
            ' document-date liquidation is active.
            VerificareIvaSosp = True
            CalcolaIncassiIvaSosp()
            If Gea.GetGBL_GESTIONE_IVAXCASSA Or Gea.GetGBL_LIQIVAxDATADOC Then
                CalcolaDifferenzeLiqIva_Attive()
                CalcolaDifferenzeLiqIva_Passive()
            End If

        Catch ex As Exception
            ' Restored on failure as well, so later date changes still trigger the calculations;
            ' the error is shown and the method goes on to re-enable the window.
            VerificareIvaSosp = True
            Messaggio(ex.Message, "", True, False, False)
        End Try

        ' This is reached after a reported exception too, so the window is never left disabled.
        Me.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Recalculates the period totals for a new start date. Dates before 2000 are ignored, and
    ''' while VerificareIvaSosp is False the three calls return at once.
    ''' </summary>
    Public Sub DaData_DateChanged(ByVal Data As Date)
        If Data.Year < 2000 Then Exit Sub
        CalcolaIncassiIvaSosp()
        If Gea.GetGBL_GESTIONE_IVAXCASSA Or Gea.GetGBL_LIQIVAxDATADOC Then
            CalcolaDifferenzeLiqIva_Attive()
            CalcolaDifferenzeLiqIva_Passive()
        End If
    End Sub

    ''' <summary>
    ''' Runs the suspended-VAT collections list without printing (first argument False) over start
    ''' date to liquidation date, and copies its taxable and VAT totals into the two text boxes.
    ''' </summary>
    Public Sub CalcolaIncassiIvaSosp()
        If Not VerificareIvaSosp Then Exit Sub

        Dim WrkIni As Date = CDate(Conv(DateTimeDaData.DateValue, VariantType.Date, ""))
        Dim WrkFin As Date = CDate(Conv(DateTimeDataLiq.DateValue, VariantType.Date, ""))
        Dim Contab_StampeElenchi As Contab_StampeElenchi = New Contab_StampeElenchi
        Contab_StampeElenchi.IncassoFattIVASosp_Stampa(False, WrkIni, WrkFin, True, False)
        txtImponDaSosp.Text = Conv(Contab_StampeElenchi.CalcoloIVASOSP_Impon, VariantType.String, "")
        txtIVADaSosp.Text = Conv(Contab_StampeElenchi.CalcoloIVASOSP_Imposta, VariantType.String, "")
    End Sub

    ''' <summary>
    ''' Same pattern for the sales-side differences. The totals come from the same CalcoloIVASOSP_*
    ''' properties of a fresh Contab_StampeElenchi and go to the cash-VAT boxes.
    ''' </summary>
    Public Sub CalcolaDifferenzeLiqIva_Attive()
        If Not VerificareIvaSosp Then Exit Sub

        Dim WrkIni As Date = CDate(Conv(DateTimeDaData.DateValue, VariantType.Date, ""))
        Dim WrkFin As Date = CDate(Conv(DateTimeDataLiq.DateValue, VariantType.Date, ""))
        Dim Contab_StampeElenchi As Contab_StampeElenchi = New Contab_StampeElenchi
        Contab_StampeElenchi.StampaRegIva_DifferenzeLIQIVA_FattAttive(False, WrkIni, WrkFin, True, False)
        txtImponPerCassa.Text = Conv(Contab_StampeElenchi.CalcoloIVASOSP_Impon, VariantType.String, "")
        txtIVAPerCassa.Text = Conv(Contab_StampeElenchi.CalcoloIVASOSP_Imposta, VariantType.String, "")
    End Sub

    ''' <summary>
    ''' Same pattern for the purchase-side differences, filling the boxes for purchase invoices.
    ''' </summary>
    Public Sub CalcolaDifferenzeLiqIva_Passive()
        If Not VerificareIvaSosp Then Exit Sub

        Dim WrkIni As Date = CDate(Conv(DateTimeDaData.DateValue, VariantType.Date, ""))
        Dim WrkFin As Date = CDate(Conv(DateTimeDataLiq.DateValue, VariantType.Date, ""))
        Dim Contab_StampeElenchi As Contab_StampeElenchi = New Contab_StampeElenchi
        Contab_StampeElenchi.StampaRegIva_DifferenzeLIQIVA_FattPassive(False, WrkIni, WrkFin, True, False)
        txtImponVsFattPerCassa.Text = Conv(Contab_StampeElenchi.CalcoloIVASOSP_Impon, VariantType.String, "")
        txtIVAVsFattPerCassa.Text = Conv(Contab_StampeElenchi.CalcoloIVASOSP_Imposta, VariantType.String, "")
    End Sub

    ''' <summary>
    ''' Opens the liquidation management window, always passing #1/1/2000#.
    ''' </summary>
    Private Sub GestioneLiquidazioni(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ALRINO.FormGestioneLiquidazioni(#1/1/2000#)
    End Sub

    ''' <summary>
    ''' A row click maps to GlobalManagementFunction.None, for which LVVen_Row_KeyManagement changes
    ''' nothing.
    ''' </summary>
    Public Sub LVVen_Selection_Click_NRiga(ByVal NRiga As Integer)
        LVVen_Row_KeyManagement(Global.ClsB_Base.Global.GlobalManagementFunction.None, NRiga)
    End Sub

    ''' <summary>
    ''' Riga is the 1-based row number as text; NRow is its 0-based table index. Add appends an
    ''' empty row, and Del calls DataRow.Delete on that index. Conversion or index errors are
    ''' swallowed and the grid is left as it was.
    ''' </summary>
    Public Sub LVVen_Row_KeyManagement(ByVal Funct As Global.ClsB_Base.Global.GlobalManagementFunction, ByVal Riga As String)
        Try
            Dim NRow As Integer = Conv(Riga, VariantType.Integer, "") - 1
            Select Case Funct
                Case Global.ClsB_Base.Global.GlobalManagementFunction.Add
                    UC_ListWiewVentilazione.table.Rows.Add()
                Case Global.ClsB_Base.Global.GlobalManagementFunction.None
                Case Global.ClsB_Base.Global.GlobalManagementFunction.Del
                    Dim R2 As System.Data.DataRow = UC_ListWiewVentilazione.table.Rows(NRow)
                    UC_ListWiewVentilazione.table.Rows(NRow).Delete()
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the ventilation grid with the percentages calculated for the current period. The
    ''' result text has one row per line, with rate and percentage in tab-separated columns 1 and 2;
    ''' N lines give N grid rows.
    ''' </summary>
    Private Sub BTNTOTAL_CalcolaVentilazione_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BTNTOTAL_CalcolaVentilazione.Click
        Dim Contab_StampeElenchi As New Contab_StampeElenchi
        Dim Wrk As String = Contab_StampeElenchi.VentilazioneIVA_CalcolaPercentuale(CDate(Conv(DateTimeDaData.DateValue, VariantType.Date, "")), CDate(Conv(DateTimeDataLiq.DateValue, VariantType.Date, "")))

        UC_ListWiewVentilazione.table.Rows.Clear()

        Dim i As Integer
        Dim N As Integer = NRigheCampoMemo(Wrk)
        For i = 1 To N
            Dim dtrNew As DataRow = UC_ListWiewVentilazione.table.NewRow
            dtrNew.Item("IVA") = Conv(CampoMemoRigaColonna(Wrk, i, 1, vbTab), VariantType.Single, "")
            dtrNew.Item("PERC") = Conv(CampoMemoRigaColonna(Wrk, i, 2, vbTab), VariantType.Single, "")
            UC_ListWiewVentilazione.table.Rows.Add(dtrNew)
        Next
    End Sub

    ''' <summary>
    ''' Prints the suspended-VAT collections list for the same period as CalcolaIncassiIvaSosp
    ''' (first argument True) without touching the text boxes.
    ''' </summary>
    Private Sub BTNPRINT16_IncassiIVASosp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BTNPRINT16_IncassiIVASosp.Click
        Dim Conferma As Boolean = True

        Dim WrkIni As Date = CDate(Conv(DateTimeDaData.DateValue, VariantType.Date, ""))
        Dim WrkFin As Date = CDate(Conv(DateTimeDataLiq.DateValue, VariantType.Date, ""))
        Me.Cursor = System.Windows.Input.Cursors.Wait
        Dim Contab_StampeElenchi As Contab_StampeElenchi = New Contab_StampeElenchi
        Contab_StampeElenchi.IncassoFattIVASosp_Stampa(True, WrkIni, WrkFin, True, False)
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Prints the sales-side difference list that CalcolaDifferenzeLiqIva_Attive totals.
    ''' </summary>
    Private Sub BTNPRINT16_IncassiIVAPerCassa_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BTNPRINT16_IncassiIVAPerCassa.Click
        Dim Conferma As Boolean = True

        Dim WrkIni As Date = CDate(Conv(DateTimeDaData.DateValue, VariantType.Date, ""))
        Dim WrkFin As Date = CDate(Conv(DateTimeDataLiq.DateValue, VariantType.Date, ""))
        Me.Cursor = System.Windows.Input.Cursors.Wait
        Dim Contab_StampeElenchi As Contab_StampeElenchi = New Contab_StampeElenchi
        Contab_StampeElenchi.StampaRegIva_DifferenzeLIQIVA_FattAttive(True, WrkIni, WrkFin, True, False)
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Prints the purchase-side difference list that CalcolaDifferenzeLiqIva_Passive totals.
    ''' </summary>
    Private Sub BTNPRINT16_PagamIVAPerCassap_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BTNPRINT16_PagamIVAPerCassap.Click
        Dim Conferma As Boolean = True

        Dim StaBloccata As Boolean = True
        Dim WrkIni As Date = CDate(Conv(DateTimeDaData.DateValue, VariantType.Date, ""))
        Dim WrkFin As Date = CDate(Conv(DateTimeDataLiq.DateValue, VariantType.Date, ""))
        Me.Cursor = System.Windows.Input.Cursors.Wait
        Dim Contab_StampeElenchi As Contab_StampeElenchi = New Contab_StampeElenchi
        Contab_StampeElenchi.StampaRegIva_DifferenzeLIQIVA_FattPassive(True, WrkIni, WrkFin, True, False)
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Back to a trial print: saving the liquidation totals becomes optional again, and the
    ''' checkbox keeps whatever state it had.
    ''' </summary>
    Private Sub ChkStaProva_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkStaProva.Checked
        LabelNoteProgr.Text = wNoteProgr
        ChkSalvaDatiLiq.IsEnabled = True
    End Sub

    ''' <summary>
    ''' A final print always saves the liquidation totals and locks that option. If the period
    ''' starts on 1 January, the label warns that section page numbers restart, matching the
    ''' blanking done in DataLiq_DateChanged.
    ''' </summary>
    Private Sub ChkStaProva_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkStaProva.Unchecked
        LabelNoteProgr.Text = wNoteProgr
        Dim WrkDate As Date = CDate(Conv(DateTimeDaData.DateValue, VariantType.Date, ""))
        If WrkDate.Day = 1 And WrkDate.Month = 1 Then
            LabelNoteProgr.Text = "I Num.Pag. dei sezionali saranno azzerati"
        End If
        ChkSalvaDatiLiq.IsChecked = True
        ChkSalvaDatiLiq.IsEnabled = False
    End Sub

    ''' <summary>
    ''' SetLIQIVA is called on the window after LanciaWindow returns.
    ''' </summary>
    Private Sub Print_XMLTrimastrale()
        Dim Wnd As New SpesometroWindow
        GlobForm.LanciaWindow(Wnd, True, "")
        Wnd.SetLIQIVA()
    End Sub

    ''' <summary>
    ''' Opens the VAT liquidation summary window through the shared LanciaWindow helper.
    ''' </summary>
    Private Sub RiepilogoLiqudazioni()
        Dim Wnd As New VatSummaryWindow
        GlobForm.LanciaWindow(Wnd, True, "")
    End Sub
End Class
