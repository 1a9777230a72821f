' Lets the user edit a packaging record identified by a code. On load it wires the menu bar's
' save, exit, delete and print events to this window, fills the controls from the key and the
' record, and locks the key panel when editing an existing record. Saving first checks that the
' code is filled. It then asks for confirmation, with an overwrite warning if an inserted code
' already exists, copies the controls into the record held in ClsObj and calls its Salva. Delete
' and print work on the same key and record, and each successful action closes the window through
' DialogResult.
Imports System.Windows
Imports System.Windows.Controls

Imports ClsB_Base
Imports LormeTo
Imports GarroNor

Partial Public Class PackagingEditWindow
    '---------------------------------------------------------------
    Dim KeyCod As String
    Dim IsInsert As Boolean
    ''' <summary>
    ''' ClsObj is created when the window loads and replaced by EliminaRecord; saving and printing
    ''' use whichever instance is current.
    ''' </summary>
    Dim ClsObj As ImballoTab
    '---------------------------------------------------------------
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent.
        KeyCod = iKeyCod
        IsInsert = iIsInsert

    End Sub
    '-------------------------------------------------------------------------------------------------------------------------------
    Private Sub TABE08IMB_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Gestione Imballi", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        '27/11/2015
        UC_MenuBar.SetControl(IsInsert, New ImballoTab(""), False, Nothing, False, False, False, False)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint
        ALRINO.SetLinkTables(Me.LinkTableArt, GEA_SetLinkTable.Magaz, "Cod. Articolo dell'Imballo", "", True, True, False)
        AssociaControlliKey(GlobalIOMode.ToControls)
        AssociaControlli(GlobalIOMode.ToControls, True)
        ' In edit mode the identifying code cannot be changed, which matches AssociaControlliKey
        ' skipping the key when reading back.
        If Not IsInsert Then Me.PanelKey.IsEnabled = False
        If Not Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Modifica) Then Me.btnOk.Visibility = Visibility.Hidden
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' The window stays open if the code is empty, the user declines, or Salva reports an
        ' error.
        If FSave(True) = False Then Exit Sub
        [Global].GBL_W_CODICE_MODIFICATO = Me.TxtCod.Text
        Me.DialogResult = True
    End Sub

    Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' An empty code stops the save before any binding or confirmation takes place.
        If Conv(Me.TxtCod.Text, VariantType.String, "") = "" Then
            GlobalF35.Wpf_MessageBox("Inserire il codice", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Return False
        End If
        AssociaControlliKey(GlobalIOMode.FromControls)
        Return AssociaControlli(GlobalIOMode.FromControls, ChiediConferma)
    End Function

    Sub AssociaControlliKey(Direction As GlobalIOMode)
        ' The key is always written to TxtCod, but it is read back only when inserting.
        If Direction = GlobalIOMode.ToControls Or IsInsert Then '1020
            BindControl(Direction, KeyCod, Me.TxtCod, 20, "", "")
        End If
    End Sub

    Function AssociaControlli(Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' Only loading builds a new record; saving reuses the object created at load, so the
        ' bindings below overwrite its fields.
        If Direction = GlobalIOMode.ToControls Then ClsObj = New ImballoTab(KeyCod) '1020

        If Direction = GlobalIOMode.FromControls Then
            ' mdb02 is a separate instance, used only to check whether the code already exists.
            Dim mdb02 As New ImballoTab(KeyCod)
            If ChiediConferma = True Then
                Dim mMessaggio As String
                mMessaggio = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Corrente, True, True, False)
                If IsInsert = True Then 'funzione automatica di esistenza del codice
                    If mdb02.Exist = True Then
                        ' The message is replaced rather than extended, so an existing code shows
                        ' the overwrite warning instead of the plain save question.
                        mMessaggio = ""
                        mMessaggio = mMessaggio + Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) + " " + Traduci("Esiste già una registrazione con lo stesso codice o chiave", GlobalLanguage.Corrente, True, True, False) + " : " + Conv(KeyCod, VariantType.String, "") + vbNewLine
                        mMessaggio = mMessaggio + Traduci("Si vuole sovrascrivere ?", GlobalLanguage.Corrente, True, True, False)
                    End If
                End If
                Dim rQue As System.Windows.Forms.DialogResult
                rQue = GlobalF35.Wpf_MessageBox(mMessaggio, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False)
                ' Any answer other than Yes aborts before the fields are copied, and No is the
                ' default button.
                If rQue <> System.Windows.Forms.DialogResult.Yes Then
                    Return False
                End If
            End If
        End If

        Me.TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbNewLine _
                            & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

        ' The same calls serve both directions, loading the fields into the controls on ToControls
        ' and reading them back on FromControls.
        BindControl(Direction, ClsObj.COSTOXTONN, Me.TxtCostoTonn, 0, "", "TA_COSTOXTONN")
        BindControl(Direction, ClsObj.CodArt, Me.LinkTableArt, 18, "", "TA_CODART")

        If Direction = GlobalIOMode.FromControls Then 'Salva
            Dim mRit As Integer
            mRit = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(Me.TxtCod.Text, VariantType.String, ""))
            ' A positive result from Salva counts as failure; zero or less lets the save succeed.
            If mRit > 0 Then Return False
        End If

        ' The menu bar is given the current record after both loading and saving.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True
    End Function

    Function FPrint() As Boolean
        ' Printing first saves, asking only in insert mode, and prints only if that save succeeds.
        If FSave(IsInsert) = True Then
            ClsObj.Print("Base", "", Nothing, Nothing)
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub EliminaRecord()
        AssociaControlliKey(GlobalIOMode.FromControls)
        ' A new record is built from the key, so unsaved edits in the form do not affect the
        ' delete.
        ClsObj = New ImballoTab(KeyCod)
        Dim ris As Integer = ClsObj.Elimina(KeyCod, True, Nothing, True)
        ' A positive result means the delete failed; the error is shown and the window stays open.
        If ris > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If

        ' As with saving, a True DialogResult closes the window.
        Me.DialogResult = True
    End Sub
End Class
