Imports ClsB_BaseUC
Imports LormeTo
Imports System.Data
Imports GarroNor
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base

''' <summary>
''' Interaction logic for CONT11_WPF.xaml
''' </summary>
Partial Public Class ChartOfAccountsWindow

    ''' <summary>
    ''' Column list handed to both grid loaders in FGo, so the grid is filled with only the account
    ''' code and description.
    ''' </summary>
    Dim SoloCampi() As String = {"PC_COD", "PC_DESCR"}

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()   'Nasconde tutti i controlli all'Apertura della finestra

        ' The filter panel stays hidden while the window is built; the Loaded handler makes it
        ' visible only after the combo, menu and SQL box are set up.
        PanelSel.Visibility = Visibility.Hidden

    End Sub


    ''' <summary>
    ''' Loaded handler that configures the window, puts the menu bar in search mode and wires its
    ''' events, then fills the type combo and the SQL box before any query runs, because
    ''' ComponiSELEZ reads both of them.
    ''' </summary>
    Private Sub CONT11_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Call SetWindow(Me, "Elenco Piano dei Conti", True, True)
        Call VerificaCodiceIdentificazione(False)
        '------------------------------------------------
        '------------------------------------------------
        '--------MENUBAR---------------------------------
        '------------------------------------------------
        '------------------------------------------------
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Search, Nothing, "")
        ' The menu bar's Go, New and Open events are routed to FGo, FNewRecord and FOpenRecord, so
        ' the toolbar and the list share the same editing path through GestioneRecord.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        '------------------------------------------------
        '------------------------------------------------
        '--------LISTVIEW---------------------------------
        '------------------------------------------------
        '------------------------------------------------
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ' Must run before the first FGo, since ComponiSELEZ takes the combo's value to filter on
        ' PC_TIPOLOGIA.
        Call SetComboBox_TipologiaConto(ComboTipologia)

        Call CreaBarraMenu()

        ' The SQL box is bound to the accounts file type with a fresh Conti instance; whatever
        ' text it holds is later appended as an extra condition by ComponiSELEZ.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", [Global].GlobalFileType.GBL_FOR_CONTI, New Conti("", Nothing, False, Nothing, Nothing))


        ' Tooltips are assigned only when the global tooltip setting is on; otherwise the controls
        ' keep none.
        If GetGBL_MSG_TOOLTIP_SHOW() = True Then


            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False)
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False) & vbCrLf _
                                        & Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False)


        End If

        PanelSel.Visibility = Visibility.Visible
        ' With automatic loading the grid is filled at once with LoadCollectionManager False;
        ' otherwise it is shown in its waiting state until the user presses Go.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            Call FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    ''' <summary>
    ''' Builds one Import/Export parent item holding two import entries, a separator and two export
    ''' entries, each bound to a handler of this window, then hands it to the menu bar.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim ItemImpExp As MenuItem
        '--------------------------------------------------------------
        '-----IMPORTA---------------------------------------------------
        '--------------------------------------------------------------
        ItemImpExp = Wpf_SetMenuItem("Importa/Esporta", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        ItemImpExp.Items.Add(Wpf_SetMenuItem("Importa Piano Conti", AddressOf Importa, "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        ItemImpExp.Items.Add(Wpf_SetMenuItem("Importa XML Piano Conti CEE", AddressOf ImportaXML_PCCEE, "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        ItemImpExp.Items.Add(New Separator)
        ItemImpExp.Items.Add(Wpf_SetMenuItem("Esporta XML", AddressOf EsportaXML, "ExpXML.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        ItemImpExp.Items.Add(Wpf_SetMenuItem("Esporta XML Piano Conti CEE", AddressOf EsportaXML_PCCEE, "ExpXML.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        UC_MenuBar.AddMenu(ItemImpExp)

    End Sub


    ''' <summary>
    ''' Exports to XML the rows matching the filters now on screen, after refusing cloud connections
    ''' and installs that fail the premium check.
    ''' </summary>
    Sub EsportaXML(ByVal sender As Object, ByVal e As EventArgs)

        Dim FileName As String
        Dim ClsCnt As Conti

        If IsCloudConnection() = True Then
            Call Messaggio(Traduci("Questa funzione serve per inviare dati dalle sedi distaccate (periferia) verso il database centrale.", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False) & vbCrLf _
                           & Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False), "", True, False, False)
            Exit Sub
        End If

        If IsPremiumVersion(False, True, "CONT11.EsportaXML") = False Then Exit Sub

        ' True when any of the three exclusion boxes is unchecked; the warning is shown but does
        ' not stop the export.
        If (Not CheckNoClienti.IsChecked Or Not CheckNoFornitori.IsChecked) Or Not CheckNoBanche.IsChecked Then
            Call Messaggio("L'esportazione del piano dei conti verso un'altra società azienda non deve contenere clienti, fornitori e banche" & vbCrLf _
                           & Traduci("Si consiglia di non procedere", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False) & " se l'esportazione ha queste finalità", "", True, False, False)
        End If
        Call Messaggio(Traduci("Stanno per essere esportate tutte le righe visualizzate.", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False) & vbCrLf _
                       & vbCrLf _
                       & Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False) & vbCrLf _
                       & Traduci("Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False), "", True, False, False)


        ' The save dialog proposes CONTI.XML in the export folder; an empty result means it was
        ' cancelled and nothing is written.
        FileName = SaveDialog([Global].GetPath_Export("") & "\" & "CONTI.XML", "Esporta XML", [Global].GlobalFileType.GBL_XML)
        If FileName <> "" Then
            ClsCnt = New Conti("", Nothing, False, Nothing, Nothing)
            ' The selection is rebuilt here, so the export follows the current filter fields, even
            ' if they were changed after the grid was last loaded.
            ClsCnt.EsportaXML(FileName, ComponiSELEZ, True)
            ClsCnt.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Exports the whole CEE table: the empty selection string passed to EsportaXML applies none of
    ''' this window's filters, and only the premium check gates it.
    ''' </summary>
    Sub EsportaXML_PCCEE(ByVal sender As Object, ByVal e As EventArgs)

        Dim FileName As String
        Dim ClsCnt As PianoCEE

        If IsPremiumVersion(False, True, "CONT11.EsportaXML_PCCEE") = False Then Exit Sub

        Dim Msg As String = "Si sta per esportare il piano dei conti secondo la IV Direttiva CEE." & vbCrLf
        Msg = Msg & Traduci("Sarà esportata tutta la tabella.", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False) & vbCrLf
        Call Messaggio(Msg, "", True, False, False)
        FileName = SaveDialog([Global].GetPath_Export("") & "\" & "CONTICEE.XML", "Esporta XML", [Global].GlobalFileType.GBL_XML)
        If FileName <> "" Then
            ClsCnt = New PianoCEE("")
            ClsCnt.EsportaXML(FileName, "", True)
            ClsCnt.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the shared data import tool; nothing in this window is reloaded afterwards.
    ''' </summary>
    Public Sub Importa(ByVal sender As Object, ByVal e As EventArgs)

        Call FormGestioneToolsImportaDati()

    End Sub

    ''' <summary>
    ''' Imports a CEE chart from XML; the message warns that existing accounts will be overwritten,
    ''' but the import goes ahead whenever a file is chosen.
    ''' </summary>
    Public Sub ImportaXML_PCCEE(ByVal sender As Object, ByVal e As EventArgs)

        Dim FileName As String
        Dim ClsCee As PianoCEE

        Dim Msg As String = "Sta per essere importato il piano dei conti secondo la IV Direttiva CEE." & vbCrLf
        Msg = Msg & Traduci("Attenzione !!", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False) & " " & Traduci("I conti presenti sulla tabella attuale saranno ricoperti", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False) & vbCrLf
        Msg = Msg & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", [Global].GlobalLanguage.GBL_LNG_ITALIAN, True, True, False) & vbCrLf
        Call Messaggio(Msg, "", True, False, False)

        FileName = OpenDialog([Global].GetPath_Export("") & "\" & "CONTICEE.XML", "Importa XML", [Global].GlobalFileType.GBL_XML)
        If FileName <> "" Then
            ' Wait cursor for the duration of the import; setting Nothing afterwards returns the
            ' window to its inherited cursor.
            Me.Cursor = Input.Cursors.Wait
            ClsCee = New PianoCEE("")
            ClsCee.ImportaXML(FileName, Nothing, True, False)
            Me.Cursor = Nothing
            Call Messaggio("Operazione eseguita correttamente", "", True, False, False)
        End If
    End Sub


    ''' <summary>
    ''' An empty code with IsInsert True opens the editor for a new account.
    ''' </summary>
    Sub FNewRecord()
        Call GestioneRecord("", True)
    End Sub

    ''' <summary>
    ''' Opens the selected list row through the same path as a click on it; with no selection,
    ''' SelectedIndex is -1 and a message is shown instead.
    ''' </summary>
    Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim D As DataRowView = UC_ListWiew.ListView1.SelectedItem
            Call LV_Selection_Click(D)
        Else
            Call Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub

    Sub LV_Selection_Click(ByVal DRV As DataRowView)

        ' The code is read as a string with an empty default and passed to the editor in edit
        ' mode.
        Dim PC_COD As String = Conv(DRV.Item("PC_COD"), VariantType.String, "")

        Call GestioneRecord(PC_COD, False)

    End Sub

    ''' <summary>
    ''' Opens the editor modally, owned by this window; only when ShowDialog returns True is the
    ''' grid refreshed, with ReloadDataSetOnly True so just its data is reloaded.
    ''' </summary>
    Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)
        Dim F As New AccountEditWindow(Cod, IsInsert)
        F.Owner = Me
        If F.ShowDialog() Then
            FGo(False, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the WHERE and ORDER BY text used by FGo and EsportaXML, starting from "WHERE 0 = 0"
    ''' so every filter can be appended with AND, for example "WHERE 0 = 0 AND
    ''' PC_PIANOCONTI.PC_TIPOLOGIA = ... ORDER BY PC_PIANOCONTI.PC_COD".
    ''' </summary>
    Public Function ComponiSELEZ() As String
        Dim SELEZ As String

        SELEZ = "WHERE 0 = 0"
        '--------------------------------------------------------
        '-----Codice-----------------------------------
        '--------------------------------------------------------
        If Conv(txtDaCod.Text, VariantType.String, "") <> "" And Conv(txtACod.Text, VariantType.String, "") <> "" Then
            SELEZ = SELEZ & " AND PC_PIANOCONTI.PC_COD BETWEEN " & CSQL(Conv(txtDaCod.Text, VariantType.String, ""), ConvSQL.IsString, False)
            SELEZ = SELEZ & " AND " & CSQL(Conv(txtACod.Text, VariantType.String, ""), ConvSQL.IsString, False)
        End If
        '--------------------------------------------------------
        '-----RAGGRUPPAMENTO--------------------------------
        '--------------------------------------------------------
        If Conv(TxtDaRagSoc.Text, VariantType.String, "") <> "" Then
            If Conv(TxtARagSoc.Text, VariantType.String, "") <> "" Then
                SELEZ = SELEZ & " AND PC_PIANOCONTI.PC_DESCR BETWEEN " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String, ""), ConvSQL.IsString, False)
                SELEZ = SELEZ & " AND " & CSQL(Conv(TxtARagSoc.Text, VariantType.String, ""), ConvSQL.IsString, False)
            Else
                ' Only this branch passes True as the third CSQL argument, which is the LIKE case.
                SELEZ = SELEZ & " AND (PC_PIANOCONTI.PC_DESCR LIKE " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String, ""), ConvSQL.IsString, True)
                SELEZ = SELEZ & " OR PC_PIANOCONTI.PC_DESCRAGG LIKE " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String, ""), ConvSQL.IsString, True) & ") "
            End If
        End If
        '--------------------------------------------------------
        '-----TIPOLOGIA-------------------------------
        '--------------------------------------------------------
        Dim Tipologia As String = GetComboBox_Value(ComboTipologia, True)
        If Tipologia <> "" Then
            SELEZ = SELEZ & " AND PC_PIANOCONTI.PC_TIPOLOGIA = " & CSQL(Tipologia, ConvSQL.IsString, False)
        End If
        '--------------------------------------------------------
        '-----FASCIA Clienti-------------------------------
        '--------------------------------------------------------
        If CheckNoClienti.IsChecked = True Then
            ' Excludes codes starting with the first two characters of the customer master: with a
            ' hypothetical prefix "10", codes are kept when below '10' or above '10zzzzzzz', so
            ' '1001' is dropped and '0999' or '11' are kept.
            SELEZ = SELEZ & " AND (PC_PIANOCONTI.PC_COD < " & CSQL(Mid(GBL_MASTROCLIENTE, 1, 2), ConvSQL.IsString, False)
            SELEZ = SELEZ & " OR PC_PIANOCONTI.PC_COD > " & CSQL(Mid(GBL_MASTROCLIENTE, 1, 2) & "zzzzzzz", ConvSQL.IsString, False) & ") "
        End If
        '--------------------------------------------------------
        '-----FASCIA Fornitori-------------------------------
        '--------------------------------------------------------
        If CheckNoFornitori.IsChecked = True Then
            ' Same two-character range exclusion, applied to the supplier master.
            SELEZ = SELEZ & " AND (PC_PIANOCONTI.PC_COD < " & CSQL(Mid(GBL_MASTROFORNITORE, 1, 2), ConvSQL.IsString, False)
            SELEZ = SELEZ & " OR PC_PIANOCONTI.PC_COD > " & CSQL(Mid(GBL_MASTROFORNITORE, 1, 2) & "zzzzzzz", ConvSQL.IsString, False) & ") "
        End If
        '--------------------------------------------------------
        '-----FASCIA Banche-------------------------------
        '--------------------------------------------------------
        If CheckNoBanche.IsChecked = True Then
            ' Bank exclusion uses the full master codes rather than a two-character prefix, and
            ' drops two ranges, the bank master and the bills portfolio master, each up to its
            ' code plus "zzzzz".
            SELEZ = SELEZ & " AND (PC_PIANOCONTI.PC_COD < " & CSQL(GBL_MASTROBANCHE, ConvSQL.IsString, False)
            SELEZ = SELEZ & " OR PC_PIANOCONTI.PC_COD > " & CSQL(GBL_MASTROBANCHE & "zzzzz", ConvSQL.IsString, False) & ") "
            SELEZ = SELEZ & " AND (PC_PIANOCONTI.PC_COD < " & CSQL(GBL_MASTROPORTAFOGLIOEFFETTI, ConvSQL.IsString, False)
            SELEZ = SELEZ & " OR PC_PIANOCONTI.PC_COD > " & CSQL(GBL_MASTROPORTAFOGLIOEFFETTI & "zzzzz", ConvSQL.IsString, False) & ") "
        End If
        '--------------------------------------------------------
        '-----SuperTextComandoSQL-------------------------------
        '--------------------------------------------------------
        Tipologia = Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        If Tipologia <> "" Then
            SELEZ = SELEZ & " AND (" & Tipologia & ")"
        End If
        '--------------------------------------------------------
        '-----ORDINAMENTO----------------------------------
        '--------------------------------------------------------
        SELEZ = SELEZ & " ORDER BY PC_PIANOCONTI.PC_COD"
        '--------------------------------------------------------
        Return SELEZ
    End Function


    ''' <summary>
    ''' Runs the current selection into the list: ReloadDataSetOnly True reloads only the data
    ''' through LoadGridWpf_ReloadDataSet, otherwise LoadGridWpf does a full load honouring
    ''' LoadCollectionManager; the Conti instance is disposed after each run.
    ''' </summary>
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim ClsCNT As New Conti("", Nothing, False, Nothing, Nothing)
        Dim Selez As String = ComponiSELEZ()
        If ReloadDataSetOnly = True Then
            Call ClsCNT.LoadGridWpf_ReloadDataSet(UC_ListWiew, Selez, SoloCampi, Nothing, "")
        Else
            Call ClsCNT.LoadGridWpf(UC_ListWiew, Selez, SoloCampi, LoadCollectionManager, False, Nothing, "")
        End If
        ClsCNT.Dispose()
    End Sub


End Class
