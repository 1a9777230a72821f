' A WPF dialog that edits one supplier invoice line held in Riga. On load it hides panels
' according to global settings and copies Riga into the controls with AssociaControlli(BIND). It
' then computes the line total, and only after that enables price tracking and attaches the
' article, price, discount and quantity handlers. Typing an article code fills the unit, VAT,
' exemption, counter-account, expiry date and jolly fields from the warehouse record, then reads
' the purchase price list. Confirming copies the controls back into Riga with UNBIND and either
' offers to create a missing article or writes an edited price to the price list. The flags
' PrezzoModificato_EventEnabled, PrezzoModificato and bSaving coordinate these steps.
Imports System.Data
Imports System.Data.SqlClient
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form
Imports ClsB_Base.DBFunct
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor
Imports GarroNor.ALRINO

Public Class SupplierInvoiceLineWindow
    Inherits System.Windows.Window

''' <summary>
''' When set to "D" before the window loads, the DDT number control and the DDT reference panel are
''' hidden.
''' </summary>
Protected Friend DDT_Fatt As String = ""

'Riga del documento in modifica
Public Riga As FattureFornitore_Riga
''' <summary>
''' Supplier code used in three places: the price list key, the supplier of an article created on
''' save, and the lookup of supplier-specific article codes.
''' </summary>
Public CodCliFor As String = ""
Public Valuta As String = ""
''' <summary>
''' Base date for the expiry date proposed when an article is chosen; only its date part is used.
''' </summary>
Public DataDoc As DateTime = Now
Public PercCONAI As Single = 0
Public Magaz As String = gea.GBL_MAGAZ

''' <summary>
''' False while the code itself sets the price (during load and inside LeggiListino), so that
''' PrezzoChanged does not count those changes as user edits.
''' </summary>
Dim PrezzoModificato_EventEnabled As Boolean = False

''' <summary>
''' Set by PrezzoChanged while tracking is enabled and never reset here, so once the price is
''' edited, ScriviListino writes on confirm.
''' </summary>
Dim PrezzoModificato As Boolean = False
''' <summary>
''' True only inside btnOk_Click, so quantity changes raised by UNBIND do not trigger a price list
''' reread during saving.
''' </summary>
Dim bSaving As Boolean = False

Private Sub FORN01DT_WPF_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles FORN01DT_WPF.MouseLeftButtonDown
	' Lets the user drag the window by pressing the left button anywhere on it.
	Me.DragMove()
End Sub

Private Sub FORN01DT_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles FORN01DT_WPF.Loaded
    SetWindow(Me,, True, True)
    
    'Controllo dei bottoni
    UC_MenuBarPopup.SetControl(,True,)
	' The popup menu's save and exit commands route to the same handlers as OK and Cancel.
	AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
	AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
	
    SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo")
    LinkTableCodArt.TxtDesc.Background = System.Windows.Media.Brushes.White
    ' Matches the length of 50 used when binding the article description.
    LinkTableCodArt.TxtDesc.MaxLength = 50
	
    SetComboBox_Variante(ComboVariante)
    If gea.GBL_VARIANTI = False Then
        PanelVariante.Visibility = Windows.Visibility.Hidden
    End If

    If gea.GBL_CONTABILITA = False Then
        LinkTableContr.Visibility = Windows.Visibility.Hidden
    End If

    If gea.VisualizzaPrezziAcquisto() = False Then
        UC_Prezzo.Visibility = Windows.Visibility.Hidden
        PanelTotIVAOpz.Visibility = Windows.Visibility.Hidden
    End If

    If gea.GBL_LOTTI = False Then PanelLotto.Visibility = Windows.Visibility.Hidden

    If DDT_Fatt = "D" Then
        UC_NumDDT.Visibility = Windows.Visibility.Hidden
        PanelRifDDT.Visibility = Windows.Visibility.Hidden
    End If

    Call SetComboBox_Dipendente(ComboControllore)
    Call SetComboBox_CRM_TIPODIFETTO(ComboTipoNC)

    SetComboBox_Esenzione(ComboEsenz)

    SetLinkTables(LinkTableContr, GEA_SetLinkTable.Contropartita)

    UC_NumDDT.SetControl("DDT", False)

    ' The expiry date control is given a 30-day window for highlighting an upcoming expiry.
    DateTimeScad.EvidenziaProssimaScadenza_Giorni = 30

    ' Each jolly label is replaced only when its global caption is non-empty; otherwise the label
    ' keeps the text it already has.
    If GBL_MAJOLLY1 <> "" Then
        LabelANJolly1.Text = GBL_MAJOLLY1
    End If

    If GBL_MAJOLLY2 <> "" Then
        LabelANJolly2.Text = GBL_MAJOLLY2
    End If

    If GBL_MAJOLLY3 <> "" Then
        LabelANJolly3.Text = GBL_MAJOLLY3
    End If

    If GBL_MAJOLLY4 <> "" Then
        LabelANJolly4.Text = GBL_MAJOLLY4
    End If

    If GBL_MAJOLLY5 <> "" Then
        LabelANJolly5.Text = GBL_MAJOLLY5
    End If

    If GBL_MAJOLLY6 <> "" Then
        LabelANJolly6.Text = GBL_MAJOLLY6
    End If

    If GBL_MAJOLLY7 <> "" Then
        LabelANJolly7.Text = GBL_MAJOLLY7
    End If

    If GBL_MAJOLLY8 <> "" Then
        LabelANJolly8.Text = GBL_MAJOLLY8
    End If

    If GBL_MAJOLLY9 <> "" Then
        LabelANJolly9.Text = GBL_MAJOLLY9
    End If

    If GBL_MAJOLLY10 <> "" Then
        LabelANJolly10.Text = GBL_MAJOLLY10
    End If

    ' The order matters: controls are filled from Riga before any handler is attached, so loading
    ' an existing line neither reruns the article lookup nor marks the price as modified.
    AssociaControlli(GlobalIOMode.BIND)
    Me.TotaleRiga()
	
	PrezzoModificato_EventEnabled = True
	
    AddHandler LinkTableCodArt.CodChanged, AddressOf Me.CodArtChanged
    AddHandler LinkTableCodArt.CodChanged_NotFound, AddressOf Me.CodArtChanged_NotFound
    AddHandler UC_Prezzo.TotChanged, AddressOf Me.PrezzoChanged
    AddHandler UC_Prezzo.ScontiChanged, AddressOf Me.ScontiChanged
    AddHandler UC_Qta.QtaChanged, AddressOf Me.QtaDocChanged
	
	LinkTableCodArt.TxtCod.Focus()
End Sub
        
Private Sub btnCancel_Click()
    Me.DialogResult = False
End Sub

Private Sub btnOk_Click()
	' Raised before UNBIND so that QtaDocChanged skips the price list reread while values are
	' copied back.
	bSaving = True
	AssociaControlli(GlobalIOMode.UNBIND)

	'se il codice non è presente in anagrafica 
	'chiedo se inserire il nuovo articolo
	Call ScriviArticolo()

	' Setting DialogResult to True closes the dialog and reports confirmation to the caller;
	' btnCancel_Click reports False.
	Me.DialogResult = True
	bSaving = False
End Sub

''' <summary>
''' A missing article with a non-empty code triggers a prompt whose default button is No; answering
''' Yes creates it from the line's data. For an existing article it calls ScriviListino instead. A
''' newly created article therefore gets no price list write here.
''' </summary>
Sub ScriviArticolo()

	Dim Ma As MagaRead = gea.GetMagaRead(Me.Riga.Prodotto.Art)
	If Ma.Exist = False Then
		If Conv(Me.Riga.Prodotto.Art, VariantType.String) <> "" Then
			Dim msg As String = Traduci("Il codice non è presente a magazzino")
			msg = msg & vbCrLf & Traduci("Inserire il nuovo articolo ?") & vbCrLf
			If Wpf_MessageBox(msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
				Dim MM As New Maga(Riga.Prodotto.Art, False)

				MM.Descri = Riga.Prodotto.DescrArt

				' The unit is copied only when the line has one, so the new article otherwise
				' keeps the unit Maga gives it.
				If Conv(Me.Riga.Prodotto.Qta.UnMis, VariantType.String) <> "" Then
					MM.UnMis1 = Me.Riga.Prodotto.Qta.UnMis
				End If

				MM.Forn = Me.CodCliFor
				MM.PrezzoAcquisto = Me.Riga.Prodotto.Pre

				MM.Salva()
			End If
		End If
	Else
		Call ScriviListino()
	End If

End Sub

''' <summary>
''' The same list of field/control pairs serves both directions, so a field added here is both
''' loaded into its control and saved back to Riga.
''' </summary>
Sub AssociaControlli(ByVal Verso As GlobalIOMode)

	BindControl(Verso, Riga.Prodotto.Contropartita, LinkTableContr, 9,, "DF_CONTRACQ")

    BindControl(Verso, Riga.Prodotto.Art, LinkTableCodArt.TxtCod,18,, "DF_ART")
    BindControl(Verso, Riga.Prodotto.DescrArt, LinkTableCodArt.TxtDesc, 50,, "DF_DESCRART")
        
    ' On load the quantity controls are configured for the article before Qta and the CQ
    ' quantities are bound into them.
    If Verso = GlobalIOMode.BIND Then
        Dim Cod As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
		
        Me.SettaControlQta(Cod)
		
    End If

    BindControl(Verso, Riga.Prodotto.Var, ComboVariante, 4,, "DF_VAR")
        
    BindControl(Verso, Riga.Prodotto.Qta, UC_Qta.Quantita, , "UC", "")

    BindControl(Verso, Riga.Prodotto.Pre, UC_Prezzo.Prezzo, , "UC", "")
        
    If GetGBL_MSG_TOOLTIP_SHOW() = True Then        
		UC_Qta.ToolTip = GetToolTipDesc("DF_QTA")
    	Me.UC_Prezzo.ToolTip = "Prezzo e sconti applicati"
    End If
        
    ' On save, Importo comes from CalcolaImporto on the current price and quantity, rounded with
    ' GBL_ARROTONDAMENTO_EURO. The on-screen total in TotaleRiga skips this rounding and is only
    ' formatted to two decimals.
    If Verso = GlobalIOMode.UNBIND Then
        Dim Restituisci As GEA_Prezzi = UC_Prezzo.Prezzo
        
        Dim ImportoRiga As Double = CalcolaImporto(Restituisci, Conv(UC_Qta.Quantita.Qta, VariantType.Double), 0)
        ImportoRiga = Arrotonda(ImportoRiga, GBL_ARROTONDAMENTO_EURO)

        Riga.Prodotto.Importo = Conv(ImportoRiga, VariantType.Double)
    End If

    BindControl(Verso, Riga.Prodotto.Iva.Omaggio, CheckOmaggio,,, "DF_OMAGGIO")

    BindControl(Verso, Riga.Prodotto.NoMovMag, CheckNoMovMag, ,, "Non riporta l'articolo nel movimento di magazzino generato")

    BindControl(Verso, Riga.EscludiDaReverseCharge, CheckEscludiDaReverseCharge,,, "DF_ESCLUDI_REV_CHARGE")

    BindControl(Verso, Riga.Prodotto.Iva.Esenz, ComboEsenz, 3,, "DF_ESENZ")
    BindControl(Verso, Riga.Prodotto.Iva.PercIVA, TextPercIVA,,, "DF_PERCIVA")
    BindControl(Verso, Riga.Prodotto.Iva.PercINDED, TextPercInded,,, "DF_PERCINDED")
    BindControl(Verso, Riga.Prodotto.TotaleIVA_Forzata, TextTOTIVA_FORZ,,, "DF_TOTIVA_FORZ")

    BindControl(Verso, Riga.RifBol.Tipo, UC_NumDDT.TxtSerie, 1,, "DF_TIPOBOL_ES")
    BindControl(Verso, Riga.RifBol.Num, UC_NumDDT.TxtNumero,,, "DF_NUMBOL_ES")
    BindControl(Verso, Riga.RifBol.Data, UC_NumDDT.DateDataDoc,,, "DF_DATABOL_ES")
        
    BindControl(Verso, Riga.NumDDT, TextRifDDT,,, "DF_NUMBOL")
    BindControl(Verso, Riga.NumOrd, TextRifOrd,,, "DF_NUMORD")
    BindControl(Verso, Riga.Prodotto.NumPP, TextRifPP,,,"Rif. Piano Produzione")

    BindControl(Verso, Riga.Prodotto.Matr, TextMatricole,,, "DF_MATR")
    BindControl(Verso, Riga.Prodotto.Lotto, TextLotto1, 30,, "DF_LOTTO1")
    BindControl(Verso, Riga.DataScadenza, DateTimeScad,,, "DF_DATA_SCADENZA")

    BindControl(Verso, Riga.NoteNonConf, TextDifettiProd,,, "DF_NOTE_NON_CONFORMITA")
        
    BindControl(Verso, Riga.Prodotto.Note, TextNote,,, "DF_NOTE")

    BindControl(Verso, Riga.Prodotto.Jolly.J1, TxtANJolly1, 50, , "DF_MA_JOLLY1")
    BindControl(Verso, Riga.Prodotto.Jolly.J2, TxtANJolly2, 50, , "DF_MA_JOLLY2")
    BindControl(Verso, Riga.Prodotto.Jolly.J3, TxtANJolly3, 50, , "DF_MA_JOLLY3")
    BindControl(Verso, Riga.Prodotto.Jolly.J4, TxtANJolly4, 50, , "DF_MA_JOLLY4")
    BindControl(Verso, Riga.Prodotto.Jolly.J5, TxtANJolly5, 50, , "DF_MA_JOLLY5")
    BindControl(Verso, Riga.Prodotto.Jolly.J6, TxtANJolly6, 50, , "DF_MA_JOLLY6")
    BindControl(Verso, Riga.Prodotto.Jolly.J7, TxtANJolly7, 50, , "DF_MA_JOLLY7")
    BindControl(Verso, Riga.Prodotto.Jolly.J8, TxtANJolly8, 50, , "DF_MA_JOLLY8")
    BindControl(Verso, Riga.Prodotto.Jolly.J9, TxtANJolly9, 50, , "DF_MA_JOLLY9")
    BindControl(Verso, Riga.Prodotto.Jolly.J10, TxtANJolly10, 50, , "DF_MA_JOLLY10")

    BindControl(Verso, Riga.CQ_DATAVERIFICA, DateTimeCQ_DataVerifica, , , "DF_CQ_DATAVERIFICA")
    BindControl(Verso, Riga.CQ_Controllore, ComboControllore,,, "DF_CQ_CONTROLLORE")
    BindControl(Verso, Riga.CQ_TipoNC, ComboTipoNC, 2,, "DF_CQ_TIPODIFETTO")
    BindControl(Verso, Riga.CQ_QtaOK, UC_QtaOK.Quantita, , "UC", "")
    BindControl(Verso, Riga.CQ_QtaScartata, UC_QtaSCARTATA.Quantita, , "UC", "")
    If GetGBL_MSG_TOOLTIP_SHOW() = True Then
        UC_QtaOK.ToolTip = GetToolTipDesc("DF_CQ_QTAOK")
        UC_QtaSCARTATA.ToolTip = GetToolTipDesc("DF_CQ_QTASCARTATA")
    End If
    BindControl(Verso, Riga.CQ_Descri, TextCQ_Descri, 50,, "DF_CQ_DESCRI")
        
    ' The description fields are taken from the controls only on save; any exception leaves them
    ' as they were.
    Try
        If Verso = GlobalIOMode.UNBIND Then
            Riga.Prodotto.Contropartita_Desc = LinkTableContr.TxtDesc.Text
            Riga.Prodotto.Iva.Esenz_Desc = ComboEsenz.SelectedValue
        End If
    Catch ex As Exception

    End Try
End Sub

''' <summary>
''' Runs when the typed code is not a warehouse article. If supplier code association is enabled,
''' the supplier's own code is mapped to an internal code, which replaces the text in the code box.
''' </summary>
Sub CodArtChanged_NotFound(ByVal Cod As String, ByVal DR As Data.DataRow)
    If Gea.GBL_ASSOCIA_CODICI_CLIFOR Then
        Dim M As New Maga("", False)
        Dim C As String = M.GetCodiceCliFor(Me.CodCliFor, Cod)
        If Conv(C, VariantType.String) <> "" Then
            Me.LinkTableCodArt.TxtCod.Text = C
        End If
    End If

End Sub

Sub CodArtChanged(ByVal Cod As String, ByVal DR As Data.DataRow)

    ' A positive minimum length makes short codes be ignored; for example, with a minimum of 3,
    ' "AB" changes nothing.
    If GBL_MINCAR_MAGA > 0 And Cod.Length < GBL_MINCAR_MAGA Then
        Exit Sub
    End If

    Dim MR As MagaRead = GetMagaRead(Cod)
    ' An unknown code leaves all fields as they are.
    If MR.Exist = False Then Exit Sub

    Me.SettaControlQta(Cod)

    UC_Qta.SetUnMis(MR.UnMis1)
    UC_QtaOK.SetUnMis(MR.UnMis1)
    UC_QtaSCARTATA.SetUnMis(MR.UnMis1)
	
	TextPercIVA.Text = MR.IVA
    Call SetComboBox_Value(ComboEsenz, MR.Esenz)
    LinkTableContr.TxtCod.Text = MR.ContrAcq

    ' With lots enabled, a GG_SCAD of 90 proposes DataDoc plus 90 days; a GG_SCAD of 0 or less
    ' falls back to the global maximum number of days.
    If GetGBL_LOTTI() Then
        If MR.GG_SCAD > 0 Then
			DateTimeScad.DateValue = DataDoc.Date.AddDays(MR.GG_SCAD)
        Else
            DateTimeScad.DateValue = DataDoc.Date.AddDays(GetGBL_MAXGG_DATASCAD)
        End If
    End If

    TxtANJolly1.Text = MR.Jolly.J1
    TxtANJolly2.Text = MR.Jolly.J2
    TxtANJolly3.Text = MR.Jolly.J3
    TxtANJolly4.Text = MR.Jolly.J4
    TxtANJolly5.Text = MR.Jolly.J5
    TxtANJolly6.Text = MR.Jolly.J6
    TxtANJolly7.Text = MR.Jolly.J7
    TxtANJolly8.Text = MR.Jolly.J8
    TxtANJolly9.Text = MR.Jolly.J9
    TxtANJolly10.Text = MR.Jolly.J10

    Try
        If MR.NoMovMag = True Then
            CheckNoMovMag.IsChecked = True
        Else
            CheckNoMovMag.IsChecked = False
        End If
    Catch ex As Exception
    End Try

    ' The inactive marker is prefixed only when it is not already in the text, so choosing the
    ' same inactive article again does not repeat it.
    If MR.NonAttivo Then
        If InStr(TextDifettiProd.Text, Gea.CONST_NONATTIVO) = 0 Then TextDifettiProd.Text = CONST_NONATTIVO & " " & TextDifettiProd.Text
    End If

	' Called last, so the price list is read with the variant and quantity currently in the
	' controls.
	LeggiListino()

End Sub

''' <summary>
''' An exemption with a positive VAT percentage overwrites the VAT field; a percentage of zero
''' leaves the typed value.
''' </summary>
Private Sub ComboEsenz_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboEsenz.SelectionChanged
    Dim Es As String = GetComboBox_Value(ComboEsenz)
    Dim O As Esenzione = GetEsenz(Es)
    If O.Exist = True Then
        If O.PercIVA > 0 Then
            TextPercIVA.Text = Conv(O.PercIVA, VariantType.String)
        End If
    End If
End Sub

''' <summary>
''' A selected variant that is not found in MA_VARIANTI stops here without a reread. An empty
''' selection, including one whose value cannot be read, still rereads the price list.
''' </summary>
Private Sub ComboVariante_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboVariante.SelectionChanged
    Dim Opz As String = ""
    Try
        Opz = Conv(ComboVariante.SelectedValue.Value, VariantType.String)
    Catch ex As Exception
    End Try
    If Opz <> "" Then
        Dim TmpDesc As String = LeggiTabella("MA_VARIANTI", "WHERE MA_COD = " & CSQL(Opz, ConvSQL.STR), "MA_DESCRI")
        If TmpDesc = "" Then
            Exit Sub
        End If
    End If

    LeggiListino()

End Sub

''' <summary>
''' Builds the purchase price list key from the supplier, currency, article and variant; it returns
''' Nothing if building the key fails.
''' </summary>
Private Function Listino_GetListPK() As Listino_Chiave
    Try
        Dim LK As New Listino_Chiave With {.Tipo = GEA_TipoListino.Acquisti, _
                                           .CliFor = Conv(Me.CodCliFor, VariantType.String), _
                                           .Valuta = Conv(Me.Valuta, VariantType.String), _
                                           .CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String), _
                                           .Var = GetComboBox_Value(ComboVariante)}

        Return LK
    Catch ex As Exception
        Return Nothing
    End Try
