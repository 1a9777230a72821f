' Lets the user view and edit one PresenzeMese record of monthly day, minute and absence totals in
' a WPF dialog, keyed by a code from LinkTableDipe, a year and a month. On load, the window fills
' the year box and month combo, then CaricaControlli binds the key and builds the record whose
' totals are shown in text boxes. Saving runs the same bindings with the other direction and then
' calls the record's Salva. The menu bar's save, exit, delete and print events are routed to
' handlers in this class. Loading must happen before any save or print, because saving reuses the
' object built during loading.
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports GarroNor
Imports LormeTo

Public Class MonthlyAttendanceForm

    ''' <summary>
    ''' Key of the record being edited. A MesePres of 0 means no month was given, and loading then
    ''' falls back to the current month.
    ''' </summary>
    Dim KeyCod As String = ""
    Dim AnnoPres As Integer = 0
    Dim MesePres As Integer = 0
    ''' <summary>
    ''' When False, the key panel is disabled after loading, and AssociaControlliKey leaves the key
    ''' alone on save.
    ''' </summary>
    Dim IsInsert As Boolean
    ''' <summary>
    ''' Built only in AssociaControlli's load branch and reused on save, so CaricaControlli must run
    ''' before FSave.
    ''' </summary>
    Dim ClsObj As PresenzeMese
    Public Sub New(ByVal iKeyCod As String, ByVal iAnnoPres As Integer, ByVal iMesePres As Integer, ByVal iIsInsert As Boolean)
        Me.InitializeComponent()

        KeyCod = iKeyCod
        AnnoPres = iAnnoPres
        MesePres = iMesePres
        IsInsert = iIsInsert
    End Sub

    Public Sub CaricaControlli()
        AssociaControlliKey(GlobalIOMode.Carica)
        AssociaControlli(GlobalIOMode.Carica)

    End Sub

    Private Sub PRES02M_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Call GlobalF35.SetWindow(Me, "Gestione Calcoli Mensili")
        GeaForm.VerificaCodiceIdentificazione()

        ' A blank record is registered first, and AssociaControlli replaces it with the loaded one
        ' through SetClsLink.
        UC_MenuBar.SetControl(IsInsert, New PresenzeMese("", 0, 0, True))
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ALRINO.SetLinkTables(LinkTableDipe, GEA_SetLinkTable.Pres_Dipe)

        ' Year and month default to today before the key is bound. A non-zero MesePres then
        ' overrides the month.
        TextAnno.Text = Conv(Now.Year)
        Form.SetComboBox_Mesi(ComboMese)
        ComboMese.Text = GetDescrizioneMese(Now.Month)


        If MesePres <> 0 Then
            ComboMese.Text = GetDescrizioneMese(MesePres)
        End If

        Me.CaricaControlli()

        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        ' Without the delete permission on this form, btnOk is hidden. The menu bar's save handler
        ' stays wired.
        If Form.IsFormPermit(Me.Name, , FormPermit_Verify.Delete) = False Then
            btnOk.Visibility = Windows.Visibility.Hidden
        End If

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' The dialog closes with True only when FSave succeeds. A declined confirmation or a failed
    ''' save keeps it open.
    ''' </summary>
    Private Sub btnOk_Click()
        If FSave() = False Then Exit Sub
        Me.DialogResult = True
    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        AssociaControlliKey(GlobalIOMode.Salva)
        Return AssociaControlli(GlobalIOMode.Salva, ChiediConferma)
    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)

        ' On save, the key is written back only for a new record, so an existing record's key
        ' cannot change here.
        If Direction = GlobalIOMode.Carica Or IsInsert = True Then

            Call BindControl(Direction, KeyCod, LinkTableDipe.TxtCod, 5)
            Call BindControl(Direction, AnnoPres, TextAnno, 0)
            '---------------------------------------------------------------------------------------
            If Direction = GlobalIOMode.Carica Then
                ' On load the month comes from the combo's text. For example, MesePres 0 in March
                ' leaves March's description in the combo, and GetNumeroMese sets MesePres to 3.
                ' On save the combo is positioned by index, so MesePres 3 gives index 2.
                MesePres = GetNumeroMese(ComboMese.Text)
            Else
                ComboMese.SelectedIndex = MesePres - 1
            End If
            '--------------------------------------------------------------------------------------------------------------

        End If

    End Sub

    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean


        Me.Cursor = Cursors.Wait

        If Direction = GlobalIOMode.Carica Then
            ClsObj = New PresenzeMese(KeyCod, AnnoPres, MesePres, True)
        End If

        If Direction = GlobalIOMode.Salva Then
            ' No is the default button. Any answer but Yes restores the cursor and returns False
            ' without binding or saving.
            If ChiediConferma = True Then
                Dim strMsg = Traduci("Si vuole salvare la registrazione ?")
                If GlobalF35.Wpf_MessageBox(strMsg, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then
                    Me.Cursor = Nothing
                    Exit Function
                End If
            End If
            '---------------------------------------------------------------------------------------

        End If

        ' Each call moves one total between ClsObj and its text box in the given direction. One
        ' list serves both loading and saving, so a field added here is handled both ways.
        Call BindControl(Direction, ClsObj.UltimoGiornoCalcolato, TxtUltGGCalc, 0)
        Call BindControl(Direction, ClsObj.Lavorati, TxtGGLav, 0)
        Call BindControl(Direction, ClsObj.Ferie_AA, TxtGG_FERIE_AA, 0)
        Call BindControl(Direction, ClsObj.Ferie_AP, TxtGG_FERIE_AP, 0)
        Call BindControl(Direction, ClsObj.GG_Fest_NG, TxtGGFEST_NG, 0)
        Call BindControl(Direction, ClsObj.GG_IndFes, TxtGGIndFes, 0)
        Call BindControl(Direction, ClsObj.GG_IndNot, TxtGGIndNot, 0)
        Call BindControl(Direction, ClsObj.GG_Turni_Rep, TxtGGTurniRep, 0)
        Call BindControl(Direction, ClsObj.MIN_Res_AP, TxtMinuti_Res_AP, 0)
        Call BindControl(Direction, ClsObj.MIN_Saldo_MP, TxtMinuti_SALDO_MP, 0)
        Call BindControl(Direction, ClsObj.MIN_DaFare, TxtMinuti_MIN_DAFARE, 0)
        Call BindControl(Direction, ClsObj.MIN_Fatti, TxtMinuti_MIN_FATTI, 0)
        Call BindControl(Direction, ClsObj.MIN_Compens, TxtMinuti_COMPENS, 0)
        Call BindControl(Direction, ClsObj.MIN_Reper, TxtMinuti_REPER, 0)
        Call BindControl(Direction, ClsObj.MIN_Reper_pag, TxtMinuti_REPER_PAG, 0)
        Call BindControl(Direction, ClsObj.MIN_Straor_pag, TxtMinuti_STRAOR_PAG, 0)
        Call BindControl(Direction, ClsObj.MIN_Saldo_Tot, TxtMinuti_SALDO_TOT, 0)
        Call BindControl(Direction, ClsObj.IndFes, TxtMinutiIndFes, 0)
        Call BindControl(Direction, ClsObj.IndNot, TxtMinutiIndNot, 0)
        Call BindControl(Direction, ClsObj.IndNotFes, TxtMinutiIndNotFes, 0)

        ' All absence-minute fields pass this identifier with an empty string, while the
        ' other-absences total uses its own identifier.
        Dim StrIdentificativo As String = "Minuti di Assenza fatti nel mese"
        Call BindControl(Direction, ClsObj.ASS_FERIE, TxtASS_FERIE, 0, "", StrIdentificativo)
        Call BindControl(Direction, ClsObj.ASS_PERMESSI, TxtASS_PERMESSI, 0, "", StrIdentificativo)
        Call BindControl(Direction, ClsObj.ASS_SCIOPERI, TxtASS_SCIOPERI, 0, "", StrIdentificativo)
        Call BindControl(Direction, ClsObj.ASS_MALATTIA, TxtASS_MALATTIA, 0, "", StrIdentificativo)
        Call BindControl(Direction, ClsObj.ASS_MALATTIAPROF, TxtASS_MALATTIAPROF, 0, "", StrIdentificativo)
        Call BindControl(Direction, ClsObj.ASS_INFORTUNIO, TxtASS_INFORTUNIO, 0, "", StrIdentificativo)
        Call BindControl(Direction, ClsObj.ASS_ASPETTATIVA100, TxtASS_ASPETTATIVA100, 0, "", StrIdentificativo)
        Call BindControl(Direction, ClsObj.ASS_ASPETTATIVA30, TxtASS_ASPETTATIVA30, 0, "", StrIdentificativo)
        Call BindControl(Direction, ClsObj.ASS_RECUPFERIE_AP, TxtASS_RECUPFERIE_AP, 0, "", StrIdentificativo)

        Call BindControl(Direction, ClsObj.ALTRE_ASSENZE, TxtAltreAssenze, 0, "", "GI_ALTRE_ASSENZE")

        If Direction = GlobalIOMode.Salva Then
            ' Any positive result from Salva is treated as a failure. The code is taken from the
            ' link table's text box, and ClsObj keeps the key it was built with during loading.
            If ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(LinkTableDipe.TxtCod.Text)) > 0 Then
                Me.Cursor = Nothing
                Return False
            End If
        End If

        UC_MenuBar.SetClsLink(ClsObj)

        Me.Cursor = Nothing
        Return True
    End Function

    Public Function FPrint() As Boolean
        ' Saves without asking first. Printing then uses a new PresenzeMese built from the current
        ' key fields rather than ClsObj, and nothing is printed if the save fails.
        If Me.FSave(False) Then
            Dim ClsTemp As New PresenzeMese(KeyCod, AnnoPres, MesePres, True)
            ClsTemp.StampaCartellino()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Wired to the menu's delete event, it only shows a message and deletes nothing.
    ''' </summary>
    Public Sub EliminaRecord()
        Messaggio("Funzione non disponibile")
    End Sub

End Class
