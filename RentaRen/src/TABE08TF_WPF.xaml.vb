' Edits or creates one invoice-type record, identified by a key code, in a WPF dialog. On load it
' fills the controls from a TipoFatture object built from that key and routes the menu bar's save,
' exit, delete and print events to this window. Saving runs the same binding routines in the
' Output direction: the key first, then the fields, then Salva on the object created at load. The
' dialog result becomes True after a successful save or delete and False on cancel.
Imports LormeTo
Imports ClsB_BaseUC
Imports ClsB_Base
Imports GarroNor


Public Class InvoiceTypeEditWindow
    ''' <summary>
    ''' Key of the record being edited; it is passed in by the caller and bound to TxtCod through
    ''' BindControl.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' True when creating a record: it unlocks the key panel, lets the key be bound back on save
    ''' and turns on the duplicate-code warning.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Created during the Input binding in Loaded; Output binding and Salva work on this same
    ''' instance, so Loaded must run before any save.
    ''' </summary>
    Private ClsObj As TipoFatture

    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    Private Sub TABE08TF_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call SetWindow(Me, "Gestione Tipo Fatture", True, True)

        Call VerificaCodiceIdentificazione(False)

        'Valorizza Click sui pulsanti
        UC_MenuBar.SetControl(IsInsert, New TipoFatture(""), False, Nothing, False, False, False, False)

        ' Handlers that set DialogResult close the window when it was opened with ShowDialog.
        AddHandler UC_MenuBar.FSave, AddressOf Me.btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf Me.btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf Me.EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf Me.FPrint

        'Associa i controlli chiave
        Call AssociaControlliKey(GlobalIOMode.Input)
        Call AssociaControlli(GlobalIOMode.Input, True)


        ' An existing record keeps its key fixed, and only insert mode lets a code be typed.
        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Modifica) = False Then
            btnOk.Visibility = Windows.Visibility.Hidden
        End If

    End Sub


    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub


    Private Sub btnOk_Click()
        ' On failure the window stays open for correction, and GBL_W_CODICE_MODIFICATO is left
        ' unchanged.
        If FSave() = False Then Exit Sub
        GBL_W_CODICE_MODIFICATO = TxtCod.Text
        Me.DialogResult = True
    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' An empty code stops the save with a message before any binding or write takes place.
        If Conv(Me.TxtCod.Text, VariantType.String, "") = "" Then
            Call Wpf_MessageBox("Inserire il codice", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.MessageBoxImage.None, System.Windows.MessageBoxResult.None, False, False)
            Return False
        End If
        ' The key is bound out before the fields, so the existence check in AssociaControlli is
        ' built from the key as bound from TxtCod.
        Call AssociaControlliKey(GlobalIOMode.Output)
        Return AssociaControlli(GlobalIOMode.Output, ChiediConferma)
    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' In edit mode the key is only shown and never written back.
        If Direction = GlobalIOMode.Input Or IsInsert Then
            BindControl(Direction, KeyCod, Me.TxtCod, 2, "", "")
        End If
    End Sub

    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim Ris As Integer
        Dim DomandaOk As String

        'Recupera
        If Direction = GlobalIOMode.Input Then
            ' Input reloads the record from the key, while Output reuses the instance created
            ' here.
            ClsObj = New TipoFatture(KeyCod)
        End If

        If Direction = GlobalIOMode.Output Then
            ' This separate instance serves only the duplicate-code check in insert mode.
            Dim lTipoFatture As New TipoFatture(KeyCod)

            ' With ChiediConferma False the save goes ahead with no prompt and no duplicate
            ' warning.
            If ChiediConferma = True Then
                DomandaOk = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.gslDefault, True, True, False)
                If IsInsert = True Then
                    'Verifica che non esista già lo stesso codice
                    If lTipoFatture.Exist = True Then
                        DomandaOk = ""
                        DomandaOk &= Traduci("Attenzione !!", GlobalLanguage.gslDefault, True, True, False) & " " & _
                                     Traduci("Esiste già una registrazione con lo stesso codice o chiave", GlobalLanguage.gslDefault, True, True, False) & " : " & _
                                     Conv(KeyCod, VariantType.String, "") & vbNewLine & ""

                        DomandaOk &= Traduci("Si vuole sovrascrivere ?", GlobalLanguage.gslDefault, True, True, False)
                    End If
                End If


                ' A No answer, which is the default button, leaves the function with its default
                ' value False, so nothing is saved.
                If Wpf_MessageBox(DomandaOk, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
                Else
                    Exit Function
                End If
            End If
        End If

        'Associa
        Me.TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbNewLine & _
                                 "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

        BindControl(Direction, ClsObj.Descri, Me.TxtDescri, 30, "", "TA_DESCRI")
        BindControl(Direction, ClsObj.Serie, Me.TxtSerie, 1, "", "TA_SERIE")
        BindControl(Direction, ClsObj.Modulo, Me.TxtModulo, 10, "", "TA_MODULO")
        BindControl(Direction, ClsObj.ModuliAlternativi, Me.TextModuliAlternativi, 0, "", "TA_MODULI_ALTERNATIVI")

        BindControl(Direction, ClsObj.MOVMAG, Me.CheckBoxMovMag, 0, "", "TA_MOVMAG")
        BindControl(Direction, ClsObj.MOVCONT, Me.CheckBoxMovCont, 0, "", "TA_MOVCONT")
        BindControl(Direction, ClsObj.NO_SCADENZE, Me.CheckBoxNoScadenze, 0, "", "TA_NO_SCADENZE")
        BindControl(Direction, ClsObj.NOTACREDITO, Me.CheckBoxNotaCredito, 0, "", "TA_NOTACREDITO")
        BindControl(Direction, ClsObj.CORRISPETTIVI, Me.CheckBoxCorrispettivi, 0, "", "TA_CORRISPETTIVI")
        BindControl(Direction, ClsObj.INCLUDIINSPESOMETRO, Me.CheckBoxIncludiInSpesometro, 0, "", "Determina se includere o escludere il documento nell'Esterometro" & vbNewLine & _
                                     "Con priorità rispetto alle regole generali indicate")


        BindControl(Direction, ClsObj.FPA_TIPO, Me.TxtFPA_Tipo, 4, "", "TA_FPA_TIPO")

        'Salva
        If Direction = GlobalIOMode.Output Then
            ' A result greater than zero counts as failure: the function returns False and the
            ' menu bar link is not updated.
            Ris = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(Me.TxtCod.Text, VariantType.String, ""))
            If Ris > 0 Then Return False
        End If

        'imposta Link
        Call UC_MenuBar.SetClsLink(ClsObj)


        ' Reached after an Input load or after a successful Output save.
        Return True
    End Function
    Public Function FPrint() As Boolean
        ' Saves first, asking only in insert mode, so the printed record matches the window; if the
        ' save fails, nothing is printed and False is returned.
        If Me.FSave(IsInsert) Then
            CType(ClsObj, DBClass).Print("Base", "", Nothing, Nothing)
            Return True
        Else
            ' Leaves FPrint returning its default value False.
            Exit Function
        End If

    End Function


    Public Sub EliminaRecord()
        Dim Ris As Integer
        ' Binding the key out means that, in insert mode, the code typed in TxtCod is the one
        ' deleted.
        Call AssociaControlliKey(GlobalIOMode.Output)

        ClsObj = New TipoFatture(KeyCod)
        Ris = ClsObj.Elimina(KeyCod, True, Nothing, True)
        ' If deletion fails, the error is shown and the window stays open; otherwise the dialog
        ' closes with True.
        If Ris > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If
    End Sub

End Class
