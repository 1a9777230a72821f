' Maps one purchase lot, keyed by article, variant, supplier and lot number, onto table
' MA_LOTTI_ACQUISTO through the DBClass base. It declares the key and data columns with their
' defaults and help text, joins the supplier and article tables to get descriptions, and checks
' the key before saving. On top of that it runs lookups: the lot in use for an article on a date
' in a warehouse, the quantity loaded through supplier invoices, the quantity used by production,
' delivery notes and invoices, and a trace of where the lot went, shown in a WPF list. The
' constructor reads the stored row at once, so Magaz, Qta and the key are loaded before any of
' these lookups build their queries from them. Each lookup builds its SQL as a string with values
' passed through DBFunct.CSQL, and swallows exceptions, so a failure yields whatever had been
' gathered so far.
Imports ClsB_Base
Imports ClsB_Base.[Global]

''' <summary>
''' One instance stands for one row; the key lives in _Chiave, the other columns in the public
''' fields, and the binding between the two is declared in TrattaListaChiavi and TrattaListaCampi.
''' </summary>
Public Class LottiAcquisto
    Inherits ClsB_Base.DBClass

#Region "Dichiarazioni"
    ''' <summary>
    ''' Composite key (CodArt, Var, CliFor, Lotto); it is exposed through GetPK, Forn and Lotto and
    ''' drives the WHERE clause of every query in this class.
    ''' </summary>
    Private _Chiave As LottiAcquisto_Chiave

    ''' <summary>
    ''' Description columns from the joined article and supplier tables, registered alongside the
    ''' key so reads can fill them; nothing in this class writes them.
    ''' </summary>
    Private DescCodArt, DescClifor As String

    Private _NumLis As Integer

    ''' <summary>
    ''' Warehouse code; defaults to the global warehouse and is the filter GetQta_FromFattForn uses
    ''' on invoice headers. CalcolaQtaUsata may overwrite it.
    ''' </summary>
    Public Magaz As String
    ''' <summary>
    ''' Start and end of the period in which the lot is taken as in use; GetCurrentLottoAcquisto
    ''' compares a working date against both.
    ''' </summary>
    Public DataInizio As Date
    Public DataFine As Date
    ''' <summary>
    ''' Expiry date; its default, like that of DataFine, is today plus GetGBL_MAXGG_DATASCAD days.
    ''' </summary>
    Public DataScadenza As Date
    Public Note As String
    Public RifDoc As String
    Public DataDoc As Date
    ''' <summary>
    ''' Quantity loaded, split into a numeric part (MA_QTA) and a companion text part (MA_QTA_TC)
    ''' that is combined with GEAQTA_Somma.
    ''' </summary>
    Public Qta As GEA_Quantita
    ''' <summary>
    ''' Quantity used, same two-part shape as Qta; CalcolaQtaUsata recomputes and stores it.
    ''' </summary>
    Public QtaUsata As GEA_Quantita

