Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo
Imports LormeTo.Gea

''' <summary>
''' Interaction logic for cont42_wpf.xaml
''' </summary>
Public Class AccrualsDeferralsWindow
    Inherits Window

    ''' <summary>
    ''' Hides the menu bar controls and the selection panel while the window is built; the Loaded
    ''' handler finishes setup and shows the panel again.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()

        PanelSel.Visibility = Visibility.Hidden

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ' INIZIALIZZAZIONE FINESTRA
    Private Sub CONT42_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Sets up the window, wires the menu bar and grid events to this window's methods, sets
        ' the selection defaults and then loads the grid or leaves it waiting.
        GlobalF35.SetWindow(Me, "Gestione Ratei e Risconti", True, True)

        ' CONTROLLO IDENTIFICATIVO IVA E FISCALE
        GeaForm.VerificaCodiceIdentificazione(False)

        ' Menu bar Go, New and Open commands and a click on a grid row all lead back to FGo,
        ' FNewRecord, FOpenRecord and LV_Selection_Click.
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")
        AddHandler UC_MenuBar.FGo, AddressOf Me.FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf Me.LV_Selection_Click

        ' SELECTION
        ALRINO.SetLinkTables(LinkTableConto, GEA_SetLinkTable.Contropartita, "", "", True, True, False)

        RBCR_Tutti.IsChecked = True
        ' The default closing date is 31/12 of last year; from September on (month above 8) it
        ' becomes 31/12 of this year. In March of year Y the date is 31/12 of Y-1, and in October
        ' it is 31/12 of Y.
        DateTimeDataChiusura.DateValue = Conv("31/12/" & (Year(Now) - 1), VariantType.Date, "")
        If Month(Now) > 8 Then
            DateTimeDataChiusura.DateValue = Conv("31/12/" & Year(Now), VariantType.Date, "")
        End If

        ' The SQL text box is tied to a RateiRisconti object with an empty code; whatever the user
        ' types into it is added as-is to the WHERE clause in ComponiSELEZ.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.None, New RateiRisconti(""))

        CreaBarraMenu()

        ' Tooltips are only set when the global tooltip option is on.
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.Corrente, True, True, False)
            DirectCast(SuperTextComandoSQL, FrameworkElement).ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", GlobalLanguage.Corrente, True, True, False) & Chr(13) & Chr(10) &
                Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", GlobalLanguage.Corrente, True, True, False)
        End If

        ' The panel is shown only now, after the defaults and the menu have been set.
        PanelSel.Visibility = Visibility.Visible

        ' The grid loads at once only if the global auto-load option is set; otherwise it is put
        ' in its waiting state until Go is pressed.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub



