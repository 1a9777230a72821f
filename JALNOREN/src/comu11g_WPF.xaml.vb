Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports ClsB_Base
Imports System.Xaml
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class CommunicationWindow

#Region "Membri Privati"

    ''' <summary>
    ''' Key of the record. On Output, AssociaControlliKey overwrites it with the values on screen,
    ''' and save and delete then work on that key.
    ''' </summary>
    Private KeyList As Comunicazioni_Chiave
    Private IsInsert As Boolean      'vero se Inserimento

#Region "Proprietà dell'Oggetto"
    Private ClsObj As Comunicazioni

#End Region

#End Region

#Region "Inizializza componenti"
    Public Sub New(ByVal iKeyList As Comunicazioni_Chiave, ByVal iIsInsert As Boolean)
        InitializeComponent()

        'inizializza chiave globale
        KeyList = iKeyList
        ' Insert mode enables the key panel, hides Elimina, rebuilds ClsObj before saving and adds
        ' the overwrite warning.
        IsInsert = iIsInsert
    End Sub


#End Region

#Region "Inizializza form"
    Private Sub COMU11G_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'setta la window
        GlobalF35.SetWindow(Me, "Gestione Comunicazioni")

        'setta flag per verificare la congruenza del codice identificazione
        GeaForm.VerificaCodiceIdentificazione(False)

        'setto il control per zoom
        UC_MenuBarPopup.SetControl()

        'handler per il salvataggio
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        ' The popup bar's save and exit use the same handlers as the menu, so both paths behave
        ' alike.
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        'crea barra menu
        CreaBarraMenu()


        'CONTROL DA BINDARE : escludere tutte le select di campo solo verifica
        ' COMBO per canale
        GEA.SetComboBox_CanaleTX(ComboCanale)

        'link su tabelle
        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag)
        ALRINO.SetLinkTables(LinkTableArt, GEA_SetLinkTable.Magaz)


        'associa controlli
        AssociaControlliKey([Global].GlobalIOMode.Input)

        AssociaControlli([Global].GlobalIOMode.Input)

        'se non è inserimento disabilito i dati di chiave
        If Not IsInsert Then
            ' When editing, the key stays locked so a save cannot move the record to another key.
            ' ModKey is the only way to unlock it.
            PanelKey.IsEnabled = False
        End If


        ' Last-change date and operator are display only. AssociaControlli reads them in but never
        ' writes them back.
        DataUltMod.IsEnabled = False
        TxtOper.IsEnabled = False

        'verifica se l utente reale ha diritto a modificare
        If Not Form.IsFormPermit(Name) Then
            UC_MenuBarPopup.BtnOK.Visibility = Visibility.Hidden
        End If

    End Sub

    'Menu Special
    Public Sub CreaBarraMenu()

        ' Clearing first means calling this again rebuilds the menu without duplicate items.
        MenuPrinc.Items.Clear()


        'determina se il Form è inserimento o modifica e in quest'ultimo caso verifica la disponibilità della chiave    
        Dim IsGestManut As Boolean = True

        'Creo l'item principale
        Dim MenuItemPule As MenuItem = GlobalF35.Wpf_SetMenuItem("Comandi")

        If Form.IsFormPermit(Name) Then 'verifica se l utente reale ha diritto a modificare
            'Primo tasto Salva
            MenuItemPule.Items.Add(GlobalF35.Wpf_SetMenuItem("Salva", AddressOf btnOk_Click, "save.png"))

            'Secondo tasto Elimina (solo se non è inserimento)
            If Not IsInsert Then
                ' Elimina needs an existing record, so it is never offered during insert.
                MenuItemPule.Items.Add(GlobalF35.Wpf_SetMenuItem("Elimina", AddressOf EliminaRecord, "Delete.png"))
            End If
        End If

        MenuItemPule.Items.Add(New Separator())

        MenuItemPule.Items.Add(GlobalF35.Wpf_SetMenuItem(ToDoList.GBL_MSG_TODOLIST, AddressOf ToDoList.ViewToDoList, "TODO.png"))

        'Help
        MenuItemPule.Items.Add(GlobalF35.Wpf_SetMenuItem("Guida",
                                                         AddressOf [Global].Help,
                                                         "help.png",
                                                         "",
                                                         Sub() [Global].Help(),
                                                         Me, "F1"))

        MenuItemPule.Items.Add(New Separator())

        'Quarto tasto esci
        MenuItemPule.Items.Add(GlobalF35.Wpf_SetMenuItem("Esci", AddressOf btnCancel_Click, "exit.png", "", Sub() btnCancel_Click(), Me, "ESC"))

        'Aggiungi i menu create al menu principale
        MenuPrinc.Items.Add(MenuItemPule)

    End Sub


    Public Sub ModKey()
        PanelKey.IsEnabled = True
    End Sub
#End Region

