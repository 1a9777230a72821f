' Edits one quotation record, keyed by an article code and a validity date, in a modal WPF dialog.
' The constructor stores the key and the insert/edit mode and wires the menu bar's save, exit and
' delete events to the handlers below. On load, the key and the quotation value are pushed into
' the controls. Saving and deleting first read the key back from the controls and then build a
' fresh Quotazioni from the key fields. Only a successful save or delete closes the dialog with a
' True result.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC
Imports GarroNor
Imports IxleTro
Imports DorroVo
Imports System.Windows.Controls.Primitives

Public Class QuotationWindow


#Region " Dichiarazione Variabili Interne "
    Private KeyCod As String
    Private KeyData As Date
    Private IsInsert As Boolean
    Private ClsQuota As Quotazioni
#End Region

#Region " Init "
    Sub New(ByVal iCod As String, ByVal iData As Date, ByVal iIsInsert As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        KeyCod = iCod
        KeyData = iData

        IsInsert = iIsInsert
        GlobalF35.SetWindow(Me, "Gestione Quotazione", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(IsInsert, New Quotazioni(Nothing), False, Nothing, False, True, False, False)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        UC_MenuBarPopup.SetControl(False, False, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        GarroNor.ALRINO.SetLinkTables(LinkTableArt, GEA_SetLinkTable.Magaz, , , True, True)
        ' In edit mode the key panel is locked so the record's key cannot change; ModKey unlocks
        ' it.
        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        ' When the form is not permitted, the popup menu's OK button is hidden.
        If Form.IsFormPermit(Me.Name, "") = False Then
            UC_MenuBarPopup.BtnOK.Visibility = Visibility.Hidden
        End If

    End Sub

    Private Sub LIST04_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyClass.Loaded
        AssociaControlliKey([Global].GlobalIOMode.SET_CONTROL)

        AssociaControlli([Global].GlobalIOMode.SET_CONTROL)
    End Sub

    Public Sub ModKey()
        Me.PanelKey.IsEnabled = True

    End Sub


    Public Sub AssociaControlliKey(ByVal Direction As [Global].GlobalIOMode)
        Dim ClsMg As New Quotazioni(KeyCod, KeyData)
        ' On GET_CONTROL in edit mode the key is not read from the controls, so KeyCod and KeyData
        ' stay as passed to the constructor.
        If Direction = [Global].GlobalIOMode.SET_CONTROL Or IsInsert = True Then
            BindControl(Direction, KeyCod, LinkTableArt, 18, , "Codice Articolo della materia prima")
            BindControl(Direction, KeyData, UC_DI_DataQuot, 0, , "Data di validità della quotazione")
        End If

    End Sub

#End Region

#Region " Associa Controlli "
    Public Function AssociaControlli(ByVal Direction As [Global].GlobalIOMode) As Boolean
        ' Built from the key fields, so AssociaControlliKey must run with GET_CONTROL before this
        ' in the save path.
        Dim ClsMg As New Quotazioni(KeyCod, KeyData)
        Dim LL As String
        If Direction = [Global].GlobalIOMode.GET_CONTROL Then
            LL = Traduci("Si vuole salvare la registrazione ?")
            If IsInsert = True Then
                If ClsMg.Exist = True Then
                    LL = ""
                    LL &= Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & vbCrLf
                    LL &= Traduci("Si vuole sovrascrivere ?")
                End If
            End If
            ' Exit Function leaves the Boolean result at its default of False, so answering No
            ' keeps the dialog open.
            If Wpf_MessageBox(LL, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> System.Windows.Forms.DialogResult.Yes Then
                Exit Function
            End If
        End If

        ' Direction decides whether TextValore is filled from the record or read back into it.
        BindControl(Direction, ClsMg.Quotazione, TextValore, 0, , "TA_QUOTAZIONE")

        If Direction = [Global].GlobalIOMode.GET_CONTROL Then

            Dim Tmp As Integer
            Tmp = ClsMg.Salva(UC_MenuBar.SaltaControlliValidazione)
            ' A positive result from Salva counts as failure; returning False stops btnOk_Click
            ' from closing the window.
            If Tmp > 0 Then
                Return False
            End If
        End If

        UC_MenuBar.SetClsLink(ClsMg)

        Return True
    End Function

#End Region


#Region " Elimina Record "
    Public Sub EliminaRecord()
        ' Reads the key from the controls first, so in insert mode the record deleted is the one
        ' currently entered.
        AssociaControlliKey([Global].GlobalIOMode.GET_CONTROL)
        Dim ClsMg As New Quotazioni(KeyCod, KeyData)
        Dim Tmp As Integer
        Tmp = ClsMg.Elimina()
        If Tmp > 0 Then
            Dim ValError As String
            ValError = CType(Conv(ClsMg.ValidateError, VariantType.String, ""), String)
            ' A failure with an empty error text shows no message, and the dialog stays open.
            If ValError <> "" Then
                Messaggio(ValError)
            End If
        Else
            DialogResult = True
        End If
    End Sub

#End Region

#Region " Pulisci I Controlli "
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub
#End Region

#Region " Aggiorna Dizionario "

    Private Sub btnOk_Click()
        ' The key must be read before AssociaControlli, which builds its record from KeyCod and
        ' KeyData.
        AssociaControlliKey([Global].GlobalIOMode.GET_CONTROL)
        Dim TmpOk As Boolean
        TmpOk = AssociaControlli([Global].GlobalIOMode.GET_CONTROL)
        If TmpOk = False Then
            Exit Sub
        End If
        Me.DialogResult = True
    End Sub
#End Region

End Class