#Region "MenuCommand"

    ''' <summary>
    ''' Builds a "Funzioni" menu whose single item runs EseguiChiusura, and adds it to the menu bar.
    ''' </summary>
    Sub CreaBarraMenu()

        Dim CanExecute As Boolean = True

        ' --------------------------------------------
        ' MENU' FUNZIONI NELLA BARRA DEI COMANDI
        ' --------------------------------------------
        Dim ICommandItemFunz As MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing,
                                                                   "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        ICommandItemFunz.Items.Add(GlobalF35.Wpf_SetMenuItem("Esegui Scritture di Chiusura", New RoutedEventHandler(AddressOf EseguiChiusura), "auth.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        ' AGGIUNTA ALLA BARRA DEI MENU
        UC_MenuBar.AddMenu(ICommandItemFunz)


    End Sub

#End Region

#Region "GESTIONE DEL RECORD"

    ''' <summary>
    ''' Opens the edit dialog in insert mode, with no code.
    ''' </summary>
    Sub FNewRecord()

        GestioneRecord("", True)

    End Sub

    Sub FOpenRecord()

        ' Does the same as a click on the row, using the grid's current selection; with no row
        ' selected the user is asked to pick one.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As System.Data.DataRowView

            DRV = UC_ListWiew.ListView1.SelectedItem


            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If


    End Sub

    Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
        ' NEL DRV CI SARANNO SOLO I CAMPI DI SoloCampi (OLTRE A RowState E a Row)
        Dim Cod As String

        ' The code comes from MC_COD, so that column must stay in SoloCampi or it will be missing
        ' from the row.
        Cod = Conv(DRV("MC_COD"), VariantType.String, "")

        ' GESTIONE DEL RECORD
        GestioneRecord(Cod, False)

    End Sub

    Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)

        'FINESTRA DI SELEZIONE DEL RECORD DA AGGIORNARE
        Dim FRW As New RateiRiscontiWindow(Cod, IsInsert)

        ' ShowDialog returns a nullable Boolean; only True (saved) reloads the grid, while False
        ' or Nothing leaves it as it is.
        Dim ret As Nullable(Of Boolean)
        ret = FRW.ShowDialog()
        If ret = True Then
            ' AGGIORNO LA GRIGLIA (PER RIDISEGNARLA BISOGNA SCRIVERE LO STESSO COMANDO);
            ' ALTRIMENTI SE SALVO CON LO STESSO Cod DI PRIMA, SI RISELEZIONA SOLO IL Cod CHE ESISTEVA GIA'
            FGo(False, True)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Returns only a WHERE and ORDER BY clause with no SELECT; LoadGridWpf supplies the table and
    ''' the columns. The two date conditions keep every record whose period overlaps the year ending
    ''' on the closing date.
    ''' </summary>
    Function ComponiSELEZ() As String
        Dim SELEZ As String
        Dim WHERESelez As String

        SELEZ = ""

        WHERESelez = ""
        WHERESelez = WHERESelez & " WHERE MC_DATACOMP_INIZ <= " & CSQL(Conv(DateTimeDataChiusura.DateValue, VariantType.Date, ""), ConvSQL.DataOra, False)
        ' With a closing date of 31/12 of Y, a record is kept if it starts on or before that day
        ' and ends after 31/12 of Y-1.
        WHERESelez = WHERESelez & " AND MC_DATACOMP_FIN > " & CSQL(Conv(DateTimeDataChiusura.DateValue.AddYears(-1), VariantType.Date, ""), ConvSQL.DataOra, False)

        Dim xConto As String
        xConto = Conv(LinkTableConto.TxtCod.Text, VariantType.String, "")
        If xConto <> "" Then
            WHERESelez = WHERESelez & " AND MC_CONTO = " & CSQL(xConto, ConvSQL.Stringa, False)
        End If

        ' MC_COSTO_RICAVO is 0 for costs and 1 for revenues; "Tutti" adds no condition.
        If RBCR_Costo.IsChecked Then
            WHERESelez = WHERESelez & " AND MC_COSTO_RICAVO = " & CSQL(0, ConvSQL.Intero, False)
        End If
        If RBCR_Ricavo.IsChecked Then
            WHERESelez = WHERESelez & " AND MC_COSTO_RICAVO = " & CSQL(1, ConvSQL.Intero, False)
        End If

        Dim xTextBase As String
        xTextBase = Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        ' The free SQL text is joined with AND, so it must be a valid condition on its own.
        If xTextBase <> "" Then
            WHERESelez = WHERESelez & " AND " & xTextBase
        End If

        SELEZ = SELEZ & WHERESelez

        SELEZ &= " ORDER BY MC_DATACOMP_INIZ, MC_CONTO"

        ComponiSELEZ = SELEZ
    End Function

    ''' <summary>
    ''' Columns loaded into the grid, including the account description from PC_PIANOCONTI; the row
    ''' views passed to LV_Selection_Click hold only these.
    ''' </summary>
    Private SoloCampi() As String = {"MC_COD", "MC_DESCRI", "MC_CONTO", "PC_PIANOCONTI.PC_DESCR", "MC_IMPORTO", "MC_DATACOMP_INIZ", "MC_DATACOMP_FIN"}

    ''' <summary>
    ''' ReloadDataSetOnly reloads the data into the existing grid, as GestioneRecord does after a
    ''' save; otherwise the grid is fully reloaded, and LoadCollectionManager is passed on to
    ''' LoadGridWpf.
    ''' </summary>
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim ComRateiRisconti As RateiRisconti

        Dim SELEZ As String

        ComRateiRisconti = New RateiRisconti("")

        SELEZ = ComponiSELEZ()

        If ReloadDataSetOnly Then
            ComRateiRisconti.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi, Nothing, "")
        Else
            ComRateiRisconti.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager, False, Nothing, "")
        End If

    End Sub

    Private Sub EseguiChiusura(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The closing is refused while any filter (account, cost/revenue, custom SQL) is set,
        ' because it must run over all records at once.
        If Conv(LinkTableConto.TxtCod.Text, VariantType.String, "") <> "" Or Not RBCR_Tutti.IsChecked Or Conv(SuperTextComandoSQL.TextBase, VariantType.String, "") <> "" Then
            Messaggio("Le scritture di chiusura possono essere eseguite solo per tutti i movimenti contemporaneamente", "", True, False, False)
            Exit Sub
        End If

        Dim SELEZ As String
        ' Any movement already dated on the closing day with one of the two accrual causals means
        ' the closing was done, and the process stops.
        SELEZ = "SELECT * FROM MC_TMOV "
        SELEZ = SELEZ & " WHERE TM_DATACOMP = " & CSQL(Conv(DateTimeDataChiusura.DateValue, VariantType.Date, ""), ConvSQL.DataOra, False)
        SELEZ = SELEZ & " AND (TM_CAUSALE = " & CSQL(GBL_CAUSCONT_RATEI_ATTIVI, ConvSQL.Stringa, False)
        SELEZ = SELEZ & " OR TM_CAUSALE = " & CSQL(GBL_CAUSCONT_RATEI_PASSIVI, ConvSQL.Stringa, False) & ")"
        Dim DBC As DBReader = New DBReader(Nothing, Nothing, "", False, Nothing, True)
        DBC.Open("", Nothing, SELEZ, False, Nothing)
        If DBC.Read() Then
            DBC.Close()
            Messaggio("Le scritture di chiusura sono già state eseguite", "", True, False, False)
            Exit Sub
        End If
        DBC.Close()
        DBC = Nothing

        Dim Mess As String
        Mess = Traduci("Saranno generati i movimenti contabili di chiusura e riapertura per ratei e risconti al", GlobalLanguage.Corrente, True, True, False) + " " + Conv(DateTimeDataChiusura.DateValue, VariantType.String, "") + vbCrLf
        Mess &= Traduci("Si vuole procedere ?", GlobalLanguage.Corrente, True, True, False)
        ' Asks for confirmation, with No as the default button; any answer other than Yes cancels.
        If GlobalF35.Wpf_MessageBox(Mess, "Chiusura Ratei/Risconti", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait
        ' Uses the same date window as ComponiSELEZ but with no filters, ordered by account.
        SELEZ = "SELECT * FROM MC_RATEI_RISCONTI "
        SELEZ = SELEZ & " WHERE MC_DATACOMP_INIZ <= " & CSQL(Conv(DateTimeDataChiusura.DateValue, VariantType.Date, ""), ConvSQL.DataOra, False)
        SELEZ = SELEZ & " AND MC_DATACOMP_FIN > " & CSQL(Conv(DateTimeDataChiusura.DateValue.AddYears(-1), VariantType.Date, ""), ConvSQL.DataOra, False)
        SELEZ &= " ORDER BY MC_CONTO "
        DBC = New DBReader(Nothing, Nothing, "", False, Nothing, True)
        DBC.Open("", Nothing, SELEZ, False, Nothing)
        Dim ComRateiRisconti As RateiRisconti
        Dim xCod As String
        ' For each record, the full RateiRisconti is loaded by code, progress is shown on the menu
        ' bar label, DoEvents lets the label repaint, and then the closing movements are inserted
        ' for the closing date.
        While DBC.Read()
            xCod = Conv(DBC.FieldValue("MC_COD"), VariantType.String, "")
            ComRateiRisconti = New RateiRisconti(xCod)
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "Chiusura in corso di " & ComRateiRisconti.Conto & " (" & xCod & ")", True)
            ClsB_Base.Form.DoEvents()
            ComRateiRisconti.InsertMovContChiusuraAnno(Conv(DateTimeDataChiusura.DateValue, VariantType.Date, ""))
        End While
        DBC.Close()
        DBC = Nothing
        ' Clears the progress label and restores the default cursor.
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
        Me.Cursor = Nothing
    End Sub


End Class
