Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.DBFunct
Imports GBL = ClsB_Base.[Global]

''' <summary>
''' Window that lists assets in UC_ListWiew, filtered by the selection panel, and launches record
''' editing, print jobs and depreciation batches. The work itself is handed to LormeTo.Cespite, and
''' the WHERE clause built by ComponiSELEZ drives both the grid and the register print.
''' </summary>
Public Class FixedAssetWindow

    ''' <summary>
    ''' Column list passed to both grid loaders in FGo. CE_COD must stay in it, because
    ''' LV_Selection_Click reads that column from the selected row.
    ''' </summary>
    Private SoloCampi() As String = {"CE_COD", "CE_DESCRI", "CE_ANNOINS", "CE_DATADOC_ACQ", "CE_CATEGORIA", "TA_CATEGCESP.TA_DESCRI", "CE_AMMORTIZZATO", "CE_DESCRI_VEN", "CE_VALOREDAAMMORTIZZARE", "CE_VALOREANCORADAAMMORTIZZARE"}
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        UC_MenuBar.Loading_HideControls()
        ' The selection panel stays hidden until the Loaded handler has filled its controls and
        ' tooltips, and is shown again at the end of that handler.
        Me.PanelSel.Visibility = Windows.Visibility.Hidden

    End Sub

    ''' <summary>
    ''' The order of steps matters here: the combo, the radio buttons and the SQL text are set up
    ''' before any grid load, because FGo reads them through ComponiSELEZ.
    ''' </summary>
    Private Sub CESP31_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ClsB_Base.GlobalF35.SetWindow(Me, "Gestione Cespiti", True, True)

        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")

        ' The lambda lets a parameterless event call FGo with its defaults, LoadCollectionManager
        ' = True and ReloadDataSetOnly = False.
        AddHandler UC_MenuBar.FGo, Sub() FGo()
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        Gea.SetComboBox_CategoriaCespite(Me.ComboCategoria)

        ' Starting on the "all" option means ComponiSELEZ adds no CE_AMMORTIZZATO condition until
        ' the user picks another one.
        Me.RBEvasiTutti.IsChecked = True

        ' In ComandoSQL mode, TextBase holds free SQL that ComponiSELEZ appends unchanged to the
        ' WHERE clause.
        Me.SuperTextComandoSQL.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.ComandoSQL, "", Nothing, New LormeTo.Cespite("", False, False, Nothing, Nothing, Nothing, Nothing))

        Call CreaBarraMenu()

        If GBL.GetGBL_MSG_TOOLTIP_SHOW() = True Then
            Me.PanelSel.ToolTip = GBL.Traduci("Inserire il valore di filtro sulla selezione")
            Me.SuperTextComandoSQL.ToolTip = GBL.Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") &
                 vbCrLf & GBL.Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If

        Me.PanelSel.Visibility = Windows.Visibility.Visible


        ' The automatic first load passes LoadCollectionManager = False. Otherwise the grid shows
        ' its waiting state until the user starts a load from the menu bar.
        If GBL.APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            Call FGo(False)
        Else
            Me.UC_ListWiew.SetGrigliaInAttesa()
        End If


    End Sub

    ''' <summary>
    ''' Builds the two extra top-level menus. Print items are under "Funzioni" and the depreciation
    ''' batches are under "Ammortamenti".
    ''' </summary>
    Public Sub CreaBarraMenu()

        Dim M1 As MenuItem

        M1 = Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        M1.Items.Add(Wpf_SetMenuItem("Stampa Registro Cespiti", AddressOf StampaRegCespiti, "registri.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        M1.Items.Add(Wpf_SetMenuItem("Stampa Infrannuale Simulata degli Ammortamenti", AddressOf StampaInfrannuale, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        UC_MenuBar.AddMenu(M1)

        M1 = Wpf_SetMenuItem("Ammortamenti", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        M1.Items.Add(Wpf_SetMenuItem("Esegui Ammortamento", AddressOf BtnAmmortizza_Click, "Save.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        M1.Items.Add(Wpf_SetMenuItem("Esegui Scritture di Ammortamento", AddressOf BtnScritture_Click, "auth.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        UC_MenuBar.AddMenu(M1)


    End Sub

    Public Sub FNewRecord()

        ' An empty code together with IsInsert = True opens the editor for a new record.
        Call GestioneRecord("", True)

    End Sub

    Public Sub FOpenRecord()

        ' SelectedIndex is -1 when no row is selected, so the user gets a message instead of an
        ' editor.
        Dim Index As Integer = UC_ListWiew.ListView1.SelectedIndex
        If Index >= 0 Then
            Dim DRV As System.Data.DataRowView = DirectCast(UC_ListWiew.ListView1.SelectedItem, System.Data.DataRowView)
            Call LV_Selection_Click(DRV)
        Else
            GBL.Messaggio("Selezionare la riga da gestire", "", True, False, False)

        End If

    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)

        ' Only the CE_COD value is passed on. The editor receives the code, not the row, and
        ' IsInsert is False.
        Dim Cod As String = GBL.Conv(DRV("CE_COD"), VariantType.String, "")

        Call GestioneRecord(Cod, False)

    End Sub

    Public Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)

        ' Opens a modal editor owned by this window. ShowDialog returns a nullable Boolean, and
        ' only True triggers a refresh. That refresh uses FGo's ReloadDataSetOnly branch.
        Dim Obj As New CespiteWindow(Cod, IsInsert)
        Obj.Owner = Me
        If Obj.ShowDialog Then
            Call FGo(False, True)
        End If


    End Sub

    ''' <summary>
    ''' Starting from "WHERE 0 = 0" lets every filter append " AND ..." the same way. For example,
    ''' category A with the first radio option checked gives "WHERE 0 = 0 AND CE_CATEGORIA = &lt;A
    ''' via CSQL&gt; AND CE_AMMORTIZZATO = &lt;True via CSQL&gt; ORDER BY ...".
    ''' </summary>
    Public Function ComponiSELEZ() As String

        Dim SELEZ As String

        SELEZ = "WHERE 0 = 0"


        Dim Categoria As String = Form.GetComboBox_Value(ComboCategoria, True)

        If Categoria <> "" Then SELEZ = SELEZ & " AND CE_CATEGORIA = " & CSQL(Categoria, ConvSQL.E_STRING, False)

        ' RBEvasiEvasi filters on True and RBEvasiNonEvasi on False. RBEvasiTutti adds nothing.
        If RBEvasiEvasi.IsChecked Then
            SELEZ = SELEZ & " AND CE_AMMORTIZZATO = " & CSQL(True, ConvSQL.E_BOOLEAN, False)
        End If
        If RBEvasiNonEvasi.IsChecked Then
            SELEZ = SELEZ & " AND CE_AMMORTIZZATO = " & CSQL(False, ConvSQL.E_BOOLEAN, False)
        End If
        ' Keeps only rows whose remaining value to depreciate is greater than zero.
        If Me.CheckBoxNoAmmortizzati.IsChecked Then
            SELEZ = SELEZ & " AND CE_VALOREANCORADAAMMORTIZZARE > " & CSQL(0, ConvSQL.E_NUMBER, False)

        End If

        If Me.CheckBoxNoVenduti.IsChecked Then
            ' Both conditions must hold, so a row is excluded if it has either a sale amount or a
            ' sale description.
            SELEZ = SELEZ & " AND (CE_IMPORTO_VEN = " & CSQL(0, ConvSQL.E_NUMBER, False) & " AND CE_DESCRI_VEN = " & CSQL("", ConvSQL.E_STRING, False) & " ) "

        End If


        Dim S As String

        S = GBL.Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        If S <> "" Then
            ' The parentheses keep an OR inside the user's SQL from escaping the AND conditions
            ' before it.
            SELEZ = SELEZ & " AND (" & S & ")"
        End If

        ' ORDER BY is appended last, so the same string can be passed whole to StampaRegistro with
        ' the grid's ordering.
        SELEZ = SELEZ & " ORDER BY CE_CATEGORIA, CE_ANNOINS DESC, CE_DESCRI"

        Return SELEZ

    End Function

    ''' <summary>
    ''' Carica grid con dati richiesti
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        Dim Tbl As New LormeTo.Cespite

        ' The clause is rebuilt from the current filter controls on every call.
        Dim SELEZ As String = ComponiSELEZ()

        ' The editor refresh takes this branch. All other callers do a full LoadGridWpf using
        ' their LoadCollectionManager value.
        If ReloadDataSetOnly Then
            Tbl.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi, , "")
        Else


            Tbl.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi,
                           LoadCollectionManager, , , "")
        End If


    End Sub

    Public Sub StampaInfrannuale(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Dt As Date = Now.Date

        '**************************
        '*** inizio inserimento data
RiprovaDa1:
        Dim Valore As String
        ' The prompt is pre-filled with today's date. An empty answer cancels.
        Valore = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire la Data di Simulazione", "", Conv(Now.Date, VariantType.String, ""), False)
        If Valore = "" Then Exit Sub
        ' The text is converted to a Date and .Date drops any time part.
        Dt = CDate(Conv(Valore, VariantType.Date, "")).Date

        ' Years before 2000 bring the prompt back through the label above.
        If Dt.Year < 2000 Then
            Messaggio("Inserire una data valida", "", True, False, False)
            GoTo RiprovaDa1

        End If
        Dim CC As New LormeTo.Cespite("", False, False, Nothing, Nothing, Nothing, Nothing)
        ' Only the chosen date is passed. Unlike the register print, the grid filter is not
        ' applied.
        CC.StampaSimulataInfrannuale(Dt, Nothing, False)


    End Sub

    Public Sub StampaRegCespiti(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The default is the year before the current one.
        Dim Anno As String = Conv(Year(Now) - 1, VariantType.String, "")

RiprovaDa1:
        Dim Valore As String
        Valore = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire l'anno di stampa", "", Anno, False)
        If Valore = "" Then Exit Sub
        ' Anno is kept so that a retry pre-fills the prompt with the last entry.
        Anno = Valore

        Dim I As Integer
        I = Conv(Valore, VariantType.Integer, "")

        ' Values below 1900 bring the prompt back.
        If Conv(Valore, VariantType.Integer, "") < 1900 Then
            Messaggio("inserire un anno valido", "", True, False, False)
            GoTo RiprovaDa1

        End If


        ' A wait cursor is shown during the print. Setting the cursor back to Nothing restores the
        ' default.
        Me.Cursor = Cursors.Wait

        ' The register uses the same filter and ordering as the grid, so it follows the current
        ' selection.
        Dim SELEZ As String = ComponiSELEZ()

        Dim CC As New LormeTo.Cespite("", False, False, Nothing, Nothing, Nothing, Nothing)
        Call CC.StampaRegistro(SELEZ, Conv(Valore, VariantType.Integer, ""), False)

        Me.Cursor = Nothing


    End Sub

    Private Sub BtnAmmortizza_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim Valore As String
        ' The default is 31/12 of the current year, written as day/month/year text.
        Valore = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire la Data di Ammortamento", "", "31/12/" & Year(Now), False)
        If Valore = "" Then Exit Sub
        Dim Dt As Date = Conv(Valore, VariantType.Date, "")

        ' Years from 2000 to 2100 inclusive are accepted. Anything else shows an error and ends
        ' without prompting again.
        If Dt.Year < 2000 Or Dt.Year > 2100 Then
            Messaggio("Data Ammortamento non valida", "", True, False, False)
        Else

            Dim MSG As String
            MSG = GBL.Traduci("Per tutti i cespiti non ancora completamente ammortizzati sarà creato l'ammortamento al") & " " &
                    Conv(Dt, VariantType.String, "") & " " &
                    vbCrLf
            Dim Anticipo As Boolean = False
            ' The question about anticipated depreciation is asked only for years before 2008.
            ' From 2008 on, Anticipo stays False and the message has no line about it.
            If Dt.Year < 2008 Then
                Dim MSGA As String

                MSGA = "Ammortamento Anticipato ?"

                Dim ResultA As System.Windows.Forms.DialogResult

                ResultA = ClsB_Base.GlobalF35.Wpf_MessageBox(MSGA, Me.Title,
                                                System.Windows.Forms.MessageBoxButtons.YesNo,
                                                System.Windows.MessageBoxImage.Question,
                                                System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False)

                If ResultA = System.Windows.Forms.DialogResult.Yes Then
                    Anticipo = True
                End If

                ' The confirmation text states whether anticipated depreciation will or will not
                ' be done.
                If Anticipo = False Then MSG = MSG & "NON "
                MSG = MSG & "Sarà eseguito l'ammortamento anticipato" & vbCrLf
            End If

            MSG = MSG & GBL.Traduci("Si vuole procedere ?")


            Dim Result As System.Windows.Forms.DialogResult

            ' The final confirmation defaults to Button2 (No), so pressing Enter cancels the
            ' batch.
            Result = ClsB_Base.GlobalF35.Wpf_MessageBox(MSG, Me.Title,
                                                        System.Windows.Forms.MessageBoxButtons.YesNo,
                                                        System.Windows.MessageBoxImage.Question,
                                                        System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False)

            If Result = System.Windows.Forms.DialogResult.Yes Then
                Me.Cursor = Cursors.Wait

                Dim CC As New LormeTo.Cespite("", False, False, Nothing, Nothing, Nothing, Nothing)
                ' Runs the annual depreciation with the chosen date and Anticipo flag, passing the
                ' menu bar's LabelEstr along.
                Call CC.EseguiAmmortamentoAnnuale(Dt, Anticipo, UC_MenuBar.LabelEstr)

                Me.Cursor = Nothing
                GBL.Messaggio("Operazione eseguita correttamente", "", True, False, False)

            End If

        End If

    End Sub

    Private Sub BtnScritture_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim Valore As String

        ' Uses the same date prompt and 2000–2100 range as BtnAmmortizza_Click, with no
        ' anticipated option.
        Valore = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire la Data di Ammortamento", "", "31/12/" & Year(Now), False)

        If Valore = "" Then Exit Sub
        Dim Dt As Date = Conv(Valore, VariantType.Date, "")

        If Dt.Year < 2000 Or Dt.Year > 2100 Then
            Messaggio("Data Ammortamento non valida", "", True, False, False)
        Else

            Dim MSG As String

            MSG = GBL.Traduci("Saranno create le scritture contabili di ammortamento per i tutti cespiti ammortizzati il") &
                    " " &
                    Conv(GBL.Conv(Dt, VariantType.Date, ""), VariantType.String, "") &
                    vbCrLf

            MSG = MSG & GBL.Traduci("Si vuole procedere ?")

            Dim Result As System.Windows.Forms.DialogResult

            Result = ClsB_Base.GlobalF35.Wpf_MessageBox(MSG, Me.Title,
                                                        System.Windows.Forms.MessageBoxButtons.YesNo,
                                                        System.Windows.MessageBoxImage.Question,
                                                        System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False)
            ' Entries are created only on Yes. The default button is No, as in the depreciation
            ' batch.
            If Result = System.Windows.Forms.DialogResult.Yes Then

                Me.Cursor = Cursors.Wait

                Dim CC As New LormeTo.Cespite("", False, False, Nothing, Nothing, Nothing, Nothing)
                ' Dt goes through Conv as a Date again before being passed. The second argument is
                ' Nothing.
                Call CC.CreaScrittureDiAmmortamento(Conv(Dt, VariantType.Date, ""), Nothing)

                Me.Cursor = Nothing
                GBL.Messaggio("Operazione eseguita correttamente", "", True, False, False)

            End If

        End If

    End Sub

End Class
