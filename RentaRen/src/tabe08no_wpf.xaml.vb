Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_BaseUC.UCWPF_MenuBarGestione
Imports system.io
Imports ClsB_Base
Imports LormeTo
Imports GarroNor

Partial Public Class OptionalEditWindow

    ''' <summary>
    ''' Code of the record being edited. It is set by the constructor, shown in TxtCod, and used to
    ''' build the NoleggioOptionals objects for loading, the duplicate check and deletion.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' True when the window creates a new record. It keeps the key panel enabled, binds the key on
    ''' save and enables the overwrite warning for existing codes.
    ''' </summary>
    Private IsInsert As Boolean

    ''' <summary>
    ''' Record object created in Show mode and reused in Save mode. The fields are bound into it, it
    ''' is saved, and it is linked to the menu bar.
    ''' </summary>
    Private ClsObj As LormeTo.NoleggioOptionals

    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()

        KeyCod = iKeyCod
        IsInsert = iIsInsert

    End Sub

    ''' <summary>
    ''' The menu bar handlers are wired before loading. The key is bound before the other fields so
    ''' that TxtCod is filled first.
    ''' </summary>
    Private Sub TABE08NO_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        SetWindow(Me, "Gestione Optionals", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)


        UC_MenuBar.SetControl(IsInsert, New NoleggioOptionals(""), False, Nothing, False, False, False, False)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, Function() FPrint()


        AssociaControlliKey(GlobalIOMode.Show)
        AssociaControlli(GlobalIOMode.Show, ChiediConferma:=True)

        ' When editing, the key panel is locked so the code of an existing record cannot be
        ' changed.
        If IsInsert = False Then PanelKey.IsEnabled = False

        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Update) = False Then btnOk.Visibility = Windows.Visibility.Hidden

    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False

    End Sub

    ''' <summary>
    ''' If the save fails or is declined, the dialog stays open. On success, the code is published
    ''' in GBL_W_CODICE_MODIFICATO and the dialog closes with True.
    ''' </summary>
    Private Sub btnOk_Click()

        Dim iRisp As Boolean

        iRisp = FSave(True)
        If iRisp = False Then
            Exit Sub
        End If

        GBL_W_CODICE_MODIFICATO = TxtCod.Text

        DialogResult = True

    End Sub

    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean

        ' An empty code stops the save before any control is bound or any prompt is shown.
        If Conv(TxtCod.Text, VariantType.String, "") = "" Then
            Wpf_MessageBox("Inserire il codice", "", Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Return False
        End If

        AssociaControlliKey(GlobalIOMode.Save)

        Return AssociaControlli(GlobalIOMode.Save, ChiediConferma)

    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)


        ' In Save mode the key is bound only for inserts. When editing, KeyCod keeps the value
        ' given to the constructor.
        If Direction = GlobalIOMode.Show Or IsInsert = True Then
            BindControl(Direction, KeyCod, TxtCod, 4, "", "")
        End If


    End Sub

    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        ' Only Show mode creates ClsObj. Save mode binds into the object made by the earlier Show,
        ' so Show must run first, as Loaded does.
        If Direction = GlobalIOMode.Show Then
            ClsObj = New NoleggioOptionals(KeyCod)
        ElseIf Direction = GlobalIOMode.Save Then


            ' This temporary object is used only to check whether the code already exists.
            Dim xObjTmp As LormeTo.NoleggioOptionals = New NoleggioOptionals(KeyCod)
            Dim iMessage As String

            'Salvataggio
            If ChiediConferma = True Then
                iMessage = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Current, True, True, False)
                If IsInsert = True Then
                    If xObjTmp.Exist = True Then
                        iMessage = ""
                        iMessage = (iMessage & Traduci("Attenzione !!", GlobalLanguage.Current, True, True, False) & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave", GlobalLanguage.Current, True, True, False) & " : ") + Conv(KeyCod, VariantType.String, "") + vbNewLine
                        iMessage = iMessage & Traduci("Si vuole sovrascrivere ?", GlobalLanguage.Current, True, True, False)
                    End If

                End If

                ' The default button is the second one (No). Any answer other than Yes returns
                ' False before any field is bound or saved.
                If GlobalF35.Wpf_MessageBox(iMessage, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(Windows.Forms.MessageBoxDefaultButton.Button2, MessageBoxResult), False, False) <> Windows.Forms.DialogResult.Yes Then
                    Return False
                End If
            End If
        End If

        'Bind
        BindControl(Direction, ClsObj.Descrizione, TxtDescri, 30, "", "DESCRIZIONE")
        ' The same calls serve both directions: Show fills the controls from ClsObj, and Save
        ' copies the controls into it.
        BindControl(Direction, ClsObj.Costo, TxtCosto, 0, "", "COSTO")
        BindControl(Direction, ClsObj.Note, TextNote, 0, "", "OP_NOTE")

        'Salvataggio
        If Direction = GlobalIOMode.Save Then
            Dim iRet As Integer

            ' A result greater than zero means the save failed. Returning False keeps the dialog
            ' open.
            iRet = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""))
            If iRet > 0 Then
                Return False
            End If

        End If


        UC_MenuBar.SetClsLink(ClsObj)

        Return True
    End Function

    Public Function FPrint() As Boolean

        ' Confirmation is asked only for inserts. If the save fails, Exit Function returns the
        ' default False and nothing is printed.
        If FSave(ChiediConferma:=IsInsert) = True Then
            ClsObj.Print("Base", "", Nothing, Nothing)
            Return True
        Else
            Exit Function
        End If

    End Function


    ''' <summary>
    ''' The key is reread from TxtCod and a fresh object is built. If Elimina returns a value
    ''' greater than zero, the error is shown and the dialog stays open. Otherwise the dialog closes
    ''' with True.
    ''' </summary>
    Public Sub EliminaRecord()
        Dim iRet As Integer

        AssociaControlliKey(GlobalIOMode.Save)

        ClsObj = New NoleggioOptionals(KeyCod)
        iRet = ClsObj.Elimina(KeyCod, True, Nothing, True)

        If iRet > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            DialogResult = True
        End If

    End Sub

End Class
