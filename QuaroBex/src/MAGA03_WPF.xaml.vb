' Hosts a modal WPF dialog that shows, creates, saves, deletes and prints one Lavorazioni record
' and its list of detail rows. The record is keyed by a machine code, an article code and a
' movement date. The constructor only stores the key and the insert flag. The Loaded handler wires
' the menu-bar and list-view events, then binds the controls in Display mode, which is when ClsObj
' is first built. Save, print and Ok each read the key controls back before AssociaControlli
' rebuilds, confirms and saves the record, and the dialog closes by setting DialogResult.
Imports System.Windows
Imports ClsB_Base
Imports GarroNor
Imports LormeTo


Public Class ProcessingWindow


    Private Macchina As String
    Private CodArt As String
    Private DataMov As Date
    ''' <summary>
    ''' When False, the key panel is locked after loading and the key controls are never read back,
    ''' so the key given to the constructor is the one that is saved or deleted.
    ''' </summary>
    Private IsInsert As Boolean


    ''' <summary>
    ''' Holds the header fields and rows being edited; it stays Nothing until the Display binding in
    ''' the Loaded handler runs, which is why the row handler checks for Nothing.
    ''' </summary>
    Private ClsObj As Lavorazioni


    Sub New(ByVal iMacchina As String, ByVal iCodArt As String, ByVal iDataMov As Date, ByVal iIsInsert As Boolean)

        InitializeComponent()

        Me.Macchina = iMacchina
        Me.CodArt = iCodArt
        Me.DataMov = iDataMov
        Me.IsInsert = iIsInsert

    End Sub

    Private Sub MAGA03_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Gestione Lavorazioni", True, True)


        Call GeaForm.VerificaCodiceIdentificazione()


        '********************************
        '*** Imposta Menu
        '********************************
        UC_MenuBar.SetControl(Me.IsInsert, New Lavorazioni)
        ' Menu Save shares the Ok handler, so both ask for confirmation, save, and close the
        ' dialog on success.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf Me.FPrint


        '********************************
        '*** Imposta Tabella ListView
        '********************************
        AddHandler Me.UC_ListWiewRighe.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler UC_ListWiewRighe.Row_KeyManagement, AddressOf ListView_Row_KeyManagement

        '********************************
        '*** Imposta LinkTable
        '********************************
        ALRINO.SetLinkTables(Me.LinkTableCodArt, GEA_SetLinkTable.Magaz, "Materia Prima", "", True, True)

        ALRINO.SetLinkTables(Me.LinkTable_Magaz, GEA_SetLinkTable.Anag, "Magazzino Provenienza Merce", "", True, True)

        '********************************
        '*** Pannello Amministratore
        '********************************
        PanelAmministratore.Visibility = Visibility.Hidden
        ' Administrators see the panel but cannot use it; for everyone else it stays hidden.
        If GBLUSER_ADMIN Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Visibility.Visible

        End If

        '********************************
        '*** Assegnazione valore ai controlli
        '********************************
        Call AssociaControlliKey(GlobalIOMode.Display)
        ' This Display pass is where ClsObj is first created, so the row handlers and the save
        ' path rely on Loaded having run.
        Call AssociaControlli(GlobalIOMode.Display)

        If Me.IsInsert = False Then
            Me.PanelKey.IsEnabled = False
        End If

        '********************************
        '*** Pulsante Ok per stato lettura
        '********************************
        If Not (ClsB_Base.Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Write)) Then
            Me.btnOk.Visibility = Visibility.Hidden
        End If

    End Sub

    Public Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)

        ' The flag is cleared while a row dialog is open, so further clicks are ignored until that
        ' edit finishes.
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then
            Exit Sub
        End If

        ClsObj.ListView_Row_EventRowClickEnabled = False

        ' The row number is converted to the String parameter and used as the index into
        ' Lavorazioni_Righe.
        ListView_Row_KeyManagement(GlobalManagementFunction.Modify, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True

    End Sub

    Public Sub ListView_Row_KeyManagement(ByVal Funct As GlobalManagementFunction, ByVal Riga As String)

        Try

            If ClsObj Is Nothing Then
                Exit Sub
            End If


            'Carica Current
            Select Case Funct
                Case GlobalManagementFunction.Insert
                    ' A fresh insert starts from default values rather than from the last row
                    ' edited.
                    ClsObj.Lavorazioni_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Lavorazioni_Riga_Current)
            End Select

            Dim RowCancel As Boolean = False
            Dim CallSub As Boolean = False
            ' CallSub marks an edit of an existing row; cancelling such an edit returns early and
            ' leaves the row list untouched.
            If Funct = GlobalManagementFunction.Modify Then
                CallSub = True
            End If

            ' Functions other than Insert and Modify skip the row dialog and go straight to the
            ' list update below.
            Select Case Funct
                Case GlobalManagementFunction.Insert, GlobalManagementFunction.Modify

                    ' A row number past the end is treated as a new row. For example, Riga "5"
                    ' with 3 rows resets the current row to defaults and clears CallSub, so a
                    ' cancel continues to the apply-then-delete steps below.
                    If Conv(Riga, VariantType.Integer) > ClsObj.Lavorazioni_Righe.Count Then
                        ClsObj.Lavorazioni_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Lavorazioni_Riga_Current)
                        CallSub = False
                    ElseIf Funct = GlobalManagementFunction.Modify Then
                        ClsObj.Lavorazioni_Riga_Current = ClsObj.Lavorazioni_Righe(Conv(Riga, VariantType.Integer))
                    End If

                    'apre pagina
                    Me.Opacity = 0.5

                    ' The window is dimmed to 0.5 opacity while the owned child dialog edits the
                    ' current row.
                    Dim W_Riga As New Maga03dtWindow With {.Riga = ClsObj.Lavorazioni_Riga_Current, .Owner = Me}

                    If W_Riga.ShowDialog() Then
                        ClsObj.Lavorazioni_Riga_Current = W_Riga.Riga
                    Else
                        RowCancel = True

                        If CallSub Then
                            Me.Opacity = 1
                            Exit Sub
                        End If

                    End If


                    Me.Opacity = 1

            End Select

            'inserisce riga e reload controls
            ClsObj.Lavorazioni_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Lavorazioni_Righe, ClsObj.Lavorazioni_Riga_Current)

            ' For a cancelled new row, the row just applied with Funct is removed again by a
            ' Delete on the same row number.
            If RowCancel Then
                ClsObj.Lavorazioni_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Delete, Riga, ClsObj.Lavorazioni_Righe, ClsObj.Lavorazioni_Riga_Current)
            End If

            ' Redraws the list view from the updated row list.
            ClsObj.RefreshListView_Righe(True)


        Catch ex As Exception
            ' Restores full opacity so an error raised while the child dialog was shown does not
            ' leave the window dimmed.
            Me.Opacity = 1
            Wpf_MessageBox(ex.Message, Me.Title, System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        End Try

    End Sub

    Public Sub ModKey()

        ' Re-enables key editing, undoing the lock that Loaded applies when editing an existing
        ' record.
        Me.PanelKey.IsEnabled = True

    End Sub

    Public Sub AssociaControlliKey(ByVal Direction As ClsB_Base.Global.GlobalIOMode)

        ' Outside insert mode, the key controls are filled on display but never read back, so the
        ' key fields keep their constructor values.
        If Direction = GlobalIOMode.Display Or Me.IsInsert Then
            Call BindControl(Direction, Macchina, TxtCod, 4)
            Call BindControl(Direction, CodArt, LinkTableCodArt.TxtCod, 18)
            Call BindControl(Direction, DataMov, DateTimeDataMov)
        End If

    End Sub

    Public Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode) As Boolean

        If Direction = GlobalIOMode.Display Or Me.IsInsert Then
            ' Rebuilt from the key before saving in insert mode, so Exist below reflects the key
            ' just typed. When editing, the object loaded on display is kept. The rows entered in
            ' the list are carried over to the rebuilt object.
            Dim RigheInserite = If(Direction <> GlobalIOMode.Display AndAlso ClsObj IsNot Nothing, ClsObj.Lavorazioni_Righe, Nothing)
            ClsObj = New Lavorazioni(Macchina, CodArt, DataMov, True, Nothing, Nothing, False, UC_ListWiewRighe)
            If RigheInserite IsNot Nothing Then
                ClsObj.Lavorazioni_Righe = RigheInserite
                ClsObj.RefreshListView_Righe(True)
            End If
        End If


        If Direction = GlobalIOMode.OV_and_CK_ToControls Then

            Dim Mess As String

            Mess = Traduci("Si vuole salvare la registrazione ?")

            If IsInsert Then
                ' Exist is checked on the object just rebuilt from the typed key, so an insert
                ' over an existing key asks whether to overwrite rather than simply whether to
                ' save.
                If ClsObj.Exist Then
                    Mess = ""
                    Mess &= Traduci("Attenzione !!") & " "
                    Mess &= Traduci("Esiste già una registrazione con lo stesso codice o chiave") & vbCrLf
                    Mess &= Traduci("Si vuole sovrascrivere ?")
                End If
            End If

            ' No is the default button; any answer other than Yes abandons the save and leaves the
            ' dialog open.
            If Wpf_MessageBox(Mess, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then
                Return False
            End If


        End If


        '****************************************************
        '*** CARICA VARIABILI PER RELOAD CONTROLS
        '****************************************************
        Call BindControl(Direction, ClsObj.Magaz, LinkTable_Magaz)
        Call BindControl(Direction, ClsObj.InizioLav, DateTimeInizioLav)
        Call BindControl(Direction, ClsObj.FineLav, DateTimeFineLav)
        Call BindControl(Direction, ClsObj.Note, TextNote)

        ' The movement reference, operator and last-change date are only shown and are never
        ' written back from the controls.
        If Direction = GlobalIOMode.Display Then

            Call BindControl(Direction, ClsObj.RifMovMag, TxtRifMovMag)
            Call BindControl(Direction, ClsObj.Operatore, TxtOperatore)
            Call BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod)
        End If


        '****************************************************
        '*** SCRITTURA SU DATABASE
        '****************************************************
        If Direction = GlobalIOMode.OV_and_CK_ToControls Then

            Dim _Err = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, True)
            ' A positive error count from Salva stops here, so callers keep the window open.
            If _Err > 0 Then
                Return False
            End If

        End If


        ' Reached after a Display pass or a successful save, so the menu bar is linked to the
        ' current object.
        Call UC_MenuBar.SetClsLink(ClsObj)

        Return True

    End Function

    Public Sub EliminaRecord()

        ' Reads the typed key first; in insert mode, this selects the record to delete.
        Call AssociaControlliKey(GlobalIOMode.OV_and_CK_ToControls)

        ' A separate object built from the key alone is deleted, not ClsObj.
        Dim Articolo As New Lavorazioni(Macchina, CodArt, DataMov, False)

        Dim _Err As Integer = Articolo.Elimina(True)

        If _Err > 0 Then
            Articolo.WPF_VisuaErrore()
            Exit Sub

        End If

        ' A successful delete closes the dialog with True, the same result as a save.
        Me.DialogResult = True
    End Sub


    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()

        '********************************
        '*** Reload dei campi e memo assegnamento key control in classe
        '********************************
        Call AssociaControlliKey(GlobalIOMode.OV_and_CK_ToControls)

        '********************************
        '*** Salvataggio
        '********************************
        If AssociaControlli(GlobalIOMode.OV_and_CK_ToControls) = False Then
            Exit Sub
        End If


        Me.DialogResult = True

    End Sub

    Public Function FPrint() As Boolean

        ' Printing always follows a save, so a declined confirmation or a failed save prints
        ' nothing.
        If FSave() = False Then
            Return False

        End If

        ClsObj.Stampa()

        Return True

    End Function

    ''' <summary>
    ''' Runs the same steps as the Ok button but returns the result instead of closing the dialog.
    ''' </summary>
    Public Function FSave() As Boolean

        '********************************
        '*** Reload dei campi e memo assegnamento key control in classe
        '********************************
        Call AssociaControlliKey(GlobalIOMode.OV_and_CK_ToControls)

        '********************************
        '*** Salvataggio
        '********************************
        Return AssociaControlli(GlobalIOMode.OV_and_CK_ToControls)

    End Function

End Class
