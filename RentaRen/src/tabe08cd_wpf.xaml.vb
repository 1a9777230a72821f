' Edits one record of a generic code-and-description table, where the table name, caption and key
' arrive packed in one ';'-separated string. On load the record is read into the code and
' description boxes, and the menu bar's save, exit, delete and print events are routed to this
' window's handlers. Saving runs the same binding routines in the reverse direction. It asks for
' confirmation and, on insert, warns before overwriting an existing key. The window closes with
' DialogResult True only when the store or delete succeeds.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form
Imports GarroNor.GeaForm

Public Class TableRecordEditWindow
    Dim NomeTabella As String = "???"

    Dim NomeLabel As String = ""
    Dim KeyCod As String

    Dim IsInsert As Boolean
    Dim ClsObj As LormeTo.TabellaCD

    Public Sub New(ByVal iKeyCod As String, iIsInsert As Boolean)
        InitializeComponent()

        ' Fields 1, 2 and 3 of iKeyCod, split on ';', give the table name, an optional label and
        ' the record key; an empty label is filled in on load.
        NomeTabella = CampoMemoRigaColonna(iKeyCod, 1, 1, ";")
        NomeLabel = CampoMemoRigaColonna(iKeyCod, 1, 2, ";")
        KeyCod = CampoMemoRigaColonna(iKeyCod, 1, 3, ";")

        IsInsert = iIsInsert
    End Sub

    Private Sub TABE08CD_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Without a label the caption falls back to the table name minus "TA_", so TA_ZONE gives
        ' the title "Gestione ZONE".
        If NomeLabel = "" Then NomeLabel = NomeTabella.Replace("TA_", "")

        SetWindow(Me, "Gestione " & NomeLabel, True, True)

        VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(IsInsert, New LormeTo.TabellaCD(NomeTabella, ""), False, Nothing, False, True, True, False)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        Dim c As New LormeTo.TabellaCD(NomeTabella, "")

        LabelCod.Text = Traduci(c.LabelCodice, GlobalLanguage.Corrente, True, True, False)
        TxtCod.MaxLength = c.LungCodice
        ' A table whose description length is 0 holds a code only, so the description label and
        ' box are hidden.
        If c.LungDescrizione = 0 Then
            LabelDescri.Visibility = Visibility.Hidden
            TxtDescri.Visibility = Visibility.Hidden
        Else
            LabelDescri.Text = Traduci(c.LabelDescrizione, GlobalLanguage.Corrente, True, True, False)
            TxtDescri.MaxLength = c.LungDescrizione
        End If

        ' Key first, then the rest: AssociaControlli builds ClsObj here, and later saves, prints
        ' and the menu bar link all rely on it already existing.
        AssociaControlliKey(GlobalIOMode.Oggetto2Video)
        AssociaControlli(GlobalIOMode.Oggetto2Video, True)

        ' In edit mode the key cannot be changed, which matches AssociaControlliKey reading the
        ' key back only when inserting.
        If Not IsInsert Then PanelKey.IsEnabled = False

        'CONTROLLO LA PERMISSIONE DELLA FORM
        If Not IsFormPermit(Me.Name, "", FormPermit_Verify.Modifica) Then btnOk.Visibility = Visibility.Hidden
    End Sub

    Private Sub btnCancel_Click() Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click() Handles btnOk.Click
        If Not FSave(True) Then Exit Sub

        ' Reached only after a successful save; the code is stored in GBL_W_CODICE_MODIFICATO
        ' before the dialog closes with True.
        GBL_W_CODICE_MODIFICATO = TxtCod.Text

        Me.DialogResult = True
    End Sub

    Function FSave(Optional ChiediConferma As Boolean = True) As Boolean
        ' An empty code stops the save before anything is read back from the screen or stored.
        If Conv(TxtCod.Text, VariantType.String, "") = "" Then
            Wpf_MessageBox("Inserire il codice", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Return False
        End If

        AssociaControlliKey(GlobalIOMode.Lettura2Oggetto)
        Return AssociaControlli(GlobalIOMode.Lettura2Oggetto, ChiediConferma)
    End Function

    Sub AssociaControlliKey(Direction As GlobalIOMode)
        ' Filling the screen always shows the key; reading it back happens only in insert mode,
        ' since the key panel is disabled otherwise.
        If Direction = GlobalIOMode.Oggetto2Video Or IsInsert Then
            BindControl(Direction, KeyCod, TxtCod, 0, "", "")
        End If
    End Sub

    Function AssociaControlli(Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean
        If Direction = GlobalIOMode.Oggetto2Video Then
            ClsObj = New LormeTo.TabellaCD(NomeTabella, KeyCod)
        End If

        If Direction = GlobalIOMode.Lettura2Oggetto Then
            ' A separate instance is built only to test whether the key already exists; ClsObj
            ' keeps the values being edited.
            Dim obj As New LormeTo.TabellaCD(NomeTabella, KeyCod)
            Dim MsgBoxVar As String
            If ChiediConferma Then
                MsgBoxVar = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Corrente, True, True, False)
                If IsInsert Then
                    If obj.Exist Then
                        MsgBoxVar = ""
                        MsgBoxVar = MsgBoxVar + Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) + " " _
                                  + Traduci("Esiste già una registrazione con lo stesso codice o chiave", GlobalLanguage.Corrente, True, True, False) + " : " _
                                  + Conv(KeyCod, VariantType.String, "") _
                                  + vbNewLine
                        MsgBoxVar += Traduci("Si vuole sovrascrivere ?", GlobalLanguage.Corrente, True, True, False)
                    End If
                End If
                ' Button2 makes No the default choice, and any answer other than Yes aborts the
                ' save with False.
                If Wpf_MessageBox(MsgBoxVar, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
                    Return False
                End If
            End If
        End If

        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbNewLine &
                         "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

        BindControl(Direction, ClsObj.Descri, TxtDescri, 30, "", "La descrizione indicata può comparire sulla stampa dei documenti")

        If Direction = GlobalIOMode.Lettura2Oggetto Then
            ' A positive result from Salva counts as failure and returns False, which keeps the
            ' window open; the current code text is passed along.
            Dim ris As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""))
            If ris > 0 Then Return False
        End If

        ' The menu bar is relinked to ClsObj after both loading and saving.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True
    End Function

    Public Function FPrint() As Boolean
        ' Printing first saves, asking only in insert mode, so the print matches the stored record.
        If FSave(IsInsert) Then
            ClsObj.Print("Base", "", Nothing, Nothing)
        Else
            Return False
        End If
        Return True
    End Function

    Sub EliminaRecord()
        AssociaControlliKey(GlobalIOMode.Lettura2Oggetto)  'ricarico la keycod

        ' A fresh object for the current key replaces ClsObj, so the delete works from the stored
        ' record rather than the edited one.
        ClsObj = New LormeTo.TabellaCD(NomeTabella, KeyCod)
        Dim Ris As Integer = ClsObj.Elimina(KeyCod, True, Nothing, True)

        ' On failure the error is shown and the window stays open; success closes it with True.
        If Ris > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If

        Me.DialogResult = True
    End Sub

End Class