End Function
        
''' <summary>
''' Tracking is switched off around the bind so that a price loaded from the list is not treated as
''' a user edit. A list price of zero leaves the current price in place. The quantity is read from
''' the raw input text as a Single to select a quantity band.
''' </summary>
Public Sub LeggiListino()
	PrezzoModificato_EventEnabled = False
    Dim FF As New FatturaFornitore
    FF.CliForFat = Conv(Me.CodCliFor, VariantType.String)
    FF.Valuta = Conv(Me.Valuta, VariantType.String)
    Dim Pre As GEA_Prezzi = FF.LeggiListinoCompleto(Conv(LinkTableCodArt.TxtCod.Text, VariantType.String), GetComboBox_Value(ComboVariante), Conv(UC_Qta.QuantityInput.Text, VariantType.Single))
    If Pre.Prezzo <> 0 Then
        BindControl(GlobalIOMode.BIND, Pre, UC_Prezzo.Prezzo, , "UC", "")
    End If
	PrezzoModificato_EventEnabled = True
End Sub
   
Public Sub ScriviListino()
	' Writes only when the user changed the price since the window loaded.
	If PrezzoModificato = False Then Exit Sub
	
    Dim LK As Listino_Chiave = Listino_GetListPK()
	Dim Pre As New GEA_Prezzi
	' Reads the current price and discounts from the price control into a fresh GEA_Prezzi before
	' updating the list.
	BindControl(GlobalIOMode.UNBIND, Pre, UC_Prezzo.Prezzo, , "UC", "")
    Call AggiornaListino(LK, Pre)
End Sub
            
Sub PrezzoChanged(ByVal V As Double)
	' Only changes made while tracking is enabled count as user edits; the total is refreshed in
	' either case.
	If PrezzoModificato_EventEnabled = True Then PrezzoModificato = True
	Me.TotaleRiga()
End Sub

Sub ScontiChanged(ByVal ScontoTot As Single)
    Me.TotaleRiga()
End Sub

Sub QtaDocChanged(ByVal V As Double, ByVal V_TC As String)

    ' With quantity-band price lists enabled, each quantity change rereads the price for the new
    ' quantity, except while saving.
    If GetGBL_LISTINI_SCAGLIONI() = True And bSaving = False Then LeggiListino()
    Me.TotaleRiga()
End Sub

Public Sub SettaControlQta(ByVal CodiceArticolo As String)

    ' Setta il controllo Quantità
    UC_Qta.SetControl("Quantità", True, CodiceArticolo, "")
    UC_QtaOK.SetControl("Qta Conforme", True, CodiceArticolo, "")
    UC_QtaSCARTATA.SetControl("Qta Scartata", True, CodiceArticolo, "")
End Sub

Public Sub TotaleRiga()
    Dim Pre As GEA_Prezzi = UC_Prezzo.Prezzo
  
    Dim TotRiga As Double
    Dim ImportoRiga As Double

    ' Quantity times the price control's net price through CalcolaImporto, with no rounding. The
    ' label shows it with two decimals in the current culture's number format.
    ImportoRiga = CalcolaImporto(Pre, Conv(UC_Qta.Quantita.Qta, VariantType.Double), 0)
    TotRiga = ImportoRiga

    LabelTotale.Content = "Totale riga : " & String.Format("{0:n2}", Conv(TotRiga, VariantType.Double))
End Sub

Private Sub BtnGoOrdine_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnGoOrdine.Click
    ' A reference that does not convert to a positive number shows a message instead of opening
    ' the order, which is opened in mode "P".
    If Conv(TextRifOrd.Text, VariantType.Long) > 0 Then
        ALRINO.FormGestioneOrdiniCliente(Conv(TextRifOrd.Text, VariantType.Long), "P")
    Else
        Messaggio("Riferimento a Documento mancante")
    End If
End Sub

Private Sub BtnGoDDT_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoDDT.Click
    If Conv(TextRifDDT.Text, VariantType.Long) > 0 Then

        ALRINO.FormGestioneDDTFornitore(Conv(TextRifDDT.Text, VariantType.Long))

    Else
        Messaggio("Riferimento a Documento mancante")
    End If
End Sub

''' <summary>
''' Needs a positive quantity. It asks for the first serial number and fills the serial-number field
''' with the string built from the quantity and that number. Any exception is swallowed and leaves
''' the field unchanged.
''' </summary>
Private Sub BtnMatricole_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    Try
        Dim Qta As Single = Conv(Me.UC_Qta.QuantityInput.Text, VariantType.Single)
        If Qta <= 0 Then
            Messaggio("Inserire la quantità")
            Exit Sub
        End If
        Dim Prima As String = Wpf_InputBox("Inserire il primo numero di matricola", "")
        Dim Matricole As String = Gea.Matricole_GeneraStringaMatricole(Qta, Prima)

        TextMatricole.Text = Matricole
    Catch ex As Exception
    End Try
End Sub

Private Sub BtnGoPP_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoPP.Click
    ' As with the other links, a reference that is not positive shows a missing-reference message
    ' instead of opening the production plan.
    If Conv(TextRifPP.Text, VariantType.Long) > 0 Then
        ALRINO.FormGestionePianoProduzione(Conv(TextRifPP.Text, VariantType.Long))
    Else
        Messaggio("Riferimento a Documento mancante")
    End If
End Sub

End Class
