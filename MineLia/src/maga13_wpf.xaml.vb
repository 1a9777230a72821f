' Builds a filtered stock listing by article and warehouse and lets the user reprice selected
' articles in bulk. The filter controls are turned into SQL by ComponiWhere, which produces the
' WHERE and GROUP BY tail, and by GetORDERBY. FGo then joins these to a base select from
' ALRINO.CreaSelez_GiacenzaImpegnato for the quantity and value kinds. For the costing kinds it
' hands both filter variants to ALRINO_Magazzino.GiacenzeValori_Estrai_Wpf instead. The Loaded
' handler must fill the combo boxes first, because FGo, GetORDERBY and the selection handler pick
' their branch by matching combo text against the same translated labels. Bulk repricing and the
' menu functions reuse the same filters, and repricing ends by calling FGo so the grid shows the
' new costs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

''' <summary>
''' Stock list by article and warehouse. Quantity kinds are queried here, and cost kinds are passed
''' to ALRINO_Magazzino. It also supports bulk cost revaluation of the selected rows.
''' </summary>
Public Class StockValuationWindow
    Dim SoloCampi() As String = {"MM_CODART"}
    Dim SoloCampi_Salva() As String
    ''' <summary>
    ''' Rebuilt from scratch by every ComponiWhere call as a readable summary of the active filters,
    ''' such as the date range followed by product, range, warehouse and causal parts.
    ''' </summary>
    Dim Tipo_Estrazione As String = ""
    ''' <summary>
    ''' Caption of the GIAC column. ComponiWhere resets it to the stock caption and switches it to
    ''' the difference caption when a causal filter is active, because the sum then covers only that
    ''' causal's movements.
    ''' </summary>
    Dim wDESC_DiffOGiac As String

    ''' <summary>
    ''' The selection and cost panels stay hidden until Loaded has filled every control. Loaded then
    ''' shows PanelSel, and SetPanelAggCosto drives PanelAggCosto from then on.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
        PanelAggCosto.Visibility = Windows.Visibility.Hidden

    End Sub

    ''' <summary>
    ''' Sets up the window in order: title, combo contents, link tables and defaults, visibility
    ''' rules, menu and tooltips. Only after all of that does it either load the grid or leave it
    ''' waiting for GO.
    ''' </summary>
    Private Sub MAGA13_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Call SetWindow(CType(Me, System.Windows.Window), "Elenco Giacenze e Valorizzazioni", True, True)
        Call GarroNor.GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        '4) Funzione evento se si vuole forzare il click del tasto GO da codice
        AddHandler UC_MenuBar.FGo, Sub() FGo(True, False)

        Call ComboBoxTipoEstr.Items.Clear()
        ' FGo, GetORDERBY's sibling handlers and ComboBoxTipoEstr_SelectionChanged compare against
        ' these entries by their translated text, so the strings passed to Traduci must match
        ' those used there. The current cost, average cost, LIFO and FIFO entries match none of
        ' the first three tests and go to the costing branch.
        ComboBoxTipoEstr.Items.Add(Traduci("Solo Giacenze", GlobalLanguage.Automatic_Translation))
        ComboBoxTipoEstr.Items.Add(Traduci("Giacenze, Impegnato e Ordinato", GlobalLanguage.Automatic_Translation))
        ComboBoxTipoEstr.Items.Add(Traduci("Valore (Costo)", GlobalLanguage.Automatic_Translation))
        ComboBoxTipoEstr.Items.Add(Traduci("Costo Corrente", GlobalLanguage.Automatic_Translation))
        ComboBoxTipoEstr.Items.Add(Traduci("Costo Medio", GlobalLanguage.Automatic_Translation))
        ComboBoxTipoEstr.Items.Add("LIFO")
        ComboBoxTipoEstr.Items.Add("FIFO")
        ComboBoxTipoEstr.SelectedIndex = 0

        Call ComboBoxOrderBy.Items.Clear()
        ' GetORDERBY matches these labels by translated text. The first entry has no explicit test
        ' there and is served by its final default branch.
        ComboBoxOrderBy.Items.Add(Traduci("Cod.Magaz + Cod.Art.", GlobalLanguage.Automatic_Translation))
        ComboBoxOrderBy.Items.Add(Traduci("Cod.Magaz + Desc.Art.", GlobalLanguage.Automatic_Translation))
        ComboBoxOrderBy.Items.Add(Traduci("Desc.Magaz + Cod.Art.", GlobalLanguage.Automatic_Translation))
        ComboBoxOrderBy.Items.Add(Traduci("Desc.Magaz + Desc.Art.", GlobalLanguage.Automatic_Translation))
        ComboBoxOrderBy.Items.Add(Traduci("Codice Articolo", GlobalLanguage.Automatic_Translation))
        ComboBoxOrderBy.Items.Add(Traduci("Descrizione Articolo", GlobalLanguage.Automatic_Translation))
        ComboBoxOrderBy.SelectedIndex = 0


        ' BtnAggCosto reads this combo by SelectedIndex, not text. Index 0 keeps the article's
        ' stored cost, and indexes 1 to 4 map in this order to current, average, LIFO and FIFO
        ' valuation, so the insertion order is part of that mapping.
        ComboBoxTipoEstrAggCosto.Items.Clear()
        ComboBoxTipoEstrAggCosto.Items.Add(Traduci("Costo Stesso", GlobalLanguage.Automatic_Translation))
        ComboBoxTipoEstrAggCosto.Items.Add(Traduci("Costo Corrente", GlobalLanguage.Automatic_Translation))
        ComboBoxTipoEstrAggCosto.Items.Add(Traduci("Costo Medio", GlobalLanguage.Automatic_Translation))
        ComboBoxTipoEstrAggCosto.Items.Add("LIFO")
        ComboBoxTipoEstrAggCosto.Items.Add("FIFO")
        ComboBoxTipoEstrAggCosto.SelectedIndex = 0

        Call ALRINO.SetLinkTables(CType(LinkTableMagaz, ClsB_BaseUC.UCWPF_LinkTable), LormeTo.GEA_SetLinkTable.Anag, "Magazzino", "", True, True)
        ' A profile restricted to one warehouse presets the code and disables the control. This
        ' way ComponiWhere and GetORDERBY always see that warehouse.
        If Gea.Profili_VisualizzaSoloMagaz <> "" Then
            LinkTableMagaz.TxtCod.Text = Gea.Profili_VisualizzaSoloMagaz
            CType(LinkTableMagaz, UIElement).IsEnabled = False
        End If
        ' When the company name contains this particular string, the warehouse is preset to the
        ' global default. Unlike the profile case, the control stays editable.
        If InStr(UCase(COMPANY_NAME), "ALFAVERDE") > 0 Then LinkTableMagaz.TxtCod.Text = Gea.GetGBL_MAGAZ

        Call Gea.SetComboBox_CausaleMagaz(ComboCausale)

        Call ALRINO.SetLinkTables(CType(LinkTableArticolo, ClsB_BaseUC.UCWPF_LinkTable), LormeTo.GEA_SetLinkTable.Magaz, "", "", True, True)

        ' The movement range starts the day after the date held in GBL_DATACH_MAGAZ and ends on
        ' the last day of the current year. ComponiWhere uses both ends inclusively through
        ' BETWEEN.
        DateTimeDaDataDoc.DateValue = Gea.GBL_DATACH_MAGAZ.AddDays(1)
        DateTimeADataDoc.DateValue = Conv("31/12/" & Now.Year.ToString, VariantType.Date)

        Call Gea.SetComboBox_TipoArt(ComboTipoArt)
        Call Gea.SetComboBox_Famiglia(ComboFamiglia)
        Call Gea.SetComboBox_Categoria(ComboCategoria, "")
        ' A far-future delivery limit, so that by default no order line is excluded by its
        ' expected delivery date.
        DateTimeConsegnaMax.DateValue = Conv("31/12/2100", VariantType.Date)
        Call ALRINO.SetLinkTables(CType(LinkTableForn, ClsB_BaseUC.UCWPF_LinkTable), LormeTo.GEA_SetLinkTable.Anag, "Fornitore Abituale", "", True, True)

        ' Re-applies the visibility rules for the current extraction kind now that every dependent
        ' control exists.
        Call ComboBoxTipoEstr_SelectionChanged(Me, Nothing)

        CheckBoxAggCosto.Visibility = Windows.Visibility.Visible
        ' Called directly so the cost panel matches the checkbox's current state. SetPanelAggCosto
        ' reads IsChecked, so this works whether the box starts checked or not.
        Call CheckBoxAggCosto_Checked(Me, Nothing)

        Call CreaBarraMenu()

        BtnAggCosto.Content = Traduci("Rivalorizza Costo")

        ' Tooltips are attached only when the global tooltip setting is on.
        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            Dim wTooltipAggCosto As String
            wTooltipAggCosto = Traduci("Consente di fare operazioni massive di aggiornamento del costo")
            wTooltipAggCosto = wTooltipAggCosto & vbCrLf &
                                            Traduci("Se non si conosce esattamente il funzionamento dei comandi prima di procedere su tutti gli articoli") & vbCrLf &
                                            Traduci("si consiglia di eseguire l'operazione solo su un piccolo numero di righe filtrandone la ricerca") & vbCrLf &
                                            Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI")
            CheckBoxAggCosto.ToolTip = wTooltipAggCosto
            PanelAggCosto.ToolTip = wTooltipAggCosto
            CType(DateTimeConsegnaMax, FrameworkElement).ToolTip = Traduci("Considera solo le righe ordine che hanno una data di prevista consegna entro la data indicata")
            CheckOrdiniSoloSuMagaz.ToolTip = Traduci("Mostra le quantità in ordine (Impegnato da clienti/Ordinato a fornitori)  solo sulle righe del magazzino principale")
            CheckAltriDatiArticolo.ToolTip = Traduci("Mostra le colonne famiglia, categoria e tipo articolo")
            CheckSoloGiacMaggioriZero.ToolTip = Traduci("Mostra solo gli articoli con giacenza maggiore di zero")
            CheckAggiornaCosto.ToolTip = Traduci("Archivia il valore calcolato dell'articolo sulla proprietà costo della scheda" & vbCrLf &
                                                 Traduci("Questo rende più veloce le estrazioni successive"))
            CheckIncludiMargine.ToolTip = Traduci("Mostra il prezzo di vendita e il margine di guadagno")
        End If

        PanelSel.Visibility = Windows.Visibility.Visible
        ' When automatic grid loading is enabled globally, the query runs at once. Otherwise the
        ' grid is put in its waiting state until GO is pressed.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub


    ''' <summary>
    ''' Adds a Functions menu with the committed-quantity view. The two size/colour entries are
    ''' added only when GBL_TAGLIECOLORI is on.
    ''' </summary>
    Sub CreaBarraMenu()

        Dim Continua As Boolean = True

        Dim wMenuItemUserClick As MenuItem = Wpf_SetMenuItem("Funzioni")
        Call wMenuItemUserClick.Items.Add(Wpf_SetMenuItem("Visualizza Impegnato e Disponibilità", AddressOf VisuaImpegnato))
        If Gea.GBL_TAGLIECOLORI = True Then
            Call wMenuItemUserClick.Items.Add(Wpf_SetMenuItem("Visualizza Quantità per Taglie/Colori", AddressOf VisuaTC))
            Call wMenuItemUserClick.Items.Add(Wpf_SetMenuItem("Stampe per Taglie/Colori", AddressOf StampaGiacenzePerTaglia))
        End If
        Call UC_MenuBar.AddMenu(wMenuItemUserClick)

    End Sub

    ''' <summary>
    ''' Builds the SQL tail from the filter controls. IsDetails adds warehouse code and name to the
    ''' GROUP BY so rows become per article per warehouse. AncheListino adds the price-list columns.
    ''' bNoGroupBy returns only the WHERE part, which VisuaTC and StampaGiacenzePerTaglia pass on as
    ''' a bare filter fragment.
    ''' </summary>
    Public Function ComponiWhere(Optional IsDetails As Boolean = False, Optional WhereAgg As String = "", Optional AncheListino As Boolean = True, Optional bNoGroupBy As Boolean = False) As String

        ' A condition that is always true, so every later filter can simply start with " AND".
        Dim Wh As String = "WHERE 0 = 0"
        wDESC_DiffOGiac = "Giacenza"

        Wh = Wh & " AND MM_DATAMOV BETWEEN " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.DatePerStorProc)
        Wh = Wh & " AND " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.DatePerStorProc)

        Tipo_Estrazione = ""
        Tipo_Estrazione = "dal " + Conv(DateTimeDaDataDoc.DateValue, VariantType.String)
        Tipo_Estrazione = Tipo_Estrazione + " al " + Conv(DateTimeADataDoc.DateValue, VariantType.String)

        ' Drops movement rows that have neither a loaded nor an unloaded quantity.
        Wh = Wh & " AND (MM_MOV.MM_QTACAR <> 0 OR MM_MOV.MM_QTASCAR <> 0) "

        Dim wVal As String
        wVal = LinkTableArticolo.TxtCod.Text
        If wVal <> "" Then
            ' With the components option checked, the single-article filter widens to the list
            ' that CSQL_GetElencoComponentiDistintaBase returns for that article.
            If CheckAncheComponenti.IsChecked Then
                Wh = Wh & " AND MM_CODART IN " & ALRINO.CSQL_GetElencoComponentiDistintaBase(wVal)
            Else
                Wh = Wh & " AND MM_CODART = " & CSQL(wVal, ConvSQL.Numerico)
            End If
            Tipo_Estrazione = Tipo_Estrazione + ", Cod.Prodotto " + Conv(wVal, VariantType.String)
        End If

        Dim DaCod As String
        DaCod = TextDaCod.Text
        Dim ACod As String
        ACod = TextACod.Text
        ' The range applies only when a from-code is given, and the to-code is added only on top
        ' of it. For example, from "A100" with an empty to-code yields just MM_CODART >= "A100",
        ' and a to-code alone is ignored.
        If DaCod <> "" Then
            Wh = Wh & " AND (MM_CODART >= " & CSQL(DaCod, ConvSQL.Numerico)
            If ACod <> "" Then Wh = Wh & " AND MM_CODART <= " & CSQL(ACod, ConvSQL.Numerico)
            Wh = Wh & ") "
            Tipo_Estrazione = Tipo_Estrazione + ", Range Cod.Prodotti " + Conv(DaCod, VariantType.String) + " - " + Conv(ACod, VariantType.String)
        End If

        DaCod = Conv(LinkTableMagaz.TxtCod.Text, VariantType.String)
        If DaCod <> "" Then
            Wh = Wh & " AND MM_MAGAZ = " & CSQL(DaCod, ConvSQL.Numerico)
            Tipo_Estrazione = Tipo_Estrazione + ", Magaz. " + Conv(DaCod, VariantType.String)
        End If

        ' A causal filter also changes the GIAC column caption through wDESC_DiffOGiac.
        wVal = GetComboBox_Value(ComboCausale, True)
        If wVal <> "" Then
            Wh = Wh & " AND MM_CAUSALE = " & CSQL(wVal, ConvSQL.Numerico)
            Tipo_Estrazione = Tipo_Estrazione + ", Causale. " + Conv(wVal, VariantType.String)
            wDESC_DiffOGiac = "Differenza"
        End If

        ' These three filters and the supplier filter reference MA_ANAG columns, so the fragment
        ' can only be appended to a query that joins the article table under that name.
        wVal = GetComboBox_Value(ComboTipoArt, True)
        If wVal <> "" Then Wh = Wh & " AND MA_ANAG.MA_TIPO = " & CSQL(wVal, ConvSQL.Numerico)

        wVal = GetComboBox_Value(ComboFamiglia, True)
        If wVal <> "" Then Wh = Wh & " AND MA_ANAG.MA_FAMIGLIA = " & CSQL(wVal, ConvSQL.Numerico)

        wVal = GetComboBox_Value(ComboCategoria, True)
        If wVal <> "" Then Wh = Wh & " AND MA_ANAG.MA_CATEG = " & CSQL(wVal, ConvSQL.Numerico)

        wVal = LinkTableForn.TxtCod.Text
        If wVal <> "" Then Wh = Wh & " AND MA_ANAG.MA_FORN = " & CSQL(wVal, ConvSQL.Numerico)

        ' WhereAgg is appended verbatim as one more AND condition.
        If WhereAgg <> "" Then
            Wh = Wh & " AND " & WhereAgg & " "
        End If

        If bNoGroupBy = True Then
            Return Wh
        End If

        ' GROUP BY lists the non-aggregated columns of the select it is appended to. Every entry
        ' ends with ", " so that optional blocks can be inserted anywhere before MM_VAR.
        Wh = Wh & " GROUP BY MM_MOV.MM_CODART, "
        Wh = Wh & "MA_ANAG.MA_DESCRI, "
        Wh = Wh & "MA_ANAG.MA_UNMIS1, "
        Wh = Wh & "MA_ANAG.MA_COSTO, "
        Wh = Wh & "MA_ANAG.MA_TIPO, "
        Wh = Wh & "MA_ANAG.MA_FAMIGLIA, "
        Wh = Wh & "MA_ANAG.MA_CATEG, "

        If AncheListino = True Then
            Wh = Wh & "LS_LIST.LS_PREZZO, "
            Wh = Wh & "LS_LIST.LS_SC1, "
            Wh = Wh & "LS_LIST.LS_SC2, "
            Wh = Wh & "LS_LIST.LS_SC3, "
        End If

        If IsDetails = True Then
            Wh = Wh & "MM_MOV.MM_MAGAZ, "
            Wh = Wh & "AN_ANAG.AN_RAGSOC, "
        End If

        Wh = Wh & "MM_MOV.MM_VAR, "

        ' Removes the trailing ", ". Because MM_VAR is always the last entry, exactly two
        ' characters go, for example "..., MM_MOV.MM_VAR, " becomes "..., MM_MOV.MM_VAR".
        Wh = Mid(Wh, 1, Len(Wh) - 2)

        Return Wh

    End Function

    ''' <summary>
    ''' Runs the extraction for the current filters and fills UC_ListWiew. The wait cursor is set
    ''' first and cleared at the end, whatever the outcome.
    ''' </summary>
    Public Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)

        Me.Cursor = Cursors.Wait

        Dim Wh As String


        Wh = ComponiWhere(, , True)

        Try

            Dim wTipoEstrazione As String
            wTipoEstrazione = ComboBoxTipoEstr.Text
            ' The stock-only, stock-with-commitments and cost-value kinds are built here from the
            ' base select. All other kinds are delegated in the Else branch.
            If wTipoEstrazione = Traduci("Solo Giacenze") OrElse wTipoEstrazione = Traduci("Giacenze, Impegnato e Ordinato") OrElse wTipoEstrazione = Traduci("Valore (Costo)") Then

                Dim wConsideraImpeg As Boolean = False
                If ComboBoxTipoEstr.Text = Traduci("Giacenze, Impegnato e Ordinato") Then wConsideraImpeg = True

                ' Commitment and order quantities are requested only for the
                ' stock-with-commitments kind. The delivery limit and main-warehouse option are
                ' passed along for that case.
                Wh = ALRINO.CreaSelez_GiacenzaImpegnato(wConsideraImpeg, CheckAltriDatiArticolo.IsChecked, DateTimeConsegnaMax.DateValue, CheckOrdiniSoloSuMagaz.IsChecked)

                Dim wwh As String

                ' Filter grouped per warehouse, without price-list columns in the GROUP BY.
                wwh = ComponiWhere(True, , False)

                Dim wOrderBy As String = GetORDERBY()

                Dim wsql As String = Wh & " " & wwh & " " & wOrderBy

                ' To keep only nonzero stock, the grouped query becomes derived table T1 filtered
                ' on GIAC. The ORDER BY prefixes are rewritten because the inner table names are
                ' not visible outside the subquery, for example "MM_MOV.MM_MAGAZ,
                ' MA_ANAG.MA_DESCRI" becomes "T1.MM_MAGAZ, T1.MA_DESCRI".
                If CheckSoloGiacMaggioriZero.IsChecked Then
                    wOrderBy = SOSTSTRINGA(wOrderBy, "MM_MOV", "T1")
                    wOrderBy = SOSTSTRINGA(wOrderBy, "MA_ANAG", "T1")
                    wOrderBy = SOSTSTRINGA(wOrderBy, "AN_ANAG", "T1")

                    wsql = "SELECT T1.* FROM (" & Wh & " " & wwh & ") T1 WHERE T1.GIAC <> 0 " & wOrderBy
                End If

                ' The dataset is bound to the grid before the DBMaster is closed, and the grid
                ' then works from DBM.DS.
                Dim DBM As DBMaster
                DBM = New DBMaster
                Call DBM.Open("", Nothing, wsql)

                Call UC_ListWiew.SetControl(DBM.DS)

                Call DBM.Close()
                DBM = Nothing

                ' Columns are added by the aliases produced by the base select. Warehouse and
                ' article columns always come first, and the variant column appears only when
                ' GBL_VARIANTI is on.
                Call UC_ListWiew.AddColumn("MM_MAGAZ", 60, "Cod.Magazzino")
                Call UC_ListWiew.AddColumn("AN_RAGSOC", 120, "Magazzino")

                Call UC_ListWiew.AddColumn("MM_CODART", 160, "Cod.Articolo")
                Call UC_ListWiew.AddColumn("MA_DESCRI", 120, "Articolo")

                If Gea.GBL_VARIANTI = True Then
                    Call UC_ListWiew.AddColumn("MM_VAR", 50, "Variante")
                End If

                Call UC_ListWiew.AddColumn("MA_UNMIS1", 40, "U.M.")
                If CheckAltriDatiArticolo.IsChecked Then
                    Call UC_ListWiew.AddColumn("MA_TIPO", 120, "Tipo")
                    Call UC_ListWiew.AddColumn("MA_FAMIGLIA", 120, "Famiglia")
                    Call UC_ListWiew.AddColumn("MA_CATEG", 120, "Categoria")
                End If

                ' QC, QS and GIAC are the loaded, unloaded and net quantity aliases. GIAC takes
                ' the caption chosen by ComponiWhere.
                Call UC_ListWiew.AddColumn("QC", 90, "Qta Caricate", GetType(Single), , , , , "{0:n2}")
                Call UC_ListWiew.AddColumn("QS", 90, "Qta Scaricate", GetType(Single), , , , , "{0:n2}")

                Call UC_ListWiew.AddColumn("GIAC", 90, wDESC_DiffOGiac, GetType(Single), , , , , "{0:n2}")

                ' Unit and total value columns appear only for the cost-value kind.
                If ComboBoxTipoEstr.Text = Traduci("Valore (Costo)") Then

                    Call UC_ListWiew.AddColumn("COSTO", 90, "Valore unitario", GetType(Single), , , , , "{0:n2}")
                    Call UC_ListWiew.AddColumn("VALORE", 90, "Valore Totale", GetType(Double), , , , , "{0:n2}")

                End If

                ' Commitment, order and availability columns appear only when the base select was
                ' built with commitments.
                If ComboBoxTipoEstr.Text = Traduci("Giacenze, Impegnato e Ordinato") Then

                    Call UC_ListWiew.AddColumn("IMPEGNATO_DAORD", 80, "Impegnato Ordini Clienti", GetType(Single), , , , , "{0:n2}")
                    Call UC_ListWiew.AddColumn("IMPEGNATO_DALAV", 80, "Impegnato Lavorazione", GetType(Single), , , , , "{0:n2}")
                    Call UC_ListWiew.AddColumn("GIACNOIMPEG", 80, "Disponibilità Netta (Giac.-Impeg.)", GetType(Single), , , , , "{0:n2}")
                    Call UC_ListWiew.AddColumn("ORDINATO", 80, "Ordinato a Fornitori", GetType(Single), , , , , "{0:n2}")
                    Call UC_ListWiew.AddColumn("INLAVORAZIONE", 80, "In Lavorazione", GetType(Single), , , , , "{0:n2}")
                    Call UC_ListWiew.AddColumn("DISPO", 80, "Disponibilità Lorda (Giac.-Impeg.+Ord.Forn.+In Lav.)", GetType(Single), , , , , "{0:n2}")

                End If

                Call UC_ListWiew.SetGrigliaAttiva()

            Else

                ' Costing kinds get both filter variants, the ungrouped-by-warehouse one and the
                ' per-warehouse one, plus the selected kind, dates, warehouse, ordering and the
                ' cost-update, nonzero, margin and extra-data flags.
                Dim wOrderBy As String = GetORDERBY()

                Call ALRINO_Magazzino.GiacenzeValori_Estrai_Wpf(ComponiWhere(, , True), ComponiWhere(True, , True), UC_ListWiew,
                                                                ComboBoxTipoEstr.SelectedItem, DateTimeDaDataDoc.DateValue, DateTimeADataDoc.DateValue, LinkTableMagaz.TxtCod.Text, wOrderBy,
                                                             CheckAggiornaCosto.IsChecked, CheckSoloGiacMaggioriZero.IsChecked, CheckIncludiMargine.IsChecked, CheckAltriDatiArticolo.IsChecked)
                Call UC_ListWiew.SetGrigliaAttiva()

            End If

        Catch ex As Exception
            ' Any failure is reported as a message only, and execution continues to the cursor
            ' reset below.
            Call Messaggio(ex.Message)
        End Try

        ' Also reached after a failed extraction, because the Catch above only shows the message,
        ' so the cursor is restored in both cases.
        CheckBoxAggCosto.Visibility = Windows.Visibility.Visible
        Me.Cursor = Nothing


    End Sub

    ''' <summary>
    ''' Maps the ordering combo to an ORDER BY clause with a leading space so it can be appended
    ''' directly. When a warehouse filter is set, the warehouse key is dropped because every row
    ''' shares that warehouse. For example, the code-warehouse plus description choice with a
    ''' warehouse set gives " ORDER BY MA_ANAG.MA_DESCRI".
    ''' </summary>
    Public Function GetORDERBY() As String
        Dim wMagaz As String = Conv(LinkTableMagaz.TxtCod.Text, VariantType.String)

        Dim Ord As String = ""
        Dim wVal As String = Conv(ComboBoxOrderBy.SelectedItem, VariantType.String)
        Dim bVai As Boolean

        bVai = wVal = Traduci("Cod.Magaz + Desc.Art.")
        If bVai = True Then

            Ord = " ORDER BY MM_MOV.MM_MAGAZ, MA_ANAG.MA_DESCRI"
            If wMagaz <> "" Then
                Ord = " ORDER BY MA_ANAG.MA_DESCRI"
            End If

        Else

            bVai = wVal = Traduci("Desc.Magaz + Cod.Art.")
            If bVai = True Then

                Ord = " ORDER BY AN_ANAG.AN_RAGSOC, MM_MOV.MM_CODART"
                If wMagaz <> "" Then
                    Ord = " ORDER BY MM_MOV.MM_CODART"
                End If

            Else

                bVai = wVal = Traduci("Desc.Magaz + Desc.Art.")
                If bVai = True Then

                    Ord = " ORDER BY AN_ANAG.AN_RAGSOC, MA_ANAG.MA_DESCRI"
                    If wMagaz <> "" Then
                        Ord = " ORDER BY MA_ANAG.MA_DESCRI"
                    End If


                Else

                    bVai = wVal = Traduci("Codice Articolo")
                    If bVai = True Then

                        Ord = " ORDER BY MM_MOV.MM_CODART"

                    Else

                        bVai = wVal = Traduci("Descrizione Articolo")
                        If bVai = True Then

                            Ord = " ORDER BY MA_ANAG.MA_DESCRI"

                        Else

                            ' Default branch: it serves the first combo entry and any text that
                            ' matches no label.
                            Ord = " ORDER BY MM_MOV.MM_MAGAZ, MM_MOV.MM_CODART"
                            If wMagaz <> "" Then
                                Ord = " ORDER BY MM_MOV.MM_CODART"
                            End If


                        End If

                    End If

                End If

            End If

        End If

        Return Ord

    End Function

    ''' <summary>
    ''' Resets visibility, then shows cost-update and margin only for the costing kinds, because
    ''' only GiacenzeValori_Estrai_Wpf receives those flags. The delivery panel and main-warehouse
    ''' option show only for the commitments kind, the one case where FGo passes them to
    ''' CreaSelez_GiacenzaImpegnato.
    ''' </summary>
    Private Sub ComboBoxTipoEstr_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged

        CheckAggiornaCosto.Visibility = Windows.Visibility.Visible
        CheckIncludiMargine.Visibility = Windows.Visibility.Visible
        PanelDateConsegne.Visibility = Windows.Visibility.Hidden
        CheckOrdiniSoloSuMagaz.Visibility = Windows.Visibility.Hidden

        Dim wTipoEstrazione As String
        wTipoEstrazione = Conv(ComboBoxTipoEstr.SelectedItem, VariantType.String)
        If wTipoEstrazione = Traduci("Solo Giacenze") OrElse wTipoEstrazione = Traduci("Valore (Costo)") Then
            CheckAggiornaCosto.Visibility = Windows.Visibility.Hidden
            CheckIncludiMargine.Visibility = Windows.Visibility.Hidden
        ElseIf wTipoEstrazione = Traduci("Giacenze, Impegnato e Ordinato") Then
            CheckAggiornaCosto.Visibility = Windows.Visibility.Hidden
            CheckIncludiMargine.Visibility = Windows.Visibility.Hidden
            PanelDateConsegne.Visibility = Windows.Visibility.Visible
            CheckOrdiniSoloSuMagaz.Visibility = Windows.Visibility.Visible
        End If


    End Sub

    ''' <summary>
    ''' Both check-state events route to SetPanelAggCosto, so the panel always follows IsChecked.
    ''' </summary>
    Private Sub CheckBoxAggCosto_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxAggCosto.Unchecked

        Call SetPanelAggCosto()

    End Sub

    Private Sub CheckBoxAggCosto_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxAggCosto.Checked

        Call SetPanelAggCosto()

    End Sub

    ''' <summary>
    ''' Every time the panel is shown, the markup resets to 0 and the rounding step to "0,01".
    ''' Values typed earlier are discarded on each re-check.
    ''' </summary>
    Public Sub SetPanelAggCosto()

        If CheckBoxAggCosto.IsChecked Then
            PanelAggCosto.Visibility = Windows.Visibility.Visible
            TxtRicarico.Text = "0"
            TxtArrotondamento.Text = "0,01"
        Else
            PanelAggCosto.Visibility = Windows.Visibility.Hidden
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the category list for the chosen family, then restores the category text that was
    ''' there before. If reading the family fails, the empty string is used, the same value passed
    ''' at load.
    ''' </summary>
    Private Sub ComboFamiglia_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged

        Dim wTextCategoria As String = Conv(ComboCategoria.Text, VariantType.String)
        Dim wTextFamiglia As String = ""
        Try
            wTextFamiglia = Conv(ComboFamiglia.SelectedValue.text, VariantType.String)
        Catch ex As Exception

        End Try
        Call Gea.SetComboBox_Categoria(ComboCategoria, wTextFamiglia)
        ComboCategoria.Text = wTextCategoria

    End Sub

    ''' <summary>
    ''' Reprices the articles behind the selected rows, then reloads the grid. At least one row must
    ''' be selected, and the confirmation defaults to No.
    ''' </summary>
    Private Sub BtnAggCosto_Click(sender As Object, e As RoutedEventArgs) Handles BtnAggCosto.Click

        If UC_ListWiew.ListView1.SelectedItems.Count < 1 Then
            Call Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        Dim wMX As String

        wMX = ""
        wMX = wMX & Traduci("Stanno per essere modificati i prezzi su tutte le righe selezionate") & vbCrLf
        wMX = wMX & Traduci("Al nuovo valore assegnato sarà applicato un ricarico del") & " " & Conv(TxtRicarico.Text, VariantType.String) & "%" & vbCrLf
        wMX = wMX & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf
        wMX = wMX & Traduci("Si vuole procedere ?") & vbCrLf

        If Wpf_MessageBox(wMX, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MsgBoxStyle.DefaultButton2, False, False) = System.Windows.Forms.DialogResult.Yes Then

            ' The global transaction flag is saved, switched off for the loop, and restored after
            ' the reload.
            Dim wTempTrans As Boolean
            wTempTrans = DB_USETRANSACTION
            DB_USETRANSACTION = False

            Me.Cursor = System.Windows.Input.Cursors.Wait

            Dim wColMAMovCosti As New Collection
            Call ClearCollection(wColMAMovCosti)

            Dim ContaMovAggCosto As Long = 0

            ' The selection is copied to a list first, because DoEvents lets the UI run during the
            ' loop while the live SelectedItems collection could change.
            For Each RowView As DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()

                ' Yields to the UI so the progress label repaints between articles.
                DoEvents()

                Dim wMA_CODART, wMM_VAR As String
                wMA_CODART = Conv(RowView.Item("MM_CODART"), VariantType.String)
                wMM_VAR = ""
                If Gea.GBL_VARIANTI = True Then
                    wMM_VAR = Conv(RowView.Item("MM_VAR"), VariantType.String)
                End If

                Dim wBar As Boolean = True

                ' The Collection is keyed by article code, and Item throws for a missing key,
                ' which leaves wBar True. Each article is repriced only once even when it is
                ' selected on several warehouse or variant rows, using the variant of the first
                ' such row.
                Try
                    If Conv(wColMAMovCosti.Item(wMA_CODART), VariantType.String) = Conv(wMA_CODART, VariantType.String) Then
                        wBar = False
                    End If
                Catch ex As Exception

                End Try

                If wBar = True Then

                    Try
                        Call wColMAMovCosti.Add(wMA_CODART, wMA_CODART)
                    Catch ex As Exception

                    End Try

                    ' Only articles found by Maga are updated. Rows whose code no longer exists
                    ' are skipped silently.
                    Dim wMA As New Maga(wMA_CODART)

                    If wMA.Exist = True Then
                        Dim wCosto_Altro As Double = Conv(wMA.Costo, VariantType.Double)
                        Dim wTV As GEA_TipoValorizzazione = 0
                        ' SelectedIndex 0 leaves wTV at 0, so the stored cost is kept and only
                        ' markup and rounding apply.
                        Select Case ComboBoxTipoEstrAggCosto.SelectedIndex
                            Case 1
                                wTV = GEA_TipoValorizzazione.CostoCorrente
                            Case 2
                                wTV = GEA_TipoValorizzazione.CostoMedio
                            Case 3
                                wTV = GEA_TipoValorizzazione.LIFO
                            Case 4
                                wTV = GEA_TipoValorizzazione.FIFO
                        End Select
                        ' The valuation runs from the day after the GBL_DATACH_MAGAZ date up to a
                        ' far-future date, for the row's variant.
                        If wTV <> 0 Then wCosto_Altro = wMA.GetValore(wTV, Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, wMM_VAR, , 1, , , , False)

                        LabelEstr_SetText(UC_MenuBar.LabelEstr, Traduci("Elaborazione in corso") & " : " & Conv(wMA_CODART, VariantType.String))

                        ' Markup is applied only when positive. For example, cost 10 with markup
                        ' 20 gives 10 + 10 * 20 / 100 = 12, which Arrotonda then rounds using the
                        ' step in TxtArrotondamento.
                        If Conv(TxtRicarico.Text, VariantType.Single) > 0 Then wCosto_Altro = wCosto_Altro + (wCosto_Altro * Conv(TxtRicarico.Text, VariantType.Single) / 100)
                        wCosto_Altro = Arrotonda(wCosto_Altro, Conv(TxtArrotondamento.Text, VariantType.Single))

                        wMA.Costo = Conv(wCosto_Altro, VariantType.Double)

                        Call wMA.Salva(True)

                    End If

                End If

            Next

            Call LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            ' Reloads the grid so the listing reflects the saved costs.
            Call FGo(False, True)

            Me.Cursor = Nothing

            DB_USETRANSACTION = wTempTrans

        End If

    End Sub

    ''' <summary>
    ''' Shows committed, ordered and in-progress quantities for exactly one selected row. Any other
    ''' selection count only shows a prompt.
    ''' </summary>
    Sub VisuaImpegnato(sender As Object, e As System.EventArgs)

        If UC_ListWiew.ListView1.SelectedItems.Count <> 1 Then
            Call Messaggio("Selezionare la riga da gestire")
            Exit Sub
        End If

        Try
            Dim RowView As DataRowView

            RowView = UC_ListWiew.ListView1.SelectedItem

            Dim wMA_CODART, wMM_VAR, wMM_MAGAZ As String
            wMA_CODART = Conv(RowView.Item("MM_CODART"), VariantType.String)
            wMM_VAR = ""
            If Gea.GBL_VARIANTI = True Then
                wMM_VAR = Conv(RowView.Item("MM_VAR"), VariantType.String)
            End If
            wMM_MAGAZ = Conv(LinkTableMagaz.TxtCod.Text, VariantType.String)
            ' The row's MM_MAGAZ wins when the column exists. Reading it throws for listings
            ' without that column, leaving the filter's warehouse in place.
            Try
                wMM_MAGAZ = Conv(RowView.Item("MM_MAGAZ"), VariantType.String)
            Catch ex As Exception

            End Try

            Dim wMA As New Maga(wMA_CODART)
            Dim wRes As String
            wRes = Traduci("Magazzino") & " : " & Conv(wMM_MAGAZ, VariantType.String) & vbCrLf
            wRes = wRes & Traduci("Articolo") & "  : " & Conv(wMA.Codice, VariantType.String) & " - " & Conv(wMA.Descri, VariantType.String) & vbCrLf
            If Conv(wMM_VAR, VariantType.String) <> "" Then wRes = wRes & Traduci("Variante") & "  : " & Conv(wMM_VAR, VariantType.String) & vbCrLf
            wRes = wRes & vbCrLf

            Dim wQta As GEA_Quantita

            ' Customer-order commitments and supplier orders use a far-future cutoff, while the
            ' production figures take no date.
            wQta = wMA.GetImpegnatoDaOrdini_GEAQTA(wMM_VAR, wMM_MAGAZ, #12/31/2100#)
            wRes = wRes & Traduci("Impegnato Ordini Clienti") & " : " & ConvNSFormat(wQta.Qta, Gea.GetGBL_DECIMALI_QTA, 11, True, True, False, False) & " " & Conv(wMA.UnMis1, VariantType.String) & vbCrLf

            wQta = wMA.GetImpegnatoDaLavorazioni_GEAQTA(wMM_VAR, wMM_MAGAZ)
            wRes = wRes & Traduci("Impegnato su Lavorazioni") & " : " & ConvNSFormat(wQta.Qta, Gea.GetGBL_DECIMALI_QTA, 11, True, True, False, False) & " " & Conv(wMA.UnMis1, VariantType.String) & vbCrLf

            wQta = wMA.GetOrdinato_GEAQTA(wMM_VAR, wMM_MAGAZ, #12/31/2100#)
            wRes = wRes & Traduci("Ordinato a Fornitore") & " ....:  " & ConvNSFormat(wQta.Qta, Gea.GetGBL_DECIMALI_QTA, 11, True, True, False, False) & " " & Conv(wMA.UnMis1, VariantType.String) & vbCrLf

            wQta = wMA.GetInLavorazioni_GEAQTA(wMM_VAR, wMM_MAGAZ)
            wRes = wRes & Traduci("In Lavorazione") & " ..........: " & ConvNSFormat(wQta.Qta, Gea.GetGBL_DECIMALI_QTA, 11, True, True, False, False) & " " & Conv(wMA.UnMis1, VariantType.String) & vbCrLf

            Call Wpf_MessageBox(wRes)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Asks for a quantity kind from 1 to 9 and shows its breakdown by size and colour for the
    ''' selected article. Any value outside 1 to 9 exits silently.
    ''' </summary>
    Sub VisuaTC(sender As Object, e As System.EventArgs)

        Try

            Dim RowView As DataRowView
            RowView = UC_ListWiew.ListView1.SelectedItem
            If RowView Is Nothing Then
                Call Messaggio("Selezionare la riga da gestire")
                Exit Sub
            End If

            Dim wStr As String
            wStr = vbCrLf
            wStr = wStr & "1 - Quantità Caricata" & vbCrLf
            wStr = wStr & "2 - Quantità Scaricata" & vbCrLf
            wStr = wStr & "3 - Giacenza" & vbCrLf
            wStr = wStr & "4 - Impegnato Da Ordini Clienti" & vbCrLf
            wStr = wStr & "5 - Impegnato Da Lavorazioni" & vbCrLf
            wStr = wStr & "6 - Differenza (Giacenza - Impegnato)" & vbCrLf
            wStr = wStr & "7 - Ordinato a Fornitori" & vbCrLf
            wStr = wStr & "8 - In Lavorazione" & vbCrLf
            wStr = wStr & "9 - Disponibilità (Giacenza - Impegnato + Ordinato + In Lav.)" & vbCrLf

            Dim wTipoVal As Integer
            wTipoVal = Conv(Wpf_InputBox(wStr, Traduci("Esplosione per Taglie e Colori")), VariantType.Integer)
            If wTipoVal < 1 Or wTipoVal > 9 Then Exit Sub

            Dim wMA_CODART, wMM_VAR, wMM_MAGAZ As String
            wMA_CODART = Conv(RowView.Item("MM_CODART"), VariantType.String)
            wMM_VAR = ""
            If Gea.GBL_VARIANTI = True Then
                wMM_VAR = Conv(RowView.Item("MM_VAR"), VariantType.String)
            End If
            wMM_MAGAZ = Conv(LinkTableMagaz.TxtCod.Text, VariantType.String)
            Try
                wMM_MAGAZ = Conv(RowView.Item("MM_MAGAZ"), VariantType.String)
            Catch ex As Exception

            End Try

            Dim wMA As New Maga(wMA_CODART)
            If wMA.Exist = False Then
                Call Messaggio("Articolo non trovato")
                Exit Sub
            End If

            Dim wTotaleGiacenza As Single
            Dim wJTaglie As String
            Dim wJColori As String
            Dim wSqlPart As String

            wTotaleGiacenza = 0
            wJTaglie = ""
            wJColori = ""
            ' The bare WHERE fragment, with no GROUP BY, lets VisuaGiacenze_TaglieColori apply the
            ' window's filters to its own query.
            wSqlPart = ComponiWhere(, , True, True)

            Call wMA.VisuaGiacenze_TaglieColori(wSqlPart, wMM_VAR, wMM_MAGAZ, wTipoVal, wTotaleGiacenza, wJTaglie, wJColori, #12/31/2100#)

            Dim wGrigliaArtiColTag As ClsB_BaseUC.GrigliaTC1 = New ClsB_BaseUC.GrigliaTC1
            ' The article's size and colour definitions are expanded into lists that GrigliaTC1
            ' uses as its axes alongside the totals computed above.
            Dim ArrTaglie() As String = Gea.GetLista_TaglieColori(wMA.TC_Taglie, "T")
            Dim ArrColori() As String = Gea.GetLista_TaglieColori(wMA.TC_Colori, "C")

            Call wGrigliaArtiColTag.SetTaglieColori(wTotaleGiacenza, wJTaglie, ArrTaglie, ArrColori, wJColori)

            Call wGrigliaArtiColTag.ShowDialog()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Prints stock per size using the same query construction as FGo's quantity branch.
    ''' Commitments are off here, with no extra article data, a far-future delivery limit and no
    ''' main-warehouse restriction.
    ''' </summary>
    Sub StampaGiacenzePerTaglia(sender As Object, e As System.EventArgs)

        Dim wMX As String
        wMX = Traduci("L'operazione potrebbe durare alcuni minuti") & vbCrLf
        wMX = wMX & Traduci("Si vuole procedere ?")

        If Wpf_MessageBox(wMX, "", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MsgBoxStyle.DefaultButton2, False, False) = System.Windows.Forms.DialogResult.Yes Then
        Else
            Exit Sub
        End If

        Dim Wh As String

        Dim wConsideraImpeg As Boolean = False

        ' Commitments are not requested here, whatever kind is selected. The combo only decides
        ' the wTipoDisp value passed to the print.
        Wh = ALRINO.CreaSelez_GiacenzaImpegnato(wConsideraImpeg, False, #12/31/2100#, False)

        Dim wwh As String

        wwh = ComponiWhere(True, , False)

        Dim wOrderBy As String = GetORDERBY()

        Dim wsql As String = Wh & " " & wwh & " " & wOrderBy

        ' Same derived-table wrapping as in FGo, keeping only rows with nonzero GIAC.
        If CheckSoloGiacMaggioriZero.IsChecked Then
            wOrderBy = SOSTSTRINGA(wOrderBy, "MM_MOV", "T1")
            wOrderBy = SOSTSTRINGA(wOrderBy, "MA_ANAG", "T1")
            wOrderBy = SOSTSTRINGA(wOrderBy, "AN_ANAG", "T1")

            wsql = "SELECT T1.* FROM (" & Wh & " " & wwh & ") T1 WHERE T1.GIAC <> 0 " & wOrderBy
        End If

        Dim wSqlPart As String = ComponiWhere(, , True, True)

        Dim wTipoDisp As String = ""
        ' wTipoDisp is "2" only when the commitments kind is selected, and empty otherwise.
        If ComboBoxTipoEstr.Text = Traduci("Giacenze, Impegnato e Ordinato") Then wTipoDisp = "2"

        Me.Cursor = System.Windows.Input.Cursors.Wait
        ' An empty-code Maga is used only to call the print routine with the prepared queries.
        Dim wMA As New Maga("")
        Call wMA.StampaGiacPerTaglie(wsql, wSqlPart, True, wTipoDisp)
        Me.Cursor = Nothing

    End Sub

End Class
