' Builds the row style and context menu of a WPF list view bound to a DataTable, and exposes its
' dataset, adapter and saved column widths. SetStyle composes a fresh item-container style each
' time from the base gradient, the row-height options and every trigger collected in EleTrigger.
' AddRowDataTrigger appends to that list and calls SetStyle again, so triggers accumulate over the
' control's life. ReloadDataset swaps the data source and rebinds the table chosen by NTab.
' CreaContextMenu shapes the menu and the button panels from sStileListView, and its highlight and
' margin commands act on rows through Cella_Colora and Cella_Margine.
#Region "IMPORT"
Imports System.Data
Imports System.Windows.Media.Effects  'effetto ombra
Imports ClsB_Base
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Data
Imports System.Windows.Input

#End Region

Partial Public Class UCWPF_SuperListView
    Inherits UserControl



    '010513



#Region "IMPOSTAZIONE STILI ***********************************************************************************"
    ''' <summary>
    ''' Rebuilds the whole ItemContainerStyle from the current fields, so it must run again after
    ''' EleTrigger, _RowHeight, sStileListView or bEditabile change. The previous style is replaced,
    ''' not merged.
    ''' </summary>
    Private Sub SetStyle()
        'Impostazione stili 
        Dim gradientBrush As Media.LinearGradientBrush
        Dim Setter1 As Setter
        Dim SetterSel1 As Setter


        'COLORE ORIGINALE DELLE RIGHE
        'Impostazione stile 
        Dim Style1 As New Style()
        'Utilizzando uno stile di default, sfruttando lo stile di gradient
        gradientBrush = New Media.LinearGradientBrush()

        ' Start and end points share x=0.5, so the colours change only from the top to the bottom
        ' of each row.
        gradientBrush.StartPoint = New Point(0.5, 0)
        gradientBrush.EndPoint = New Point(0.5, 1)

        Setter1 = New Setter

        ' Either branch puts light gray at the top and bottom edges of the row and a white band
        ' from 30% to 70% of its height.
        If bEditabile = False Then
            Setter1.Property = Control.BackgroundProperty

            gradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(Media.Colors.LightGray, 0.0)) 'primario
            gradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(Media.Colors.White, 0.3))

            gradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(Media.Colors.White, 0.7)) 'opaco
            gradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(Media.Colors.LightGray, 1.0)) 'base trasparente

            Setter1.Value = gradientBrush
        Else
            Setter1.Property = Control.BackgroundProperty

            gradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(Media.Colors.LightGray, 0.0)) 'primario
            gradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(Media.Colors.White, 0.3))

            gradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(Media.Colors.White, 0.7)) 'opaco
            gradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(Media.Colors.LightGray, 1.0)) 'base trasparente

            Setter1.Value = gradientBrush

        End If
        Style1.Setters.Add(Setter1)

        '010513
        If _RowHeight > 0 Then
            ' A zero or negative _RowHeight adds no setter, leaving rows at their natural height.
            Style1.Setters.Add(New Setter(FrameworkElement.HeightProperty, _RowHeight))

        End If


        ' The SEARCH and ALLOWINSDEL styles give rows a fixed height of 32 device-independent
        ' units; ALLOWPOPUP adds nothing here.
        If sStileListView = "SEARCH" Then
            Style1.Setters.Add(New Setter(FrameworkElement.HeightProperty, CDbl(32)))

        End If


        '010513 E 130313
        If sStileListView = "ALLOWPOPUP" Then

        End If

        If sStileListView = "ALLOWINSDEL" Then

            Style1.Setters.Add(New Setter(FrameworkElement.HeightProperty, CDbl(32)))

        End If

        ' The font size is fixed at 12 for every style; GBL_FONT_BOLD can only switch the weight
        ' to bold and never resets it to normal.
        ListView1.FontSize = 12

        If GBL_FONT_BOLD Then ListView1.FontWeight = FontWeights.Bold


        'Aggiunta trigger
        Dim xEle As WPF_ListView_Trigger
        Dim SetterT2 As Setter
        Dim SetterT3 As Setter

        '----------------------------------------------------------------------------'
        Dim shadowEffect As DropShadowEffect

        ' The shadow applies to the whole list, not to single rows. Clearing Effect when the flag
        ' is off removes any shadow set by an earlier call.
        If GBL_WPF_SHADOW_ENABLED Then
            shadowEffect = New Effects.DropShadowEffect()
            ListView1.Effect = shadowEffect
        Else
            ListView1.Effect = Nothing
        End If


        'Impostazione trigger
        For Each xEle In EleTrigger

            ' Each trigger binds its FieldName on the row's data item and applies its setters
            ' while that value equals Value. For example, FieldName "Stato" with Value "X"
            ' restyles only the rows whose Stato column holds X.
            Dim dataTri As New DataTrigger() With {
                .Binding = New Binding(xEle.FieldName),
                .Value = xEle.Value
            }

            ' The plain back and fore colours are each optional; a trigger with neither can still
            ' change the font weight or style below.
            If xEle.BackColor IsNot Nothing Then
                SetterT2 = New Setter
                SetterT2.Property = Control.BackgroundProperty
                SetterT2.Value = xEle.BackColor 'colore di sfondo
                dataTri.Setters.Add(SetterT2)
            End If

            If xEle.ForeColor IsNot Nothing Then
                SetterT3 = New Setter
                SetterT3.Property = Control.ForegroundProperty
                SetterT3.Value = xEle.ForeColor 'colore caratteri
                dataTri.Setters.Add(SetterT3)
            End If


            '---------------------------------------------------------------
            If xEle.BackColor1 <> Nothing And xEle.BackColor2 <> Nothing And xEle.BackColor3 <> Nothing Then

                ' The three-colour gradient is built only when all three colours differ from
                ' Nothing. BackColor2 fills the middle band from 0.3 to 0.7, mirroring the base
                ' row gradient.
                Dim TRIGGERgradientBrush As New Media.LinearGradientBrush With {
                    .StartPoint = New Point(0.5, 0),
                    .EndPoint = New Point(0.5, 1)
                }


                TRIGGERgradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(xEle.BackColor1, 0.0)) 'primario
                TRIGGERgradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(xEle.BackColor2, 0.3))

                TRIGGERgradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(xEle.BackColor2, 0.7)) 'opaco
                TRIGGERgradientBrush.GradientStops.Add(New System.Windows.Media.GradientStop(xEle.BackColor3, 1.0)) 'base trasparente


                ' When BackColor is also set, the same trigger ends up holding two Background
                ' setters.
                SetterT2 = New Setter
                SetterT2.Property = Control.BackgroundProperty
                SetterT2.Value = TRIGGERgradientBrush
                dataTri.Setters.Add(SetterT2)

            End If
            '-------------------------------------------------------

            Try
                ' Every trigger sets a weight: bold when FontBold converts to True, otherwise
                ' normal, so a matching row loses the list-wide GBL_FONT_BOLD weight. If the
                ' conversion throws, the exception is swallowed and the trigger gets no weight
                ' setter.
                If Conv(xEle.FontBold, VariantType.Boolean, "") = True Then
                    Dim SetterT1 = New Setter
                    SetterT1.Property = Control.FontWeightProperty
                    SetterT1.Value = System.Windows.FontWeights.Bold
                    dataTri.Setters.Add(SetterT1)
                Else
                    Dim SetterT1 = New Setter
                    SetterT1.Property = Control.FontWeightProperty
                    SetterT1.Value = System.Windows.FontWeights.Normal
                    dataTri.Setters.Add(SetterT1)
                End If

            Catch ex As Exception
                'Non lo faccio perchè viene generata senza attributo l'errore.
            End Try

            ' Italic is only ever added, never forced off.
            If xEle.FontItalic = True Then
                Dim SetterT1 = New Setter
                SetterT1.Property = Control.FontStyleProperty
                SetterT1.Value = System.Windows.FontStyles.Italic
                dataTri.Setters.Add(SetterT1)
            End If

            ' Triggers are added in EleTrigger order. When several match the same row, WPF lets
            ' the later trigger win for a shared property.
            Style1.Triggers.Add(dataTri)
        Next
        '----------------------------------------------------------------------------'

        'Colore di selezione
        Dim decstyle As New Style
        Dim CoB As Brush = Brushes.DarkGray

        ' This trigger is added after all data triggers, so a selected row shows dark gray even
        ' when a data trigger colours its background.
        Dim mm2 As New Trigger
        mm2.Property = Primitives.Selector.IsSelectedProperty
        mm2.Value = True
        SetterSel1 = New Setter
        SetterSel1.Property = Control.BackgroundProperty
        SetterSel1.Value = CoB
        mm2.Setters.Add(SetterSel1)

        Style1.Triggers.Add(mm2)
        ListView1.ItemContainerStyle = Style1
    End Sub
    '------------------------------------------------------------------------------------------------------

#End Region
#Region "Aggiungo trigger"
    ''' <summary>
    ''' Validates the trigger, stores it and restyles at once. An empty or missing FieldName, or a
    ''' Value of Nothing, is reported as a developer error and the trigger is dropped. Duplicates
    ''' are not checked, so adding the same trigger twice produces two identical DataTriggers.
    ''' </summary>
    Public Sub AddRowDataTrigger(iTrigger As WPF_ListView_Trigger)
        Dim xEl As WPF_ListView_Trigger

        If Conv(iTrigger.FieldName, VariantType.String, "") = "" Then
            Dim xE1 As New Errore
            xE1.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, "Il Datatrigger non contiene il nome del campo da associare (Datatrigger ignorato).", Nothing, False)
            Exit Sub
        End If
        If iTrigger.Value Is Nothing Then
            Dim xE1 As New Errore
            xE1.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, "Il Datatrigger non contiene il valore del campo da associare (Datatrigger ignorato).", Nothing, False)
            Exit Sub
        End If

        xEl = iTrigger

        EleTrigger.Add(xEl)

        'rigenerare qui lo stile
        SetStyle()

    End Sub
