' Lists assembly products filtered by article type, family, category and subcontractor code, and
' opens an edit dialog for a chosen row. On load it fills the filters, applies any subcontractor
' passed to the constructor, adds the print menu and either loads the grid or leaves it waiting.
' ComponiSELEZ turns the filters into a WHERE clause that FGo hands to Maga with the fixed column
' list. A dialog closed with True triggers a dataset-only reload, and printing sends product codes
' to Maga.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo
Imports DorroVo
Imports Global_PMI = ClsB_Base.Global

Partial Public Class AssemblyProductListWindow

    ''' <summary>
    ''' Subcontractor code given to the constructor. Empty means no preset; otherwise Loaded copies
    ''' it into the link table so the first query filters on it.
    ''' </summary>
    Private wTERZISTA As String = ""
    Private TextOut = Nothing
    ''' <summary>
    ''' Columns passed to every grid load; selection and printing both read MA_COD from the rows.
    ''' </summary>
    Private SoloCampi() As String = {"MA_COD", "MA_DESCRI", "MA_DESAGG", "DATAULTMOD", "MA_PPROD_TERZISTA"}

    Sub New(Optional ByVal iTerzista As String = "")

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        Me.wTERZISTA = iTerzista

        Me.UC_MenuBar.Loading_HideControls()
        ' The filter panel stays hidden until Loaded has filled its controls, and is shown again
        ' at the end of that handler.
        Me.PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub MAGA11AS_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Elenco Prodotti Assemblaggio", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        Me.UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        AddHandler Me.UC_MenuBar.FGo, AddressOf FGo
        AddHandler Me.UC_ListWiew.Selection_Click, AddressOf LV_SelectionChanged


        'SOLO CON MODULO GESTIONE ASSEMBLAGGIO ATTIVABILI
        Gea.SetComboBox_TipoArt(Me.ComboTipoArt)
        Gea.SetComboBox_Famiglia(Me.ComboFamiglia)
        Gea.SetComboBox_Categoria(Me.ComboCategoria, "")


        GarroNor.ALRINO.SetLinkTables(Me.LinkTableTerzista, GEA_SetLinkTable.Anag, "Terzista", "", True, True, False)


        ' This is set before any grid load because ComponiSELEZ reads TxtCod.Text, so the preset
        ' is in the first query.
        If Me.wTERZISTA <> "" Then Me.LinkTableTerzista.TxtCod.Text = Me.wTERZISTA

        CreaBarraMenu()

        If Global_PMI.GetGBL_MSG_TOOLTIP_SHOW = True Then Me.PanelSel.ToolTip = Global_PMI.Traduci("Inserire il valore di filtro sulla selezione", Global_PMI.GlobalLanguage.Italiano, True, True, False)

        Me.PanelSel.Visibility = Windows.Visibility.Visible
        ' A global setting decides whether the grid loads at once or waits for the user to run the
        ' search.
        If Global_PMI.APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then

            FGo(False)

        Else

            Me.UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    Public Sub LV_SelectionChanged(ByVal DRV As System.Data.DataRowView)
        Dim MAcod As String = ""

        Try

            ' A missing or unreadable column leaves MAcod empty, which leads to the message below
            ' instead of an error.
            Try
                MAcod = CONV(DRV("MA_COD"), VariantType.String, "")
            Catch ex As Exception

            End Try
            If MAcod = "" Then
                Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione", "", True, False, False)
                Exit Sub
            End If

            GestioneRecord(MAcod, False)
        Catch ex As Exception

        End Try
    End Sub

    Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)


        Dim Finestra As New ArticleEditWindow(Cod, IsInsert)
        Finestra.Owner = Me
        ' Only a dialog result of True refreshes the grid, and then only its dataset.
        If Finestra.ShowDialog = True Then
            FGo(False, True)
        End If

    End Sub

    Public Function ComponiSELEZ(Optional ByVal OrderBY As Boolean = True) As String
        Dim SELEZ As String = "", MyTemp As String = ""


        ' "0 = 0" lets each filter be added with " AND ..." whatever filters are set. With only
        ' family set and OrderBY True the result is "WHERE 0 = 0 AND MA_ANAG.MA_FAMIGLIA = " plus
        ' the CSQL value plus " ORDER BY MA_ANAG.MA_DESCRI".
        SELEZ = SELEZ & "WHERE 0 = 0"
        MyTemp = Form.GetComboBox_Value(Me.ComboTipoArt, True)
        If MyTemp <> "" Then SELEZ = SELEZ & " AND MA_ANAG.MA_TIPO = " & CSQL(MyTemp, ConvSQL.Stringa, False)

        MyTemp = Form.GetComboBox_Value(Me.ComboFamiglia, True)
        If MyTemp <> "" Then SELEZ = SELEZ & " AND MA_ANAG.MA_FAMIGLIA = " & CSQL(MyTemp, ConvSQL.Stringa, False)

        MyTemp = Form.GetComboBox_Value(Me.ComboCategoria, True)
        If MyTemp <> "" Then SELEZ = SELEZ & " AND MA_ANAG.MA_CATEG = " & CSQL(MyTemp, ConvSQL.Stringa, False)

        MyTemp = Me.LinkTableTerzista.TxtCod.Text

        If MyTemp <> "" Then SELEZ = SELEZ & " AND MA_ANAG.MA_PPROD_TERZISTA = " & CSQL(MyTemp, ConvSQL.Stringa, False)

        If OrderBY Then SELEZ = SELEZ & " ORDER BY MA_ANAG.MA_DESCRI"

        Return SELEZ

    End Function

    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)


        Dim MB As New Maga


        Dim SELEZ = ComponiSELEZ()


        ' On this path LoadCollectionManager is not used.
        If ReloadDataSetOnly = True Then
            MB.LoadGridWpf_ReloadDataSet(Me.UC_ListWiew, SELEZ, Me.SoloCampi)
        Else
            MB.LoadGridWpf(Me.UC_ListWiew, SELEZ, Me.SoloCampi, LoadCollectionManager)
        End If

    End Sub

    Public Sub CreaBarraMenu()

        Dim MI As MenuItem

        MI = GlobalF35.Wpf_SetMenuItem("Stampe", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        MI.Items.Add(GlobalF35.Wpf_SetMenuItem("Schede di Produzione", AddressOf StampaSchedeProduzione, "SchedaLavoro.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        Me.UC_MenuBar.AddMenu(MI)

    End Sub

    Public Sub RicercaVeloce()
        FGo(False)
    End Sub


    Private Sub ComboFamiglia_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        ' The category text is saved before the list is rebuilt for the new family and is then
        ' written back, so the choice is kept.
        Dim SELECTEDCATEG As String = CONV(Me.ComboCategoria.Text, VariantType.String, "")
        Dim SELECTEDFAMIGLIA As String = ""
        Try

            ' If no family item is selected this throws. The empty family then rebuilds categories
            ' with "", as on load.
            SELECTEDFAMIGLIA = CONV(Me.ComboFamiglia.SelectedValue.text, VariantType.String, "")
        Catch ex As Exception

        End Try

        Gea.SetComboBox_Categoria(Me.ComboCategoria, SELECTEDFAMIGLIA)
        Me.ComboCategoria.Text = SELECTEDCATEG
    End Sub

    Private Sub StampaSchedeProduzione(ByVal sender As Object, ByVal e As System.EventArgs)
        Call StampaSchede("")
    End Sub

    Public Sub StampaSchede(ByVal Tipo As String)

        Dim MyItems As System.Collections.IList = Nothing
        ' Selected rows are printed if there are any; otherwise every row in the list is printed.
        If Me.UC_ListWiew.ListView1.SelectedItems.Count > 0 Then
            MyItems = Me.UC_ListWiew.ListView1.SelectedItems

        Else
            MyItems = Me.UC_ListWiew.ListView1.Items
        End If

        Dim MyDRV As System.Data.DataRowView
        Dim MA_COD As String

        Try
            ' This reads the first row of the whole list, not of MyItems. An empty list or a
            ' missing MA_COD column shows the message and stops.
            MyDRV = Me.UC_ListWiew.ListView1.Items(0)
            MA_COD = CONV(MyDRV("MA_COD"), VariantType.String, "")
        Catch ex As Exception
            Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione", "", True, False, False)
            Exit Sub
        End Try

        Dim myOption1 As Boolean = True
        Dim CodeWhere = ""
        Dim myPRDCODSTR As New Collection


        Call ClearCollection(myPRDCODSTR)
        For Each MyDRV In MyItems
            Form.DoEvents()
            CodeWhere = ""
            ' Each code is stored with a trailing ";", so "A1" becomes "A1;".
            CodeWhere = CONV(MyDRV("MA_COD"), VariantType.String, "") + ";"
            myPRDCODSTR.Add(CodeWhere)

        Next
        ' Collection indexes start at 1, so this is the first gathered code.
        CodeWhere = myPRDCODSTR(1)


        Dim MA_PPROD As String = ""
        ' Splits the first entry on ";" and takes field 1, whose value is passed to the Maga
        ' constructor.
        MA_PPROD = CONV(CampoMemoRigaColonna(CodeWhere, 1, 1, ";"), VariantType.String, "")
        Dim mymaga As New Maga(MA_PPROD, True, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        ' Tipo is "" when called from the menu item.
        mymaga.StampaSchedeLavorazione(Tipo, myPRDCODSTR, False, "", True)


    End Sub

End Class