#End Region

    ''' <summary>
    ''' Returns the key structure held by this instance.
    ''' </summary>
    Public ReadOnly Property GetPK() As LottiAcquisto_Chiave
        Get
            Return _Chiave
        End Get
    End Property

    Public ReadOnly Property Forn() As String
        Get
            Return _Chiave.CliFor
        End Get
    End Property

    Public ReadOnly Property Lotto() As String
        Get
            Return _Chiave.Lotto
        End Get
    End Property

#Region "New e Initialize"
    ''' <summary>
    ''' Builds the object for the given key and loads it from the database at once; passing
    ''' ClsFather joins the parent's transaction before any read happens.
    ''' </summary>
    Public Sub New(ByVal Key As LottiAcquisto_Chiave,
                             Optional ClsFather As ClsB_Base.DBClass = Nothing)

        ' The transaction link is set first, so the ReadTable call at the end already runs inside
        ' the parent's transaction.
        If ClsFather IsNot Nothing Then
            SetTransactionObject(ClsFather)
        End If

        ' The table name and description must be set before SetPropertiesDefault and ReadTable,
        ' which run against this table.
        Table = "MA_LOTTI_ACQUISTO"
        DescrizioneOggettoDBClass = "Lotti Acquisto"

        Call SetPropertiesDefault()

        '--- Valorizzazione dei campi Chiave ------------------
        _Chiave = Key
        ' Each key part is passed through Conv as a string before use, so the key reaches
        ' ReadTable and the queries in a uniform string form.
        _Chiave.CodArt = Conv(Key.CodArt, VariantType.String, "")
        _Chiave.Var = Conv(Key.Var, VariantType.String, "")
        _Chiave.CliFor = Conv(Key.CliFor, VariantType.String, "")
        _Chiave.Lotto = Conv(Key.Lotto, VariantType.String, "")
        '------------------------------------------------------

        Call ReadTable()
    End Sub

    ''' <summary>
    ''' Declares the key columns to the base class for the operation named by TIPO; each call passes
    ''' column name, bound variable, default, length and help text.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(TIPO As TipoTrattaCampi)
        ' Article code, up to 18 characters; the help text says that with only a description no
        ' stock movement is created.
        TrattaCampi(TIPO, ListPrimaryKeys,
                     "MA_CODART",
                     _Chiave.CodArt, "",
                     18,
                    "Codice Articolo" +
                vbCrLf + "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" +
                vbCrLf + "Se presente solo la descrizione non verrà creato il movimento di magazzino" +
                vbCrLf + "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
        ' MA_DESCRI comes from the joined MA_ANAG table, not from this table, which is why the
        ' table name and the extra arguments follow the help text; it binds into DescCodArt.
        TrattaCampi(TIPO, ListPrimaryKeys,
                     "MA_DESCRI",
                     DescCodArt, "",
                     20,
                    "Articolo" +
                vbCrLf + "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" +
                vbCrLf + "Se presente solo la descrizione non verrà creato il movimento di magazzino" +
                vbCrLf + "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", "MA_ANAG", "", True)
        ' Variant, up to 4 characters; per its help text an empty variant means the finished
        ' product.
        TrattaCampi(TIPO, ListPrimaryKeys,
                     "MA_VAR",
                     _Chiave.Var, "",
                     4,
                     "Variante" +
                vbCrLf + "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" +
                vbCrLf + "Se non presente si intende il prodotto finito")
        ' Supplier code, up to 5 characters, the third key part; ComponiFromJoin links it to
        ' AN_ANAG.AN_COD.
        TrattaCampi(TIPO, ListPrimaryKeys,
                     "MA_CODFORN",
                     _Chiave.CliFor, "",
                     5,
                     "Cod.Fornitore" +
                vbCrLf + "Fornitore del lotto")
        ' Supplier name from the joined AN_ANAG table, bound into DescClifor in the same way as
        ' the article description.
        TrattaCampi(TIPO, ListPrimaryKeys,
                     "AN_RAGSOC",
                     DescClifor, "",
                     20,
                     "Fornitore" +
                vbCrLf + "Fornitore del lotto", "AN_ANAG", "", True)
        ' Lot number, up to 30 characters, the last key part; the sales-side tables match it
        ' against MA_LOTTO_FORN, DB_LOTTO1 and DF_LOTTO1.
        TrattaCampi(TIPO, ListPrimaryKeys,
                     "MA_LOTTO",
                     _Chiave.Lotto, "",
                     30,
                     "Lotto" +
                 vbCrLf + "Numero del Lotto di Acquisto")
    End Sub

    ''' <summary>
    ''' Declares the non-key columns with their defaults, used when the record is new or a value is
    ''' missing.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields,
                        "MA_QTA",
                        Qta.Qta, 0,
                            9,
                        "Qta Caricata")
        ' The text half of the loaded quantity, declared with length 32000 and no help text.
        TrattaCampi(TIPO, ListFields,
                        "MA_QTA_TC",
                        Qta.Qta_TC, "",
                            32000)
        TrattaCampi(TIPO, ListFields,
                        "MA_QTAUSATA",
                        QtaUsata.Qta, 0,
                            9,
                        "Qta Usata")
        TrattaCampi(TIPO, ListFields,
                        "MA_QTAUSATA_TC",
                        QtaUsata.Qta_TC, "",
                            32000)
        ' Default warehouse comes from GetGBL_MAGAZ, the same fallback GetCurrentLottoAcquisto
        ' uses for an empty MagazLav.
        TrattaCampi(TIPO, ListFields,
                        "MA_MAGAZ",
                         Magaz, GetGBL_MAGAZ,
                             5,
                         "Cod.Magazzino" +
                         vbCrLf + "Magazzino presso cui è stato stoccato il componente")
        TrattaCampi(TIPO, ListFields,
                     "MA_DATA_INIZIO",
                     DataInizio, Now.Date,
                     10,
                     "Data Inizio Utilizzo" +
                vbCrLf + "Data in cui si è iniziato ad utilizzare il lotto di acquisto")
        ' End date and expiry share one default: today plus GetGBL_MAXGG_DATASCAD days, so with a
        ' setting of 30 a lot created on day D runs to D+30.
        TrattaCampi(TIPO, ListFields,
                     "MA_DATA_FINE",
                     DataFine, Now.Date.AddDays(GetGBL_MAXGG_DATASCAD),
                     10,
                     "Data Fine Utilizzo" +
                vbCrLf + "Data in cui si è terminata o è stata alienata la merce del lotto di acquisto")
        TrattaCampi(TIPO, ListFields,
                     "MA_DATA_SCADENZA",
                     DataScadenza, Now.Date.AddDays(GetGBL_MAXGG_DATASCAD),
                     10,
                     "Data Scadenza" +
                vbCrLf + "Data di scadenza dell'articolo" +
                vbCrLf + "Oltre questa data non è possibile utilizzarlo per la produzione")
        TrattaCampi(TIPO, ListFields,
                     "MA_NOTE",
                     Note, "",
                     32000,
                     "Note" +
                vbCrLf + "Note relative al lotto di acquisto")
        TrattaCampi(TIPO, ListFields,
                     "MA_RIFDOC",
                     RifDoc, "",
                         20,
                     "Rif.Documento" +
                vbCrLf + "Numero documento di consegna del lotto")
        TrattaCampi(TIPO, ListFields,
                     "MA_DATADOC",
                     DataDoc, Now.Date,
                     10,
                     "Data Doc." +
                vbCrLf + "Data documento di consegna del lotto")
        ' DataUltMod is refreshed to Now in Salva_SettaProprietaClasse on every save, so this
        ' default matters only for rows read without it.
        TrattaCampi(TIPO, ListFields,
                     "DATAULTMOD",
                     DataUltMod, Now,
                     10,
                     "Data Ult.Mod.")
    End Sub

    ''' <summary>
    ''' Builds the FROM clause used for reads: the lot table joined to the supplier and article
    ''' master tables, which supply the two description columns declared among the keys.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim StrTmp As String

        StrTmp = Table
        ' The supplier join runs on MA_CODFORN = AN_COD, the article join on MA_CODART = MA_COD;
        ' each one wraps the string built so far.
        StrTmp = ComponiFromJoin_TestLinkTable_Master(StrTmp, "AN_ANAG", Table & ".MA_CODFORN = AN_ANAG.AN_COD")
        StrTmp = ComponiFromJoin_TestLinkTable_Master(StrTmp, "MA_ANAG", Table & ".MA_CODART = MA_ANAG.MA_COD")
        ' "FROM " is added only after both joins, so the helper calls work on the bare table
        ' expression.
        StrTmp = "FROM " & StrTmp

        Return StrTmp

    End Function

    ''' <summary>
    ''' Deletes the current record through the base-class start/stop pair; no extra rows are removed
    ''' between the two calls.
    ''' </summary>
    Public Overloads Function Elimina(Optional LabelValidate As Object = Nothing) As Integer
        Call Elimina_Start(LabelValidate)
        '--------------------------------------

        '----- Definizione query e lancio ---
        Return (Elimina_Stop(DBCLASS_ULTERR))
        '-------------------------------------
    End Function


#End Region

#Region "Save e Verifiche"

    ''' <summary>
    ''' Runs before saving: it strips the time from the three period dates and stamps the
    ''' modification time.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        Try
            ' Keeping only .Date stores these dates at midnight, which GetCurrentLottoAcquisto
            ' relies on when it compares them with a working date plus 23 hours.
            DataInizio = Conv(DataInizio, VariantType.Date, "").Date
            DataFine = Conv(DataFine, VariantType.Date, "").Date
            DataScadenza = Conv(DataScadenza, VariantType.Date, "").Date
        Catch ex As Exception
            'errore nel settaggio delle proprietà
        End Try

        ' Set outside the Try, so the modification stamp is updated even when a date conversion
        ' throws.
        DataUltMod = Now
    End Function

    ''' <summary>
    ''' Validates the key before saving; each missing part is reported through ErroreValidazione,
    ''' and all three checks run, so several errors can pile up in one pass.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        '------------------------------------------------------------------------------
        ValidateOnError = False
        ' Validation state is reset first so errors from an earlier save attempt do not carry
        ' over.
        ValidateError = ""

        'Utilizzare la funzione ErroreValidazione(ErrDesc, Campo) che attiva automaticamente la validazione.

        'Controlli di valorizzazione di Chiave Primaria (questi non dovrebbero capitare mai
        'se la Frontend è fatta bene)
        If _Chiave.CodArt = "" Then Call ErroreValidazione("Codice Articolo mancante", "")

        ' Variant is not checked, since an empty variant is valid (finished product).
        If _Chiave.CliFor = "" Then Call ErroreValidazione("Fornitore mancante", "")

        If _Chiave.Lotto = "" Then Call ErroreValidazione("Lotto mancante", "")

        '------------------------------------------------------------------------------

        If ValidateOnError = True Then Return (ErrInt.NoValidate)


    End Function
#End Region

#Region "Function e Property"

    ''' <summary>
    ''' Finds the lot in use for an article and variant in a warehouse on a working date; empty
    ''' arguments fall back to this object's key, the global warehouse and today. It returns a new
    ''' loaded instance, or Nothing when no lot matches or the query fails.
    ''' </summary>
    Public Function GetCurrentLottoAcquisto(Optional CodArt As String = "",
                                                    Optional Var As String = "",
                                                    Optional DataLav As Date = #1/1/1900#,
                                                    Optional MagazLav As String = "") As LottiAcquisto
        'verifico se magazzino valorizzato    
        If CodArt = "" Then CodArt = Conv(_Chiave.CodArt, VariantType.String, "")
        ' Empty strings and the 1/1/1900 date serve as "not given", so an empty variant cannot be
        ' asked for explicitly when this instance has a non-empty one.
        If Var = "" Then Var = Conv(_Chiave.Var, VariantType.String, "")
        If MagazLav = "" Then MagazLav = GetGBL_MAGAZ()
        If DataLav = #1/1/1900# Then DataLav = Now.Date
        ' Stays Nothing unless a row is found, which is how callers tell "no current lot" apart.
        Dim Disp As LottiAcquisto = Nothing
        Dim rs As ClsB_Base.DBReader
        Dim cmdSQL As String

        Try
            cmdSQL = ""
            ' The supplier is not part of the filter, so lots from any supplier compete and the
            ' winner's supplier goes into the returned key.
            cmdSQL += "Select * FROM " + Me.Table + " WHERE "
            cmdSQL += " MA_CODART = " + DBFunct.CSQL(CodArt, ConvSQL.IsString, False)
            cmdSQL += " And MA_VAR = " + DBFunct.CSQL(Var, ConvSQL.IsString, False)
            cmdSQL += " And MA_MAGAZ = " + DBFunct.CSQL(MagazLav, ConvSQL.IsString, False)
            ' Comparing with DataLav at 23:00 counts both ends in whole days: for 10 March, a lot
            ' starting 10 March 00:00 matches (00:00 < 23:00), one ending 10 March does not (00:00
            ' > 23:00 fails), one ending 11 March does.
            cmdSQL += " And (MA_DATA_INIZIO < " + DBFunct.CSQL(Conv(DataLav.AddHours(23), VariantType.Date, ""), ConvSQL.IsDate, False)
            cmdSQL += " And MA_DATA_FINE > " + DBFunct.CSQL(Conv(DataLav.AddHours(23), VariantType.Date, ""), ConvSQL.IsDate, False) + ") "
            ' Rows come in ascending start date and only the first is read, so when periods
            ' overlap the lot that started earliest wins.
            cmdSQL += " ORDER BY MA_DATA_INIZIO"

            rs = New ClsB_Base.DBReader(Nothing, Nothing, cmdSQL, False, Nothing, True)

            If rs.Read = True Then
                Dim ChiaveTmp As LottiAcquisto_Chiave
                ChiaveTmp.CodArt = CodArt
                ChiaveTmp.Var = Var
                ChiaveTmp.CliFor = Conv(rs.FieldValue("MA_CODFORN"), VariantType.String, "")
                ChiaveTmp.Lotto = Conv(rs.FieldValue("MA_LOTTO"), VariantType.String, "")
                ' A fresh instance is built from the found row's supplier and lot; its constructor
                ' reads the full record, outside any transaction.
                Disp = New LottiAcquisto(ChiaveTmp, Nothing)
            End If

            ' Close runs only on the success path; an exception jumps past it to the empty Catch.
            rs.Close()

        Catch ex As Exception
        End Try

        Return (Disp)

    End Function

    ''' <summary>
    ''' Totals the quantity of this lot received through supplier invoices, counting only rows whose
    ''' header warehouse equals Magaz and whose invoice type moves stock. Returns zero when nothing
    ''' matches or the query fails.
    ''' </summary>
    Public Function GetQta_FromFattForn() As GEA_Quantita
        Dim rs As ClsB_Base.DBReader
        Dim cmdSQL As String

        ' The function name doubles as the accumulator: it is cleared, then set to zero through
        ' GEAQTA_SetQta, so both parts start from a known value.
        GetQta_FromFattForn = Nothing
        GetQta_FromFattForn = GEAQTA_SetQta(GetQta_FromFattForn, 0, "")

        Try
            cmdSQL = ""
            ' Detail rows are joined to their invoice header to reach the warehouse and invoice
            ' type, which decide whether a row counts.
            cmdSQL += "Select DF_NUMERO, DF_QTA, DF_QTA_TC, TF_MAGAZ, TF_TIPO FROM FF_DFAT "
            cmdSQL += " INNER JOIN FF_TFAT On FF_DFAT.DF_NUMERO = FF_TFAT.TF_NUMERO "
            cmdSQL += " WHERE DF_ART = " + DBFunct.CSQL(_Chiave.CodArt, ConvSQL.IsString, False)
            cmdSQL += " And DF_FORN = " + DBFunct.CSQL(_Chiave.CliFor, ConvSQL.IsString, False)
            ' Filters on article, supplier and lot but not on variant, so invoice rows for every
            ' variant of the article are summed.
            cmdSQL += " And DF_LOTTO1 = " + DBFunct.CSQL(_Chiave.Lotto, ConvSQL.IsString, False)

            rs = New ClsB_Base.DBReader(Nothing, Nothing, "", False, Nothing, True)

            With rs
                ' The reader is created empty and then opened with the query; the other methods
                ' pass the query straight to the constructor.
                .Open("", Nothing, cmdSQL, False, Nothing)
                While .Read = True
                    Dim CodMag As String = Conv(.FieldValue("TF_MAGAZ"), VariantType.String, "")
                    ' Magaz must already hold the lot's warehouse, normally loaded by the
                    ' constructor; rows for other warehouses are skipped.
                    If CodMag = Magaz Then
                        Dim TipoFAttCod As String = Conv(.FieldValue("TF_TIPO"), VariantType.String, "")
                        Dim TipoFatt As TipoFatture = GetTipoFat(TipoFAttCod)
                        ' Only invoice types flagged MOVMAG count. For example, rows of 40 and 60
                        ' in this warehouse, one of a stock-moving type and one not, give a total
                        ' of 40.
                        If Conv(TipoFatt.MOVMAG, VariantType.Boolean, "") = True Then
                            GetQta_FromFattForn.Qta += Conv(.FieldValue("DF_QTA"), VariantType.Single, "")
                            ' The text part is combined through GEAQTA_Somma, not +, since it is
                            ' kept as a string.
                            GetQta_FromFattForn.Qta_TC = GEAQTA_Somma(GetQta_FromFattForn.Qta_TC, Conv(.FieldValue("DF_QTA_TC"), VariantType.String, ""))
                        End If
                    End If
                End While
                .Close()
            End With
            rs = Nothing
        Catch ex As Exception
        End Try

        Return GetQta_FromFattForn

    End Function


    ''' <summary>
    ''' Computes the quantity of this lot already used, adding three sources: production lots that
    ''' consumed it as a component, outgoing delivery notes that discharge it, and direct sales
    ''' invoices that move stock. Stores the total in QtaUsata and returns it. When ListView1 is
    ''' given it also lists each contributing document. At the end it may reassign Magaz from
    ''' transfer-type delivery notes.
    ''' </summary>
    <CLSCompliant(False)>
    Public Function CalcolaQtaUsata(Optional ListView1 As ClsB_BaseUC.UCWPF_SuperListView = Nothing) As GEA_Quantita
        ' Remaining quantity, Qta minus the used total, compared at the end with the pending
        ' transfer quantity.
        Dim DiffQta As Single
        ' Running quantity of the latest consecutive delivery notes to one recipient whose causale
        ' both loads and discharges; it restarts whenever the recipient changes.
        Dim QtaNonAssociata As Single
        Dim CliForLast As String = ""
        Dim QtaTmp As Single = 0
        Dim rs As ClsB_Base.DBReader
        Dim cmdSQL As String

        ' Columns are set up before any query, so the list has its layout even when every query
        ' fails.
        If ListView1 IsNot Nothing Then
            ListView1.SetControl(Nothing, False, False, "", "", Nothing, 24)
            ListView1.AddColumn("Tipo", 100, "Tipo Scarico", GetType(String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("CodCli", 100, "Cod.Dest.", GetType(String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("DescCli", 220, "Destinazione", GetType(String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("RifDoc", 150, "Rif. Lotto Prod./Doc.", GetType(String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("DataDoc", 90, "Data", GetType(Date), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("QTA", 80, "QTA Usata", GetType(Single), True, "", Nothing, Nothing, "", True)
        End If

        ' Accumulator reset through GEAQTA_SetQta so both parts start at zero before the three
        ' loops add to them.
        CalcolaQtaUsata = Nothing
        CalcolaQtaUsata = GEAQTA_SetQta(CalcolaQtaUsata, 0, "")

        Try
            cmdSQL = ""
            ' Production source: every component row that used this article and lot; variant is
            ' not filtered here.
            cmdSQL += "Select * FROM MA_LOTTI_VENDITA_D "
            cmdSQL += " INNER JOIN MA_LOTTI_VENDITA_T On MA_LOTTI_VENDITA_D.MA_IDLOTTO = MA_LOTTI_VENDITA_T.MA_IDLOTTO "
            cmdSQL += " WHERE MA_CODCOMPONENTE = " + DBFunct.CSQL(_Chiave.CodArt, ConvSQL.IsString, False)
            cmdSQL += " And MA_LOTTO_FORN = " + DBFunct.CSQL(_Chiave.Lotto, ConvSQL.IsString, False)

            ' Each of the three sources sits in its own Try, so a failing query skips only that
            ' source and the totals from the others remain.
            rs = New ClsB_Base.DBReader(Nothing, Nothing, "", False, Nothing, True)

            With rs
                .Open("", Nothing, cmdSQL, False, Nothing)
                While .Read = True
                    ' The field name carries its table prefix because both joined tables have a
                    ' MA_QTA column.
                    CalcolaQtaUsata.Qta += Conv(.FieldValue("MA_LOTTI_VENDITA_D.MA_QTA"), VariantType.Single, "")
                    CalcolaQtaUsata.Qta_TC = GEAQTA_Somma(CalcolaQtaUsata.Qta_TC, Conv(.FieldValue("MA_LOTTI_VENDITA_D.MA_QTA_TC"), VariantType.String, ""))

                    ' The list row uses the production item (MA_COD) as destination and its
                    ' production lot as reference, so the grid reads as "went into product X, lot
                    ' Y".
                    If ListView1 IsNot Nothing Then
                        Dim QtaTmp2 As Single
                        Dim CodProd As String
                        Dim DescrProd As String
                        Dim LottoProd As String
                        Dim DataProd As Date

                        QtaTmp2 = Conv(.FieldValue("MA_LOTTI_VENDITA_D.MA_QTA"), VariantType.Single, "")
                        CodProd = Conv(.FieldValue("MA_COD"), VariantType.String, "")
                        ' MagaRead is looked up once per row just to get the product description.
                        Dim maga As New MagaRead(CodProd, "*")
                        DescrProd = maga.Descri
                        LottoProd = Conv(.FieldValue("MA_LOTTO"), VariantType.String, "")
                        DataProd = Conv(.FieldValue("MA_DATAPROD"), VariantType.Date, "")
                        ' The row sets "Qta" while the column was added as "QTA"; DataRow name
                        ' lookup ignores case when only one column matches.
                        Dim r As System.Data.DataRow = ListView1.table.NewRow

                        r("Tipo") = "Produzione"
                        r("CodCli") = Conv(CodProd, VariantType.String, "")
                        r("DescCli") = Conv(DescrProd, VariantType.String, "")
                        r("RifDoc") = Conv(LottoProd, VariantType.String, "")
                        r("DataDoc") = Conv(DataProd, VariantType.Date, "")
                        r("Qta") = Conv(QtaTmp2, VariantType.Single, "")
                        ListView1.table.Rows.Add(r)
                    End If

                End While
                .Close()
            End With
            rs = Nothing
        Catch ex As Exception
        End Try

        '--- DDT IN USCITA -----------------------------
        Try
            ' Delivery note source, filtered by article, variant and lot and ordered by date; the
            ' order matters for the run of transfer rows kept below.
            cmdSQL = ""
            cmdSQL += "Select TB_CAUSALE, TB_RAGSOC, TB_TIPO_ES, TB_NUMERO_ES, TB_DATABOL_ES, BO_DETTAGLIO.* FROM BO_DETTAGLIO "
            cmdSQL += "INNER JOIN BO_TESTATA ON BO_DETTAGLIO.DB_NUMERO = BO_TESTATA.TB_NUMERO "
            cmdSQL += " WHERE DB_ART = " + DBFunct.CSQL(_Chiave.CodArt, ConvSQL.IsString, False)
            cmdSQL += " AND DB_VAR = " + DBFunct.CSQL(_Chiave.Var, ConvSQL.IsString, False)
            cmdSQL += " AND DB_LOTTO1 = " + DBFunct.CSQL(_Chiave.Lotto, ConvSQL.IsString, False)
            cmdSQL += " ORDER BY TB_DATABOL_ES"

            rs = New ClsB_Base.DBReader(Nothing, Nothing, "", False, Nothing, True)

            With rs
                .Open("", Nothing, cmdSQL, False, Nothing)
                While .Read = True
                    'verifico se il movimento incide sul magazzino con il totale carico e scarico o solo scarico
                    'se è effettivamente il magazzino della vendita
                    Dim Scarico As Boolean
                    ' The causale of the note header decides whether the row counts as a
                    ' discharge.
                    Dim Causale As String = Conv(.FieldValue("TB_CAUSALE"), VariantType.String, "")

                    Dim causMagaz As CausaleMagazzino = GetCausaleMagazzino(Causale)

                    ' A causale that both loads and discharges is treated as a transfer, not a
                    ' use: it adds nothing to the total.
                    If causMagaz.Carico = True And causMagaz.Scarico = True Then
                        Scarico = False
                    Else
                        Scarico = True
                    End If

                    ' QtaTmp holds the row quantity for both branches; only the discharge branch
                    ' adds it to the total.
                    QtaTmp = Conv(.FieldValue("DB_QTA"), VariantType.Single, "")
                    Dim CodCli, RagSoc, RifDoc As String
                    Dim DataDoc As Date
                    CodCli = Conv(.FieldValue("DB_CLI"), VariantType.String, "")
                    RagSoc = Conv(.FieldValue("TB_RAGSOC"), VariantType.String, "")
                    ' The document reference is the external type code followed directly by the
                    ' external number, with no separator.
                    RifDoc = Conv(.FieldValue("TB_TIPO_ES"), VariantType.String, "") + Conv(.FieldValue("TB_NUMERO_ES"), VariantType.String, "")
                    DataDoc = Conv(.FieldValue("TB_DATABOL_ES"), VariantType.String, "")

                    ' Discharge rows add both quantity parts to the total and appear in the list
                    ' as "DdT" with their quantity.
                    If Scarico = True Then
                        'aggiorno qta
                        CalcolaQtaUsata.Qta += Conv(.FieldValue("DB_QTA"), VariantType.Single, "")
                        CalcolaQtaUsata.Qta_TC = GEAQTA_Somma(CalcolaQtaUsata.Qta_TC, Conv(.FieldValue("DB_QTA_TC"), VariantType.String, ""))

                        If ListView1 IsNot Nothing Then
                            Dim r As System.Data.DataRow = ListView1.table.NewRow
                            r("Tipo") = "DdT"
                            r("CodCli") = Conv(CodCli, VariantType.String, "")
                            r("DescCli") = Conv(RagSoc, VariantType.String, "")
                            r("RifDoc") = Conv(RifDoc, VariantType.String, "")
                            r("DataDoc") = Conv(DataDoc, VariantType.Date, "")

                            r("Qta") = Conv(QtaTmp, VariantType.Single, "")
                            ListView1.table.Rows.Add(r)
                        End If
                    Else
                        ' Transfer rows are listed with the quantity embedded in the type text and
                        ' the Qta cell left empty, so they stand out and are not read as usage.
                        If ListView1 IsNot Nothing Then
                            Dim r As System.Data.DataRow = ListView1.table.NewRow
                            r("Tipo") = "C/L : Qta=" + Conv(QtaTmp, VariantType.String, "")
                            r("CodCli") = Conv(CodCli, VariantType.String, "")
                            r("DescCli") = Conv(RagSoc, VariantType.String, "")
                            r("RifDoc") = Conv(RifDoc, VariantType.String, "")
                            r("DataDoc") = Conv(DataDoc, VariantType.Date, "")
                            ListView1.table.Rows.Add(r)
                        End If
                        ' Quantities add up only while consecutive notes, in date order, go to the
                        ' same recipient. For recipients A, A, B with 10, 5, 7, the value ends at
                        ' 7 with CliForLast = B.
                        If CliForLast = CodCli Then
                            QtaNonAssociata += QtaTmp
                        Else
                            QtaNonAssociata = QtaTmp
                        End If
                        CliForLast = CodCli
                    End If


                End While
                .Close()

            End With
            rs = Nothing
        Catch ex As Exception
        End Try
        '------------------------------------------------------------

        '--- FATTURE DI VENDITA DIRETTA -----------------------------------
        Try
            ' Direct sales invoice source, filtered by article, variant and lot like the delivery
            ' notes.
            cmdSQL = ""
            cmdSQL += "Select TF_TIPO, TF_RAGSOC, TF_TIPO_ES, TF_NUMERO_ES, TF_DATAFAT_ES, FA_DFAT.* FROM FA_DFAT "
            cmdSQL += "INNER JOIN FA_TFAT ON FA_DFAT.DF_NUMERO = FA_TFAT.TF_NUMERO "
            cmdSQL += " WHERE DF_ART = " + DBFunct.CSQL(_Chiave.CodArt, ConvSQL.IsString, False)
            cmdSQL += " AND DF_VAR = " + DBFunct.CSQL(_Chiave.Var, ConvSQL.IsString, False)
            cmdSQL += " AND DF_LOTTO1 = " + DBFunct.CSQL(_Chiave.Lotto, ConvSQL.IsString, False)

            rs = New ClsB_Base.DBReader(Nothing, Nothing, "", False, Nothing, True)

            With rs
                .Open("", Nothing, cmdSQL, False, Nothing)
                While .Read = True
                    'verifico se il movimento incide sul magazzino con il totale carico e scarico o solo scarico
                    'se è effettivamente il magazzino della vendita
                    Dim Scarico As Boolean = True
                    Dim CodTipoFattura As String = Conv(.FieldValue("TF_TIPO"), VariantType.String, "")

                    'verifico se la fattura incide sul magazzino
                    Dim TipoFatt As TipoFatture = GetTipoFat(CodTipoFattura)
                    ' Invoice types without MOVMAG are skipped: they add nothing and get no list
                    ' row.
                    If TipoFatt.MOVMAG = False Then
                        Scarico = False
                    End If

                    If Scarico = True Then
                        'aggiorno qta
                        CalcolaQtaUsata.Qta += Conv(.FieldValue("DF_QTA"), VariantType.Single, "")
                        CalcolaQtaUsata.Qta_TC = GEAQTA_Somma(CalcolaQtaUsata.Qta_TC, Conv(.FieldValue("DF_QTA_TC"), VariantType.String, ""))

                        If ListView1 IsNot Nothing Then
                            Dim QtaRiga As Single
                            Dim CodCli, RagSoc, RifDoc As String
                            Dim DataDoc As Date
                            QtaRiga = Conv(.FieldValue("DF_QTA"), VariantType.Single, "")
                            CodCli = Conv(.FieldValue("DF_CLI"), VariantType.String, "")
                            RagSoc = Conv(.FieldValue("TF_RAGSOC"), VariantType.String, "")
                            RifDoc = Conv(.FieldValue("TF_TIPO_ES"), VariantType.String, "") + Conv(.FieldValue("TF_NUMERO_ES"), VariantType.String, "")
                            DataDoc = Conv(.FieldValue("TF_DATAFAT_ES"), VariantType.String, "")

                            Dim r As System.Data.DataRow = ListView1.table.NewRow
                            r("Tipo") = "Fattura"
                            r("CodCli") = Conv(CodCli, VariantType.String, "")
                            r("DescCli") = Conv(RagSoc, VariantType.String, "")
                            r("RifDoc") = Conv(RifDoc, VariantType.String, "")
                            r("DataDoc") = Conv(DataDoc, VariantType.Date, "")
                            r("Qta") = Conv(QtaRiga, VariantType.Single, "")
                            ListView1.table.Rows.Add(r)
                        End If
                    End If

                End While
                .Close()

            End With
            rs = Nothing
        Catch ex As Exception
        End Try
        '----------------------------------------------------------------------

        QtaUsata = CalcolaQtaUsata
        ' QtaUsata already holds the total at this point, so DiffQta is what remains of the loaded
        ' quantity.
        DiffQta = Qta.Qta - QtaUsata.Qta

        ' If the last run of transfer notes is positive and covers the remainder, Magaz takes that
        ' recipient's code. Example: Qta 100, used 70, DiffQta 30; a final run of 20 + 15 = 35 to
        ' one recipient meets the condition, a run of 25 does not.
        If QtaNonAssociata > 0 AndAlso QtaNonAssociata >= DiffQta Then Magaz = CliForLast

        Return CalcolaQtaUsata
    End Function


    ''' <summary>
    ''' Fills the list with where this lot went. First it follows the production lots that used it
    ''' as a component, listing the delivery notes and invoices of each product lot. Then it lists
    ''' the notes and invoices that carry the purchased article and lot themselves. IncludiDDT and
    ''' IncludiFatture switch each document kind off in both phases.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub Tracciabilita_Vendita_WPF(ByVal ListView1 As ClsB_BaseUC.UCWPF_SuperListView, Optional ByVal IncludiDDT As Boolean = True, Optional ByVal IncludiFatture As Boolean = True)
        Dim rs As ClsB_Base.DBReader
        Dim cmdSQL As String

        cmdSQL = ""
        ' Grouping on production date, warehouse, product, variant and lot yields one row per
        ' distinct production lot, however many component rows it has, so each lot's documents are
        ' listed once.
        cmdSQL += "SELECT MA_DATAPROD, MA_MAGAZ, MA_COD, MA_VAR, MA_LOTTO FROM MA_LOTTI_VENDITA_D "
        cmdSQL += "INNER JOIN MA_LOTTI_VENDITA_T ON MA_LOTTI_VENDITA_D.MA_IDLOTTO = MA_LOTTI_VENDITA_T.MA_IDLOTTO "
        cmdSQL += " WHERE MA_CODCOMPONENTE = " + DBFunct.CSQL(_Chiave.CodArt, ConvSQL.IsString, False)
        cmdSQL += " AND MA_LOTTO_FORN = " + DBFunct.CSQL(_Chiave.Lotto, ConvSQL.IsString, False)
        cmdSQL += " GROUP BY MA_DATAPROD, MA_MAGAZ, MA_COD, MA_VAR, MA_LOTTO "
        cmdSQL += " ORDER BY MA_DATAPROD "

        ' Columns are created before the queries run; DescCli, the destination column, has a width
        ' that depends on the variants setting.
        ListView1.SetControl(Nothing, False, False, "", "", Nothing, 24)

        ListView1.AddColumn("CodMag", 60, "Cod.Magazzino", GetType(String), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("CodProd", 90, "Cod.Prodotto", GetType(String), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("DescProd", 90, "Prodotto", GetType(String), True, "", Nothing, Nothing, "", True)
        Dim val As Integer = 0
        Dim val2 As Integer = 170
        ' With variants enabled the destination column shrinks from 170 to 130.
        If (GetGBL_VARIANTI()) Then
            val = 40 : val2 = 130
        End If

        ListView1.AddColumn("Lotto", 100, "Lotto Produzione", GetType(String), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("CodCli", 60, "Cod.Cliente", GetType(String), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("DescCli", val2, "Destinazione Merce", GetType(String), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("RifDoc", 90, "Rif.Doc.", GetType(String), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("DataDoc", 90, "Data Doc.", GetType(Date), True, "", Nothing, Nothing, "", True)
        ListView1.AddColumn("QTA", 80, "Quantità", GetType(Single), True, "", Nothing, Nothing, "", True)

        Try

            ' The outer reader stays open while the inner readers for each production lot are
            ' opened and read.
            rs = New ClsB_Base.DBReader(Nothing, Nothing, cmdSQL, False, Nothing, True)

            While rs.Read = True
                Dim CodMag As String = Conv(rs.FieldValue("MA_MAGAZ"), VariantType.String, "")
                Dim CodProd, DescProd, LottoProd As String
                CodProd = Conv(rs.FieldValue("MA_COD"), VariantType.String, "")
                ' Product description is fetched once per production lot and reused for every
                ' document row below it.
                Dim maga As New MagaRead(CodProd, "*")
                DescProd = maga.Descri
                LottoProd = Conv(rs.FieldValue("MA_LOTTO"), VariantType.String, "")
                Dim CodCli, DescCli, RifDoc As String
                Dim DataDoc As Date
                Dim QtaTmp As Double
                ' Reset for each production lot; each document row overwrites them before use.
                CodCli = ""
                DescCli = ""
                RifDoc = ""
                DataDoc = #1/1/1900#
                QtaTmp = 0

                '----------------------------------------------------
                '--- DDT IN USCITA -----------------------------
                cmdSQL = ""
                ' Documents for a production lot match on product code and lot only, not on
                ' variant.
                cmdSQL += "SELECT TB_CLISPED, TB_RAGSOC, TB_TIPO_ES, TB_NUMERO_ES, TB_TIPOEXT_ES, TB_DATABOL_ES, DB_QTA FROM BO_DETTAGLIO "
                cmdSQL += "INNER JOIN BO_TESTATA ON BO_DETTAGLIO.DB_NUMERO = BO_TESTATA.TB_NUMERO "
                cmdSQL += " WHERE DB_ART = " + DBFunct.CSQL(CodProd, ConvSQL.IsString, False)
                cmdSQL += " AND DB_LOTTO1 = " + DBFunct.CSQL(LottoProd, ConvSQL.IsString, False)
                cmdSQL += " ORDER BY TB_DATABOL_ES "
                ' The DDT query string is built even when IncludiDDT is false; only its execution
                ' depends on the flag.
                If IncludiDDT Then
                    Dim rsIn As ClsB_Base.DBReader

                    rsIn = New ClsB_Base.DBReader(Nothing, Nothing, cmdSQL, False, Nothing, True)

                    While rsIn.Read = True
                        ' The per-row Try drops only a row that fails to convert and keeps reading
                        ' the rest.
                        Try
                            CodCli = Conv(rsIn.FieldValue("TB_CLISPED"), VariantType.String, "")
                            DescCli = Conv(rsIn.FieldValue("TB_RAGSOC"), VariantType.String, "")

                            ' References are prefixed "DDT " or "Fatt. " and get "/extension" only
                            ' when the extension is non-empty, e.g. type "A", number "12",
                            ' extension "B" gives "DDT A12/B".
                            RifDoc = "DDT "
                            RifDoc += Conv(rsIn.FieldValue("TB_TIPO_ES"), VariantType.String, "")
                            RifDoc += Conv(rsIn.FieldValue("TB_NUMERO_ES"), VariantType.String, "")
                            If Conv(rsIn.FieldValue("TB_TIPOEXT_ES"), VariantType.String, "") <> "" Then RifDoc += "/" + Conv(rsIn.FieldValue("TB_TIPOEXT_ES"), VariantType.String, "")

                            ' The date comes from the delivery note date column, and Qta is read
                            ' as Double and then stored as Single in the row.
                            DataDoc = Conv(rsIn.FieldValue("TB_DATABOL_ES"), VariantType.Date, "")
                            QtaTmp = Conv(rsIn.FieldValue("DB_QTA"), VariantType.Double, "")

                            Dim r As System.Data.DataRow = ListView1.table.NewRow
                            r("CodMag") = Conv(CodMag, VariantType.String, "")
                            r("CodProd") = Conv(CodProd, VariantType.String, "")
                            r("DescProd") = Conv(DescProd, VariantType.String, "")
                            r("Lotto") = Conv(LottoProd, VariantType.String, "")
                            r("CodCli") = Conv(CodCli, VariantType.String, "")
                            r("DescCli") = Conv(DescCli, VariantType.String, "")
                            r("RifDoc") = Conv(RifDoc, VariantType.String, "")
                            r("DataDoc") = Conv(DataDoc, VariantType.Date, "")
                            r("Qta") = Conv(QtaTmp, VariantType.Single, "")
                            ListView1.table.Rows.Add(r)

                        Catch ex As Exception
                        End Try
                    End While

                    rsIn.Close()

                    rsIn = Nothing
                End If
                '------------------------------------------------------------

                '--- FATTURE DI VENDITA DIRETTA -----------------------------------
                If IncludiFatture Then
                    Dim rsFat As ClsB_Base.DBReader

                    ' Same structure as the DDT loop, read from the sales invoice tables with the
                    ' "Fatt. " prefix.
                    cmdSQL = ""
                    cmdSQL += "SELECT TF_CLISPED, TF_RAGSOC, TF_TIPO_ES, TF_NUMERO_ES, TF_TIPOEXT_ES, TF_DATAFAT_ES, DF_QTA FROM FA_DFAT "
                    cmdSQL += "INNER JOIN FA_TFAT ON FA_DFAT.DF_NUMERO = FA_TFAT.TF_NUMERO "
                    cmdSQL += " WHERE DF_ART = " + DBFunct.CSQL(CodProd, ConvSQL.IsString, False)
                    cmdSQL += " AND DF_LOTTO1 = " + DBFunct.CSQL(LottoProd, ConvSQL.IsString, False)
                    cmdSQL += " ORDER BY TF_DATAFAT_ES "

                    ' The invoice rows of a production lot are listed whatever their invoice type;
                    ' unlike CalcolaQtaUsata, MOVMAG is not checked here.
                    rsFat = New ClsB_Base.DBReader(Nothing, Nothing, cmdSQL, False, Nothing, True)

                    While rsFat.Read = True
                        Try
                            CodCli = Conv(rsFat.FieldValue("TF_CLISPED"), VariantType.String, "")
                            DescCli = Conv(rsFat.FieldValue("TF_RAGSOC"), VariantType.String, "")

                            RifDoc = "Fatt. "
                            RifDoc += Conv(rsFat.FieldValue("TF_TIPO_ES"), VariantType.String, "")
                            RifDoc += Conv(rsFat.FieldValue("TF_NUMERO_ES"), VariantType.String, "")
                            If Conv(rsFat.FieldValue("TF_TIPOEXT_ES"), VariantType.String, "") <> "" Then RifDoc += "/" + Conv(rsFat.FieldValue("TF_TIPOEXT_ES"), VariantType.String, "")

                            DataDoc = Conv(rsFat.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                            QtaTmp = Conv(rsFat.FieldValue("DF_QTA"), VariantType.Double, "")

                            Dim r As System.Data.DataRow = ListView1.table.NewRow
                            r("CodMag") = Conv(CodMag, VariantType.String, "")
                            r("CodProd") = Conv(CodProd, VariantType.String, "")
                            r("DescProd") = Conv(DescProd, VariantType.String, "")
                            r("Lotto") = Conv(LottoProd, VariantType.String, "")
                            r("CodCli") = Conv(CodCli, VariantType.String, "")
                            r("DescCli") = Conv(DescCli, VariantType.String, "")
                            r("RifDoc") = Conv(RifDoc, VariantType.String, "")
                            r("DataDoc") = Conv(DataDoc, VariantType.Date, "")
                            r("Qta") = Conv(QtaTmp, VariantType.Single, "")

                            ListView1.table.Rows.Add(r)
                        Catch ex As Exception

                        End Try
                    End While

                    rsFat.Close()

                    rsFat = Nothing
                End If
                '----------------------------------------------------------------------

            End While

            ' A failure anywhere in the first phase ends it early, but the second phase below runs
            ' in its own Try.
            rs.Close()

            rs = Nothing

        Catch ex As Exception
        End Try

        '--- DDT IN USCITA -----------------------------
        Try
            ' Second phase: documents for the purchased article itself; its description is read
            ' once and repeated on every row.
            Dim MagaLav As New MagaRead(_Chiave.CodArt, "*")
            Dim DescProd As String = MagaLav.Descri
            ' This local Magaz hides the Magaz field, so the warehouse read from each document
            ' goes into the row and never into the object.
            Dim Magaz As String = GetGBL_MAGAZ()
            Dim CodCli, DescCli, RifDoc As String
            Dim DataDoc As Date
            Dim QtaTmp As Double
            CodCli = ""
            DescCli = ""
            RifDoc = ""
            DataDoc = #1/1/1900#
            QtaTmp = 0
            '----------------------------------------------------

            '--- DDT IN USCITA -----------------------------
            If IncludiDDT Then
                ' Filters by article, variant and lot, as in CalcolaQtaUsata, and selects the
                ' header warehouse so each row shows where the goods left from.
                cmdSQL = ""
                cmdSQL += "SELECT TB_CAUSALE, TB_CLISPED, TB_RAGSOC, TB_MAGAZ, TB_TIPO_ES, TB_NUMERO_ES, TB_TIPOEXT_ES, TB_DATABOL_ES, DB_QTA FROM BO_DETTAGLIO "
                cmdSQL += "INNER JOIN BO_TESTATA ON BO_DETTAGLIO.DB_NUMERO = BO_TESTATA.TB_NUMERO "
                cmdSQL += " WHERE DB_ART = " + DBFunct.CSQL(_Chiave.CodArt, ConvSQL.IsString, False)
                cmdSQL += " AND DB_VAR = " + DBFunct.CSQL(_Chiave.Var, ConvSQL.IsString, False)
                cmdSQL += " AND DB_LOTTO1 = " + DBFunct.CSQL(_Chiave.Lotto, ConvSQL.IsString, False)
                cmdSQL += " ORDER BY TB_DATABOL_ES "
                Dim rsIn As ClsB_Base.DBReader

                rsIn = New ClsB_Base.DBReader(Nothing, Nothing, cmdSQL, False, Nothing, True)

                ' Each row is wrapped in its own Try, so one bad row does not stop the listing.
                While rsIn.Read = True
                    Try
                        ' Starts as a discharge and is cleared only for a causale that both loads
                        ' and discharges.
                        Dim Scarico As Boolean = True
                        Dim Causale As String = Conv(rsIn.FieldValue("TB_CAUSALE"), VariantType.String, "")

                        Dim causMaga As CausaleMagazzino = GetCausaleMagazzino(Causale)

                        'verifico se il movimento incide sul magazzino con il totale carico e scarico o solo scarico
                        'se è effettivamente il magazzino della vendita
                        If causMaga.Carico = True And causMaga.Scarico = True Then
                            ' Such rows are labelled "Lavorazione" in the Lotto column instead of
                            ' "Vendita Diretta"; both kinds are listed, unlike in CalcolaQtaUsata.
                            Scarico = False
                        End If

                        ' The warehouse shown per row is the one on the note header, not the lot's
                        ' own warehouse.
                        Magaz = Conv(rsIn.FieldValue("TB_MAGAZ"), VariantType.String, "")
                        CodCli = Conv(rsIn.FieldValue("TB_CLISPED"), VariantType.String, "")
                        DescCli = Conv(rsIn.FieldValue("TB_RAGSOC"), VariantType.String, "")

                        RifDoc = "DDT "
                        RifDoc += Conv(rsIn.FieldValue("TB_TIPO_ES"), VariantType.String, "")
                        RifDoc += Conv(rsIn.FieldValue("TB_NUMERO_ES"), VariantType.String, "")
                        If Conv(rsIn.FieldValue("TB_TIPOEXT_ES"), VariantType.String, "") <> "" Then RifDoc += "/" + Conv(rsIn.FieldValue("TB_TIPOEXT_ES"), VariantType.String, "")

                        DataDoc = Conv(rsIn.FieldValue("TB_DATABOL_ES"), VariantType.Date, "")
                        QtaTmp = Conv(rsIn.FieldValue("DB_QTA"), VariantType.Double, "")

                        Dim r As System.Data.DataRow = ListView1.table.NewRow
                        r("CodMag") = Conv(Magaz, VariantType.String, "")
                        r("CodProd") = Conv(_Chiave.CodArt, VariantType.String, "")
                        r("DescProd") = Conv(DescProd, VariantType.String, "")
                        ' In this phase the Lotto column holds a category label rather than a
                        ' production lot number.
                        r("Lotto") = "Vendita Diretta"
                        If Scarico = False Then
                            r("Lotto") = "Lavorazione"
                        End If
                        r("CodCli") = Conv(CodCli, VariantType.String, "")
                        r("DescCli") = Conv(DescCli, VariantType.String, "")
                        r("RifDoc") = Conv(RifDoc, VariantType.String, "")
                        r("DataDoc") = Conv(DataDoc, VariantType.Date, "")
                        r("Qta") = Conv(QtaTmp, VariantType.Single, "")
                        ListView1.table.Rows.Add(r)

                    Catch ex As Exception
                    End Try
                End While

                rsIn.Close()
                rsIn = Nothing
            End If

            '--- FATTURE DI VENDITA DIRETTA -----------------------------------
            If IncludiFatture Then
                ' Invoice side of the direct documents, with the same filters; the invoice type
                ' decides the label.
                cmdSQL = ""
                cmdSQL += "SELECT TF_TIPO, TF_CLISPED, TF_RAGSOC, TF_MAGAZ, TF_TIPO_ES, TF_NUMERO_ES, TF_TIPOEXT_ES, TF_DATAFAT_ES, DF_QTA FROM FA_DFAT "
                cmdSQL += "INNER JOIN FA_TFAT ON FA_DFAT.DF_NUMERO = FA_TFAT.TF_NUMERO "
                cmdSQL += " WHERE DF_ART = " + DBFunct.CSQL(_Chiave.CodArt, ConvSQL.IsString, False)
                cmdSQL += " AND DF_VAR = " + DBFunct.CSQL(_Chiave.Var, ConvSQL.IsString, False)
                cmdSQL += " AND DF_LOTTO1 = " + DBFunct.CSQL(_Chiave.Lotto, ConvSQL.IsString, False)
                cmdSQL += " ORDER BY TF_DATAFAT_ES "
                Dim rsFat As ClsB_Base.DBReader

                rsFat = New ClsB_Base.DBReader(Nothing, Nothing, cmdSQL, False, Nothing, True)

                While rsFat.Read = True
                    Try
                        'verifico se il movimento incide sul magazzino con il totale carico e scarico o solo scarico
                        'se è effettivamente il magazzino della vendita
                        Dim Scarico As Boolean = True
                        ' MOVMAG is read only to pick the label; invoices that do not move stock
                        ' are still listed.
                        Dim CodTipoFattura As String = Conv(rsFat.FieldValue("TF_TIPO"), VariantType.String, "")

                        'verifico se la fattura incide sul magazzino
                        Dim TipoFatt As TipoFatture = GetTipoFat(CodTipoFattura)
                        If TipoFatt.MOVMAG = False Then
                            Scarico = False
                        End If

                        Magaz = Conv(rsFat.FieldValue("TF_MAGAZ"), VariantType.String, "")
                        CodCli = Conv(rsFat.FieldValue("TF_CLISPED"), VariantType.String, "")
                        DescCli = Conv(rsFat.FieldValue("TF_RAGSOC"), VariantType.String, "")

                        RifDoc = "Fatt. "
                        RifDoc += Conv(rsFat.FieldValue("TF_TIPO_ES"), VariantType.String, "")
                        RifDoc += Conv(rsFat.FieldValue("TF_NUMERO_ES"), VariantType.String, "")
                        If Conv(rsFat.FieldValue("TF_TIPOEXT_ES"), VariantType.String, "") <> "" Then RifDoc += "/" + Conv(rsFat.FieldValue("TF_TIPOEXT_ES"), VariantType.String, "")

                        DataDoc = Conv(rsFat.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                        QtaTmp = Conv(rsFat.FieldValue("DF_QTA"), VariantType.Double, "")

                        Dim r As System.Data.DataRow = ListView1.table.NewRow
                        r("CodMag") = Conv(Magaz, VariantType.String, "")
                        r("CodProd") = Conv(_Chiave.CodArt, VariantType.String, "")
                        r("DescProd") = Conv(DescProd, VariantType.String, "")
                        r("Lotto") = "Vendita Diretta"
                        ' Non-stock-moving invoices get the label "Fattura", stock-moving ones
                        ' keep "Vendita Diretta".
                        If Scarico = False Then
                            r("Lotto") = "Fattura"
                        End If
                        r("CodCli") = Conv(CodCli, VariantType.String, "")
                        r("DescCli") = Conv(DescCli, VariantType.String, "")
                        r("RifDoc") = Conv(RifDoc, VariantType.String, "")
                        r("DataDoc") = Conv(DataDoc, VariantType.Date, "")
                        r("Qta") = Conv(QtaTmp, VariantType.Single, "")
                        ListView1.table.Rows.Add(r)

                    Catch ex As Exception
                    End Try
                End While

                ' Close is reached only when the loop ends without an exception escaping the
                ' row-level Try.
                rsFat.Close()
                rsFat = Nothing
            End If
            '----------------------------------------------------------------------

        Catch ex As Exception
        End Try

        ' Creates a ClsB_Base.Log whose message names this object's runtime type; the instance is
        ' not kept after the call.
        Dim log As New ClsB_Base.Log("Rintracciabilità. Oggetto " + Me.GetType.ToString, ClsB_Base.Log.LogType.NonDefinito, "", #1/1/1900#, "")

    End Sub

#End Region

End Class
