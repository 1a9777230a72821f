' A WPF window that lists curriculum records matching the search controls and opens an editor for
' a new or selected record. On Loaded it wires the menu bar and list events, seeds the date ranges
' and combos, and then either loads the grid at once or shows it as waiting, depending on
' APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO. FGo gets a WHERE plus ORDER BY clause from ComponiSelez
' and passes it, with the SoloCampi column list, to one of Curricula's grid loaders. Editing goes
' through GestioneRecord, which shows CurriculumWindow modally and, when the dialog returns True,
' reloads only the data set.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor
Imports ClsB_Base
Public Class CurriculaListWindow
    ''' <summary>
    ''' Column list passed to both grid loaders in FGo. CV_Codice has to stay in it, because
    ''' LV_Selection_Click reads that column from the selected row to open the editor.
    ''' </summary>
    Dim SoloCampi() As String = {"CV_Codice", "CV_NomeeCognome", "CV_Indirizzo", "CV_Tel", "CV_AttivitaCorrente", "CV_Nomeditta", "CV_Datadinascita", "CV_Datainserimento", "CV_Competenze"}

    Public Sub New()
        InitializeComponent()
        ' Runs during construction, before the Loaded handler configures the bar through
        ' SetControl.
        UC_MenuBar.Loading_HideControls()
    End Sub

    Private Sub CURR11_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Elenco Curricula")
        VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ' Wide default ranges. ComponiSelez adds each BETWEEN only when the From year is after
        ' 1900, and these defaults pass that test, so both date ranges are in the SQL from the
        ' first load.
        DateTimeDaDataInser.DateValue = #1/1/1990#
        DateTimeADataInser.DateValue = #12/31/2100#
        DateTimeDaDataNasc.DateValue = #1/1/1940#
        DateTimeADataNasc.DateValue = #12/31/2100#

        Gea.SetComboBox_Competenze(ComboCompetenze1)
        Gea.SetComboBox_Competenze(ComboCompetenze2)
        Gea.SetComboBox_Competenze(ComboCompetenze3)

        ComboCompetenze_AndOr1.Items.Clear()
        ComboCompetenze_AndOr1.Items.Add("AND")
        ComboCompetenze_AndOr1.Items.Add("OR")
        ComboCompetenze_AndOr2.Items.Clear()
        ComboCompetenze_AndOr2.Items.Add("AND")
        ComboCompetenze_AndOr2.Items.Add("OR")

        Gea.SetRadioButton_TipoBlocco(SuperRadioButtonBlocco)
        ' ComponiSelez writes SelectedIndex straight into the CV_BLOCCO condition, so the order of
        ' the options set by SetRadioButton_TipoBlocco decides which value is filtered; index 0
        ' filters CV_BLOCCO = 0.
        SuperRadioButtonBlocco.SelectedIndex = 0

        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Colloquio presso l'azienda")
        ' Each change of the linked code refills the contacts combo through CodTipoChanged,
        ' filtered by the new code.
        AddHandler LinkTableCliFor.CodChanged, AddressOf CodTipoChanged

        Gea.SetComboBox_Contatti(ComboColloquioCon, "")

        TextProx.Text = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "AC")

        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    Public Sub CodTipoChanged(ByVal Cod As String, ByVal DR As DataRow)
        Gea.SetComboBox_Contatti(ComboColloquioCon, Cod)
    End Sub

    Public Sub FNewRecord()
        GestioneRecord("", True)
    End Sub

    Public Sub FOpenRecord()
        ' SelectedIndex is -1 when no row is selected, so the user gets a message instead of a
        ' null row.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)
        ' Conv with a default of "" gives an empty code when the cell is empty, and the editor is
        ' still opened in edit mode, not insert mode.
        Dim Cod As String = Conv(DRV.Item("CV_Codice"), VariantType.String, "")
        GestioneRecord(Cod, False)
    End Sub

    Public Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)
        Dim EditForm As New CurriculumWindow(Cod, IsInsert)

        EditForm.Owner = Me

        ' ShowDialog returns a Nullable Boolean. If the dialog closes without a DialogResult, Res
        ' = True evaluates to Nothing and If treats it as false, so the grid is refreshed only on
        ' an explicit True.
        Dim Res As Nullable(Of Boolean) = EditForm.ShowDialog

        If Res = True Then FGo(False, True)
    End Sub

    Private Function ComponiSelez(Optional ByVal AggiungiImpostazioniExport As Boolean = False) As String
        ' Starting from an always-true predicate lets every later filter begin with AND, whichever
        ' filters are set.
        Dim Condiz As String = "WHERE 0 = 0"
        Dim Aggiungi As Boolean
        Dim Stringa As String
        Dim StringaBarra As String

        'Condizioni semplici

        Dim curcv As String

        Stringa = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
        ' The interview filter applies only when a code is entered and the checkbox is ticked.
        ' Each matching CODCAND adds an OR'd CV_Codice equality inside one group, for example AND
        ' ( CV_Codice = A1 OR CV_Codice = B2 ). If no rows match, no group is added and this
        ' filter restricts nothing.
        If Stringa <> "" AndAlso CheckBoxColloquio.IsChecked = True Then
            Dim CurSelez As DBReader = New DBReader(, , "SELECT * FROM CV_COLLOQUI WHERE CODCLI = " & CSQL(Stringa), False)
            Dim contaci As Integer = 0
            While CurSelez.Read
                curcv = Conv(CurSelez.FieldValue("CODCAND").ToString)

                contaci += 1
                If contaci = 1 Then
                    Condiz = Condiz & " AND ( "
                Else
                    Condiz = Condiz & " OR "
                End If

                Condiz = Condiz & " CV_Codice = " & CSQL(curcv) & " "
            End While
            CurSelez.Close()
            CurSelez = Nothing

            If contaci > 0 Then
                Condiz = Condiz & " ) "
            End If
        End If

        ' Aggiungi stays True until the first code/name pair is added; after that, each new pair
        ' is joined with OR. For example, a code in row 1 and a name in row 3 give AND ((CV_Codice
        ' LIKE ...) OR (CV_Nomeecognome LIKE ...)). The group is attached only if at least one
        ' pair was filled.
        Aggiungi = True
        StringaBarra = " AND ("
        'AGGIUNGI GLI OR
        For i = 1 To 3
            Dim campo As String = ""
            Dim nc As String = ""
            Dim controlcod As TextBox = Nothing
            Dim controlnom As TextBox = Nothing

            Select Case i
                Case 1
                    controlcod = txtCod1
                    controlnom = TxtNome1
                    Exit Select
                Case 2
                    controlcod = txtCod2
                    controlnom = TxtNome2
                    Exit Select
                Case 3
                    controlcod = txtCod3
                    controlnom = TxtNome3
                    Exit Select
            End Select

            If Conv(controlcod.Text, VariantType.String) <> "" Then
                campo = Conv(controlcod.Text, VariantType.String)
            End If

            If Conv(controlnom.Text, VariantType.String) <> "" Then
                nc = Conv(controlnom.Text, VariantType.String)
            End If

            If campo <> "" Or nc <> "" Then
                If Not Aggiungi = True Then
                    StringaBarra = StringaBarra & " OR "
                End If

                StringaBarra = StringaBarra & "("
                If campo <> "" Then
                    StringaBarra = StringaBarra & " CV_Codice LIKE " & CSQL(campo, ConvSQL.Text, True) & " "
                End If

                ' When both fields of a row are filled, they must both match inside that row's
                ' parentheses.
                If campo <> "" And nc <> "" Then
                    StringaBarra = StringaBarra & " AND "
                End If

                If nc <> "" Then
                    StringaBarra = StringaBarra & " CV_Nomeecognome LIKE " & CSQL(nc, ConvSQL.Text, True) & " "
                End If

                StringaBarra = StringaBarra & ")"

                Aggiungi = False
            End If
        Next
        StringaBarra = StringaBarra & ") "

        If Aggiungi = False Then
            Condiz = Condiz & StringaBarra
        End If

        Stringa = Conv(txtIndirizzo.Text, VariantType.String)
        If Stringa <> "" Then
            Condiz = Condiz & " AND CV_Indirizzo LIKE " & CSQL(Stringa, ConvSQL.Text, True) & " "
        End If

        Stringa = Conv(txtAzienda.Text, VariantType.String)
        If Stringa <> "" Then
            Condiz = Condiz & " AND CV_NomeDitta LIKE " & CSQL(Stringa, ConvSQL.Text, True) & " "
        End If

        Stringa = Conv(TxtSesso.Text, VariantType.String)
        If Stringa <> "" Then
            Condiz = Condiz & " AND CV_Sesso LIKE " & CSQL(Stringa, ConvSQL.Text, True) & " "
        End If

        ' The lock condition is always added, so every search is limited to one CV_BLOCCO value.
        Condiz = Condiz & " AND CV_BLOCCO = " & Conv(SuperRadioButtonBlocco.SelectedIndex, VariantType.String) + " "

        ' Only the From date is checked; the To date is used as it is in the BETWEEN.
        If Conv(DateTimeDaDataNasc.DateValue, Microsoft.VisualBasic.VariantType.Date, "").year > 1900 Then
            Condiz = Condiz & " AND CV_Datadinascita BETWEEN " & CSQL(Conv(DateTimeDaDataNasc.DateValue, Microsoft.VisualBasic.VariantType.Date, ""), ConvSQL.Date)
            Condiz = Condiz & " AND " & CSQL(Conv(DateTimeADataNasc.DateValue, Microsoft.VisualBasic.VariantType.Date, ""), ConvSQL.Date)
        End If

        If Conv(DateTimeDaDataInser.DateValue, Microsoft.VisualBasic.VariantType.Date, "").year > 1900 Then
            Condiz = Condiz & " AND CV_Datainserimento BETWEEN " & CSQL(Conv(DateTimeDaDataInser.DateValue, Microsoft.VisualBasic.VariantType.Date, ""), ConvSQL.Date)
            Condiz = Condiz & " AND " & CSQL(Conv(DateTimeADataInser.DateValue, Microsoft.VisualBasic.VariantType.Date, ""), ConvSQL.Date)
        End If

        ' The skills group opens only when the first combo has text, so the second and third
        ' combos are ignored otherwise. In SQL, AND binds tighter than OR: A OR B AND C is read as
        ' A OR (B AND C).
        Stringa = Conv(ComboCompetenze1.Text, VariantType.String)
        If Stringa <> "" Then
            Condiz = Condiz & " AND (CV_Competenze LIKE " & CSQL(Stringa, ConvSQL.Text, True) & " "

            Stringa = Conv(ComboCompetenze2.Text, VariantType.String)
            If Stringa <> "" Then
                ' An empty operator combo is filled with AND, and the user sees that value in the
                ' control.
                If Conv(ComboCompetenze_AndOr1.Text, VariantType.String) = "" Then ComboCompetenze_AndOr1.Text = "AND"
                Condiz = Condiz + " " + OperatoreLogico(ComboCompetenze_AndOr1) + " CV_Competenze LIKE " + CSQL(Stringa, ConvSQL.Text, True) + " "
            End If

            Stringa = Conv(ComboCompetenze3.Text, VariantType.String)
            If Stringa <> "" Then
                If Conv(ComboCompetenze_AndOr2.Text, VariantType.String) = "" Then ComboCompetenze_AndOr2.Text = "AND"
                Condiz = Condiz + " " + OperatoreLogico(ComboCompetenze_AndOr2) + " CV_Competenze LIKE " + CSQL(Stringa, ConvSQL.Text, True) + " "
            End If

            Condiz = Condiz & ") "
        End If

        ' The returned string holds both the WHERE and the ORDER BY, so callers must pass it whole
        ' and not append more conditions.
        Condiz = Condiz & " ORDER BY CV_Nomeecognome"


        Return Condiz
    End Function

    Private Function OperatoreLogico(ByVal Combo As ComboBox) As String
        Dim Testo As String = Conv(Combo.Text, VariantType.String)
        ' Any text other than OR, ignoring case and surrounding spaces, counts as AND, including
        ' empty text or text typed by hand.
        If Testo IsNot Nothing AndAlso String.Equals(Testo.Trim(), "OR", StringComparison.OrdinalIgnoreCase) Then Return "OR"
        Return "AND"
    End Function

    ''' <summary>
    ''' ReloadDataSetOnly chooses the loader. LoadCollectionManager is used only by the full
    ''' LoadGridWpf path.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim TV As New Curricula()
        Dim Condiz As String = ComponiSelez()
        If ReloadDataSetOnly = True Then
            TV.LoadGridWpf_ReloadDataSet(UC_ListWiew, Condiz, SoloCampi)
        Else
            TV.LoadGridWpf(UC_ListWiew, Condiz, SoloCampi, LoadCollectionManager)
        End If
    End Sub

    ''' <summary>
    ''' Builds a menu with one item whose header goes through Traduci and whose click runs MyFunct.
    ''' </summary>
    Public Function NuovaVoceMenu() As System.Windows.Controls.MenuItem
        Dim MyMenu As New System.Windows.Controls.MenuItem
        MyMenu.Header = "MyMenu"

        Dim newGoBtn1 As System.Windows.Controls.MenuItem
        newGoBtn1 = New MenuItem
        newGoBtn1.Header = Traduci("MyFunct")
        AddHandler newGoBtn1.Click, AddressOf MyFunct
        MyMenu.Items.Add(newGoBtn1)

        Return MyMenu
    End Function

    Private Sub MyFunct(sender As Object, e As RoutedEventArgs)
        Messaggio("OK")
    End Sub
End Class
