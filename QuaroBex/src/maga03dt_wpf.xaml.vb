' A WPF dialog for editing one Lavorazioni_Riga. On load it sets up the menu bar, the article
' lookup and the variant combo, copies the row's fields into the controls, and hooks article code
' changes. Save copies the controls back into Riga and closes with DialogResult True. Exit closes
' with False and leaves Riga as it was.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo
Imports LormeTo.Gea
Imports System.Windows
Imports System.Windows.Controls

Public Class Maga03dtWindow
    ''' <summary>
    ''' This must be assigned before the window loads, because Loaded reads it through
    ''' AssociaControlli.
    ''' </summary>
    Public Riga As Lavorazioni_Riga
    Private Sub MAGA03DT_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Call GlobalF35.SetWindow(Me, "", True, True)

        UC_MenuBarPopup.SetControl(False, True, False)

        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click

        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Call ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", "", True, True, False)

        LinkTableCodArt.TxtDesc.MaxLength = 50

        ' Imposto la combo delle varianti
        '------------------------------
        Call Gea.SetComboBox_Variante(ComboVariante)

        ' Nascondo la combo senza varianti se non richiesto
        '-------------------------------------------------
        If GBL_VARIANTI = False Then PanelVariante.Visibility = Visibility.Hidden


        ' The row is copied into the controls before the CodChanged handler is attached.
        AssociaControlli([Global].GlobalIOMode.OBJtoCTRL)

        AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged

        Call Me.TextMinLav.Focus()

    End Sub


    Private Sub btnCancel_Click()

        Me.DialogResult = False

    End Sub

    Private Sub btnOk_Click()

        ' Riga is only written here, so a cancelled dialog leaves the row unchanged.
        AssociaControlli([Global].GlobalIOMode.CTRLtoOBJ)

        Me.DialogResult = True

    End Sub



    ''' <summary>
    ''' The same binding list serves both directions, chosen by Verso.
    ''' </summary>
    Sub AssociaControlli(ByVal Verso As [Global].GlobalIOMode)
        BindControl(Verso, Riga.MinLav, TextMinLav, 0, "", "")
        BindControl(Verso, Riga.Programma, TextProgramma, 20, "", "")
        BindControl(Verso, Riga.Lungh, TextLunghezza, 0, "", "")
        BindControl(Verso, Riga.Largh, TextLarghezza, 0, "", "")
        BindControl(Verso, Riga.Alt, TextAltezza, 0, "", "")
        BindControl(Verso, Riga.Peso, TextPeso, 0, "", "")
        BindControl(Verso, Riga.CodProd, LinkTableCodArt.TxtCod, 18, "", "")

        ' On load, the quantity control is set up for the loaded article code before Qta is bound
        ' to it.
        If Verso = [Global].GlobalIOMode.OBJtoCTRL Then
            SettaControlQta([Global].Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, ""))
        End If

        BindControl(Verso, Riga.VarProd, ComboVariante, 4, "", "")
        BindControl(Verso, Riga.Qta, UC_Qta.Quantita, 0, "UC", "")
        BindControl(Verso, Riga.Note, TxtNote, 0, "", "")
        ' DescrProd is written back on save but never loaded into the description box.
        If Verso = [Global].GlobalIOMode.CTRLtoOBJ Then
            BindControl(Verso, Riga.DescrProd, LinkTableCodArt.TxtDesc, 50, "", "")
        End If
    End Sub

    Sub CodArtChanged(ByVal Cod As String, ByVal DR As DataRow)

        ' When GBL_MINCAR_MAGA is positive, shorter codes are ignored. For example, with 3, "AB"
        ' exits here. With 0, codes of any length go on.
        If GBL_MINCAR_MAGA > 0 And Cod.Length < GBL_MINCAR_MAGA Then Exit Sub

        Dim MAGA As New MagaRead(Cod, "*", [Global].GlobalLanguage.Italiano)

        ' Only a code found by MagaRead reconfigures the quantity control.
        If Not MAGA.Exist Then Exit Sub


        Call SettaControlQta(Cod)

    End Sub
    ''' <summary>
    ''' This is shared by the initial load and by article code changes.
    ''' </summary>
    Sub SettaControlQta(ByVal CodiceArticolo As String)
        UC_Qta.SetControl("Quantità", True, CodiceArticolo, "", "")
    End Sub

End Class
