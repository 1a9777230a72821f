' Edits one employee record in a WPF window that is either closed through DialogResult or, when
' the menu bar's DisableClose flag is set, hidden and kept for reuse as a child. Every load or
' save runs two passes in order: AssociaControlliKey moves the code between KeyCod and TxtCod,
' then AssociaControlli builds a new Dipendente from KeyCod and copies each field between it and
' the controls, saving on the OUTPUT pass. The menu bar's save, exit, delete and print events are
' routed to the handlers here. IsInsert, set by the constructor or SetUpdate, decides whether the
' key can be edited and written back.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class EmployeeWindow
    ''' <summary>
    ''' Code of the employee being edited; in insert mode the OUTPUT key pass overwrites it with
    ''' TxtCod, so later instances are built from the typed code.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' True when the record is new, which unlocks PanelKey and lets the key pass write TxtCod back
    ''' into KeyCod.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Replaced with a fresh instance on every AssociaControlli and EliminaRecord call, so it
    ''' always reflects the latest KeyCod.
    ''' </summary>
    Private ClsAnag As Dipendente 'DBClass
    '-------------------------------------------
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        ' Only stores the key and mode; no control is filled until the Loaded handler runs its
        ' INPUT passes.
        MyBase.New()
        Me.InitializeComponent()

        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub
    Public Sub SetUpdate(ByVal iKeyCod As String)
        ' Reuses an already loaded window for another record, so it repeats the INPUT passes that
        ' Loaded would run.
        KeyCod = iKeyCod
        IsInsert = False
        PanelKey.IsEnabled = False
        ' An empty or null key switches to insert mode: SetUpdate("") leaves IsInsert True and
        ' PanelKey enabled, while SetUpdate with any non-empty code locks the key.
        If Conv(iKeyCod, VariantType.String, "") = "" Then
            IsInsert = True
            PanelKey.IsEnabled = True
        End If
        ' With DisableClose set, cancel, OK and delete hide the window instead of setting
        ' DialogResult.
        Me.UC_MenuBar.DisableClose = True 'Perche Figlio
        Me.WindowStyle = WindowStyle.None 'Perche Figlio
        AssociaControlliKey([Global].GlobalIOMode.INPUT)
        AssociaControlli([Global].GlobalIOMode.INPUT, True)
    End Sub
    '-------------------------------------------
    Private Sub PRES01_WPF_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
    End Sub
    Private Sub PRES01_WPF_Deactivated(sender As Object, e As EventArgs) Handles Me.Deactivated
        If Me.UC_MenuBar.DisableClose = True Then
        End If
    End Sub
    Private Sub PRES01_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Me.Opacity = 0.05 'Evita effetto girandola
        ' The window is kept almost transparent until the end of this handler, where opacity
        ' returns to 1.0 after all controls are filled.
        GlobalF35.SetWindow(Me, "Gestione Collaboratore", True, True)
        '---------------------------------------------
        Call GeaForm.VerificaCodiceIdentificazione(False)
        '---------------------------------------------
        Call Me.UC_MenuBar.SetControl(Me.IsInsert, New Dipendente("", False), False, Nothing, False, False, False, False)
        ' The menu bar raises these events; each is handled by a method of this window, so toolbar
        ' actions and the OK button share the same save and close logic.
        AddHandler Me.UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler Me.UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler Me.UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler Me.UC_MenuBar.FPrint, AddressOf FPrint
        '----------------------------------------------------------
        Call Me.UC_DatiAnag1.SetControl(True, True)
        '----------------------------------------------------------
        Call Gea.SetComboBox_Ruolo(Me.ComboRuolo)
        ' The same 30-day value is set on all three expiry pickers.
        Me.DateTimeScad_VisitaMedica.EvidenziaProssimaScadenza_Giorni = 30
        Me.DateTimeScad_DispositiviProtezIndividuale.EvidenziaProssimaScadenza_Giorni = 30
        Me.DateTimeScad_Patentino.EvidenziaProssimaScadenza_Giorni = 30
        ' The combos are filled here, before the INPUT pass at the end of this handler, so their
        ' lists exist when stored values are written into them.
        Call Gea.SetComboBox_DALRIVIK(Me.ComboDALRIVIK)
        Call Gea.SetComboBox_Pres_Qualifiche(Me.ComboQual)
        Call Gea.SetComboBox_Pres_Orologi(Me.ComboOrologio)

        ' All nine shift combos get the same list; they are bound one-to-one to Tur(1) through
        ' Tur(9).
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno1)
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno2)
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno3)
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno4)
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno5)
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno6)
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno7)
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno8)
        Call Gea.SetComboBox_Pres_Turni(Me.ComboTurno9)
        ' Only the label of the shared personal-data control changes; its RagSoc and RagSoc2
        ' fields carry surname and first name for an employee.
        Me.UC_DatiAnag1.LabelRagSoc.Text = "Cognome e Nome"
        '----------------------------------------------------------------
        Call Me.SuperTextFoto.SetControl(UCWPF_SuperText.TypeOfText.File, "Seleziona Logo", [Global].GlobalFileType.Image, Nothing)
        '----------------------------------------------------------------
        Call AssociaControlliKey([Global].GlobalIOMode.INPUT)
        ' Key pass first, so KeyCod is settled before AssociaControlli builds the Dipendente
        ' instance from it.
        Call AssociaControlli([Global].GlobalIOMode.INPUT, True)
        ' Existing records keep their code fixed; the key panel stays enabled only when inserting.
        If Not Me.IsInsert Then Me.PanelKey.IsEnabled = False
        '------------------------------
        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Verify_Permit) = False Then
            ' Without the permission only the OK button is hidden; the menu bar's save event stays
            ' wired.
            Me.btnOk.Visibility = Visibility.Hidden
        End If
        'SENNO SI VEDE LO SFONDO NERO PRIMA CHE CI SIA IL Controllo Sopra-----------------------------------------------
        Me.Opacity = 1.0
    End Sub
    '------------------------------------------------------------------------------------------------------
    Private Sub btnCancel_Click()
        ' A child window is detached from its owner and hidden so it can be reused through
        ' SetUpdate; otherwise DialogResult False closes the dialog.
        If Me.UC_MenuBar.DisableClose = True Then
            Me.Owner = Nothing
            Me.Hide()
        Else
            Me.DialogResult = False
        End If
    End Sub
    Private Sub btnOk_Click()
        ' A refused confirmation or failed save leaves the window open with its edits.
        If Not Me.FSave(True) Then Exit Sub
        If Me.UC_MenuBar.DisableClose = True Then
            Me.Owner = Nothing
            Me.Hide()
        Else
            ' The code is published in the global before DialogResult closes the dialog, so the
            ' caller can read which record was saved; the child path does not set it.
            [Global].GBL_W_CODICE_MODIFICATO = Me.TxtCod.Text
            Me.DialogResult = True
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------
    Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' Disables the whole window while the OUTPUT passes run, then restores the previous state
        ' rather than forcing it on, so an already disabled window stays disabled.
        Dim Ris As Boolean
        Dim OldIsEnabled As Boolean
        OldIsEnabled = Me.IsEnabled
        Me.IsEnabled = False
        '-------------------
        Call AssociaControlliKey([Global].GlobalIOMode.OUTPUT)
        ' Runs after the key pass, which in insert mode has already copied TxtCod into KeyCod for
        ' the new instance.
        Ris = AssociaControlli([Global].GlobalIOMode.OUTPUT, ChiediConferma)
        '-------------------
        Me.IsEnabled = OldIsEnabled
        Return Ris
    End Function
    Sub AssociaControlliKey(ByVal Direction As [Global].GlobalIOMode)
        Dim ClsAnagKey As New LormeTo.Dipendente(Me.KeyCod, False)
        '--Chiave ----------------------------------
        If (Direction = [Global].GlobalIOMode.INPUT) Or (Me.IsInsert = True) Then
            ' Outside insert mode an OUTPUT pass does nothing, so KeyCod keeps the value the window
            ' was opened with.
            BindControl(Direction, Me.KeyCod, Me.TxtCod, 7, "", "")
        End If
    End Sub
    ''' <summary>
    ''' Copies data between a new Dipendente built from KeyCod and the controls; INPUT fills the
    ''' controls, OUTPUT reads them back and saves. Returns False only when the user declines or
    ''' Salva reports an error.
    ''' </summary>
    Function AssociaControlli(ByVal Direction As [Global].GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim Ris As Integer
        Dim Msg As String
        Me.ClsAnag = New LormeTo.Dipendente(Me.KeyCod, False)
        '-------------------------------------------------------
        If Direction = [Global].GlobalIOMode.OUTPUT Then
            ' Without confirmation the save goes ahead straight away; FPrint relies on this for
            ' existing records.
            If ChiediConferma = True Then
                Msg = Traduci("Si vuole salvare la registrazione ?")
                If Me.IsInsert = True Then
                    ' When inserting a code that already exists, the plain question is replaced
                    ' with an overwrite warning that shows the code.
                    If Me.ClsAnag.Exist = True Then
                        Msg = ""
                        Msg = Msg & Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(KeyCod, VariantType.String, "") & vbCrLf
                        Msg = Msg & Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                ' Button2, the No button, is the default, so pressing Enter cancels; any answer
                ' other than Yes stops before any field is read.
                Select Case GlobalF35.Wpf_MessageBox(Msg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False)
                    Case Forms.DialogResult.Yes
                        'OK
                    Case Else
                        Return False 'Non proseque
                End Select
            End If
        End If
        '--Chiave ----------------------------------
        BindControl(Direction, Me.ClsAnag.DatiAnag.RagSoc, Me.UC_DatiAnag1.TxtRagSoc, 30, "", "AN_COGNOME")
        BindControl(Direction, Me.ClsAnag.DatiAnag.RagSoc2, Me.UC_DatiAnag1.TxtRagSoc2, 30, "", "AN_NOME")
        BindControl(Direction, Me.ClsAnag.DatiAnag.Indi, Me.UC_DatiAnag1.TxtIndi, 30, "", "AN_INDI")
        BindControl(Direction, Me.ClsAnag.DatiAnag.Indi2, Me.UC_DatiAnag1.TxtIndi2, 30, "", "AN_INDI2")
        BindControl(Direction, Me.ClsAnag.DatiAnag.Zip, Me.UC_DatiAnag1.TxtCAP, 10, "", "AN_ZIP")
        BindControl(Direction, Me.ClsAnag.DatiAnag.Com, Me.UC_DatiAnag1.TxtCom, 30, "", "AN_COM")
        BindControl(Direction, Me.ClsAnag.DatiAnag.Prov, Me.UC_DatiAnag1.TxtProv, 2, "", "AN_PROV")
        BindControl(Direction, Me.ClsAnag.DatiAnag.Naz, Me.UC_DatiAnag1.ComboNaz, 30, "", "AN_NAZ")
        BindControl(Direction, Me.ClsAnag.DatiAnag.Telefono, Me.UC_DatiAnag1.TextTelefono, 15, "", "AN_TELEFONO")
        BindControl(Direction, Me.ClsAnag.DatiAnag.EMail, Me.UC_DatiAnag1.SuperTextEmail, 90, "", "AN_EMAIL")
        BindControl(Direction, Me.ClsAnag.CodFiscale, Me.TextCFisc, 16, "", "AN_CFIS")
        BindControl(Direction, Me.ClsAnag.Sesso, Me.TxtSesso, 1, "", "AN_SESSO")
        BindControl(Direction, Me.ClsAnag.Badge, Me.TextBadge, 7, "", "AN_BADGE")
        BindControl(Direction, Me.ClsAnag.UtenteWindows, Me.TxtUtenteWindows, 50, "", "AN_UTENTEWINDOWS")
        BindControl(Direction, Me.ClsAnag.Foto, Me.SuperTextFoto, 90, "", "AN_FOTO")
        '------------------------------------
        BindControl(Direction, Me.ClsAnag.DataNasc, Me.DateTimeDataNasc, 0, "", "AN_DATANASC")
        BindControl(Direction, Me.ClsAnag.LuogoNasc, Me.TxtLuogoNasc, 30, "", "AN_LUOGONASC")
        BindControl(Direction, Me.ClsAnag.DataAss, Me.DateTimeDataAss, 0, "", "AN_DATAASS")
        BindControl(Direction, Me.ClsAnag.TipoAss, Me.TxtTipoAss, 30, "", "AN_TIPOASS")
        BindControl(Direction, Me.ClsAnag.DataDim, Me.DateTimeDataDim, 0, "", "AN_DATADIM")
        BindControl(Direction, Me.ClsAnag.TipoDim, Me.TxtTipoDim, 30, "", "AN_TIPODIM")
        BindControl(Direction, Me.ClsAnag.DALRIVIK, Me.ComboDALRIVIK, 5, "", "AN_DALRIVIK")
        BindControl(Direction, Me.ClsAnag.RespDALRIVIK, Me.CheckBoxRespDALRIVIK, 0, "", "AN_RESPCDC")
        BindControl(Direction, Me.ClsAnag.Stipendiato, Me.CheckBoxStipendiato, 0, "", "AN_STIPENDIATO")

        BindControl(Direction, Me.ClsAnag.BANCAAPP.IBAN, Me.TextIBAN, 50, "", "Coordinate della Banca su cui deve essere accreditato lo stipendio")
        BindControl(Direction, Me.ClsAnag.BANCAAPP.Banca, Me.TextBancaApp, 70, "", "Banca su cui deve essere accreditato lo stipendio")

        BindControl(Direction, Me.ClsAnag.Qual, Me.ComboQual, 4, "", "AN_QUAL")
        BindControl(Direction, Me.ClsAnag.Orologio, Me.ComboOrologio, 2, "", "AN_OROLOGIO")
        BindControl(Direction, Me.ClsAnag.Ruolo, Me.ComboRuolo, 30, "", "AN_RUOLO")

        BindControl(Direction, Me.ClsAnag.PartTime, Me.TxtPartTime, 0, "", "AN_PARTTIME")
        BindControl(Direction, Me.ClsAnag.PartTime1, Me.TxtPartTime1, 0, "", "AN_PARTTIME1")
        BindControl(Direction, Me.ClsAnag.PartTime1_Dal, Me.DateTimePartTime1_Dal, 0, "", "AN_PARTTIME1")
        BindControl(Direction, Me.ClsAnag.PartTime1_Al, Me.DateTimePartTime1_Al, 0, "", "AN_PARTTIME1")
        BindControl(Direction, Me.ClsAnag.PartTime2, Me.TxtPartTime2, 0, "", "AN_PARTTIME2")
        BindControl(Direction, Me.ClsAnag.PartTime2_Dal, Me.DateTimePartTime2_Dal, 0, "", "AN_PARTTIME2")
        BindControl(Direction, Me.ClsAnag.PartTime2_Al, Me.DateTimePartTime2_Al, 0, "", "AN_PARTTIME2")

        BindControl(Direction, Me.ClsAnag.DataScad_VisitaMedica, Me.DateTimeScad_VisitaMedica, 0, "", "AN_SCADENZA_1")
        BindControl(Direction, Me.ClsAnag.DataScad_DispositiviProtezIndividuale, Me.DateTimeScad_DispositiviProtezIndividuale, 0, "", "AN_SCADENZA_2")
        BindControl(Direction, Me.ClsAnag.DataScad_Patentino, Me.DateTimeScad_Patentino, 0, "", "AN_SCADENZA_3")

        BindControl(Direction, Me.ClsAnag.Note, Me.TxtNote, 0, "", "AN_NOTE")

        BindControl(Direction, Me.ClsAnag.Tur(1), Me.ComboTurno1, 3, "", "AN_TUR1")
        BindControl(Direction, Me.ClsAnag.Tur(2), Me.ComboTurno2, 3, "", "AN_TUR2")
        BindControl(Direction, Me.ClsAnag.Tur(3), Me.ComboTurno3, 3, "", "AN_TUR3")
        BindControl(Direction, Me.ClsAnag.Tur(4), Me.ComboTurno4, 3, "", "AN_TUR4")
        BindControl(Direction, Me.ClsAnag.Tur(5), Me.ComboTurno5, 3, "", "AN_TUR5")
        BindControl(Direction, Me.ClsAnag.Tur(6), Me.ComboTurno6, 3, "", "AN_TUR6")
        BindControl(Direction, Me.ClsAnag.Tur(7), Me.ComboTurno7, 3, "", "AN_TUR7")
        BindControl(Direction, Me.ClsAnag.Tur(8), Me.ComboTurno8, 3, "", "AN_TUR8")
        BindControl(Direction, Me.ClsAnag.Tur(9), Me.ComboTurno9, 3, "", "AN_TUR9")

        BindControl(Direction, Me.ClsAnag.TURNNOT, Me.CheckBoxTURNOT, 0, "", "AN_TURNNOT")
        BindControl(Direction, Me.ClsAnag.PAG_FESTNG, Me.CheckBoxPAG_FESTNG, 0, "", "AN_PAG_FESTNG")
        BindControl(Direction, Me.ClsAnag.PAG_STRAORD, Me.CheckBoxPAG_STRAORD, 0, "", "AN_PAG_STRAORD")
        BindControl(Direction, Me.ClsAnag.PAG_REPER, Me.CheckBoxPAG_REPER, 0, "", "AN_PAG_REPER")
        BindControl(Direction, Me.ClsAnag.MAXORESETT, Me.TxtMAXORESETT, 0, "", "AN_MAXORESETT")
        BindControl(Direction, Me.ClsAnag.GGFERIE, Me.TxtGGFERIE, 0, "", "AN_GGFERIE")
        BindControl(Direction, Me.ClsAnag.GGLAV, Me.TxtGGLAV, 0, "", "AN_GGLAV")
        BindControl(Direction, Me.ClsAnag.MINLAV, Me.TxtMINLAV, 0, "", "AN_MINLAV")
        BindControl(Direction, Me.ClsAnag.MINMAXSTRANNO, Me.TxtMINMAXSTRANNO, 0, "", "AN_MINMAXSTRANNO")
        BindControl(Direction, Me.ClsAnag.MINARROTPAGSTR, Me.TxtMINARROTPAGSTR, 0, "", "AN_MINARROTPAGSTR")
        '----------------------------------------------------------------
        If Direction = [Global].GlobalIOMode.OUTPUT Then
            ' A positive result is treated as failure; it returns before SetClsLink, so the menu
            ' bar keeps the previous instance. The menu bar's SaltaControlliValidazione flag and
            ' the current TxtCod text are passed along.
            Ris = Me.ClsAnag.Salva(Me.UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(Me.TxtCod.Text, VariantType.String, ""))
            If Ris > 0 Then
                AssociaControlli = False
                Exit Function
            End If
        End If
        ' Reached after every INPUT pass and after each successful save, so the menu bar always
        ' works on the current instance.
        Call Me.UC_MenuBar.SetClsLink(Me.ClsAnag)
        AssociaControlli = True
    End Function
    '-------------------------------------------------
    Function FPrint() As Boolean
        ' Saves first, asking only in insert mode; if the save fails nothing is printed and the
        ' result stays False.
        If Me.FSave(Me.IsInsert) = True Then
            ' Prints the instance just saved, since AssociaControlli replaced ClsAnag during the
            ' save.
            Call Me.ClsAnag.Print("Base", "", Nothing, Nothing)
            FPrint = True
        End If
    End Function
    '-------------------------------------------------
    Sub EliminaRecord()
        Dim Ris As Integer
        Dim MsgError As String
        ' In insert mode this copies TxtCod into KeyCod first, so the delete targets the code
        ' currently shown.
        Call AssociaControlliKey([Global].GlobalIOMode.OUTPUT)
        Me.ClsAnag = New LormeTo.Dipendente(Me.KeyCod, False)
        ' A positive result means the delete failed; the window then stays open and shows
        ' ValidateError if it is not empty.
        Ris = Me.ClsAnag.Elimina(Me.KeyCod, Nothing, True, Nothing)
        If Ris > 0 Then
            MsgError = Conv(Me.ClsAnag.ValidateError, VariantType.String, "")
            If MsgError <> "" Then
                Messaggio(MsgError, "", True, False, False)
            End If
        Else
            ' On success the window finishes the same way as after OK: hidden as a child, or
            ' closed with DialogResult True.
            If Me.UC_MenuBar.DisableClose = True Then
                Me.Owner = Nothing
                Me.Hide()
            Else
                DialogResult = True
            End If
        End If
    End Sub
    '-------------------------------------------------
    Private Sub BtnRicBanca_Click(sender As Object, e As RoutedEventArgs) Handles BtnRicBanca.Click
        Dim Ris As String
        ' DoEvents lets the wait cursor appear before the lookup blocks the UI thread.
        Me.Cursor = Input.Cursors.Wait
        Call Form.DoEvents()
        Ris = ALRINO.RicercaBancaFromIBAN(Me.TextIBAN.Text, "")
        ' An empty lookup result leaves any bank name already typed unchanged.
        If Ris <> "" Then
            Me.TextBancaApp.Text = Ris
        End If
        ' Clearing the cursor returns the window to its default cursor.
        Me.Cursor = Nothing
    End Sub
End Class
