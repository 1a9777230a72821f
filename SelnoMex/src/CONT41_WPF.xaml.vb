' Edits one LormeTo.RateiRisconti record in a WPF dialog. The record is identified by a key code,
' and the dialog opens either to insert or to modify. On load the window wires the menu bar's
' save, exit, delete and print events to its own handlers, then fills the controls through
' AssociaControlliKey and AssociaControlli in Fill mode. Saving runs the same two methods in
' Assign mode, which copy control values back into the shared ClsObj and call its Salva. A
' successful OK or delete closes the dialog with True, and exit closes it with False.
Imports System.Windows
Imports ClsB_Base, ClsB_BaseUC, LormeTo, GarroNor

'------------------------------------------------------------------------------------------------________________________________________________________________________________________________________________________________________________________________
Partial Public Class RateiRiscontiWindow
    ''' <summary>
    ''' Record key, set by the constructor. When inserting, AssociaControlliKey overwrites it from
    ''' TxtCod before each save or delete.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' True when the dialog creates a new record. It keeps the key editable and turns the save
    ''' prompt into an overwrite warning when the key already exists.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Record shown in the window, created in Fill mode and written back and saved in Assign mode.
    ''' FPrint and GestioneMovContAcq read it, so they depend on the Loaded handler having run.
    ''' </summary>
    Private ClsObj As LormeTo.RateiRisconti
    '--------------------------------------------------------------------
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)

        InitializeComponent()

        ' The constructor only stores the arguments; the record itself is read in the Loaded
        ' handler, once the controls exist.
        KeyCod = iKeyCod
        IsInsert = iIsInsert


    End Sub
    '--------------------------------------------------------------------
    Private Sub CONT41_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        '-------------------------------------
        SetWindow(Me, "Gestione Ratei e Risconti", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        '-------------------------------------
        UC_MenuBar.SetControl(IsInsert, New LormeTo.RateiRisconti(""), False, Nothing, False, False, False, False)
        ' The menu bar's save goes through the OK path, so a successful menu save also closes the
        ' dialog.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        ' FPrint is wrapped in a lambda, so the event discards its Boolean result.
        AddHandler UC_MenuBar.FPrint, Function() FPrint()
        '-------------------------------------
        CreaBarraMenu()
        '-------------------------------------
        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente/Fornitore", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableConto, GEA_SetLinkTable.Contropartita, "", "", True, True, False)
        '-------------------------------------
        Gea.SetRadioButton_CostoRicavo(SuperRadioButtonCostoRicavo)
        Gea.SetRadioButton_PagamentoAntPost(SuperRadioButtonAntPost)
        '-------------------------------------
        UC_NumDocAcq.SetControl("Doc.Acq.", False, 1000)
        '-------------------------------------
        PanelAmministratore.Visibility = Windows.Visibility.Hidden
        ' Administrators see the panel but cannot edit it because it is disabled; other users do
        ' not see it at all.
        If GBLUSER_ADMIN Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Windows.Visibility.Visible
        End If
        '-------------------------------------
        Call AssociaControlliKey(GlobalIOMode.Fill)
        ' The key goes into TxtCod first, then AssociaControlli builds ClsObj from KeyCod; the
        ' True confirmation flag matters only in Assign mode.
        Call AssociaControlli(GlobalIOMode.Fill, True)
        ' In edit mode the key panel is locked, which matches AssociaControlliKey, since that
        ' method reads the key back only when inserting.
        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If
        '-------------------------------------
        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) = False Then
            ' The permission check changes only the visibility of btnOk; the menu bar handlers
            ' wired above stay as they are.
            btnOk.Visibility = Windows.Visibility.Hidden
        End If
        '-------------------------------------
    End Sub
    '-------------------------------------
    Public Sub CreaBarraMenu()
        ' Builds one "Funzioni" menu with a single entry that opens the linked purchase accounting
        ' movement.
        Dim MenuItem As System.Windows.Controls.MenuItem
        '-------------------------------------
        MenuItem = Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None)
        '----------------------------------------------------------------------------------
        MenuItem.Items.Add(Wpf_SetMenuItem("Gestione Movimento Contabile Acquisto", AddressOf GestioneMovContAcq, "SelnoMex.png", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
        '----------------------------------------------------------------------------------
        UC_MenuBar.AddMenu(MenuItem)
        '----------------------------------------------------------------------------------
    End Sub
    '--------------------------------------------------------------------
    Private Sub btnCancel_Click()
        ' Setting DialogResult closes a modally shown WPF window; False tells the caller that
        ' nothing was saved.
        Me.DialogResult = False
    End Sub
    '--------------------------------------------------------------------
    Private Sub btnOk_Click()
        ' If the user declines the confirmation or the save fails, the dialog stays open.
        If FSave(True) = False Then Exit Sub

        Me.DialogResult = True

    End Sub
    '--------------------------------------------------------------------
    Public Function FSave( _
                          Optional ChiediConferma As Boolean = True _
                          ) As Boolean
        Dim Abilitata As Boolean

        ' The window is disabled while saving to block further input, and afterwards it returns to
        ' its earlier state rather than being forced to enabled.
        Abilitata = Me.IsEnabled
        Me.IsEnabled = False
        ' The key is read first so that, when inserting, KeyCod holds the typed code before
        ' AssociaControlli builds objects from it.
        Call AssociaControlliKey(GlobalIOMode.Assign)
        FSave = AssociaControlli(GlobalIOMode.Assign, ChiediConferma)
        Me.IsEnabled = Abilitata

    End Function
    '--------------------------------------------------------------------
    Public Sub AssociaControlliKey( _
                                  ByVal Direction As GlobalIOMode _
                                  )
        ' Fill always shows the key, but Assign reads it back only for a new record. For example,
        ' with IsInsert False in Assign mode, Scrivi = False Or False = False, so TxtCod is
        ' ignored and the key cannot change.
        Dim Scrivi As Boolean
        '--------------------------------------------------------
        Scrivi = ((Direction = GlobalIOMode.Fill) Or IsInsert)
        '--------------------------------------------------------
        If Scrivi Then
            BindControl(Direction, KeyCod, TxtCod, 0, "", "")
        End If
        '--------------------------------------------------------
    End Sub
    '--------------------------------------------------------------------
    Public Function AssociaControlli( _
                                    ByVal Direction As GlobalIOMode, _
                                    Optional ByVal ChiediConferma As Boolean = True _
                                    ) As Boolean
        Dim Str As String

        '--------------------------------------------------------
        Try
            '--------------------------------------------------------
            If Direction = GlobalIOMode.Fill Then
                ' Fill reloads the record from the key, replacing any earlier ClsObj.
                ClsObj = New LormeTo.RateiRisconti(KeyCod)
            End If
            '--------------------------------------------------------
            If Direction = GlobalIOMode.Assign Then
                ' A second object for the same key is loaded only to test whether that key already
                ' exists; the values that get saved come from ClsObj.
                Dim ClsObjTmp As New LormeTo.RateiRisconti(KeyCod)
                '--------------------------------------------------------
                ' --------------------------------------
                If ChiediConferma Then
                    ' This is the default prompt. In insert mode with an existing key, it is
                    ' replaced by an overwrite warning that also shows the key.
                    Str = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Corrente, True, True, False)
                    If IsInsert Then
                        If ClsObjTmp.Exist Then
                            Str = ""
                            Str += Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave", GlobalLanguage.Corrente, True, True, False) & " : " & CStr(Conv(KeyCod, VariantType.String, "")) + ControlChars.CrLf
                            Str += Traduci("Si vuole sovrascrivere ?", GlobalLanguage.Corrente, True, True, False)
                        End If
                    End If
                    '------------------------------------
                    If (Wpf_MessageBox(Str, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes) Then
                        '-----
                    Else
                        ' Answering No leaves the function without setting its result, so it
                        ' returns False and nothing is saved.
                        Exit Function
                    End If
                End If
                '--------------------------------------------------------
            End If
            '--------------------------------------------------------
            BindControl(Direction, ClsObj.Descrizione, TxtDescri, 40, "", "")
            '-----------------------------------------------------------------
            BindControl(Direction, ClsObj.CostoRicavo, SuperRadioButtonCostoRicavo, 0, "", "")
            ' The same list of calls serves both Fill and Assign, so a new field needs only one
            ' BindControl line here.
            BindControl(Direction, ClsObj.PagAntPost, SuperRadioButtonAntPost, 0, "", "")
            BindControl(Direction, ClsObj.CliFor, LinkTableCliFor, 5, "", "")
            BindControl(Direction, ClsObj.Fatt_Acq.Serie, UC_NumDocAcq.TxtSerie, 1, "", "")
            BindControl(Direction, ClsObj.Fatt_Acq.Numero, UC_NumDocAcq.TxtNumero, 0, "", "")
            BindControl(Direction, ClsObj.Fatt_Acq.Data, UC_NumDocAcq.DateDataDoc, 0, "", "")
            BindControl(Direction, ClsObj.Fatt_Acq.Ext, UC_NumDocAcq.TxtExt, 50, "", "")
            BindControl(Direction, ClsObj.Conto, LinkTableConto, 9, "", "")
            '------------------------------------------------------------------
            BindControl(Direction, ClsObj.Importo, TxtImporto, 0, "", "")
            '------------------------------------------------------------------
            BindControl(Direction, ClsObj.DataComp_In, DateTimeDataCompIniz, 0, "", "")
            BindControl(Direction, ClsObj.DataComp_Fin, DateTimeDataCompFin, 0, "", "")
            '-----------------------------------------------------------------
            BindControl(Direction, ClsObj.Note, TextNote, 1500, "", "")
            '-----------------------------------------------------------------
            If Direction = GlobalIOMode.Fill Then
                ' The purchase movement reference is only displayed and never read back, so it
                ' cannot be changed from this window.
                BindControl(Direction, ClsObj.RIFMOVCONT_ACQ, TxtRifMovContAcq, 0, "", "")
            End If
            '------------------------------------------------------------------
            If Direction = GlobalIOMode.Assign Then
                Dim err As Integer
                ' Salva receives the menu bar's skip-validation flag and the code typed in TxtCod;
                ' the code treats a positive return as failure.
                err = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""))
                If err > 0 Then
                    ' Returning False keeps the dialog open and skips SetClsLink below.
                    AssociaControlli = False
                    Exit Function
                End If
            End If
            ' After a successful fill or save, the menu bar is pointed at the current ClsObj
            ' instead of the empty object given to it in Loaded.
            UC_MenuBar.SetClsLink(Me.ClsObj)
            '------------------------------------------------------------------
            AssociaControlli = True
            '--------------------------------------------------------
        Finally
            '--------------------------------------------------------
        End Try
        '--------------------------------------------------------
    End Function
    '-------------------------------------
    Public Function FPrint() As Boolean
        '-------------------------------------
        If Not FSave(ChiediConferma:=IsInsert) Then Exit Function
        '-------------------------------------
        ClsObj.Print("Base", "", Nothing, Nothing)
        '-------------------------------------
        FPrint = True
        '-------------------------------------
    End Function
    '-------------------------------------
    Public Sub EliminaRecord()
        ' When inserting, the key is first read from TxtCod. ClsObj is then reloaded from that key
        ' before deleting, so any unsaved edits in the controls are discarded.
        Dim err As Integer
        '---------------------------------------
        Call AssociaControlliKey(GlobalIOMode.Assign)
        '---------------------------------------
        ClsObj = New LormeTo.RateiRisconti(KeyCod)
        ' A positive result from Elimina means failure; the object then shows its own error and
        ' the dialog stays open.
        err = ClsObj.Elimina(KeyCod, True, Nothing, True)
        '-------------------------------------
        If err > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            ' A successful delete closes the dialog with True, the same result as a successful
            ' save.
            Me.DialogResult = True
        End If
        '-------------------------------------
    End Sub
    '-------------------------------------
    Public Sub GestioneMovContAcq(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Zero means no purchase accounting movement is linked, so there is nothing to open.
        If ClsObj.RIFMOVCONT_ACQ = 0 Then
            Wpf_MessageBox("Non è possibile agganciare il movimento", "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
        Else
            ALRINO.FormGestioneMovCont(ClsObj.RIFMOVCONT_ACQ)
        End If
    End Sub
End Class
'------------------------------------------------------------------------------------------------
