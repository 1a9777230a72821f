' Edits one nation record in a modal WPF window, opened either to insert a new code or to change
' an existing one. On load, the key and the other fields are copied from a Nazioni object into the
' controls, and the menu bar's save, exit, delete and print events are routed to this window.
' Saving copies the controls back into that same object after a Yes/No confirmation and then calls
' Salva. Printing saves first, and deleting reloads the record by key. Each successful save or
' delete ends the dialog with DialogResult True.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports ClsB_Base.Global
Imports ClsB_Base
Imports GarroNor
Imports LormeTo
Imports ClsB_Base.GlobalF35

Partial Public Class NationEditWindow
    Inherits System.Windows.Window
    ''' <summary>
    ''' Code of the record being edited; in insert mode it is overwritten from TxtCod when saving or
    ''' deleting.
    ''' </summary>
    Dim KeyCod As String
    Dim IsInsert As Boolean
    ''' <summary>
    ''' Loaded on window load and kept between saves, so the field bindings always read and write
    ''' this instance.
    ''' </summary>
    Dim ClsObj As Nazioni

    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub
    '***************************************
    'gestione delle coppie codice - descriz.
    '***************************************
    Private Sub TABE08NA_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Inizializzo la Window
        SetWindow(Me, "Gestione Nazioni", True, True)
        'Verifica la congruenzaesistenza codice identificazione
        GeaForm.VerificaCodiceIdentificazione(False)
        'Barra Menu
        UC_MenuBar.SetControl(IsInsert, New Nazioni(""))
        AddHandler UC_MenuBar.FSave, AddressOf Me.btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf Me.btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf Me.EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf Me.FPrint
        '
        'Binding controlli x keys
        AssociaControlliKey(GlobalIOMode.MemoryToVideo)
        'Binding controlli x non keys
        AssociaControlli(GlobalIOMode.MemoryToVideo)
        '
        If IsInsert = False Then
            ' When editing an existing record, the key cannot be changed.
            PanelKey.IsEnabled = False
        End If
        '
        If Form.IsFormPermit(Name) = True Then


        Else
            ' Without permission for this form, the OK button is hidden.
            btnOk.Visibility = Visibility.Hidden
        End If

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If FSave() = False Then Return
        ' Exposes the saved code in a global so the caller can read it after the dialog closes.
        GBL_W_CODICE_MODIFICATO = TxtCod.Text
        Me.DialogResult = True
    End Sub

    Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' An empty code stops the save before any control is copied back.
        If Conv(TxtCod.Text, VariantType.String) = "" Then
            Wpf_MessageBox("Inserire il codice")
            Return False
        End If
        'Setta le proprietà x gestire la chiave 
        AssociaControlliKey(GlobalIOMode.VideoToMemory)
        'Setta le proprietà x gestire gli altri campi
        Return AssociaControlli(GlobalIOMode.VideoToMemory, ChiediConferma)

    End Function

    Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        '
        If Direction = GlobalIOMode.MemoryToVideo Or IsInsert Then
            ' When editing, reading from the screen skips the key, so KeyCod keeps the code the
            ' window was opened with.
            BindControl(Direction, KeyCod, TxtCod, 20, "", "")
        End If
    End Sub


    Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        '
        ' ''************
        ' ''Legge file
        ' ''************

        If Direction = GlobalIOMode.MemoryToVideo Then
            'Legge la classe e la visualizza
            ClsObj = New Nazioni(KeyCod)
            '
        End If
        ' TmpClsObj only checks whether the code already exists; the fields go into ClsObj.
        If Direction = GlobalIOMode.VideoToMemory Then
            'aggiorna la classe e il file
            Dim TmpClsObj = New Nazioni(KeyCod)
            '
            If ChiediConferma Then
                Dim Msg As String = Traduci("Si vuole salvare la registrazione ?")
                'Controllo esistenza lookup già caricato
                If IsInsert Then
                    ' The overwrite warning applies only in insert mode; editing keeps the plain
                    ' confirmation text.
                    If TmpClsObj.Exist Then
                        Msg = ""
                        Msg += Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(KeyCod, VariantType.String) + vbCrLf
                        Msg += Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                ' No is the default button, so pressing Enter does not save; any answer other than
                ' Yes returns before the fields are copied.
                If Wpf_MessageBox(Msg, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                Else
                    Return False
                End If
            End If

        End If
        '
        'Setta le proprietà x gestire la chiave 
        TxtCod.ToolTip = "La descrizione indicata può comparire sulla stampa dei documenti"
        BindControl(Direction, ClsObj.Sigla_Int, TxtSigla_Int, 3, "", "TA_SIGLA_INT")
        BindControl(Direction, ClsObj.Sigla_Int2, TxtSigla_Int2, 3, "", "TA_SIGLA_ISO3166")
        BindControl(Direction, ClsObj.Sigla_Int3, TxtSigla_Int3, 3, "", "TA_SIGLA_INT3")
        BindControl(Direction, ClsObj.Sigla, TxtSigla, 3, "", "TA_SIGLA")
        BindControl(Direction, ClsObj.BlackList, CheckBoxBlackList, 0, "", "TA_BLACKLIST")

        If Direction = GlobalIOMode.VideoToMemory Then
            'Controlli finali
            Dim i As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, CStr(Conv(TxtCod.Text, VariantType.String)))
            ' A positive result from Salva counts as failure and returns False, so callers keep
            ' the dialog open.
            If i > 0 Then
                Return False
            End If
        End If

        ' Called after both loading and saving, so the menu bar always holds the current object.
        UC_MenuBar.SetClsLink(ClsObj)
        Return True

    End Function

    Function FPrint() As Boolean
        ' Printing saves first, asking only in insert mode. If the save fails, nothing is printed
        ' and the function returns False by default.
        If FSave(IsInsert) = True Then
            ClsObj.Print("Base", "", Nothing, Nothing)
            Return True
        Else
        End If
    End Function

    Sub EliminaRecord()
        'Cancella virtuale del record
        AssociaControlliKey(GlobalIOMode.VideoToMemory)
        ClsObj = New Nazioni(KeyCod)
        ' A positive result shows the object's error and leaves the window open; otherwise
        ' DialogResult True closes it.
        Dim i As Integer = ClsObj.Elimina(KeyCod, True, Nothing, True)
        If i > 0 Then
            ClsObj.WPF_VisuaErrore()
            Return
        End If
        Me.DialogResult = True
    End Sub

End Class
