Imports System.ComponentModel
Imports System.Data
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LormeTo
Imports ClsB_BaseUC
Imports ClsB_Base

Partial Public Class ANAGRIC_WPF
    Public FormRicerca As Boolean = False
    Private TextOut As Object = Nothing
    Dim SoloCampi() As String = {"AN_COD", "AN_RAGSOC", "AN_INDI", "AN_ZIP", "AN_COM", "AN_PROV", "AN_PIVA", "AN_CFIS"}

    ''' <summary>
    ''' Turns the window into a lookup: it resets the filters, seeds them from the caller's values,
    ''' shows the window borderless, then reloads the grid. For example, CodValue "AB" sets the
    ''' range "AB" to "ABzzz", so the BETWEEN filter in ComponiSELEZ keeps codes that sort between
    ''' those two bounds.
    ''' </summary>
    Public Sub SetSearch(ByVal TextBoxOut As Object, Optional ByVal CodValue As String = "", Optional ByVal DescValue As String = "", Optional ByVal ExternalWhere As String = "")


        FormRicerca = True
        TextOut = TextBoxOut

        txtDaCod.Text = ""
        txtACod.Text = ""
        TxtDaRagSoc.Text = ""
        ' Clearing TextBase drops any earlier external condition, because ComponiSELEZ appends
        ' whatever TextBase holds.
        SuperTextComandoSQL.TextBase = ""

        If CodValue <> "" Then
            txtDaCod.Text = CodValue
            txtACod.Text = CodValue & "zzz"
        End If

        If DescValue <> "" Then TxtDaRagSoc.Text = DescValue
        If ExternalWhere <> "" Then SuperTextComandoSQL.TextBase = ExternalWhere


        UC_MenuBarPopup.DisableClose = True
        Me.WindowStyle = Windows.WindowStyle.None
        ' Any failure while setting the shadow is swallowed, so the lookup still opens without it.
        Try
            Dim RSD As New System.Windows.Media.Effects.DropShadowEffect
            Me.Effect = RSD
        Catch ex As Exception
        End Try

        Me.Visibility = Windows.Visibility.Visible

        ' Lets pending UI work run so the window is drawn before the query starts.
        ClsB_Base.Form.DoEvents()


        ' Takes FGo's reload-dataset-only path with the filters just set.
        Me.FGo(False, True)

    End Sub

    Private Sub ANAGRIC_WPF_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

    End Sub
    Private Sub ANAGRIC_WPF_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    End Sub

    Private Sub ANAGRIC_WPF_Deactivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivated
    End Sub


    ''' <summary>
    ''' Sets the title, wires the toolbar save and the list selection to their handlers, and fills
    ''' the combos. It then applies one-shot parameters from GBL_W_PARAMETRI and either loads the
    ''' grid or leaves it in its waiting state.
    ''' </summary>
    Private Sub ANAGRIC_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded


        GlobalF35.SetWindow(Me, "Ricerca Anagrafiche", True, False)


        txtHeader.Text = Me.Title


        GeaForm.VerificaCodiceIdentificazione(False)

        '*** DEFINIZIONI TOOLBAR


        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        ' A selection goes to LV_SelectionChanged, which writes the code to TextOut and hides the
        ' window.
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_SelectionChanged


        Gea.SetComboBox_Settore(ComboSettore)
        Gea.SetComboBox_Zona(ComboZona)
        Gea.SetComboBox_Tipologia(ComboTipologia)

        Gea.SetComboBox_Pagamento(ComboPagam)

        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", ClsB_Base.Global.GlobalFileType.Nessuno, New LormeTo.Anag("", False, Nothing, Nothing, Nothing, "", Nothing, Nothing))

        ' GBL_W_PARAMETRI is read as tab-separated text. Columns 1 to 3 of row 1 give the mode,
        ' the tax code or VAT number, and the name.
        Dim Tipo As String = ClsB_Base.Global.CampoMemoRigaColonna(ClsB_Base.Global.GBL_W_PARAMETRI, 1, 1, vbTab)
        Dim CodFiscale_PIVA As String = ClsB_Base.Global.CampoMemoRigaColonna(ClsB_Base.Global.GBL_W_PARAMETRI, 1, 2, vbTab)
        Dim RagSoc As String = ClsB_Base.Global.CampoMemoRigaColonna(ClsB_Base.Global.GBL_W_PARAMETRI, 1, 3, vbTab)

        'set filtri automatici da menu Campagne
        Select Case Tipo
            Case "RICERCA"
                ' In RICERCA mode the name is prefilled only when no tax code came with it.
                If CodFiscale_PIVA = "" And Not RagSoc = "" Then
                    TxtDaRagSoc.Text = RagSoc
                End If
            ' The code goes into the from-box and the literal "ALTERNATIVE" into the to-box, so
            ' ComponiSELEZ builds a BETWEEN with those two bounds.
            Case "ALTERNATIVE"
                txtDaCod.Text = CodFiscale_PIVA
                txtACod.Text = "ALTERNATIVE"
        End Select

        ' Cleared once read, so these parameters affect only this opening.
        ClsB_Base.Global.GBL_W_PARAMETRI = ""

        If ClsB_Base.Global.APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            Me.FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If


    End Sub
    ''' <summary>
    ''' An empty code goes to GestioneRecord, which writes "" to TextOut and hides the window.
    ''' </summary>
    Sub FNewRecord()
        GestioneRecord("", True)
    End Sub
    Sub FOpenRecord()

        If UC_ListWiew.ListView1.SelectedIndex > -1 Then

            Dim DRV As Data.DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_SelectionChanged(DRV)
        Else
            ClsB_Base.Global.Messaggio("Selezionare la riga da gestire", "", True, False, False)

        End If
    End Sub
    ''' <summary>
    ''' Runs for the toolbar save and for a double-click. LV_SelectionChanged writes the code out
    ''' and hides the window. The code is then stored globally, and DialogResult is set only when
    ''' there is no TextOut target and the code is not empty. An exception in GestioneRecord, such
    ''' as TextOut being Nothing, is swallowed by LV_SelectionChanged, so the global code is still
    ''' stored.
    ''' </summary>
    Private Sub btnOk_Click()

        If UC_ListWiew.ListView1.SelectedIndex > -1 Then
            Dim DRV As Data.DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_SelectionChanged(DRV)
            ClsB_Base.Global.GBL_W_CODICE_MODIFICATO = ClsB_Base.Global.Conv(DRV("AN_COD"), VariantType.String, "")
            If TextOut Is Nothing AndAlso ClsB_Base.Global.GBL_W_CODICE_MODIFICATO <> "" Then Me.DialogResult = True
        Else
            ClsB_Base.Global.Messaggio("Selezionare la riga da gestire", "", True, False, False)

        End If

    End Sub

    ''' <summary>
    ''' If the row has no AN_COD column, the inner Try leaves Cod empty, and the user is asked to
    ''' show the Codice column.
    ''' </summary>
    Sub LV_SelectionChanged(ByVal DRV As Data.DataRowView)
        Try

            Dim Cod As String = ""
            Try
                Cod = ClsB_Base.Global.Conv(DRV("AN_COD"), VariantType.String, "")
            Catch ex As Exception

            End Try


            If Cod = "" Then
                ClsB_Base.Global.Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione", "", True, False, False)
                Exit Sub
            End If

            GestioneRecord(Cod, False)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Writes the code into TextOut, which is late-bound so .Text is resolved at run time. It then
    ''' detaches the owner and hides the window rather than closing it, so the instance stays alive.
    ''' </summary>
    Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)

        TextOut.Text = Cod
        Me.Owner = Nothing

        Me.Hide()

    End Sub
    ''' <summary>
    ''' Builds the WHERE and ORDER BY text that FGo passes to the Anag grid loaders. Starting with
    ''' "WHERE 0 = 0" lets every filter below add its condition with a plain " AND".
    ''' </summary>
    Function ComponiSELEZ(Optional ByVal OrderBY As Boolean = True) As String


        Dim StrCmd As String = "WHERE 0 = 0"
        Dim StrTMP As String

        ' Inactive records are excluded unless the box is checked; an indeterminate state counts
        ' as unchecked.
        If ChkNonAttivi.IsChecked <> True Then StrCmd &= " AND AN_ANAG.AN_NONATTIVO = " & DBFunct.CSQL(False, ConvSQL.Booleano, False)

        If ClsB_Base.Global.Conv(txtDaCod.Text, VariantType.String, "") <> "" Then

            ' When both bounds are given, a BETWEEN is used; with only the from-code, a LIKE is
            ' built through CSQL with True as its third argument.
            If ClsB_Base.Global.Conv(txtACod.Text, VariantType.String, "") <> "" Then
                StrCmd &= " AND AN_ANAG.AN_COD BETWEEN " & DBFunct.CSQL(ClsB_Base.Global.Conv(txtDaCod.Text, VariantType.String, ""), ConvSQL.Stringa, False)
                StrCmd &= " AND " & DBFunct.CSQL(ClsB_Base.Global.Conv(txtACod.Text, VariantType.String, ""), ConvSQL.Stringa, False)
            Else
                StrCmd &= " AND AN_ANAG.AN_COD LIKE " & DBFunct.CSQL(ClsB_Base.Global.Conv(txtDaCod.Text, VariantType.String, ""), ConvSQL.Stringa, True)
            End If
        End If

        If ClsB_Base.Global.Conv(TxtDaRagSoc.Text, VariantType.String, "") <> "" Then

            If ClsB_Base.Global.Conv(TxtARagSoc.Text, VariantType.String, "") <> "" Then
                StrCmd &= " AND AN_ANAG.AN_RAGSOC BETWEEN " & DBFunct.CSQL(ClsB_Base.Global.Conv(TxtDaRagSoc.Text, VariantType.String, ""), ConvSQL.Stringa, False)
                StrCmd &= " AND " & DBFunct.CSQL(ClsB_Base.Global.Conv(TxtARagSoc.Text, VariantType.String, ""), ConvSQL.Stringa, False)
            Else

                ' A single name is matched against three columns. The parentheses keep the ORs
                ' from breaking the surrounding AND chain.
                StrCmd &= " AND (AN_ANAG.AN_RAGSOC LIKE " & DBFunct.CSQL(ClsB_Base.Global.Conv(TxtDaRagSoc.Text, VariantType.String, ""), ConvSQL.Stringa, True)
                StrCmd &= " or AN_ANAG.AN_RAGSOC2 LIKE " & DBFunct.CSQL(ClsB_Base.Global.Conv(TxtDaRagSoc.Text, VariantType.String, ""), ConvSQL.Stringa, True)
                StrCmd &= " or AN_ANAG.AN_ELENCO_INDALT LIKE " & DBFunct.CSQL(ClsB_Base.Global.Conv(TxtDaRagSoc.Text, VariantType.String, ""), ConvSQL.Stringa, True) & ") "

            End If
        End If

        StrTMP = ClsB_Base.Global.Conv(txtCFisc.Text, VariantType.String, "")
        If StrTMP <> "" Then
            ' One input is tested against both the VAT number and the tax code.
            StrCmd &= " AND (AN_ANAG.AN_PIVA LIKE " & DBFunct.CSQL(StrTMP, ConvSQL.Stringa, True)
            StrCmd &= " OR AN_ANAG.AN_CFIS LIKE " & DBFunct.CSQL(StrTMP, ConvSQL.Stringa, True) & ") "
        End If
        ' For each combo, an empty value adds no condition.
        StrTMP = ClsB_Base.Form.GetComboBox_Value(ComboSettore, True)
        If StrTMP <> "" Then

            StrCmd &= " AND AN_ANAG.AN_NOME_CONTENITORE1 = " & DBFunct.CSQL(StrTMP, ConvSQL.Stringa, False)

        End If
        StrTMP = ClsB_Base.Form.GetComboBox_Value(ComboZona, True)
        If StrTMP <> "" Then

            StrCmd &= " AND AN_ANAG.AN_ZONA = " & DBFunct.CSQL(StrTMP, ConvSQL.Stringa, False)

        End If
        StrTMP = ClsB_Base.Form.GetComboBox_Value(ComboTipologia, True)
        If StrTMP <> "" Then

            StrCmd &= " AND AN_ANAG.AN_TIPOLOGIA = " & DBFunct.CSQL(StrTMP, ConvSQL.Stringa, False)

        End If
        StrTMP = ClsB_Base.Form.GetComboBox_Value(ComboPagam, True)
        If StrTMP <> "" Then

            StrCmd &= " AND AN_ANAG.AN_PAGAM = " & DBFunct.CSQL(StrTMP, ConvSQL.Stringa, False)

        End If


        ' The client and supplier boxes only narrow the search when checked; an unchecked box does
        ' not exclude clients or suppliers.
        If ChkCliente.IsChecked = True Then

            StrCmd &= " AND AN_ANAG.AN_CLIENTE = " & DBFunct.CSQL(ChkCliente.IsChecked, ConvSQL.Booleano, False)

        End If

        If ChkFornitore.IsChecked = True Then

            StrCmd &= " AND AN_ANAG.AN_FORNITORE = " & DBFunct.CSQL(ChkFornitore.IsChecked, ConvSQL.Booleano, False)

        End If
        StrTMP = TextNote.Text
        If StrTMP <> "" Then

            StrCmd &= " AND AN_ANAG.AN_NOTE LIKE " & DBFunct.CSQL(StrTMP, ConvSQL.Stringa, True)

        End If


        ' The external condition is inserted verbatim. It is wrapped in parentheses so its own ORs
        ' stay contained.
        StrTMP = ClsB_Base.Global.Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        If StrTMP <> "" Then
            StrCmd &= " AND (" & StrTMP & ")"
        End If

        StrCmd &= " ORDER BY AN_ANAG.AN_RAGSOC"

        Return StrCmd

    End Function
    ''' <summary>
    ''' LoadCollectionManager is forced to False, so both load paths run without it. With
    ''' ReloadDataSetOnly, the data set is reloaded for the current command; otherwise the grid is
    ''' fully reloaded.
    ''' </summary>
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        LoadCollectionManager = False


        Dim obj As New Anag("", False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

        Dim StrCmd As String = ComponiSELEZ()

        If ReloadDataSetOnly Then
            'Ricarica dataset se il comando selz non cambia
            obj.LoadGridWpf_ReloadDataSet(UC_ListWiew, StrCmd, SoloCampi, Nothing, "")
            Exit Sub
        End If


        obj.LoadGridWpf(UC_ListWiew, StrCmd, SoloCampi, LoadCollectionManager, False, Nothing, "")

    End Sub

    ''' <summary>
    ''' Full grid load with the current filters.
    ''' </summary>
    Private Sub BtnOpen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOpen.Click
        FGo()

    End Sub

    ''' <summary>
    ''' Lets the user drag the window, which SetSearch makes borderless.
    ''' </summary>
    Private Sub ANAGRIC_WPF_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub


    ''' <summary>
    ''' A double-click confirms the selected row, the same as the toolbar save.
    ''' </summary>
    Private Sub UC_ListWiew_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles UC_ListWiew.MouseDoubleClick
        Me.btnOk_Click()
    End Sub

End Class
