' Edits one inventory record (Inventario) and its rows in a WPF window. The constructor only
' stores the key and the insert flag. Loaded wires the menu bar and the list view, then binds the
' key and the fields, which creates ClsObj. Saving, printing, deleting and generating a warehouse
' movement all bind the controls back (ControlToClass) and work through ClsObj. ClsObj is the
' state shared by every handler, so it must exist, through Loaded, before any row click, print or
' movement action.
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls

Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor


Partial Public Class InventoryManagementWindow
#Region "DICHIARAZIONI "

    Private KeyCod As String			'Variabile che indica la chiave del record visualizzato
    Private IsInsert As Boolean             'Variabile per sapere se il form è stato aperto per inserimento
    Private ClsObj As Inventario			'Variabile che definisce un oggetto della classe associata
    Private InserimentoAttivo As Boolean = False

#End Region

#Region "NEW "
    ''' <summary>
    ''' Nothing is loaded here; the record is only read when Loaded runs, so KeyCod and IsInsert
    ''' must be set before the window is shown.
    ''' </summary>
    Public Sub New(iKeyCod As String, iIsInsert As Boolean) '

        ' Chiamata richiesta dal progettista This call is required by the designer.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert

    End Sub
#End Region

#Region "LOAD MAGA50_WPF"
    Private Sub MAGA50_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        Call GlobalF35.SetWindow(Me, "Gestione Inventario", True, True)
        Call GeaForm.VerificaCodiceIdentificazione(False) 'Bloccare form in caso di mancanza di codice identificazione (Dratavio Client) e funzione abilitata


        UC_MenuBar.SetControl(IsInsert, New Conti)

        ' The menu's Save, Exit, Delete and Print go to the same handlers as the window buttons,
        ' so both paths share validation and closing.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint
        AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement

        Call CreaBarraMenu()

        'Link Table 
        'Magazzino
        Call ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino", , True, True)
        ' If the user's profile limits them to one warehouse, that code is forced into the link
        ' table and locked, so it cannot be changed before saving.
        If Gea.Profili_VisualizzaSoloMagaz() <> "" Then
            LinkTableMagaz.TxtCod.Text = Gea.Profili_VisualizzaSoloMagaz()
            LinkTableMagaz.IsEnabled = False
        End If


        ' The admin panel is hidden for everyone and only becomes visible, though still disabled,
        ' for administrators.
        PanelAmministratore.Visibility = Visibility.Hidden
        If GBLUSER_ADMIN = True Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Visibility.Visible
        End If

        ' The key must be bound first, because AssociaControlli builds ClsObj from KeyCod in this
        ' direction.
        Call AssociaControlliKey(GlobalIOMode.IOControlToClass)
        Call AssociaControlli(GlobalIOMode.IOControlToClass)


        If IsInsert = False Then
            ' In edit mode the key cannot be changed; AssociaControlliKey reads it back from
            ' TxtCod only in insert mode anyway.
            PanelKey.IsEnabled = False
        End If

        If Form.IsFormPermit(Name, "", FormPermit_Verify.CheckWriteRead) = False Then
            btnOk.Visibility = Visibility.Hidden
        End If


    End Sub
#End Region

