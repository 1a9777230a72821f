' Edits one promotion record (a LormeTo.Promozioni) in a modal window: its key code, date range,
' notes, price-list codes, customers, weekday flags and a grid of rows, each row edited in a
' PromotionRowWindow. On Loaded, permissions decide whether the window is view-only, menu-bar and
' list-view events are wired, and AssociaControlliKey then AssociaControlli in Display mode create
' ClsObj and fill the controls. Saving runs the same two methods in Change mode, which copies the
' controls back into ClsObj and calls Salva, and a successful save, delete or row-free confirm
' closes the window through DialogResult. ClsObj is the shared state every handler works on, so
' nothing but the Loaded handler may run before it exists.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_BaseUC
Imports ClsB_Base
Imports LormeTo

Public Class PromotionWindow
#Region "Dichiarazione variabili"

    ''' <summary>
    ''' Record key; in insert mode it is overwritten from TxtCod whenever AssociaControlliKey runs
    ''' in Change mode (save and delete), otherwise it stays as passed in.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' Decides whether the key panel stays editable, whether the typed key is read back, and
    ''' whether the overwrite warning can appear.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Created in AssociaControlli Display mode, replaced in EliminaRecord, and read by the row,
    ''' save and print paths.
    ''' </summary>
    Private ClsObj As LormeTo.Promozioni

#End Region

