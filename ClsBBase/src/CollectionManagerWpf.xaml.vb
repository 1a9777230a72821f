' A WPF dialog for choosing which fields a grid shows, and which of them are totalled, grouped and
' ordered. It works against a DataGridManager (DGM) or a DBClass (ClsBiz). On load it fills the
' lists from whichever is set, reads the last used configuration name from the current-user
' registry and applies that configuration. Named configurations are XML files in the application
' folder, prefixed with the table name, holding XMLConfSet entries tagged with the list they came
' from. OK writes the choices back into DGM's field collection and group-by, or into ClsBiz's
' LoadGridViewOnly arrays by matching descriptions to field names, then stores the chosen
' configuration name in the registry.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports Microsoft.Win32

Public Class CollectionManagerWpf
    ''' <summary>
    ''' Only "M" and "D" are handled when building the DGM output, and only "M" is written back to
    ''' DGM. For ClsBiz the value becomes part of the registry key.
    ''' </summary>
    Public TypeColl As String = "M" 'M = SelectionTypeMaster; D = SelectionTypeDetails; U = DataUnionSource
    ''' <summary>
    ''' Name of the saved configuration to apply on load. When empty, Loaded reads it from the
    ''' registry. It is used as the selected value of ComboTipoSel.
    ''' </summary>
    Public TypeSel As String = ""

    ''' <summary>
    ''' Each of DGM and ClsBiz is checked on its own. If both are set, ClsBiz decides the registry
    ''' key and the file prefix, because it is tested second.
    ''' </summary>
    Public DGM As DataGridManager 'Uno dei due, se l'oggetto è FORM gestisce i Details
    Public ClsBiz As DBClass 'Uno dei due, se l'oggetto è FORM gestisce i Details

    ''' <summary>
    ''' When set, ClsBiz loads its fields through LoadListFields_Details and the totals checkbox is
    ''' disabled.
    ''' </summary>
    Public StruttDetail = Nothing

    ''' <summary>
    ''' DGM fields offered in ListBoxAll, keyed by "TabName.FieldName". Adding the same key twice
    ''' throws.
    ''' </summary>
    Private CollAll As New Collection 'Insieme di tutti gli elementi possibili trovati
    ''' <summary>
    ''' Starts with the hidden "?" and "#ID" fields. On OK it receives the selected fields in list
    ''' order, then every field not selected.
    ''' </summary>
    Private CollAllOut As New Collection 'Insieme degli elementi selezionati
    ''' <summary>
    ''' DGM group-by fields chosen on OK. A trailing COUNT field is added whenever at least one
    ''' field is grouped.
    ''' </summary>
    Private CollAllOutTotal_Groupby As New Collection 'Insieme degli elementi selezionati

    ''' <summary>
    ''' Set by GetNomeFileConfig to the last non-empty name, so a save can reselect what it just
    ''' wrote.
    ''' </summary>
    Private UltimoNomeInserito As String = ""

    ''' <summary>
    ''' Slot 0 is never filled. Slot 1 holds CheckBoxTotal, and slots 2 onward hold one entry per
    ''' list item, tagged with the list name.
    ''' </summary>
    Public ConfSet_Array() As XMLConfSet

    Private Sub CollectionManagerWpf_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        SetWindow(Me, "", True, False)

        'Carica logo e testo finestra
        If IOExist(APPLICATION_ICONA) Then
            Me.LogoImage.Source = Wpf_SetJpegImage(APPLICATION_ICONA)
        Else
            If IOExist(APPLICATION_IMMAGINE) Then
                Me.LogoImage.Source = Wpf_SetJpegImage(APPLICATION_IMMAGINE)
            End If
        End If
        Me.txtHeader.Text = Traduci("Lista Valori da Visualizzare", GlobalLanguage.Unknown, True, True, False)

        BtnDel.Content = "<"
        BtnDelAll.Content = "<<"

        ' The default lists are built before the saved configuration is applied, so a
        ' configuration replaces the defaults rather than adding to them.
        CaricaListeDefault()
        CaricaComboTipoSel()

        'Carica configurazione da registro e carica le liste
        If TypeSel = "" Then
            Try
                Dim rKey = GetRegistryKey()
                If rKey <> "" Then
                    ' Errors are swallowed. When neither back end is set the key is empty and no
                    ' read happens.
                    TypeSel = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, rKey, Nothing)
                End If
            Catch ex As Exception
            End Try
        End If
        If TypeSel <> "" Then
            Me.ComboTipoSel.SelectedValue = TypeSel
            ' Called directly so the saved lists are loaded right after the selection is set.
            ComboTipoSel_SelectionChanged(Me, Nothing)
        End If
        ' CaricaListeDefault resets the checkbox and a configuration may set it again. This call
        ' makes the total panels match whatever state results.
        CheckBoxTotal_Checked(Me, Nothing)

        'Bottoni
        Try
            ' The icons are optional. If a file is missing the button keeps its XAML content and
            ' width.
            Dim NomeFileImageBase As String = APPLICATION_PATH & "\Save.png"
            If IOExist(NomeFileImageBase) Then
                Dim TempImage = Wpf_CreaImagine(NomeFileImageBase, 32, 32)
                ShowImageToButton(TempImage, btnSaveConfig)
                btnSaveConfig.Width = 32
                btnSaveConfig.ToolTip = Traduci("Salva Configurazione", GlobalLanguage.Unknown, True, True, False)
            End If
            NomeFileImageBase = APPLICATION_PATH & "\Delete.png"
            If IOExist(NomeFileImageBase) Then
                Dim TempImage = Wpf_CreaImagine(NomeFileImageBase, 32, 32)
                ShowImageToButton(TempImage, btnDeleteConfig)
                btnDeleteConfig.Width = 32
                btnDeleteConfig.ToolTip = Traduci("Elimina Configurazione", GlobalLanguage.Unknown, True, True, False)
            End If
        Catch ex As Exception
        End Try

        'TOOLTIP
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            ' Tooltips are attached only when the global tooltip setting is on.
            Me.PanelConfig.ToolTip = Traduci("Dopo avere selezionato le voci da riportare sulla griglia" & vbCrLf & _
                                                          Traduci("è possibile salvare la configurazione in modo che all'accesso successivo", GlobalLanguage.Unknown, True, True, False) & vbCrLf & _
                                                          Traduci("possa essere richiamata come 'Tipo Selezione' già definito", GlobalLanguage.Unknown, True, True, False), GlobalLanguage.Unknown, True, True, False)

            Me.ListBoxAll.ToolTip = Traduci("Voci che possono essere riportate nella griglia", GlobalLanguage.Unknown, True, True, False)
            Me.ListBoxSelez.ToolTip = Traduci("Voci che saranno riportate nella griglia", GlobalLanguage.Unknown, True, True, False)
            Me.CheckBoxTotal.ToolTip = Traduci("Abilita la possibilita di calcolare totali e raggruppare le voci selezionate", GlobalLanguage.Unknown, True, True, False)
            Me.PanelTotal.ToolTip = Traduci("Le voci numeriche selezionate possono essere calcolate per totali in base al tipo di raggruppamento desiderato", GlobalLanguage.Unknown, True, True, False)
            Me.PanelTotal2.ToolTip = Traduci("Tutte le righe trovate con una o più voci uguali saranno riportate su un'unica riga", GlobalLanguage.Unknown, True, True, False)
            Me.PanelOrderBy.ToolTip = Traduci("Le righe trovate possono essere ordinate per una o più voci di selezione", GlobalLanguage.Unknown, True, True, False)

        End If

    End Sub

    Private Sub CollectionManagerWpf_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' Lets the borderless window be dragged by pressing anywhere on it.
        DragMove()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        DialogResult = False
    End Sub
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        ' At least one visible field is required. When totals are on, at least one group-by field
        ' is also required.
        If ListBoxSelez.Items.Count < 1 Then
            Messaggio("Deve essere selezionata almeno una voce.", "", True, False, False)
            Exit Sub
        End If
        If CheckBoxTotal.IsChecked Then
            If ListBoxGroupBy.Items.Count < 1 Then
                Messaggio("Deve essere selezionata almeno una voce su cui eseguire il raggruppamento. Il totale parziale verrà calcolato su tutte le registrazioni con lo stessa voce.", "", True, False, False)
                Exit Sub
            End If
        End If

        If Not DGM Is Nothing Then
            ' Only the group-by collection is cleared here. CollAllOut already holds the hidden
            ' fields added by CaricaListeDefault.
            ClearCollection(Me.CollAllOutTotal_Groupby)
            Try
                Dim nElemento As Integer
                For nElemento = 0 To Me.ListBoxSelez.Items.Count - 1
                    Dim Descrizione As String = Me.ListBoxSelez.Items(nElemento)

                    Select Case Me.TypeColl
                        Case "M", "D"
                            Dim FldDG As FieldDataGrid
                            ' Finds the field by its description. Exit For stops at the first
                            ' match, so two fields sharing a description resolve to the first one.
                            For Each FldDG0 As FieldDataGrid In CollAll
                                FldDG = FldDG0
                                If Descrizione = FldDG.Description Then
                                    ' Width 0 marks the field as shown. CaricaListeDefault treats
                                    ' any width of 0 or more as selected and -1 as hidden.
                                    FldDG.Width = 0 'Visto che è inserito lo posso visualizzare!!
                                    FldDG.ComputeTotalString = Nothing
                                    Dim i0 As Integer
                                    ' The total is set to the field name only when the description
                                    ' is in the total list and totals are ticked. Otherwise it
                                    ' stays Nothing.
                                    For i0 = 0 To Me.ListBoxTotal.Items.Count - 1
                                        If Me.ListBoxTotal.Items(i0) = Descrizione AndAlso CheckBoxTotal.IsChecked.GetValueOrDefault() Then
                                            FldDG.ComputeTotalString = FldDG.FieldName
                                        End If
                                    Next
                                    Dim i3 As Integer
                                    For i3 = 0 To Me.ListBoxGroupBy.Items.Count - 1
                                        If Me.ListBoxGroupBy.Items(i3) = Descrizione AndAlso CheckBoxTotal.IsChecked.GetValueOrDefault() Then
                                            CollAllOutTotal_Groupby.Add(FldDG, FldDG.TabName & "." & FldDG.FieldName)
                                            Exit For
                                        End If
                                    Next
                                    ' Selected fields enter CollAllOut in ListBoxSelez order,
                                    ' which becomes the grid's column order.
                                    CollAllOut.Add(FldDG, FldDG.TabName & "." & FldDG.FieldName)
                                    Exit For
                                End If
                            Next
                        Case Else

                    End Select
                Next
                ' COUNT is appended last, so it follows every group-by field.
                If CollAllOutTotal_Groupby.Count > 0 Then
                    Dim NewField As New FieldDataGrid
                    NewField.FieldName = "COUNT"
                    NewField.AllowSort = True
                    CollAllOutTotal_Groupby.Add(NewField, "COUNT")
                End If

                ' Fields the user did not pick are kept but hidden. A width of 120 becomes -1,
                ' while a width already below 0, such as -5, is left as it is.
                For Each FldDG0 As FieldDataGrid In CollAll
                    If Not CollAllOut.Contains(FldDG0.TabName & "." & FldDG0.FieldName) Then
                        If FldDG0.Width >= 0 Then FldDG0.Width = -1
                        CollAllOut.Add(FldDG0, FldDG0.TabName & "." & FldDG0.FieldName)
                    End If
                Next
                ' From here CollAll and CollAllOut refer to the same collection.
                CollAll = CollAllOut
                Select Case Me.TypeColl
                    Case "M"
                        DGM.FieldsDataGridsMaster = CollAllOut
                        DGM.SetGroupBy(CollAllOutTotal_Groupby)
                End Select

            Catch ex As Exception
                Dim aaa As String = ""
            End Try
        End If

        If Not ClsBiz Is Nothing Then

            ' The arrays are sized to the selected count, so index i1 matches the position in
            ' ListBoxSelez. An entry whose description matches no field stays Nothing.
            ReDim ClsBiz.LoadGridViewOnly(ListBoxSelez.Items.Count - 1)
            ReDim ClsBiz.LoadGridViewOnly_SortColumn(ListBoxSelez.Items.Count - 1)
            Dim i1 As Integer
            For i1 = 0 To Me.ListBoxSelez.Items.Count - 1
                Dim CampoFG As String = Me.ListBoxSelez.Items(i1)
                ' The sort-column array holds descriptions, while LoadGridViewOnly holds field
                ' names.
                ClsBiz.LoadGridViewOnly_SortColumn(i1) = CampoFG
                ' Every field is scanned without stopping, so with duplicate descriptions the last
                ' match wins.
                For i2 = 0 To UBound(ClsBiz.ListaCampi_Desc)
                    If CampoFG = ClsBiz.ListaCampi_Desc(i2).Description Then
                        ClsBiz.LoadGridViewOnly(i1) = ClsBiz.ListaCampi_Desc(i2).FieldName
                    End If
                Next
            Next
            ' This compares a nullable Boolean. The array is cleared only when the box is
            ' explicitly unchecked; if IsChecked is Nothing the comparison gives Nothing, the If
            ' is not taken and the array is kept.
            If Me.CheckBoxSortColumn.IsChecked = Not True Then
                ClsBiz.LoadGridViewOnly_SortColumn = Nothing
            End If

            ' Totals are passed only when the list is not empty and the checkbox is ticked. A null
            ' IsChecked counts as unticked.
            If Me.ListBoxTotal.Items.Count = 0 OrElse Not CheckBoxTotal.IsChecked.GetValueOrDefault() Then
                ClsBiz.LoadGridViewOnly_Total = Nothing
            Else
                ReDim ClsBiz.LoadGridViewOnly_Total(ListBoxTotal.Items.Count - 1)
                For i1 = 0 To Me.ListBoxTotal.Items.Count - 1
                    For i2 = 0 To UBound(ClsBiz.ListaCampi_Desc)
                        Dim CampoFG As String = Me.ListBoxTotal.Items(i1)
                        If CampoFG = ClsBiz.ListaCampi_Desc(i2).Description Then
                            ClsBiz.LoadGridViewOnly_Total(i1) = ClsBiz.ListaCampi_Desc(i2).FieldName
                        End If
                    Next
                Next
            End If

            If Me.ListBoxGroupBy.Items.Count = 0 OrElse Not CheckBoxTotal.IsChecked.GetValueOrDefault() Then
                ClsBiz.LoadGridViewOnly_GroupBy = Nothing
            Else
                ReDim ClsBiz.LoadGridViewOnly_GroupBy(ListBoxGroupBy.Items.Count - 1)
                For i1 = 0 To Me.ListBoxGroupBy.Items.Count - 1
                    For i2 = 0 To UBound(ClsBiz.ListaCampi_Desc)
                        Dim CampoFG As String = Me.ListBoxGroupBy.Items(i1)
                        If CampoFG = ClsBiz.ListaCampi_Desc(i2).Description Then
                            ClsBiz.LoadGridViewOnly_GroupBy(i1) = ClsBiz.ListaCampi_Desc(i2).FieldName
                        End If
                    Next
                Next
            End If

            ' Ordering does not depend on the totals checkbox.
            If Me.ListBoxOrder.Items.Count = 0 Then
                ClsBiz.LoadGridViewOnly_Order = Nothing
                ClsBiz.LoadGridViewOnly_Order_DESC = Nothing
            Else
                ReDim ClsBiz.LoadGridViewOnly_Order(ListBoxOrder.Items.Count - 1)
                ReDim ClsBiz.LoadGridViewOnly_Order_DESC(ListBoxOrder.Items.Count - 1)
                For i1 = 0 To Me.ListBoxOrder.Items.Count - 1
                    Dim CampoFG As String = Me.ListBoxOrder.Items(i1)
                    ClsBiz.LoadGridViewOnly_Order_DESC(i1) = False
                    ' BtnSelezOrder marks descending items with a " DESC" suffix. For "Importo
                    ' DESC", Order_DESC becomes True and "Importo" is matched against the
                    ' descriptions.
                    If InStr(CampoFG, " DESC") > 0 Then
                        ClsBiz.LoadGridViewOnly_Order_DESC(i1) = True
                        CampoFG = CampoFG.Replace(" DESC", "")
                    End If
                    For i2 = 0 To UBound(ClsBiz.ListaCampi_Desc)
                        If CampoFG = ClsBiz.ListaCampi_Desc(i2).Description Then
                            ClsBiz.LoadGridViewOnly_Order(i1) = ClsBiz.ListaCampi_Desc(i2).FieldName
                        End If
                    Next
                Next
            End If
        End If


        ' Remembers the chosen configuration for this table. An empty selection or empty combo
        ' deletes the key, so the next load starts from the defaults.
        Try
            Dim rKey = GetRegistryKey()
            If rKey <> "" Then
                Dim aValueStr As String = Me.ComboTipoSel.SelectedValue
                If Me.ComboTipoSel.Items.Count = 0 Then
                    aValueStr = ""
                End If
                If aValueStr = "" Then
                    Registry_Delete(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, rKey)
                Else
                    Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, rKey, aValueStr)
                End If
            End If
        Catch ex As Exception
        End Try


        ' Setting DialogResult closes the dialog and reports success to the caller.
        DialogResult = True
    End Sub

    ''' <summary>
    ''' Rebuilds every list from the back end. It runs on load and whenever the blank or no
    ''' configuration is selected.
    ''' </summary>
    Public Sub CaricaListeDefault()
        Me.CheckBoxTotal.IsChecked = False 'Default
        Me.ListBoxAll.Items.Clear()
        Me.ListBoxSelez.Items.Clear()
        Me.ListBoxTotal.Items.Clear()
        Me.ListBoxGroupBy.Items.Clear()
        Me.ListBoxOrder.Items.Clear()

        If Not DGM Is Nothing Then
            ClearCollection(CollAll)
            ClearCollection(CollAllOut)
            Select Case Me.TypeColl
                Case "M"
                    Dim FldDG As FieldDataGrid
                    For Each FldDG0 As FieldDataGrid In DGM.FieldsDataGridsMaster
                        FldDG = FldDG0
                        ' The "?" and "#ID" fields are never offered to the user. They are placed
                        ' straight into CollAllOut so OK keeps them in the output collection.
                        If FldDG.Description = "?" Or FldDG.Description = "#ID" Then
                            CollAllOut.Add(FldDG, FldDG.TabName & "." & FldDG.FieldName)
                        Else
                            CollAll.Add(FldDG, FldDG.TabName & "." & FldDG.FieldName)
                            Me.ListBoxAll.Items.Add(FldDG.Description)
                            ' A field with a width of 0 or more is currently shown, so it starts
                            ' out selected.
                            If FldDG.Width >= 0 Then
                                Me.ListBoxSelez.Items.Add(FldDG.Description)
                            End If
                        End If
                    Next
                Case Else

            End Select
            ' Ordering is not offered on the DGM path.
            PanelOrderBy.Visibility = Visibility.Collapsed 'Nothing x ora
        End If

        If Not ClsBiz Is Nothing Then
            If StruttDetail Is Nothing Then
                ClsBiz.LoadListFields(True) 'V1
                CheckBoxTotal.IsEnabled = True
            Else
                ClsBiz.LoadListFields_Details(True, StruttDetail)  'Lista nel classe
                CheckBoxTotal.IsEnabled = False
            End If

            ' The first occurrence of each description is kept silently. Every later occurrence is
            ' listed under the warning.
            Dim ElencoDoppioni As New ArrayList
            ElencoDoppioni.Clear()
            Me.LabelWarning.Text = ""
            Dim nCampo As Integer
            For nCampo = 0 To UBound(ClsBiz.ListaCampi_Desc)
                Me.ListBoxAll.Items.Add(ClsBiz.ListaCampi_Desc(nCampo).Description)
                Try
                    Dim aStr As String = ClsBiz.ListaCampi_Desc(nCampo).Description
                    If ElencoDoppioni.Contains(aStr) Then
                        If Me.LabelWarning.Text = "" Then
                            Me.LabelWarning.Text = Traduci("Attenzione, Alcune Voci sono Doppie", GlobalLanguage.Unknown, True, True, False) & " : "
                            Me.LabelWarning.Visibility = Windows.Visibility.Visible
                            Me.LabelWarning.Foreground = System.Windows.Media.Brushes.DarkRed
                        End If
                        Me.LabelWarning.Text = Me.LabelWarning.Text & vbCrLf & aStr
                    Else
                        ElencoDoppioni.Add(aStr)
                    End If
                Catch ex As Exception

                End Try

                ' A field is preselected when its name, with or without the table prefix, appears
                ' in LoadGridViewOnly. ListBoxSelez therefore follows the ListaCampi_Desc order,
                ' not the stored order.
                Try
                    If Not ClsBiz.LoadGridViewOnly Is Nothing Then
                        For n2 = 0 To UBound(ClsBiz.LoadGridViewOnly)
                            Dim ParameterLoadGridViewOnly As String = ClsBiz.LoadGridViewOnly(n2)
                            If ParameterLoadGridViewOnly = DB_NomeCampo_SenzaTable(ClsBiz.ListaCampi_Desc(nCampo).FieldName) Then
                                Me.ListBoxSelez.Items.Add(ClsBiz.ListaCampi_Desc(nCampo).Description)
                            ElseIf ParameterLoadGridViewOnly = ClsBiz.ListaCampi_Desc(nCampo).FieldName Then
                                Me.ListBoxSelez.Items.Add(ClsBiz.ListaCampi_Desc(nCampo).Description)
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try

            Next
        End If

        Try
            ' When ListBoxAll is empty, Items(0) throws and the error is ignored.
            Me.ListBoxAll.ScrollIntoView(ListBoxAll.Items(0))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ListBoxSelez_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ListBoxSelez.MouseDoubleClick
        ' A double click on a selected field removes it.
        BtnDel_Click(Me, Nothing)
    End Sub

    Private Sub ListBoxAll_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ListBoxAll.MouseDoubleClick
        ' A double click on an available field adds it.
        BtnSelez_Click(Me, Nothing)
    End Sub

    Private Sub BtnSelez_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnSelez.Click
        Try
            Dim i0 As Integer = 0
            For i0 = 0 To Me.ListBoxSelez.Items.Count - 1
                ' Items are compared as strings. A field already selected is reported and not
                ' added again.
                If Conv(Me.ListBoxSelez.Items(i0), VariantType.String, "") = Conv(Me.ListBoxAll.SelectedValue, VariantType.String, "") Then
                    Messaggio(Conv(Me.ListBoxAll.SelectedValue, VariantType.String, "") + " " + Traduci("già selezionato", GlobalLanguage.Unknown, True, True, False), "", True, False, False)
                    Exit Sub
                End If
            Next
        Catch ex As Exception

        End Try
        ' Nothing is added when no available field is selected.
        If Me.ListBoxAll.SelectedItem Is Nothing Then
            Exit Sub
        End If
        Me.ListBoxSelez.Items.Add(Me.ListBoxAll.SelectedItem)
    End Sub

    Private Sub BtnDel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnDel.Click
        Me.ListBoxSelez.Items.Remove(Me.ListBoxSelez.SelectedItem)
    End Sub
    Private Sub BtnDelAll_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnDelAll.Click
        ' Total, group-by and order entries all come from the selected list, so they are cleared
        ' with it. The sort-column option is ticked again.
        Me.CheckBoxSortColumn.IsChecked = True
        Me.ListBoxSelez.Items.Clear()
        Me.ListBoxTotal.Items.Clear()
        Me.ListBoxGroupBy.Items.Clear()
        Me.ListBoxOrder.Items.Clear()
    End Sub
    Private Sub BtnSelAll_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnSelAll.Click
        ' Selects everything and unticks the sort-column option, so OK passes no sort-column
        ' array.
        Me.CheckBoxSortColumn.IsChecked = False
        Me.ListBoxSelez.Items.Clear()
        Dim i0 As Integer = 0
        For i0 = 0 To Me.ListBoxAll.Items.Count - 1
            Me.ListBoxSelez.Items.Add(Me.ListBoxAll.Items(i0))
        Next
    End Sub

    ''' <summary>
    ''' Returns "CollectionManager_" plus the master table for DGM. For ClsBiz it delegates to
    ''' GetRegistryKey_CollectionManager with the table and TypeColl. Returns empty when neither is
    ''' set.
    ''' </summary>
    Function GetRegistryKey() As String
        GetRegistryKey = ""
        If Not DGM Is Nothing Then
            GetRegistryKey = "CollectionManager_" + Conv(DGM.MasterTable, VariantType.String, "")
        End If
        If Not ClsBiz Is Nothing Then
            GetRegistryKey = GetRegistryKey_CollectionManager(Conv(ClsBiz.Table, VariantType.String, ""), Conv(TypeColl, VariantType.String, ""))
        End If
    End Function

    Private Sub btnSaveConfig_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim nElement As Integer = 1
            ' ReDim (1) creates slots 0 and 1. With two selected fields and one total, the array
            ' ends at index 4: slot 1 is the checkbox, slots 2-3 the selections and slot 4 the
            ' total.
            ReDim ConfSet_Array(1)
            ConfSet_Array(1).FieldName = "CheckBoxTotal"
            ConfSet_Array(1).Fieldvalue = CheckBoxTotal.IsChecked

            Dim i1 As Integer
            Dim aValue As String
            For i1 = 0 To Me.ListBoxSelez.Items.Count - 1
                nElement = nElement + 1
                aValue = Me.ListBoxSelez.Items(i1)
                ReDim Preserve ConfSet_Array(nElement)
                ConfSet_Array(nElement).FieldName = "ListBoxSelez"
                ConfSet_Array(nElement).Fieldvalue = aValue
            Next
            For i1 = 0 To Me.ListBoxTotal.Items.Count - 1
                nElement = nElement + 1
                aValue = Me.ListBoxTotal.Items(i1)
                ReDim Preserve ConfSet_Array(nElement)
                ConfSet_Array(nElement).FieldName = "ListBoxTotal"
                ConfSet_Array(nElement).Fieldvalue = aValue
            Next
            For i1 = 0 To Me.ListBoxGroupBy.Items.Count - 1
                nElement = nElement + 1
                aValue = Me.ListBoxGroupBy.Items(i1)
                ReDim Preserve ConfSet_Array(nElement)
                ConfSet_Array(nElement).FieldName = "ListBoxGroupBy"
                ConfSet_Array(nElement).Fieldvalue = aValue
            Next
            For i1 = 0 To Me.ListBoxOrder.Items.Count - 1
                nElement = nElement + 1
                aValue = Me.ListBoxOrder.Items(i1)
                ReDim Preserve ConfSet_Array(nElement)
                ConfSet_Array(nElement).FieldName = "ListBoxOrder"
                ConfSet_Array(nElement).Fieldvalue = aValue
            Next

            ' Prompts for the name. An empty answer ends the save without writing, although
            ' ConfSet_Array has already been rebuilt.
            Dim NomeFileConfig As String = GetNomeFileConfig()
            If Conv(NomeFileConfig, VariantType.String, "") = "" Then
                Exit Sub
            End If
            XMLSerialize(NomeFileConfig, ConfSet_Array)

            ' The typed name is kept so the reloaded combo can reselect it and reapply the saved
            ' file.
            Dim LastNameInserted = UltimoNomeInserito
            CaricaComboTipoSel()
            Me.ComboTipoSel.SelectedValue = Conv(LastNameInserted, VariantType.String, "")
            ComboTipoSel_SelectionChanged(Me, Nothing)
        Catch ex As Exception
            Messaggio("Salvataggio non effettuato", "", True, False, False)
        End Try
    End Sub

    Private Sub btnDeleteConfig_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Removes the remembered selection for this table before the file itself is deleted.
            Dim rKey = GetRegistryKey()
            If rKey <> "" Then
                Registry_Delete(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, rKey)
            End If
        Catch ex As Exception
        End Try

        ' The prompt is prefilled with the selected name. The file deleted is the one named in the
        ' answer, not necessarily the selected one.
        Dim NomeFileConfig As String = GetNomeFileConfig()
        If Conv(NomeFileConfig, VariantType.String, "") = "" Then
            Exit Sub
        End If
        IOKill(NomeFileConfig, True, False)
        CaricaComboTipoSel()
    End Sub

    ''' <summary>
    ''' With no prompt, the combo value is used as is. For table "T" and name "Vendite" the result
    ''' is APPLICATION_PATH\T_Vendite.xml. An empty name returns "" and leaves UltimoNomeInserito
    ''' unchanged.
    ''' </summary>
    Function GetNomeFileConfig(Optional ChiediConferma As Boolean = True) As String
        Dim NomeTemp = ""
        NomeTemp = Conv(Me.ComboTipoSel.SelectedValue, VariantType.String, "")
        If ChiediConferma Then
            NomeTemp = Wpf_InputBox("Inserire il Tipo di Selezione", "", NomeTemp, False)
        End If
        If NomeTemp = "" Then
            GetNomeFileConfig = ""
            Exit Function
        End If
        UltimoNomeInserito = NomeTemp
        Dim PrefixTable As String = ""
        If Not DGM Is Nothing Then
            PrefixTable = Conv(DGM.MasterTable, VariantType.String, "") + "_"
        End If
        If Not ClsBiz Is Nothing Then
            PrefixTable = Conv(ClsBiz.Table, VariantType.String, "") + "_"
        End If
        Return APPLICATION_PATH & "\" & PrefixTable & NomeTemp & ".xml"
    End Function

    Sub CaricaComboTipoSel()
        Try

            Me.ComboTipoSel.Items.Clear()
            Dim PrefixTable As String = ""
            If Not DGM Is Nothing Then
                PrefixTable = DGM.MasterTable & "_"
            End If
            If Not ClsBiz Is Nothing Then
                PrefixTable = ClsBiz.Table & "_"
            End If

            ' Only files whose names start with this table's prefix are listed. If the lookup
            ' returns Nothing, the combo stays empty.
            Dim ElencoFiles() As String = IOGetFileList(APPLICATION_PATH, PrefixTable & "*.xml")
            If ElencoFiles Is Nothing Then
                Exit Sub
            End If
            Dim I1 As Integer
            For I1 = 0 To UBound(ElencoFiles)
                Dim FileName As String = ElencoFiles(I1)
                ' The name is recovered by stripping ".xml" and the folder-plus-prefix part from
                ' the full path.
                FileName = FileName.Replace(".xml", "")
                FileName = FileName.Replace(APPLICATION_PATH & "\" & PrefixTable, "")
                If I1 = 0 Then
                    ' A blank first entry lets the user go back to the defaults. It is added only
                    ' when at least one file exists.
                    Me.ComboTipoSel.Items.Add("")
                End If
                Me.ComboTipoSel.Items.Add(FileName)
            Next
        Catch ex As Exception
            Dim aaa As String = ""
        End Try
    End Sub

    Private Sub ComboTipoSel_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboTipoSel.SelectionChanged
        Try
            ' A blank or missing selection rebuilds the default lists instead of reading a file.
            Dim NomeFileConfig As String = GetNomeFileConfig(False)
            If Conv(NomeFileConfig, VariantType.String, "") = "" Then
                CaricaListeDefault()
                Exit Sub
            End If
            XMLDeserialize(NomeFileConfig, ConfSet_Array)

            Me.ListBoxSelez.Items.Clear()
            Me.ListBoxTotal.Items.Clear()
            Me.ListBoxGroupBy.Items.Clear()
            Me.ListBoxOrder.Items.Clear()
            Dim I1 As Integer
            ' Starts at 1 because slot 0 is never filled when saving. ListBoxAll is not changed,
            ' so saved descriptions no longer among the fields stay listed and match nothing on
            ' OK.
            For I1 = 1 To UBound(ConfSet_Array)
                Dim aValue As Object = ConfSet_Array(I1).Fieldvalue
                Select Case ConfSet_Array(I1).FieldName
                    Case "CheckBoxTotal"
                        CheckBoxTotal.IsChecked = CType(aValue, Boolean?)
                    Case "ListBoxSelez"
                        Me.ListBoxSelez.Items.Add(aValue)
                    Case "ListBoxTotal"
                        Me.ListBoxTotal.Items.Add(aValue)
                    Case "ListBoxGroupBy"
                        Me.ListBoxGroupBy.Items.Add(aValue)
                    Case "ListBoxOrder"
                        Me.ListBoxOrder.Items.Add(aValue)
                    Case Else
                End Select
            Next
        Catch ex As Exception
            Messaggio("Impostazioni non caricate", "", True, False, False)
        End Try
    End Sub

    Private Sub BtnSelezTotal_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSelezTotal.Click
        ' Only a field already in the selected list can be added as a total.
        If Conv(Me.ListBoxSelez.SelectedItem, VariantType.String, "") = "" Then
            Exit Sub
        End If
        Me.ListBoxTotal.Items.Add(Me.ListBoxSelez.SelectedItem)
    End Sub
    Private Sub BtnDelTotal_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDelTotal.Click
        Me.ListBoxTotal.Items.Remove(Me.ListBoxTotal.SelectedItem)
    End Sub

    Private Sub BtnSelezGroupBy_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSelezGroupBy.Click
        ' Only a field already in the selected list can be grouped on.
        If Conv(Me.ListBoxSelez.SelectedItem, VariantType.String, "") = "" Then
            Exit Sub
        End If
        Me.ListBoxGroupBy.Items.Add(Me.ListBoxSelez.SelectedItem)
    End Sub
    Private Sub BtnDelGroupBy_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDelGroupBy.Click
        Me.ListBoxGroupBy.Items.Remove(Me.ListBoxGroupBy.SelectedItem)
    End Sub

    ''' <summary>
    ''' Also serves the Unchecked event and is called from Loaded. The total and group-by panels are
    ''' shown only while the box is ticked.
    ''' </summary>
    Private Sub CheckBoxTotal_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxTotal.Checked
        If CheckBoxTotal.IsChecked Then
            Me.PanelTotal.Visibility = System.Windows.Visibility.Visible
            Me.PanelTotal2.Visibility = System.Windows.Visibility.Visible
        Else
            Me.PanelTotal.Visibility = System.Windows.Visibility.Collapsed
            Me.PanelTotal2.Visibility = System.Windows.Visibility.Collapsed
        End If
    End Sub
    Private Sub CheckBoxTotal_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxTotal.Unchecked
        CheckBoxTotal_Checked(Me, Nothing)
    End Sub

    Private Sub BtnSelezOrder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSelezOrder.Click
        If Conv(Me.ListBoxSelez.SelectedItem, VariantType.String, "") = "" Then
            Exit Sub
        End If
        ' The " DESC" suffix is the marker that btnOk_Click strips and turns into
        ' LoadGridViewOnly_Order_DESC.
        If CheckBoxOrderDesc.IsChecked Then
            Me.ListBoxOrder.Items.Add(Me.ListBoxSelez.SelectedItem + " DESC")
        Else
            Me.ListBoxOrder.Items.Add(Me.ListBoxSelez.SelectedItem)
        End If
    End Sub
    Private Sub BtnDelOrder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDelOrder.Click
        Try
            Me.ListBoxOrder.Items.Remove(Me.ListBoxOrder.SelectedItem)
        Catch ex As Exception
        End Try
        Try
            ' A second attempt at removing the suffixed form. Each removal sits in its own Try.
            Me.ListBoxOrder.Items.Remove(Me.ListBoxOrder.SelectedItem + " DESC")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Tracks whether ListBoxAll is currently sorted, so the button switches between sorted and
    ''' original order.
    ''' </summary>
    Private bSortList As Boolean = False
    Private Sub BtnSortListBoxAll_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSortListBoxAll.Click
        If bSortList Then
            Me.ListBoxAll.Items.SortDescriptions.Clear()
            bSortList = False
        Else
            ' A SortDescription with an empty property name sorts the items by their own value,
            ' which here means alphabetically by description. Only the view is sorted.
            Dim newSort As New SortDescription("", ListSortDirection.Ascending)
            Me.ListBoxAll.Items.SortDescriptions.Add(newSort)
            bSortList = True
        End If
    End Sub

End Class
