Option Explicit On
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ClsB_BaseUC
''' <summary>
''' Window that lists production defect records in a grid filtered by the search fields, and opens a
''' modal detail window to insert or edit one record, refreshing the grid when that window returns
''' True.
''' </summary>
Public Class ProductionDefectsWindow

    ''' <summary>
    ''' Column list handed to both grid loaders in FGo; CA_CODICE is the column LV_SelectionChanged
    ''' reads from the chosen row to open the record.
    ''' </summary>
    Private SoloCampi() As String = {"CA_CODICE", "CA_DATA_SEGN", "CA_OPER", "CA_ANAG.AN_COGNOME", "TA_CRM_TIPODIFETTO.TA_DESCRI", "CA_RIFCLIENTE", "CA_ART", "MA_ANAG.MA_DESCRI", "CA_CHIUSO", "CA_CHIUSURA_VERIFICATA"}

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
    End Sub

    ''' <summary>
    ''' Sets up the window, wires the menu bar and list events, prepares the lookup fields and a
    ''' default date range up to the last day of the current month, and then either loads the grid
    ''' at once or leaves it waiting, depending on the global auto-load setting.
    ''' </summary>
    Private Sub CRM41_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Call GlobalF35.SetWindow(Me, "Difetti di Produzione", True, True)
        Call GeaForm.VerificaCodiceIdentificazione(False)

        'MENU E TOOLBAR
        'GESTIONE GLOBALI (prima di inizializzare il menubar)
        Call UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")

        ' The lambda drops the event arguments and calls FGo with its defaults, meaning a full
        ' load with the collection manager.
        AddHandler UC_MenuBar.FGo, Sub() FGo()
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        ' Clicking a row opens that record, the same path FOpenRecord takes for the selected row.
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_SelectionChanged

        ''GESTIONE DEL PARAMETRO FORM
        Call AlriNo.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        LinkTableCliFor.TxtDesc.Background = Brushes.White

        Call AlriNo.SetLinkTables(LinkTableMitt, GEA_SetLinkTable.Pres_Dipe, "Mittente", "", True, True, False)
        Call AlriNo.SetLinkTables(LinkTableDest, GEA_SetLinkTable.Pres_Dipe, "Collaboratore Destinatario", "", True, True, False)

        Call Gea.SetComboBox_CRM_TIPODIFETTO(ComboTipoNC)

        '-TABELLA ARTICOLI
        Call AlriNo.SetLinkTables(LinkTableArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)

        '-DATA
        DateTimeDaData.DateValue = #1/1/2000#
        ' Upper bound of the search range; ComponiSELEZ later adds 23 hours to it, so records of
        ' that last day are included.
        DateTimeAData.DateValue = CDate(Conv(UltimoDelMese(Month(Now), Year(Now)), VariantType.Date))

        'CARICAMENTO DELLA GRIGLIA
        Call SuperTextComandoSQL.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.None, New NonConformita("", Nothing))
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            ' The first load is a full grid load but without loading the collection manager.
            Call FGo(False, False)
        Else
            'Fa il clear della griglia
            Call UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    Public Sub FNewRecord()
        ' An empty code together with IsInsert True makes the detail window start a new record.
        Call GestioneRecord("", True)
    End Sub

    Public Sub FOpenRecord()
        ' SelectedIndex is -1 when no row is selected, so the user is told to choose one instead.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As System.Data.DataRowView
            DRV = UC_ListWiew.ListView1.SelectedItem
            Call LV_SelectionChanged(DRV)
        Else
            Call Messaggio(Traduci("Selezionare la riga da gestire"), "")
        End If
    End Sub

    Public Sub LV_SelectionChanged(ByVal DRV As System.Data.DataRowView)
        Dim Cod As String

        Cod = Conv(DRV.Item("CA_CODICE"), VariantType.String)

        Call GestioneRecord(Cod, False)
    End Sub

    Public Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)
        ' The detail window is shown modally and owned by this window; the grid is reloaded only
        ' when ShowDialog returns True, and then only its data set, keeping the current grid
        ' setup.
        Dim f As New DefectManagementWindow(Cod, IsInsert)
        f.Owner = Me

        If f.ShowDialog Then
            Call FGo(False, True)
        End If
    End Sub

    Public Function ComponiSELEZ() As String
        Dim ff As String, Item As String
        Dim Mittente As String, Destinatario As String

        ' Starting with an always-true condition lets every filter below be appended with " AND "
        ' without checking whether it is the first.
        ff = "WHERE 0 = 0"

        'ALRINO OGGETTO NC
        Item = TxtOggettoRic.Text
        If Item <> "" Then
            'Faccio nulla verrà poi assemmbato dopo
        End If

        'ALRINO MITTENTE
        Mittente = LinkTableMitt.TxtCod.Text
        Destinatario = LinkTableDest.TxtCod.Text

        ' When sender and recipient hold the same code, a record matches if that person is either
        ' sender or recipient; different codes give two separate AND conditions, and empty fields
        ' add nothing.
        If Mittente = Destinatario Then
            If Mittente <> "" Then
                ff &= " AND (CA_MITTENTE = " & DBFunct.CSQL(Mittente, 1)
                ff &= " OR CA_DESTINATARIO = " & DBFunct.CSQL(Destinatario, 1) & ") "
            End If
        Else
            If Mittente <> "" Then
                ff &= " AND CA_MITTENTE = " & DBFunct.CSQL(Mittente, 1)
            End If
            If Destinatario <> "" Then
                ff &= " AND CA_DESTINATARIO = " & DBFunct.CSQL(Destinatario, 1)
            End If
        End If

        'ALRINO TIPOLOGIA OPERAZIONI
        Item = Form.GetComboBox_Value(ComboTipoNC, True)
        If Item <> "" Then
            ff &= " AND CA_TIPO = " & DBFunct.CSQL(Item, ConvSQL.CHAR_CV)
        End If

        '--------CLIENTE
        Item = LinkTableCliFor.TxtCod.Text
        ' A customer code takes precedence; the description is matched with LIKE only when no code
        ' is entered.
        If Item <> "" Then
            ff &= " AND CA_CODCLI = " & DBFunct.CSQL(Item, ConvSQL.CHAR_CV)
        Else
            Item = LinkTableCliFor.TxtDesc.Text
            If Item <> "" Then
                ff &= " AND CA_DESCCLI LIKE " & DBFunct.CSQL(Item, ConvSQL.CHAR_CV, True)
            End If
        End If

        '--------PRODOTTO
        Item = LinkTableArt.TxtCod.Text
        If Item <> "" Then
            ff &= " AND CA_ART = " & DBFunct.CSQL(Item, ConvSQL.CHAR_CV)
        End If

        '--------MATRICOLA
        Item = TxtMatricola.Text
        If Item <> "" Then
            ff &= " AND CA_MATRICOLA LIKE " & DBFunct.CSQL(Item, ConvSQL.CHAR_CV, True)
        End If

        '--------NUMERO
        Item = TxtNumero.Text
        If Item <> "" Then
            ff &= " AND CA_CODICE = " & DBFunct.CSQL(Item, ConvSQL.CHAR_CV)
        End If

        'ALRINO OGGETTO NC
        Item = TxtOggettoRic.Text
        ' Splits the search text on single spaces and, for each word, matches it against
        ' CA_RIFCLIENTE, CA_NOTE_SOLUZ or CA_NOTE_RIAP; for example "pump leak" gives two
        ' bracketed groups joined by OR inside one outer pair of brackets.
        If Trim(Item) <> "" Then
            ff &= " AND ("
            Dim Descri As String
            Dim Lng, K1 As Integer
            Descri = Item
            Lng = 1

            ' Lng stays 1, so the loop ends only through the Exit While once the last word, the
            ' one with no space after it, has been handled.
            While (Lng > 0)

                K1 = InStr(Descri, " ")
                If K1 = 0 Then
                    Item = Descri
                Else
                    Item = Mid(Descri, 1, K1 - 1)
                    Descri = Mid(Descri, K1 + 1)
                End If

                ' Empty pieces produced by repeated or leading spaces are skipped, so they add no
                ' empty LIKE groups.
                If Conv(Item, VariantType.String) <> "" Then
                    ' The first word follows the opening bracket directly; each later word is
                    ' joined with OR.
                    If Not ff.EndsWith("(") Then ff &= " OR "
                    ff &= " (CA_RIFCLIENTE LIKE " & DBFunct.CSQL(Item, ConvSQL.CHAR_CV, True)
                    ff &= " OR CA_NOTE_SOLUZ LIKE " & DBFunct.CSQL(Item, ConvSQL.CHAR_CV, True)
                    ff &= " OR CA_NOTE_RIAP LIKE " & DBFunct.CSQL(Item, ConvSQL.CHAR_CV, True) & ") "
                End If

                If K1 = 0 Then
                    Exit While
                End If
            End While
            ff = ff & ")"
        End If

        'DATE
        ff = ff & " AND CA_DATA_SEGN BETWEEN " & DBFunct.CSQL(Conv(DateTimeDaData.DateValue, VariantType.Date), 3)
        ' Adding 23 hours moves the upper bound from the start of the chosen day to 23:00 of that
        ' day.
        ff = ff & " AND " & DBFunct.CSQL(Conv(DateTimeAData.DateValue.AddHours(23), VariantType.Date), 3)

        ' The two checkboxes are independent: one drops closed records, the other drops records
        ' whose closure is verified, and both may apply together.
        If ChkSoloParzAperti.IsChecked Then
            ff = ff & " AND CA_CHIUSO <> " & DBFunct.CSQL(True, 2)
        End If

        If ChkSoloAperti.IsChecked Then
            ff = ff & " AND CA_CHIUSURA_VERIFICATA <> " & DBFunct.CSQL(True, 2)
        End If

        Item = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If Item <> "" Then
            ' The free condition from the SQL text box is appended as written, wrapped in brackets
            ' so its own OR terms stay grouped.
            ff = ff & " AND (" & Item & ")"
        End If

        ff = ff & " ORDER BY CA_DATA_SEGN"

        Return ff
    End Function

    ''' <summary>
    ''' Builds the filter, then either refreshes only the data set of the existing grid or does a
    ''' full load that passes LoadCollectionManager on.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim ff As String
        Dim OBJ As New NonConformita("", Nothing)

        ff = ComponiSELEZ()

        If ReloadDataSetOnly Then
            OBJ.LoadGridWpf_ReloadDataSet(UC_ListWiew, ff, SoloCampi)
        Else
            OBJ.LoadGridWpf(UC_ListWiew, ff, SoloCampi, LoadCollectionManager)
        End If
    End Sub

    ''' <summary>
    ''' Returns a menu holding one translated item whose click runs MyFunct, which shows an "OK"
    ''' message.
    ''' </summary>
    Public Function NuovaVoceMenu() As System.Windows.Controls.MenuItem
        Dim NuovoMenu As New MenuItem
        NuovoMenu.Header = "MyMenu"

        Dim Item As New MenuItem
        Item.Header = Traduci("MyFunct")
        AddHandler Item.Click, AddressOf MyFunct

        NuovoMenu.Items.Add(Item)

        Return NuovoMenu
    End Function

    Private Sub MyFunct(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Call Messaggio("OK", "")
    End Sub
End Class
