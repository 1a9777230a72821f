' Edits one promotion row in a modal WPF dialog. On load, AssociaControlli copies the fields of
' Riga into the controls. The save action checks that an article code is present, copies the
' controls back into Riga and closes with DialogResult True, while exit closes with False. Riga
' must hold the row before the window loads.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global
Imports GarroNor.GeaForm
Imports LormeTo

Partial Public Class PromotionRowWindow
    Inherits Window
    Public Riga As Promozioni_Righe
    Public NumMov As Long
    Public Causale As String
    Public DataComp As Date
    Public NumDoc As GEA_Numero_Esterno
    Public CliFor As String


    Public Sub New(Optional iCausale As String = "", Optional StartControp As String = "")
        InitializeComponent()
        ' An empty argument leaves Causale at its current value.
        If iCausale <> "" Then Causale = iCausale
        Call GlobalF35.SetWindow(CType(Me, Window), "Riga Promozione", True, True)
        Call VerificaCodiceIdentificazione(False)

        UC_MenuBarPopup.SetControl(False, True, False)
        ' Save and exit from the popup menu bar run the OK and cancel handlers below.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Call GarroNor.ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)
    End Sub

    Private Sub LIST03AR_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Call AssociaControlli(GlobalIOMode.UI)
        Wait(0.1)
    End Sub

    'FUNZIONE DI ASSOCIAZIONE DELLE PROPRIETÀ AI CONTROLLI
    Public Sub AssociaControlli(Direction As GlobalIOMode)
        'AssociaControlliToStruct ********************************************
        Call BindControl(Direction, Riga.CodArt, LinkTableCodArt.TxtCod, 5, , "LS_CODART")
        Call BindControl(Direction, Riga.CodArt_Desc, LinkTableCodArt.TxtDesc, , , "LS_CODART")
        Call BindControl(Direction, Riga.Prezzo.Prezzo, TextPrezzo, , , "LS_PREZZO")
        Call BindControl(Direction, Riga.Prezzo.Sc1, TextScontoPerc, , , "LS_SC1")
        Call BindControl(Direction, Riga.ScValore, TextScontoVal, , , "LS_SCVALORE")
        Call BindControl(Direction, Riga.NPezziMin, TextPezziMin, , , "LS_NPEZZIMIN")
        Call BindControl(Direction, Riga.QtaM, TextM, , , "LS_M")
        Call BindControl(Direction, Riga.QtaN, TextN, , , "LS_N")

        If Direction = GlobalIOMode.SAVE Then
        End If
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        Dim Errore As String = ""

        ' Messages collect one per line, and the article code is the only required field, so an
        ' empty code blocks saving.
        If LinkTableCodArt.TxtCod.Text = "" Then Errore += "Articolo obbligatorio" & vbCrLf

        If Errore <> "" Then
            Call Messaggio(Errore, , True)
        Else
            ' Riga is written only after validation passes, so a cancelled or rejected edit leaves
            ' it unchanged.
            Call AssociaControlli(GlobalIOMode.SAVE)

            ' Setting DialogResult closes the dialog and reports the outcome to the caller.
            Me.DialogResult = True
        End If
    End Sub

End Class