#Region "CONTROLLO CLICK RIGA GRIGLIA"
    ''' <summary>
    ''' The flag acts as a re-entry guard: while one row dialog is open, further row clicks are
    ''' ignored. ListView_Row_KeyManagement catches its own exceptions, so the flag is always
    ''' restored.
    ''' </summary>
    Public Sub LV_Selection_Click_NRiga(NRiga As Integer) 'Selezione del codice riga o del click@
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub

        ClsObj.ListView_Row_EventRowClickEnabled = False

        ListView_Row_KeyManagement(GlobalManagementFunction.Fill, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
    ''' <summary>
    ''' Riga is a row number passed as text and converted with Conv. For Add or Fill, a number
    ''' beyond the row count starts a new row with default values. For example, with 3 rows, Riga
    ''' "4" gets defaults, while Fill with "2" edits existing item 2. Other Funct values skip the
    ''' dialog and go straight to row management.
    ''' </summary>
    Public Sub ListView_Row_KeyManagement(ByVal Funct As GlobalManagementFunction, ByVal Riga As String) 'Gestione delle key su clssbase (fine->Fill..)
        Try
            Dim RefreshListViewColor As Boolean = False
            Dim AddInserimentoAttivo As Boolean = False


            If ClsObj Is Nothing Then Exit Sub


            Select Case Funct
                Case GlobalManagementFunction.Add
                    ' Add always starts from defaults, even when Riga points to an existing row.
                    ClsObj.Inventario_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Inventario_Riga_Current)
            End Select

            RefreshListViewColor = False
            AddInserimentoAttivo = False

            If Funct = GlobalManagementFunction.Fill Then
                ' This marks a Fill on an existing row. If the user cancels, the method exits
                ' without touching the list; new rows still pass through row management.
                AddInserimentoAttivo = True
            End If


            Select Case Funct
                Case GlobalManagementFunction.Add, GlobalManagementFunction.Fill
                    If Conv(Riga, VariantType.Integer) > ClsObj.Inventario_Rigas.Count Then
                        ClsObj.Inventario_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Inventario_Riga_Current)
                        AddInserimentoAttivo = False

                    ElseIf Funct = GlobalManagementFunction.Fill Then
                        ClsObj.Inventario_Riga_Current = ClsObj.Inventario_Rigas.Item(Conv(Riga, VariantType.Integer))

                    End If


                    ' The owner window is dimmed while the row dialog is modal. Every exit path,
                    ' including the Catch, restores full opacity.
                    Me.Opacity = 0.5


                    Dim fGestione As New InventoryRowWindow
                    fGestione.Riga = ClsObj.Inventario_Riga_Current
                    fGestione.Owner = Me

                    If fGestione.ShowDialog Then
                        ' Only a confirmed dialog replaces the current row with the edited copy.
                        ClsObj.Inventario_Riga_Current = fGestione.Riga

                    Else
                        Me.Opacity = 1
                        RefreshListViewColor = True
                        InserimentoAttivo = False
                        If AddInserimentoAttivo Then
                            Exit Sub
                        End If
                    End If

                    Me.Opacity = 1


            End Select
            ClsObj.Inventario_Rigas = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Inventario_Rigas, ClsObj.Inventario_Riga_Current)


            If RefreshListViewColor Then
                ' After a cancelled dialog, a second pass with RefreshColor runs on the same row.
                ClsObj.Inventario_Rigas = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.RefreshColor, Riga, ClsObj.Inventario_Rigas, ClsObj.Inventario_Riga_Current)
            End If


            ClsObj.RefreshListView_Righe()

        Catch ex As Exception
            Me.Opacity = 1
            Messaggio(ex.Message)
        End Try
    End Sub

#End Region

#Region "CUSTOM MENU BAR"
    Public Sub CreaBarraMenu()
        Dim FunctionMenu As MenuItem
        FunctionMenu = Wpf_SetMenuItem("Funzioni")

        FunctionMenu.Items.Add(Wpf_SetMenuItem("Crea Movimento di Magazzino", AddressOf GeneraMovMag, "", ""))
        FunctionMenu.Items.Add(Wpf_SetMenuItem("Gestione Movimento Magazzino", AddressOf GestioneMovMag, "MineLia.png", "", AddressOf GestioneMovMag, Me, "Ctrl-M"))

        UC_MenuBar.AddMenu(FunctionMenu)


    End Sub
#End Region

#Region "GESTIONE BOTTONE SALVA/ESCI (VERDE/ROSSO)"
    ''' <summary>
    ''' Setting DialogResult closes the window; Cancel always closes it with False.
    ''' </summary>
    Private Sub btnCancel_Click() Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click() Handles btnOk.Click
        ' OK closes the window only when the save succeeds; otherwise it stays open with its data.
        If FSave() = True Then
            Me.DialogResult = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' An empty code is rejected before any binding. The window is disabled during binding and
    ''' saving, then set back to its previous state rather than forced to enabled.
    ''' </summary>
    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean
        'confronta i campi della form con la classe
        If Conv(TxtCod.Text, VariantType.String) = "" Then
            Messaggio("Inserire il codice dell'Inventario")
            Return False
        End If
        Dim Abilitato As Boolean = Me.IsEnabled
        Me.IsEnabled = False

        Call AssociaControlliKey(GlobalIOMode.ControlToClass)
        FSave = AssociaControlli(GlobalIOMode.ControlToClass, ChiediConferma)

        Me.IsEnabled = Abilitato
        Return FSave


    End Function

    ''' <summary>
    ''' Because of the Or, the key is bound on every load but read back on save only in insert mode,
    ''' so an existing record keeps the key it was opened with.
    ''' </summary>
    Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        'se la modalita o il ctrl e' chiavi...

        If Direction = GlobalIOMode.IOControlToClass Or IsInsert = True Then
            'link al campo chiave..

            BindControl(Direction, KeyCod, TxtCod, 20)
        End If
    End Sub

    ''' <summary>
    ''' On load this creates ClsObj for KeyCod, tied to the row list view. On save it may ask for
    ''' confirmation, then writes the controls into ClsObj and calls Salva.
    ''' </summary>
    Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean 'lega tutti i campi

        If Direction = GlobalIOMode.IOControlToClass Then
            ClsObj = New Inventario(KeyCod, True, , UC_ListWiew)
        End If

        If Direction = GlobalIOMode.ControlToClass Then
            'Confermo se salvare?
            Dim newClsConti As Inventario = New Inventario(KeyCod)
            If ChiediConferma Then
                Dim Mess As String
                Mess = Traduci("Si vuole salvare la registrazione ?")


                If IsInsert Then
                    If newClsConti.Exist = True Then
                        Mess = ""
                        Mess = Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(KeyCod, VariantType.String) & vbCrLf
                        Mess = Mess & Traduci("Si vuole sovrascrivere ?")
                    End If


                End If
                If Wpf_MessageBox(Mess, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo) <> System.Windows.Forms.DialogResult.Yes Then
                    ' Declining the confirmation leaves the function through Exit Function with
                    ' the default False, so the caller treats it as not saved.
                    Exit Function
                End If

            End If
        End If


        BindControl(Direction, ClsObj.DataInv, DateTimeData)
        BindControl(Direction, ClsObj.Magaz, LinkTableMagaz)
        BindControl(Direction, ClsObj.Note, TxtNote)
        BindControl(Direction, ClsObj.DiffInv, CheckBoxDiffInv)

        If Direction = GlobalIOMode.ControlToClass Then
            ' The department list is emptied before every save.
            ClsObj.cGD_LISTA_DIPARTIMENTI.Clear()
        End If

        If Direction = GlobalIOMode.IOControlToClass Then
            ' The movement reference, operator and last-change date are only shown, never read
            ' back, so edits to them are not saved.
            BindControl(Direction, ClsObj.RifMovMag, TxtRifMovMag)
            BindControl(Direction, ClsObj.Operatore, TxtOperatore)
            BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod)
        End If


        If Direction = GlobalIOMode.ControlToClass Then
            Dim ris As Integer


            ris = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String), True)
            ' A positive result from Salva counts as a failed save.
            If ris > 0 Then
                Return False
            End If
        End If

        Return True
    End Function

