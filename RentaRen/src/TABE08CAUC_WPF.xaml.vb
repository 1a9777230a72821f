' Edits one accounting causal record in a WPF dialog: it loads the record for the given key into a
' code box, a description box and three account link fields, and writes them back on save, delete
' or print. Loading builds ClsObj from KeyCod, and saving then copies the screen values into that
' same object before calling Salva. The save, exit, delete and print events of the menu bar reach
' the same handlers as the OK and Cancel buttons. DialogResult becomes True after a successful
' save or delete and False on cancel.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form
Imports ClsB_BaseUC.UCWPF_LinkTable
Imports ClsB_Base.DBMaster
Imports ClsB_BaseUC.UCWPF_MenuBarGestione
Imports LormeTo.CausaleContabilita
Imports GarroNor

Partial Public Class CausaleContabilitaWindow

    ''' <summary>
    ''' Record key. AssociaControlliKey passes it to BindControl together with TxtCod, and every
    ''' CausaleContabilita built below is constructed from it.
    ''' </summary>
    Dim KeyCod As String
    ''' <summary>
    ''' Insert mode keeps the key panel editable, binds the key back from the screen on save and
    ''' enables the existing-key warning.
    ''' </summary>
    Dim IsInsert As Boolean

    Sub New(iKeyCod As String, iIsInsert As Boolean)

        InitializeComponent()

        KeyCod = iKeyCod
        IsInsert = iIsInsert

    End Sub


    ''' <summary>
    ''' FORM
    ''' </summary>
    Dim ClsObj As LormeTo.CausaleContabilita

    Private Sub TABE08CAUC_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        SetWindow(Me, "Gestione Causale Contabilità", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(IsInsert, New LormeTo.CausaleContabilita(""))


        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, Function() Me.FPrint()

        '-----------
        ALRINO.SetLinkTables(LinkTableConto, LormeTo.GEA_SetLinkTable.Contropartita, "Conto Dare proposto su Movimento Contabile", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableControp, LormeTo.GEA_SetLinkTable.Contropartita, "Conto Avere proposto su Movimento Contabile", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableContoIVA, LormeTo.GEA_SetLinkTable.Contropartita, "Conto IVA proposto su Movimento Contabile", "", True, True, False)
        '---------------------

        AssociaControlliKey(GlobalIOMode.LEGGE_CONTROLLI)
        ' This first read creates ClsObj. The save path reuses that object instead of creating a
        ' new one, so a save cannot run before this call.
        AssociaControlli(GlobalIOMode.LEGGE_CONTROLLI)

        If IsInsert = False Then
            ' An existing record keeps its key, so the key controls are locked.
            PanelKey.IsEnabled = False
        End If

        If Not IsFormPermit(Me.Name) Then

            btnOk.Visibility = Windows.Visibility.Hidden

        End If

    End Sub

    Private Sub btnCancel_Click() Handles btnCancel.Click

        Me.DialogResult = False

    End Sub

    Private Sub btnOk_Click() Handles btnOk.Click

        If FSave() Then

            ' The saved code goes into a global before the dialog closes.
            GBL_W_CODICE_MODIFICATO = TxtCod.Text
            Me.DialogResult = True

        End If

    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        ' An empty code, which includes a null converted to "", stops the save before anything is
        ' bound or written.
        If Conv(TxtCod.Text, VariantType.String, "") = "" Then
            GlobalF35.Wpf_MessageBox("Inserire il codice")
            Return False
        End If

        AssociaControlliKey(GlobalIOMode.AGGIORNA_DA_MASCHERA_A_CLASSE)
        Return AssociaControlli(GlobalIOMode.AGGIORNA_DA_MASCHERA_A_CLASSE, ChiediConferma)

    End Function


    Public Sub AssociaControlliKey(Direction As GlobalIOMode)

        ' The key is always shown on read. On save it is copied back only in insert mode, because
        ' in edit mode it cannot change.
        If Direction = GlobalIOMode.LEGGE_CONTROLLI Or IsInsert Then
            BindControl(Direction, KeyCod, TxtCod)
        End If


    End Sub

    Public Function AssociaControlli(Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        If Direction = GlobalIOMode.LEGGE_CONTROLLI Then ClsObj = New LormeTo.CausaleContabilita(KeyCod)

        If Direction = GlobalIOMode.AGGIORNA_DA_MASCHERA_A_CLASSE Then

            ' This object is loaded only to test Exist and is never saved.
            Dim ClsTmp As New LormeTo.CausaleContabilita(KeyCod)

            If ChiediConferma Then

                Dim Msg = Traduci("Si vuole salvare la registrazione ?")

                If IsInsert Then
                    If ClsTmp.Exist Then

                        Msg = ""
                        ' In insert mode an existing key replaces the generic question with an
                        ' overwrite warning.
                        Msg += Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " + Conv(KeyCod, VariantType.String, "") + vbCrLf
                        Msg += Traduci("Si vuole sovrascrivere ?")

                    End If
                End If

                ' No is the default button (Button2). Any answer other than Yes returns False
                ' before any control is bound.
                If GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                Else
                    Return False

                End If

            End If
        End If


        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione
E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"


        ' These same calls serve both reading and saving, so a new field needs one line here to
        ' work in both directions.
        BindControl(Direction, ClsObj.Descri, TxtDescri, 30, "", "TA_DESCRI")


        BindControl(Direction, ClsObj.Conto, LinkTableConto, 9, "", "TA_CONTO")
        BindControl(Direction, ClsObj.Controp, LinkTableControp, 9, "", "TA_CONTROP")
        BindControl(Direction, ClsObj.ContoIVA, LinkTableContoIVA, 9, "", "TA_CONTOIVA")

        If Direction = GlobalIOMode.AGGIORNA_DA_MASCHERA_A_CLASSE Then

            ' A positive result from Salva counts as failure and leaves the dialog open.
            Dim i As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String, ""))

            If i > 0 Then
                Return False
            End If

        End If

        ' The menu bar receives the current object after each load and each successful save.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True

    End Function

    Public Function FPrint() As Boolean

        ' Saves first, asking only in insert mode, so the print matches what is on screen. If the
        ' save fails, the function returns the default False.
        If FSave(IsInsert) Then

            ClsObj.Print("Base")

            Return True

        Else


        End If

    End Function

    Public Sub EliminaRecord()

        AssociaControlliKey(GlobalIOMode.AGGIORNA_DA_MASCHERA_A_CLASSE)
        ' ClsObj is rebuilt from the key after it has been bound, so in insert mode the delete
        ' targets the code shown on screen.
        ClsObj = New LormeTo.CausaleContabilita(KeyCod)
        Dim i As Integer = ClsObj.Elimina(KeyCod)

        ' On failure the object shows its own error and the dialog stays open.
        If i > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If

    End Sub

End Class