#End Region
#Region "SETDATAGRID & dataset"
    ''' <summary>
    ''' Replaces the dataset and the adapter together, then rebinds the table picked by NTab.
    ''' Setting DataContext is what makes the list show the new rows. Omitting the adapter clears
    ''' the stored one.
    ''' </summary>
    Public Sub ReloadDataset(DataSetExteral As DataSet, Optional DataAdapterExternal As Object = Nothing)
        data = DataSetExteral
        DataAdapter = DataAdapterExternal
        table = data.Tables(Me.NTab)
        Me.ListView1.DataContext = table
    End Sub
#End Region
#Region "GET SET DATASET"
    Public Function GetDataSet() As DataSet
        Return data
    End Function
    ''' <summary>
    ''' Only the field changes: table and DataContext keep pointing at the previous data until
    ''' ReloadDataset runs.
    ''' </summary>
    Public Sub SetDataSet(datasetExternal As DataSet)
        data = datasetExternal
    End Sub
#End Region
#Region "GET DA ADAPTER"
    ''' <summary>
    ''' The adapter is stored untyped, so callers must cast the result back to the type they passed
    ''' to ReloadDataset.
    ''' </summary>
    Public Function GetDataAdapter() As Object
        Return DataAdapter
    End Function
#End Region
#Region "MENU' CONTESTUALE ListView"

    ''' <summary>
    ''' Builds a new menu on every call and assigns it to ListView1, so repeated calls replace the
    ''' menu rather than append to it. Depending on sStileListView, it also hides the print button
    ''' or the row buttons.
    ''' </summary>
    Public Sub CreaContextMenu()
        Dim Window1 As Window = GetWindow(Me)

        Dim xpmenu As New ContextMenu 'menu contestuale


        'Cancella Items ContextMenù
        xpmenu.Items.Clear()

        ' Zero widths hide the export and config panels for every style.
        PanelBtnExport.Width = 0
        PanelBtnConfig.Width = 0

        '---------------------------------------------------------------------------- ANNULLATA LA GESTIONE DELLE ABILITAZIONI IN INSERIMENTO O EDIT
        'menù contestuale per la selezione della riga su cui aprire dataform per modifica riga
        Dim MnElenco As MenuItem


        ' Only ALLOWPOPUP and ALLOWINSDEL get row management. Any other style hides PanelBtnRows
        ' and gets only the list, layout and print menus.
        Select Case sStileListView
            Case "ALLOWPOPUP", "ALLOWINSDEL"


                'Pulzanti Inseriesciu Aggiungi ecc.
                TextInfo1.Text = ""
                TextInfo1.Width = 400
                PanelBtnPrint.Width = 0

                List_View1.Cursor = Cursors.Pen


                '---------------------------------
                Dim ModifierKeys1 As String = ""

                ' The comparison is case-insensitive, and the prefix is display text for the menu
                ' entries. For example, "ctrl" becomes "Ctrl-", giving Ctrl-Enter, Ctrl-F6,
                ' Ctrl-Ins and Ctrl-Canc. Any other value leaves the plain key names.
                Select Case UCase(sModifierKeysListView)
                    Case "CTRL"
                        ModifierKeys1 = "Ctrl-"
                    Case "SHIFT"
                        ModifierKeys1 = "Shift-"
                    Case "ALT"
                        ModifierKeys1 = "Alt-"
                End Select

                Dim TextNew As String = ModifierKeys1 & "Enter"
                Dim TextNewBelow As String = ModifierKeys1 & "F6"
                Dim TextIns As String = ModifierKeys1 & "Ins"
                Dim TextDel As String = ModifierKeys1 & "Canc"
                '--------------------------------------------------------

                Dim MenuItemGESTIONE_FORM As MenuItem = Wpf_SetMenuItem("Gestione Righe", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
                '--------------------
                If sStileListView <> "ALLOWINSDEL" Then         'Report, ma senza inserimento / cancellazione
                    ' Modifica is offered only under ALLOWPOPUP; ALLOWINSDEL keeps the insert and
                    ' delete entries but no edit entry.
                    MenuItemGESTIONE_FORM.Items.Add(Wpf_SetMenuItem("Modifica", AddressOf CxtMenuGest_Mod_Click, "", "", AddressOf CxtMenuGest_Mod_Click, Window1, TextNew, ModifierKeys.None, Key.None))
                End If

                MenuItemGESTIONE_FORM.Items.Add(Wpf_SetMenuItem("Inserisci Ultima Riga", AddressOf Btn_LW_InsertRowBelow_Click, "LW_insrowbelow.gif", "", AddressOf Btn_LW_InsertRowBelow_Click, Window1, TextNewBelow, ModifierKeys.None, Key.None))  'new

                MenuItemGESTIONE_FORM.Items.Add(Wpf_SetMenuItem("Inserisci Riga", AddressOf CxtMenuGest_Insert_Click, "LW_insrow.gif", "", AddressOf CxtMenuGest_Insert_Click, Window1, TextIns, ModifierKeys.None, Key.None))
                MenuItemGESTIONE_FORM.Items.Add(Wpf_SetMenuItem("Elimina", AddressOf CxtMenuGest_Delete_Click, "LW_delrow.gif", "", AddressOf CxtMenuGest_Delete_Click, Window1, TextDel, ModifierKeys.None, Key.None))

                MenuItemGESTIONE_FORM.Items.Add(Wpf_SetMenuItem("Info", AddressOf BtnInfo1_Click, "info.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                ' Quick insertion is offered unless the application-wide flag disables it.
                If APPLICATION_INSVELOCERIGHE_DISABLE = False Then
                    MenuItemGESTIONE_FORM.Items.Add(Wpf_SetMenuItem("Inserimento Veloce", AddressOf BtnAllowInsRigheVeloce_Click, "office.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

                End If

                '--------------------------------------------------------
                'Add the MenuItem to the ContextMenu.
                xpmenu.Items.Add(MenuItemGESTIONE_FORM)

            Case Else
                PanelBtnRows.Width = 0
        End Select

        ' The list submenu is added for every style. Within it, only Cerca in Elenco carries a
        ' shortcut text, Ctrl-T.
        MnElenco = Wpf_SetMenuItem("Elenco", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        MnElenco.Items.Add(Wpf_SetMenuItem("Cerca in Elenco", AddressOf TrovaStringa, "search.png", "", AddressOf TrovaStringa, Window1, "Ctrl-T", ModifierKeys.None, Key.None))

        'Imposta la voce di menù relativa al calcolo dei totali
        MnElenco.Items.Add(Wpf_SetMenuItem("Calcola Totali", AddressOf CalcolaTotali_Click, "LW_TOTAL.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MnElenco.Items.Add(Wpf_SetMenuItem("Calcola Totali Righe Selezionate", AddressOf CalcolaTotaliRigheSel_Click, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MnElenco.Items.Add(Wpf_SetMenuItem("Grafici", AddressOf Grafici_Click, "grafico.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        '------------------------------------
        'Impostazione menù contestuale di layout di visualizzazione
        Dim BolPrimaImpostazione_Salvata As Boolean = True

        '-------------------------------------------------------------------------------
        '           IMPOSTAZIONE COLONNE
        '-------------------------------------------------------------------------------
        Dim MenuItemIMPOSTAZIONE_COLONNE As MenuItem = Wpf_SetMenuItem("Impostazione Colonne", Nothing, "IService.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        MenuItemIMPOSTAZIONE_COLONNE.Items.Add(Wpf_SetMenuItem("Salva Impostazione", AddressOf SalvaImpostazioni_Click, "LW_SAVE_CONFIG.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MenuItemIMPOSTAZIONE_COLONNE.Items.Add(Wpf_SetMenuItem("Gestione Impostazione", AddressOf GestioneImpostazioni_Click, "LW_GEST_CONFIG.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        MnElenco.Items.Add(MenuItemIMPOSTAZIONE_COLONNE)
        '-------------------------------------------------------------------------------
        '           SELEZIONE RIGHE
        '-------------------------------------------------------------------------------
        Dim BolPrimaSelTutteNessuna As Boolean = True

        Dim MenuItemSELEZIONE_RIGHE As MenuItem = Wpf_SetMenuItem("Seleziona Righe", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        MenuItemSELEZIONE_RIGHE.Items.Add(Wpf_SetMenuItem("Tutte", AddressOf SelTutteLeRighe, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MenuItemSELEZIONE_RIGHE.Items.Add(Wpf_SetMenuItem("Nessuna", AddressOf SelNessunaRiga, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MnElenco.Items.Add(MenuItemSELEZIONE_RIGHE)

        '-------------------------------------------------------------------------------
        '           EVIDENZIA RIGA
        '-------------------------------------------------------------------------------
        Dim BolPrimaEvidenziaggio As Boolean = True

        Dim MenuItemSELEZIONE_RIGHE_GESTIONE As MenuItem = Wpf_SetMenuItem("Evidenzia", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        MenuItemSELEZIONE_RIGHE_GESTIONE.Items.Add(Wpf_SetMenuItem("Riga", AddressOf RIGA_Evidenzia, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MenuItemSELEZIONE_RIGHE_GESTIONE.Items.Add(Wpf_SetMenuItem("Cella", AddressOf RIGA_EvidenziaCella, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MnElenco.Items.Add(MenuItemSELEZIONE_RIGHE_GESTIONE)

        '-------------------------------------------------------------------------------
        '           MARGINE RIGA
        '-------------------------------------------------------------------------------
        Dim BolPrimaMargine As Boolean = True

        Dim MenuItemMARGINE_RIGHE_GESTIONE As MenuItem = Wpf_SetMenuItem("Margine", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        MenuItemMARGINE_RIGHE_GESTIONE.Items.Add(Wpf_SetMenuItem("Inserisci", AddressOf RIGA_Margina, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MenuItemMARGINE_RIGHE_GESTIONE.Items.Add(Wpf_SetMenuItem("Togli", AddressOf RIGA_Normale, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        MnElenco.Items.Add(MenuItemMARGINE_RIGHE_GESTIONE)

        '-------------------------------------------------------------------------------

        xpmenu.Items.Add(MnElenco)

        'Imposta la voce di menù relativa alle stampe e ai report
        Dim MnPrint As MenuItem
        MnPrint = Wpf_SetMenuItem("Stampa / Esporta", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        MnPrint.Items.Add(Wpf_SetMenuItem("Stampa / PDF", AddressOf Stampa_Click, "LW_PRINT.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MnPrint.Items.Add(Wpf_SetMenuItem("CSV", AddressOf CreaCSV_Click, "LW_CSV.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MnPrint.Items.Add(Wpf_SetMenuItem("Excel", AddressOf CreaExcel_Click, "LW_EXCEL.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MnPrint.Items.Add(Wpf_SetMenuItem("XLS (Fogli di calcolo)", AddressOf CreaExcel2_Click, "LW_EXCEL2.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MnPrint.Items.Add(Wpf_SetMenuItem("Html", AddressOf CreaHTML_Click, "LW_HTML.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MnPrint.Items.Add(Wpf_SetMenuItem("Xml", AddressOf CreaXML_Click, "ExpXML.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        xpmenu.Items.Add(MnPrint)


        'Aggiunge il context menù 
        ListView1.ContextMenu = xpmenu 'new

        ' With the config buttons hidden, List_View1 gets a 6-unit bottom margin.
        If GBL_LISTVIEW_BTNCONFIG_HIDE Then
            Me.List_View1.Margin = New Thickness(0, 0, 0, 6)
        End If
    End Sub

    ''' <summary>
    ''' This handler is also wired to the Info menu entry, so the button and the menu show the same
    ''' help text through ShowInfoHTML.
    ''' </summary>
    Private Sub BtnInfo1_Click(sender As Object, e As RoutedEventArgs) Handles BtnInfo1.Click
        Dim Risposta1 As String

        Risposta1 = "Per inserire nuove righe fare DoppioClick sullo spazio vuoto della griglia o premere il primo pulsante Inserisci Ultima Riga" & vbCrLf
        Risposta1 &= "Per modificare una riga fare DoppioClick sulla riga stessa" & vbCrLf
        Risposta1 &= "Per eliminarla posizionarsi sulla riga e premere il pulsante Elimina Riga"

        ShowInfoHTML("LISTVIEW.HTM", Risposta1, False, 0, Nothing)
    End Sub

#End Region

    ''' <summary>
    ''' Walks up the tree through Parent, recursively, until it reaches an element whose full type
    ''' name is exactly ClsB_BaseUC.UCWPF_SuperListView. Because the match is by exact name string,
    ''' a derived type would not stop the search. Reaching an element with no parent returns
    ''' Nothing. An error while reading the type name is swallowed and the search moves on to the
    ''' parent.
    ''' </summary>
    Public Function GetUcSuperListView(WControl As Object) As Object
        Dim xs As String = ""

        If WControl Is Nothing Then Return Nothing
        Try

            xs = CType(Conv(WControl.GetType.ToString, VariantType.String, ""), String)
            If xs = "ClsB_BaseUC.UCWPF_SuperListView" Then  'la regione di inizio cerca è questa
                Return WControl
            End If
        Catch ex As Exception

        End Try


        Return GetUcSuperListView(WControl.Parent())

    End Function
#Region "SALVA IMPOSTAZIONI"
    Private Sub SalvaImpostazioni_Click(sender As Object, e As RoutedEventArgs)
        Call SalvaImpostazioni(True)
    End Sub
    ''' <summary>
    ''' Opens the settings store with the hosting window's name and the enclosing super list view's
    ''' name, then records column widths and saves. ShowMsgOK is forwarded so callers can save
    ''' without a confirmation message.
    ''' </summary>
    Public Sub SalvaImpostazioni(Optional ShowMsgOK As Boolean = True)
        'Salvataggio impostazione
        Dim impListView1 As New ListView_Module(GetWindow(List_View1).Name, GetUcSuperListView(List_View1).Name)
        Dim it1 As ListView_Module_Struct
        Dim column1 As New GridViewColumn

        'Scorro tutte le colonne per aggiornare la libreria di impostazioni 
        For Each column1 In Wpfgv.Columns
            ' Headers shorter than two characters, including empty ones, are skipped and never
            ' saved.
            If Len(column1.Header) < 2 Then Continue For

            it1.Header = CType(Conv(column1.Header, VariantType.String, ""), String)
            ' it1 is reused across iterations; both of its fields are overwritten before each
            ' update.
            it1.Length = CType(Conv(column1.Width, VariantType.Integer, ""), Integer)


            ' Only widths above 20 are recorded, so a column narrowed to 20 or less keeps whatever
            ' width the store already holds. For example, a width of 15 is ignored and 21 is
            ' saved.
            If it1.Length > 20 Then
                impListView1.UpdateValue(it1)
            End If
        Next

        ' Close runs only after the save, so the store is released once the widths are written.
        impListView1.SalvaImpostazioni(ShowMsgOK)
        impListView1.Close()
    End Sub
#End Region

    'Tutte le righe
    Private Sub SelTutteLeRighe()
        ' Adding to SelectedItems requires a SelectionMode other than Single, where WPF throws.
        For Each rowX In ListView1.Items
            ListView1.SelectedItems.Add(rowX)
        Next
    End Sub
    'Neanche una riga
    Private Sub SelNessunaRiga()
        ListView1.SelectedItems.Clear()
    End Sub

    ''' <summary>
    ''' Colours yellow the rows listed by number, counted from 1 as the validation messages count
    ''' them (DBClass.Salva_ValidaClasseDettagli_ErroriRiga).
    ''' </summary>
    Public Sub Righe_Evidenzia(ByVal NumeriRiga As IList)
        ' Converts the 1-based numbers to 0-based indexes. For example, [1, 4] colours rows 0 and
        ' 3, while 0 or negative numbers become negative indexes and are skipped. The column
        ' argument is -1, the same value RIGA_Evidenzia passes.
        For Each NRiga As Object In NumeriRiga
            Dim Riga As Integer = Conv(NRiga, VariantType.Integer, "") - 1
            If Riga >= 0 Then Call Cella_Colora(Riga, -1, Brushes.Yellow, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' The row index -2 is the value every menu action here passes to Cella_Colora and
    ''' Cella_Margine, unlike the explicit indexes from Righe_Evidenzia.
    ''' </summary>
    Private Sub RIGA_Evidenzia(sender As Object, e As System.Windows.RoutedEventArgs)
        Call Cella_Colora(-2, -1, Brushes.Yellow, Nothing)
    End Sub


    Private Sub RIGA_EvidenziaCella(sender As Object, e As System.Windows.RoutedEventArgs)
        Debug.Print("ULTIMA CELLA " & MouseOnColonna_NomeCampo_OK)
        Dim idx As Int32

        ' The result is treated as 1-based, with 0 or less meaning no column was found. A result
        ' of 3 colours column 2, while 0 leaves everything unchanged.
        idx = GetNumColumn_FromFieldName(MouseOnColonna_NomeCampo_OK)

        If idx > 0 Then
            idx = idx - 1
        Else
            Exit Sub
        End If

        'Colora la cella
        Call Cella_Colora(-2, idx, Brushes.Yellow, Nothing)

    End Sub

    Private Sub RIGA_Margina(sender As Object, e As System.Windows.RoutedEventArgs)

        ' Passes 5 in the first and third margin arguments and -999 in the second and fourth;
        ' RIGA_Normale uses the same pattern with 0.
        Cella_Margine(-2, -1, 5, -999, 5, -999)

    End Sub

    Private Sub RIGA_Normale(sender As Object, e As System.Windows.RoutedEventArgs)

        ' Undoes both the highlight and the margin: a transparent background, and margin values
        ' back to 0 with the same -999 arguments as RIGA_Margina.
        Call Cella_Colora(-2, -1, System.Windows.Media.Brushes.Transparent, Nothing)
        Call Cella_Margine(-2, -1, 0, -999, 0, -999)

    End Sub


End Class
