Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo

Partial Public Class BudgetProjectsWindow
    ''' <summary>
    ''' Column list passed to the grid loaders. It starts with the key and descriptive columns.
    ''' AddCampo and SubtractCampo change it by case-insensitive substring match. SubtractCampo
    ''' never drops element 0, so BU_PROGETTO stays first.
    ''' </summary>
    Dim SoloCampi() As String = {"BU_PROGETTO", "TA_PROGETTI.TA_DESCRI", "BU_CONTO", "BU_DESCRI", "BU_DATASC", "BU_CHIUSO"}
    ''' <summary>
    ''' Key that is reset to its default value at load time and again at the start of every FGo.
    ''' </summary>
    Dim LottoKey As Budget_Chiave

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
    End Sub

    Private Sub BUDG11_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Budget Progetti", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")
        ' The menu bar's run action, new and open commands, and a click on a grid row each end up
        ' in FGo or GestioneRecord.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        '--- Eventi necessari per le righe che il MenuBar mette a disposizione
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        Gea.SetComboBox_Progetto(ComboProgetto)
        ALRINO.SetLinkTables(LinkTableCli, GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableForn, GEA_SetLinkTable.Anag, "Fornitore", "", True, True, False)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK)
        Gea.SetComboBox_Dipendente(ComboDipendente)
        CheckBoxScadenzeAperte.IsChecked = True
        ' The default range of 01/01/2000 to 31/12/2100 matches the limits tested in ComponiSELEZ.
        ' With these defaults, no date filter is added.
        DateTimePicker_DaDataScad.DateValue = Conv("01/01/2000", VariantType.Date, "")
        DateTimePicker_ADataScad.DateValue = Conv("31/12/2100", VariantType.Date, "")
        LottoKey = LottoKey.GetKeyDefaultValue()

        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.NESSUNO, New Budget(Nothing, Nothing))
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.LINGUA_DEFAULT, True, True, False)
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", GlobalLanguage.LINGUA_DEFAULT, True, True, False) & vbNewLine &
                                          Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", GlobalLanguage.LINGUA_DEFAULT, True, True, False)
        End If
        ' Either loads the grid right away with the default filters, or leaves it in its waiting
        ' state until the user runs FGo.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            Me.FGo(LoadCollectionManager:=False, ReloadDataSetOnly:=False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    ''' <summary>
    ''' Builds the key of a grid row. Each field is first given a fallback and then overwritten from
    ''' the row's column. If a column is missing from the row, the read throws, the exception is
    ''' swallowed, and the fallback stays. The fallbacks are the project combo, an empty account,
    ''' the supplier link code for Descri, and 1/1/1900 for the date.
    ''' </summary>
    Function GetPKLotto(ByVal DRV As System.Data.DataRowView) As Budget_Chiave
        GetPKLotto = New Budget_Chiave
        Try
            GetPKLotto.Progetto = Form.GetComboBox_Value(ComboProgetto, True)
            GetPKLotto.Progetto = Conv(DRV("BU_PROGETTO"), VariantType.String, "")
        Catch ex As Exception
            'HO VOLUTAMENTE IGNORATO LA CONVERSIONE
        End Try
        Try
            GetPKLotto.Conto = ""
            GetPKLotto.Conto = Conv(DRV("BU_CONTO"), VariantType.String, "")
        Catch ex As Exception
            'HO VOLUTAMENTE IGNORATO LA CONVERSIONE
        End Try
        Try
            GetPKLotto.Descri = Conv(LinkTableForn.TxtCod.Text, VariantType.String, "")
            GetPKLotto.Descri = Conv(DRV("BU_DESCRI"), VariantType.String, "")
        Catch ex As Exception
            'HO VOLUTAMENTE IGNORATO LA CONVERSIONE
        End Try
        Try
            GetPKLotto.DataScad = #1/1/1900#
            GetPKLotto.DataScad = Conv(DRV("BU_DATASC"), VariantType.String, "")
        Catch ex As Exception
            'HO VOLUTAMENTE IGNORATO LA CONVERSIONE
        End Try

    End Function

    ''' <summary>
    ''' A new record starts from the default key. GestioneRecord then fills in the project and
    ''' description from the current filters.
    ''' </summary>
    Sub FNewRecord()
        Dim PD As Budget_Chiave

        'PARAMETRI DI PARTENZA DELLA SCHEDA
        PD = New Budget_Chiave
        PD = PD.GetKeyDefaultValue
        GestioneRecord(PD, True)
    End Sub

    Sub FOpenRecord()
        Dim DRV As System.Data.DataRowView
        ' A selected row is needed. Without one, a message is shown and no window opens.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            DRV = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub

    Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
        Dim PD As Budget_Chiave

        PD = New Budget_Chiave
        ' The key is read from the row's columns, so the grid must include BU_PROGETTO, BU_CONTO,
        ' BU_DESCRI and BU_DATASC. FGo hides the grid when the key columns are missing.
        PD = Me.GetPKLotto(DRV)
        GestioneRecord(PD, False)
    End Sub

    ''' <summary>
    ''' Opens the detail window modally with the given key. After a positive result, only the data
    ''' set is reloaded, so the filters and the grid layout stay as they are.
    ''' </summary>
    Sub GestioneRecord(ByVal PK As Budget_Chiave, ByVal IsInsert As Boolean)
        Dim SARMI As BudgetWindow

        If IsInsert Then
            ' On insert, the project combo and description filter prefill the new record. A blank
            ' combo gives a blank project.
            PK.Progetto = Form.GetComboBox_Value(ComboProgetto, True)
            PK.Descri = Conv(TxtDescri.Text, VariantType.String, "")
        End If
        SARMI = New BudgetWindow(PK, IsInsert)
        SARMI.Owner = Me
        SARMI.ShowDialog()
        ' DialogResult is a nullable Boolean. A window closed without a result counts as False
        ' here, so nothing is reloaded.
        If SARMI.DialogResult Then
            Me.FGo(LoadCollectionManager:=False, ReloadDataSetOnly:=True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the WHERE and ORDER BY text used by the grid loaders. The result always starts with
    ''' WHERE and is never empty.
    ''' </summary>
    Public Function ComponiSELEZ() As String
        Dim COMANDO_SELEZIONE As String
        Dim DA_DATA As Date
        Dim A_DATA As Date
        Dim RetSel As String
        Dim Centro_Di_Costo As String

        ' "0 = 0" is always true, so each optional filter below can simply append " AND ...".
        COMANDO_SELEZIONE = "WHERE 0 = 0"
        DA_DATA = Conv(DateTimePicker_DaDataScad.DateValue, VariantType.Date, "")
        A_DATA = Conv(DateTimePicker_ADataScad.DateValue, VariantType.Date, "")
        ' A date filter is added only when a bound has been moved past the defaults. For example,
        ' a from date of 15/03/2005 gives year 2005 > 2000, so the range is added even if the to
        ' date stays in 2100. A from date of 15/06/2000 with a to date in 2100 adds nothing.
        If DA_DATA.Year > 2000 Or A_DATA.Year < 2100 Then
            COMANDO_SELEZIONE = COMANDO_SELEZIONE & " AND BU_DATASC BETWEEN " & DBFunct.CSQL(DA_DATA, ConvSQL.CONV_SQL_COM_DATA_HH_NN_SS, False)
            COMANDO_SELEZIONE = COMANDO_SELEZIONE & " AND " & DBFunct.CSQL(A_DATA, ConvSQL.CONV_SQL_COM_DATA_HH_NN_SS, False)
        End If
        RetSel = Form.GetComboBox_Value(ComboProgetto, True)
        If RetSel <> "" Then
            COMANDO_SELEZIONE = COMANDO_SELEZIONE & " AND BU_PROGETTO = " & DBFunct.CSQL(RetSel, ConvSQL.Stringa, False)
        End If
        RetSel = TxtDescri.Text
        If RetSel <> "" Then
            ' The description filter uses LIKE and passes True to CSQL, unlike the equality
            ' filters above.
            COMANDO_SELEZIONE = COMANDO_SELEZIONE & " AND BU_DESCRI LIKE " & DBFunct.CSQL(RetSel, ConvSQL.Stringa, True)
        End If
        RetSel = LinkTableCli.TxtCod.Text
        If RetSel <> "" Then
            COMANDO_SELEZIONE = COMANDO_SELEZIONE & " AND BU_CLI = " & DBFunct.CSQL(RetSel, ConvSQL.Stringa, False)
        End If
        RetSel = LinkTableForn.TxtCod.Text
        If RetSel <> "" Then
            COMANDO_SELEZIONE = COMANDO_SELEZIONE & " AND BU_FORN = " & DBFunct.CSQL(RetSel, ConvSQL.Stringa, False)
        End If
        Centro_Di_Costo = Form.GetComboBox_Value(ComboDALRIVIK, True)
        If Centro_Di_Costo <> "" Then
            COMANDO_SELEZIONE = COMANDO_SELEZIONE & " AND BU_DALRIVIK = " & DBFunct.CSQL(Centro_Di_Costo, ConvSQL.Stringa, False)
        End If
        RetSel = Form.GetComboBox_Value(ComboDipendente, True)
        If RetSel <> "" Then
            COMANDO_SELEZIONE = COMANDO_SELEZIONE & " AND BU_DIPENDENTE = " & DBFunct.CSQL(RetSel, ConvSQL.Stringa, False)
        End If

        ' When this box is checked, closed rows are excluded.
        If CheckBoxScadenzeAperte.IsChecked Then
            COMANDO_SELEZIONE = COMANDO_SELEZIONE & " AND BU_CHIUSO <> " & DBFunct.CSQL(True, ConvSQL.CONV_SQL_BOOL, False)
        End If

        RetSel = Conv(SuperTextComandoSQL.TextBase, vbString, "")
        If RetSel <> "" Then
            ' The custom condition is wrapped in parentheses so that an OR inside it cannot escape
            ' the AND chain. For example, "A OR B" becomes "AND (A OR B)".
            COMANDO_SELEZIONE = COMANDO_SELEZIONE & " AND (" & RetSel & ")"
        End If

        ' With only project P01 chosen and the open box checked, the result is "WHERE 0 = 0 AND
        ' BU_PROGETTO = <P01 literal> AND BU_CHIUSO <> <true literal> ORDER BY BU_PROGETTO,
        ' BU_DATASC".
        COMANDO_SELEZIONE = COMANDO_SELEZIONE & " ORDER BY BU_PROGETTO, BU_DATASC"

        Return COMANDO_SELEZIONE
    End Function

    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        Dim COMANDO_SELEZIONE As String
        Dim MyRegConto As Budget

        LottoKey = LottoKey.GetKeyDefaultValue
        COMANDO_SELEZIONE = Me.ComponiSELEZ()
        If COMANDO_SELEZIONE = "" Then
            Exit Sub
        End If
        MyRegConto = New Budget(Nothing, Nothing)
        ' The column list has to be rebuilt from the checkboxes before loading, because the
        ' loaders read SoloCampi.
        LoadSoloCampi_CostiRicavi()
        ' After a detail window is saved, ReloadDataSetOnly is True. The first load and manual
        ' runs use the full LoadGridWpf path.
        If ReloadDataSetOnly Then
            MyRegConto.LoadGridWpf_ReloadDataSet(Me.UC_ListWiew, COMANDO_SELEZIONE, SoloCampi, Nothing, "")
        Else
            MyRegConto.LoadGridWpf(Me.UC_ListWiew, COMANDO_SELEZIONE, SoloCampi, LoadCollectionManager, False, Nothing, "")
        End If
        UC_ListWiew.Visibility = Windows.Visibility.Visible
        ' Only the first row is checked for the key columns. An empty grid skips the check and
        ' stays visible.
        If UC_ListWiew.ListView1.Items.Count > 0 Then
            Dim first As System.Data.DataRowView = UC_ListWiew.ListView1.Items(0)
            If Not VerificaPresenzaCampiChiave(first) Then
                Dim text As String = Traduci("Le operazione di gestione sono possibili solo visualizzando tutte le colonne necessarie all'identificazione delle registrazioni (PK)", GlobalLanguage.LINGUA_DEFAULT, True, True, False) & vbNewLine &
                                     Traduci("Devono sempre essere selezionati Progetto, Descrizione Attività e Data Fine Attività", GlobalLanguage.LINGUA_DEFAULT, True, True, False)
                Messaggio(text, "", True, False, False)
                ' The grid is hidden instead of cleared, so rows without a key cannot be opened.
                UC_ListWiew.Visibility = Windows.Visibility.Hidden
            End If
        End If
    End Sub

    'CON QUESTA FUNZIONE PER REGOLAMENTO DEVO SEMPRE REINICIALIZZARE IL VETTORE DEI CAMPI
    Sub LoadSoloCampi_CostiRicavi()
        Dim MyRec As Budget

        MyRec = New Budget(Nothing, Nothing)
        ' Removal matches substrings, so "BU_RICAVO" also removes "BU_RICAVO_PREV" and
        ' "BU_RICAVO_CONS". This clears the columns left from the previous run before the
        ' checkboxes add them back.
        Me.SubtractCampo("BU_RICAVO")
        Me.SubtractCampo("BU_COSTO")
        Me.SubtractCampo("BU_ORELAV")

        If CheckBoxRicavi.IsChecked Then
            Me.AddCampo("BU_RICAVO_PREV")
            Me.AddCampo("BU_RICAVO_CONS")
            ' The difference column comes from Budget and is added after the planned and actual
            ' columns.
            Me.AddCampo(MyRec.QS_Ricavo_Diff)
        End If
        If CheckBoxCosti.IsChecked Then
            Me.AddCampo("BU_COSTO_PREV")
            Me.AddCampo("BU_COSTO_CONS")
            Me.AddCampo(MyRec.QS_Costi_Diff)
        End If
        If CheckBoxLavorazioni.IsChecked Then
            Me.AddCampo("BU_ORELAV_PREV")
            Me.AddCampo("BU_ORELAV_CONS")
            Me.AddCampo(MyRec.QS_Lav_Diff)
        End If
    End Sub

    ''' <summary>
    ''' Appends a column unless an existing entry already contains it, ignoring case. For example,
    ''' adding "BU_DESCR" is skipped because "BU_DESCRI" is present.
    ''' </summary>
    Sub AddCampo(ByVal NomeCampo As String)
        Dim UB1 As Integer
        Dim OP1 As Integer

        '-------------------------------------------------------------
        'PER PRIMA COSA VERIFICO CHE IL CAMPO NON SIA GIA PRESENTE
        UB1 = UBound(SoloCampi)
        For OP1 = 0 To UB1
            If InStr(UCase(SoloCampi(OP1)), UCase(NomeCampo)) > 0 Then
                'GIA ESISTENTE
                Exit Sub
            End If
        Next OP1

        '-------------------------------------------------------------
        'FACCIO UN REDIM PRESERVE DEL VETTORE SOLO PER L'IMMISSIONE DI UN ULTIMO ELEMENTO CHE CONTERRA IL NUOVO CAMPO
        OP1 = UBound(SoloCampi) + 1
        ' Grows the array by one. The existing entries are kept, and the new name goes in the last
        ' slot.
        ReDim Preserve SoloCampi(OP1)

        '-------------------------------------------------------------
        'IMMETTO IL CAMPO DENTRO IL VETTORE DI INDICI SPECIALI
        SoloCampi(OP1) = NomeCampo
    End Sub

    ''' <summary>
    ''' Returns True only if the row has BU_PROGETTO, BU_DESCRI and BU_DATASC. Reading a missing
    ''' column throws, and the catch turns that into False. The values read are discarded.
    ''' </summary>
    Function VerificaPresenzaCampiChiave(ByVal DRV As System.Data.DataRowView) As Boolean
        Dim Lotto As String

        Try
            Lotto = Conv(DRV("BU_PROGETTO"), VariantType.String, "")
            Lotto = Conv(DRV("BU_DESCRI"), VariantType.String, "")
            Lotto = Conv(DRV("BU_DATASC"), VariantType.String, "")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds SoloCampi without every entry that contains NomeCampo, ignoring case. Element 0 is
    ''' always kept. Every other entry that is kept is stored in upper case, so
    ''' TA_PROGETTI.TA_DESCRI is stored the same way after the first subtraction.
    ''' </summary>
    Sub SubtractCampo(ByVal NomeCampo As String)
        Dim Appoggio() As String
        Dim Indice As Integer

        'FACCIO UN REDIM PRESERVE DEL VETTORE
        Appoggio = SoloCampi
        ' ReDim without Preserve makes a new one-element array. Appoggio still refers to the old
        ' one, which is read in the loop below.
        ReDim SoloCampi(0)
        SoloCampi(0) = Appoggio(0)
        For Indice = 1 To UBound(Appoggio)
            If InStr(UCase(Appoggio(Indice)), UCase(NomeCampo)) > 0 Then
                '****************************************
                'TOLGO IL CAMPO
                '****************************************
            Else
                Dim NuovoIndice As Integer
                'IMMETTO IL CAMPO DENTRO IL VETTORE DI INDICI SPECIALI
                NuovoIndice = UBound(SoloCampi) + 1
                ReDim Preserve SoloCampi(NuovoIndice)
                ' Writes each kept name to the debug output.
                Debug.Print(Appoggio(Indice))
                SoloCampi(NuovoIndice) = UCase(Appoggio(Indice))
            End If
        Next Indice
    End Sub

End Class
