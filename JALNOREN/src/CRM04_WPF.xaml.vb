' A WPF window for viewing, creating, editing, deleting and printing one equipment record, keyed
' by customer code and serial number. The constructor stores the key and the insert flag. The
' Loaded handler wires the menu bars and link tables, then fills the controls through
' AssociaControlliKey and AssociaControlli in the ObjToControl direction. Saving runs the same two
' methods in the ControlToObj direction: it asks for confirmation, saves ClsObj, and may open
' assistance management. Choosing a customer fills the alternate-address combo, and the selected
' entry sets the operating-site code.
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_BaseUC
Imports System.Windows.Markup
Imports Global_ = ClsB_Base.[Global]

''' <summary>
''' Interaction logic for CRM04_WPF.xaml
''' </summary>
Partial Public Class EquipmentWindow


#Region "Variabili"


    'Key List: Chiave del record
    Private KeyList As CRM_Equipment_Chiave
    'IsInsert: se è una nuova registrazione oppure no
    Private IsInsert As Boolean
    'Class Obj: classe della tabella padre
    Private ClsObj As CRM_Equipment

#End Region

#Region "Init Class"


    ''' <summary>
    ''' The constructor only stores the key and the mode; the controls are filled later, in the
    ''' Loaded handler, from KeyList.
    ''' </summary>
    Public Sub New(ByVal iKeyList As CRM_Equipment_Chiave, ByVal iIsInsert As Boolean)

        MyBase.New()

        ' Fase di progettazione richiesta da Progettazione Windows Form.
        InitializeComponent()
        Me.KeyList = iKeyList
        Me.IsInsert = iIsInsert

    End Sub


#End Region

#Region "Init Class"


    Private Sub CRM04_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Gestione Attrezzatura", True, True)

        Call GeaForm.VerificaCodiceIdentificazione(False)

        '*************
        'MENU' 
        '*************
        UC_MenuBar.SetControl(IsInsert, New CRM_Equipment(Nothing, Nothing), False, Nothing, False, True, False, False)

        ' The save, exit, delete and print commands of the main menu bar go to this window's
        ' methods; the popup bar gets only save and exit.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        UC_MenuBarPopup.SetControl(False, False, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Call CreaBarraMenu()

        '*************
        'LINK TABLES 
        '*************
        ALRINO.SetLinkTables(LinkTableCliente, GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        ' Each change of customer code reloads the alternate addresses through CodDestChanged.
        AddHandler LinkTableCliente.CodChanged, AddressOf CodDestChanged
        ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)


        UC_DataGaranzia.EvidenziaScadenza = True
        UC_DataGaranzia_Produttore.EvidenziaScadenza = True


        '*************************
        'ATTACH MODEL KEY CONTROLS
        '*************************
        AssociaControlliKey(Global_.GlobalIOMode.ObjToControl)

        '*************************
        'ATTACH MODEL CONTROLS
        '*************************
        AssociaControlli(Global_.GlobalIOMode.ObjToControl, True)


        ' In edit mode the key panel is locked so the customer and serial cannot change; ModKey is
        ' the method that enables it again.
        If Not IsInsert Then PanelKey.IsEnabled = False

        ' Without write permission, only the popup bar's OK button is hidden.
        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) = False Then Me.UC_MenuBarPopup.BtnOK.Visibility = Windows.Visibility.Hidden

    End Sub

    Public Sub CreaBarraMenu()

        Dim ContextMenu1 As MenuItem

        ' Builds a "Funzioni" menu with one entry that opens assistance management, and appends it
        ' to the main bar.
        ContextMenu1 = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        ContextMenu1.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Assistenza", AddressOf GestioneAssist, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        UC_MenuBar.AddMenu(ContextMenu1)

    End Sub


    Public Sub GestioneAssist()

        If CheckInAssistenza.IsChecked <> True Then

            Global_.Messaggio("Attrezzatura non in assistenza", "", True, False, False)

        Else
            Dim Ass As New Assistenza(Nothing, Nothing)
            'Creo la chiave pr prendere l'assistenza esistente
            Dim AssKey As Assistenza_Chiave
            ' The lookup key comes from the on-screen customer, article and parent serial, not
            ' from the saved object.
            AssKey = Ass.GetAssistKey(LinkTableCliente.TxtCod.Text, LinkTableCodArt.TxtCod.Text, TxtMatricolaPadre.Text)

            ' A key with no CliFor is taken to mean that no assistance record matches those
            ' values.
            If AssKey.CliFor = Nothing Then
                Global_.Messaggio("Assistenza non trovata", "", True, False, False)
            Else
                ALRINO.FormGestioneAssistenze(AssKey)
            End If

        End If

    End Sub


    Public Sub ModKey()
        PanelKey.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Key values flow only when loading or inserting, so in edit mode a ControlToObj call leaves
    ''' KeyList untouched and the stored key cannot change.
    ''' </summary>
    Public Sub AssociaControlliKey(ByVal Direction As Global_.GlobalIOMode)
        Dim KeyObj As New CRM_Equipment(Nothing, Nothing)
        KeyObj.SetDefaultListaChiavi()

        If Direction = Global_.GlobalIOMode.ObjToControl Or IsInsert Then
            Global_.BindControl(Direction, KeyList.CliFor, LinkTableCliente.TxtCod, 5, "", "CRM_CODCLI")
            Global_.BindControl(Direction, KeyList.Matricola, TxtMatricola, 50, "", "CRM_MATRICOLA")
        End If

    End Sub


    ''' <summary>
    ''' Returns True when binding completes, on load as on save. It returns False when Salva reports
    ''' a problem, and also when the user answers No, because Exit Function leaves the default
    ''' False.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As Global_.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean


        '************************
        'SE DEVE CREARE UN NUOVO OGGEtto LO FA ADESSO
        '************************

        If Direction = Global_.GlobalIOMode.ObjToControl Or IsInsert Then
            ' On load or insert, ClsObj is rebuilt from KeyList. In edit mode a save reuses the
            ' object built at load, and the controls' values are written into it.
            ClsObj = New CRM_Equipment(KeyList, Nothing)
        End If

        '************************
        'SE DEVE SALVARE : CONFERMA SALVATAGGIO, VERIFICA CHIAVE, SALVA SU DB
        '************************


        If Direction = Global_.GlobalIOMode.ControlToObj Then

            If ChiediConferma = True Then
                Dim Messaggio As String
                Messaggio = Global_.Traduci("Si vuole salvare la registrazione ?", Global_.GlobalLanguage.Corrente, True, True, False)

                ' When inserting over a key that already exists, the plain question is replaced by
                ' an overwrite warning.
                If IsInsert = True Then
                    If ClsObj.Exist = True Then
                        Messaggio = ""
                        Messaggio &= Global_.Traduci("Attenzione !!", Global_.GlobalLanguage.Corrente, True, True, False) & " " & Global_.Traduci("Esiste già una registrazione con lo stesso codice o chiave", Global_.GlobalLanguage.Corrente, True, True, False) & vbCrLf
                        Messaggio &= Global_.Traduci("Si vuole sovrascrivere ?", Global_.GlobalLanguage.Corrente, True, True, False)
                    End If
                End If

                ' Only Yes goes on to bind and save; any other answer stops here.
                If GlobalF35.Wpf_MessageBox(Messaggio, Title,
                   System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(256, MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes Then
                Else
                    Exit Function
                End If

            End If
        End If

        '************************
        'ASSOCIA I CONTROLLI 
        '************************

        Global_.BindControl(Direction, ClsObj.CodArt, LinkTableCodArt, 18, "", "CRM_CODART")
        ' The same calls serve load and save, and Direction decides which way each value flows. A
        ' field must be bound here to be both shown and stored.
        Global_.BindControl(Direction, ClsObj.CodSedeOp, TxtCodSedeOp, 3, "", "CRM_CODSEDEOP")
        Global_.BindControl(Direction, ClsObj.CodSedeOp_Desc, ComboDest, 30, "", "CRM_CODSEDEOP_DESC")
        Global_.BindControl(Direction, ClsObj.MatricolaPadre, TxtMatricolaPadre, 50, "", "CRM_MATRICOLA_PADRE")
        Global_.BindControl(Direction, ClsObj.DataInst, UC_DataInst, 0, "", "CRM_DATA_INST")
        Global_.BindControl(Direction, ClsObj.Note, TxtNote, 0, "", "CRM_NOTE")
        Global_.BindControl(Direction, ClsObj.Garanzia_DataScad, UC_DataGaranzia, 0, "", "CRM_GARANZIA_DATASCAD")
        Global_.BindControl(Direction, ClsObj.Garanzia_DataScad_Produttore, UC_DataGaranzia_Produttore, 0, "", "CRM_GARANZIA_DATASCAD_PRODUTTORE")
        Global_.BindControl(Direction, ClsObj.InAssistenza, CheckInAssistenza, 0, "", "CRM_ASSISTENZA")
        Global_.BindControl(Direction, ClsObj.ControlloPeriodico, CheckControlloPeriodico, 0, "", "CRM_CONTROLLO_PERIODICO")
        Global_.BindControl(Direction, ClsObj.Controllo_Mesi, TxtControlloMesi, 0, "", "CRM_CONTROLLO_MESI")
        Global_.BindControl(Direction, ClsObj.Controllo_DataScad, UC_DataProxControllo, 0, "", "CRM_CONTROLLO_DATASCAD")

        If Direction = Global_.GlobalIOMode.ControlToObj Then
            '*************************
            'SALVA
            '*************************

            Dim i As Integer
            ' A positive result from Salva is treated as failure, so the caller keeps the window
            ' open. The menu bar's SaltaControlliValidazione flag is passed through to the save.
            i = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing)

            If i > 0 Then
                Return False
            Else

                '####################
                'CONTROLLO SE SEI IN ASSISTENZA E NON C'è IL PREZZO LO POSSO DIRETTAMENTE AGGIUNGERE
                '####################

                If ClsObj.InAssistenza = True Then
                    Dim Ass As New Assistenza(Nothing, Nothing)
                    'Creo la chiave pr prendere l'assistenza esistente
                    Dim AssKey As Assistenza_Chiave
                    ' After a successful save of equipment marked as in assistance, the matching
                    ' assistance record is loaded. If its price is 0, GestioneAssist repeats the
                    ' lookup and opens the record, or reports that none was found.
                    AssKey = Ass.GetAssistKey(LinkTableCliente.TxtCod.Text, LinkTableCodArt.TxtCod.Text, TxtMatricolaPadre.Text)
                    Ass = New Assistenza(AssKey, Nothing)
                    If Ass.Pre.Prezzo = 0 Then
                        GestioneAssist()
                    End If
                End If



            End If

        End If

        ' Every binding, load included, hands the current object to the menu bar.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True

    End Function

    ''' <summary>
    ''' Reads the key from the controls first, which only has effect in insert mode, then deletes by
    ''' KeyList. A positive result shows the object's errors; zero closes the window with
    ''' DialogResult True.
    ''' </summary>
    Public Sub EliminaRecord()
        AssociaControlliKey(Global_.GlobalIOMode.ControlToObj)

        Dim Gl As New CRM_Equipment(KeyList, Nothing)

        'Elimina 
        Dim i As Integer
        i = Gl.Elimina(KeyList)

        If i > 0 Then
            Gl.WPF_VisuaErrore()
        Else
            Me.DialogResult = True

        End If
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' The window closes with True only after a confirmed, successful save; a refusal or a failed
    ''' save leaves it open.
    ''' </summary>
    Private Sub btnOk_Click()
        If FSave() = False Then Exit Sub
        Me.DialogResult = True
    End Sub


    ''' <summary>
    ''' Starts as True. When False, CodDestChanged skips loading the alternate addresses entirely.
    ''' </summary>
    Private _GestioneIndAlt As Boolean = True 'Con false non permette la gestione degli indirizzi alternativi
    Private ElencoIndAlt As Collection
    Private IndAlt As Global_.Global_DatiAnag

#End Region


    Private Sub ComboDest_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboDest.SelectionChanged
        Try
            ' Index 0 is the blank entry that CodDestChanged adds first, so combo index n matches
            ' item n of the 1-based Collection. For example, the third line (index 2) reads
            ' ElencoIndAlt(2).
            Dim Rig As Integer = ComboDest.SelectedIndex

            If Rig = 0 Then
                TxtCodSedeOp.Text = ""
            Else
                TxtCodSedeOp.Text = ElencoIndAlt(Rig).CodSedeOp
                ' An address without a site code cannot be linked. The selection goes back to the
                ' blank entry, which fires this handler again and clears TxtCodSedeOp.
                If TxtCodSedeOp.Text = "" Then
                    ComboDest.SelectedIndex = 0
                    Global_.Messaggio(Global_.Traduci("Attenzione !!", Global_.GlobalLanguage.Corrente, True, True, False) & vbCrLf &
                                      Global_.Traduci("L'asset non sarà agganciato alla sede selezionata perchè questa non è identificata da codice. Se si vuole agganciare correttamente l'asset occorre aprire la scheda cliente ed inserirlo negli indirizzi altenativi.", Global_.GlobalLanguage.Corrente, True, True, False), "", True, False, False)
                End If
            End If

        Catch objException As Exception
            ' Errors here are only written to the log; the user sees nothing.
            Dim Blog As Log = New Log("Errore su Gestione Indirizzi Alternativi (Vedi UC_Documenti_CliFor)", Log.LogType.Errore, "", #1/1/1900#, "")
        End Try

    End Sub


    Sub CodDestChanged(ByVal Cod As String, ByVal DR As DataRow)
        ' When a minimum length is configured, shorter codes are ignored. For example, with a
        ' minimum of 3, "AB" exits and the combo keeps its previous contents.
        If Gea.GBL_MINCAR_ANAG > 0 And Cod.Length < Gea.GBL_MINCAR_ANAG Then Exit Sub
        Dim CliFor As String = ""
        CliFor = Cod

        Try

            If _GestioneIndAlt = True Then

                ' The address controls are hidden first and shown again only inside the loop, so a
                ' customer with no alternate addresses leaves them hidden.
                LabelDest.Visibility = Windows.Visibility.Hidden
                ComboDest.Visibility = Windows.Visibility.Hidden
                TxtCodSedeOp.Visibility = Windows.Visibility.Hidden

                Dim Cli As New Anag(CliFor, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)

                ElencoIndAlt = Cli.IndAlts

                ComboDest.Items.Clear()
                ' The blank first entry keeps combo indices aligned with the 1-based Collection
                ' used in ComboDest_SelectionChanged.
                ComboDest.Items.Add("")

                For i As Integer = 1 To ElencoIndAlt.Count
                    IndAlt = ElencoIndAlt.Item(i).DatiAnag
                    ' Each line shows the site code set to 3 characters by ConvSSFixedLength, then
                    ' the company name, address, town and province in brackets.
                    ComboDest.Items.Add(Global_.ConvSSFixedLength(ElencoIndAlt.Item(i).CodSedeOp, 3, False) & " : " & IndAlt.RagSoc & " " & IndAlt.Indi & " " & IndAlt.Com & " (" & IndAlt.Prov & ")")
                    LabelDest.Visibility = Windows.Visibility.Visible
                    ComboDest.Visibility = Windows.Visibility.Visible
                    TxtCodSedeOp.Visibility = Windows.Visibility.Visible
                Next
            End If


        Catch objException As Exception
            Dim Blog As Log = New Log("Errore su Gestione Indirizzi Alternativi", Log.LogType.Errore, "", #1/1/1900#, "")
        End Try

    End Sub


    ''' <summary>
    ''' The window is disabled during the save, and its previous enabled state is put back
    ''' afterwards. The result is the one returned by AssociaControlli.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        Dim OldEnabled As Boolean
        OldEnabled = Me.IsEnabled


        Me.IsEnabled = False
        ' The key is read first so that, in insert mode, AssociaControlli builds ClsObj from the
        ' key just typed.
        AssociaControlliKey(Global_.GlobalIOMode.ControlToObj)
        FSave = AssociaControlli(Global_.GlobalIOMode.ControlToObj, ChiediConferma)

        Me.IsEnabled = OldEnabled


    End Function


    Public Function FPrint() As Boolean

        ' The save asks for confirmation only in insert mode, and printing happens only if it
        ' succeeds. Otherwise the function returns the default False.
        If FSave(IsInsert) = True Then

            ' ClsObj here is the object the save has just written.
            ClsObj.Print("Base", "", Nothing, Nothing)

            Return True
        End If

    End Function

End Class
