' Edits one chart-of-accounts record, identified by a key code, in a window whose controls are
' copied to and from a Conti object in both directions through BindControl. The Loaded handler
' wires the menu bar and list view events, fills the combo boxes and link tables, and then calls
' AssociaControlli in output mode, which creates ClsObj. Every later handler works on that object.
' Saving runs FSave, then AssociaControlliKey and AssociaControlli in input mode, which ask for
' confirmation and call Conti.Salva. Rows of the cost-centre split table are edited one at a time
' in a modal CONT01CD_WPF window, and the window closes by setting DialogResult.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35

Imports LormeTo
Imports LormeTo.Gea
Imports ClsB_BaseUC
Imports GarroNor
Imports GarroNor.GeaForm
Imports GarroNor.ALRINO

Public Class AccountEditWindow

    ''' <summary>
    ''' The key is sent to TxtCod on load and read back from it on save or delete only in insert
    ''' mode. The Conti constructors and Elimina use it to find the record.
    ''' </summary>
    Private KeyCod As String
    Private IsInsert As Boolean
    ''' <summary>
    ''' Stays Nothing until AssociaControlli runs in output mode near the end of Loaded, and is
    ''' replaced by a fresh instance on every output pass and in EliminaRecord.
    ''' </summary>
    Private ClsObj As Conti

    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    '-----------------------------
    ' Inizializza le variabili del programma
    '-----------------------------
    Private Sub CONT01_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'Stabilisce cosa deve essere caricato e mette il titolo alla finestra
        SetWindow(Me, "Gestione Piano dei Conti")
        VerificaCodiceIdentificazione()

        'Disabilita le voci di menu non previste e collega le function (Deve stare prima della lettura informazioni)
        UC_MenuBar.SetControl(IsInsert, New Conti("", Nothing, False, Nothing))
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        'Linka le funzioni alla Tabella riparizione per DALRIVIK (Devono stare prima della lettura informazioni)
        AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement
        'Crea le combobox
        SetComboBox_TipologiaConto(ComboTipologia)
        SetComboBox_Esenzione(ComboEsenz)
        'Crea le link tables
        SetLinkTables(LinkTableCEE_D, GEA_SetLinkTable.PianoCEE, "Conto CEE Dare")
        SetLinkTables(LinkTableCEE_A, GEA_SetLinkTable.PianoCEE, "Conto CEE Avere")

        ' The tooltip is set only when the global tooltip option is on.
        If [Global].GetGBL_MSG_TOOLTIP_SHOW Then
            UC_ListWiew.ToolTip = "La ripartizione per Centro di Costo permette di estrarre un bilancio personalizzato per DALRIVIK" & vbCrLf & _
                                  "Tutte le voci saranno ripartite per i DALRIVIK indicati in tabella secondo la percentuale indicata" & vbCrLf & _
                                  "Se la tabella non viene inserita, la ripartizione avviene in egual misura per tutti i DALRIVIK dell'azienda"
        End If

        'Associa i controlli con i dati
        AssociaControlliKey(GlobalIOMode.IOM_OUTPUT)
        AssociaControlli(GlobalIOMode.IOM_OUTPUT)

        'Abilita il controllo della chiave
        If Not IsInsert Then PanelKey.IsEnabled = False

        ' When the form name has no permission, only the OK button is hidden.
        If Not ClsB_Base.Form.IsFormPermit(Me.Name, "") Then btnOk.Visibility = Visibility.Hidden

    End Sub

    '-----------------------------
    ' Attivazione della gestione per la Listview della Centri di costo di ripartizione
    '-----------------------------
    Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)
        ' Acts as a re-entrancy guard. The flag is cleared while the modal row editor is open, so
        ' click events raised meanwhile return at once. Exceptions are caught inside
        ' ListView_Row_KeyManagement, so the flag is restored.
        If Not ClsObj.ListView_Row_EventRowClickEnabled Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ListView_Row_KeyManagement(GlobalManagementFunction.GMF_SELECTION, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub

    '-----------------------------
    ' Gestione del singolo record in tabella (inserimento / modifica /cancellazione )
    '-----------------------------
    Sub ListView_Row_KeyManagement(ByVal Funct As GlobalManagementFunction, ByVal Riga As String)
        Try
            ' Row events can arrive before Loaded has created ClsObj, and this check ignores them.
            If ClsObj Is Nothing Then Exit Sub
            'Inizializza la variabile che deve contenere la riga
            If Funct = GlobalManagementFunction.GMF_INSERT Then
                ClsObj.RipXCDC_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.RipXCDC_Current)
            End If

            Dim FlagAnnullaRec As Boolean = False
            Dim FlagRiesciInsert As Boolean = False

            ' FlagRiesciInsert marks an edit of an existing row. If that edit is cancelled, the
            ' method leaves without touching the list. For an insert, or a selection past the end,
            ' the cancelled row is first added and then deleted again at the second
            ' Load_WpfListView_RowManagement call.
            If Funct = GlobalManagementFunction.GMF_SELECTION Then FlagRiesciInsert = True

            'Verifica se gestisce un record esistente o no
            Select Case Funct
                Case GlobalManagementFunction.GMF_SELECTION, GlobalManagementFunction.GMF_INSERT
                    ' Example: with 3 rows and Riga "4", the click lands past the last row. It is
                    ' handled as a new default row, so the else branch's early exit does not
                    ' apply.
                    If Conv(Riga, VariantType.Integer) > ClsObj.RipXCDCs.Count Then
                        ClsObj.RipXCDC_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.RipXCDC_Current)
                        FlagRiesciInsert = False
                    ElseIf Funct = GlobalManagementFunction.GMF_SELECTION Then
                        ClsObj.RipXCDC_Current = ClsObj.RipXCDCs.Item(Conv(Riga, VariantType.Integer))
                    End If

                    ' The owner is dimmed while the modal editor is open. Opacity is reset on
                    ' confirm, cancel and the exception path.
                    Me.Opacity = 0.5
                    Dim Fn As New CONT01CD_WPF
                    Fn.Riga = ClsObj.RipXCDC_Current
                    Fn.Owner = Me

                    ' ShowDialog can return Nothing, and GetValueOrDefault treats that the same as
                    ' a cancel.
                    Dim Esito As Nullable(Of Boolean) = Fn.ShowDialog()
                    If Esito.GetValueOrDefault() Then
                        ClsObj.RipXCDC_Current = Fn.Riga
                    Else
                        Me.Opacity = 1
                        FlagAnnullaRec = True
                        'Se l'operazione corrente è un insert cancella il record inserito e termina
                        If FlagRiesciInsert Then Exit Sub
                    End If
                    Me.Opacity = 1
            End Select

            ' Funct values other than selection and insert skip the dialog and pass straight
            ' through with the current row.
            ClsObj.RipXCDCs = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.RipXCDCs, ClsObj.RipXCDC_Current)

            'Nel caso di inserimento risultato da annullare
            If FlagAnnullaRec Then ClsObj.RipXCDCs = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.GMF_DELETE, Riga, ClsObj.RipXCDCs, ClsObj.RipXCDC_Current)
            ClsObj.RefreshListView_RipXCDC(True)

        Catch ex As Exception
            Me.Opacity = 1
            Wpf_MessageBox(ex.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click()
        ' Setting DialogResult closes this modal window, and its ShowDialog returns False.
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If Not FSave() Then Exit Sub
        Me.DialogResult = True
    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' An empty code is rejected before the window is disabled or any data is read.
        If Conv(TxtCod.Text, VariantType.String) = "" Then
            Wpf_MessageBox("Inserire il codice del conto")
            Return False
        End If

        ' The window is disabled while binding and saving, then set back to its previous state
        ' rather than forced to enabled.
        Dim OldEnabled As Boolean = Me.IsEnabled
        Me.IsEnabled = False
        AssociaControlliKey(GlobalIOMode.IOM_INPUT)
        Dim Esito As Boolean = AssociaControlli(GlobalIOMode.IOM_INPUT, ChiediConferma)
        Me.IsEnabled = OldEnabled
        Return Esito
    End Function

    Sub AssociaControlliKey(ByVal Direction As ClsB_Base.[Global].GlobalIOMode)
        ' The key is always shown, but is read back only when inserting, because the key panel is
        ' disabled when editing an existing record.
        Dim FlagKey As Boolean = (Direction = GlobalIOMode.IOM_OUTPUT) Or IsInsert
        If FlagKey Then Call BindControl(Direction, KeyCod, TxtCod)
    End Sub

    Function AssociaControlli(ByVal Direction As ClsB_Base.[Global].GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        'Init clsobj con i dati del record
        If Direction = GlobalIOMode.IOM_OUTPUT Then ClsObj = New Conti(KeyCod, Nothing, False, Nothing, UC_ListWiew)

        'Pone la conferma dell'aggiornamento
        If Direction = GlobalIOMode.IOM_INPUT Then
            ' Tmp is used only to check whether the key already exists, so the prompt can become
            ' an overwrite warning.
            Dim Tmp As New Conti(KeyCod, Nothing, False, Nothing)
            If ChiediConferma Then
                Dim Msg As String = Traduci("Si vuole salvare la registrazione ?")
                If IsInsert Then
                    If Tmp.Exist Then
                        Msg = ""
                        Msg &= Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(KeyCod, VariantType.String) & vbCrLf
                        Msg &= Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                ' The second button, No, is the default. Any answer other than Yes returns False
                ' before anything is read or saved. When ChiediConferma is False the whole prompt
                ' is skipped.
                If Not Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then Return False
            End If
        End If

        'Dati generali
        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbCrLf & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"
        ' One list serves load and save, so the fields, lengths and column names stay the same in
        ' both directions. A field added here is handled both ways.
        Call BindControl(Direction, ClsObj.Descr, TxtDescri, 30, "", "PC_DESCR")
        Call BindControl(Direction, ClsObj.DescrAgg, TxtDesAgg, 30, "", "PC_DESCRAGG")
        Call BindControl(Direction, ClsObj.Tipologia, ComboTipologia, 15, "", "PC_TIPOLOGIA")
        Call BindControl(Direction, ClsObj.PercIva, TextPercIVA, 0, "", "PC_PERCIVA")
        Call BindControl(Direction, ClsObj.PercInded, TextPercInded, 0, "", "PC_PERCINDED")
        Call BindControl(Direction, ClsObj.Esenz, ComboEsenz, 3, "", "PC_ESENZ")
        Call BindControl(Direction, ClsObj.NonAttivo, ChkNonAttivo, 0, "", "PC_NONATTIVO")
        Call BindControl(Direction, ClsObj.Attivita, ChkAttivita, 0, "", "PC_ATTIVITA")
        Call BindControl(Direction, ClsObj.Passivita, ChkPassivita, 0, "", "PC_PASSIVITA")
        Call BindControl(Direction, ClsObj.Costo, ChkCosto, 0, "", "PC_COSTO")
        Call BindControl(Direction, ClsObj.Ricavo, ChkRicavo, 0, "", "PC_RICAVO")
        Call BindControl(Direction, ClsObj.CODCEE_D, LinkTableCEE_D, 0, "", "PC_CODCEE_D")
        Call BindControl(Direction, ClsObj.CODCEE_A, LinkTableCEE_A, 0, "", "PC_CODCEE_A")

        'Aggiorna il file
        If Direction = GlobalIOMode.IOM_INPUT Then
            ' Salva returns a positive number on failure. Returning False then keeps the window
            ' open, because btnOk_Click sets DialogResult only on success.
            Dim ReturnValue As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String), True)
            If ReturnValue > 0 Then
                Return False
            End If
        End If

        'Aggiorna le linked table
        UC_MenuBar.SetClsLink(ClsObj)

        'Esci
        Return True
    End Function

    Function FPrint() As Boolean
        ' Printing saves first, asking only in insert mode, and prints only if that save succeeds.
        If FSave(IsInsert) Then
            ClsObj.Print()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The key is read back from TxtCod only in insert mode. A fresh Conti is then built, replacing
    ''' ClsObj, and the record is deleted by key. A positive error code shows the error and leaves
    ''' the window open.
    ''' </summary>
    Sub EliminaRecord()
        Dim Err As Integer

        AssociaControlliKey(GlobalIOMode.IOM_INPUT)
        ClsObj = New Conti(KeyCod, Nothing, False, Nothing)
        Err = ClsObj.Elimina(KeyCod)
        If Err > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        Else
            Me.DialogResult = True
        End If
    End Sub

End Class
