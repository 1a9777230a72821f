' A WPF dialog that edits one address record held in the public field Riga, which the caller must
' set before the window loads. On load it prepares the window, routes the menu bar's save and exit
' events to the OK and Cancel handlers, and copies Riga's values into the controls through
' AssociaControlli in load mode. OK runs the same method in save mode to copy the controls back
' into Riga, then closes with a true result; Cancel closes with false and leaves Riga as it was.
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base.[Global]
Imports GarroNor

Public Class AnagraficaWindow
    Public Riga As LormeTo.Anag_IndAlt

#Region "Window_Loaded"
    Private Sub ANAG01IA_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles ANAG01IA_WPF.Loaded


        'Inizializzazioni maschera -------------------------------------------------------------------- 
        ClsB_Base.GlobalF35.SetWindow(Me, "", True, True)



        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBarPopup.SetControl(False, True, False)
        ' Both menu bar events reuse the button handlers, so saving and exiting follow one path
        ' whichever control triggers them.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        UC_DatiAnag1.SetControl(True, True)

        'Colleggamento dei controlli ai valori(da valore a controllo, stessa chiamata per le altre maschere)
        AssociaControlli(GlobalIOMode.Carica)

        'focus iniziale
        UC_DatiAnag1.TxtRagSoc.Focus()

    End Sub
#End Region

#Region "Cancel Button"
    Private Sub btnCancel_Click()

        DialogResult = False
        'Esci
    End Sub
#End Region

#Region "Ok Button"
    Private Sub btnOk_Click()

        AssociaControlli(GlobalIOMode.Salva)
        'E' come una wait
        Wait(0.1)

        ' Setting DialogResult closes a window opened with ShowDialog and returns this value to
        ' the caller.
        DialogResult = True

    End Sub
#End Region


    ''' <summary>
    ''' The same list of pairs serves both directions, so a field added here is loaded and saved
    ''' alike.
    ''' </summary>
    Public Sub AssociaControlli(ByVal Direzione As GlobalIOMode)

        BindControl(Direzione, Riga.CodSedeOp, TextCodSedeOp, FieldType.Stringa, "", "")

        BindControl(Direzione, Riga.DatiAnag.RagSoc, UC_DatiAnag1.TxtRagSoc, FieldType.Stringa30, "", "")
        BindControl(Direzione, Riga.DatiAnag.RagSoc2, UC_DatiAnag1.TxtRagSoc2, FieldType.Stringa30, "", "")
        BindControl(Direzione, Riga.DatiAnag.Indi, UC_DatiAnag1.TxtIndi, FieldType.Stringa30, "", "")
        BindControl(Direzione, Riga.DatiAnag.Indi2, UC_DatiAnag1.TxtIndi2, FieldType.Stringa30, "", "")
        BindControl(Direzione, Riga.DatiAnag.Zip, UC_DatiAnag1.TxtCAP, FieldType.Stringa10, "", "")
        BindControl(Direzione, Riga.DatiAnag.Com, UC_DatiAnag1.TxtCom, FieldType.Stringa30, "", "")
        BindControl(Direzione, Riga.DatiAnag.Prov, UC_DatiAnag1.TxtProv, FieldType.Stringa2, "", "")
        BindControl(Direzione, Riga.DatiAnag.Naz, UC_DatiAnag1.ComboNaz, FieldType.Stringa30, "", "")
        BindControl(Direzione, Riga.DatiAnag.Telefono, UC_DatiAnag1.TextTelefono, FieldType.Stringa30, "", "")
        BindControl(Direzione, Riga.DatiAnag.Fax, UC_DatiAnag1.TextFax, FieldType.Stringa15, "", "")
        BindControl(Direzione, Riga.DatiAnag.EMail, UC_DatiAnag1.SuperTextEmail, FieldType.Stringa90, "", "")
        BindControl(Direzione, Riga.DatiAnag.Web, UC_DatiAnag1.SuperTextWeb, FieldType.Stringa90, "", "")


        BindControl(Direzione, Riga.Referente, TextReferente, FieldType.Stringa30, "", "")
        BindControl(Direzione, Riga.Cellulare, TxtCellulare, FieldType.Stringa30, "", "")

        BindControl(Direzione, Riga.GG_Chiusura, TextGG_CHIUSURA, FieldType.Stringa20, "", "")
        BindControl(Direzione, Riga.Orario_Dalle, TextOrario_Dalle, FieldType.Stringa5, "", "")
        BindControl(Direzione, Riga.Orario_Alle, TextOrario_Alle, FieldType.Stringa5, "", "")

        If Direzione = GlobalIOMode.Salva Then
            ' When saving, the postal code box is also written to DatiAnag.CAP, so Zip and CAP
            ' both receive the same text; on load only Zip fills the box.
            BindControl(Direzione, Riga.DatiAnag.CAP, UC_DatiAnag1.TxtCAP, FieldType.Stringa10, "", "")
        End If


        ' The help label beside the code field is hidden once that field holds a value.
        If Conv(TextCodSedeOp.Text, VariantType.String, "") <> "" Then
            LabelHelpCodSedeOp.Visibility = Visibility.Hidden
        End If
    End Sub

    Private Sub ANAG01IA_WPF_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' Lets the user drag the window by pressing the left button anywhere on it.
        Me.DragMove()
    End Sub
End Class