#Region "DML Chiave"
    'Chiave multipla
    Public Sub AssociaControlliKey(ByVal Direction As [Global].GlobalIOMode)

        'carico i valori dalla chiave letta (se direction=Input) o ne rileggo i controlli a video (se direction=Output)
        If Direction = [Global].GlobalIOMode.Input Or IsInsert Then
            Dim DefaultObj As New Comunicazioni(New Comunicazioni_Chiave, Nothing)
            DefaultObj.SetDefaultListaChiavi()

            '/*** Canale e' solo un bind
            [Global].BindControl(Direction, KeyList.Canale, ComboCanale, 3, "", "LG_CANALE")

            '/*** Indirizzo Dest e' solo un bind
            [Global].BindControl(Direction, KeyList.IndirizzoDest, TxtIndirizzoDest, 50, "", "LG_INDIRIZZODEST")

            '/*** Oggetto e' solo un bind
            [Global].BindControl(Direction, KeyList.Oggetto, TxtOggetto, 50, "", "LG_OGGETTO")

            '/*** DataCom e' solo un bind
            [Global].BindControl(Direction, KeyList.DataCom, UC_Data, 0, "", "LG_DATACOM")

        End If

    End Sub

#End Region

#Region "DML Tabella"
    ''' <summary>
    ''' Returns False when the user declines the prompt or the save fails, and the window then stays
    ''' open.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As [Global].GlobalIOMode) As Boolean

        ' In insert mode, Output also rebuilds the object from KeyList, so Exist checks the key
        ' just typed. In edit mode the object loaded on Input is kept.
        If Direction = [Global].GlobalIOMode.Input Or IsInsert Then
            'creo un nuovo oggetto
            ClsObj = New Comunicazioni(KeyList, Nothing)
        End If

        'Prima di fare una write mostra un messaggio per conferma
        If Direction = [Global].GlobalIOMode.Output Then
            Dim Allarme As String

            'Scrive un prompt
            Allarme = [Global].Traduci("Si vuole salvare la registrazione ?")

            'Se inserimento e trova il record, modifica l'allarme
            If IsInsert Then
                ' The overwrite warning appears only in insert mode, when a record with the same
                ' key is already stored.
                If ClsObj.Exist Then
                    Allarme = ""
                    Allarme &= [Global].Traduci("Attenzione !!") & " " & [Global].Traduci("Esiste già una registrazione con lo stesso codice o chiave") & vbCrLf
                    Allarme &= [Global].Traduci("Si vuole sovrascrivere ?")
                End If
            End If

            'Prompt all'utente per sapere se uscire
            If GlobalF35.Wpf_MessageBox(Allarme, "Gestione comunicazioni", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> Forms.DialogResult.Yes Then
                Return False
            End If
        End If

        'CONTROL DA BINDARE

        '/*** CliFor questo è bindato con la tabella della gestione anagrafiche
        ' select con link tabella
        [Global].BindControl(Direction, ClsObj.CliFor, LinkTableCliFor, 5, "", "LG_CLIFOR")

        '/*** CodArt ***questo è bindato con la tabella degli articoli
        [Global].BindControl(Direction, ClsObj.CodArt, LinkTableArt, 18, "", "LG_CODART")

        '/*** Note e' solo un bind
        [Global].BindControl(Direction, ClsObj.Note, TextNote, 0, "", "LG_NOTE")

        ' These fields are bound only on Input because they are never saved from the screen.
        If Direction = [Global].GlobalIOMode.Input Then
            '/*** DataUltMod e' solo un bind    
            ' e' disabled quindi in questo caso fa solo output
            [Global].BindControl(Direction, ClsObj.DataUltMod, DataUltMod, 0, "", "")

            '/*** Operatore e' solo un bind  
            ' e' disabled quindi in questo caso fa solo output
            [Global].BindControl(Direction, ClsObj.Operatore, TxtOper, 0, "", "")
        End If

        'Aggiorno se e' in modalita' output
        If Direction = [Global].GlobalIOMode.Output Then
            'Aggiorno (omette Transazione)
            If ClsObj.Salva(True) > 0 Then
                ' Salva reports failure with a value above zero, and the window stays open.
                Return False
            End If
        End If

        Return True

    End Function
#End Region

#Region "Elimina Record"
    Public Sub EliminaRecord()

        'e' multipla e solo se chiave multipla
        AssociaControlliKey([Global].GlobalIOMode.Output)

        'Prompt all'utente per sapere se uscire
        If GlobalF35.Wpf_MessageBox("Si vuole eliminare la registrazione ?", Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Forms.DialogResult.Yes Then


            ' A new object is built from KeyList, so the delete uses the key read from screen, not
            ' the ClsObj field, which this local hides.
            Dim ClsObj As New Comunicazioni(KeyList, Nothing)

            ' effettua la Delete logica dell'elemento selezionato
            Dim RetVal As Integer = ClsObj.Elimina()

            ' Only a value above zero counts as an error. Zero or below closes the dialog as a
            ' success.
            If RetVal > 0 Then
                'c'e' stato un errore
                ClsObj.WPF_VisuaErrore()
            Else
                'tutto ok
                DialogResult = True
            End If

        End If
    End Sub

#End Region

#Region "BottoniOKCanc"
    ''' <summary>
    ''' Setting DialogResult closes the window, which must be shown as a dialog.
    ''' </summary>
    Private Sub btnCancel_Click()
        'Chiude la finestra
        DialogResult = False
    End Sub

    ''' <summary>
    ''' The key must be read from screen first, because in insert mode AssociaControlli builds the
    ''' object from KeyList.
    ''' </summary>
    Private Sub btnOk_Click()
        'Aggiorna il database verificando prima i dati chiave
        AssociaControlliKey([Global].GlobalIOMode.Output)

        'Aggiorna
        If Not AssociaControlli([Global].GlobalIOMode.Output) Then Exit Sub

        'Chiude la finestra
        DialogResult = True
    End Sub
#End Region

End Class
