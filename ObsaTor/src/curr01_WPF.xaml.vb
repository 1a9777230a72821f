' Edits one curriculum record in a WPF dialog, identified by a key code and opened either to
' insert or to edit. On load it wires the shared menu bar's save, exit, delete and print events to
' this window and fills the lookup combos. It then reads the record into the controls by running
' AssociaControlliKey and AssociaControlli in GET direction. Saving runs the same two methods in
' SET direction: the key is read first, a fresh Curricula is loaded for it, the fields are copied
' from the controls and Salva is called, where a positive result means failure. ClsAnag holds the
' most recently built Curricula, which printing and the second-interview form use.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_BaseUC
Imports GarroNor

Class CurriculumWindow

    ''' <summary>
    ''' Record key; on save or delete it is replaced by the key text box only in insert mode,
    ''' because AssociaControlliKey reads it back only then.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' True opens the dialog for a new record: the key panel stays editable, saving warns about an
    ''' existing key, and the menu bar is set up for insert.
    ''' </summary>
    Private IsInsert As Boolean

    Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()
        Me.KeyCod = iKeyCod
        Me.IsInsert = iIsInsert
    End Sub

    ''' <summary>
    ''' The lookup combos are filled before the GET bind at the end, so they already hold their
    ''' lists when values are written to them.
    ''' </summary>
    Private Sub CURR01_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'INIZIO RPT--------------------------------------------
        GlobalF35.SetWindow(Me, "Gestione Curriculum", True, True)
        'FINE RPT----------------------------------------------

        GeaForm.VerificaCodiceIdentificazione(False)


        ' The menu bar starts with a blank Curricula; the loaded record is linked later by
        ' SetClsLink at the end of AssociaControlli.
        Me.UC_MenuBar.SetControl(IsInsert, New Curricula("", False), False, Nothing, False, False, False, False)


        ' Save goes through btnOk_Click, so a successful save closes the dialog with DialogResult
        ' True, while Exit closes it with False.
        AddHandler Me.UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler Me.UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler Me.UC_MenuBar.FDelete, AddressOf Me.EliminaRecord
        AddHandler Me.UC_MenuBar.FPrint, AddressOf Me.FPrint

        CreaBarraMenu()

        Me.SuperTextFileCV.SetControl(UCWPF_SuperText.TypeOfText.File, "File Curriculum", GlobalFileType.curriculum, Nothing)

        LormeTo.Gea.SetComboBox_Competenze(Me.ComboCompetenze1)
        LormeTo.Gea.SetComboBox_Competenze(Me.ComboCompetenze2)
        LormeTo.Gea.SetComboBox_Competenze(Me.ComboCompetenze3)
        LormeTo.Gea.SetComboBox_Competenze(Me.ComboCompetenze4)
        LormeTo.Gea.SetComboBox_Competenze(Me.ComboCompetenze5)
        LormeTo.Gea.SetComboBox_Competenze(Me.ComboCompetenze6)
        LormeTo.Gea.SetComboBox_Competenze(Me.ComboCompetenze7)
        LormeTo.Gea.SetComboBox_Competenze(Me.ComboCompetenze8)
        LormeTo.Gea.SetComboBox_ValLing(Me.ComboInglese)
        LormeTo.Gea.SetComboBox_ValLing(Me.ComboFrancese)
        LormeTo.Gea.SetComboBox_ValLing(Me.ComboSpagnolo)
        LormeTo.Gea.SetComboBox_ValLing(Me.ComboTedesco)
        LormeTo.Gea.SetComboBox_Diploma(Me.ComboDiploma)
        LormeTo.Gea.SetComboBox_Laurea(Me.ComboLaurea)
        LormeTo.Gea.SetComboBox_Dipendente(Me.ComboCollDa)
        Me.SuperTextEMail.SetControl(UCWPF_SuperText.TypeOfText.EmailAddress, "")

        LormeTo.Gea.SetRadioButton_TipoBlocco(Me.SuperRadioButtonBlocco)

        ' Shows DataUltMod, which is bound last in AssociaControlli; the user cannot edit it here.
        Me.DateTimeDataInser.IsEnabled = False

        AssociaControlliKey(GlobalIOMode.GET)
        AssociaControlli(GlobalIOMode.GET, True)

        ' When editing an existing record the key cannot be changed, which matches
        ' AssociaControlliKey ignoring the key box on SET unless inserting.
        If Not Me.IsInsert Then
            Me.PanelKey.IsEnabled = False
        End If


        If Not Form.IsFormPermit(Me.Name) Then Me.btnOk.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Adds a Documenti menu to the menu bar with one entry, which prints the second-interview form
    ''' through StampaColl2.
    ''' </summary>
    Sub CreaBarraMenu()
        Dim extDocumenti As Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Documenti")
        extDocumenti.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa Modulo Secondo Colloquio", AddressOf StampaColl2, "print.png"))
        Me.UC_MenuBar.AddMenu(extDocumenti)
    End Sub

    ''' <summary>
    ''' Prints from ClsAnag, the Curricula built by the most recent bind or delete, not from the
    ''' current contents of the controls.
    ''' </summary>
    Sub StampaColl2()
        Me.ClsAnag.StampaCurriculum("", "")
    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub
    ''' <summary>
    ''' A declined confirmation or a failed save leaves the dialog open.
    ''' </summary>
    Private Sub btnOk_Click()
        If Not Me.FSave(True) Then Exit Sub
        DialogResult = True
    End Sub

    Private ClsAnag As Curricula

    ''' <summary>
    ''' The key is bound first because AssociaControlli builds its Curricula from KeyCod.
    ''' </summary>
    Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        AssociaControlliKey(Global.ClsB_Base.Global.GlobalIOMode.SET)
        Return AssociaControlli(Global.ClsB_Base.Global.GlobalIOMode.SET, ChiediConferma)
    End Function


    Sub AssociaControlliKey(ByVal Direction As Global.ClsB_Base.Global.GlobalIOMode)
        ' In GET the key is shown in TxtCod; in SET it is taken from TxtCod only when inserting,
        ' since the key panel is disabled when editing.
        If Direction = ClsB_Base.Global.GlobalIOMode.GET Or Me.IsInsert Then
            Global.ClsB_Base.Global.BindControl(Direction, Me.KeyCod, Me.TxtCod)
        End If
        Dim tmpClsCurr As New Curricula(KeyCod)
    End Sub

    Function AssociaControlli(ByVal Direction As Global.ClsB_Base.Global.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        ' A new Curricula is built from KeyCod on every call, so in SET mode the fields are copied
        ' onto a freshly loaded object and Exist reflects the key as typed.
        ClsAnag = New Curricula(KeyCod, Me.IsInsert)

        Dim ListaCompetenze() As String

        Dim Mess As String
        If Direction = ClsB_Base.Global.GlobalIOMode.SET Then
            ' In insert mode, an existing record with the same key turns the question into an
            ' overwrite warning; answering No returns False before any field is copied.
            If ChiediConferma Then
                Mess = Traduci("Si vuole salvare la registrazione ?")
                If Me.IsInsert Then
                    If ClsAnag.Exist Then
                        Mess = ""
                        Mess += Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " + Conv(Me.KeyCod, VariantType.String) + vbCrLf
                        Mess += Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                If GlobalF35.Wpf_MessageBox(Mess, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Windows.Forms.DialogResult.Yes Then
                Else
                    Return False
                End If
            End If

        End If

        Dim Risultato As Integer

        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Nome, Me.TxtNome)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Sesso, Me.TxtSesso, MaxLength:=1)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Indirizzo, Me.TxtIndirizzo)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.LuogoNasc, Me.TxtLuogoNasc)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.DataNasc, Me.DateTimeDataNasc)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Telefono, Me.TxtTel)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.EMail, Me.SuperTextEMail)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.ConsensoTrattamento, Me.CheckBoxConsenso)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.FileCV, Me.SuperTextFileCV)

        ' The competence list is one-based: slots 1 to 8 map to the eight combos in order.
        If Direction = ClsB_Base.Global.GlobalIOMode.GET Then
            ListaCompetenze = ClsAnag.GetCompetenze
            Me.ComboCompetenze1.Text = Conv(ListaCompetenze(1), VariantType.String)
            Me.ComboCompetenze2.Text = Conv(ListaCompetenze(2), VariantType.String)
            Me.ComboCompetenze3.Text = Conv(ListaCompetenze(3), VariantType.String)
            Me.ComboCompetenze4.Text = Conv(ListaCompetenze(4), VariantType.String)
            Me.ComboCompetenze5.Text = Conv(ListaCompetenze(5), VariantType.String)
            Me.ComboCompetenze6.Text = Conv(ListaCompetenze(6), VariantType.String)
            Me.ComboCompetenze7.Text = Conv(ListaCompetenze(7), VariantType.String)
            Me.ComboCompetenze8.Text = Conv(ListaCompetenze(8), VariantType.String)
        Else
            ' ReDim(10) gives indexes 0 to 10; only slots 1 to 8 are filled and the others stay
            ' Nothing.
            ReDim ListaCompetenze(10)
            ListaCompetenze(1) = Me.ComboCompetenze1.Text
            ListaCompetenze(2) = Me.ComboCompetenze2.Text
            ListaCompetenze(3) = Me.ComboCompetenze3.Text
            ListaCompetenze(4) = Me.ComboCompetenze4.Text
            ListaCompetenze(5) = Me.ComboCompetenze5.Text
            ListaCompetenze(6) = Me.ComboCompetenze6.Text
            ListaCompetenze(7) = Me.ComboCompetenze7.Text
            ListaCompetenze(8) = Me.ComboCompetenze8.Text
            ClsAnag.SetCompetenze(ListaCompetenze)
        End If

        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.AttCorr, Me.TxtAttCorr, MaxLength:=30000)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Ditta, Me.TxtDitta)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Note, Me.TextNote, MaxLength:=30000)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Inglese, Me.ComboInglese)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Francese, Me.ComboFrancese)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Spagnolo, Me.ComboSpagnolo)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Tedesco, Me.ComboTedesco)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Altre, Me.TxtAltre)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Laurea, Me.ComboLaurea)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.VotoDiploma, Me.TxtVotoDiploma)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Diploma, Me.ComboDiploma)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.VotoLaurea, Me.TxtVotoLaurea)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Corsi, Me.TxtCorsi)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.Blocco, Me.SuperRadioButtonBlocco)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.DataBlocco, Me.DateTimeBlocco)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.CollDa, Me.ComboCollDa)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.CollIl, Me.DateTimeCollIl)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.CollNote, Me.TxtCollNote)
        Global.ClsB_Base.Global.BindControl(Direction, ClsAnag.DataUltMod, Me.DateTimeDataInser)

        If Direction = ClsB_Base.Global.GlobalIOMode.SET Then
            ' Salva receives the menu bar's SaltaControlliValidazione flag and the key box text; a
            ' positive result means failure and makes FSave report False.
            Risultato = ClsAnag.Salva(Me.UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(Me.TxtCod.Text, VariantType.String))
            If Risultato > 0 Then
                Return False
            End If
        End If

        ' Reached after a GET or a successful save; links the current record to the menu bar.
        Me.UC_MenuBar.SetClsLink(ClsAnag)
        Return True

    End Function

    Function FPrint() As Boolean
        ' Prints only if the save succeeded; the save asks for confirmation only in insert mode.
        If Me.FSave(Me.IsInsert) Then
            ' Prints from the Curricula that FSave has just saved.
            ClsAnag.Print("Base", "", Nothing, Nothing)
            Return True
        Else
            Return False
        End If
    End Function

    Sub EliminaRecord()

        ' The key is read first so that a key typed in insert mode is the one deleted.
        AssociaControlliKey(GlobalIOMode.SET)

        Me.ClsAnag = New Curricula(Me.KeyCod)
        Dim Risultato As Integer = Me.ClsAnag.Elimina(Me.KeyCod, Nothing, True, Nothing)
        ' A positive result means failure; if ValidateError is empty nothing is shown and the
        ' dialog stays open, while success closes it with DialogResult True.
        If Risultato > 0 Then
            Dim IsErrorValidate As String = Conv(Me.ClsAnag.ValidateError, VariantType.String)
            If IsErrorValidate <> "" Then
                Messaggio(IsErrorValidate, "", True, False, False)
            End If
        Else
            DialogResult = True
        End If


    End Sub

End Class
