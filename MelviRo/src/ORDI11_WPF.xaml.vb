Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports LormeTo.Gea
Imports GarroNor.ALRINO
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports ClsB_Base.IO
Imports ClsB_Base.Form
Imports ClsB_Base.GlobForm
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC

Partial Public Class OrderListWindow

  ''' <summary>
  ''' Direction filter for the whole window: "A" or "P" limits the list to that direction's order
  ''' types, while "" shows every type. The constructor stores only "A" or "P", and VisuaTutto
  ''' resets it to "". GetWindowTitle, the type combo, ComponiSELEZ, CreaBarraMenu, FGo and the
  ''' editor opened by GestioneRecord all read it.
  ''' </summary>
  Private AttiviPassivi As String = ""

  ''' <summary>
  ''' Columns passed to LoadGridWpf when the extraction type is "Documenti". TO_NUMERO must stay in
  ''' the list because LV_Selection_Click and StampaTuttiDoc read it from the selected rows.
  ''' </summary>
  Private SoloCampi() As String = {"TO_NUMERO", "TO_TIPO_ES", "TO_NUMERO_ES", "TO_DATAORD", "TO_STATO", "TO_TIPO", "TO_CLIFAT", "AN_ANAG.AN_RAGSOC", "TO_RAGSOC", "TO_VSRIF"}
  ''' <summary>
  ''' Column list for the "Righe" extraction. It stays Nothing until FGo first loads that mode in
  ''' full, and is then kept and reused by every later load, including dataset-only reloads.
  ''' </summary>
  Private SoloCampiDetails() As String = Nothing
  ''' <summary>
  ''' Readable summary of the active filters, appended to by ComponiSELEZ. It is cleared only at the
  ''' start of the document-date branch.
  ''' </summary>
  Private Tipo_Estrazione As String = ""

  Public SoloProvvigioni As Boolean = False

  ''' <summary>
  ''' Last values seen for the document-date bounds. The DateChanged handlers compare them with the
  ''' delivery-date bounds to decide whether those bounds still follow the document dates.
  ''' </summary>
  Private UltDataDoc_Da As Date = #1/1/1900#
  Private UltDataDoc_A As Date = #1/1/1900#

  ''' <summary>
  ''' Makes the new-user hint in the Activated handler appear at most once for each window instance.
  ''' </summary>
  Private bVisualizzatoAiutoNuovoUtente As Boolean = False

  Public Sub New(ByVal iAttiviPassivi As String)
    MyBase.New()
    ' Only "A" and "P" are accepted. Any other argument leaves AttiviPassivi empty, so the window
    ' lists both directions.
    Select Case iAttiviPassivi
      Case "A", "P"
        Me.AttiviPassivi = iAttiviPassivi
    End Select
    Me.InitializeComponent()
    ' The menu bar controls and both filter panels stay hidden while loading. The Loaded handler
    ' finishes the setup and shows PanelSel again near its end.
    Me.UC_MenuBar . Loading_HideControls ( )
    PanelSel.Visibility = Visibility.Hidden
    Me.PanelDettagli.Visibility = Windows.Visibility.Hidden
  End Sub

  ''' <summary>
  ''' Builds the caption from AttiviPassivi, for example "A" gives "Elenco Ordini e Offerte ATTIVI".
  ''' An empty value gives the base text alone, which is how VisuaTutto retitles the window.
  ''' </summary>
  Function GetWindowTitle() As String
    GetWindowTitle = "Elenco Ordini e Offerte"
    Select Case Me.AttiviPassivi
      Case "A"
        GetWindowTitle = GetWindowTitle & " ATTIVI"
      Case "P"
        GetWindowTitle = GetWindowTitle & " PASSIVI"
    End Select
  End Function

  ''' <summary>
  ''' All setup happens here rather than in the constructor, in this order: window and menu bar,
  ''' event wiring, combo and link-table filling, default dates, optional panels, menus, and finally
  ''' the first grid load or the waiting state.
  ''' </summary>
  Private Sub ORDI11_WPF_Loaded ( ByVal sender As Object , ByVal e As System . Windows . RoutedEventArgs ) Handles Me . Loaded
    GlobalF35.SetWindow ( Me, GetWindowTitle ( ), True, True )
    GeaForm . VerificaCodiceIdentificazione ( False )
    Me.UC_MenuBar . SetControl ( UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing , "" )
    ' Go, New and Open on the menu bar, and a click on a grid row, all end in FGo or
    ' GestioneRecord.
    AddHandler Me.UC_MenuBar.FGo, AddressOf Me.FGo
    AddHandler Me.UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
    AddHandler Me.UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord
    AddHandler UC_ListWiew.Selection_Click , AddressOf LV_Selection_Click


    ' The mode names are added through Traduci. ComponiSELEZ, FGo, StampaTuttiDoc and the
    ' SelectionChanged handler find the mode by comparing SelectedItem with the same Traduci
    ' calls, so a renamed or added mode must be changed in every one of those places. Index 0,
    ' "Documenti", is the default.
    Me.ComboBoxTipoEstr.Items.Clear()
    Me.ComboBoxTipoEstr.Items.Add([Global].Traduci("Documenti", [Global].GlobalLanguage.Italiano, True, True, False))
    Me.ComboBoxTipoEstr.Items.Add([Global].Traduci("Righe", [Global].GlobalLanguage.Italiano, True, True, False))
    Me.ComboBoxTipoEstr.Items.Add([Global].Traduci("Da Consegnare", [Global].GlobalLanguage.Italiano, True, True, False))
    Me.ComboBoxTipoEstr.Items.Add([Global].Traduci("Tempi Lavoro", [Global].GlobalLanguage.Italiano, True, True, False))
    Me.ComboBoxTipoEstr.SelectedIndex = 0

    ' The order-type combo is filled according to the direction, so a window built with "P" offers
    ' only that direction's types.
    Gea.SetComboBox_TipoOrdine ( Me . ComboTipoOrdine , AttiviPassivi )
    Gea.SetComboBox_CausaleMagaz ( Me . ComboCausale )
    Gea.SetComboBox_StatoOrdine ( Me . ComboStato )

    ' The client/supplier link table supplies both a code and a description. ComponiSELEZ filters
    ' on the code when it is present and falls back to a LIKE on the description.
    ALRINO . SetLinkTables ( Me.LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente/Fornitore", "" , True , True, False )
    LinkTableCliFor.TxtDesc.Background = Brushes.White

    Gea.SetComboBox_Progetto ( Me.ComboProgetto )
    Gea.SetComboBox_Pagamento ( Me.ComboPagam )
    Gea.SetComboBox_CliFor ( Me.ComboAgente , GetGBL_LISTE_TIPOLOGIAANAG_AGENTE ( ) , 0 )

    ALRINO . SetLinkTables ( Me.LinkTableArticolo, GEA_SetLinkTable.Magaz, "Articolo / Da Codice Articolo" , "" , True, True, False )
    LinkTableArticolo.TxtDesc.Background = Brushes.White

    Me.PanelDettagli.Visibility = Windows.Visibility.Hidden

    ' Default lower document date: the first day of the month three months back, for example 1
    ' February when today is 15 May. The assignments that follow override it in order, so the last
    ' matching condition wins: one year back to the day when GetGBL_VARIANTI is set, the first day
    ' of last month for two company-name spellings, or 1 January of this year for another
    ' company-name prefix.
    Me.DateTimeDaDataDoc.DateValue = New Date(Year(Now.AddMonths(-3)), Month(Now.AddMonths(-3)), 1)
    If GetGBL_VARIANTI() Then
      Me.DateTimeDaDataDoc.DateValue = Conv(Now.AddYears(-1), VariantType.Date, "")
    End If
    If InStr(UCase([Global].COMPANY_NAME), "CARGOLINE") > 0 Or InStr(UCase([Global].COMPANY_NAME), "CARGO'LINE") > 0 Then
      Me.DateTimeDaDataDoc.DateValue = New Date(Year(Now.AddMonths(-1)), Month(Now.AddMonths(-1)), 1)
    End If
    If UCase ( Mid ( [Global].GetCOMPANY_NAME ( ) , 1 , 14 ) ) = "LUCA FANTASINI" Then
      Me.DateTimeDaDataDoc.DateValue = CDate ( Conv ( "01/01/" & Year ( Now ) , VariantType.Date, "" ) )
    End If
    ' The upper document date is today. The delivery range runs from one year back to one year
    ' ahead. It is set after the document dates, so it ends with these values whatever the
    ' DateChanged handlers copied into it meanwhile.
    Me.DateTimeADataDoc.DateValue = Conv ( Now , VariantType.Date, "" )
    Me.DateTimeDaDataCons.DateValue = Conv ( Now.AddYears ( -1 ) , VariantType.Date, "" )
    Me.DateTimeADataCons.DateValue = Conv ( Now.AddYears ( 1 ) , VariantType.Date, "" )

    ' "All" adds no evaded or not-evaded condition in ComponiSELEZ.
    Me.RBEvasiTutti.IsChecked = True

    ' Without GBL_AUTOFFICINE the plate panel is collapsed to zero width, and the reference label
    ' and box each grow by 110 to take its space. ComponiSELEZ also skips the plate filter in that
    ' case.
    If GBL_AUTOFFICINE = False Then
      Me.PanelAutoff.Visibility = Windows.Visibility.Hidden
      Me.PanelAutoff.Width = 0
      LabelVsRif.Width = LabelVsRif.Width + 110
      TxtVsRif.Width = TxtVsRif.Width + 110
    End If

    ' Free SQL condition box. ComponiSELEZ appends its TextBase, wrapped in parentheses, to the
    ' WHERE clause.
    Me.SuperTextComandoSQL.SetControl ( UCWPF_SuperText.TypeOfText.ComandoSQL, "", [Global].GlobalFileType.All, New OrdineClienti ( 0 , False , Nothing , Nothing , Nothing , Nothing ) )

    ' The menus are built once, using the AttiviPassivi value fixed at construction.
    CreaBarraMenu ( )

    If GetGBL_MSG_TOOLTIP_SHOW ( ) = True Then
      Me.PanelSel.ToolTip = [Global].Traduci ( "Inserire il valore di filtro sulla selezione" , [Global].GlobalLanguage.Italiano , True , True , False )
      Me.SuperTextComandoSQL.ToolTip = [Global].Traduci ( "Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL" , [Global].GlobalLanguage.Italiano , True , True , False ) & Chr ( 13 ) & Chr ( 10 ) & [Global].Traduci ( "Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice" , [Global].GlobalLanguage.Italiano , True , True , False )
    End If

    Me.PanelSel.Visibility = Windows.Visibility.Visible

    ' With automatic loading the grid is filled at once through a full FGo call. Otherwise it
    ' waits in its idle state until the user presses Go.
    If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
      Me.FGo (False, False )
    Else
      UC_ListWiew . SetGrigliaInAttesa ( )
    End If


  End Sub

  Private Sub ORDI11_WPF_Activated ( ByVal sender As Object , ByVal e As EventArgs ) Handles Me . Activated

    ' The hint is shown only to a new user with no orders at all (GBL_TOTALI_NUMORD below 1), and
    ' only on the first activation, because the flag is set before it is shown.
    If IsNewUserAlriNo ( ) = True Then
      If GBL_TOTALI_NUMORD < 1 Then
        If bVisualizzatoAiutoNuovoUtente = True Then Exit Sub
        bVisualizzatoAiutoNuovoUtente = True
        [Global].ShowInfoHTML ( "WDOC11_I.HTM" , "Per inserire una nuova registrazione premi 'Ctrl-N'" & Chr ( 13 ) & Chr ( 10 ) & "oppure fai click sull'icona qui sopra" , True , 3! , Me.UC_MenuBar.Btn_New )
      End If
    End If

  End Sub

  ''' <summary>
  ''' Builds three menu groups. Some items depend on state read at build time: the NSO import
  ''' appears only for the "A" direction, one import appears only when the company name contains a
  ''' given text, and the size/colour print menu appears only with GBL_TAGLIECOLORI. VisuaTutto does
  ''' not rebuild these menus.
  ''' </summary>
  Sub CreaBarraMenu ( )

    Dim m As MenuItem

    m = GlobalF35 . Wpf_SetMenuItem ( "Importa/Esporta" , Nothing , "" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None )
    m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Importa Documenti" , AddressOf Me . Importa , "Import.png" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
    If Me.AttiviPassivi = "A" Then
      m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Importa File XML Ordini da NSO" , AddressOf Me . ImpOrdiniNSO , "Import.png" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
    End If
    If InStr ( UCase ( [Global].COMPANY_NAME ) , "ZETAMOBILI S" ) > 0 Then
      m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Importa Documenti Poltrona Frau" , AddressOf Me . ImportaOrdiniPoltronaFrau , "Import.png" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
    End If

    m . Items . Add ( New Separator )
    m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Esporta XML" , AddressOf Me . EsportaXML , "ExpXML.png" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
    Me.UC_MenuBar.AddMenu ( m )

    m = GlobalF35 . Wpf_SetMenuItem ( "Documenti" , Nothing , "" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None )
    m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Stampa" , AddressOf Me . StampaTutto , "print.png" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
    m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Archivia" , AddressOf Me . Archivia , "ifolder.png" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
    m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Invio Ordine via E-Mail" , AddressOf Me . InviaEArchivia , "mail.png" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
    m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Invio Ordine via E-Mail (manuale)" , AddressOf Me . PreparaInvioEArchivia , "" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
    m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Mostra tutti i Documenti (Attivi e Passivi)" , AddressOf Me . VisuaTutto , "" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
    Me.UC_MenuBar.AddMenu ( m )

    If GBL_TAGLIECOLORI = True Then
      m = GlobalF35 . Wpf_SetMenuItem ( "Stampe per Taglie/Colori" , Nothing , "" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None )
      m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Stampa Qta da evadere Ordini" , AddressOf Me . StampaOrdiniPerTaglia , "" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
      m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Stampa Qta da evadere Ordini Attivi" , AddressOf Me . StampaOrdiniPerTaglia_C , "" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
      m . Items . Add ( GlobalF35 . Wpf_SetMenuItem ( "Stampa Qta da evadere Ordini Passivi" , AddressOf Me . StampaOrdiniPerTaglia_F , "" , "" , Nothing , Nothing , "" , ModifierKeys.None , Key.None ) )
      Me.UC_MenuBar.AddMenu ( m )
    End If

  End Sub

  Sub FNewRecord ( )
    ' Number 0 with IsInsert True opens an empty editor for a new document.
    GestioneRecord ( 0 , True )
  End Sub

  ''' <summary>
  ''' Opens the row selected in the grid by the same path as a row click. Without a selection it
  ''' only shows a message.
  ''' </summary>
  Sub FOpenRecord ( )
    Dim DRV As DataRowView
    If UC_ListWiew.ListView1 . SelectedIndex >= 0 Then
      DRV = UC_ListWiew.ListView1.SelectedItem
      Me.LV_Selection_Click ( DRV )
    Else
      [Global].Messaggio ( "Selezionare la riga da gestire" , "" , True , False , False )
    End If
  End Sub

  ''' <summary>
  ''' Finds the header number of the clicked row and opens it. "Documenti" rows carry TO_NUMERO and
  ''' row-based extractions carry DO_NUMERO. Each lookup is tried on its own with its failure
  ''' swallowed, so a view with either column works, and DO_NUMERO wins when both are present.
  ''' </summary>
  Sub LV_Selection_Click ( ByVal DRV As System.Data.DataRowView )

    Dim Numero As Long = 0

    Try

      Try
        Numero = Conv ( DRV ( "TO_NUMERO" ) , VariantType.Long , "" )
      Catch ex As Exception
      End Try

      Try
        Numero = Conv ( DRV ( "DO_NUMERO" ) , VariantType.Long , "" )
      Catch ex As Exception
      End Try

      ' Zero means neither column was in the view, or its value converted to 0, so the user is
      ' told to add the #ID column instead of an empty record being opened.
      If Numero = 0 Then
        [Global].Messaggio ( "Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione " , "" , True , False , False )
        Exit Sub
      End If

      GestioneRecord ( Numero , False )

    Catch ex As Exception
      [Global].Messaggio( [Global] . Traduci("Operazione fallita", [Global].GlobalLanguage.Italiano, True, True, False) & " : " & ex.Message, "", True, False, False )
    End Try

  End Sub

  ''' <summary>
  ''' Opens the editor modally with this window as owner, passing the direction. When the dialog
  ''' reports True, only the grid data is reloaded. A False or Nothing result leaves the grid as it
  ''' is.
  ''' </summary>
  Sub GestioneRecord ( ByVal Numero As Long , ByVal IsInsert As Boolean )
    Dim wForm As New CustomerOrderWindow ( Numero , IsInsert , Me.AttiviPassivi )
    wForm . Owner = Me
    If wForm . ShowDialog ( ) Then FGo ( False, True )
  End Sub

  ''' <summary>
  ''' The pickers are disabled only for feedback. ComponiSELEZ reads CheckIgnoraFiltroDate itself
  ''' and then skips both the document-date and the delivery-date ranges.
  ''' </summary>
  Private Sub CheckIgnoraFiltroDate_Checked ( ByVal sender As Object , ByVal e As System.Windows.RoutedEventArgs ) Handles CheckIgnoraFiltroDate.Checked
    Me.DateTimeDaDataDoc.IsEnabled = False
    Me.DateTimeADataDoc.IsEnabled = False
    Me.DateTimeDaDataCons.IsEnabled = False
    Me.DateTimeADataCons.IsEnabled = False
  End Sub

  Private Sub CheckIgnoraFiltroDate_Unchecked ( ByVal sender As Object , ByVal e As System.Windows.RoutedEventArgs ) Handles CheckIgnoraFiltroDate.Unchecked
    Me.DateTimeDaDataDoc.IsEnabled = True
    Me.DateTimeADataDoc.IsEnabled = True
    Me.DateTimeDaDataCons.IsEnabled = True
    Me.DateTimeADataCons.IsEnabled = True
  End Sub

  ''' <summary>
  ''' Returns a WHERE clause built from every filter control. It starts with "WHERE 0 = 0" so each
  ''' filter can simply append " AND ...". INCLUDI_ORDERBY False leaves out the ORDER BY, so callers
  ''' can add their own conditions and ordering. bSEMPRE_TUTTI True drops the direction filter, for
  ''' the size prints that pass their own type.
  ''' </summary>
  Function ComponiSELEZ ( Optional ByVal INCLUDI_ORDERBY As Boolean = True , Optional ByVal bSEMPRE_TUTTI As Boolean = False ) As String

    Dim stringa As String = "WHERE 0 = 0"
    Dim Valore As String

    ' With AttiviPassivi empty, after VisuaTutto or an unknown constructor argument, no direction
    ' filter is added.
    Select Case Me.AttiviPassivi
      Case "A" , "P"
        If bSEMPRE_TUTTI = False Then
          stringa = stringa & " AND TO_TIPO IN " & CSQL_GetElencoTipoOrdine ( Me.AttiviPassivi )
        End If
    End Select


    Dim bFiltroData As Boolean = True

    ' BETWEEN includes both ends, so documents dated exactly on either bound are kept.
    If CheckIgnoraFiltroDate . IsChecked = False Then
      stringa = stringa & " AND TO_DATAORD BETWEEN " & CSQL ( Conv ( Me . DateTimeDaDataDoc . DateValue , VariantType . Date , "" ) , ConvSQL . Data , False )
      stringa = stringa & " AND " & CSQL ( Conv ( Me . DateTimeADataDoc . DateValue , VariantType . Date , "" ) , ConvSQL . Data , False )
      Tipo_Estrazione = ""
      Tipo_Estrazione += " dal " + Conv ( Me . DateTimeDaDataDoc . DateValue , VariantType . String , "" )
      Tipo_Estrazione += " al " + Conv ( Me . DateTimeADataDoc . DateValue , VariantType . String , "" )
    End If

    ' Number filter: a "from" value alone gives equality (from 10, to empty means TO_NUMERO_ES =
    ' 10), and both values give an inclusive range. A "to" value alone adds no condition, because
    ' both branches need the "from" box filled.
    If Conv ( Me . txtDaNumero . Text , VariantType . String , "" ) <> "" And Conv ( Me . txtANumero . Text , VariantType . String , "" ) = "" Then
      stringa = stringa & " AND TO_NUMERO_ES = " & CSQL ( Conv ( Me . txtDaNumero . Text , VariantType . String , "" ) , ConvSQL . Numero , False )
      Tipo_Estrazione += ", numero " + Conv ( Me . txtDaNumero . Text , VariantType . String , "" )
    End If

    If Conv ( Me . txtDaNumero . Text , VariantType . String , "" ) <> "" And Conv ( Me . txtANumero . Text , VariantType . String , "" ) <> "" Then
      stringa = stringa & " AND TO_NUMERO_ES BETWEEN " & CSQL ( Conv ( Me . txtDaNumero . Text , VariantType . String , "" ) , ConvSQL . Numero , False )
      stringa = stringa & " AND " & CSQL ( Conv ( Me . txtANumero . Text , VariantType . String , "" ) , ConvSQL . Numero , False )
      Tipo_Estrazione += ", dal numero " + Conv ( Me . txtDaNumero . Text , VariantType . String , "" )
      Tipo_Estrazione += " al " + Conv ( Me . txtANumero . Text , VariantType . String , "" )
    End If

    ' "Evaded" accepts either the evaded flag or the evaded state. "Not evaded" needs both a false
    ' flag and a different state, so a row whose state is evaded is left out even when its flag is
    ' false.
    If Me.RBEvasiEvasi.IsChecked Then
      stringa = stringa & " AND (TO_EVASO = " & CSQL ( True , ConvSQL . Booleano , False ) & " OR TO_STATO = " & CSQL ( GBL_STATOORDINE_EVASO , ConvSQL . Stringa , False ) & ") "

    End If
    If Me.RBEvasiNonEvasi.IsChecked Then
      stringa = stringa & " AND (TO_EVASO = " & CSQL ( False , ConvSQL . Booleano , False ) & " AND TO_STATO <> " & CSQL ( GBL_STATOORDINE_EVASO , ConvSQL . Stringa , False ) & ") "

    End If

    ' GetComboBox_Value returns "" when nothing is chosen, and an empty value adds no condition.
    ' The same holds for causale, project, payment and agent below.
    Valore = GetComboBox_Value ( Me . ComboTipoOrdine , True )
    If Valore <> "" Then
      stringa = stringa & " AND TO_TIPO = " & CSQL ( Valore , ConvSQL . Stringa , False )
      Tipo_Estrazione += ", Tipo Documento " + Conv ( Valore , VariantType . String , "" )
    End If

    Valore = GetComboBox_Value ( Me . ComboCausale , True )
    If Valore <> "" Then
      stringa = stringa & " AND TO_CAUSALE = " & CSQL ( Valore , ConvSQL . Stringa , False )
      Tipo_Estrazione += ", Causale " + Conv ( Valore , VariantType . String , "" )
    End If

    ' State is filtered on the text shown in the combo, not on a value read through
    ' GetComboBox_Value.
    Valore = Conv ( Me . ComboStato.Text , VariantType . String , "" )
    If Valore <> "" Then
      stringa = stringa & " AND TO_STATO = " & CSQL ( Valore , ConvSQL . Stringa , False )
      Tipo_Estrazione += ", Stato Ordine " + Conv ( Valore , VariantType . String , "" )
    End If

    ' Filters on OR_DETTAGLIO columns (DO_*) are added only for the three row-based extractions,
    ' whose queries include the detail table. In "Documenti" mode the article, lot and
    ' delivery-date boxes are ignored.
    If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe", [Global].GlobalLanguage.Italiano, True, True, False) Or ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Da Consegnare", [Global].GlobalLanguage.Italiano, True, True, False) Or ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Tempi Lavoro", [Global].GlobalLanguage.Italiano, True, True, False) Then
      If Me . CheckIgnoraFiltroDate . IsChecked = False Then
        stringa = stringa & " AND DO_DATAPCONS BETWEEN " & CSQL ( Conv ( Me . DateTimeDaDataCons . DateValue , VariantType . Date , "" ) , ConvSQL . Data , False )
        stringa = stringa & " AND " & CSQL ( Conv ( Me . DateTimeADataCons . DateValue , VariantType . Date , "" ) , ConvSQL . Data , False )
        Tipo_Estrazione += ", consegna dal " + Conv ( Me . DateTimeDaDataCons . DateValue , VariantType . String , "" )
        Tipo_Estrazione += " al " + Conv ( Me . DateTimeADataCons . DateValue , VariantType . String , "" )
      End If
      ' An article code gives equality, or a range when TxtAdArt is also filled, for example
      ' DO_ART BETWEEN A100 AND A199 compared as strings. Only when there is no code does the
      ' description box give a LIKE filter.
      Valore = LinkTableArticolo . TxtCod . Text
      If Conv ( Valore , VariantType . String , "" ) <> "" Then

        If Conv ( Me . TxtAdArt.Text , VariantType . String , "" ) <> "" Then
          stringa = stringa & " AND DO_ART BETWEEN " & CSQL ( Conv ( Valore , VariantType . String , "" ) , ConvSQL . Stringa , False )
          stringa = stringa & " AND " & CSQL ( Conv ( Me . TxtAdArt.Text , VariantType . String , "" ) , ConvSQL . Stringa , False )
        Else
          stringa = stringa & " AND DO_ART = " & CSQL ( Conv ( Valore , VariantType . String , "" ) , ConvSQL . Stringa , False )
          Tipo_Estrazione += ", Cod.Prodotto " + Conv ( Valore , VariantType . String , "" )
        End If

      Else
        Valore = LinkTableArticolo . TxtDesc . Text
        If Valore <> "" Then
          stringa = stringa & " And DO_DESCRART Like " & CSQL ( Valore , ConvSQL . Stringa , True )
          Tipo_Estrazione += ", Desc.Prodotto " + Conv ( Valore , VariantType . String , "" )
        End If
      End If
      Valore = Conv ( Me . TxtLotto.Text , VariantType . String , "" )
      If Valore <> "" Then
        stringa = stringa & " AND DO_LOTTO1 = " & CSQL ( Valore , ConvSQL . Stringa , False )
        Tipo_Estrazione += ", Lotto " + Conv ( Valore , VariantType . String , "" )
      End If
    End If

    Valore = TxtVsRif.Text
    If Valore <> "" Then
      stringa = stringa & " AND TO_VSRIF LIKE " & CSQL ( Valore , ConvSQL . Stringa , True )
      Tipo_Estrazione += ", VS.Rif. " + Conv ( Valore , VariantType . String , "" )
    End If

    If GBL_AUTOFFICINE = True Then
      Valore = TxtTarga.Text
      If Valore <> "" Then
        stringa = stringa & " AND TO_CLERK_TARGA LIKE " & CSQL ( Valore , ConvSQL . Stringa , True )
        Tipo_Estrazione += ", Targa. " + Conv ( Valore , VariantType . String , "" )
      End If
    End If

    ' A client code takes priority: the business-name LIKE is used only when the code box is
    ' empty.
    Valore = LinkTableCliFor.TxtCod.Text
    If Valore <> "" Then
      stringa = stringa & " AND TO_CLIFAT = " & CSQL ( Valore , ConvSQL . Stringa , False )
      Tipo_Estrazione += ", Cod.Cliente " + Conv ( Valore , VariantType . String , "" )
    Else
      Valore = LinkTableCliFor.TxtDesc.Text
      If Valore <> "" Then
        stringa = stringa & " AND TO_RAGSOC LIKE " & CSQL ( Valore , ConvSQL . Stringa , True )
        Tipo_Estrazione += ", Rag.Soc.Cliente " + Conv ( Valore , VariantType . String , "" )
      End If
    End If

    ' An explicit project filters on that project. Otherwise, when
    ' CSQL_GetElencoProgetti_FromProgettoDiRiferimento returns a non-empty list, the results are
    ' limited to those projects.
    Valore = GetComboBox_Value ( Me . ComboProgetto , True )
    If Valore <> "" Then
      stringa = stringa & " AND TO_PROGETTO = " & CSQL ( Valore , ConvSQL . Stringa , False )
      Tipo_Estrazione += ", Cod.Progetto " + Conv ( Valore , VariantType . String , "" )
    Else
      Dim Codici As String = CSQL_GetElencoProgetti_FromProgettoDiRiferimento ( )
      If Codici <> "" Then
        stringa = stringa & " AND TO_PROGETTO IN " & Codici
      End If
    End If
    Valore = GetComboBox_Value ( Me . ComboPagam , True )
    If Valore <> "" Then
      stringa = stringa & " And TO_PAGAM = " & CSQL ( Valore , ConvSQL . Stringa , False )
      Tipo_Estrazione += ", Cod.Pagamento " + Conv ( Valore , VariantType . String , "" )
    End If
    Valore = GetComboBox_Value ( Me . ComboAgente , True )
    If Valore <> "" Then
      stringa = stringa & " And TO_AGENTE = " & CSQL ( Valore , ConvSQL . Stringa , False )
      Tipo_Estrazione += ", Cod.Cliente " + Conv ( Valore , VariantType . String , "" )
    End If

    ' The free SQL text is wrapped in parentheses, so an OR inside it stays grouped and does not
    ' override the AND filters before it.
    Valore = Conv ( Me.SuperTextComandoSQL . TextBase , VariantType . String , "" )
    If Valore <> "" Then stringa = stringa & " AND (" & Valore & ")"

    If INCLUDI_ORDERBY Then

      ' Newest documents first, and within one date the highest document number first.
      stringa = stringa & " ORDER BY " & "TO_DATAORD DESC"
      stringa = stringa & ", TO_NUMERO_ES DESC"

    End If

    Return stringa

  End Function

  ''' <summary>
  ''' Loads the grid for the chosen extraction type. "Documenti" and "Righe" go through
  ''' OrdineClienti.LoadGridWpf, or LoadGridWpf_ReloadDataSet when ReloadDataSetOnly is True. "Da
  ''' Consegnare" and "Tempi Lavoro" always run their own SQL and rebuild the columns, so the two
  ''' flags do not affect them.
  ''' </summary>
  Sub FGo ( Optional ByVal LoadCollectionManager As Boolean = True , Optional ByVal ReloadDataSetOnly As Boolean = False )
    Dim obj As OrdineClienti
    Dim SELEZ As String

    ' The empty OrdineClienti acts only as a loader. For the "P" direction its TipoDocumento is
    ' set to the supplier order type before any grid load.
    obj = New OrdineClienti ( 0 , False , Nothing , Nothing , Nothing , Nothing )

    If AttiviPassivi = "P" Then obj . TipoDocumento = GetGBL_TIPOORDINE_ORDFOR ( )

    ' This clause, ORDER BY included, is used by "Documenti" and "Righe". The other two modes
    ' rebuild SELEZ from a WHERE clause without ordering.
    SELEZ = ComponiSELEZ ( )
    If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe", [Global].GlobalLanguage.Italiano, True, True, False) Then
      Dim Par As OrdiniCliente_Riga
      Dim tablename As String = "OR_DETTAGLIO"
      If ReloadDataSetOnly Then
        obj . LoadGridWpf_ReloadDataSet ( UC_ListWiew , SELEZ , SoloCampiDetails , Par , tablename )
      Else
        ' The 18-entry list (ReDim 17 gives indices 0 to 17) is built only once. Entries 10 and 15
        ' are expressions produced by obj, so they come from the loader of the first full "Righe"
        ' load and are reused afterwards.
        If SoloCampiDetails Is Nothing Then
          ReDim SoloCampiDetails ( 17 )
          SoloCampiDetails ( 0 ) = "DO_NUMERO"
          SoloCampiDetails ( 1 ) = "OR_TESTATA.TO_NUMERO_ES"
          SoloCampiDetails ( 2 ) = "OR_TESTATA.TO_DATAORD"
          SoloCampiDetails ( 3 ) = "OR_TESTATA.TO_CLISPED"
          SoloCampiDetails ( 4 ) = "OR_TESTATA.TO_RAGSOC"
          SoloCampiDetails ( 5 ) = "OR_DETTAGLIO.DO_ART"
          SoloCampiDetails ( 6 ) = "DO_DESCRART"
          SoloCampiDetails ( 7 ) = "DO_VAR"
          SoloCampiDetails ( 8 ) = "DO_UNMIS"
          SoloCampiDetails ( 9 ) = "DO_QTA"
          SoloCampiDetails ( 10 ) = obj . CreaStringaQtaRim
          SoloCampiDetails ( 11 ) = "DO_PREZZO"
          SoloCampiDetails ( 12 ) = "DO_SC1"
          SoloCampiDetails ( 13 ) = "DO_SC2"
          SoloCampiDetails ( 14 ) = "DO_SC3"
          SoloCampiDetails ( 15 ) = obj . CreaStringaImporto
          SoloCampiDetails ( 16 ) = "DO_DATAPCONS"
          SoloCampiDetails ( 17 ) = "DO_LOTTO1"
        End If
        obj . LoadGridWpf ( UC_ListWiew , SELEZ , SoloCampiDetails , LoadCollectionManager , False , Par , tablename )
      End If
      ' Row mode switches the grid to its active state. "Documenti" mode below does not make this
      ' call.
      UC_ListWiew . SetGrigliaAttiva ( )

    ElseIf ComboBoxTipoEstr . SelectedItem = [Global] . Traduci ( "Da Consegnare" , [Global] . GlobalLanguage . Italiano , True , True , False ) Then

      ' Open quantities: QTARIM is DO_QTA - DO_QTACONS. Only rows with some quantity left are
      ' kept, for example QTA 10 and QTACONS 4 gives 6, while 10 and 10 is dropped. Rows are
      ' sorted by planned delivery date and then by client code.
      Dim sWhere As String = ComponiSELEZ ( False )

      Dim wDb As DBMaster

      SELEZ = "SELECT *, (DO_QTA - DO_QTACONS) AS QTARIM"
      ' For one company name the query also returns PRZRES, the remaining quantity times price
      ' rounded to 2 decimals, for example 6 × 12.345 = 74.07. The column is shown only when
      ' selling prices may be displayed.
      If InStr ( UCase ( [Global] . COMPANY_NAME ) , "VALMORA" ) > 0 Then
        SELEZ = SELEZ & " , Round(((DO_QTA - DO_QTACONS) * DO_PREZZO), 2) AS PRZRES "
      End If
      SELEZ = SELEZ & " FROM OR_DETTAGLIO " &
                      "LEFT JOIN OR_TESTATA ON OR_DETTAGLIO.DO_NUMERO = OR_TESTATA.TO_NUMERO " & sWhere
      SELEZ = SELEZ & " AND DO_QTA > DO_QTACONS "
      SELEZ = SELEZ & " ORDER BY DO_DATAPCONS, TO_CLIFAT"

      ' The dataset is handed to the grid before the database is closed, and the columns are added
      ' after SetControl, which has to come first.
      wDb = New DBMaster ( Nothing , Nothing , "" , False , Nothing , True )
      wDb . Open ( "" , Nothing , SELEZ , False , Nothing )
      UC_ListWiew . SetControl ( wDb . DS , False , False , "" , "" , Nothing , 24 )
      wDb . Close ( )
      wDb = Nothing

      UC_ListWiew . AddColumn ( "DO_NUMERO" , 10 , "#ID" , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "DO_DATAPCONS" , 90 , [Global].Traduci("Data Consegna", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Date ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "TO_TIPO" , 40 , [Global].Traduci("Tipo", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      ' The client columns are left out when a client code is filtered, since every row would show
      ' the same client.
      If Conv ( LinkTableCliFor . TxtCod . Text , VariantType . String , "" ) = "" Then
        UC_ListWiew . AddColumn ( "TO_CLIFAT" , 60 , [Global].Traduci("Cod.CF", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
        UC_ListWiew . AddColumn ( "TO_RAGSOC" , 120 , [Global].Traduci("Ragione Sociale", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      End If
      UC_ListWiew . AddColumn ( "DO_ART" , 120 , [Global].Traduci("Cod.Articolo", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "DO_DESCRART" , 120 , [Global].Traduci("Descrizione", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      If GBL_VARIANTI = True Then
        UC_ListWiew . AddColumn ( "DO_VAR" , 50 , [Global].Traduci("Variante", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      End If
      UC_ListWiew . AddColumn ( "TO_TIPO_ES" , 40 , [Global].Traduci("Tipo", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "TO_NUMERO_ES" , 80 , [Global].Traduci("Numero Documento", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Long ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "TO_DATAORD" , 90 , [Global].Traduci("Data Ordine", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Date ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "TO_VSRIF" , 70 , [Global].Traduci("Vs.Rif.", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "DO_LOTTO1" , 80 , [Global].Traduci("Lotto", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "QTARIM" , 60 , [Global].Traduci("Da Consegnare", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Single ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "DO_QTALAN" , 60 , [Global].Traduci("In Produzione", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Single ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "DO_QTAPRO" , 60 , [Global].Traduci("Pronta", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Single ) , True , "" , Nothing , Nothing , "" , True )
      ' Price and discount columns appear only when Gea.VisualizzaPrezziVendita allows it.
      If Gea.VisualizzaPrezziVendita ( ) Then
        If InStr ( UCase ( [Global] . COMPANY_NAME ) , "VALMORA" ) > 0 Then
          UC_ListWiew . AddColumn ( "PRZRES" , 90 , [Global].Traduci("Prezzo Residuo", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Double ) , True , "" , Nothing , Nothing , [Global].GetGBL_FORMAT_DOUBLE_S ( ) , True )
        End If
        UC_ListWiew . AddColumn ( "DO_PREZZO" , 90 , [Global].Traduci("Prezzo", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Double ) , True , "" , Nothing , Nothing , [Global].GetGBL_FORMAT_DOUBLE_S ( ) , True )
        UC_ListWiew . AddColumn ( "DO_SC1" , 40 , [Global].Traduci("Sc.1", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Single ) , True , "" , Nothing , Nothing , "" , True )
        UC_ListWiew . AddColumn ( "DO_SC2" , 40 , [Global].Traduci("Sc.2", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Single ) , True , "" , Nothing , Nothing , "" , True )
        UC_ListWiew . AddColumn ( "DO_SC3" , 40 , [Global].Traduci("Sc.3", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Single ) , True , "" , Nothing , Nothing , "" , True )
      End If
      UC_ListWiew . SetGrigliaAttiva ( )

    ElseIf ComboBoxTipoEstr . SelectedItem = [Global] . Traduci ( "Tempi Lavoro" , [Global] . GlobalLanguage . Italiano , True , True , False ) Then

      Dim sWhere As String = ComponiSELEZ ( False )

      Dim wDb As DBMaster

      ' INDPROD is created in the SQL only so that the column exists in the dataset.
      ' ValorizzaIndProd overwrites every value after the grid is bound. Rows are ordered by
      ' header and then by row sequence.
      SELEZ = "SELECT *, (1/2) AS INDPROD"
      SELEZ = SELEZ & " FROM OR_DETTAGLIO " &
                      "LEFT JOIN OR_TESTATA ON OR_DETTAGLIO.DO_NUMERO = OR_TESTATA.TO_NUMERO " & sWhere
      SELEZ = SELEZ & " ORDER BY DO_NUMERO, DO_PROGR"

      wDb = New DBMaster ( Nothing , Nothing , "" , False , Nothing , True )
      wDb . Open ( "" , Nothing , SELEZ , False , Nothing )
      UC_ListWiew . SetControl ( wDb . DS , False , False , "" , "" , Nothing , 24 )
      wDb . Close ( )
      wDb = Nothing

      UC_ListWiew . AddColumn ( "DO_NUMERO" , 10 , "#ID" , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "TO_DATAORD" , 90 , [Global].Traduci("Data Ordine", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Date ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "TO_TIPO" , 40 , [Global].Traduci("Tipo", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "TO_TIPO_ES" , 40 , [Global].Traduci("Tipo", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "TO_NUMERO_ES" , 80 , [Global].Traduci("Numero Documento", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Long ) , True , "" , Nothing , Nothing , "" , True )
      If Conv ( LinkTableCliFor . TxtCod . Text , VariantType . String , "" ) = "" Then
        UC_ListWiew . AddColumn ( "TO_CLIFAT" , 60 , [Global].Traduci("Cod.CF", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
        UC_ListWiew . AddColumn ( "TO_RAGSOC" , 180 , [Global].Traduci("Ragione Sociale", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      End If
      UC_ListWiew . AddColumn ( "DO_ART" , 120 , [Global].Traduci("Cod.Articolo", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "DO_DESCRART" , 180 , [Global].Traduci("Descrizione", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      If GBL_VARIANTI = True Then
        UC_ListWiew . AddColumn ( "DO_VAR" , 50 , [Global].Traduci("Variante", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( String ) , True , "" , Nothing , Nothing , "" , True )
      End If

      UC_ListWiew . AddColumn ( "DO_QTA" , 60 , [Global].Traduci("Qta Prod.", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Single ) , True , "" , Nothing , Nothing , "" , True )

      UC_ListWiew . AddColumn ( "DO_TEMPO_INST" , 60 , [Global].Traduci("Min.Lavoro", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Single ) , True , "" , Nothing , Nothing , "" , True )
      UC_ListWiew . AddColumn ( "INDPROD" , 60 , [Global].Traduci("Ind.Prod.", [Global].GlobalLanguage.Italiano, True, True, False) , GetType ( Single ) , True , "" , Nothing , Nothing , "" , True )

      ' Must run after SetControl and AddColumn, because it writes into the row views the grid is
      ' now showing.
      ValorizzaIndProd ( )

      UC_ListWiew . SetGrigliaAttiva ( )

    Else

      ' The green row trigger, which marks rows whose TO_STATO equals the evaded state, is added
      ' only on a full load and not on a dataset-only reload.
      If ReloadDataSetOnly Then
        obj . LoadGridWpf_ReloadDataSet ( UC_ListWiew , SELEZ , SoloCampi , Nothing , "" )
      Else
        obj . LoadGridWpf ( UC_ListWiew , SELEZ , SoloCampi , LoadCollectionManager , False , Nothing , "" )
        UC_ListWiew . AddRowDataTrigger ( "TO_STATO" , GBL_STATOORDINE_EVASO , Colors.Green , Nothing , Nothing , True , Nothing )
      End If


    End If

  End Sub

  ''' <summary>
  ''' Fills INDPROD for each displayed row as quantity divided by working minutes, rounded to 0.01,
  ''' for example 150 / 40 = 3.75. Minutes of 0 or less leave 0. A failure on one row is swallowed
  ''' and gives 0. A failure in the loop ends it quietly, leaving later rows unfilled. DoEvents
  ''' keeps the window responsive on long lists.
  ''' </summary>
  Sub ValorizzaIndProd ( )
    Try
      For Each drv As DataRowView In UC_ListWiew.ListView1.Items

        Form . DoEvents ( )

        Dim QtaDaProd As Double = Conv ( drv ( "DO_QTA" ) , VariantType . Double , "" )
        Dim MinLav As Double = Conv ( drv ( "DO_TEMPO_INST" ) , VariantType . Double , "" )

        Dim IndProd As Double = 0
        Try
          If MinLav > 0 Then IndProd = [Global] . Arrotonda ( QtaDaProd / MinLav , 0.01! , False )
        Catch ex As Exception
        End Try
        drv ( "INDPROD" ) = IndProd
      Next
    Catch ex As Exception
      Dim s As String = ""
    End Try
  End Sub

  Private Sub ComboBoxTipoEstr_SelectionChanged( ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged

    ' The detail filter panel is shown only for the three row-based modes, which are the only ones
    ' where ComponiSELEZ reads its controls.
    If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe", [Global].GlobalLanguage.Italiano, True, True, False) Or ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Da Consegnare", [Global].GlobalLanguage.Italiano, True, True, False) Or ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Tempi Lavoro", [Global].GlobalLanguage.Italiano, True, True, False) Then
      PanelDettagli.Visibility = Windows.Visibility.Visible
    Else
      PanelDettagli.Visibility = Windows.Visibility.Hidden
    End If

  End Sub

  ''' <summary>
  ''' Drops the direction restriction: the title and type combo are rebuilt for both directions, and
  ''' the grid is fully reloaded. Menus built at load time keep their direction-specific items.
  ''' </summary>
  Sub VisuaTutto ( ByVal sender As Object , ByVal e As EventArgs )
    AttiviPassivi = ""
    Me.Title = GetWindowTitle ( )
    Gea.SetComboBox_TipoOrdine ( Me . ComboTipoOrdine , AttiviPassivi )
    FGo ( )
  End Sub

  ''' <summary>
  ''' The four document actions call StampaTuttiDoc with different flags. This one prints, Archivia
  ''' writes PDFs, InviaEArchivia writes PDFs and e-mails them, and PreparaInvioEArchivia does the
  ''' same with VIEWEMAIL True passed to the mail call.
  ''' </summary>
  Sub StampaTutto ( ByVal sender As Object , ByVal e As EventArgs )
    StampaTuttiDoc ( False )
  End Sub
  Sub Archivia ( ByVal sender As Object , ByVal e As EventArgs )
    StampaTuttiDoc ( True )
  End Sub
  Sub InviaEArchivia ( ByVal sender As Object , ByVal e As EventArgs )
    StampaTuttiDoc ( True , , True )
  End Sub

  Sub PreparaInvioEArchivia ( ByVal sender As Object , ByVal e As EventArgs )
    StampaTuttiDoc ( True , , True , True )
  End Sub

  ''' <summary>
  ''' Processes every selected document in "Documenti" mode. It checks the preconditions, asks for
  ''' confirmation, then renders each document either to one printer chosen once (ArchOtt False,
  ''' printed after the loop) or to its own PDF in the archive folder, optionally e-mailing it.
  ''' Problems with single documents are collected into a log file that is opened at the end.
  ''' </summary>
  Sub StampaTuttiDoc ( ByVal ArchOtt As Boolean , Optional ByVal NOT_USED As String = "" , Optional ByVal bSend_EMail As Boolean = False , Optional VIEWEMAIL As Boolean = False )

    Dim log As ArrayList
    Dim Path As String
    Dim Mess As String

    If UC_ListWiew.ListView1.SelectedItems.Count < 1 Then
      [Global].Messaggio ( "Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )" , "" , True , False , False )
      Exit Sub
    End If

    Dim drv As DataRowView
    Dim Numero As Long
    Try
      ' Only the first selected row is checked for a readable TO_NUMERO column, before the mode
      ' check below.
      drv = UC_ListWiew.ListView1.SelectedItems(0)
      Numero = Conv ( drv ( "TO_NUMERO" ) , VariantType . Long , "" )
    Catch ex As Exception
      [Global].Messaggio ( "Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione " , "" , True , False , False )
      Exit Sub
    End Try

    If ComboBoxTipoEstr.SelectedItem <> [Global].Traduci("Documenti", [Global].GlobalLanguage.Italiano, True, True, False) Then
      [Global].Messaggio("Questa funzione è disponibile solo selezionando 'Documenti' su Tipo Estrazione", "", True, False, False)
      Exit Sub
    End If

    log = New ArrayList
    Path = [Global].GetPath_Archivio ( "DOCUMENTI" )

    Mess = ""

    If ArchOtt Then

      If bSend_EMail Then
        Mess = [Global].Traduci("Verranno inviati i documenti via email e creati i PDF nella cartella", [Global].GlobalLanguage.Italiano, True, True, False) & vbCrLf & Path & vbCrLf

      Else

        Mess = [Global].Traduci("Verranno creati i PDF dei documenti selezionati nella cartella", [Global].GlobalLanguage.Italiano, True, True, False) & vbCrLf & Path & vbCrLf
      End If

    Else
      Mess = [Global].Traduci("Questa funzione stamperà i documenti selezionati", [Global].GlobalLanguage.Italiano, True, True, False)
    End If


    Dim Risp As Boolean = True
    Dim sLOGDocErroreDOC As String = ""

    Try
      Dim Mess2 As String
      Mess2 = Mess & vbCrLf

      Mess2 = Mess2 & [Global].Traduci("Si vuole procedere ?", [Global].GlobalLanguage.Italiano, True, True, False) & vbCrLf
      ' The default button is the second one (No), so pressing Enter cancels.
      Risp = (GlobalF35.Wpf_MessageBox(Mess2, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes)

      If Risp = True Then

        Dim Pathfile As String = ""
        Dim Printer As Object = Nothing

        Dim wDbClass = New DBClass
        ' In print mode the printer is chosen once for the whole batch. A cancelled choice returns
        ' Nothing and ends the method before anything is printed.
        If ArchOtt = False Then
          Printer = wDbClass.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Laser, False, "", True, "ASK", "", False)
          If Printer Is Nothing Then Exit Sub
        End If

        Me . Cursor = Cursors . Wait

        ' Loops over a copy of the selection made by ToList, so changes to the selection while
        ' DoEvents runs do not alter the loop.
        For Each drv In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()

          Form . DoEvents ( )

          Numero = Conv ( drv ( "TO_NUMERO" ) , VariantType . Long , "" )

          Dim DOC As OrdineClienti = New OrdineClienti ( Numero , True , Nothing , Nothing , Nothing , Nothing )

          ' The description (type, number, date) is rebuilt for each document. It feeds the status
          ' label, the mail subject, the log entries and the failure message, which therefore
          ' names the document that was in progress.
          sLOGDocErroreDOC = ""
          sLOGDocErroreDOC = sLOGDocErroreDOC & DOC . TipoDocumento_Desc & " numero " & Conv ( DOC . Num_Es . Numero , VariantType . String , "" )
          sLOGDocErroreDOC = sLOGDocErroreDOC & " del " & Conv ( DOC . Num_Es . Data , VariantType . String , "" )

          Dim Messaggio = [Global] . Traduci("Elaborazione in corso", [Global].GlobalLanguage.Italiano, True, True, False) & " : " & sLOGDocErroreDOC
          [Global] . LabelEstr_SetText ( UC_MenuBar.LabelEstr , Messaggio , True )
          Form . DoEvents ( )

          Dim bStampaAperturaPrinter As Boolean = True

          ' In archive mode every document gets a new PrinterDoc that does not open the file,
          ' writing to the archive folder under the name from GetGEDNomeFile. In print mode the
          ' shared printer is passed with bStampaAperturaPrinter True.
          If ArchOtt Then
            bStampaAperturaPrinter = False
            Printer = New PrinterDoc ( ClsB_Base.Printer.TypePrint.Laser , False )

            Printer.ViewFile = False
            Pathfile = Path & "\" & DOC . GetGEDNomeFile ( "" )
          End If

          DOC . SetPrinterOffice ( Printer , bStampaAperturaPrinter , Pathfile , Nothing , "" , "" , "" )
          DOC . Stampa ( "" , False )

          If ArchOtt Then
            ' Mail is sent only when the PDF was actually created. A missing file adds a "File non
            ' trovato" log entry instead.
            If IOExist ( Pathfile ) = True Then
              If bSend_EMail Then

                ' The recipient defaults to the general address of the invoicing party. It is
                ' replaced by the order-specific client or supplier address, chosen by IsCliente,
                ' when that address is not empty.
                Dim AnagDest As Anag = New Anag ( DOC . CliForFat , False , Nothing , Nothing , Nothing , "" , Nothing , Nothing )
                Dim EMailDest As String = AnagDest . DatiAnag . EMail

                If DOC . IsCliente Then
                  If Conv ( AnagDest.EmailOrdCli , VariantType.String , "" )<> "" Then
                    EMailDest = Conv ( AnagDest.EmailOrdCli , VariantType.String , "" )
                  End If
                Else
                  If Conv ( AnagDest.EmailOrdFor  , VariantType.String , "" )<> "" Then
                    EMailDest = Conv ( AnagDest . EmailOrdFor , VariantType . String , "" )
                  End If

                End If

                ' Sending needs an address that is non-empty and passes ControllaEmail. Otherwise
                ' a log entry names the party and its code.
                If [Global].ControllaEmail ( Conv ( EMailDest , VariantType . String , "" ) ) And Conv ( EMailDest , VariantType . String , "" ) <> "" Then
                  ' When no standard mail text is configured, a short default text ending with the
                  ' company name is used.
                  Dim Note As String = GetGBL_NOTEEMAIL ( )
                  If Note = "" Then
                    Note = Note & [Global] . Traduci("Inviamo in allegato quanto in oggetto", [Global].GlobalLanguage.Italiano, True, True, False) & vbCr & vbLf & vbCr & vbLf
                    Note = Note & [Global] . Traduci("Cordiali Saluti", [Global].GlobalLanguage.Italiano, True, True, False) & vbCr & vbLf & [Global] . GetCOMPANY_NAME ( ) & vbCr & vbLf
                  End If

                  Dim Esito As Integer = InvioEMail_e_LogComunicazione ( [Global] . GetCOMPANY_EMAIL ( ) ,
                                                                         Conv ( EMailDest , VariantType . String , "" ) ,
                                                                         sLOGDocErroreDOC & " di " & [Global].COMPANY_NAME,
                                                                         Note, "" , "" , "" ,
                                                                         Pathfile , True , False , VIEWEMAIL , False )
                  ' Only result 0 counts as success. Any other code is logged with the same
                  ' generic mail error.
                  Select Case Esito
                    Case 0 'Nessun errore
                    Case Else
                      log . Add ( "Invio non riuscito " &
                                  sLOGDocErroreDOC &
                                  " : errore generico sulla posta elettronica" )

                  End Select

                Else
                  log . Add ( "Invio non riuscito " &
                              sLOGDocErroreDOC &
                              " : " &
                              DOC . CliForFat_Desc &
                              "-" &
                              DOC . CliForFat & ", " & [Global].Traduci("Indirizzo email mancante", [Global].GlobalLanguage.Italiano, True, True, False))
                End If

              End If

            Else

              log . Add ( "File non trovato:" & Pathfile )

            End If

          End If

        Next
        [Global] . LabelEstr_SetText ( UC_MenuBar.LabelEstr , "" , True )
        Me . Cursor = Nothing

        ' In print mode the pages collected on the shared printer are sent out only here, after
        ' every document has been rendered.
        If ArchOtt = False Then
          wDbClass.Stampa_DbClassEseguiStampa(Printer, False, True, False, True)
        End If

      End If

    Catch ex As Exception
      ' Any exception ends the whole batch. The status and cursor are reset, and the message names
      ' the document that was being processed.
      [Global] . LabelEstr_SetText ( UC_MenuBar.LabelEstr , "" , True )
      Me . Cursor = Nothing
      [Global].Messaggio( [Global] . Traduci("Operazione fallita", [Global].GlobalLanguage.Italiano, True, True, False) & " : " & sLOGDocErroreDOC, "", True, False, False )
    End Try

    Try

      If log . Count > 0 Then

        ' The log file name joins the date with hour, minute and second without padding, so
        ' 9:05:07 gives "957". Errors while writing or opening the log are ignored.
        Dim logString As String = [Global] . GetPath_Log ( "" ) & "\Errori_Elenco_Ordini_" & [Global].ConvD_AAAAMMGG ( Now , False ) & "_" & Now . Hour & Now . Minute & Now . Second & ".txt"
        IOWriteTextFile ( logString , log , False , False )

        [Global] . ExecuteWinCmd ( logString , "" , False , True )

      End If
    Catch ex As Exception

    End Try

  End Sub

  Sub ImpOrdiniNSO ( ByVal sender As Object , ByVal e As EventArgs )
    ' Runs only on the premium version. After the import only the grid data is reloaded.
    If GeaPRM.IsPremiumVersion ( False , True , "Ordi11.ImpOrdiniNSO" ) = False Then Exit Sub
    ALRINO.Importa_OrdiniNSO_DaXML ( AttiviPassivi, Me.UC_MenuBar.LabelEstr )
    FGo ( False , True )
  End Sub
  Sub Importa ( ByVal sender As Object , ByVal e As EventArgs )
    ALRINO . FormGestioneToolsImportaDati ( )
  End Sub

  ''' <summary>
  ''' Exports the documents matching the current filters (ComponiSELEZ with its ORDER BY) to a
  ''' chosen XML file. It refuses on a cloud database connection and only warns before exporting
  ''' otherwise. An empty file name from the dialog cancels.
  ''' </summary>
  Sub EsportaXML ( ByVal sender As Object , ByVal e As EventArgs )

    If [Global] . IsCloudConnection ( ) Then
      [Global] . Messaggio ( [Global] . Traduci("Questa funzione serve per inviare dati dalle sedi distaccate (periferia) verso il database centrale.", [Global].GlobalLanguage.Italiano, True, True, False) & vbCr & vbLf & [Global] . Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).", [Global].GlobalLanguage.Italiano, True, True, False) , "" , True , False , False )
    Else
      [Global] . Messaggio ( [Global] . Traduci("Stanno per essere esportate tutte le righe visualizzate.", [Global].GlobalLanguage.Italiano, True, True, False) & vbCr & vbLf & vbCr & vbLf & [Global] . Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).", [Global].GlobalLanguage.Italiano, True, True, False) & vbCr & vbLf & [Global] . Traduci("Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli", [Global].GlobalLanguage.Italiano, True, True, False), "" , True , False , False )
      Dim File As String = GlobForm.SaveDialog(GetPath_Export("") & "\ORDINI.XML", "Esporta XML", [Global].GlobalFileType.XML )
      If File <> "" Then
        Dim DocOCli As OrdineClienti = New OrdineClienti ( 0 , False , Nothing , Nothing , Nothing , Nothing )
        DocOCli . EsportaXML ( File , ComponiSELEZ ( ) , True )
      End If
    End If
  End Sub


  ''' <summary>
  ''' Keeps the lower delivery date in step with the lower document date while the user has not
  ''' changed it separately, meaning it still equals the previous document date. For example, with
  ''' both on 1 February, moving the document date to 1 March moves the delivery date too. A
  ''' delivery date set to 15 January stays. Only the date parts are compared.
  ''' </summary>
  Private Sub DateTimeDaDataDoc_DateChanged ( ByVal DateValue As Date) Handles DateTimeDaDataDoc.DateChanged
    Try

      If CDate ( Conv ( Me.DateTimeDaDataCons . DateValue , VariantType . Date , "" ) . Date ) = CDate ( Conv ( UltDataDoc_Da , VariantType . Date , "" ) . Date ) Then
        Me.DateTimeDaDataCons.DateValue=  DateValue
      End If

      ' The new value is stored after the comparison, so the next change compares against this
      ' one. Conversion errors are swallowed, and in that case this line is skipped.
      UltDataDoc_Da = DateValue

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Same rule for the upper bounds: the upper delivery date follows the upper document date only
  ''' while the two were still equal.
  ''' </summary>
  Private Sub DateTimeADataDoc_DateChanged ( ByVal DateValue As Date) Handles DateTimeADataDoc.DateChanged
    Try

      If CDate ( Conv ( Me.DateTimeADataCons . DateValue , VariantType . Date , "" ) . Date ) = CDate ( Conv ( UltDataDoc_A , VariantType . Date , "" ) . Date ) Then
        Me.DateTimeADataCons.DateValue = DateValue
      End If

      UltDataDoc_A = DateValue

    Catch ex As Exception

    End Try
  End Sub


  ''' <summary>
  ''' Opens vehicle management for the typed plate. An empty box only shows a message.
  ''' </summary>
  Private Sub BtnGoTarga_Click( ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoTarga.Click
    If Conv ( Me.TxtTarga . Text , VariantType . String , "" ) <> "" Then
      ALRINO . FormGestioneAuto ( Conv ( Me.TxtTarga . Text , VariantType . String , "" ) )
    Else
      [Global] . Messaggio ( "Inserire la targa" , "" , True , False , False )
    End If
  End Sub

  ''' <summary>
  ''' On every edit of the plate box, a matching vehicle fills the client code with its client, so
  ''' the client filter follows the plate. A plate with no vehicle leaves the client code as it was.
  ''' </summary>
  Private Sub TxtTarga_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtTarga.TextChanged
    If Conv ( TxtTarga . Text , VariantType . String , "" ) <> "" Then
      Dim ObjAuto As Automobili = New Automobili ( Conv ( TxtTarga . Text , VariantType . String , "" ) )
      If ObjAuto . Exist Then
        LinkTableCliFor.TxtCod.Text = ObjAuto . CodCli
      End If
    End If
  End Sub

  ''' <summary>
  ''' Asks for an optional habitual-supplier code and stores it in a field shared by the three
  ''' size/colour prints. "TUTTI", the default, becomes "" (no supplier filter). An empty answer
  ''' leaves the function without a return value, so it returns False and the print is cancelled.
  ''' </summary>
  Public Function StampaOrdiniPerTaglia_Valori ( ) As Boolean

    wStampaOrdiniPerTaglia_SoloFornAbit = GlobalF35.Wpf_InputBox("Inserire il Codice del Fornitore se si desidera mostrare solo gli articoli forniti da uno specifico fornitore oppure lasciare TUTTI per non eseguire alcun filtro", "Selezione Fornitore Abituale", "TUTTI", False)
    If wStampaOrdiniPerTaglia_SoloFornAbit = "" Then Exit Function

    If wStampaOrdiniPerTaglia_SoloFornAbit = "TUTTI" Then wStampaOrdiniPerTaglia_SoloFornAbit = ""

    Return True

  End Function

  Dim wStampaOrdiniPerTaglia_bTot As Boolean = True
  Dim wStampaOrdiniPerTaglia_SoloFornAbit As String = ""

  '--tagliecolori
  Public Sub StampaOrdiniPerTaglia ( ByVal sender As Object , ByVal e As EventArgs )

    ' The three size/colour prints differ only in the order type passed on: "" here for all types,
    ' the customer order type in _C and the supplier order type in _F. Each builds the WHERE
    ' clause without ORDER BY and without the window's direction filter (bSEMPRE_TUTTI True), so
    ' the passed type decides what is printed.
    If StampaOrdiniPerTaglia_Valori ( ) = False Then Exit Sub
    Me.Cursor = Cursors.Wait
    Dim R As OrdineClienti = New OrdineClienti ( 0 , False , Nothing , Nothing , Nothing , Nothing )
    R.StampaOrdiniPerTaglie(Me.ComponiSELEZ(False, True), "", True, wStampaOrdiniPerTaglia_bTot, wStampaOrdiniPerTaglia_SoloFornAbit)
    Me.Cursor = Nothing

  End Sub

  Public Sub StampaOrdiniPerTaglia_C ( ByVal sender As Object , ByVal e As EventArgs )

    If StampaOrdiniPerTaglia_Valori ( ) = False Then Exit Sub
    Me . Cursor = Cursors . Wait
    Dim R As OrdineClienti = New OrdineClienti ( 0 , False , Nothing , Nothing , Nothing , Nothing )
    R . StampaOrdiniPerTaglie ( Me . ComponiSELEZ ( False , True ) , GetGBL_TIPOORDINE_ORDINE ( ) , True , wStampaOrdiniPerTaglia_bTot , wStampaOrdiniPerTaglia_SoloFornAbit )
    Me . Cursor = Nothing

  End Sub

  Public Sub StampaOrdiniPerTaglia_F ( ByVal sender As Object , ByVal e As EventArgs )

    If StampaOrdiniPerTaglia_Valori ( ) = False Then Exit Sub
    Me . Cursor = Cursors . Wait
    Dim R As OrdineClienti = New OrdineClienti ( 0 , False , Nothing , Nothing , Nothing , Nothing )
    R . StampaOrdiniPerTaglie ( Me . ComponiSELEZ ( False , True ) , GetGBL_TIPOORDINE_ORDFOR ( ) , True , wStampaOrdiniPerTaglia_bTot , wStampaOrdiniPerTaglia_SoloFornAbit )
    Me . Cursor = Nothing

  End Sub

  ''' <summary>
  ''' Imports a fixed-width text file of production orders. Tabs are replaced one-for-one by ";" so
  ''' character positions stay the same. A first pass validates every line and aborts before
  ''' anything is saved. A second pass creates articles with bills of materials and customer order
  ''' rows, keyed by the two-character record code at position 53.
  ''' </summary>
  Sub ImportaOrdiniPoltronaFrau ( ByVal sender As Object , ByVal e As EventArgs )

    Dim GBL_SCRIVI_BOLLINO_SU_ORDINE As Boolean = True

    Dim File As String = OpenDialog ( "" , "File da importare" , [Global].GlobalFileType.Txt )

    If File <> "" Then

      Dim FILEtoEXPORT As String

      If IOExist ( File ) = False Then
        [Global] . Messaggio ( "File non trovato" , "" , True , False , False )
        Exit Sub
      End If

      Me . Cursor = Cursors . Wait

      FILEtoEXPORT = File & ".txt"

      Dim lista As ArrayList
      lista = New ArrayList
      lista . Clear ( )

      Dim Riga As String = ""

      Dim FileInput() As String = IOReadTextFile ( File , False )
      Dim NumR As Integer = 0

      'Controlli

      FileInput = IOReadTextFile ( File , False )
      ' Validation: a non-"0" order reference (positions 25 to 44) must not already exist as
      ' TO_VSRIF in OR_TESTATA, and a reference of "0" requires a code at positions 191 to 210.
      ' The first failing line stops the import with nothing written.
      For Each Riga In FileInput

        NumR = NumR + 1

        Dim OK As Boolean = True

        Riga = Riga . Replace ( vbTab , ";" )

        lista . Add ( Riga )

        Dim CodOrdine As String = Conv ( Mid ( Riga , 25 , 20 ) , VariantType . String , "" )
        If CodOrdine <> "0" Then
          Dim NumeroOrdineLetto As String = CodOrdine
          Dim sSel As String = "SELECT TO_CLIFAT" &
                " FROM OR_TESTATA" &
                " WHERE TO_VSRIF = " & CSQL ( NumeroOrdineLetto , ConvSQL . Stringa , False )
          Dim DBReader As DBReader = New DBReader ( Nothing , Nothing , sSel , False , Nothing , True )
          If DBReader . Read ( ) Then
            [Global] . Messaggio ( "L'ordine " & NumeroOrdineLetto & " è già presente." & vbCr & vbLf & "Operazione non consentita" , "" , True , False , False )
            DBReader . Close ( )
            Me . Cursor = Nothing
            Exit Sub
          End If
          DBReader . Close ( )
          DBReader = Nothing
        Else

          Dim Bollino As String = Conv ( Mid ( Riga , 191 , 20 ) , VariantType . String , "" )
          If Bollino = "" Then
            [Global] . Messaggio ( "Bollino non presente sulla riga n." & CStr ( NumR ) & vbCr & vbLf & "Operazione non consentita" , "" , True , False , False )
            Me . Cursor = Nothing
            Exit Sub
          End If

        End If

      Next

      Dim obj As OrdineClienti = Nothing
      Dim art As Maga = Nothing

      Dim Ordine As String = ""
      Dim IDNumero As Long = 0
      Dim MoltiPerUnit As Double = 0

      'Importazione

      FileInput = IOReadTextFile ( File , False )
      ' NumR is reset so that messages in the import pass count lines from 1 again.
      NumR = 0
      For Each Riga In FileInput

        NumR = NumR + 1

        Dim CodRecord As String
        Dim CliFor As String
        Dim DataOrdine As Date
        Dim RifOrdCliente As String
        Dim DataRifOrd As Date
        Dim Bollino As String
        Dim Tempi3 As String
        Dim Tempi As String
        Dim OK As Boolean = True
        Dim DesArt As String
        Dim UM As String
        Dim QtaArt As String
        Dim QtaArt_TC As GEA_Quantita
        Dim Prezzo As Double
        Dim sPrezzo As String
        Dim Lotto As String
        Dim Note As String
        Dim CodFiglio As String
        Dim DescFiglio As String
        Dim UMFiglio As String
        Dim QtaFiglio As String
        Dim QtaFiglio_TC As GEA_Quantita

        CodRecord = Conv ( Mid ( Riga , 53 , 2 ) , VariantType . String , "" )

        CliFor = Conv ( Mid ( Riga , 25 , 20 ) , VariantType . String , "" )
        ' The dates are in AAAAMMGG form at positions 45 (order date) and 95 (reference date),
        ' read through ConvAAAAMMGG_D.
        DataOrdine = ConvAAAAMMGG_D ( Mid ( Riga , 45 , 8 ) )
        RifOrdCliente = Conv ( Mid ( Riga , 75 , 20 ) , VariantType . String , "" )
        DataRifOrd = ConvAAAAMMGG_D ( Conv ( Mid ( Riga , 95 , 8 ) , VariantType . String , "" ) )
        Tempi3 = Conv ( Mid ( Riga , 188 , 3 ) , VariantType . String , "" )

        ' The article code is the field at 191 joined with the field at 211 when that one is
        ' present, for example "ABC" and "012" give "ABC-012".
        Bollino = Conv ( Mid ( Riga , 191 , 20 ) , VariantType . String , "" )
        Tempi = Conv ( Mid ( Riga , 211 , 6 ) , VariantType . String , "" )
        If Tempi <> "" Then
          Bollino = Bollino & "-" & Tempi
        End If
        DesArt = Conv ( Mid ( Riga , 217 , 40 ) , VariantType . String , "" )
        UM = Conv ( Mid ( Riga , 257 , 2 ) , VariantType . String , "" )
        QtaArt = Conv ( Mid ( Riga , 259 , 9 ) , VariantType . String , "" )
        QtaArt_TC = ImportaOrdiniPoltroneFrau_GetQtaUM ( QtaArt , UM )

        ' Dots are stripped from the price before conversion, for example "1.234,50" becomes
        ' "1234,50". The result is rounded to GBL_ARROTONDAMENTO_EURO.
        sPrezzo = Conv ( Mid ( Riga , 268 , 13 ) , VariantType . String , "" )
        sPrezzo = sPrezzo . Replace ( "." , "" )
        Prezzo = [Global] . Arrotonda ( CDbl ( Conv ( sPrezzo , VariantType . Double , "" ) ) , GBL_ARROTONDAMENTO_EURO , False )

        Lotto = Conv ( Mid ( Riga , 281 , 15 ) , VariantType . String , "" )
        Note = Conv ( Mid ( Riga , 301 , 60 ) , VariantType . String , "" )
        CodFiglio = Conv ( Mid ( Riga , 420 , 18 ) , VariantType . String , "" )
        Tempi = Conv ( Mid ( Riga , 438 , 6 ) , VariantType . String , "" )
        If Tempi <> "" Then
          CodFiglio = CodFiglio & "-" & Tempi
        End If
        DescFiglio = Conv ( Mid ( Riga , 444 , 40 ) , VariantType . String , "" )
        UMFiglio = Conv ( Mid ( Riga , 488 , 2 ) , VariantType . String , "" )
        QtaFiglio = Conv ( Mid ( Riga , 490 , 9 ) , VariantType . String , "" )
        ' The component quantity is divided by MoltiPerUnit, the quantity of the last record 10,
        ' giving a quantity per parent unit: a component quantity of 20 with a parent quantity of
        ' 4 gives 5. It is computed on every line but used only by record 40.
        Dim QtaFiglioDbl As Double = Conv ( QtaFiglio , VariantType . Double , "" )
        QtaFiglioDbl = Convert . ToDouble ( Arrotonda ( QtaFiglioDbl / MoltiPerUnit ) )
        QtaFiglio = Conv ( QtaFiglioDbl , VariantType . String , "" )
        QtaFiglio_TC = ImportaOrdiniPoltroneFrau_GetQtaUM ( QtaFiglio , UMFiglio )

        ' Record 10 starts a new article and an order row. It is the only record type that creates
        ' or changes orders.
        If CodRecord = "10" Then

          'Se Tempi-Lavoro è stato letto dopo , allora lo legge all'inizio
          Try
            ' Look-ahead: NumR counts from 1 over a 0-based array, so FileInput(NumR) is the line
            ' after this one. The scan runs up to the next record 10, and every record 50 found on
            ' the way replaces the article code and description with its component-position
            ' fields. Errors during the scan are ignored.
            For NrTmp As Integer = NumR To UBound ( FileInput )
              Dim Riga3 As String = FileInput ( NrTmp )
              Dim CodRecord3 As String = Conv ( Mid ( Riga3 , 53 , 2 ) , VariantType . String , "" )
              If CodRecord3 = "50" Then
                Bollino = Conv ( Mid ( Riga3 , 420 , 18 ) , VariantType . String , "" )
                Tempi = Conv ( Mid ( Riga3 , 438 , 6 ) , VariantType . String , "" )
                If Tempi <> "" Then
                  Bollino = Bollino & "-" & Tempi
                End If
                DesArt = Conv ( Mid ( Riga3 , 444 , 40 ) , VariantType . String , "" )
              End If

              If CodRecord3 = "10" Then Exit For
            Next
          Catch ex As Exception
            Dim TMP As String = ""
          End Try

          ' The previous article is saved only now, once all its record 30 notes and record 40
          ' components have been gathered.
          If art Is Nothing = False Then
            art . Salva ( True , Nothing , Nothing , "" , True , True )
          End If

          'ASSUNZIONE = Si legge prima il record 40 e poi il 10
          MoltiPerUnit = QtaArt_TC . Qta

          ' The article is loaded or created under that code. Its description, unit and selling
          ' price are overwritten, and its bill of materials is cleared so that the following
          ' record 40 lines rebuild it.
          If Bollino <> "" Then
            art = New Maga ( Bollino , True , False , Nothing , Nothing , Nothing , "" , Nothing , Nothing )
            art . Descri = DesArt
            art . UnMis1 = QtaArt_TC . UnMis
            art . PrezzoVendita . Prezzo = Prezzo
            art . DistintaBases . Clear ( )

            ' A new order is started only when the reference differs from the previous record
            ' 10's. Consecutive records with the same reference add rows to the same order. Both
            ' the destination and invoicing party are set to code "1". VsRif holds the reference
            ' that validation checks for duplicates.
            If Ordine <> CliFor Then

              obj = New OrdineClienti ( 0 , True , Nothing , Nothing , Nothing , Nothing )
              obj . CliForDest = "1"
              obj . CambioCliForDest ( obj . CliForDest )
              obj . CliForFat = obj . CliForDest
              obj . CambioCliForFat ( obj . CliForFat , False )
              obj . DataReg = DataOrdine
              obj . Num_Es . Data = DataOrdine

              obj . DataCons = DataRifOrd
              obj . VsRif = CliFor
              obj . Jolly . J1 = RifOrdCliente
              obj . Jolly . J2 = ConvNSConZero ( Conv ( Tempi3 , VariantType . Integer , "" ) , 3 ) 'tempi3

            End If

            Try

              ' The row takes code, description, price and account from the article. The unit
              ' falls back to the article's when the file gives none. The planned delivery date
              ' comes from the order's reference date.
              Dim RigaDoc = New LormeTo.OrdiniCliente_Riga
              RigaDoc . SetDefault ( )

              RigaDoc . Prodotto . Art = art . Codice

              RigaDoc . Prodotto . DescrArt = art . Descri
              Dim TempNot As String = ""
              TempNot = TempNot & "Rif.Ord.Produzione N. " & CliFor & " del " & Conv ( DataOrdine , VariantType . String , "" ) & vbCr & vbLf
              TempNot = TempNot & "Rif.Ord.Terzista   N. " & RifOrdCliente
              RigaDoc . Prodotto . Note = TempNot

              RigaDoc . Prodotto . Var = ""
              RigaDoc . Prodotto . Qta = QtaArt_TC
              If RigaDoc . Prodotto . Qta . UnMis = "" Then
                RigaDoc . Prodotto . Qta . UnMis = art . UnMis1
              End If
              RigaDoc . Prodotto . Pre = art . PrezzoVendita
              RigaDoc . Prodotto . Contropartita = art . ContrVen


              RigaDoc . Prodotto . Lotto = Lotto
              RigaDoc . DataPCons = Conv ( obj . DataCons , VariantType . Date , "" )
              obj . OrdiniCliente_Righe . Add ( RigaDoc , Nothing , Nothing , Nothing )

            Catch ex As Exception
              [Global] . Messaggio ( "Non importato articolo cod." & Conv ( art . Codice , VariantType . String , "" ) & " (Riga : " & CStr ( NumR ) & ")" & vbCr & vbLf & "Operazione non consentita" , "" , True , False , False )
              Dim s As String = ""
            End Try

            ' The order is saved after each added row, so an order with several rows is saved once
            ' for each of them.
            obj . Salva ( True , Nothing , Nothing , 0 , True )

          Else
            ' Without an article code no row is added. The loop continues, and art still points to
            ' the previous article.
            [Global] . Messaggio ( "Manca Cod. articolo sulla riga " & CStr ( NumR ) & ")" & vbCr & vbLf & "Operazione non consentita" , "" , True , False , False )
          End If

          ' The last reference is recorded whenever an order object exists, including when this
          ' record added no row, so a following record with the same reference continues that
          ' order.
          If obj Is Nothing = False Then
            Ordine = CliFor
            IDNumero = obj . Numero
          End If

        End If

        ' Record 30 adds a note line to the article currently being built.
        If CodRecord = "30" Then
          If art Is Nothing = False Then
            art . NOTE = art . NOTE & Note & vbCr & vbLf
          End If
        End If

        ' Record 40 creates the component as a plain article when it does not exist yet, then adds
        ' it to the current article's bill of materials with the per-unit quantity.
        If CodRecord = "40" Then

          Dim ArtFiglio As MagaRead
          ArtFiglio = New MagaRead ( CodFiglio , "*" , [Global].GlobalLanguage.Nessuna )

          If ArtFiglio . Exist = False Then
            Dim ArtNew As Maga
            ArtNew = New Maga ( CodFiglio , False , False , Nothing , Nothing , Nothing , "" , Nothing , Nothing )
            ArtNew . Descri = DescFiglio
            ArtNew . UnMis1 = QtaFiglio_TC . UnMis
            ArtNew . Salva ( True , Nothing , Nothing , "" , False , False )
          End If

          If art Is Nothing = False Then
            Dim CompFiglio As Maga_DistintaBase
            CompFiglio . CodFiglio = CodFiglio
            CompFiglio . Descri = DescFiglio
            CompFiglio . Note = ""
            CompFiglio . Qta = QtaFiglio_TC . Qta
            CompFiglio . PosDis = ""
            art . DistintaBases . Add ( CompFiglio , Nothing , Nothing , Nothing )
          End If

        End If

      Next

      ' The last article is saved after the loop, because articles are otherwise saved only when
      ' the next record 10 arrives.
      If art Is Nothing = False Then
        art . Salva ( True , Nothing , Nothing , "" , True , True )
      End If

    End If

    ' Runs on every path, including a cancelled file dialog: the cursor is restored and the grid
    ' is reloaded in full.
    Me . Cursor = Nothing

    FGo ( False )

  End Sub

  ''' <summary>
  ''' Turns a quantity text and a unit into a GEA_Quantita. "NR" maps to "N", while "KG" and "M" are
  ''' kept, with case ignored. Any other unit keeps the empty unit set by GEAQTA_SetQta. For example
  ''' "5" with "nr" gives 5 N. The text is stored as given and parsed to Single for Qta.
  ''' </summary>
  Function ImportaOrdiniPoltroneFrau_GetQtaUM ( ByVal sQtaArt As String , ByVal sUM As String ) As GEA_Quantita

    Dim Qta_TC As GEA_Quantita

    Qta_TC = New GEA_Quantita
    Qta_TC = GEAQTA_SetQta ( Qta_TC , 0 , "" )

    If UCase ( sUM ) = "NR" Then Qta_TC . UnMis = "N"
    If UCase ( sUM ) = "KG" Then Qta_TC . UnMis = "KG"
    If UCase ( sUM ) = "M" Then Qta_TC . UnMis = "M"

    Qta_TC . Qta_TC = sQtaArt
    Qta_TC . Qta = Conv ( Qta_TC . Qta_TC , VariantType . Single , "" )

    Return Qta_TC

  End Function

End Class
