' Edits a single project budget record in a modal WPF window: the creator passes the record key
' and whether it is a new record, and the window answers through DialogResult. On Loaded,
' AssociaControlliKey copies the key into the key panel and AssociaControlli builds the shared
' ClsObj from KeyList and fills the header controls. Saving runs the same two methods in the
' FormToClass direction, in that order, because ClsObj is built from KeyList. Menu entries and
' buttons rebuild a temporary Budget from the current key controls (GetKey) to list or recompute
' preventive and final totals into the amount fields.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports Gbl = ClsB_Base.Global
Imports Gf35 = ClsB_Base.GlobalF35

Partial Public Class BudgetWindow
    ''' <summary>
    ''' Record key given by the caller; in edit mode it stays as passed, because AssociaControlliKey
    ''' only reads the key controls back when IsInsert is set.
    ''' </summary>
    Private KeyList As Budget_Chiave
    ''' <summary>
    ''' True when the window creates a record; it decides whether the key panel is editable and
    ''' whether ClsObj is rebuilt on save.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Budget shared by AssociaControlli, the save path and the menu bar link; it is replaced on
    ''' every ClassToForm pass and on every insert-mode pass.
    ''' </summary>
    Private ClsObj As Budget

    ''' <summary>
    ''' Only stores the key and mode; the controls are filled later, in the Loaded handler.
    ''' </summary>
    Public Sub New(ByVal iKeyList As Budget_Chiave, ByVal iIsInsert As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        Me.KeyList = iKeyList
        Me.IsInsert = iIsInsert
    End Sub

    ''' <summary>
    ''' Order matters here: the menu bars, combo boxes and link tables are set up before the
    ''' ClassToForm binding, so the controls exist and have their item sources when the record
    ''' values are written into them.
    ''' </summary>
    Private Sub BUDG11G_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Gf35.SetWindow(Me, "Gestione Budget di Progetto", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        ' The menu bar first gets a blank Budget; AssociaControlli later hands it the loaded
        ' object through SetClsLink.
        UC_MenuBar.SetControl(Me.IsInsert, New Budget(New Budget_Chiave, Nothing), False, Nothing, False, True, False, False)

        ' Save, exit and delete from either menu bar end in the same handlers, so both bars share
        ' one save path.
        AddHandler UC_MenuBar.FSave, AddressOf btnOK_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord

        UC_MenuBarPopup.SetControl(False, False, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOK_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        CreaBarraMenu()

        Gea.SetComboBox_Progetto(ComboProgetto)
        ALRINO.SetLinkTables(LinkTableConto, GEA_SetLinkTable.Contropartita, "Conto Spesa/Ricavo (alternativo a Progetto)", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableCli, GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableForn, GEA_SetLinkTable.Anag, "Fornitore", "", True, True, False)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK)
        Gea.SetComboBox_Dipendente(ComboDipendente)
        ' All four offer/order filters start ticked, so the detail lists and the preventive
        ' calculation include both offers and orders until the user clears a box.
        CheckBoxVociAtt_Prev.IsChecked = True
        CheckBoxVociAtt_Ordini.IsChecked = True
        CheckBoxVociPass_Prev.IsChecked = True
        CheckBoxVociPass_Ordini.IsChecked = True

        ' The administrator panel is hidden for everyone else; administrators see it but cannot
        ' edit it.
        PanelAmministratore.Visibility = Visibility.Hidden
        If Gbl.GBLUSER_ADMIN Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Visibility.Visible
        End If

        ' Key first, then header: AssociaControlli builds ClsObj from KeyList, which must already
        ' hold the key being shown.
        Call AssociaControlliKey(Gbl.GlobalIOMode.ClassToForm)
        Call AssociaControlli(Gbl.GlobalIOMode.ClassToForm, True)

        ' In edit mode the key cannot be changed here; ModKey is the only code in this window that
        ' re-enables the panel.
        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        ' verifica permessi
        If Not Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) Then
            ' Without write permission only the popup's OK button is hidden.
            UC_MenuBarPopup.BtnOK.Visibility = Windows.Visibility.Hidden
        End If


    End Sub
    ''' <summary>
    ''' Adds the Funzioni and Dettagli menus to the main menu bar; each entry only calls a method of
    ''' this window.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim item1 As MenuItem

        ' Funzioni
        item1 = Gf35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        ' Parameterless methods are wrapped in lambdas, while EvDettCosti and EvDettLavorazioni,
        ' which take sender and e, are passed with AddressOf.
        item1.Items.Add(Gf35.Wpf_SetMenuItem("Cambio Data Fine Attività", Sub() CambiaDataFine(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        item1.Items.Add(Gf35.Wpf_SetMenuItem("Calcola Preventivo", Sub() CalcolaPreventivo(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        item1.Items.Add(Gf35.Wpf_SetMenuItem("Calcola Consuntivo", Sub() CalcolaConsuntivo(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        UC_MenuBar.AddMenu(item1)

        'Dettagli
        item1 = Gf35.Wpf_SetMenuItem("Dettagli", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        item1.Items.Add(Gf35.Wpf_SetMenuItem("Offerte/Ordini Emessi", Sub() EvDettOfferteAttive(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        item1.Items.Add(Gf35.Wpf_SetMenuItem("Offerte/Ordini Ricevuti", Sub() EvDettOffertePassive(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        item1.Items.Add(Gf35.Wpf_SetMenuItem("Ricavi", Sub() EvDettRicavi(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        item1.Items.Add(Gf35.Wpf_SetMenuItem("Costi", AddressOf EvDettCosti, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        item1.Items.Add(Gf35.Wpf_SetMenuItem("Lavorazioni", AddressOf EvDettLavorazioni, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        UC_MenuBar.AddMenu(item1)

    End Sub
    ''' <summary>
    ''' Asks for a new end date, offering the current one as the default, and lets
    ''' Budget.CambioDataFine move the stored record; a zero result closes the window with
    ''' DialogResult True.
    ''' </summary>
    Public Sub CambiaDataFine()
        Dim Testo As String
        Dim DataIn As Date
        Dim clsObjTmp As Budget

        ' An empty reply, as from a cancelled input box, leaves the method without changes.
        Testo = Gf35.Wpf_InputBox("Inserire la nuova data", "", Gbl.Conv(Me.DataFine.DateValue.Date, VariantType.String, ""), False)
        If Testo <> "" Then
            ' data valida ???
            DataIn = Gbl.Conv(Testo, VariantType.Date, "")
            ' Any date before the year 2000 is refused, e.g. 31/12/1999 shows the message and
            ' nothing is changed.
            If DataIn.Year < 2000 Then
                Gbl.Messaggio("Inserire una data valida", "", True, False, False)
                Exit Sub
            End If

            ' esiste una registrazione con stessa chiave con la nuova data ?
            clsObjTmp = New Budget(KeyList, Nothing)

            ' The change runs on a new Budget built from KeyList, the key the window was opened
            ' with, not from the current key controls; a non-zero result means the change was
            ' refused.
            If clsObjTmp.CambioDataFine(DataIn) <> 0 Then
                Gbl.Messaggio("Modifica non consentita. Potrebbe essere già presente una registrazione con gli stessi valori", "", True, False, False)
            Else
                Me.DialogResult = True
            End If
        End If

    End Sub

    Public Sub ModKey()
        Me.PanelKey.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Moves the four key fields between KeyList and the key controls; ClassToForm always runs,
    ''' while FormToClass runs only on insert, so in edit mode the key is never read back from the
    ''' form.
    ''' </summary>
    Public Sub AssociaControlliKey(ByVal Direction As Gbl.GlobalIOMode)
        Dim cls As Budget

        ' -- chiave --
        If Direction = Gbl.GlobalIOMode.ClassToForm Or IsInsert Then
            cls = New Budget(New Budget_Chiave, Nothing)
            cls.SetDefaultListaChiavi()
            Gbl.BindControl(Direction, Me.KeyList.Progetto, Me.ComboProgetto, 10, "", "BU_PROGETTO")
            Gbl.BindControl(Direction, Me.KeyList.Conto, Me.LinkTableConto.TxtCod, 9, "", "BU_CONTO")
            Gbl.BindControl(Direction, Me.KeyList.Descri, Me.TxtDescri, 50, "", "BU_DESCRI")
            Gbl.BindControl(Direction, Me.KeyList.DataScad, Me.DataFine, 0, "", "BU_DATASC")
        End If

    End Sub
    ''' <summary>
    ''' Moves the header fields between ClsObj and the form and, in the FormToClass direction, asks
    ''' for confirmation and saves; it returns False when the user declines or when Salva reports an
    ''' error.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As Gbl.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        ' -- creazione nuova classe --
        If Direction = Gbl.GlobalIOMode.ClassToForm Or IsInsert Then
            ' On insert the object is rebuilt from the key just read from the form; in edit mode,
            ' saving writes into the object loaded at startup.
            ClsObj = New Budget(KeyList, Nothing)
        End If

        If Direction = Gbl.GlobalIOMode.FormToClass Then
            ' -- Conferma --
            If ChiediConferma Then
                Dim Testo = Gbl.Traduci("Si vuole salvare la registrazione ?", Gbl.GlobalLanguage.Corrente, True, True, False)
                ' For a new record whose key already exists, the usual question is replaced by an
                ' overwrite warning, so the user knows a Yes replaces the existing record.
                If IsInsert Then
                    If ClsObj.Exist Then
                        Testo = ""
                        Testo &= Gbl.Traduci("Attenzione !!", Gbl.GlobalLanguage.Corrente, True, True, False) & " " & Gbl.Traduci("Esiste già una registrazione con lo stesso codice o chiave", Gbl.GlobalLanguage.Corrente, True, True, False) & vbNewLine
                        Testo &= Gbl.Traduci("Si vuole sovrascrivere ?", Gbl.GlobalLanguage.Corrente, True, True, False)
                    End If
                End If
                ' The default button is the second one (No), so pressing Enter does not save; any
                ' answer other than Yes leaves the function with its default False and nothing
                ' stored.
                If Gf35.Wpf_MessageBox(Testo, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
                    Exit Function
                End If
            End If
        End If

        ' -- testata --
        Gbl.BindControl(Direction, ClsObj.DataIn, Me.DataInizio, 0, "", "BU_DATAIN")
        ' The same call serves both directions, so a field added here is loaded and saved
        ' together.
        Gbl.BindControl(Direction, ClsObj.Chiuso, Me.CheckBoxChiuso, 0, "", "BU_CHIUSO")
        Gbl.BindControl(Direction, ClsObj.Note, Me.TextNote, 0, "", "BU_NOTE")
        Gbl.BindControl(Direction, ClsObj.Cli, Me.LinkTableCli, 5, "", "BU_CLI")
        Gbl.BindControl(Direction, ClsObj.Ricavo_Prev, Me.TxtRicavoPrev, 0, "", "BU_RICAVO_PREV")
        Gbl.BindControl(Direction, ClsObj.Ricavo_Cons, Me.TxtRicavoCons, 0, "", "BU_RICAVO_CONS")
        Gbl.BindControl(Direction, ClsObj.Forn, Me.LinkTableForn, 5, "", "BU_FORN")
        Gbl.BindControl(Direction, ClsObj.Costo_Prev, Me.TxtCostoPrev, 0, "", "BU_COSTO_PREV")
        Gbl.BindControl(Direction, ClsObj.Costo_Cons, Me.TxtCostoCons, 0, "", "BU_COSTO_CONS")
        Gbl.BindControl(Direction, ClsObj.DALRIVIK, Me.ComboDALRIVIK, 5, "", "BU_DALRIVIK")
        Gbl.BindControl(Direction, ClsObj.Dipendente, Me.ComboDipendente, 20, "", "BU_DIPENDENTE")
        Gbl.BindControl(Direction, ClsObj.OreLav_Prev, Me.TxtOreLavPrev, 0, "", "BU_ORELAV_PREV")
        Gbl.BindControl(Direction, ClsObj.OreLav_Cons, Me.TxtOreLavCons, 0, "", "BU_ORELAV_CONS")

        ' Operator and last-change date are only displayed; they are never copied back into
        ' ClsObj.
        If Direction = Gbl.GlobalIOMode.ClassToForm Then
            Gbl.BindControl(Direction, ClsObj.Operatore, Me.TxtOperatore, 0, "", "")
            Gbl.BindControl(Direction, ClsObj.DataUltMod, Me.DateTimeDataUltMod, 0, "", "")
        End If

        ' Salva returns a count of problems: zero means saved, any positive value makes the caller
        ' keep the window open.
        If Direction = Gbl.GlobalIOMode.FormToClass Then
            If ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing) > 0 Then
                Return False
            End If
        End If

        ' After a load or a successful save the menu bar gets the current ClsObj in place of the
        ' blank one from startup.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True
    End Function

    ''' <summary>
    ''' Deletes the record and closes the window with DialogResult True; on a positive result from
    ''' Elimina the error is shown and the window stays open.
    ''' </summary>
    Public Sub EliminaRecord()
        ' On insert this reads the key typed in the form; in edit mode it does nothing and the
        ' original key is used.
        AssociaControlliKey(Gbl.GlobalIOMode.FormToClass)

        ' This local Budget hides the ClsObj field, so deleting never changes the object the form
        ' is bound to.
        Dim ClsObj As New Budget(KeyList, Nothing)

        Dim Res As Integer = ClsObj.Elimina(Nothing)
        If Res > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If

        Me.DialogResult = True

    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub
    ''' <summary>
    ''' The window closes only when FSave returns True; a declined confirmation or a failed save
    ''' leaves it open.
    ''' </summary>
    Private Sub btnOK_Click()
        If FSave(True) = False Then
            Exit Sub
        End If
        DialogResult = True
    End Sub

    ''' <summary>
    ''' Disables the window during the save, so repeated clicks cannot start a second save, and then
    ''' restores the enabled state it had before.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim Enabled As Boolean

        Enabled = Me.IsEnabled
        IsEnabled = False
        Call AssociaControlliKey(Gbl.GlobalIOMode.FormToClass)
        ' The key is read first because AssociaControlli builds the insert object from KeyList.
        FSave = AssociaControlli(Gbl.GlobalIOMode.FormToClass, ChiediConferma)
        Me.IsEnabled = Enabled
    End Function

    ''' <summary>
    ''' Builds a key from what the controls show now, unsaved edits included, unlike KeyList, which
    ''' in edit mode keeps the opening key.
    ''' </summary>
    Public Function GetKey() As Budget_Chiave
        GetKey.Progetto = Form.GetComboBox_Value(Me.ComboProgetto, True)
        GetKey.Conto = Gbl.Conv(Me.LinkTableConto.TxtCod.Text, VariantType.String, "")
        GetKey.Descri = Gbl.Conv(Me.TxtDescri.Text, VariantType.String, "")
        GetKey.DataScad = Gbl.Conv(Me.DataFine.DateValue, VariantType.Date, "")
    End Function


    '--------------------------------------- dettagli ------------------------------------------------
    Public Sub EvDettOfferteAttive()
        Dim ClsObj As Budget
        Dim lst As ListViewWindow
        Dim Totale As Double
        Dim Titolo As String

        Try
            ' The detail uses the current key controls and start date, so the user can look at
            ' totals before saving.
            ClsObj = New Budget(GetKey, Nothing)
            ClsObj.DataIn = Gbl.Conv(Me.DataInizio.DateValue, VariantType.Date, "")

            lst = New ListViewWindow("Dettaglio")
            ' The two nullable tick-box values choose whether offers, orders or both are listed;
            ' the returned total goes into the window title.
            Totale = ClsObj.GetOfferteAttive(lst.ListWiew1, Me.CheckBoxVociAtt_Prev.IsChecked, Me.CheckBoxVociAtt_Ordini.IsChecked)

            Titolo = "Dettaglio Offerte/Ordini Emessi. Totale  : " & Gbl.ConvNSFormat(Totale, 2, 0, True, True, False, False) & " " & Gea.GetGBL_EURO
            lst.SetTitolo(Titolo)
            lst.ShowDialog()


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same flow as the issued-offer detail, but for received offers and orders, filtered by the
    ''' passive tick boxes.
    ''' </summary>
    Public Sub EvDettOffertePassive()
        Dim ClsObj As Budget
        Dim lst As ListViewWindow
        Dim Totale As Double
        Dim Titolo As String

        Try
            ClsObj = New Budget(GetKey, Nothing)
            ClsObj.DataIn = Gbl.Conv(Me.DataInizio.DateValue, VariantType.Date, "")

            lst = New ListViewWindow("Dettaglio")
            Totale = ClsObj.GetOffertePassive(lst.ListWiew1, Me.CheckBoxVociPass_Prev.IsChecked, Me.CheckBoxVociPass_Ordini.IsChecked)
            Titolo = "Dettaglio Offerte/Ordini Ricevuti. Totale : " & Gbl.ConvNSFormat(Totale, 2, 0, True, True, False, False) & " " & Gea.GetGBL_EURO
            lst.SetTitolo(Titolo)
            lst.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Lists the revenue entries found for the current key and start date, with their total in the
    ''' title.
    ''' </summary>
    Public Sub EvDettRicavi()
        Dim ClsObj As Budget
        Dim lst As ListViewWindow
        Dim Totale As Double
        Dim Titolo As String

        Try
            ClsObj = New Budget(GetKey, Nothing)
            ClsObj.DataIn = Gbl.Conv(Me.DataInizio.DateValue, VariantType.Date, "")

            lst = New ListViewWindow("Dettaglio")
            Totale = ClsObj.GetRicavoConsuntivo(lst.ListWiew1)
            Titolo = "Dettaglio Ricavi. Totale : " & Gbl.ConvNSFormat(Totale, 2, 0, True, True, False, False) & " " & Gea.GetGBL_EURO
            lst.SetTitolo(Titolo)
            lst.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Lists the cost entries found for the current key and start date; the total appears in the
    ''' title.
    ''' </summary>
    Public Sub EvDettCosti(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClsObj As Budget
        Dim lst As ListViewWindow
        Dim Totale As Double
        Dim Titolo As String

        Try
            ClsObj = New Budget(GetKey, Nothing)
            ClsObj.DataIn = Gbl.Conv(Me.DataInizio.DateValue, VariantType.Date, "")

            lst = New ListViewWindow("Dettaglio")
            Totale = ClsObj.GetCostoConsuntivo(lst.ListWiew1)
            Titolo = "Dettaglio Costi. Totale : " & Gbl.ConvNSFormat(Totale, 2, 0, True, True, False, False) & " " & Gea.GetGBL_EURO
            lst.SetTitolo(Titolo)
            lst.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other details, the returned total is not shown; the window only gets a fixed
    ''' title.
    ''' </summary>
    Public Sub EvDettLavorazioni(ByVal sender As Object, ByVal e As EventArgs)
        Dim lst As ListViewWindow
        Dim Totale As Double
        Dim ClsObj As Budget

        Try
            ClsObj = New Budget(GetKey, Nothing)
            ClsObj.DataIn = Gbl.Conv(Me.DataInizio.DateValue, VariantType.Date, "")

            lst = New ListViewWindow("Dettaglio Lavorazioni")
            Totale = ClsObj.GetLavorazioniConsuntivo(lst.ListWiew1)
            lst.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Ticking Chiuso starts the final-figures recalculation, which still asks for confirmation
    ''' first.
    ''' </summary>
    Private Sub CheckBoxChiuso_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxChiuso.Checked
        Call CalcolaConsuntivo()
    End Sub

    Private Sub BtnTotal_Preventivo_Click(sender As Object, e As RoutedEventArgs) Handles BtnTotal_Preventivo.Click
        Call CalcolaPreventivo()
    End Sub
    Private Sub BtnTotal_Consuntivo_Click(sender As Object, e As RoutedEventArgs) Handles BtnTotal_Consuntivo.Click
        Call CalcolaConsuntivo()
    End Sub

    ''' <summary>
    ''' Asks for confirmation and then writes the issued-offer total into the preventive revenue
    ''' field and the received-offer total into the preventive cost field; nothing is saved until
    ''' the user saves.
    ''' </summary>
    Public Sub CalcolaPreventivo()
        Dim Totale1 As Double
        Dim Totale2 As Double
        Dim Testo As String
        Dim ClsObj As Budget

        Try
            Testo = ""
            Testo &= Gbl.Traduci("Saranno ricalcolati costi e ricavi preventivati ricavandoli da offerte e ordini", Gbl.GlobalLanguage.Corrente, True, True, False) & vbCrLf
            ' When a spending or revenue account is set, the message warns that the calculation
            ' leaves it out.
            If Gbl.Conv(LinkTableConto.TxtCod.Text, VariantType.String, "") <> "" Then
                Testo &= Gbl.Traduci("Il calcolo non tiene conto del Conto di Spesa/Ricavo", Gbl.GlobalLanguage.Corrente, True, True, False) & vbCrLf
            End If
            Testo = Testo + Gbl.Conv(DataInizio.DateValue, VariantType.String, "") + " - " + Gbl.Conv(DataFine.DateValue, VariantType.String, "") + vbCrLf
            Testo &= Gbl.Traduci("Si vuole procedere ?", Gbl.GlobalLanguage.Corrente, True, True, False) & vbCrLf
            If Gf35.Wpf_MessageBox(Testo, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If

            ClsObj = New Budget(GetKey, Nothing)
            ClsObj.DataIn = Gbl.Conv(Me.DataInizio.DateValue, VariantType.Date, "")
            ' Passing Nothing instead of a list only asks for the totals, with the same tick-box
            ' filters as the detail windows.
            Totale1 = ClsObj.GetOfferteAttive(Nothing, Me.CheckBoxVociAtt_Prev.IsChecked, Me.CheckBoxVociAtt_Ordini.IsChecked)
            Totale2 = ClsObj.GetOffertePassive(Nothing, Me.CheckBoxVociPass_Prev.IsChecked, Me.CheckBoxVociPass_Ordini.IsChecked)
            Me.TxtRicavoPrev.Text = Gbl.Conv(Totale1, VariantType.String, "")
            Me.TxtCostoPrev.Text = Gbl.Conv(Totale2, VariantType.String, "")


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Recalculates final revenue, cost and working hours from the current key and start date and
    ''' writes them into the form fields, each rounded to a 0.01 step.
    ''' </summary>
    Public Sub CalcolaConsuntivo()
        Dim Totale1 As Double
        Dim Totale2 As Double
        Dim Totale3 As Double
        Dim Testo As String
        Dim ClsObj As Budget

        Try
            Testo = ""
            Testo &= Gbl.Traduci("saranno ricalcolate le attività a consuntivo", Gbl.GlobalLanguage.Corrente, True, True, False) & vbCrLf
            If Gbl.Conv(LinkTableConto.TxtCod.Text, VariantType.String, "") <> "" Then
                Testo &= Gbl.Traduci("Il calcolo non tiene conto del Conto di Spesa/Ricavo", Gbl.GlobalLanguage.Corrente, True, True, False) & vbCrLf
            End If
            Testo = Testo + Gbl.Conv(DataInizio.DateValue, VariantType.String, "") + " - " + Gbl.Conv(DataFine.DateValue, VariantType.String, "") + vbCrLf
            Testo &= Gbl.Traduci("Si vuole procedere ?", Gbl.GlobalLanguage.Corrente, True, True, False) & vbCrLf
            If Gf35.Wpf_MessageBox(Testo, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If

            ClsObj = New Budget(GetKey, Nothing)
            ClsObj.DataIn = Gbl.Conv(Me.DataInizio.DateValue, VariantType.Date, "")
            ' Each total is rounded before it is turned into text, so the fields show at most two
            ' decimals.
            Totale1 = Gbl.Arrotonda(ClsObj.GetRicavoConsuntivo(Nothing), 0.01F, False)
            Totale2 = Gbl.Arrotonda(ClsObj.GetCostoConsuntivo(Nothing), 0.01F, False)
            Totale3 = Gbl.Arrotonda(ClsObj.GetLavorazioniConsuntivo(Nothing), 0.01F, False)
            Me.TxtRicavoCons.Text = Gbl.Conv(Totale1, VariantType.String, "")
            Me.TxtCostoCons.Text = Gbl.Conv(Totale2, VariantType.String, "")
            Me.TxtOreLavCons.Text = Gbl.Conv(Totale3, VariantType.String, "")

        Catch ex As Exception

        End Try

    End Sub

End Class
