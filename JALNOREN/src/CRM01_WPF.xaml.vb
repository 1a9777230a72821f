Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor
Imports System.Windows.Input

Partial Public Class ContactWindow

#Region " Routines Generate da routine 'Form Gestione' "
    Private KeyList As CRM_Contatti_Chiave
    Private IsInsert As Boolean
    Private ClsObj As CRM_Contatti

    Public Sub New(ByVal iKeyList As CRM_Contatti_Chiave, ByVal iIsInsert As Boolean)

        InitializeComponent()

        KeyList = iKeyList
        IsInsert = iIsInsert

    End Sub

    Private Sub CRM01_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' ---- Routine generata da " Form Gestione "
        Call GlobalF35.SetWindow(Me, "Gestione Contatti", True, True)

        Call GeaForm.VerificaCodiceIdentificazione()

        Call UC_MenuBar.SetControl(IsInsert, New CRM_Contatti(Nothing, Nothing))
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click   ' Dichiara FSave come gestore dell'evento Pulsante Salva
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click ' Dichiara FExit come gestore dell'evento Pulsante Esci
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord  ' Dichiara FDelete come gestore dell'evento Pulsante Elimina
        ' The handler wraps FPrint in a lambda, and its Boolean result is discarded.
        AddHandler UC_MenuBar.FPrint, Function() FPrint() ' DichIara FPrint come gestore dell'evento Pulsante Stampa

        Call UC_MenuBarPopup.SetControl()
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click   ' Dichiara FSave come gestore dell'evento Pulsante Salva
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click ' Dichiara FExit come gestore dell'evento Pulsante Esci

        Call CreaBarraMenu()

        ' ---- Riempo le combo
        Call ALRINO.SetLinkTables(LinkTableCliente, GEA_SetLinkTable.Anag, "Cliente", "")

        Call Gea.SetComboBox_CRM_TIPOCONTATTO(ComboTipoContCRM)

        SuperTextEmail.SetControl(UCWPF_SuperText.TypeOfText.EmailAddress, "EMail")

        Call Gea.SetComboBox_Dipendente(ComboDipendente)

        ' The key must be bound first, because AssociaControlli builds ClsObj from KeyList.
        Call AssociaControlliKey([Global].GlobalIOMode.OUT)
        Call AssociaControlli([Global].GlobalIOMode.OUT)

        If Not IsInsert Then
            ' In edit mode the key fields are locked, matching AssociaControlliKey, which does
            ' not read them back.
            PanelKey.IsEnabled = False
        End If

        ' ------ Disabilito tutti quei controlli che non vanno modificati a mano
        DataUltMod.IsEnabled = False

        ' Aggiunte da Popup
        If Not Form.IsFormPermit(Me.Name) Then
            ' Without form permission, the popup bar's OK button is hidden.
            UC_MenuBarPopup.BtnOK.Visibility = Visibility.Hidden
        End If


    End Sub

    Sub CreaBarraMenu()

        Dim vIsEnabled As Boolean = True

        Dim MI_Funzioni As MenuItem

        ' --------------------------------
        ' Routine generata da Oggetto MenuBar

        ' ------ Oggetto di Gestione MenuBar
        MI_Funzioni = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing)

        ' ------ Aggiungo le sottovoci
        ' -----------------------------------------------------------------------------------------------------
        ' Routines generate da ClsDBLink
        MI_Funzioni.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta su Calendario di Windows", AddressOf InserisciCalendario, "Calendar.png"))

        UC_MenuBar.AddMenu(MI_Funzioni)

    End Sub

    Public Sub ModKey()
        PanelKey.IsEnabled = True
    End Sub

    Public Sub AssociaControlliKey(Direction As [Global].GlobalIOMode)

        ' In edit mode with IN nothing is read back, so KeyList keeps the key passed to the
        ' constructor even if ModKey reopened the panel.
        If Direction = [Global].GlobalIOMode.OUT Or IsInsert Then
            ' ----- Faccio uscire i dati con la key a Vuoto o Zero, solamente se sono in fase di inserimento
            Dim OBJ As CRM_Contatti = New CRM_Contatti(New CRM_Contatti_Chiave, Nothing)

            Call OBJ.SetDefaultListaChiavi()

            Call [Global].BindControl(Direction, KeyList.CliFor, LinkTableCliente.TxtCod, 5, , "CRM_CODCLI")
            Call [Global].BindControl(Direction, KeyList.NomeContatto, TxtContatto, 30, , "CRM_NOMECONTATTO")

            Call [Global].BindControl(Direction, KeyList.Data, UC_DataApp, 0, , "CRM_DATA")
            ' ------ Ora: non è una key ma viene utilizzata per l'inserimento, per cui inserisco il controllo qui
            If Direction = [Global].GlobalIOMode.OUT Then
                UC_OraApp.DateTimeValue = [Global].ConvSO(KeyList.Ora)
            Else
                KeyList.Ora = [Global].ConvOS(UC_OraApp.DateTimeValue)
            End If

            UC_DataApp.ToolTip = "Data e Ora in cui è avvenuto il contatto"
            UC_OraApp.ToolTip = "Data e Ora in cui è avvenuto il contatto"

        End If

    End Sub

    Public Function AssociaControlli(Direction As [Global].GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean
        ' ----------------------------- AVVERTENZA . QUESTA ROUTINE RIPORTA AUTOMATICAMENTE I VALORI SUL DB
        '
        '                               SE C'E' IL LINK TABLE (di solito Cliente) ATTENZIONE A RIPORTARE BENE LA KEY
        '											                               DI PUNTAMENTO

        Dim MessToShow As String
        Dim ContinuaSalvataggio As Boolean

#Region "Controlli ed Escape"
        ' ------------------------  CONTROLLI SULLA VALIDITA' DEi DATI INSERITI 
        '
        '                                IN CASO DI INSERIMENTO CON LO STESSO CODICE , CERCA DI INDIVIDUARLO ANCHE CON LA KEY REDEFINED FORZATA CON GLI STESSI VALORI DELLA NUOVA REGISTRAZIONE 
        '
        If Direction = [Global].GlobalIOMode.OUT Or IsInsert Then
            ' ClsObj is rebuilt from KeyList only on load or on insert. In edit mode a save
            ' reuses the instance made at load, so the record it points to cannot change.
            ClsObj = New CRM_Contatti(KeyList, Nothing)
            If IsInsert Then
                Dim CodDipeWindows As String
                CodDipeWindows = Gea.GetCodDipeFromUtenteWindows()
                ' On insert the logged Windows user becomes the default employee. On save, the
                ' combo binding below overwrites this with the chosen value.
                If CodDipeWindows <> "" Then
                    ClsObj.Dipendente = Gea.GetCodDipeFromUtenteWindows_NomeOperatore  'Devo mettere il Nome perchè la procedura si aspetta il nome del Dipe, e non il Codice
                End If
            End If
        End If

        ' With ChiediConferma False, the existence check is skipped along with the question,
        ' so an insert over an existing key goes straight to Salva.
        If Direction = [Global].GlobalIOMode.IN Then
            If ChiediConferma Then
                MessToShow = [Global].Traduci("Si vuole salvare la registrazione ?")

                If IsInsert Then
                    If ClsObj.Exist Then
                        MessToShow = ""
                        MessToShow &= [Global].Traduci("Attenzione !!") & " " & [Global].Traduci("Esiste già una registrazione con lo stesso codice o chiave") & vbCrLf
                        MessToShow &= [Global].Traduci("Si vuole sovrascrivere ?")
                    End If
                End If

                ' Answering No leaves the function with its default False, so btnOk_Click
                ' keeps the window open and nothing is saved.
                ContinuaSalvataggio = (GlobalF35.Wpf_MessageBox(MessToShow, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = System.Windows.Forms.DialogResult.Yes)
                If Not ContinuaSalvataggio Then
                    Exit Function
                End If
            End If
        End If
#End Region

#Region "Controlli standard (Origine usata"

        Call [Global].BindControl(Direction, ClsObj.Dipendente, ComboDipendente, 0, , "CRM_DIPENDENTE")

#End Region

#Region "Controlli da modificare da qui"

        ' --------------------------------------------- Dal DB  --> Alla Form
        ' --------------------------------------------- Dalla Form --> Al Db

        Call [Global].BindControl(Direction, ClsObj.TipoCont, ComboTipoContCRM, 5, , "CRM_TIPOCONT")
        Call [Global].BindControl(Direction, ClsObj.Tel, TxtTelefono, 30, , "CRM_TEL")
        Call [Global].BindControl(Direction, ClsObj.TelCell, TxtCell, 30, , "CRM_TELCELL")
        Call [Global].BindControl(Direction, ClsObj.Email, SuperTextEmail, 90, , "CRM_EMAIL")

        Call [Global].BindControl(Direction, ClsObj.Ricontattare, CheckBoxContattare, 0, , "CRM_RICONTATTARE")
        Call [Global].BindControl(Direction, ClsObj.Sede, TxtSede, 0, , "CRM_SEDE")

        Call [Global].BindControl(Direction, ClsObj.Note_Pre, TxtNotePre, 0, , "CRM_NOTE_PRE")
        Call [Global].BindControl(Direction, ClsObj.Note_Post, TxtNotePost, 0, , "CRM_NOTE_POST")

        ' The last-modified date is only shown. Its control is disabled and never written back
        ' from the form.
        If Direction = [Global].GlobalIOMode.OUT Then
            Call [Global].BindControl(Direction, ClsObj.DataUltMod, DataUltMod, 0, , "Data in cui è avvenuta l'ultima modifica della registrazione")
        End If

#End Region

#Region "Controlli disabilitare"

        ' ------ Controllo generale che non esca nessuna eccezione
        If Direction = [Global].GlobalIOMode.IN Then
            ' Only an error count above zero aborts. Zero or a negative value falls through
            ' and reports success.
            Dim Errore As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing)
            If Errore > 0 Then
                Return False
            End If
        End If

        ' This runs only after a load or a successful save, so a failed save never hands the
        ' menu bar an unsaved object.
        Call UC_MenuBar.SetClsLink(ClsObj)

        Return True

#End Region

    End Function


    Public Sub EliminaRecord()

        ' This reads the key controls only on insert. In edit mode the record deleted is the
        ' one the window was opened with.
        Call AssociaControlliKey([Global].GlobalIOMode.IN)
        Dim ClsObj As CRM_Contatti = New CRM_Contatti(KeyList, Nothing)
        Dim Errore As Integer = ClsObj.Elimina(KeyList)
        If Errore > 0 Then
            Call ClsObj.WPF_VisuaErrore()
        Else
            ' A failed delete leaves the window open. Success closes it with True.
            Me.DialogResult = True
        End If

    End Sub

#Region "Funzioni e routine standard per la gestione delle form"

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()

        If Not FSave() Then Exit Sub
        Me.DialogResult = True

    End Sub

    ''' <summary>
    ''' Routine che salva il record SENZA chiudere la maschera
    ''' </summary>
    ''' <returns>bool che indica se è andato a buon fine. True=salvato, False=Errore</returns>
    ''' <remarks></remarks>
    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean

        Dim vEnabled As Boolean

        ' The window is disabled during save so Save or Print cannot start a second save. The
        ' earlier state is restored rather than forced to True.
        vEnabled = IsEnabled
        IsEnabled = False

        ' The key is read before AssociaControlli, since on insert ClsObj is created from
        ' KeyList.
        Call AssociaControlliKey([Global].GlobalIOMode.IN)
        FSave = AssociaControlli([Global].GlobalIOMode.IN, ChiediConferma)

        IsEnabled = vEnabled

    End Function

#End Region

    Public Function FPrint() As Boolean

        ' Print saves first (asking only in insert mode), because it prints the ClsObj left by
        ' that save. If the save fails, FPrint returns False and nothing prints.
        If FSave(IsInsert) Then
            Call ClsObj.Print("Base", "", Nothing, Nothing)
            FPrint = True
        Else
            Exit Function
        End If
    End Function


    Public Sub InserisciCalendario()

        ' As with printing, the calendar export uses the record just saved, and nothing is
        ' exported if the save fails.
        If FSave(False) Then
            Call ClsObj.InserisciSuCalendario("I")
        Else
            Exit Sub
        End If

    End Sub

#End Region

End Class
