Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports ClsB_BaseUC
Imports GarroNor
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls

Public Class EquipmentControlWindow

    ''' <summary>
    ''' Columns the grid loads; the AN_ANAG and MA_ANAG ones come from other tables. GetPKEquipment
    ''' and SpostaAppuntamento read CRM_CODCLI and CRM_MATRICOLA from the grid rows, so those two
    ''' must stay in this list.
    ''' </summary>
    Private SoloCampi() As String = {"CRM_CODCLI", "AN_ANAG.AN_RAGSOC", "CRM_MATRICOLA", "CRM_CODART", "MA_ANAG.MA_DESCRI", "CRM_ASSISTENZA", "CRM_CONTROLLO_PERIODICO", "CRM_CONTROLLO_DATASCAD"}

    Public DataNew As Date
    Public OraNew As String
    ''' <summary>
    ''' Reset to the key's default value when the window loads and again at the start of every FGo.
    ''' </summary>
    Private EquipmentKey As CRM_Equipment_Chiave

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' The filter panel stays hidden until the Loaded handler has set its defaults, and is
        ' shown again near the end of that handler.
        PanelSel.Visibility = Visibility.Hidden
    End Sub

    Private Sub CRM34_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Gestione Attrezzature e Pianificazione Controlli")

        GeaForm.VerificaCodiceIdentificazione(False)


        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager)
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ALRINO.SetLinkTables(Me.LinkTableCodArt, GEA_SetLinkTable.Magaz)
        ALRINO.SetLinkTables(Me.LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente")


        ' The default control period is the current month, from day 1 to the last day that
        ' UltimoDelMese returns for this month and year.
        DateTimeDaDataControllo.DateValue = New Date(Year(Now()), Month(Now()), 1)
        DateTimeADataControllo.DateValue = Conv(UltimoDelMese(Month(Now()), Year(Now())), VariantType.Date)

        RBTutti.IsChecked = True
        ' Handles Checked and Unchecked are not raised for the starting state, so the unchecked
        ' handler is called by hand to hide the period controls when the box starts unchecked.
        If Not CheckSoloControlli.IsChecked Then CheckSoloControlli_UnChecked(Me, Nothing)

        EquipmentKey = EquipmentKey.GetKeyDefaultValue
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, iClsObj:=New CRM_Equipment(New CRM_Equipment_Chiave()))

        CreaBarraMenu()

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.Italian)
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", GlobalLanguage.Italian) & vbNewLine &
                                            Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", GlobalLanguage.Italian)
        End If

        PanelSel.Visibility = Visibility.Visible

        ' Either fills the grid at once with the default filters or leaves it in a waiting state
        ' until the user presses Go.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    Sub CreaBarraMenu()
        Dim UC_VediPrevisione As Boolean = True

        Dim MN As MenuItem
        MN = GlobalF35.Wpf_SetMenuItem("Gestione")
        MN.Items.Add(GlobalF35.Wpf_SetMenuItem("Sposta Data Prossimo Controllo", AddressOf SpostaAppuntamento))
        UC_MenuBar.AddMenu(MN)


    End Sub

    ''' <summary>
    ''' Moves each selected equipment's next control date forward by its own interval in months. It
    ''' works only when the list is limited to planned controls, so every selected row is a periodic
    ''' control.
    ''' </summary>
    Sub SpostaAppuntamento()
        Dim MSG As String

        If CheckSoloControlli.IsChecked = False Then
            Messaggio("Questa funzione è disponibile solo per i controlli pianificati")
            Exit Sub
        End If

        If UC_ListWiew.ListView1.SelectedItems.Count < 1 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        MSG = ""
        MSG = MSG & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", GlobalLanguage.Italian) & vbNewLine
        MSG = MSG & Traduci("Questa funzione sposterà la data di controllo pianificata al periodo successivo per tutte le attrezzature selezionate", GlobalLanguage.Italian) & vbNewLine
        MSG = MSG & Traduci("Ad esempio se un controllo è pianificato per il 15 Aprile con cadenza 6 mesi, verrà spostato al 15 Ottobre", GlobalLanguage.Italian) & vbNewLine
        MSG = MSG & Traduci("Rispondere SI solo se tutti gli interventi pianificati sono già stati eseguiti", GlobalLanguage.Italian) & vbNewLine
        MSG = MSG & vbNewLine

        MSG = MSG & Traduci("Si vuole procedere ?", GlobalLanguage.Italian) & vbNewLine

        ' The default button is the second one (No), so pressing Enter does not start the bulk
        ' update.
        If GlobalF35.Wpf_MessageBox(MSG, "Spostamento Data Controlli Pianificati", Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2) <> Forms.DialogResult.Yes Then Exit Sub

        Dim DRV As DataRowView
        For Each DRV In UC_ListWiew.ListView1.SelectedItems
            ' The record is rebuilt from the row's client and serial number and read again. Rows
            ' whose record no longer exists, or whose Controllo_Mesi is zero or less, are skipped
            ' without a message.
            Dim O_Equipment As New CRM_Equipment(New CRM_Equipment_Chiave With {.CliFor = Conv(DRV("CRM_CODCLI"), VariantType.String), .Matricola = Conv(DRV("CRM_MATRICOLA"), VariantType.String)})
            If O_Equipment.Exist Then
                If O_Equipment.Controllo_Mesi > 0 Then
                    ' AddMonths keeps the day when it can and clamps it to the month's end
                    ' otherwise: 15 April plus 6 gives 15 October, and 31 August plus 6 gives the
                    ' last day of February.
                    O_Equipment.Controllo_DataScad = O_Equipment.Controllo_DataScad.AddMonths(O_Equipment.Controllo_Mesi)
                    O_Equipment.Salva()
                End If
            End If
        Next

        ' Reloads with the same filters. Moved controls usually fall outside the chosen period and
        ' leave the list.
        FGo(False)
    End Sub

    ''' <summary>
    ''' Each key field first takes a fallback value and is then overwritten by the row's column. If
    ''' a step throws, the exception is swallowed and the field keeps whatever was assigned last.
    ''' </summary>
    Function GetPKEquipment(DRV As DataRowView) As CRM_Equipment_Chiave
        Dim UC_PrimaryKey As New CRM_Equipment_Chiave

        Try
            UC_PrimaryKey.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
            UC_PrimaryKey.CliFor = Conv(DRV("CRM_CODCLI"), VariantType.String)
        Catch ex As Exception

        End Try

        Try
            UC_PrimaryKey.Matricola = Conv(TxtNote, VariantType.String)
            UC_PrimaryKey.Matricola = Conv(DRV("CRM_MATRICOLA"), VariantType.String)
        Catch ex As Exception

        End Try

        Return UC_PrimaryKey
    End Function

    ''' <summary>
    ''' The default key is passed on, and GestioneRecord then fills client and serial number from
    ''' the current filter fields, so a new record starts from the active filters.
    ''' </summary>
    Sub FNewRecord()
        Dim PK As New CRM_Equipment_Chiave
        PK = PK.GetKeyDefaultValue
        GestioneRecord(PK, True)
    End Sub

    ''' <summary>
    ''' Opens the selected row through the same path as a click in the list.
    ''' </summary>
    Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView
            DRV = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub

    Sub LV_Selection_Click(DRV As DataRowView)
        Dim PK As New CRM_Equipment_Chiave
        PK = GetPKEquipment(DRV)
        GestioneRecord(PK, False)
    End Sub

    Sub GestioneRecord(PK As CRM_Equipment_Chiave, IsInsert As Boolean)

        If IsInsert Then
            PK.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
            PK.Matricola = Conv(TxtMatricola.Text, VariantType.String)
        End If

        ' The detail window opens modally. A True DialogResult means data changed, so only the
        ' data set is reloaded; an empty or False result leaves the grid as it is.
        Dim F_Dett As New EquipmentWindow(PK, IsInsert)
        F_Dett.Owner = Me
        F_Dett.ShowDialog()

        If F_Dett.DialogResult Then
            FGo(False, True)
        End If

    End Sub


    Function ComponiSELEZ() As String
        Dim MySql As String
        Dim Tmp As String

        ' The always-true first condition lets every filter below be appended with " AND " without
        ' checking whether one came before.
        MySql = "WHERE 0 = 0"

        Tmp = LinkTableCodArt.TxtCod.Text
        If Tmp <> "" Then MySql = MySql & " AND CRM_CODART = " & CSQL(Tmp, ConvSQL.Text)

        Tmp = LinkTableCliFor.TxtCod.Text
        If Tmp <> "" Then MySql = MySql & " AND CRM_CODCLI = " & CSQL(Tmp, ConvSQL.Text)

        Tmp = TxtMatricola.Text
        If Tmp <> "" Then MySql = MySql & " AND CRM_MATRICOLA LIKE " & CSQL(Tmp, ConvSQL.Text, True)

        If CheckSoloControlli.IsChecked Then
            MySql = MySql & " AND CRM_CONTROLLO_PERIODICO = " & CSQL(True, ConvSQL.Boolean)
            ' Both period bounds are applied only with the planned-controls check box, which is
            ' also what makes the date pickers visible.
            MySql = MySql & " AND CRM_CONTROLLO_DATASCAD BETWEEN " & CSQL(Conv(DateTimeDaDataControllo.DateValue, VariantType.Date), ConvSQL.Date)
            ' The end date is moved to 23:00 so due dates that carry a time on the last day still
            ' match; an end of the 30th at 00:00 becomes the 30th at 23:00.
            MySql = MySql & " AND " & CSQL(Conv(DateTimeADataControllo.DateValue.AddHours(23), VariantType.Date), ConvSQL.Date)
        End If

        ' RBTutti adds no condition; the other two buttons filter CRM_ASSISTENZA to True or False.
        If RBDaCont.IsChecked Then
            MySql = MySql & " AND CRM_ASSISTENZA = " & CSQL(True, ConvSQL.Boolean)
        End If

        If RBCont.IsChecked Then
            MySql = MySql & " AND CRM_ASSISTENZA = " & CSQL(False, ConvSQL.Boolean)
        End If

        Tmp = Conv(TxtNote.Text, VariantType.String)
        If Tmp <> "" Then MySql = MySql & " AND (CRM_NOTE LIKE " & CSQL(Tmp, ConvSQL.Text, True) & ")"

        Tmp = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        ' The custom SQL from the super text box is appended as is, inside parentheses, so any OR
        ' it contains stays within the AND chain.
        If Tmp <> "" Then MySql = MySql & " AND (" & Tmp & ")"

        MySql = MySql & " ORDER BY CRM_CODCLI, CRM_CODART, CRM_MATRICOLA"

        Return MySql
    End Function

    ''' <summary>
    ''' ReloadDataSetOnly chooses the loader that only refreshes the data set; otherwise the grid is
    ''' fully reloaded and LoadCollectionManager is passed on.
    ''' </summary>
    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        EquipmentKey = EquipmentKey.GetKeyDefaultValue
        Dim Sql As String = Me.ComponiSELEZ

        If Sql = "" Then Exit Sub

        ' The object is created with no key and is used only as the grid loader.
        Dim CRM_Equipment As New CRM_Equipment(Nothing)

        If ReloadDataSetOnly Then
            CRM_Equipment.LoadGridWpf_ReloadDataSet(UC_ListWiew, Sql, SoloCampi)
        Else
            CRM_Equipment.LoadGridWpf(UC_ListWiew, Sql, SoloCampi, LoadCollectionManager)
        End If
    End Sub

    Private Sub CheckSoloControlli_Checked(sender As Object, e As RoutedEventArgs) Handles CheckSoloControlli.Checked
        LabelPeriodo.Visibility = Visibility.Visible
        DateTimeDaDataControllo.Visibility = Visibility.Visible
        DateTimeADataControllo.Visibility = Visibility.Visible
    End Sub

    Private Sub CheckSoloControlli_UnChecked(sender As Object, e As RoutedEventArgs) Handles CheckSoloControlli.Unchecked
        ' Hidden rather than Collapsed, so the filter panel keeps its layout when the period
        ' controls disappear.
        LabelPeriodo.Visibility = Visibility.Hidden
        DateTimeDaDataControllo.Visibility = Visibility.Hidden
        DateTimeADataControllo.Visibility = Visibility.Hidden
    End Sub

End Class
