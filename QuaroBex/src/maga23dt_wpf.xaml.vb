' A dialog that edits one lot row held in the public Riga field. On load it sets up the menu bar
' and the two lookup controls, copies Riga's values into the controls, and watches the article
' code so the quantity control follows the chosen article. Save copies the controls back into Riga
' and closes with DialogResult True. Exit closes with False. Two buttons open other screens: one
' shows the supplier document, and a lot search can fill the lot, supplier and document fields.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

Partial Public Class LotEntryWindow
    Inherits System.Windows.Window
    ''' <summary>
    ''' The caller must assign this before the window loads, because both directions of
    ''' AssociaControlli dereference it. After DialogResult True it holds the edited values.
    ''' </summary>
    Public Riga As LormeTo.Maga_DistBaseLotti


    Private Sub MAGA23DT_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        GarroNor.ALRINO.SetLinkTables(LinkTableCodArt, LormeTo.GEA_SetLinkTable.Magaz, "", "", True, True, False)
        GarroNor.ALRINO.SetLinkTables(LinkTableForn, LormeTo.GEA_SetLinkTable.Anag, "Fornitore", "", True, True, False)
        ' The code-change handler is attached only after this initial push. For the loaded
        ' article, AssociaControlli configures the quantity control directly.
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.PassValueToForm)
        AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged
        LinkTableCodArt.TxtCod.Focus()
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub
    ''' <summary>
    ''' The values are read back before DialogResult is set, because setting DialogResult closes the
    ''' dialog.
    ''' </summary>
    Private Sub btnOk_Click()
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.GetValueFromForm)
        Me.DialogResult = True
    End Sub
    ''' <summary>
    ''' One list of pairs between Riga members and controls serves both directions, so loading and
    ''' saving always cover the same fields.
    ''' </summary>
    Sub AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode)
        ClsB_Base.Global.BindControl(Direction, Riga.CodFiglio, LinkTableCodArt.TxtCod, 18, "", "MA_CODCOMPONENTE")
        ClsB_Base.Global.BindControl(Direction, Riga.Qta, UC_Qta.Quantita, 0, "UC", "MA_QTA")
        UC_Qta.ToolTip = "Quantità di componenti utilizzata espressa nell'unità di misura principale"
        ' Only when loading: the quantity control is configured for the article code that was just
        ' placed in the text box.
        If Direction = ClsB_Base.Global.GlobalIOMode.PassValueToForm Then
            Dim CodArt As String
            CodArt = ClsB_Base.Global.Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            SettaQtaTaglieColori(CodArt)
        End If
        ClsB_Base.Global.BindControl(Direction, Riga.Forn, LinkTableForn.TxtCod, 5, "", "MA_FORN")

        ClsB_Base.Global.BindControl(Direction, Riga.Doc_Forn, TxtDocForn, 20, "", "MA_DOC_FORN")
        ClsB_Base.Global.BindControl(Direction, Riga.DataDoc_Forn, DataDocForn, 0, "", "MA_DATADOC_FORN")
        ClsB_Base.Global.BindControl(Direction, Riga.Lotto_Forn, TxtLottoForn, 30, "", "MA_LOTTO_FORN")
        ClsB_Base.Global.BindControl(Direction, Riga.Note, TxtNote, 0, "", "MA_NOTE")
        ' Descriptions are only read back into Riga, never pushed, because the lookup controls
        ' supply them.
        If Direction = ClsB_Base.Global.GlobalIOMode.GetValueFromForm Then
            ClsB_Base.Global.BindControl(Direction, Riga.CodFiglio_Desc, LinkTableCodArt.TxtDesc, 50, "", "")
            ClsB_Base.Global.BindControl(Direction, Riga.Forn_Desc, LinkTableForn.TxtDesc, 50, "", "")
        End If
    End Sub
    Sub CodArtChanged(ByVal Cod As String, ByVal DR As DataRow)
        ' A minimum length applies only when it is configured above zero. For example, with a
        ' minimum of 3, the code "AB" is ignored.
        If Gea.GBL_MINCAR_MAGA > 0 And Cod.Length < Gea.GBL_MINCAR_MAGA Then Exit Sub
        Dim MagaRead As LormeTo.MagaRead
        MagaRead = New LormeTo.MagaRead(Cod, "*", ClsB_Base.Global.GlobalLanguage.Italiano)
        ' An article that cannot be found leaves the quantity control as it was.
        If MagaRead.Exist = False Then Exit Sub
        SettaQtaTaglieColori(Cod)
    End Sub
    Sub SettaQtaTaglieColori(ByVal CodiceArticolo As String)
        UC_Qta.SetControl("Quantità", True, CodiceArticolo, "", "")
    End Sub

    Private Sub MAGA23DT_WPF_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' Lets the user drag the borderless window with a left click on any area that does not
        ' handle the click itself.
        Me.DragMove()
    End Sub

    Private Sub BtnGoDocFor_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnGoDocFor.Click
        Dim Forn As String = ClsB_Base.Global.Conv(LinkTableForn.TxtCod.Text, VariantType.String, "")
        Dim NumDoc As Long = ClsB_Base.Global.Conv(TxtDocForn.Text, VariantType.Long, "")
        Dim DataDoc As Date = ClsB_Base.Global.Conv(DataDocForn.DateValue, VariantType.Date, "")
        GarroNor.ALRINO.FormGestioneFatturaFornitore(Forn, NumDoc, DataDoc)
    End Sub
    Private Sub BtnLottiRicerca_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim Articolo As String = ClsB_Base.Global.Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        ' The search is always run with an empty colour.
        Dim Colore As String = ""

        Dim Quantita As Single = ClsB_Base.Global.Conv(UC_Qta.QuantityInput.Text, VariantType.Single, "")
        Dim QuantitaTC As String = ClsB_Base.Global.Conv(UC_Qta.SizeColorInput.Text, VariantType.String, "")
        Dim Qta As LormeTo.GEA_Quantita = Nothing
        ' Builds the search quantity from the plain quantity text and the size/colour text of the
        ' quantity control.
        Qta = Gea.GEAQTA_SetQta(Qta, Quantita, QuantitaTC)

        Dim Rit As String
        Rit = GarroNor.ALRINO.GestioneColonneLotti_Ricerca(Articolo, Colore, Qta, "")
        ' An empty result changes nothing. Supplier, document number and date are overwritten only
        ' when the search also returned a supplier.
        If ClsB_Base.Global.Conv(Rit, VariantType.String, "") <> "" Then
            TxtLottoForn.Text = Rit
            If GarroNor.ALRINO.GestioneColonneLotti_Ricerca_Forn <> "" Then
                LinkTableForn.TxtCod.Text = ClsB_Base.Global.Conv(GarroNor.ALRINO.GestioneColonneLotti_Ricerca_Forn, VariantType.String, "")
                TxtDocForn.Text = ClsB_Base.Global.Conv(GarroNor.ALRINO.GestioneColonneLotti_Ricerca_RifDoc, VariantType.String, "")
                DataDocForn.DateValue = ClsB_Base.Global.Conv(GarroNor.ALRINO.GestioneColonneLotti_Ricerca_Datadoc, VariantType.Date, "")
            End If
        End If

    End Sub

End Class
