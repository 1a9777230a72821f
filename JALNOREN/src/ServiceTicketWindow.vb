' A WPF dialog that views, inserts or edits one support ticket record, identified by a key object
' the caller supplies. When the window loads, it sets up the window and menu bars, wires their
' save, exit, delete and print events, fills the combos, and copies the record into the controls
' through AssociaControlliKey and AssociaControlli in the Bind2Video direction. Saving runs the
' same two methods in the Bind2Cls direction, key first and then body. The body step asks for
' confirmation, copies the controls into the record and calls Salva. KeyList, IsInsert and ClsObj
' carry state between these steps, and printing happens only after a successful save.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ServiceTicketWindow
    Inherits Window

    ''' <summary>
    ''' Key of the ticket. On insert, the customer code typed in the key panel is written back into
    ''' it, and delete rebuilds the record from it.
    ''' </summary>
    Private KeyList As CRM_Assistenze_Chiave
    ''' <summary>
    ''' True when creating. It keeps the key panel editable, lets the key and record be rebuilt on
    ''' save, enables the overwrite warning and presets the employee.
    ''' </summary>
    Private IsInsert As Boolean

    ''' <summary>
    ''' Record created by AssociaControlli. It is linked to the menu bar and used by FPrint.
    ''' </summary>
    Private ClsObj As CRM_Assistenze

    ''' <summary>
    ''' Only stores the arguments; nothing is read until the Loaded event.
    ''' </summary>
    Public Sub New(ByVal iKeyList As CRM_Assistenze_Chiave, ByVal iIsInsert As Boolean)
        Me.InitializeComponent()
        Me.KeyList = iKeyList
        Me.IsInsert = iIsInsert
    End Sub


    Private Sub CRM02_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Call ClsB_Base.GlobalF35.SetWindow(Me, "Ticket Chiamate e Servizio Assistenza", True, True)
        Call GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        ' The menu bar starts with an empty record; SetClsLink at the end of AssociaControlli
        ' later links it to the real one.
        UC_MenuBar.SetControl(IsInsert, New CRM_Assistenze(Nothing, Nothing), False, Nothing, False, False, False, False)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        UC_MenuBarPopup.SetControl(False, False, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Call CreaBarraMenu()

        '*** ASSOCIO I CAMPI CHIAVE DA VISUALIZZARE
        Call GarroNor.ALRINO.SetLinkTables(LinkTableCliente, Global.LormeTo.GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        Call GarroNor.ALRINO.SetLinkTables(LinkTableArt, Global.LormeTo.GEA_SetLinkTable.Magaz, "", "", True, True, False)


        '*** Associo le Combo
        Call LormeTo.Gea.SetComboBox_CRM_TIPOCONTATTO(ComboTipoContCRM)
        ' The combos are filled before the record is bound to them below.
        Call LormeTo.Gea.SetComboBox_Dipendente(ComboDipendente)

        '*** Visualizzo il Record da Modificare
        Call AssociaControlliKey(Global.ClsB_Base.Global.GlobalIOMode.Bind2Video)
        Call AssociaControlli(Global.ClsB_Base.Global.GlobalIOMode.Bind2Video, True)

        ' When editing, the key panel is locked so the customer code cannot change; ModKey can
        ' unlock it again.
        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        ' Without read-write permission the popup OK button is hidden, and CreaBarraMenu adds no
        ' Funzioni menu.
        If ClsB_Base.Form.IsFormPermit(Me.Name, "", Global.ClsB_Base.FormPermit_Verify.ReadWrite) = False Then
            UC_MenuBarPopup.BtnOK.Visibility = Visibility.Hidden
        End If

    End Sub


    ''' <summary>
    ''' Adds a Funzioni menu whose three entries each open another form, but only for users with
    ''' read-write permission.
    ''' </summary>
    Public Sub CreaBarraMenu()
        If ClsB_Base.Form.IsFormPermit(Me.Name, "", Global.ClsB_Base.FormPermit_Verify.ReadWrite) = False Then Exit Sub

        '*** Costruisco la barra x rintracciare il cliente
        Dim FMenu As MenuItem = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        '*** Creo Un Ordine
        Call FMenu.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Crea Ordine di Servizio", AddressOf NewOrdine, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        '*** Creo Un Intervento
        Call FMenu.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Crea Intervento", AddressOf NewIntervento, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        '*** Crea un difetto di produzione
        Call FMenu.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Crea Scheda Difetto di Produzione", AddressOf NewDifetto, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        Call UC_MenuBar.AddMenu(FMenu)


    End Sub


    Public Sub ModKey()
        PanelKey.IsEnabled = True
    End Sub


    ''' <summary>
    ''' Runs for Bind2Video always, but for Bind2Cls only when inserting, so an edited ticket keeps
    ''' the key it was opened with.
    ''' </summary>
    Public Sub AssociaControlliKey(ByVal Direction As ClsB_Base.Global.GlobalIOMode)

        If Direction = Global.ClsB_Base.Global.GlobalIOMode.Bind2Video Or IsInsert = True Then
            Dim ObjBody As New CRM_Assistenze(New CRM_Assistenze_Chiave, Nothing)
            Call ObjBody.SetDefaultListaChiavi()

            Call Global.ClsB_Base.Global.BindControl(Direction, KeyList.CliFor, LinkTableCliente.TxtCod, 5, "", "CRM_CODCLI")
        End If

    End Sub


    ''' <summary>
    ''' Returns False when the user declines the confirmation or when Salva reports an error.
    ''' Otherwise it returns True and links the record to the menu bar.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim k As Integer

        ' On an insert save, ClsObj is rebuilt from KeyList, which now holds the typed customer
        ' code, so Exist tells whether that key is already stored. When editing, the record loaded
        ' at startup is reused.
        If Direction = Global.ClsB_Base.Global.GlobalIOMode.Bind2Video Or IsInsert = True Then

            '*** Creo la Classe usando la k popolata durante il caricamento
            ClsObj = New CRM_Assistenze(KeyList, Nothing)

            If IsInsert = True Then
                'PONGO ID DIPENDENTE DALL'UTENTE WINDOWS SE NON VERRà SPECIFICATO ALTRIMENTI[14.01.2014]
                Dim codiceDipendente As String = LormeTo.Gea.GetCodDipeFromUtenteWindows("")
                ' The employee is preset only when a code is found for the Windows user. It takes
                ' the operator name value, not the code itself.
                If codiceDipendente <> "" Then ClsObj.Dipendente = LormeTo.Gea.GetCodDipeFromUtenteWindows_NomeOperatore
            End If


            ' For an existing record, the label shows date, start, end, minutes, user and last
            ' change date. Each time part is padded to two digits, so 9:05:03 becomes "09.05.03".
            If ClsObj.Exist = True Then
                Me.LabelInfo.Text = ""
                Me.LabelInfo.Text = Me.LabelInfo.Text + "Del " + ClsB_Base.Global.Conv(KeyList.DataOraIn.Date, VariantType.String, "")
                Me.LabelInfo.Text = Me.LabelInfo.Text + " dalle " + ClsB_Base.Global.ConvNSConZero(KeyList.DataOraIn.Hour, 2) + "." + ClsB_Base.Global.ConvNSConZero(KeyList.DataOraIn.Minute, 2) + "." + ClsB_Base.Global.ConvNSConZero(KeyList.DataOraIn.Second, 2)
                Me.LabelInfo.Text = Me.LabelInfo.Text + " alle " + ClsB_Base.Global.ConvNSConZero(ClsObj.DataOraFin.Hour, 2) + "." + ClsB_Base.Global.ConvNSConZero(ClsObj.DataOraFin.Minute, 2) + "." + ClsB_Base.Global.ConvNSConZero(ClsObj.DataOraFin.Second, 2)
                Me.LabelInfo.Text = Me.LabelInfo.Text + " ( " + ClsB_Base.Global.Conv(ClsObj.MinutiAss, VariantType.String, "") + " ) "
                Me.LabelInfo.Text = Me.LabelInfo.Text + " da " + ClsB_Base.Global.Conv(ClsObj.Utente, VariantType.String, "")
                Me.LabelInfo.Text = Me.LabelInfo.Text + " - Ult.Mod.del " + ClsB_Base.Global.Conv(ClsObj.DataUltMod.Date, VariantType.String, "")
            Else
                Me.LabelInfo.Text = "Inizio Assistenza : " + ClsB_Base.Global.Conv(KeyList.DataOraIn, VariantType.String, "M")
            End If

        End If

        If Direction = Global.ClsB_Base.Global.GlobalIOMode.Bind2Cls Then
            If ChiediConferma = True Then
                Dim Msg As String
                Msg = Global.ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?", Global.ClsB_Base.Global.GlobalLanguage.Italiano, True, True, False)
                ' Inserting onto an existing key replaces the plain question with an overwrite
                ' warning.
                If IsInsert = True Then
                    If ClsObj.Exist = True Then
                        Msg = ""
                        Msg = Msg + Global.ClsB_Base.Global.Traduci("Attenzione !!", Global.ClsB_Base.Global.GlobalLanguage.Italiano, True, True, False) + " "
                        Msg = Msg + Global.ClsB_Base.Global.Traduci("Esiste già una registrazione con lo stesso codice o chiave", Global.ClsB_Base.Global.GlobalLanguage.Italiano, True, True, False) + vbCrLf
                        Msg = Msg + Global.ClsB_Base.Global.Traduci("Si vuole sovrascrivere ?", Global.ClsB_Base.Global.GlobalLanguage.Italiano, True, True, False)
                    End If
                End If

                ' The default button is No; any answer other than Yes aborts before anything is
                ' copied or saved.
                If (ClsB_Base.GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(System.Windows.Forms.MessageBoxDefaultButton.Button2, MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes) = False Then Return False
            End If
        End If

        ' The same calls serve load and save; Direction decides whether values flow into the
        ' controls or into ClsObj.
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Dipendente, ComboDipendente, 20, "", "CRM_DIPENDENTE")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.NomeContatto, TxtContatto, 30, "", "CRM_NOMECONTATTO")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.TipoAss, ComboTipoContCRM, 5, "", "CRM_TIPOASS")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Art, LinkTableArt, 18, "", "CRM_CODART")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Matricola, TxtMatricola, 30, "", "CRM_MATRICOLA")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Ricontattare, CheckBoxContattare, 0, "", "CRM_RICONTATTARE")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Note_Pre, TxtNotePre, 0, "", "CRM_NOTE_PRE")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Note_Post, TxtNotePost, 0, "", "CRM_NOTE_POST")

        If Direction = Global.ClsB_Base.Global.GlobalIOMode.Bind2Cls Then
            ' A result above zero means the save failed, so False keeps the dialog open.
            k = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing)
            If k > 0 Then Return False
        End If

        Call UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function


    Public Sub EliminaRecord()
        ' Copies the key panel into KeyList, which takes effect only on insert, then deletes by
        ' that key through a fresh local record.
        Call AssociaControlliKey(Global.ClsB_Base.Global.GlobalIOMode.Bind2Cls)
        '*** Ristanzio la classe con la chiave
        Dim ClsObj As New CRM_Assistenze(KeyList, Nothing)

        Dim k As Integer
        k = ClsObj.Elimina(KeyList)
        ' A result above zero shows the record's errors; otherwise the dialog closes with True.
        If k > 0 Then 'Se lo trova oppure per errore
            Call ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If
    End Sub


    Private Sub btnCancel_Click()
        ' Closes the dialog with False and saves nothing.
        Me.DialogResult = False
    End Sub


    Private Sub btnOk_Click()
        ' The dialog closes only after a successful save.
        If FSave() = False Then Exit Sub
        Me.DialogResult = True
    End Sub


    Private Sub NewOrdine(ByVal sender As Object, ByVal e As Global.System.EventArgs)
        ' Opens the customer order form, with no link to this ticket.
        Call GarroNor.ALRINO.FormGestioneOrdiniCliente(0, "A")
    End Sub

    Private Sub NewIntervento(ByVal sender As Object, ByVal e As Global.System.EventArgs)
        ' Opens the service intervention form.
        Call GarroNor.ALRINO.FormGestioneInterventi(0)
    End Sub


    Private Sub NewDifetto(ByVal sender As Object, ByVal e As Global.System.EventArgs)
        ' Opens the defect sheet modally, so this window waits until it closes.
        Dim wDifetto As New DefectManagementWindow("", True)
        wDifetto.ShowDialog()
    End Sub


    ''' <summary>
    ''' The window is disabled during the save and then restored to its earlier state. The key must
    ''' be bound first because AssociaControlli builds ClsObj from KeyList.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim enabledOLD As Boolean = Me.IsEnabled
        Me.IsEnabled = False

        Call AssociaControlliKey(Global.ClsB_Base.Global.GlobalIOMode.Bind2Cls)
        FSave = AssociaControlli(Global.ClsB_Base.Global.GlobalIOMode.Bind2Cls, ChiediConferma)

        Me.IsEnabled = enabledOLD
    End Function


    Public Function FPrint() As Boolean
        '*** Per Stampare Devo prima salvare
        If FSave(IsInsert) = True Then
            ' Prints the just-saved record with the "Base" layout.
            Call ClsObj.Print("Base", "", Nothing, Nothing)
            FPrint = True
        Else
            Exit Function
        End If

    End Function


End Class
