' A WPF dialog that edits the alternate code of one article for one customer/supplier, keyed by
' the customer/supplier code and our own article code. On load it sets up the window, sends the
' menu bar's save and exit to the OK and cancel handlers, configures the two lookup links, reads
' the record for the key given to the constructor and shows the key and alternate code in the
' controls. Saving reads the controls back into the key and then saves the record or deletes it.
' The dialog closes with True only after a successful write.
Imports System.Threading.Thread
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBMaster
Imports GarroNor
Imports LormeTo

'*****************************
Partial Public Class ArticleCodesWindow
    Inherits Window
    ' ********************************************************************************
    ' Oggetto
    ' ********************************************************************************
    Private PK   As CodiciArticoliClFor_Chiave
    ''' <summary>
    ''' Used only at load time to fill the alternate code box; Scrivi works on its own fresh
    ''' instance.
    ''' </summary>
    Private ClsObj As CodiciArticoliClFor
    ' ********************************************************************************
    ' New
    ' ********************************************************************************
    '-----------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub New(iPK As CodiciArticoliClFor_Chiave)
        InitializeComponent()
        ' Scrivi overwrites this key with whatever is in the two lookup boxes, so the record
        ' written can differ from the one loaded.
        Me.PK = iPK
    End Sub

    ' ********************************************************************************
    ' Init
    ' ********************************************************************************
    '-----------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub MAGA16G_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MAGA16G_WPF.Loaded
        '
        GlobalF35.SetWindow(Me, "", True, True)
        '
        GeaForm.VerificaCodiceIdentificazione(False)
        '
        UC_MenuBarPopup.SetControl(False, True, False)
        ' The menu bar's save goes through the same write-then-close path as the OK button, and
        ' its exit goes through cancel.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        '
        GarroNor.ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente/Fornitore", "", True, True, False)
        GarroNor.ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Ns.Codice Articolo", "", True, True, False)
        '
        ClsObj = New CodiciArticoliClFor(PK, Nothing)
        '
        BindControl(1, PK.CliFor, LinkTableCliFor.TxtCod, 5, "", "")
        BindControl(1, PK.CodArt, LinkTableCodArt.TxtCod, 18, "", "")
        BindControl(1, ClsObj.CodAlt, TxtCodAlt, 100, "", "")
        '
        LinkTableCliFor.Focus()
        '
    End Sub


    ' *******************************************************************************************
    ' Comandi
    ' *******************************************************************************************
    '-----------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub btnCancel_Click()
        ' Setting DialogResult closes a window opened with ShowDialog and hands the result back to
        ' the caller.
        Me.DialogResult = False
    End Sub
    '-----------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub btnOk_Click()
        ' On a failed write the dialog stays open so the user can correct the input.
        If Not Scrivi() Then Exit Sub
        Wait(0.1)
        Me.DialogResult = True
    End Sub


    ' *******************************************************************************************
    ' Scrivi
    ' *******************************************************************************************
    '-----------------------------------------------------------------------------------------------------------------------------------------------
    Function Scrivi() As Boolean
        ' This local hides the field, so the object loaded at startup is not reused here.
        Dim ClsObj As CodiciArticoliClFor
        Dim Errore As Integer
        ' ********************************************************************************
        BindControl(2, PK.CliFor, LinkTableCliFor.TxtCod, 5, "", "")
        BindControl(2, PK.CodArt, LinkTableCodArt.TxtCod, 18, "", "")
        '
        ClsObj = New CodiciArticoliClFor(PK, Nothing)
        Errore = 0
        '
        Dim TxCodAlt As String = ""
        BindControl(2, TxCodAlt, TxtCodAlt, 100, "", "")
        '
        If Conv(TxCodAlt, VariantType.String, "") <> "" Then
            ClsObj.CodAlt = Conv(TxCodAlt, VariantType.String, "")
            Errore = ClsObj.Salva(True, Nothing, Nothing)
        Else
            Errore = ClsObj.Elimina(Nothing)
        End If
        ' Only a positive value counts as failure; zero or below returns True.
        If Errore > 0 Then
            ClsObj.WPF_VisuaErrore()
            Return (False)
        End If
        '
        Return True
    End Function

    ' **************************************************************************
    ' funzione che consente il drag di tutta la schermata usando la parte
    ' non riempita con i link o similari 
    ' **************************************************************************
    '-----------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub MAGA16G_WPF_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' Pressing on any part of the window that does not handle the mouse itself lets the user
        ' drag the whole window.
        Me.DragMove()
    End Sub


End Class
'*****************************