#Region "Init Windows"

    ''' <summary>
    ''' Only stores the arguments; nothing is loaded until the Loaded event runs.
    ''' </summary>
    Public Sub New(iKeyCod As String, iIsInsert As Boolean)

        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert

    End Sub

    Private Sub PRES01_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Gestione Promozioni", True, True)
        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        '---------------------------------------------------------------------------------------
        Dim SoloVisual As Boolean = False
        ' The window becomes view-only if the user lacks modify permission or the global
        ' price-list update flag is off.
        If Not Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Modifica) Or Not Gea.GBL_AGGIORNA_LISTINI Then SoloVisual = True
        ' The menu bar gets a blank Promozioni here; the loaded record is handed to it later
        ' through SetClsLink at the end of AssociaControlli.
        UC_MenuBar.SetControl(IsInsert, New LormeTo.Promozioni("", False, Nothing, Nothing), False, Nothing, SoloVisual, True, False, SoloVisual)

        ' Both the main menu bar and the popup menu bar route Save and Exit to the same two
        ' handlers.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint
        AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement
        UC_MenuBarPopup.SetControl(False, False, SoloVisual)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        '---------------------------------------------------------------------------------------

        GarroNor.ALRINO.SetLinkTables(LinkCli, GEA_SetLinkTable.Contropartita, "Solo per i Clienti", "", True, True, False)

        ' Key first so KeyCod is shown in TxtCod, then the other fields; the Display call is also
        ' where ClsObj is created.
        AssociaControlliKey([Global].GlobalIOMode.Display)
        AssociaControlli([Global].GlobalIOMode.Display)

        ' For an existing record the key cannot be edited, and AssociaControlliKey never reads
        ' TxtCod back outside insert mode, so KeyCod stays fixed.
        If Not IsInsert Then
            PanelKey.IsEnabled = False
        End If
    End Sub

#End Region

    ' --------------------------------Gestione Detail --------------------------------------------------------------------

    Public Sub ListView_Row_KeyManagement(Funct As [Global].GlobalManagementFunction, Riga As String)
        ' Any exception is shown in a message box and not rethrown, so callers always get control
        ' back.
        Try

            If ClsObj IsNot Nothing Then

                '--------------------------------------------------------------------------------------
                Select Case Funct
                    ' An insert always starts from a default row, even before the row-number check
                    ' below.
                    Case [Global].GlobalManagementFunction.Insert
                        ClsObj.Promozioni_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Promozioni_Riga_Current)
                End Select
                '--------------------------------------------------------------------------------------

                Dim SoloModificaRowManagement As Boolean = False
                ' Set when the row dialog is cancelled; a cancelled edit of an existing row leaves
                ' at once, while other cancels still pass through the list reload below.
                Dim EsceDaRowManagement As Boolean = False

                '--------------------------------------------------------------------------------------
                If Funct = [Global].GlobalManagementFunction.Change Then
                    SoloModificaRowManagement = True
                End If

                '--------------------------------------------------------------------------------------
                Select Case Funct

                    Case [Global].GlobalManagementFunction.Insert, [Global].GlobalManagementFunction.Change
                        ' A row number past the current count is treated as a new row: e.g. with 3
                        ' rows and Riga "4", a Change becomes a default row and a cancel no longer
                        ' exits early.
                        If [Global].Conv(Riga, VariantType.Integer, "") > ClsObj.Promozioni_Rigas.Count Then
                            ClsObj.Promozioni_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Promozioni_Riga_Current)
                            SoloModificaRowManagement = False
                        ElseIf Funct = [Global].GlobalManagementFunction.Change Then
                            ClsObj.Promozioni_Riga_Current = ClsObj.Promozioni_Rigas([Global].Conv(Riga, VariantType.Integer, ""))
                        End If

                        ' The owner window is dimmed while the modal row dialog is open and
                        ' restored on both the OK and cancel paths.
                        Me.Opacity = 0.5

                        Dim Forms As New PromotionRowWindow("", "")
                        Forms.Riga = ClsObj.Promozioni_Riga_Current
                        Forms.Owner = Me

                        If Forms.ShowDialog = True Then
                            ClsObj.Promozioni_Riga_Current = Forms.Riga
                        Else
                            Me.Opacity = 1
                            EsceDaRowManagement = True

                            If SoloModificaRowManagement Then
                                Exit Sub
                            End If
                        End If

                        Me.Opacity = 1

                End Select

                '--------------------------------------------------------------------------------------
                ClsObj.Promozioni_Rigas = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Promozioni_Rigas, ClsObj.Promozioni_Riga_Current)
                ' After a cancel the list is run through Load_WpfListView_RowManagement a second
                ' time with GlobalManagementFunction.Nothing. Functions other than Insert and
                ' Change skip the dialog and go straight to the first call.
                If EsceDaRowManagement Then
                    ClsObj.Promozioni_Rigas = ClsObj.Load_WpfListView_RowManagement([Global].GlobalManagementFunction.Nothing, Riga, ClsObj.Promozioni_Rigas, ClsObj.Promozioni_Riga_Current)
                End If
                ClsObj.RefreshListView_Promozioni_Riga(True, False)

            End If

        Catch ex As Exception
            GlobalF35.Wpf_MessageBox(ex.Message, Me.Title, Forms.MessageBoxButtons.OK, MessageBoxImage.Error, MessageBoxResult.None, False, False)
        End Try
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' The window closes only when FSave returns True; a refused confirmation or a failed save
        ' keeps it open.
        If Not FSave() Then
            Exit Sub
        End If

        Me.DialogResult = True
    End Sub

    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean
        'SPECIFICO-----------------------------------------------------------------
        '   colonne obbligatorie
        If [Global].Conv(TxtCod.Text, VariantType.String, "") = "" Then
            GlobalF35.Wpf_MessageBox("Inserire il codice del conto", "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Exit Function
        End If

        ' The window is disabled during the save and then returned to its previous enabled state
        ' rather than forced on.
        Dim Abilitato As Boolean = Me.IsEnabled
        Me.IsEnabled = False

        '-----Associa Controlli Key : Coppia Vedi e Aggiorna dati
        AssociaControlliKey([Global].GlobalIOMode.Change)
        '-----Associa Controlli: Coppia Vedi e Aggiorna dati
        FSave = AssociaControlli([Global].GlobalIOMode.Change, ChiediConferma)

        Me.IsEnabled = Abilitato
    End Function

    ''' <summary>
    ''' In insert mode this copies TxtCod into KeyCod, which is why FSave and EliminaRecord call it
    ''' before using KeyCod.
    ''' </summary>
    Public Sub AssociaControlliKey(Direction As [Global].GlobalIOMode)
        ' ------------------------------------ CHIAVI -----------------------------------
        If Direction = [Global].GlobalIOMode.Display Or IsInsert Then
            [Global].BindControl(Direction, KeyCod, TxtCod, 0, "", "")
        End If
    End Sub

    ' --------------------------- LOAD-SAVE ACTION ------------------------------------------------------------------------

    Public Function AssociaControlli(Direction As [Global].GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean

        If Direction = [Global].GlobalIOMode.Display Then
            ' ClsObj is only created in Display mode, so Change mode relies on the instance made
            ' at load time.
            ClsObj = New LormeTo.Promozioni(KeyCod, True, Nothing, UC_ListWiew)
        End If

        If Direction = [Global].GlobalIOMode.Change Then
            ' This second instance is used only for its Exist check, so the overwrite warning
            ' reflects the key as typed in insert mode.
            Dim ClsTst As LormeTo.Promozioni = New LormeTo.Promozioni(KeyCod, False, Nothing, Nothing)
            ' When ChiediConferma is False, as for printing outside insert mode, both the save
            ' prompt and the overwrite warning are skipped.
            If ChiediConferma Then
                Dim Msg As String = [Global].Traduci("Si vuole salvare la registrazione ?", [Global].GlobalLanguage.l98, True, True, False)
                If IsInsert Then
                    If ClsTst.Exist Then
                        Msg = ""
                        Msg &= [Global].Traduci("Attenzione !!", [Global].GlobalLanguage.l98, True, True, False) & " " & [Global].Traduci("Esiste già una registrazione con lo stesso codice o chiave", [Global].GlobalLanguage.l98, True, True, False) & " : " & [Global].Conv(KeyCod, VariantType.String, "") & Chr(13) & Chr(10)
                        Msg &= [Global].Traduci("Si vuole sovrascrivere ?", [Global].GlobalLanguage.l98, True, True, False)
                    End If
                End If
                ' The second button, No, is the default; any answer other than Yes returns False
                ' with nothing saved.
                If GlobalF35.Wpf_MessageBox(Msg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) <> Forms.DialogResult.Yes Then
                    Exit Function
                End If
            End If
        End If

        ' The same list of BindControl calls serves both directions, so a field added here is both
        ' shown and saved.
        [Global].BindControl(Direction, ClsObj.DataInizio, UC_DataInizio, 0, "", "")
        [Global].BindControl(Direction, ClsObj.DataFine, UC_DataFine, 0, "", "")
        [Global].BindControl(Direction, ClsObj.Note, TxtNote, 0, "", "")

        [Global].BindControl(Direction, ClsObj.cNLis, ListaNLis, 0, "", "")
        ' The customer list is bound with 5 where the other fields use 0, the same width used for
        ' customer codes in ListaClienti entries.
        [Global].BindControl(Direction, ClsObj.cClifor, ListaClienti, 5, "", "")

        [Global].BindControl(Direction, ClsObj.Lunedi, ChkLunedi, 0, "", "")
        [Global].BindControl(Direction, ClsObj.Martedi, ChkMartedi, 0, "", "")
        [Global].BindControl(Direction, ClsObj.Mercoledi, ChkMercoledi, 0, "", "")
        [Global].BindControl(Direction, ClsObj.Giovedi, ChkGiovedi, 0, "", "")
        [Global].BindControl(Direction, ClsObj.Venerdi, ChkVenerdi, 0, "", "")
        [Global].BindControl(Direction, ClsObj.Sabato, ChkSabato, 0, "", "")
        [Global].BindControl(Direction, ClsObj.Domenica, ChkDomenica, 0, "", "")

        If Direction = [Global].GlobalIOMode.Display Then
            ' After display, customer entries are rewritten as code plus company name and then
            ' sorted, while price-list codes are only sorted.
            OrdinaListaNLis()

            InserisciRagsoc_ListaClienti()
            OrdinaListaClienti()
        End If

        '--------------- SAVE -----------------------------
        If Direction = [Global].GlobalIOMode.Change Then
            ' Any error count above zero makes the save fail; zero lets the method link ClsObj to
            ' the menu bar and return True.
            Dim Errore As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, [Global].Conv(TxtCod.Text, VariantType.String, ""), True)
            If Errore > 0 Then
                Return False
            End If
        End If

        UC_MenuBar.SetClsLink(ClsObj)
        AssociaControlli = True

    End Function

    Public Function FPrint() As Boolean
        ' The record is saved before printing, asking only in insert mode, and printing happens
        ' only if that save succeeds.
        If FSave(IsInsert) Then
            ' If the save fails the function ends without a Return and so yields False.
            ClsObj.Print("Base", "", Nothing, Nothing)
            Return True
        End If
    End Function

    Public Sub EliminaRecord()
        '-----Associa Controlli Key : Coppia Vedi e Aggiorna dati
        AssociaControlliKey([Global].GlobalIOMode.Change)

        ' A fresh instance built from KeyCod replaces ClsObj before deletion; on success the
        ' window closes with DialogResult True, otherwise the object's errors are shown.
        ClsObj = New LormeTo.Promozioni(KeyCod, False, Nothing, Nothing)
        Dim Errore As Integer = ClsObj.Elimina(KeyCod, Nothing, True, Nothing)
        If Errore > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If
    End Sub

    ' ---------------------------------------------- GESTIONE LISTA LISTINI ------------------------------------------
    Private Sub BtnSelez_Up_Click(sender As Object, e As RoutedEventArgs) Handles BtnSelez_Up.Click
        Dim NewLis As String = [Global].Conv(TxtListino.Text, VariantType.String, "")
        ' The list is re-sorted after each add or remove so its order does not depend on entry
        ' order.
        ListaNLis.Items.Add(NewLis)

        ' Riordina
        OrdinaListaNLis()
    End Sub

    Private Sub BtnDel_Up_Click(sender As Object, e As RoutedEventArgs) Handles BtnDel_Up.Click
        ListaNLis.Items.Remove(ListaNLis.SelectedItem)
        ' Riordina
        OrdinaListaNLis()
    End Sub

    Private Sub ListaNLis_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListaNLis.SelectionChanged
        ' Come richiamare un elemento della listbox
        TxtListino.Text = ListaNLis.SelectedItem
    End Sub

    Public Sub OrdinaListaNLis()
        ' Riordina
        GlobalF35.Wpf_ListBox_Sort(ListaNLis)
    End Sub

    ' -------------------------------------------------------------------------------------------------

    Private Sub BtnSelez_Up2_Click(sender As Object, e As RoutedEventArgs) Handles BtnSelez_Up2.Click
        Dim New_s As String = [Global].Conv(LinkCli.TxtCod.Text, VariantType.String, "")
        Dim New_s2 As String = [Global].Conv(LinkCli.TxtDesc.Text, VariantType.String, "")
        ' A customer can be added only when the link control shows a description for the code.
        If [Global].Conv(New_s2, VariantType.String, "") = "" Then
            [Global].Messaggio("Inserire il cliente/fornitore", "", True, False, False)
            Exit Sub
        End If
        ' Entries are stored as the code at width 5, then " - " and the description;
        ' ListaClienti_SelectionChanged reads the first 5 characters back as the code.
        New_s = [Global].ConvSSFixedLength(New_s, 5, False)
        New_s &= " - " & [Global].Conv(New_s2, VariantType.String, "")
        ' Aggiunge voce a lista
        ListaClienti.Items.Add(New_s)
        ' Riordina
        OrdinaListaClienti()
    End Sub

    Private Sub BtnDel_Up2_Click(sender As Object, e As RoutedEventArgs) Handles BtnDel_Up2.Click
        ' Cancella
        ListaClienti.Items.Remove(ListaClienti.SelectedItem)
        ' Riordina
        OrdinaListaClienti()
    End Sub

    Private Sub ListaClienti_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListaClienti.SelectionChanged
        ' Come richiamare un elemento della listbox
        LinkCli.TxtCod.Text = Mid([Global].Conv(ListaClienti.SelectedItem, VariantType.String, ""), 1, 5)
    End Sub

    Public Sub OrdinaListaClienti()
        ' Riordina
        GlobalF35.Wpf_ListBox_Sort(ListaClienti)
    End Sub

    Public Sub InserisciRagsoc_ListaClienti()
        ' Indexes run 0 to 20 but counting starts at 1, so slot 0 is unused and at most 20 entries
        ' are rewritten; with 25 entries, entries 21 to 25 keep their raw text.
        Dim MyArr(20) As String
        Dim MyConta As Integer = 0
        For Each MyLine As String In ListaClienti.Items
            MyConta += 1
            If MyConta > UBound(MyArr) Then
                Exit For
            End If

            ' Sostituisce con stringa statica su lista
            Dim RowR As LormeTo.AnagRead = Gea.GetAnagRead(MyLine)
            MyLine = [Global].ConvSSFixedLength(MyLine, 5, False)
            MyLine &= " - " & [Global].Conv(RowR.DatiAnag.RagSoc, VariantType.String, "")
            MyArr(MyConta) = MyLine
        Next
        ' Writing back happens in a second loop because replacing items inside the For Each would
        ' invalidate the enumeration; entry k goes to Items(k - 1) and empty slots are skipped, so
        ' the list length never changes.
        For MyConta = 1 To UBound(MyArr)
            If [Global].Conv(MyArr(MyConta), VariantType.String, "") <> "" Then
                ListaClienti.Items(MyConta - 1) = MyArr(MyConta)
            End If
        Next
    End Sub

    Public Sub LV_Selection_Click_NRiga(NRiga As Integer)
        ' The flag blocks a second click from opening another row dialog while one is open.
        ' ListView_Row_KeyManagement catches every exception, so the flag is always set back.
        If Not ClsObj.ListView_Row_EventRowClickEnabled Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ' Row clicks always go through the Change path, so a row number beyond the current rows
        ' opens the dialog for a new default row.
        ListView_Row_KeyManagement([Global].GlobalManagementFunction.Change, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
End Class
