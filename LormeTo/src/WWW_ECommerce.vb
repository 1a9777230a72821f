' Maintains an e-commerce customer order whose header lives in WWW_TECOMM and whose rows live in
' WWW_DECOMM, building on the Documenti base class and overriding its Tratta, Salva and Print
' hooks. The constructor reads the header by number and, when asked, loads the rows into
' WWW_ECommerce_Righe through Load_ECommerce_Righe, which can also fill a bound list view. Saving
' runs Salva_Start, then optionally SaveWWW_ECommerce_Righe, then Salva_Stop, adding up the error
' codes as it goes. ConfermaOrdine copies the header and each row's product into a new
' OrdineClienti and then marks this order as confirmed. Printing calls Valorizza before the base
' Print so that totals and collection values exist, and Print_LoadDetailsPrintLine turns each row
' into fixed-width text lines.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Web
Imports System.Collections
Imports System.Web.UI.WebControls.Style
Imports System.Web.UI.Control
Imports ClsB_BaseUC
Imports System.Windows.Forms

Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBClass
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Printer
Imports ClsB_Base.DBWrite
Imports ClsB_Base.DBMaster

Public Class WWW_ECommerce
    Inherits Documenti

    ''' <summary>
    ''' Stored as column TO_EVASO through TrattaListaCampi. ConfermaOrdine sets it to True only
    ''' after the target order has been saved, and puts it back to False if saving this header then
    ''' fails.
    ''' </summary>
    Public Confermato As Boolean

    'detail
    Private Table_Details_Righe As String = "WWW_DECOMM"
    ''' <summary>
    ''' Holds WWW_ECommerce_Riga objects filled by ReadTableDetails in Load_ECommerce_Righe. Saving,
    ''' printing, the text report and the totals all read from this one collection, so whatever it
    ''' holds at that moment is what gets written or printed.
    ''' </summary>
    Public WWW_ECommerce_Righe As New Collection
    ''' <summary>
    ''' Cursor row handed by reference to the base detail methods (read, write, grid loading), which
    ''' use it as the working object for the row being processed.
    ''' </summary>
    Public WWW_ECommerce_Riga_Current As WWW_ECommerce_Riga
    ''' <summary>
    ''' List view set by Load_Details. While it is Nothing, RefreshListView_Righe does nothing. It
    ''' is typed Object so that both the WPF path and the SetListView path can accept it.
    ''' </summary>
    Private WWW_ECommerce_Riga_LV As Object = Nothing
	''' <summary>
	''' Restricts the columns shown in the list view. Nothing means every column is shown;
	''' RefreshListView_Righe sets it to nine DO_ columns unless all fields are requested.
	''' </summary>
	Public WWW_ECommerce_Riga_LV_SoloCampi() As String = Nothing

	'stampa
	Private sModuloStampa As String = "Ordine"

    ''' <summary>
    ''' Order matters here. The transaction owner is attached first so that ReadTable runs inside
    ''' it. Defaults are set before the table and number so that the read overwrites them. The year
    ''' is taken from Num_Es.Data only after the read, so a loaded order gets the year of its stored
    ''' date, while number 0 skips the read and keeps the default date.
    ''' </summary>
    Sub New(Optional ByVal Numero As Long = 0, Optional ByVal LoadDetails As Boolean = False, Optional ByVal NOTUSED_1 As Object = Nothing, Optional ByVal ClsFather As DBClass = Nothing, Optional ByVal NOTUSED_2 As Object = Nothing, Optional ByVal ListViewWpf_WWW_ECommerce_Riga As Object = Nothing)
        If ClsFather IsNot Nothing Then SetTransactionObject(ClsFather)
        W_Tipo = GEA_TipoDocumento.OrdineClienti
        ContrDefault_Cod = Gea.GetGBL_CONTRVEN()
        SetPropertiesDefault()
        Table = "WWW_TECOMM"
        W_Numero = Numero
        DescrizioneOggettoDBClass = "Ordine Clienti N.Int." & W_Numero
        If W_Numero <> 0 Then ReadTable()
        Num_Es.Anno = Year(Num_Es.Data)
        ' Rows are loaded only on request. Without them, WWW_ECommerce_Righe stays empty until
        ' Load_Details, Load_ECommerce_Righe or Valorizza fills it.
        If LoadDetails Then Me.Load_Details(ListViewWpf_WWW_ECommerce_Riga)
        AllineamentoCapZIP()
    End Sub

    Public Sub Load_Details(Optional ByVal ListViewWpf_WWW_ECommerce_Riga As Object = Nothing)
        ' Cleared before every detail read so that the join back to the header table is not
        ' skipped by the base class.
        IgnoreLinkTableDetails = False
        Load_ECommerce_Righe()

        WWW_ECommerce_Riga_LV = Nothing
        ' Binding is optional. When a list view is passed, it is refreshed at once with
        ' ReloadDataSetOnly False, so the rows are queried again with the restricted field list
        ' before the view is loaded.
        If ListViewWpf_WWW_ECommerce_Riga IsNot Nothing Then
			WWW_ECommerce_Riga_LV = ListViewWpf_WWW_ECommerce_Riga
			RefreshListView_Righe(True, False)
        End If
    End Sub

	''' <summary>
	''' Nothing happens unless a list view was bound by Load_Details. With the defaults (WPF,
	''' ReloadDataSetOnly True), only the view is rebuilt from the rows already in memory, and the
	''' database is not read.
	''' </summary>
	Sub RefreshListView_Righe(Optional ByVal IsWpf As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim Fields As String = "*"
		If Not WWW_ECommerce_Riga_LV Is Nothing Then
			' With TuttiICampi, Fields stays "*". Because the detail query joins the header table,
			' "*" then returns header columns as well, and every column is shown.
			If TuttiICampi Then
                WWW_ECommerce_Riga_LV_SoloCampi = Nothing
			Else
				Dim FieldsArray(8) As String
				FieldsArray(0) = "DO_ART"
				FieldsArray(1) = "DO_DESCRART"
				FieldsArray(2) = "DO_VAR"
				FieldsArray(3) = "DO_UNMIS"
				FieldsArray(4) = "DO_QTA"
				FieldsArray(5) = "DO_PREZZO"
				FieldsArray(6) = "DO_SC1"
				FieldsArray(7) = "DO_SC2"
				FieldsArray(8) = "DO_SC3"
                ' "WWW_DECOMM.* " limits the SELECT to detail columns even though the query is a
                ' join, while the nine names below limit what the view displays.
                Fields = Table_Details_Righe & ".* "
                WWW_ECommerce_Riga_LV_SoloCampi = FieldsArray
			End If

			If IsWpf Then
				' Only a full refresh queries the database again. The flag is reset first, as in
				' Load_Details, so that the header join is applied.
				If Not ReloadDataSetOnly Then
					IgnoreLinkTableDetails = False
					Load_ECommerce_Righe(, Fields)
				End If
                LoadWPFListView_Details(WWW_ECommerce_Riga_LV, WWW_ECommerce_Righe, WWW_ECommerce_Riga_Current, WWW_ECommerce_Riga_LV_SoloCampi, ReloadDataSetOnly)
			Else
                ' The non-WPF path always reloads the view from the current collection and never
                ' queries the database.
                SetListView(WWW_ECommerce_Riga_LV)
                LoadListView_Details(WWW_ECommerce_Riga_LV, WWW_ECommerce_Righe, WWW_ECommerce_Riga_Current, WWW_ECommerce_Riga_LV_SoloCampi)
			End If
		End If
	End Sub

	''' <summary>
	''' Riga is 1-based, so row 1 maps to items(0). The item's own Text is saved and put back
	''' because clearing SubItems would lose the first column. TrattaDettagliListaCampi then
	''' rebuilds the remaining cells from RigaDiDettaglio.
	''' </summary>
	Sub RefreshListView_RigheDocumento_Row(ByVal Riga As Integer, ByVal RigaDiDettaglio As WWW_ECommerce_Riga)
        'Constructs the information by Item
        LoadGrid_ListViewItem = WWW_ECommerce_Riga_LV.items(Riga - 1)
        ' Saved because the cells are cleared on the next line and only the sub-items are rebuilt
        ' from the row.
        Dim Testo As String = LoadGrid_ListViewItem.Text
        LoadGrid_ListViewItem.SubItems.Clear()
        LoadGrid_ListViewItem.Text = Testo

        'TRATTA CAMPI x stampa sulla Grid
        TrattaDettagliListaCampi(TipoTrattaCampi.LoadGrid_ListViewItem, RigaDiDettaglio)

        'Rewrite The information into Item
        WWW_ECommerce_Riga_LV.items(Riga - 1) = LoadGrid_ListViewItem
	End Sub

	''' <summary>
	''' Fills a WPF list view straight from a query rather than from the in-memory collection.
	''' WhereOption is appended verbatim after the FROM/JOIN, so the caller must supply the WHERE
	''' keyword and any ORDER BY.
	''' </summary>
	<CLSCompliant(False)> Sub RefreshListView_Righe_FixedColumn(ByVal WPF_SuperListView As UCWPF_SuperListView, ByVal WhereOption As String)
        CurrentWPF_ListView = WPF_SuperListView
        IgnoreLinkTableDetails = False

        'carica dataset
        Dim SQL As String
        SQL = "SELECT "
        SQL = SQL & Table_Details_Righe & ".* "
        ' Passing True adds the join to WWW_TECOMM, so WhereOption may filter on header columns
        ' such as TO_NUMERO.
        SQL = SQL & ComponiFromJoinWWW_ECommerce_Righe(True)
        SQL = SQL & " " & WhereOption

        Dim DBR As DBMaster = New DBMaster
        ' The DBMaster is opened through its DBReader view. Once SetControl has taken the dataset,
        ' the reader is closed and released.
        CType(DBR, DBReader).Open("", Nothing, SQL)

        CurrentWPF_ListView.SetControl(DBR.DS)

        DBR.Close()
        DBR = Nothing

        ' Runs the detail field map in selected-item mode, which among other things registers the
        ' size/colour quantity columns through AddQty_TC.
        Call TrattaDettagliListaCampi(TipoTrattaCampi.CurrentWPF_ListView_SelectedItem, WWW_ECommerce_Riga_Current)
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)
        ' The only key is TO_NUMERO, bound to W_Numero, with default "" and length 10.
        Call MyBase.TrattaCampi(TIPO, ListPrimaryKeys, "TO_NUMERO", W_Numero, "", 10, "Num.Ord.EC")
    End Sub

    ''' <summary>
    ''' A single list maps each header column to a property, a default value, a length and a
    ''' caption. TIPO decides whether that list is used to read, to write or to build grid columns,
    ''' so adding a column means adding one line here.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi)
        Dim NumeroRegistro As String
        Call MyBase.TrattaCampi(TIPO, ListFields, "TO_DATAORD", Num_Es.Data, Now.Date, 10, "Data Richiesta Ordine/Offerta")
        ' The default for TO_TIPO is the global ordinary-order type code, so a new record without
        ' a type is saved as an ordinary order.
        NumeroRegistro = Gea.GetGBL_TIPOORDINE_ORDINE()
        Call MyBase.TrattaCampi(TIPO, ListFields, "TO_STATO", Stato, "", 20, "Stato")
        Call MyBase.TrattaCampi(TIPO, ListFields, "TO_EVASO", Confermato, False, 10, "Confermato")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_TIPO", TipoDocumento, NumeroRegistro, 2, "Tipo")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_CLIFAT", CliForFat, "", 5, "Cod.Cliente")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_RAGSOC", DatiAnagSped.RagSoc, "", 30, "Destinazione Merce")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_RAGSOC2", DatiAnagSped.RagSoc2, "", 30, "")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_INDI", DatiAnagSped.Indi, "", 305, "Indirizzo")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_INDI2", DatiAnagSped.Indi2, "", 30, "")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_ZIP", DatiAnagSped.Zip, "", 10, "Zip Code")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_COM", DatiAnagSped.Com, "", 30, "Comune")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_PROV", DatiAnagSped.Prov, "", 2, "Provincia")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_NAZ", DatiAnagSped.Naz, "", 20, "Nazione")
		Call MyBase.TrattaCampi(TIPO, ListFields, "TO_PAGAM", Pagam, "", 3, "Cod.Pagamento")
        ' TA_DESCRI comes from TA_PAGAM rather than from the header, which is why ComponiFromJoin
        ' links TA_PAGAM on the payment code. The extra arguments mark this column as belonging to
        ' that linked table.
        Call MyBase.TrattaCampi(TIPO, ListFields, "TA_DESCRI", Pagam_Desc, "", 15, "Pagamento", "TA_PAGAM", "", True)

        ' The four cost fields default to 0. Transport, assembly and collection costs display with
        ' two decimals through "{0:n2}", while packing cost passes no format.
        Call MyBase.TrattaCampi(TIPO, ListFields, "TO_SPTRASP", SpTrasp, 0, 11, "S.Trasporto", "", "", False, False, "{0:n2}")
        Dim TitoloSpImb As String = "Sp.Imballo"
        Call MyBase.TrattaCampi(TIPO, ListFields, "TO_SPIMB", SpImb, 0, 11, TitoloSpImb)
        Call MyBase.TrattaCampi(TIPO, ListFields, "TO_SPMONTAGGIO", SpMontaggio, 0, 11, "S.Montaggio", "", "", False, False, "{0:n2}")
        Call MyBase.TrattaCampi(TIPO, ListFields, "TO_SPINCASSO", SpIncasso, 0, 11, "Sp.Incasso", "", "", False, False, "{0:n2}")

        Call MyBase.TrattaCampi(TIPO, ListFields, "TO_NOTE", Note, "", 32000, "Note")

		' DATAULTMOD defaults to Now. Salva_SettaProprietaClasse also stamps it before every save.
		Call MyBase.TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")
    End Sub

    ''' <summary>
    ''' Return codes: 0 means done. -1 means the customer is in neither Anag nor WWW_Clienti. -2
    ''' means ConfermaAnagrafica returned a non-zero value. -4 means an order with the same
    ''' reference already exists for this customer. -3 means the new order failed to save. -5 means
    ''' this header failed to save after the new order had already been written.
    ''' </summary>
    Function ConfermaOrdine() As Integer
        Dim OrdineEc As New OrdineClienti

        ' The customer is looked up in the main registry first. The web registry is used only when
        ' the customer is missing there, and confirming it must return 0 before the order goes on.
        Dim NewCliente As New Anag(CliForFat)
        If NewCliente.Exist = False Then
            Dim NewClienteWWW As New WWW_Clienti(CliForFat)
            If NewClienteWWW.Exist = False Then Return -1
            If NewClienteWWW.ConfermaAnagrafica() Then Return -2
        End If

        'controllo che non già inserto
        Dim RifVs As String

        ' The same "EC" + number string is printed as "Codice Assistenza" on the parcel label
        ' (Stampa_ZALVINIA). It is also the key of the duplicate check below, so the three must
        ' stay identical.
        RifVs = "EC" & ConvNSConZero(Numero, 8)

        ' Any match greater than 0 means a previous confirmation already created the order, so no
        ' second copy is written. For example, order 123 gives "EC" plus 123 padded by
        ' ConvNSConZero, and that string is what gets looked up.
        If OrdineEc.GetPK_FromVSRIF(RifVs, CliForFat) > 0 Then Return -4

        ' Only the fields listed here cross over to OrdineClienti. Payment, date and everything
        ' else come from the new order's own defaults or from CambioCliForFat.
        OrdineEc.TipoDocumento = TipoDocumento
        ' The same code is used both as billing customer and as destination, and then the shipping
        ' address is overwritten with the one captured on the web order.
        OrdineEc.CambioCliForFat(CliForFat, False)
        OrdineEc.CambioCliForDest(CliForFat)
        OrdineEc.DatiAnagSped = DatiAnagSped
        OrdineEc.VsRif = RifVs
        OrdineEc.SpImb = SpImb
        OrdineEc.SpIncasso = SpIncasso
        OrdineEc.SpMontaggio = SpMontaggio
        OrdineEc.SpTrasp = SpTrasp
        OrdineEc.Note = Note

        ' Each row brings over only its Prodotto, after SetDefault. The planned and requested
        ' delivery dates are copied from the new order's header, so every row shares the same
        ' dates.
        For Each RigaDettaglio As WWW_ECommerce_Riga In WWW_ECommerce_Righe
            Dim RigaOrd As New OrdiniCliente_Riga
            RigaOrd.SetDefault()

            RigaOrd.Prodotto = RigaDettaglio.Prodotto

            RigaOrd.DataPCons = Conv(OrdineEc.DataCons.Date, VariantType.Date)
            RigaOrd.DataRCons = Conv(OrdineEc.DataRCons.Date, VariantType.Date)


            OrdineEc.OrdiniCliente_Righe.Add(RigaOrd)
        Next

        ' A non-zero result from Salva means failure. It is called with True in the fifth
        ' position, as in this class's own Salva, so the new order's rows are written as well.
        If OrdineEc.Salva(True,,,, True) Then Return -3

        ' The flag is set before saving so that TO_EVASO is written as True. Details are not saved
        ' again (False), because only the header changes.
        Confermato = True
        If Salva(True,,,, False) Then
            Confermato = False
            Return -5
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Builds the FROM clause for header reads: WWW_TECOMM linked to TA_PAGAM on the payment code
    ''' and to TA_TIPOORDINE on the order type, so that linked descriptions such as TA_DESCRI can be
    ''' selected.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim ResultS As String = ""
        ResultS = Table
        ResultS = MyBase.ComponiFromJoin_TestLinkTable_Master(ResultS, "TA_PAGAM", Table & ".TO_PAGAM" & " = " & "TA_PAGAM.TA_COD")
        ResultS = MyBase.ComponiFromJoin_TestLinkTable_Master(ResultS, "TA_TIPOORDINE", Table & ".TO_TIPO" & " = " & "TA_TIPOORDINE.TA_COD")
        ResultS = "FROM " & ResultS
        Return ResultS
    End Function

    ''' <summary>
    ''' A new order (number 0) takes the next value from the progressive table before it is written.
    ''' When that still yields 0, the save stops with DbCommandFailed. Otherwise the function ends
    ''' without a Return and gives the Integer default 0.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If W_Numero = 0 Then W_Numero = AssegnaProgr()
        If W_Numero = 0 Then Return ErrInt.DbCommandFailed

        ' The operator initials and the last-change time are refreshed on every save, whether the
        ' record is new or updated.
        Operatore = GetSiglaOperatore()
        DataUltMod = Now()
    End Function

    ''' <summary>
    ''' Public entry point for running the same checks that a save runs, without writing anything.
    ''' </summary>
    Function Valida() As Integer
        Return Salva_ValidaClasse()
    End Function

    ''' <summary>
    ''' The error state is reset first, then the base document checks run, then the order-specific
    ''' ones. It returns NoValidate when any check set ValidateOnError; otherwise it falls through
    ''' to the Integer default 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""

        ValidaDocumenti()

        ' Dates before 1 January 2001 are rejected; a date left unset also fails this check.
        If Num_Es.Data < Conv("01/01/2001", VariantType.Date) Then Call ErroreValidazione("Data Documento non valida")
        If CliForFat = "" Then
            Call ErroreValidazione("Cliente mancante")
        End If

        If ValidateOnError Then Return ErrInt.NoValidate
    End Function

    ''' <summary>
    ''' Reads and advances the counter stored under key "OE" in TA_PRGEST. It also writes the value
    ''' into W_Numero itself, so the caller's assignment only repeats it.
    ''' </summary>
    Private Function AssegnaProgr() As String
        W_Numero = LeggiScriviTabellaProgressivi("TA_PRGEST", "OE", True)
        Return W_Numero
    End Function

    ''' <summary>
    ''' Returns the combined error from Salva_Stop. A non-zero NumInp overrides the order number
    ''' before anything is written. Rows are written only when SaveDetails is True, and then with
    ''' the same number, between the base start and stop calls.
    ''' </summary>
    Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NumInp As Long = 0, Optional ByVal SaveDetails As Boolean = False) As Integer
        If NumInp <> 0 Then W_Numero = NumInp
        Call Salva_Start(NoVerify, DBM, LabelValidate)

        ' SommaErrore folds the detail result into DBCLASS_ULTERR, so a failure in the rows makes
        ' the whole save report an error.
        If SaveDetails Then DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveWWW_ECommerce_Righe(NumInp))

        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Elimina_Start runs before W_Numero is set to NumInp. The rows are then deleted through
    ''' WhereWWW_ECommerce_Righe, which reads Numero, so they match the number given here unless
    ''' WhereClause is set.
    ''' </summary>
    Function Elimina(ByVal NumInp As Long, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        Call Elimina_Start(LabelValidate)
        W_Numero = NumInp

        If DeleteDetails Then DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Delete_ECommerce_Righe(W_Numero))
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Read-only view of W_Numero. The number changes only through the constructor, NumInp
    ''' arguments or AssegnaProgr.
    ''' </summary>
    ReadOnly Property Numero() As Long
        Get
            Return W_Numero
        End Get
    End Property

    ''' <summary>
    ''' Builds a plain-text summary of the order, one line per item, with line breaks taken from
    ''' TrovaCRLF(WEB_CRLF.Cap). The total is the sum of unit amount times quantity. For example,
    ''' rows at 10.5 × 3 and 2 × 4 give 31.5 + 8 = 39.5.
    ''' </summary>
    Function Report_DatiOrdine() As String
        Dim vCapCRLF As String = TrovaCRLF(WEB_CRLF.Cap)

        Dim ResultS As String = ""
        ResultS = ResultS & "Numero ......... : " & Conv(Numero, VariantType.String) & vCapCRLF
        ResultS = ResultS & "Data ........... : " & Conv(Num_Es.Data, VariantType.String) & vCapCRLF
        ResultS = ResultS & "Cliente ........ : " & Conv(DatiAnagSped.RagSoc, VariantType.String) & " - Codice " & Conv(CliForFat, VariantType.String) & vCapCRLF
        ResultS = ResultS & "Rif.Cliente .... : " & Conv(VsRif, VariantType.String) & vCapCRLF
        ' The payment description is read from TA_PAGAM by code on every call, not taken from
        ' Pagam_Desc.
        ResultS = ResultS & "Pagamento ...... : " & Conv(DBFunct.ReadRecordDescription("TA_PAGAM", "TA_DESCRI", "TA_COD", Pagam), VariantType.String) & " - Codice " & Conv(Pagam, VariantType.String) & vCapCRLF

        ResultS = ResultS + vCapCRLF
        ResultS = ResultS + "Elenco Articoli  :" + vCapCRLF
        Dim TotOrdineEc As Double = 0
        For Each RigaDiDettagio As WWW_ECommerce_Riga In WWW_ECommerce_Righe
            ' The unit amount comes from CalcolaImporto on the price record, so discounts applied
            ' there are reflected before the amount is multiplied by the quantity.
            Dim ImpUnitario As Double = Gea.CalcolaImporto(RigaDiDettagio.Prodotto.Pre)
            TotOrdineEc = TotOrdineEc + ImpUnitario * RigaDiDettagio.Prodotto.Qta.Qta

            ResultS = ResultS + "-" & Conv(RigaDiDettagio.Prodotto.Qta.UnMis, VariantType.String)
            ResultS = ResultS + " " & Conv(RigaDiDettagio.Prodotto.Qta.Qta, VariantType.String)
            ResultS = ResultS + " " & Conv(RigaDiDettagio.Prodotto.DescrArt, VariantType.String)
            ResultS = ResultS + "(" & Conv(RigaDiDettagio.Prodotto.Art, VariantType.String)
            ResultS = ResultS  & Conv(RigaDiDettagio.Prodotto.Var, VariantType.String) & ")"
            ResultS = ResultS + " - Importo unitario " & Conv(ImpUnitario, VariantType.String)
            ResultS = ResultS + " " & Conv(Me.Valuta, VariantType.String) & vCapCRLF
        Next

        ResultS = ResultS & "Totale Ordine .. : " & Conv(TotOrdineEc, VariantType.String) & " " & Conv(Me.Valuta, VariantType.String) & vCapCRLF

        Report_DatiOrdine = ResultS
    End Function

#Region "DETAIL"
    ''' <summary>
    ''' This one field map serves every detail operation. TIPO selects read, write, grid or print,
    ''' and the row object is created when the caller passes Nothing. Columns for a detail type are
    ''' processed only when the class name resolves to WWW_ECommerce_Riga.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        'save current RigaDiDettaglio in a class
        If ValueType = "" Then
            ' A new row is created only when the current detail table is WWW_DECOMM. Otherwise a
            ' developer error is logged, ValueType stays empty, and the block below is skipped.
            If CurrentObject Is Nothing Then
                If CurrentTableDatails = Table_Details_Righe Then
                    Dim Riga As New WWW_ECommerce_Riga
                    CurrentObject = Riga
                Else
                    Call ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" & Conv(CurrentTableDatails, VariantType.String) & ")")
                End If
            End If
            If CurrentObject IsNot Nothing Then ValueType = CurrentObject.GetType.ToString
        End If

        ' The class name is taken after the first dot only. "LormeTo.WWW_ECommerce_Riga" matches,
        ' but a type nested one namespace deeper would not match and nothing would be processed.
        Dim ponto As Integer = InStr(ValueType, ".")
        Dim ClsName As String = ValueType
        If ponto > 0 Then ClsName = Mid(ValueType, ponto + 1)

        If ClsName = "WWW_ECommerce_Riga" Then
            Dim RigaDiDettaglio As WWW_ECommerce_Riga = CurrentObject
            ' Set on every pass so that base methods called afterwards treat WWW_DECOMM as the
            ' active detail table.
            CurrentTableDatails = Table_Details_Righe

            ' DO_NUMERO is registered only when primary keys are being refreshed, with no property
            ' behind it. SaveWWW_ECommerce_Righe supplies its value separately.
            If TIPO = TipoTrattaCampi.Aggiorna_PrimaryKeys Then
                Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_NUMERO", Nothing, Nothing, 10, "?")
            End If

            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_ART", RigaDiDettaglio.Prodotto.Art, "", 18, "Codice Articolo" & vbCrLf & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_DESCRART", RigaDiDettaglio.Prodotto.DescrArt, "", 50, "Articolo" & vbCrLf & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_VAR", RigaDiDettaglio.Prodotto.Var, "", 4, "Variante" & vbCrLf & "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se non presente si intende il prodotto finito")

            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_UNMIS", RigaDiDettaglio.Prodotto.Qta.UnMis, "", 3, "U.M.")
            ' Quantity defaults to GBL_DEFAULTQTA and uses the global single-precision format,
            ' unlike the "{0:n2}" used for discounts.
            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTA", RigaDiDettaglio.Prodotto.Qta.Qta, GBL_DEFAULTQTA, 9, "Quantità", "", "", False, False, False, GetGBL_FORMAT_SINGLE_S)
            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTA_TC", RigaDiDettaglio.Prodotto.Qta.Qta_TC, "", 32000, "?")
            ' On a selected WPF item, the size/colour quantity column DO_QTA_TC is linked to the
            ' article and the quantity.
            If TIPO = TipoTrattaCampi.CurrentWPF_ListView_SelectedItem Then CurrentWPF_ListView.AddQty_TC("DO_ART", "DO_QTA", "DO_QTA_TC")

            Dim PrezzoS As String = ""
            Dim Sc1S As String = ""
            Dim Sc2S As String = ""
            Dim Sc3S As String = ""
            Dim ImportoS As String = ""
            ' When sale prices are hidden, the captions of the price, discount and amount columns
            ' stay empty. The values are still mapped.
            If Gea.VisualizzaPrezziVendita Then
                PrezzoS = "Prezzo"
                Sc1S = "Sc.1"
                Sc2S = "Sc.2"
                Sc3S = "Sc.3"
                ImportoS = "Importo"
            End If

            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_PREZZO", RigaDiDettaglio.Prodotto.Pre.Prezzo, 0, 11, PrezzoS, "", "", False, False, False, GetGBL_FORMAT_DOUBLE_S)
            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_SC1", RigaDiDettaglio.Prodotto.Pre.Sc1, 0, 5, Sc1S, "", "", False, False, False, "{0:n2}")
            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_SC2", RigaDiDettaglio.Prodotto.Pre.Sc2, 0, 5, Sc2S, "", "", False, False, False, "{0:n2}")
            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_SC3", RigaDiDettaglio.Prodotto.Pre.Sc3, 0, 5, Sc3S, "", "", False, False, False, "{0:n2}")

            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DO_NOTE", RigaDiDettaglio.Prodotto.Note, "", 32000, "Note")

            ' The header's DataUltMod is written on every row, so a row's DATAULTMOD always equals
            ' the time stamped on its header.
            Call MyBase.TrattaDettagliCampi(TIPO, ListFields_Details, "DATAULTMOD", DataUltMod, Now, 32000, "", "", "", False, True, False, "")

            ' Written back through ByRef, so a row created above reaches the caller.
            CurrentObject = RigaDiDettaglio
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Reads the rows of one order, joined to its header, in DO_PROGR order. A non-zero NumInp
    ''' replaces the current number first. EleCampi chooses the SELECT list, and the default "*"
    ''' also returns the header columns.
    ''' </summary>
    Public Sub Load_ECommerce_Righe(Optional ByVal NumInp As Long = 0, _
                                 Optional ByVal EleCampi As String = "*")

        If NumInp <> 0 Then W_Numero = NumInp

        Dim SQL As String
        SQL = ""
        SQL = SQL & "SELECT " & EleCampi & " " & ComponiFromJoinWWW_ECommerce_Righe(True) & " WHERE " _
                & "TO_NUMERO" & " = " & CSQL(W_Numero, ConvSQL.GBL_PADL_MAX) _
                & " " & "ORDER BY DO_PROGR"

        ' ReadTableDetails refills WWW_ECommerce_Righe and the current row from the result.
        Call MyBase.ReadTableDetails(SQL, WWW_ECommerce_Righe, WWW_ECommerce_Riga_Current, Table_Details_Righe)
    End Sub

    ''' <summary>
    ''' A non-empty WhereClause replaces the default filter DO_NUMERO = Numero. Both
    ''' Delete_ECommerce_Righe and SaveWWW_ECommerce_Righe use this function, so one setting affects
    ''' both deletion and writing.
    ''' </summary>
    Private Function WhereWWW_ECommerce_Righe() As String
        If Me.WhereClause = "" Then
            Return "WHERE " & "DO_NUMERO" & " = " & CSQL(Numero, ConvSQL.GBL_PADL_MAX)
        Else
            Return WhereClause
        End If
    End Function

    ''' <summary>
    ''' Without IsDetails, only "FROM WWW_DECOMM" is returned. With it, the header is joined on
    ''' DO_NUMERO = TO_NUMERO, which lets header columns be filtered on, as Load_ECommerce_Righe
    ''' does with TO_NUMERO.
    ''' </summary>
    Public Function ComponiFromJoinWWW_ECommerce_Righe(Optional ByVal IsDetails As Boolean = False) As String
        Dim ResultS As String = ""

        ResultS = Table_Details_Righe
        If IsDetails Then ResultS = DBCreaJoin(ResultS, Table, Table_Details_Righe & "." & "DO_NUMERO" & " = " & Table & "." & "TO_NUMERO")
        ResultS = "FROM " & ResultS
        Return ResultS
    End Function

    ''' <summary>
    ''' Deletes every WWW_DECOMM record matching the row filter and returns the base result, which
    ''' carries "Dettagli non eliminati" when it fails.
    ''' </summary>
    Private Function Delete_ECommerce_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp <> 0 Then W_Numero = NumInp

        Dim Tabella As String = Table_Details_Righe
        Dim WHERE As String = WhereWWW_ECommerce_Righe()
        Return MyBase.DeleteRecordsDetails(Tabella, WHERE, "Dettagli non eliminati")
    End Function

    ''' <summary>
    ''' Writes the collection through WriteRecordsDetails using the row filter. Two fixed values are
    ''' added to every record: DO_NUMERO from the header number, and DO_PROGR as the "*PROGR*" token
    ''' that the base writer receives in place of a literal line number.
    ''' </summary>
    Public Function SaveWWW_ECommerce_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp <> 0 Then W_Numero = NumInp

        Dim Tabella As String = Table_Details_Righe
        Dim WHERE As String = WhereWWW_ECommerce_Righe()

        'AddField Rilevanti al di FUORI della Collection (sovrascrivono SE stessi)
        Dim ListFields_DETAILS_BEFORE As New Collection
        Dim ListField As Cls_ListFields
        ListField.FieldName = "DO_NUMERO"
        ListField.FieldObject = Numero
        ListFields_DETAILS_BEFORE.Add(ListField)
		ListField.FieldName = "DO_PROGR"
		ListField.FieldObject = "*PROGR*"
		ListFields_DETAILS_BEFORE.Add(ListField)

        Return MyBase.WriteRecordsDetails(WWW_ECommerce_Righe, WWW_ECommerce_Riga_Current, ListFields_DETAILS_BEFORE, Tabella, WHERE)
    End Function

    'Codice del report
    Public Sub Stampa(Optional ByVal TipoStampa As String = "")
        ' Uses the given module name for this print only and restores the previous one at the end.
        ' An empty stored name falls back to "ORDINE".
        Dim PreviousModuloStampa As String = sModuloStampa
        If TipoStampa <> "" Then sModuloStampa = TipoStampa

        If sModuloStampa = "" Then sModuloStampa = "ORDINE"

        ' Valorizza has to run first: it fills the totals and the PrintCollectionValue entries
        ' that the layout's COLL. fields read.
        Call Valorizza()
        Call MyBase.Print(sModuloStampa, Table_Details_Righe, WWW_ECommerce_Righe)
        sModuloStampa = PreviousModuloStampa
    End Sub

    ''' <summary>
    ''' Prints a parcel label on the default printer. The sender block is the order's shipping
    ''' address and customer code, and the recipient block is the company's own name and address.
    ''' </summary>
    Sub Stampa_ZALVINIA()
        Dim tpPrinter As Object = MyBase.Print_SetDefaultPrinter(TypePrint.DefaultPrinter)
        tpPrinter.PDoc.DocumentName = "Stampa Etichette imballo"
        ' The logo is placed at the origin, with size and angle given by the trailing arguments.
        tpPrinter.AddImage("ZALVINIA_LOGO.JPG", 0, 0, 18, 27, 90)

        tpPrinter.AddText("Mittente :", 2, 18.2,,, "Arial", 10)
        tpPrinter.AddText(DatiAnagSped.RagSoc, 2, 19,,, "Arial", 12)
        tpPrinter.AddText(DatiAnagSped.RagSoc2, 2, 19.5,,, "Arial", 10)
        tpPrinter.AddText(DatiAnagSped.Indi, 2, 19.9,,, "Arial", 10)
        tpPrinter.AddText(DatiAnagSped.Indi2, 2, 20.3,,, "Arial", 10)
        tpPrinter.AddText(DatiAnagSped.Zip & " " & DatiAnagSped.Com & " (" & DatiAnagSped.Prov & ")", 2, 20.7,,, "Arial", 10)

        tpPrinter.AddText("Codice Cliente :", 2, 24,,, "Arial", 10)
        tpPrinter.AddText(CliForFat, 2, 24.5,,, "Arial", 16, True)
        tpPrinter.AddText("Codice Assistenza :", 2, 25.5,,, "Arial", 10)
        tpPrinter.AddText("EC" & ConvNSConZero(Numero, 8), 2, 26,,, "Arial", 16, True)

        tpPrinter.AddText("Destinatario :", 10.2, 23,,, "Arial", 10)
        tpPrinter.AddText(GetCOMPANY_NAME(), 10.2, 24,,, "Arial", 12)
        tpPrinter.AddText(GetCOMPANY_ADDRESS, 10.2, 24.8,,, "Arial", 12)
        tpPrinter.AddText(GetCOMPANY_CAP & " " & GetCOMPANY_CITY() & " (" & GetCOMPANY_PROV & ")", 10.2, 25.6,,, "Arial", 10)


        Call MyBase.Print_PrintDocument(tpPrinter)
    End Sub

    ''' <summary>
    ''' Prepares the data for printing. Rows are loaded only when the collection is empty, each
    ''' row's product is added to Righe_Prodotto, and a FattureCliente_Riga with the gift flag
    ''' cleared is passed to ValorizzaDocumento. Totals are computed only while TotOrd is still 0.
    ''' </summary>
    Public Sub Valorizza()
        If WWW_ECommerce_Righe.Count = 0 Then Call Load_ECommerce_Righe()

        Dim RigheDocumento As New Collection
        Call ClearCollection(RigheDocumento)
        Call ClearCollection(Righe_Prodotto)
        For Each RigaDettaglio As WWW_ECommerce_Riga In WWW_ECommerce_Righe
            Righe_Prodotto.Add(RigaDettaglio.Prodotto)
            Dim RigaTmp As New FattureCliente_Riga

            'Non so perche non ho provato a salvare solo RigaFatt.Prodotto.Qattir
            'sembra che importotot serve per i documenti e non per i prodotti
            RigaTmp.Prodotto = RigaDettaglio.Prodotto
            ' Clearing Omaggio treats every row as a normal sale line when the document values are
            ' computed.
            RigaTmp.Prodotto.Iva.Omaggio = False
            RigaTmp.Prodotto.Importo = RigaDettaglio.Prodotto.Importo
            RigheDocumento.Add(RigaTmp)
        Next
        ValorizzaDocumento(RigheDocumento)

        ' A TotOrd that is already non-zero is kept as it is, so totals are not recomputed on
        ' later prints.
        If Me.TotOrd = 0 Then Call CalcolaTOTOrd(False)
        ValorizzaCollectionValue_Private()
    End Sub
    ''' <summary>
    ''' Adds the keyed print values VALUTA, TIPODOCUMENTO, TOTORD, TOTORD_IMPON and TOTORD_IVA. Any
    ''' exception, such as a key already present in the collection, stops the remaining adds and is
    ''' logged with code 99.
    ''' </summary>
    Private Sub ValorizzaCollectionValue_Private()
        Try
            PrintCollectionValue.Add("EUR", "VALUTA")
            ' A quote type prints "RichiestaOfferta"; any other type prints "Richiesta Ordine".
            If TipoDocumento = Gea.GetGBL_TIPOORDINE_PREVENTIVOCLIENTI() Then
                PrintCollectionValue.Add("RichiestaOfferta", "TIPODOCUMENTO")
            Else
                PrintCollectionValue.Add("Richiesta Ordine", "TIPODOCUMENTO")
            End If
            PrintCollectionValue.Add(TotOrd, "TOTORD")
            PrintCollectionValue.Add(TotOrd_Impon, "TOTORD_IMPON")
            PrintCollectionValue.Add(TotOrd_IVA, "TOTORD_IVA")
        Catch ex As Exception
            Dim err As New Errore
            Call err.ManagedInternalError("", Me.GetType.ToString, 99, "Valorizzazione CollectionValue fallita ",, False)
        End Try
    End Sub

#Region "TOT.Ordine"
    ''' <summary>
    ''' Gross total, taxable amount and VAT of the order, filled by CalcolaTOTOrd. A value of 0 in
    ''' TotOrd is what makes Valorizza recompute all three.
    ''' </summary>
    Public TotOrd As Double = 0
    Public TotOrd_Impon As Double = 0
    Public TotOrd_IVA As Double = 0
    Private ProgrRiga_Commesse As Long = 0

    Private Sub CalcolaTOTOrd(ByVal EseguiUPDATE As Boolean)
        TotOrd = 0
        TotOrd_Impon = 0
        TotOrd_IVA = 0

        Dim RigheDocumento As New Collection
        Call ClearCollection(RigheDocumento)
        ' Exceptions raised while building the rows are swallowed, and the totals are computed
        ' from the rows collected up to that point.
        Try
            If WWW_ECommerce_Righe.Count > 0 Then
                For Each RigaDettaglio As WWW_ECommerce_Riga In WWW_ECommerce_Righe
                    Dim R_Doc As New FattureCliente_Riga
                    R_Doc.Prodotto = RigaDettaglio.Prodotto
                    R_Doc.Prodotto.Iva.Omaggio = False
                    R_Doc.Prodotto.Importo = CalcolaImporto(RigaDettaglio.Prodotto.Pre, RigaDettaglio.Prodotto.Qta.Qta)
                    RigheDocumento.Add(R_Doc)
                Next
            End If
        Catch ex As Exception
		End Try

        Dim IsDocCliente As Boolean = True

        Dim CampiTestata As String = Gea.CalcolaIva(IsDocCliente, CliForFat, 0, RigheDocumento, "IMPORTI",,, True)
        TotOrd_Impon = Conv(RigaCampoMemo(CampiTestata, 1), VariantType.Double)
        TotOrd_IVA = Conv(RigaCampoMemo(CampiTestata, 2), VariantType.Double)
        TotOrd = Conv(RigaCampoMemo(CampiTestata, 3), VariantType.Double)
    End Sub

    ''' <summary>
    ''' Builds Print_DetailLine. The first loop sorts the layout's detail fields by their POSX_IN
    ''' position. Each order row then becomes one fixed-width text line with the fields in that
    ''' order, plus continuation lines for the extra description lines.
    ''' </summary>
    Protected Overrides Sub Print_LoadDetailsPrintLine(Optional ByVal NameOfPrint As String = "Base", Optional ByVal CMD As DbClass_Module = Nothing, Optional ByVal NOT_USED As String = "", Optional ByVal NOT_USED2 As Collection = Nothing)
        'Carica le righe sul detail, parte obbligatoria
        Dim PrintListField_Detail_Ordered As Collection = New Collection
        Dim MyNewDetail As DbClass_Module_Struct
        Dim LineaCorrente As Integer = 0
        LineaCorrente = 1

        ' Line n takes the first field whose POSX_IN equals n. When no field matches, the scan has
        ' covered every field, so gaps are skipped while some field still has a higher position.
        ' Example: positions 1, 3 and 5 are collected in three passes, the loop stops at 6, and
        ' fields at position 0 are never taken.
        Do
            Dim TrovatoCampoSuQuestaLinea As Boolean = False
            Dim MaxPosxConCampo As Integer = 0
            For Each MyNewDetail In PrintListField_Detail
                Try
                    If MyNewDetail.POSX_IN = LineaCorrente Then
                        PrintListField_Detail_Ordered.Add(MyNewDetail)
                        TrovatoCampoSuQuestaLinea = True
                        Exit For
                    Else
                        If MyNewDetail.POSX_IN > MaxPosxConCampo Then MaxPosxConCampo = MyNewDetail.POSX_IN
                    End If
                Catch ex As Exception

                End Try
            Next
            If LineaCorrente > MaxPosxConCampo Then
                If TrovatoCampoSuQuestaLinea = False Then Exit Do
            End If

            LineaCorrente = LineaCorrente + 1
            ' Hard stop at 100, whatever positions the layout holds.
            If LineaCorrente > 100 Then Exit Do
        Loop

        If CMD Is Nothing Then CMD = New DbClass_Module(Me.GetType.ToString, NameOfPrint & "_DETAIL")
        CurrentTableDatails = Table_Details_Righe

        'Do loop on ALL rows
        Call ClearCollection(Print_DetailLine)

        'carica array Codici CLI
        Dim ListCodCli As New Collection
        Call ClearCollection(ListCodCli)
        ' When customer article codes are enabled, the customer's own codes are fetched once for
        ' all non-empty article codes of the order and stored in ListCodCli, keyed by article
        ' code.
        If Gea.GetGBL_ASSOCIA_CODICI_CLIFOR = True Then
            Dim ListArt4CodCli As New ArrayList
            Call ListArt4CodCli.Clear()
            For Each RigaDettaglio As WWW_ECommerce_Riga In WWW_ECommerce_Righe
                Dim Key As String = Conv(RigaDettaglio.Prodotto.Art, VariantType.String)
                If Key <> "" Then ListArt4CodCli.Add(Key)
            Next
            ListCodCli = Gea.GetLista_CodiceCliFor(CliForFat, ListArt4CodCli)
        End If

        For Each RigaDettaglio As WWW_ECommerce_Riga In WWW_ECommerce_Righe
            Call ClearCollection(PrintCollectionValue_Detail)
            Call TrattaDettagliListaCampi(TipoTrattaCampi.PrintCollectionValue_Detail, RigaDettaglio)

            Dim Stringa As String = ""
            Dim PosxFirstLine As Integer = 0
            Dim Prefix As String = ""
			' Indexed by POSX_IN, so each field lands at its column position. Position 0 stays
			' unused, and positions with no field stay Nothing and are skipped when the line is
			' joined.
			Dim Righe(200) As String

            Try
                For Each MyNewDetail In PrintListField_Detail_Ordered
                    MyNewDetail = CMD.CaptureValue(MyNewDetail)

                    If MyNewDetail.POSX_IN > 0 Then
                        ' A field with no declared length prints 10 characters wide.
                        If MyNewDetail.Length = 0 Then MyNewDetail.Length = 10
                        Dim ContenutoCampoS As String = ""

                        ' The description cell collects the description, the notes, the customer
                        ' code and the size/colour grid on separate lines. Only the first line,
                        ' wrapped to the field length, goes into the column; the remaining lines
                        ' of Stringa are printed later as continuation lines.
                        If MyNewDetail.FieldName = "DETAIL.DO_DESCRART" Then
                            Stringa = ""

                            Stringa = Stringa & RigaDettaglio.Prodotto.DescrArt

                            If Conv(RigaDettaglio.Prodotto.Note, VariantType.String) <> "" Then Stringa = Stringa & vbCrLf & Conv(RigaDettaglio.Prodotto.Note, VariantType.String)

                            If Gea.GetGBL_ASSOCIA_CODICI_CLIFOR = True Then
                                Try
                                    Dim Art As String = Conv(RigaDettaglio.Prodotto.Art, VariantType.String)
                                    ' Any failure here, such as an article with no customer code
                                    ' in ListCodCli, is ignored and the line is left out.
                                    If Conv(ListCodCli(Art), VariantType.String) <> "" Then Stringa = Stringa & vbCrLf & Traduci("Vs.Cod.", GlobalLanguage.Italiano) & ":" & Conv(ListCodCli(Art), VariantType.String)
                                Catch ex As Exception

                                End Try
                            End If

                            If GBL_TAGLIECOLORI = True And Gea.GetGBL_TAGLIECOLORI_STAMPASUORDINI = True Then
                                Dim MyMaga As New Maga(RigaDettaglio.Prodotto.Art)
                                Dim Griglia_TC As String = MyMaga.GetGriglia_TC(Conv(RigaDettaglio.Prodotto.Qta.Qta_TC, VariantType.String))
                                If Griglia_TC <> "" Then Stringa = Stringa & vbCrLf & Griglia_TC
                            End If

                            PosxFirstLine = MyNewDetail.POSX_IN
                            Stringa = "" & ConvSMultilineMaxChr(Stringa, MyNewDetail.Length)
                            ContenutoCampoS = RigaCampoMemo(Stringa, 1)

                        ElseIf MyNewDetail.FieldName = "DETAIL.IMPORTO" Then
                            ContenutoCampoS = ConvNSFormat(RigaDettaglio.Prodotto.Importo, 2, MyNewDetail.Length, True, MyNewDetail.ViewZero)

                        ElseIf MyNewDetail.FieldName = "DETAIL.PREZZOSCONTATO" Then
                            Dim ArrotOriginale As Single = GBL_ARROTONDAMENTO_EURO
                            Dim PREZZOSCONTATO As Double = 0
                            'forzati 2 dec
                            If MyNewDetail.FieldName = "DETAIL.PREZZOSCONTATO" Then PREZZOSCONTATO = Arrotonda(CalcolaImporto(RigaDettaglio.Prodotto.Pre, 1), ArrotOriginale)

                            ContenutoCampoS = ConvNSFormat(PREZZOSCONTATO, 2, MyNewDetail.Length, True, MyNewDetail.ViewZero)

                        Else
                            ContenutoCampoS = Print_PreparaCampo(MyNewDetail, , True)
                            ' Quantity and price take their decimal counts from the global
                            ' settings instead of the field default.
                            If MyNewDetail.FieldName = "DETAIL.DO_QTA" Then ContenutoCampoS = Print_PreparaCampo(MyNewDetail, , True, Gea.GetGBL_DECIMALI_QTA())
                            If MyNewDetail.FieldName = "DETAIL.DO_PREZZO" Then ContenutoCampoS = Print_PreparaCampo(MyNewDetail, , True, Gea.GetGBL_DECIMALI_PREZZI())

                        End If

                        ' When sale prices are hidden, every price, discount and amount cell is
                        ' masked with asterisks after it has been formatted.
                        If Gea.VisualizzaPrezziVendita = False Then
                            Select Case MyNewDetail.FieldName
                                Case "DETAIL.DO_PREZZO", "DETAIL.DO_SC1", "DETAIL.DO_SC2", "DETAIL.DO_SC3", "DETAIL.IMPORTO", "DETAIL.PREZZOSCONTATO"
                                    ContenutoCampoS = "******************"
                                Case Else
                            End Select
                        End If


                        ' Each cell is padded or cut to its field length, so the columns line up
                        ' across rows.
                        Righe(MyNewDetail.POSX_IN) = ConvSSFixedLength(ContenutoCampoS, MyNewDetail.Length)

                    End If
                Next
            Catch ex As Exception

            End Try

            Dim StringaF As String = ""
            'Inserisco Prefissso Variante
            If Prefix = "" Then
                ' Prefix is built from blanks as wide as every column before the description, plus
                ' one space per column. For example, an 18-character article column gives 19
                ' blanks, which indents continuation lines under the description.
                For t = 1 To PosxFirstLine - 1
                    If Not Righe(t) Is Nothing Then StringaF = StringaF + ConvSSFixedLength("", Len(Righe(t))) + " "
                Next
                Prefix = StringaF
            End If

            StringaF = ""
            StringaF = ""
            For t = 1 To UBound(Righe)
                If Not Righe(t) Is Nothing Then StringaF = StringaF & Righe(t) + " "
            Next

            Print_DetailLine.Add(StringaF)

            Dim QtaRigheMemo As Integer = NRigheCampoMemo(Stringa)
            For y = 2 To QtaRigheMemo
                StringaF = Prefix & RigaCampoMemo(Stringa, y)
                Print_DetailLine.Add(StringaF) 'assegno riga totale a collection che poi verra stampata
            Next

        Next
    End Sub

    ''' <summary>
    ''' Default header layout for a print module. "LABEL" gets no defaults; every other name gets
    ''' the sender, destination, document data, detail area, totals and general conditions. Fields
    ''' prefixed COLL. read the values that Valorizza stores in PrintCollectionValue.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)
        Select Case NameOfPrint
            Case "LABEL"
            Case Else
                Dim CONDIZIONI_GENERALI As String

                ' When the company logo file exists in the application path, the logo goes at the
                ' top with the sender block below it. Otherwise the company name is printed as
                ' large text.
                If ClsB_Base.IO.IOExist(ClsB_Base.IO.IO_GetFileName_AppPath(GetCOMPANY_LOGO())) Then
                    CONDIZIONI_GENERALI = "CONST." & GetCOMPANY_LOGO()
                    Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 1, 1, 0, 0, 0, 1, 0, "Logo", DbClass_Module_Struct_Type.ImageUniqueFieldInPrintSection, True, "Arial",,,,, "Arial", 8,, True)
                    CONDIZIONI_GENERALI = "COLL.ANAG_MITTENTE"
                    Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 0, 0, 0, 0, 0, 10, 80, "Mittente",,, "Arial", 8, False, False)
                Else
                    CONDIZIONI_GENERALI = "VAR.COMPANY"
                    Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 1, 1.0, 10, 2, 0, 1, 0, "Mittente",,,, 16, False, False)
                    CONDIZIONI_GENERALI = "COLL.ANAG_MITTENTE"
                    Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 1, 1.6, 10, 5, 0, 10, 80, "Mittente",,,, 8, False, False)
                End If

                CONDIZIONI_GENERALI = "COLL.ANAG_DESTMERCE"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 11, 5, 19.5, 8.5, 0, 10, 80, "Dest.Merce",,,,,,,,, 8)

                CONDIZIONI_GENERALI = "COLL.TIPODOCUMENTO"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 1, 9, 4.8, 9.8, 0, 1, 16, "Tipo Documento")

                CONDIZIONI_GENERALI = Table & ".TO_NUMERO"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 5, 9, 6.8, 9.8, 0, 1, 7, "Num.Doc.")
                CONDIZIONI_GENERALI = Table & ".TO_DATAORD"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 7, 9, 9.8, 9.8, 0, 1, 0, "Data Doc.")
                CONDIZIONI_GENERALI = Table & ".TO_CLIFAT"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 10, 9, 11.8, 9.8, 0, 1, 0, "Cod.C")

                CONDIZIONI_GENERALI = Table & ".TO_PAGAM"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 12, 9, 18.3, 9.8, 0, 1, 0, "Cod.")
                CONDIZIONI_GENERALI = "TA_PAGAM.TA_DESCRI"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 13, 9, 18.3, 9.8, 0, 1, 22, "Pagamento",,,,, False)

                CONDIZIONI_GENERALI = "VAR.PAGE"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 18.5, 9, 19.5, 9.8, 0, 1, 0, "Pag.")

                CONDIZIONI_GENERALI = "COLL.DETAILSPACE"
                ' The detail area spans from 10 to 25.8 on the page and holds up to 100 lines,
                ' which is where the rows from Print_LoadDetailsPrintLine are placed.
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 1, 10, 19.5, 25.8, 0, 100, 0, "RIGHE",, False, "", 8,,, True, "")

                CONDIZIONI_GENERALI = "COLL.TOTORD_IMPON"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 9, 26, 11.8, 26.8, 0, 1, 16, "Totale Impon.")
                CONDIZIONI_GENERALI = "COLL.TOTORD_IVA"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 12, 26, 14.8, 26.8, 0, 1, 16, "Totale IVA")
                CONDIZIONI_GENERALI = "COLL.VALUTA"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 18, 26, 19.5, 26.8, 0, 1, 4, ".",,,,, False)
                CONDIZIONI_GENERALI = "COLL.TOTORD"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 15, 26, 19.5, 26.8, 0, 1, 16, "Totale",,,,,,, True)

                CONDIZIONI_GENERALI = "COLL.CONDIZIONI_GENERALI"
                Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 1, 28, 19, 29.5, 0, 5, 0, "Condizioni Generali",,, "Arial", 6, False, False, True)

        End Select
    End Sub

    ''' <summary>
    ''' Default detail columns. Article, description, unit and quantity take indexes 1 to 4.
    ''' ColumnIndex 4 then gives 5 for price and 6, 7 and 8 for the three discounts, while the
    ''' discounted price and the variant get 0.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_Detail_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)
        Dim CONDIZIONI_GENERALI As String

        Dim ColumnIndex As Integer = 0
        Dim PadreIndex As Integer

        CONDIZIONI_GENERALI = "DETAIL.PREZZOSCONTATO"
        Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 0, 0, 0, 0, 0, 1, 9, "Prz.Scon.",,,,,,,,, 8, True, False)
        CONDIZIONI_GENERALI = "DETAIL.DO_ART"
        Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 1, 0, 0, 0, 0, 1, 18, "Cod.Articolo",,,,,,,,, 8, True)
        CONDIZIONI_GENERALI = "DETAIL.DO_DESCRART"
        Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 2, 0, 0, 0, 0, 1, 50, "Descrizione",,,,,,,,, 8, True)
        CONDIZIONI_GENERALI = "DETAIL.DO_VAR"
        Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 0, 0, 0, 0, 0, 1, 4, "Var.",,,,,,,,, 8, True)
        CONDIZIONI_GENERALI = "DETAIL.DO_UNMIS"
        Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 3, 0, 0, 0, 0, 1, 3, "U.M",,,,,,,,, 8, True)
        CONDIZIONI_GENERALI = "DETAIL.DO_QTA"
        Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, 4, 0, 0, 0, 0, 1, 6, "Quant.",,,,,,,,, 8, True, False)
        ColumnIndex = 4
        PadreIndex = ColumnIndex + 1
        Dim SC1 As Integer = ColumnIndex + 2
        Dim SC2 As Integer = ColumnIndex + 3
        Dim SC3 As Integer = ColumnIndex + 4
        Dim Y As Integer = ColumnIndex + 5

        Dim GruppoAperto As Boolean = False
        ColumnIndex = ColumnIndex + 5
        CONDIZIONI_GENERALI = "DETAIL.DO_PREZZO"
        Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, PadreIndex, 0, 0, 0, 0, 1, 9, "Prezzo",,,,,,,,, 8, True, False)
        CONDIZIONI_GENERALI = "DETAIL.DO_SC1"
        Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, SC1, 0, 0, 0, 0, 1, 6, "Sconti",,,,,,,,, 8, True, False)
        CONDIZIONI_GENERALI = "DETAIL.DO_SC2"
        Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, SC2, 0, 0, 0, 0, 1, 2, "",,,,,, False,,, 8, True, False)
        CONDIZIONI_GENERALI = "DETAIL.DO_SC3"
        Call MyBase.SetPrintFieldValue(CONDIZIONI_GENERALI, SC3, 0, 0, 0, 0, 1, 2, "",,,,,, False,,, 8, True, False)
	End Sub
#End Region

    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As System.Data.DataSet)
        ' Relates WWW_DECOMM rows to the header through DO_NUMERO = TO_NUMERO in the exported
        ' dataset.
        MyBase.EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "DO_NUMERO", "TO_NUMERO")
    End Sub

End Class
