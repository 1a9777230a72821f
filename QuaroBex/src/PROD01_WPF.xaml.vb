Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.DBClass
Imports ClsB_Base.Form
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Global
Imports LormeTo.Gea
Imports GarroNor.ALRINO
Imports GarroNor.GeaForm
Imports ClsB_BaseUC


''' <summary>
''' This window edits the header of a production plan and opens each plan row in a detail dialog.
''' </summary>
Public Class ProductionPlanWindow
    Dim KeyID As Long
    Dim IsInsert As Boolean
    Dim ClsObj As PianoProduzione

    Public Sub New(ByVal iKeyID As Long, ByVal iIsInsert As Boolean)
        ' Chiamata necessaria per la finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        KeyID = iKeyID
        ' KeyID is the plan number, and IsInsert chooses between creating a new plan and editing
        ' an existing one.
        IsInsert = iIsInsert
    End Sub


    'ROUTINES  SPECIFICHE DI "PROD01"
    '--------------------------------

    'Lancio Della Form
    '-----------------
    Private Sub PROD01_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Gestione caratteristiche eredidate dalla finestra
        '=================================================
        GlobalF35.SetWindow(Me, "Gestione Piano di Produzione", True, True)


        'Se non è un "New" viene fatta la verifica
        'in base al codice identificazione
        '=================================================
        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        'Configurazione Bottoniera
        '=========================
        UC_MenuBar.SetControl(IsInsert, New PianoProduzione, False)
        ' The menu bar commands use the same handlers as the buttons, so a save from the menu also
        ' goes through the concurrency check and the confirmation.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint


        AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement


        'Imposta le Tabelle Collegate
        '============================
        SetLinkTables(LinkTableMagaz, 0, "Magazzino")


        SetComboBox_Progetto(ComboProgetto)


        'Gestione Pannelli
        '=================
        PanelAmministratore.Visibility = Visibility.Hidden
        ' Admins can see the operator and last-change fields, but those fields stay read-only.
        If GBLUSER_ADMIN Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Visibility.Visible
        End If
        ' The Eseguito checkbox is display-only for every user.
        PanelAmministratore2.IsEnabled = False


        Try
            CheckBoxEseguito.Effect = Nothing
        Catch ex As Exception
        End Try


        'Carica i Controlli
        '==================
        CaricaControlli()


        'Inserimento
        'e' permesso e non in sola lettura
        '================================================
        If Not IsInsert Then PanelKey.IsEnabled = False


        'Disabilita funzione Salva
        '=========================
        If Not IsFormPermit(Me.Name) Then btnOk.Visibility = Visibility.Hidden


    End Sub


    'Carica I Controlli
    '------------------
    Sub CaricaControlli()

        'Carica i controlli chiave
        '=========================
        AssociaControlliKey([Global].GlobalIOMode.InPut)

        'Carica i controlli Generali
        '===========================
        AssociaControlli([Global].GlobalIOMode.InPut, True)

    End Sub

    ''' <summary>
    ''' The selection calls the row routine with Nothing, which opens no dialog and only reloads the
    ''' row. The flag blocks nested clicks while this runs.
    ''' </summary>
    Sub LV_Selection_Click_NRiga(NRiga As Integer)

        'Verifica se è abilitato l'evento di click singolo su riga della ListView
        '========================================================================
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub

        'Disabilito l'evento di click su riga
        '------------------------------------
        ClsObj.ListView_Row_EventRowClickEnabled = False

        'Visualizza la riga espandendola
        '-------------------------------
        ListView_Row_KeyManagement(GlobalManagementFunction.Nothing, NRiga)

        'Ri-abilito l'evento di click su riga
        '------------------------------------
        ClsObj.ListView_Row_EventRowClickEnabled = True

    End Sub

    'Gestione della "ListView" dello Standard che utilizza la relativa classe
    'Gestione delle Righe nella Lista in modalità "WPF"
    '==================================================
    Public Sub ListView_Row_KeyManagement(Funct As GlobalManagementFunction, Riga As String)

        Try

            'Verifica
            '========
            If ClsObj Is Nothing Then Exit Sub


            'Carica le proprietà del sequeziale precedente
            '---------------------------------------------
            Select Case Funct
                Case GlobalManagementFunction.Delete, GlobalManagementFunction.Duplicate, GlobalManagementFunction.Update
                    ' For Delete, Duplicate and Update, the current row is first reset to
                    ' defaults.
                    ClsObj.PianiProduzione_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.PianiProduzione_Riga_Current)
            End Select


            Dim Aggiornato As Boolean = False
            Dim CloseUpdate As Boolean = False
            ' CloseUpdate is True only for Update. A cancelled update then exits without reloading
            ' the list.
            If Funct = GlobalManagementFunction.Update Then
                CloseUpdate = True
            End If


            Select Case Funct
                Case GlobalManagementFunction.Delete, GlobalManagementFunction.Update


                    'Se sono in update o delete guardo se la riga è
                    'ancora contenuta nella lista, se non più stabilisco un riga
                    'di default dalla quale partire.
                    '==============================================================
                    If [Global].Conv(Riga, VariantType.Integer) > ClsObj.PianiProduzione_Righe.Count Then
                        ' If the row number is past the end of the list, CloseUpdate is cleared,
                        ' so a cancel still reloads the list.
                        ClsObj.PianiProduzione_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.PianiProduzione_Riga_Current)
                        CloseUpdate = False
                    End If


                    'Trasferisce sulla riga appena trovata o impostata
                    '-------------------------------------------------
                    If Funct = GlobalManagementFunction.Update AndAlso [Global].Conv(Riga, VariantType.Integer) <= ClsObj.PianiProduzione_Righe.Count Then
                        ' Update edits the row found at position Riga in PianiProduzione_Righe.
                        ClsObj.PianiProduzione_Riga_Current = ClsObj.PianiProduzione_Righe([Global].Conv(Riga, VariantType.Integer))
                    End If


                    'Presenta Finestra
                    '-----------------
                    Me.Opacity = 0.5
                    Dim Frm As New PROD01DT_WPF
                    Frm.Riga = ClsObj.PianiProduzione_Riga_Current
                    ' The row dialog gets the warehouse code as it is now in the header, even
                    ' before the header is saved.
                    Frm.Magaz = [Global].Conv(LinkTableMagaz.TxtCod.Text, VariantType.String)
                    Frm.Owner = Me
                    If Frm.ShowDialog Then

                        'trasferisce i dati nella classe principale
                        '------------------------------------------
                        ClsObj.PianiProduzione_Riga_Current = Frm.Riga

                    Else

                        'Era in modifica di update (Non ha toccato nulla)
                        '------------------------------------------------
                        Aggiornato = True


                        'era in modifica di update
                        'esce dalla routine senza aggiornare
                        '-----------------------------------
                        If CloseUpdate Then
                            ' The opacity must be restored here because this early exit skips the
                            ' reset further down.
                            Me.Opacity = 1
                            Exit Sub
                        End If

                    End If

                    Me.Opacity = 1

                Case Else
            End Select


            'Routine di Load Generalizzata
            '- Carica solo l'elemento attuale
            '================================
            ClsObj.PianiProduzione_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.PianiProduzione_Righe, ClsObj.PianiProduzione_Riga_Current)


            ' Aggiornato is True when the dialog was cancelled. The row at Riga is then reloaded
            ' as an Update.
            If Aggiornato Then
                'Carica il record riletto dall'archivio
                '--------------------------------------
                ClsObj.PianiProduzione_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Update, Riga, ClsObj.PianiProduzione_Righe, ClsObj.PianiProduzione_Riga_Current)
            End If


            'Aggiorna la "ListView" e la seleziona
            '=====================================
            ClsObj.RefreshListView_Righe(True)


        Catch ex As Exception
            Me.Opacity = 1
            Wpf_MessageBox(ex.Message)
        End Try

    End Sub


    Private Sub btnCancel_Click()

        'Close della Form
        '================
        DialogResult = False
    End Sub

    ''' <summary>
    ''' DialogResult is set only when the save succeeded. On a refusal, a declined confirmation or
    ''' an error, the window stays open.
    ''' </summary>
    Private Sub btnOk_Click()


        'Carica sulla Struttura i valori di output delle variabili
        '=========================================================
        If FSave() = False Then Exit Sub


        'Uscita Con Vittoria
        '(Chiudo la finestra con DialogResult)
        '=====================================
        DialogResult = True

    End Sub


    'se ho eseguito il salva allora esce normalmente
    '-----------------------------------------------
    Function FSave(Optional ChiediConferma As Boolean = True) As Boolean


        'Routine di verifica evento concorrente  per
        'eliminazione modifica non voluta
        '========================================
        If ClsObj.Numero > 0 Then

            'Recupera dal database
            '---------------------
            Dim RecostruisciClsObj = New PianoProduzione(ClsObj.Numero)


            'Verifica differenza di data e ora
            '----------------------------------
            If RecostruisciClsObj.DataUltMod > ClsObj.DataUltMod Then

                'Allarme Doppia modifica
                '-----------------------
                Dim Msg = Traduci("Attenzione !!") & vbCrLf & Traduci("Una o più lavorazioni sono state modificate da un altro operatore.") & vbCrLf
                Msg += Traduci("Per evitare un disallineamento dei dati è impossibile salvare le modifiche senza prima riaprire il Piano di Produzione.") & vbCrLf

                Wpf_MessageBox(Msg)

                ' The save is refused before any control is read, so the screen keeps the user's
                ' edits but nothing is written. The check runs only for plans that already have a
                ' number (Numero > 0), and it fails when the stored last-change time is later than
                ' the one loaded into this window.
                Return False

            End If

        End If


        'Carica sulla Struttura i valori di output delle variabili
        '=========================================================
        Dim IsEnab As Boolean = Me.IsEnabled
        ' The window is disabled while the controls are read and saved, to block further clicks.
        ' Its earlier enabled state is restored afterwards, not forced to True.
        Me.IsEnabled = False
        AssociaControlliKey([Global].GlobalIOMode.OutPut)
        ' This returns False when the user declines the confirmation, because Exit Function leaves
        ' the default False, and also when Salva reports errors.
        FSave = AssociaControlli([Global].GlobalIOMode.OutPut, ChiediConferma)
        Me.IsEnabled = IsEnab

    End Function


    Sub AssociaControlliKey(Direction As GlobalIOMode)

        ' On load the key is always shown. On save it is read back only when inserting, so an
        ' existing plan's number is never taken from TxtCod.
        If Direction = [Global].GlobalIOMode.InPut Or IsInsert Then
            BindControl(Direction, KeyID, TxtCod)
        End If

    End Sub

    Function AssociaControlli(Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean

        'Cenerazione Dell'oggetto Server
        '===============================
        If Direction = [Global].GlobalIOMode.InPut Then
            ' On load the object is linked to the list view so the plan rows are shown.
            ClsObj = New PianoProduzione(KeyID, , , , , UC_ListWiew)
        End If

        If Direction = [Global].GlobalIOMode.OutPut Then
            If IsInsert Then
                ' KeyID is set to 0 so the constructor starts a new plan. The number typed by the
                ' user is passed separately to Salva below.
                KeyID = 0
            End If

            ' On save a new object is built from KeyID, and its header values are then replaced
            ' with the control values.
            ClsObj = New PianoProduzione(KeyID)


            'Chiede Conferma di Salvataggio
            '-------------------------------
            If ChiediConferma Then
                ' DefaultButton2 makes No the default answer. Any answer other than Yes leaves the
                ' function returning False, so the window stays open.
                If MsgBox(Traduci("Si vuole salvare la registrazione ?"),
                   MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2,
                   Me.Title) <> MsgBoxResult.Yes Then
                    Exit Function
                End If
            End If

        End If


        'Testata
        '=======
        BindControl(Direction, ClsObj.DataMov, DateTimeDataMov, , , "TM_DATA")
        BindControl(Direction, ClsObj.MagazProv, LinkTableMagaz, , , "TM_MAGAZ")
        BindControl(Direction, ClsObj.DescriPiano, TxtDescri, , , "TM_DESCRI")
        BindControl(Direction, ClsObj.Progetto, ComboProgetto, , , "TM_PROGETTO")
        BindControl(Direction, ClsObj.Note, TxtNote, , , "TM_NOTE")


        ' Eseguito, operator and last change are only shown on screen and never read back into the
        ' object.
        If Direction = [Global].GlobalIOMode.InPut Then
            BindControl(Direction, ClsObj.Eseguito, CheckBoxEseguito, , , "TM_ESEGUITO")
            BindControl(Direction, ClsObj.Operatore, TxtOperatore)
            BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod)
        End If


        'Salva Informazioni - Full Options
        '================================================
        If Direction = [Global].GlobalIOMode.OutPut Then
            Dim Err = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , [Global].Conv(TxtCod.Text, VariantType.String))
            ' Any positive result from Salva is treated as a failed save.
            If Err > 0 Then
                Return False
            End If
            If IsInsert Then
                KeyID = ClsObj.Numero
                IsInsert = False
            End If
        End If


        'Verifica Gestone della Eliminazione
        '===================================
        UC_MenuBar.SetClsLink(ClsObj)


        Return True


    End Function

    Function FPrint() As Boolean


        ' Printing first saves without asking. If the save fails, nothing is printed.
        If FSave(False) Then

            'Cursore ad "Attesa"
            '=====================================================================
            Me.Cursor = Cursors.Wait

            'Stampa
            '======
            ClsObj.Stampa("PIANO")

            ' The default cursor is restored once printing is done.
            Me.Cursor = Nothing

            Return True

        Else

        End If

    End Function


    'Elimina il record corrente
    '--------------------------
    Sub EliminaRecord()

        'Carica Record da Eliminare
        '==========================
        AssociaControlliKey([Global].GlobalIOMode.OutPut)
        ' The plan is reloaded from KeyID before deleting. A positive result from Elimina shows
        ' the error and keeps the window open. Otherwise the window closes with True.
        ClsObj = New PianoProduzione(KeyID)


        'Elimina il record
        '=================
        If ClsObj.Elimina(KeyID) > 0 Then

            'Visualizza Errore
            '-----------------
            ClsObj.WPF_VisuaErrore()

        Else

            'Esce con record eliminato
            '-------------------------
            DialogResult = True

        End If

    End Sub

End Class