#Region "PRINT"
    ''' <summary>
    ''' Returns the default False when the save fails.
    ''' </summary>
    Function FPrint() As Boolean

        ' Printing saves first, asking only in insert mode. Nothing is printed if the save fails.
        If FSave(IsInsert) Then
            ClsObj.Print()
            Return True
        End If

    End Function

#End Region

#Region "ELIMINA"
    ''' <summary>
    ''' The key is read from TxtCod only in insert mode. ClsObj is replaced by a fresh instance for
    ''' that key before deleting. On errors they are shown and the window stays open; on success it
    ''' closes with True.
    ''' </summary>
    Sub EliminaRecord()
        AssociaControlliKey(GlobalIOMode.ControlToClass)

        ClsObj = New Inventario(KeyCod)
        Dim Ris As Integer
        Ris = ClsObj.Elimina(KeyCod) 'passo eventuali oggetti da eliminare in contesto

        If Ris > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True

        End If
    End Sub
#End Region

#Region "GENERA MOVIMENTO MAGAZZINO"
    Sub GeneraMovMag(sender As Object, e As System.EventArgs)
        Dim Mess As String = ""
        Mess &= Traduci("Sarà creato un movimento di magazzino definitivo") & vbCrLf
        Mess &= Traduci("Si vuole procedere ?") & vbCrLf

        If Wpf_MessageBox(Mess, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
            ' The record is saved without asking before the movement is generated. After
            ' generation it is saved again, this time asking for confirmation, so the new movement
            ' reference is stored.
            If FSave(False) Then
                Cursor = System.Windows.Input.Cursors.Wait
                ClsObj.GeneraMovMag()
                FSave()
                Cursor = Nothing
            Else
                Wpf_MessageBox("Movimento non generato")

            End If
        End If


    End Sub
    Sub GestioneMovMag(sender As Object, e As System.EventArgs)
        ' A RifMovMag of 0 means no movement exists yet, so only a message is shown.
        If ClsObj.RifMovMag = 0 Then
            Messaggio("Il movimento sarà creato, se dovuto, solo dopo il salvataggio/la stampa")
            Exit Sub
        End If

        ALRINO.FormGestioneMovMag(ClsObj.RifMovMag)

    End Sub
#End Region

End Class
