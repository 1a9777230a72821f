' Drives a WPF window for viewing and managing one collaborator's monthly attendance card. The
' user picks a collaborator, a year and a month, and FGo builds a PresenzeMese for that choice and
' fills the list view with its days. Menu commands either act on that loaded card (day editing,
' card calculation, prints), each first calling FGo so it works on the current selection, or hand
' the month to OperazioniMultipleSuCartellini to act on all collaborators. Day dialogs open
' modally, and a True dialog result reloads the card through FGo. ClsObj is the shared state: it
' is cleared at the start of each FGo and stays Nothing when loading is refused.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports GarroNor.GeaForm
Imports LormeTo.Gea
Imports ObsaTor.Cartellini
Imports LormeTo

Class AttendanceWindow

    Private KeyCod As String
    Private AnnoPres As Integer
    Private MesePres As Integer
    Private IsInsert As Boolean

    ''' <summary>
    ''' Card for the current collaborator, year and month, set only by FGo; the calculate and print
    ''' commands test it for Nothing after calling FGo before using it.
    ''' </summary>
    Private ClsObj As PresenzeMese = Nothing

    ''' <summary>
    ''' Warning shown when a command needs a collaborator code and the link field is empty.
    ''' </summary>
    Private W_MSG_SELEZ_COLL As String = "Selezionare il Collaboratore"

    ''' <summary>
    ''' Sets up the window in a fixed order: identification check, menu bar type, handlers, menus,
    ''' then the collaborator link table and the default year and month; the card list starts hidden
    ''' because nothing is loaded until FGo runs.
    ''' </summary>
    Private Sub PRES02_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Window Setup
        SetWindow(Me, "Gestione Presenze e Tempi Lavoro")

        VerificaCodiceIdentificazione()

        'MENU'
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager)
        ' The menu bar's go command loads the card through FGo.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        'End MENU'

        AddHandler UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord

        ' Clicking a row in the card list leads to GestioneRecord through LV_Selection_Click.
        AddHandler UC_ListView_Cartellino.Selection_Click, AddressOf LV_Selection_Click

        CreaBarraMenu()

        'Riempimento link Tables'
        Call SetLinkTables(LinkTableDipe, GEA_SetLinkTable.Pres_Dipe)

        ' The year defaults to the current one and the month combo to the current month's
        ' description; GetNumeroMese later turns that description back into a month number.
        TextAnno.Text = Conv(Now.Year, VariantType.String)

        Call SetComboBox_Mesi(ComboMese)
        ComboMese.Text = GetDescrizioneMese(Now.Month)

        UC_ListView_Cartellino.Visibility = Windows.Visibility.Hidden
    End Sub
    ''' <summary>
    ''' Opens the day dialog in edit mode (False) for day NRiga of the selected month and year; the
    ''' date string is built day/month/year, so NRiga 5 with month 3 gives "5/3/" followed by the
    ''' year before Conv turns it into a Date.
    ''' </summary>
    Public Sub LV_Selection_Click_NCartellino(ByVal NRiga As Integer)
        If Conv(LinkTableDipe.TxtCod.Text, VariantType.String) = "" Then
            Messaggio(W_MSG_SELEZ_COLL)
        Else
            Dim DataPres As Date = Conv(Conv(NRiga, VariantType.String) + "/" + Conv(GetNumeroMese(ComboMese.Text), VariantType.String) + "/" + Conv(TextAnno.Text, VariantType.String), VariantType.Date)
            Dim CLS As New PresenzeWindow(Conv(LinkTableDipe.TxtCod.Text, VariantType.String), DataPres, False)
            CLS.Owner = Me
            Dim r As Boolean? = CLS.ShowDialog()
            If r.GetValueOrDefault Then
                FGo()
            End If
        End If
    End Sub

    '------------------------------------------------------------------------------------------------
    'CREA BARRE DI MENU
    '------------------------------------------------------------------------------------------------
    Sub CreaBarraMenu()

        ' The functions and calculation menus appear only when IsFormPermit allows this window's
        ' name; the prints menu below is added either way.
        If IsFormPermit(Me.Name) Then
            Dim MenuItem_Funzioni As MenuItem = Wpf_SetMenuItem("Funzioni")
            MenuItem_Funzioni.Items.Add(Wpf_SetMenuItem("Gestione Giornata", New RoutedEventHandler(AddressOf GOPRES02), "ICard.png"))
            MenuItem_Funzioni.Items.Add(Wpf_SetMenuItem("Gestione Totali Mensili", New RoutedEventHandler(AddressOf GestioneTotaliMensili), "LW_TOTAL.gif"))
            MenuItem_Funzioni.Items.Add(Wpf_SetMenuItem("Gestione Assenze", New RoutedEventHandler(AddressOf InserimentoAssenze)))

            UC_MenuBar.AddMenu(MenuItem_Funzioni)
        End If

        If IsFormPermit(Me.Name) Then
            Dim MenuItem_Calcolo As MenuItem = Wpf_SetMenuItem("Calcolo")
            MenuItem_Calcolo.Items.Add(Wpf_SetMenuItem("Cartellino", New RoutedEventHandler(AddressOf CalcolaCartellino), "SELEZ.png"))
            MenuItem_Calcolo.Items.Add(Wpf_SetMenuItem("Tutti i cartellini", New RoutedEventHandler(AddressOf CalcolaPerTutti), "SELEZALL.png"))

            UC_MenuBar.AddMenu(MenuItem_Calcolo)
        End If

        Dim MenuItem_Stampe As MenuItem = Wpf_SetMenuItem("Stampe")

        ' Gruppo1 and Gruppo2 are set to True, so both print groups are filled with their entries.
        Dim Gruppo1 As Boolean = True
        Dim ItemGruppo1 As MenuItem = Wpf_SetMenuItem("Individuali (del Collaboratore)", , "SELEZ.png")
        If Gruppo1 Then
            ItemGruppo1.Items.Add(Wpf_SetMenuItem("Cartellino Presenze", New RoutedEventHandler(AddressOf StampaCartellino)))
            ItemGruppo1.Items.Add(Wpf_SetMenuItem("Cartellino Lavorazioni", New RoutedEventHandler(AddressOf StampaCartellinoLavorazioni)))
            ItemGruppo1.Items.Add(Wpf_SetMenuItem("Prospetto Individuale (SENZA ricalcolo)", New RoutedEventHandler(AddressOf StampaProspetto)))
            ItemGruppo1.Items.Add(Wpf_SetMenuItem("Prospetto Individuale (CON ricalcolo)", New RoutedEventHandler(AddressOf StampaProspettoERicalcolo)))
        End If
        MenuItem_Stampe.Items.Add(ItemGruppo1)

        Dim Gruppo2 As Boolean = True
        Dim ItemGruppo2 As MenuItem = Wpf_SetMenuItem("Multiple (Tutti i Collaboratori)", , "SELEZALL.png")
        If Gruppo2 Then
            ' Each entry in this group maps to an OperazioniMultiple code that acts on all
            ' collaborators for the selected month.
            ItemGruppo2.Items.Add(Wpf_SetMenuItem("Cartellino Presenze", New RoutedEventHandler(AddressOf StampaCartellinoPerTutti)))
            ItemGruppo2.Items.Add(Wpf_SetMenuItem("Cartellino Lavorazioni", New RoutedEventHandler(AddressOf StampaCartellinoLavorazioniPerTutti)))
            ItemGruppo2.Items.Add(Wpf_SetMenuItem("Prospetto Individuale (SENZA ricalcolo)", New RoutedEventHandler(AddressOf StampaProspettoPerTutti)))
            ItemGruppo2.Items.Add(Wpf_SetMenuItem("Prospetto Individuale (CON ricalcolo)", New RoutedEventHandler(AddressOf StampaProspettoPerTuttiERicalcolo)))
        End If
        MenuItem_Stampe.Items.Add(ItemGruppo2)

        MenuItem_Stampe.Items.Add(Wpf_SetMenuItem("Stampa Registro Presenze Giornaliero", New RoutedEventHandler(AddressOf StampaRegistroGiornata), "Registri.png"))

        UC_MenuBar.AddMenu(MenuItem_Stampe)

    End Sub

    '------------------------------------------------------------------------------------------------
    'GESTIONE RECORD 
    '------------------------------------------------------------------------------------------------
    Sub FNewRecord()
        ' A new record starts with an empty code in insert mode; GestioneRecord takes the day from
        ' the currently selected row.
        GestioneRecord("", True)
    End Sub
    Sub FOpenRecord()
        ' LV_Selection_Click opens GestioneRecord in edit mode with an empty code, so the day
        ' comes from the selected index.
        If UC_ListView_Cartellino.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = UC_ListView_Cartellino.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            Call Messaggio("Selezionare la riga da gestire")
        End If
    End Sub

    Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim Cod As String = ""
        GestioneRecord(Cod, False)
    End Sub

    ''' <summary>
    ''' The IsInsert parameter hides the field of the same name, so the insert flag goes only to the
    ''' PresenzeWindow constructor.
    ''' </summary>
    Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)
        Dim N As Integer = 1
        Try
            ' The day number is the selected row index plus one: row index 4 opens day 5; with no
            ' selection SelectedIndex is -1 and N becomes 0.
            N = UC_ListView_Cartellino.ListView1.SelectedIndex + 1

        Catch ex As Exception
        End Try

        Dim CodDipe As String = Conv(LinkTableDipe.TxtCod.Text, VariantType.String)
        If Conv(CodDipe, VariantType.String) = "" Then
            Messaggio(W_MSG_SELEZ_COLL)
        Else
            ' Unlike LV_Selection_Click_NCartellino, this date string is built year/month/day.
            Dim DataPres As Date = Conv(Conv(TextAnno.Text, VariantType.String) + "/" + CStr(GetNumeroMese(ComboMese.Text)) + "/" + Conv(N, VariantType.String), VariantType.Date)

            ' When the conversion returns this sentinel value, today's date is opened instead of
            ' the sentinel.
            If DataPres = #1/1/1900# Then
                DataPres = Now.Date
            End If

            Dim CLS As New PresenzeWindow(CodDipe, DataPres, IsInsert)
            CLS.Owner = Me
            Dim r As Boolean? = CLS.ShowDialog()
            ' A True dialog result reloads the card so the list shows the saved changes.
            If r.GetValueOrDefault Then
                FGo()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the card for the collaborator code, year field and month combo and shows it in the
    ''' list; commands that need a card call this first and then test ClsObj.
    ''' </summary>
    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        ClsObj = Nothing
        If Conv(LinkTableDipe.TxtCod.Text, VariantType.String) = "" Then
            Messaggio(W_MSG_SELEZ_COLL)
            Exit Sub
        End If

        ' When the profile is limited to one DALRIVIK, only employees of that DALRIVIK can be loaded.
        If Gea.Profili_VisualizzaSoloDALRIVIK <> "" Then
            Dim CLS As New Dipendente(Conv(LinkTableDipe.TxtCod.Text, VariantType.String))
            If CLS.Exist Then
                If CLS.DALRIVIK <> Gea.Profili_VisualizzaSoloDALRIVIK Then
                    ' On this exit and the others above, ClsObj is left empty, so no earlier
                    ' card is kept.
                    Messaggio("Operazione non consentita in questo contesto")
                    Exit Sub
                End If
            Else
                ' While the profile restriction is active, a code with no collaborator record is
                ' refused too.
                Messaggio("Nessuna registrazione trovata")
                Exit Sub
            End If
        End If

        ' The year is passed as text and the month as the number decoded from the combo
        ' description; VisuaCartellino_Wpf then fills the list view from this object.
        ClsObj = New PresenzeMese(Conv(LinkTableDipe.TxtCod.Text, VariantType.String), Conv(TextAnno.Text, VariantType.String), GetNumeroMese(ComboMese.Text))
        ClsObj.VisuaCartellino_Wpf(UC_ListView_Cartellino)

        ' The list becomes visible only after a load that passed every check above.
        UC_ListView_Cartellino.Visibility = Windows.Visibility.Visible
    End Sub
    'Apre Form Inserimento Assenze'
    Sub InserimentoAssenze(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The absence dialog opens modally and receives no collaborator, year or month from this
        ' window.
        Dim Cls As New AbsenceWindow2
        Cls.Owner = Me
        Cls.ShowDialog()
    End Sub
    'Calcolo Cartellino Per Tutti'
    Sub CalcolaPerTutti(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' "CC" calculates every card; afterwards the card is reloaded only when a collaborator is
        ' selected, which avoids the warning FGo would otherwise show.
        OperazioniMultiple("CC")
        If Conv(LinkTableDipe.TxtCod.Text, VariantType.String) <> "" Then FGo()

    End Sub
    Sub StampaCartellinoPerTutti(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OperazioniMultiple("SC")

    End Sub
    Sub StampaCartellinoLavorazioniPerTutti(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OperazioniMultiple("SL")

    End Sub
    Sub StampaProspettoPerTutti(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OperazioniMultiple("SP")

    End Sub
    Sub StampaProspettoPerTuttiERicalcolo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OperazioniMultiple("SP+R")

    End Sub
    Sub StampaRegistroGiornata(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The current day is proposed; an empty answer cancels the print, otherwise the typed day
        ' becomes the day part of the date in OperazioniMultiple.
        Dim Giorno As String = Wpf_InputBox("Inserire il giorno del mese di cui si vuole stampare il registro", "Giorno", Conv(Now.Day, VariantType.String))
        If Giorno <> "" Then
            OperazioniMultiple("SR", Giorno)
        End If

    End Sub
    ''' <summary>
    ''' Builds a date from Giorno and the selected month and year (day/month/year; with the default
    ''' Giorno of "1" this is the first of the month) and passes it with TIPO and the menu bar's
    ''' progress bar to OperazioniMultipleSuCartellini; this window uses the codes CC, SC, SL, SP,
    ''' SP+R and SR.
    ''' </summary>
    Sub OperazioniMultiple(ByVal TIPO As String, Optional ByVal Giorno As String = "1")
        Try

            Dim DataPres As Date = Conv(Conv(Giorno, VariantType.String) + "/" + Conv(GetNumeroMese(ComboMese.Text), VariantType.String) + "/" + Conv(TextAnno.Text, VariantType.String), VariantType.Date)
            ' The wait cursor is reset both on success and in the Catch, where any failure in this
            ' block is shown in a message box.
            Me.Cursor = Input.Cursors.Wait

            OperazioniMultipleSuCartellini("", DataPres, TIPO, UC_MenuBar.ProgressBar1)

            Me.Cursor = Nothing

        Catch ex As Exception
            Me.Cursor = Nothing
            Wpf_MessageBox(ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------
    'CALCOLO CARTELLINO PER COLLABORATORE'
    '------------------------------------------------------------------------------------------------
    Sub CalcolaCartellino(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' FGo reloads the card first so the calculation uses the current selection; a refused load
        ' leaves ClsObj Nothing and nothing is calculated.
        FGo()
        If ClsObj Is Nothing Then Exit Sub
        Me.Cursor = Input.Cursors.Wait
        ' A False result opens the time card errors window; a True result reloads the card so the
        ' list shows the recalculated values.
        If ClsObj.CalcolaCartellino(, False) = False Then
            Wpf_MessageBox("Errori Riscontrati durante il calcolo cartellino")
            Dim CLS As New TimeCardErrorsWindow()
            LanciaWindow(CLS)

            Me.Cursor = Nothing
        Else
            Me.Cursor = Nothing
            FGo()
        End If
    End Sub
    '------------------------------------------------------------------------------------------------
    'GESTIONE STAMPE'
    '------------------------------------------------------------------------------------------------
    Sub StampaCartellino(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Each print command follows the same pattern: reload through FGo, stop when there is no
        ' card, then show any non-empty message returned by StampaCartellino.
        FGo()
        If ClsObj Is Nothing Then Exit Sub
        Me.Cursor = Input.Cursors.Wait
        Dim Msg As String = ClsObj.StampaCartellino()
        If Msg <> "" Then Wpf_MessageBox(Msg)
        Me.Cursor = Nothing
    End Sub
    Sub StampaCartellinoLavorazioni(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FGo()
        If ClsObj Is Nothing Then Exit Sub
        Me.Cursor = Input.Cursors.Wait
        ' The second argument True selects the variant wired to the Cartellino Lavorazioni menu
        ' entry.
        Dim Msg As String = ClsObj.StampaCartellino(, True)
        If Msg <> "" Then Wpf_MessageBox(Msg)
        Me.Cursor = Nothing
    End Sub
    Sub StampaProspetto(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StampaProspetto_Esegui(False)
    End Sub
    Sub StampaProspettoERicalcolo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StampaProspetto_Esegui(True)

    End Sub
    ''' <summary>
    ''' Both prospetto entries come here; the first argument True selects the prospetto print, and
    ''' Ricalcolo is passed as the fourth argument, True for the CON ricalcolo entry.
    ''' </summary>
    Sub StampaProspetto_Esegui(ByVal Ricalcolo As Boolean)
        FGo()
        If ClsObj Is Nothing Then Exit Sub
        Me.Cursor = Input.Cursors.Wait
        Dim Msg As String = ClsObj.StampaCartellino(True, , , Ricalcolo)
        If Msg <> "" Then Wpf_MessageBox(Msg)
        Me.Cursor = Nothing

    End Sub
    ''' <summary>
    ''' Uses the selected row as the day number, as GestioneRecord does; if the year or month
    ''' conversion throws, the exception is swallowed and NCartellino keeps the value it already
    ''' had.
    ''' </summary>
    Sub GOPRES02()
        Dim NCartellino As Integer = 1
        Try
            NCartellino = UC_ListView_Cartellino.ListView1.SelectedIndex + 1
            ' No selection gives 0 here, so the dialog opens on today's day number of the selected
            ' month, capped at that month's last day.
            If NCartellino = 0 Then
                NCartellino = Now.Day
                ' For example, today being the 31st with a 30-day month selected gives day 30.
                NCartellino = Math.Min(NCartellino, Date.DaysInMonth(Conv(TextAnno.Text, VariantType.Integer), Conv(GetNumeroMese(ComboMese.Text), VariantType.Integer)))
            End If

        Catch ex As Exception
        End Try

        LV_Selection_Click_NCartellino(NCartellino)
    End Sub

    Sub GestioneTotaliMensili()
        If Conv(LinkTableDipe.TxtCod.Text, VariantType.String) = "" Then
            Messaggio(W_MSG_SELEZ_COLL)
            Exit Sub
        End If

        ' Tells the user that totals edited here are overwritten the next time the card
        ' calculation is run.
        Messaggio("La gestione dei totali sarà ricoperta rieseguendo il calcolo cartellino")

        ' The totals form gets the collaborator code, the year, the month number and False, and
        ' opens modally over this window.
        Dim Cls As New MonthlyAttendanceForm(Conv(LinkTableDipe.TxtCod.Text, VariantType.String), Conv(TextAnno.Text, VariantType.Integer), Conv(GetNumeroMese(ComboMese.Text), VariantType.Integer), False)
        Cls.Owner = Me
        Dim r As Boolean? = Cls.ShowDialog()
        If r.GetValueOrDefault Then
        End If
    End Sub
End Class
