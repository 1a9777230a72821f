' Edit dialog for a single LormeTo.Progetti record. It is opened with a key code and a flag that
' says whether a new record is being inserted. On load it routes the menu bar commands to the
' local save, exit, delete and print routines and fills the lookup controls. It then copies the
' record into the controls by running AssociaControlliKey and AssociaControlli in input mode.
' Saving runs the same two routines in DB mode, which copy control values back, ask for
' confirmation and call Salva on the object built at load time; the dialog closes with
' DialogResult True after a successful save or delete and False on exit.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base.Global
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Partial Public Class ProjectWindow
#Region " Dichiarazione Variabili Interne di Classe "
    '---------------------------------------------------------------------------------------------
    ' Dichiarazione Variabili Interne di Classe
    '---------------------------------------------------------------------------------------------
    Private KeyCod As String
    ''' <summary>
    ''' True when the window creates a new record; it unlocks the key panel and makes the DB
    ''' direction bind the code from TxtCod again.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Record object created during the input-mode pass at load and reused for saving and printing;
    ''' EliminaRecord replaces it with a fresh instance.
    ''' </summary>
    Private ClsObj As LormeTo.Progetti
#End Region

#Region " Inizializzazione / Load / Caricamento Iniziale Form "
    '---------------------------------------------------------------------------------------------
    ' Inizializza Nuova Form
    '---------------------------------------------------------------------------------------------
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub
    '---------------------------------------------------------------------------------------------
    ' Formload 
    '---------------------------------------------------------------------------------------------
    Private Sub TABE08PRJ_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ClsB_Base.GlobalF35.SetWindow(CType(Me, Window), "Gestione Progetti", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        'Inizializza Menu sul Form
        UC_MenuBar.SetControl(IsInsert, New LormeTo.Progetti(""), False, Nothing, False, False, False, False)
        ' Menu bar commands route to the same routines as the dialog buttons, so a successful save
        ' from the menu also closes the window.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint


        'Registrazione relativa alla gestione ordini (gestione progetti con separazioni)
        CheckBoxAggiungiFatture_InElenco.Visibility = Windows.Visibility.Hidden
        PanelAggiungiInElenco.Visibility = Windows.Visibility.Hidden


        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente/Fornitore", "", True, True, False)
        Gea.SetComboBox_Pagamento(ComboPagam)
        Gea.SetComboBox_Esenzione(ComboEsenz)


        ' The input direction must run before any save or print, because AssociaControlli creates
        ' ClsObj only in this direction.
        AssociaControlliKey(GlobalIOMode.ModeInput)
        AssociaControlli(GlobalIOMode.ModeInput, True)

        ' When editing, the code cannot change, which matches AssociaControlliKey skipping the key
        ' in DB mode outside insert.
        If IsInsert = False Then
            'Disabilita tutto il pannello della chiave
            PanelKey.IsEnabled = False
        End If


        ' A False answer from the permission check hides only the OK button.
        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Sola_Visualizzazione) = False Then
            btnOk.Visibility = Windows.Visibility.Hidden

        End If

    End Sub
#End Region

#Region " Gestione del Bottoni OK e Cancel "
    '------------------------------------------------------------------------------
    ' Funzione di pressione Bottone Cancel 
    '------------------------------------------------------------------------------
    Private Sub btnCancel_Click()
        ' Setting DialogResult closes the modal window and reports cancellation to the caller.
        Me.DialogResult = False
    End Sub
    '------------------------------------------------------------------------------
    ' Pressione Bottone Salva
    '------------------------------------------------------------------------------
    Private Sub btnOk_Click()
        ' A failed or declined save leaves the dialog open; on success the saved code is stored in
        ' a global before the window closes.
        If FSave(True) = False Then Exit Sub
        GBL_W_CODICE_MODIFICATO = TxtCod.Text
        Me.DialogResult = True

    End Sub
#End Region

    '------------------------------------------------------------------------------
    ' Salvataggio
    '------------------------------------------------------------------------------
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' An empty code stops here and the function returns its default False, so no confirmation
        ' or save happens.
        If Conv(TxtCod.Text, VariantType.String, "") = "" Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("Inserire il codice", "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Exit Function
        End If

        AssociaControlliKey(GlobalIOMode.ModeDB)
        Return AssociaControlli(GlobalIOMode.ModeDB, ChiediConferma)
    End Function
#Region " Routine Gestione Assegnameno Dati a Textbox e Clsdb e viceversa "
    '-------------------------------------------------------------------------------------------------
    ' Gestione Associazione tra Controlli e Chiave Primaria in Videata 
    '-------------------------------------------------------------------------------------------------
    Public Sub AssociaControlliKey(Direction As GlobalIOMode)
        ' The key is always bound on input, but in the DB direction only when inserting, so an
        ' edited record keeps the code it was opened with.
        If Direction = GlobalIOMode.ModeInput Or IsInsert Then
            BindControl(Direction, KeyCod, TxtCod, 10, "", "")
        End If
    End Sub
    '-------------------------------------------------------------------------------------------------
    ' Gestione Associazione tra Controlli e Clase DB  
    '-------------------------------------------------------------------------------------------------
    Public Function AssociaControlli(Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        ' ClsObj is created only in this direction; DB passes reuse the object loaded here.
        If Direction = GlobalIOMode.ModeInput Then ClsObj = New LormeTo.Progetti(KeyCod)

        If Direction = GlobalIOMode.ModeDB Then
            ' A separate object built from the current key is used only to test whether the record
            ' already exists, while the save itself goes through ClsObj.
            Dim Obj As New LormeTo.Progetti(KeyCod)
            If ChiediConferma = True Then
                Dim Messaggio As String = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.LinguaCorrente, True, True, False)
                ' Example: inserting a code that already exists replaces the plain question with
                ' the overwrite warning that shows that code; in edit mode the plain question is
                ' always asked.
                If IsInsert = True Then
                    If Obj.Exist = True Then
                        Messaggio = ""
                        Messaggio += Traduci("Attenzione !!", GlobalLanguage.LinguaCorrente, True, True, False) & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave", GlobalLanguage.LinguaCorrente, True, True, False) & " : " & Conv(KeyCod, VariantType.String, "") & vbCrLf
                        Messaggio += Traduci("Si vuole sovrascrivere ?", GlobalLanguage.LinguaCorrente, True, True, False)
                    End If
                End If
                ' Any answer other than Yes exits with the default False, so nothing is bound back
                ' or saved.
                If ClsB_Base.GlobalF35.Wpf_MessageBox(Messaggio, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then
                Else
                    Exit Function
                End If
            End If
        End If
        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbCrLf & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

        BindControl(Direction, ClsObj.Descri, TxtDescri, 30, "", "TA_DESCRI")
        BindControl(Direction, ClsObj.Note, TextNote, 0, "", "TA_NOTE")


        BindControl(Direction, ClsObj.PASSIVI, CheckBoxPassivo, 0, "", "TA_PASSIVI")
        BindControl(Direction, ClsObj.CHIUSO, CheckBoxChiuso, 0, "", "TA_CHIUSO")

        BindControl(Direction, ClsObj.FPA_OrdAcq_Num, TextPA_ORDACQ_NUM, 20, "", "TA_PA_ORDACQ_NUM")
        BindControl(Direction, ClsObj.FPA_OrdAcq_Data, TextPA_ORDACQ_DATA, 10, "", "TA_PA_ORDACQ_DATA")
        BindControl(Direction, ClsObj.FPA_NumItem, TextPA_NUMITEM, 20, "", "TA_PA_ORDACQ_RIGA")

        BindControl(Direction, ClsObj.FPA_CodiceCommessaConvenzione, TextPA_COD_COMMESSA_CONVENZIONE, 100, "", "TA_PA_CODICE_COMMESSA")
        BindControl(Direction, ClsObj.FPA_CodiceCUP, TextPA_CUP, 15, "", "TA_PA_CUP")
        BindControl(Direction, ClsObj.FPA_CodiceCIG, TextPA_CIG, 15, "", "TA_PA_CIG")

        'Registrazione relativa alla gestione ordini (gestione progetti con separazioni)
        BindControl(Direction, ClsObj.AggiungiInElenco, CheckBoxAggiungiFatture_InElenco, 0, "", "")

        BindControl(Direction, ClsObj.E3000_CodCliFor, LinkTableCliFor, 5, "", "")
        BindControl(Direction, ClsObj.E3000_CodPagam, ComboPagam, 3, "", "")
        BindControl(Direction, ClsObj.E3000_NumDoc, TxtNumDoc, 10, "", "")
        BindControl(Direction, ClsObj.E3000_DataContratto, DateTimeDataContratto, 0, "", "")
        BindControl(Direction, ClsObj.E3000_NumFat_Contratto, TxtNumContratto, 15, "", "")
        BindControl(Direction, ClsObj.E3000_Impon, TxtImponibile, 0, "", "")
        BindControl(Direction, ClsObj.E3000_Imposta, TxtImposta, 0, "", "")
        BindControl(Direction, ClsObj.E3000_PercIva, TextPercIVA, 0, "", "")
        BindControl(Direction, ClsObj.E3000_CodEsenz, ComboEsenz, 3, "", "")

        'Fa il salvataggio
        If Direction = GlobalIOMode.ModeDB Then
            ' The code passed to Salva comes from TxtCod rather than from ClsObj, which was built
            ' with the key known at load; validation is skipped when the menu bar flag says so.
            Dim errore As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(Me.TxtCod.Text, VariantType.String, ""))
            ' Only a positive result counts as failure; zero or negative goes on as success.
            If errore > 0 Then Return False
        End If

        ' The menu bar receives the object after both input and successful DB passes.
        UC_MenuBar.SetClsLink(ClsObj)
        Return True

    End Function
#End Region


#Region " Stampa "
    Public Function FPrint() As Boolean

        ' Saves asking only in insert mode, where an existing code gets the overwrite warning, and
        ' prints only if the save succeeded.
        If FSave(IsInsert) = True Then
            ' Printing uses the same ClsObj that was just saved.
            ClsObj.Print("Base", "", Nothing, Nothing)
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region " Eliminazione Record "

    Public Sub EliminaRecord()

        'Legge i dati dalla videata
        AssociaControlliKey(GlobalIOMode.ModeDB)

        ' Deletion works on a new object built from the key, which replaces the one loaded for
        ' editing.
        ClsObj = New Progetti(KeyCod)
        Dim Errore As Integer = ClsObj.Elimina(KeyCod, True, Nothing, True)
        ' On a positive error code the object shows its error and the window stays open; otherwise
        ' it closes as successful.
        If Errore > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If

    End Sub
#End Region

End Class
