' Shows user profiles in a grid and opens a modal edit dialog for a new or selected profile. On
' Loaded, the menu bar's go, new and open events and the list's selection click are wired to this
' window's handlers, and the grid is either filled at once or left waiting, per a global setting.
' Open and selection both read AN_PROFILO from the row and pass it to GestioneRecord. When the
' dialog returns True, FGo reloads only the data set.
Imports ClsB_BaseUC
Imports ClsB_Base
Imports GarroNor

Public Class ProfiliWindow

    ''' <summary>
    ''' Only these columns are requested from the grid loader, so AN_PROFILO is there for
    ''' LV_Selection_Click to read.
    ''' </summary>
    Dim SoloCampi() As String = {"AN_PROFILO", "AN_VISUAPREZZI"}
    Dim Tipo_Estrazione As String = ""

    Public Sub New()
        ' Questa chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        UC_MenuBar.Loading_HideControls() ' Determina che dopo il caricamento tutti i controlli definiti in questo stato devono essere nascosti
    End Sub

    Private Sub USER13_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Profili", True, True) ' Nel Global F35 Controllo il responsive
        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")

        AddHandler UC_MenuBar.FGo, AddressOf Me.FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord

        AddHandler UC_ListWiew.Selection_Click, AddressOf Me.LV_Selection_Click

        If ClsB_Base.Global.APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            ' The first automatic load is a full load with LoadCollectionManager False.
            FGo(False, False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    Sub FNewRecord()
        ' An empty code with IsInsert True opens the dialog for a new profile.
        GestioneRecord("", True)
    End Sub

    Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            ClsB_Base.Global.Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub

    Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim Codice As String = ""
        Try
            ' If the row has no AN_PROFILO column, indexing throws and the handler exits after
            ' asking the user to show that column.
            Codice = ClsB_Base.Global.Conv(DRV("AN_PROFILO"), VariantType.String, "")
        Catch ex As Exception
            ClsB_Base.Global.Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione", "", True, False, False)
            Exit Sub
        End Try
        Try
            GestioneRecord(Codice, False)
        Catch ex As Exception
            ClsB_Base.Global.Messaggio(ex.Message, "", True, False, False)
        End Try
    End Sub

    Sub GestioneRecord(ByVal Codice As String, ByVal IsInsert As Boolean)
        Dim w As New ProfileManagementWindow(Codice, IsInsert)
        w.Owner = Me

        ' ShowDialog returns a nullable Boolean, and only True triggers the reload; False or
        ' Nothing leave the grid as it is.
        If w.ShowDialog Then
            FGo(False, True) ' Ricarico solo il database delle viste
        End If

    End Sub

    Function ComponiSELEZ() As String
        Dim strSELECT As String

        ' The always-true condition keeps the clause valid with no filters, so the result is
        ' "WHERE 0 = 0 ORDER BY AN_PROFILO".
        strSELECT = "WHERE 0 = 0"

        strSELECT = strSELECT & " ORDER BY AN_PROFILO"

        Return strSELECT
    End Function

    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim M_GSC As New LormeTo.ProfiliUtente("", False, Nothing, Nothing)
        Dim strSELECT As String = ComponiSELEZ()

        If ReloadDataSetOnly Then
            M_GSC.LoadGridWpf_ReloadDataSet(UC_ListWiew, strSELECT, SoloCampi, Nothing, "")
        Else
            M_GSC.LoadGridWpf(UC_ListWiew, strSELECT, SoloCampi, LoadCollectionManager, False, Nothing, "")
        End If
    End Sub


End Class
