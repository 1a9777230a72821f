' Manages a shipping package identified by an SSCC code: a header record in BO_TIMBALLI and its
' content rows in BO_DIMBALLI, both read and written through the DBClass field-mapping overrides
' (TrattaListaChiavi, TrattaListaCampi, TrattaDettagliListaCampi). Rows enter Imballi_Righe in
' several ways: loaded from the database, copied from a parent invoice or DDT, or built from
' customer order rows during ImportaOrdini. Saving assigns a new SSCC from a progressive counter
' when a sales package has none. The same SSCC then keys the header, the detail rows (DI_SSCC) and
' the detail WHERE clause. The package can be shown in a WPF list view, printed, or listed per
' parent document.
Imports ClsB_Base
Imports ClsB_Base.Errore
Imports LormeTo.Gea
Imports ClsB_Base.Global

Public Class ImballoSSCC
    Inherits DBClass
    ''' <summary>
    ''' Detail table name; it is also the value matched against CurrentTableDatails in
    ''' TrattaDettagliListaCampi, so both must stay in step.
    ''' </summary>
    Private Table_Details_Righe As String = "BO_DIMBALLI"
    ''' <summary>
    ''' The SSCC key shared by header and detail rows. Loads, saves and deletes of details all
    ''' filter on it unless WhereClause is set.
    ''' </summary>
    Protected W_SSCC As String
    Public TipoTrasporto As GEA_TipoListino = GEA_TipoListino.Vendite
    Public StatoTrasporto As String = ""
    Public CliForFat As String = ""
    Public CliForFat_Desc As String = ""
    Public CodSedeOp As String = ""
    Public Magaz As String = ""
    Public VsRif As String = ""
    Public Vettore As String = ""
    Public InizioTrasp As Date = Date.Now
    Public DataCons As Date = Date.Now
    Public Tragitto As String = ""
    Public Note As String = ""
    Public TipoDocumento As String = "F"
    Public NumeroPkey As Long = 0
    ''' <summary>
    ''' Parent document number. Its Serie, Numero, Data and Ext parts map to the TI_TIPODOC,
    ''' TI_NUMDOC, TI_DATADOC and TI_TIPOEXTDOC columns.
    ''' </summary>
    Public NumDoc As GEA_Numero_Esterno
    '
    Public Imballi_Righe As New Collection
    ''' <summary>
    ''' Row cursor handed to the framework's detail read/write routines and to
    ''' TrattaDettagliListaCampi.
    ''' </summary>
    Public Imballi_Riga_Current As Imballi_Riga
    ''' <summary>
    ''' List view bound to the rows. It is only set by the constructor, so RefreshListView_Righe
    ''' does nothing on objects built without one.
    ''' </summary>
    Private Imballi_Righe_LV
    ''' <summary>
    ''' Columns to show in the list view; Nothing means all columns.
    ''' </summary>
    Public Imballi_Righe_LV_SoloCampi As String() = Nothing
    '
    Private sModuloStampa As String = "Imballo"
    Public Doc_CodDest As String = ""
    '
    ' Variabili temporanee
    '
    Private W_DATA As Date = Now
    '
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' deve essere composta da tutte e soli i campi che compongono la chiave primaria della tabella
        '
        TrattaCampi(TIPO, ListPrimaryKeys, _
            "TI_SSCC", W_SSCC, "", _
            18, _
            "SSCC" & vbCrLf _
           & "Cod. GS1 SSCC o altro codice standard che identifica un container, un pallet o altro")
    End Sub
    ''' <summary>
    ''' The key field is assigned before ReadTable, so the header is read only when a non-empty SSCC
    ''' is passed. Details are loaded only on request.
    ''' </summary>
    <CLSCompliant(False)> Public Sub New(Optional ByVal SSCC As String = "", _
                       Optional ByVal LoadDetails As Boolean = False, _
                        Optional ByVal NOTUSED_1 As Object = Nothing, _
                        Optional ByVal ClsFather As DBClass = Nothing, _
                        Optional ByVal NOT_USED As String = "", _
                        Optional ByVal ListViewWpf_Imballi_Righe As Object = Nothing)
        '
        ' SSCC = Cod. GS1 SSCC o altro codice standard che identifica un contenitore, un pallet o altro
        '
        If ClsFather IsNot Nothing Then
            ' Joins the parent object's transaction before any read, so the reads below see its
            ' uncommitted data.
            SetTransactionObject(ClsFather)
        End If
        ' Defaults are set before Table and the key are assigned, so they are applied to an empty
        ' object and then overwritten by ReadTable when a code is given.
        SetPropertiesDefault()
        Table = "BO_TIMBALLI"
        '
        W_SSCC = SSCC
        DescrizioneOggettoDBClass = "Imballo SSCC Cod. " & W_SSCC
        If W_SSCC <> "" Then
            ReadTable()
        End If
        '
        ' Carica il dettaglio delle righe
        '
        If LoadDetails Then
            ' First loads every column. RefreshListView_Righe(False) below then reloads with the
            ' reduced column set when a list view is supplied.
            LoadImballi_Righe("", "*")
            If ListViewWpf_Imballi_Righe IsNot Nothing Then
                Imballi_Righe_LV = ListViewWpf_Imballi_Righe
                RefreshListView_Righe(False)
            End If
        End If
        '
    End Sub
    '
    Public Sub RefreshListView_Righe(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        '
        Dim Fields As String = "*"
        ' Without a bound list view there is nothing to refresh.
        If Imballi_Righe_LV Is Nothing Then
            Exit Sub
        End If
        ' With all fields requested, the column filter is dropped and the query keeps "*".
        ' Otherwise the seven listed columns are shown and MA_DESCRI is selected alongside the
        ' detail table.
        If TuttiICampi Then
            Imballi_Righe_LV_SoloCampi = Nothing
        Else
            Dim ListaCampi(6) As String
            ListaCampi(0) = "DI_SSCC"
            ListaCampi(1) = "DI_CODART"
            ListaCampi(2) = "MA_DESCRI"
            ListaCampi(3) = "DI_VAR"
            ListaCampi(4) = "DI_COLLI"
            ListaCampi(5) = "DI_LOTTO"
            ListaCampi(6) = "DI_DATASCAD"
            Fields = "BO_DIMBALLI.*,  MA_DESCRI"
            Imballi_Righe_LV_SoloCampi = ListaCampi
        End If
        ' ReloadDataSetOnly=False rereads the rows from the database with the chosen fields. True
        ' only rebinds the rows already in memory.
        If ReloadDataSetOnly = False Then
            ' Cleared before reloading because the field list names MA_DESCRI, which comes from
            ' the MA_ANAG join.
            IgnoreLinkTableDetails = False
            LoadImballi_Righe("", Fields)
        End If
        ' Binds Imballi_Righe to the control, limiting columns to Imballi_Righe_LV_SoloCampi when
        ' that is set.
        LoadWPFListView_Details(Imballi_Righe_LV, Imballi_Righe, Imballi_Riga_Current, Imballi_Righe_LV_SoloCampi, ReloadDataSetOnly)
    End Sub
    ''' <summary>
    ''' Fills a supplied super list view directly from a query. WhereOption is appended after the
    ''' FROM/JOIN clause, so it must start with WHERE or be empty.
    ''' </summary>
    <CLSCompliant(False)> Public Sub RefreshListView_Righe_FixedColumn(ByVal WPF_SuperListView As ClsB_BaseUC.UCWPF_SuperListView, ByVal WhereOption As String)
        '
        CurrentWPF_ListView = WPF_SuperListView
        IgnoreLinkTableDetails = False
        ' Uses the joined form so that header columns and MA_DESCRI are available to WhereOption
        ' and to the grid.
        Dim SQL As String = "SELECT BO_DIMBALLI.*, MA_ANAG.MA_DESCRI " & ComponiFromJoinImballi_Righe(True) & " " & WhereOption
        Dim RS1 As New DBMaster
        RS1.Open("", Nothing, SQL)
        ' The DataSet is handed to the control before the reader is closed.
        CurrentWPF_ListView.SetControl(RS1.DS)
        RS1.Close()
        RS1 = Nothing
        '
        TrattaDettagliListaCampi(DBClass.TipoTrattaCampi.SelectAll, Imballi_Riga_Current, "")
        '
    End Sub
    ''' <summary>
    ''' Copies header data and rows from a customer invoice ("F") or DDT ("D") identified by its
    ''' primary key. A zero key or any other document type leaves the object unchanged.
    ''' </summary>
    Public Sub CaricaDatiDocumentoPadre(ByVal iDocumento As String, ByVal iNumeroPkey As String)
        '
        ' Utilizzata per caricare il documento padre
        '
        If iNumeroPkey <> 0 Then
            ' Both branches follow the same pattern; only the DDT branch also copies the row
            ' expiry date.
            If iDocumento = "F" Then
                ' TrasportoVendita
                TipoDocumento = iDocumento
                NumeroPkey = iNumeroPkey
                ' The True argument loads the invoice with its rows, which the loop below reads.
                Dim FattCli As New FatturaClienti(NumeroPkey, True)
                NumDoc = FattCli.Num_Es
                CliForFat = Conv(FattCli.CliForFat, VariantType.String, "")
                CodSedeOp = Conv(FattCli.CodSedeOp, VariantType.String, "")
                Magaz = Conv(FattCli.Magaz, VariantType.String, "")
                VsRif = Conv(FattCli.VsRif, VariantType.String, "")
                Vettore = Conv(FattCli.Vettore, VariantType.String, "")
                InizioTrasp = Conv(FattCli.InizioTrasp, VariantType.Date, "")
                DataCons = Conv(FattCli.DataCons, VariantType.Date, "")
                Note = Conv(FattCli.Note, VariantType.String, "")
                For Each Rg As FattureCliente_Riga In FattCli.FattureCliente_Righe
                    Dim RowIMB As New Imballi_Riga
                    RowIMB.SetDefault()
                    RowIMB.Prodotto = Rg.Prodotto
                    ' Colli defaults to the row quantity and is replaced by the first container
                    ' count when that is positive. For example, quantity 120 with QtaContenitore1
                    ' = 10 gives NumColli = 10; with QtaContenitore1 = 0 it stays 120.
                    RowIMB.NumColli = (Rg.Prodotto.Qta.Qta)
                    If Rg.Prodotto.QtaContenitore1 > 0 Then
                        RowIMB.NumColli = Rg.Prodotto.QtaContenitore1
                    End If
                    ' Rows are appended, so calling this twice duplicates them.
                    Imballi_Righe.Add(RowIMB)
                Next
            ElseIf iDocumento = "D" Then
                ' Sono DDT
                TipoDocumento = iDocumento
                NumeroPkey = iNumeroPkey
                ' Loaded with rows, as in the invoice branch.
                Dim DDTCli As New DDTClienti(NumeroPkey, True)
                NumDoc = DDTCli.Num_Es
                CliForFat = Conv(DDTCli.CliForFat, VariantType.String, "")
                CodSedeOp = Conv(DDTCli.CodSedeOp, VariantType.String, "")
                Magaz = Conv(DDTCli.Magaz, VariantType.String, "")
                VsRif = Conv(DDTCli.VsRif, VariantType.String, "")
                Vettore = Conv(DDTCli.Vettore, VariantType.String, "")
                InizioTrasp = Conv(DDTCli.InizioTrasp, VariantType.Date, "")
                DataCons = Conv(DDTCli.DataCons, VariantType.Date, "")
                Note = Conv(DDTCli.Note, VariantType.String, "")
                For Each Rg As DDTCliente_Riga In DDTCli.DDTCliente_Righe
                    Dim RowIMB As New Imballi_Riga
                    RowIMB.SetDefault()
                    RowIMB.Prodotto = Rg.Prodotto
                    ' DDT rows carry their own expiry date, copied here.
                    RowIMB.DataScad = Rg.DataScadenza
                    RowIMB.NumColli = (Rg.Prodotto.Qta.Qta)
                    If Rg.Prodotto.QtaContenitore1 > 0 Then
                        RowIMB.NumColli = Rg.Prodotto.QtaContenitore1
                    End If
                    Imballi_Righe.Add(RowIMB)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reloads only the parent document's destination code into Doc_CodDest. It is reset first, so
    ''' it stays empty when there is no key or when the type is neither "F" nor "D".
    ''' </summary>
    Public Sub SetDatiDocFromDocPKey()
        Doc_CodDest = ""
        If NumeroPkey = 0 Then Exit Sub
        If TipoDocumento = "F" Then
            ' False loads the header only, since just CliForDest is needed.
            Dim doc As New FatturaClienti(NumeroPkey, False)
            Doc_CodDest = doc.CliForDest
        ElseIf TipoDocumento = "D" Then
            Dim doc As New DDTClienti(NumeroPkey, False)
            Doc_CodDest = doc.CliForDest
        End If
    End Sub
    '
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        '
        ' deve essere composta da tutti i campi che compongono il record della tabella (tranne le chiavi esterne)
        '
        TrattaCampi(TIPO, ListFields, _
            "TI_TIPO", TipoTrasporto, GEA_TipoListino.Vendite, 32000)
        ' Each TrattaCampi call binds a member to a column with its default, length and help text.
        ' The same list serves reading, writing and grid setup according to TIPO.
        TrattaCampi(TIPO, ListFields, _
            "TI_STATO", StatoTrasporto, "", _
            20, _
            "Stato" & vbCrLf _
           & "Stato di avanzamento della Spedizione")
        TrattaCampi(TIPO, ListFields, _
            "TI_INIZIOTRASP", InizioTrasp, Date.Now, 32000, _
            "Inizio Trasporto" & vbCrLf _
           & "Data e Ora di Inizio Trasporto/Intervento")
        TrattaCampi(TIPO, ListFields, _
            "TI_DATACONS", DataCons, Date.Now, 32000, _
            "Data Consegna" & vbCrLf _
            & "Data di consegna della merce")
        TrattaCampi(TIPO, ListFields, _
            "TI_CLIFOR", CliForFat, "", _
            5, _
            "Cod.Dest.Fattura" & vbCrLf _
           & "Cliente destinatario (o fornitore mittente) del documento")
        ' Description column read through the AN_ANAG link built in ComponiFromJoin rather than
        ' stored in this table.
        TrattaCampi(TIPO, ListFields, _
            "AN_RAGSOC", CliForFat_Desc, "", _
            30, _
            "Cliente", "AN_ANAG", , True)
        TrattaCampi(TIPO, ListFields, _
            "TI_CODSEDEOP", CodSedeOp, "", _
            3, _
            "Cod.Sede Operativa" & vbCrLf _
           & "Identificativo della sede dell'indirizzo alternativoSede di destinazione del materiale" & vbCrLf _
           & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf _
           & "- Inserire un secondo codice anagrafica cliente" & vbCrLf _
           & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf _
           & "- Inserire la destinazione direttamente sul documento")
        ' Default warehouse comes from the global setting returned by GetGBL_MAGAZ.
        TrattaCampi(TIPO, ListFields, _
            "TI_MAGAZ", Magaz, GetGBL_MAGAZ(), _
            5, _
            "Cod.Mag.Scarico" & vbCrLf _
           & "Magazzino di Provenienza della merce da consegnare" & vbCrLf _
           & "Solitamente corrisponde al magazzino principale")
        TrattaCampi(TIPO, ListFields, _
            "TI_VSRIF", VsRif, "", _
            50, _
            "Vs.Riferimento" & vbCrLf _
           & "Codice Identificativo con cui il cliente/fornitore riconosce il documento" & vbCrLf _
           & "Informazione solitamente facoltativa che ha lo scopo di aiutare la controparte nella ricerca del documento")
        TrattaCampi(TIPO, ListFields, _
            "TI_VETTORE", Vettore, "", _
            5, _
            "Cod.Vettore" & vbCrLf _
           & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        TrattaCampi(TIPO, ListFields, _
            "TI_DOCUMENTO", TipoDocumento, "D", _
            1, _
            "Documento" & vbCrLf _
           & "Tipo del documento associato al trasporto")
        ' Primary key of the parent invoice or DDT, paired with TI_DOCUMENTO.
        ' GetListaSSCC_FromDocumenti searches on this pair.
        TrattaCampi(TIPO, ListFields, _
            "TI_NUMERO_PKEY", NumeroPkey, 0, 10, _
            "")
        TrattaCampi(TIPO, ListFields, _
            "TI_TIPODOC", NumDoc.Serie, "", _
            1, _
            "Serie" & vbCrLf _
            & "Serie di numerazione associata al tipo di documento emesso" & vbCrLf _
            & "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbCrLf _
            & "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbCrLf _
            & "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno")
        TrattaCampi(TIPO, ListFields, _
            "TI_NUMDOC", NumDoc.Numero, 0, 10, _
            "Numero Documento" & vbCrLf _
           & "Numero ed estensione del documento" & vbCrLf _
           & "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, ListFields, _
            "TI_DATADOC", NumDoc.Data, Date.Now, 10, _
            "Data Documento" & vbCrLf _
           & "Data in cui è stato emesso il documento")
        TrattaCampi(TIPO, ListFields, _
            "TI_TIPOEXTDOC", NumDoc.Ext, "", _
            50, _
            "Estensione" & vbCrLf _
           & "Numero ed estensione del documento" & vbCrLf _
           & "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, ListFields, _
           "TI_NOTE", Note, "", _
           32000, _
           "Note" & vbCrLf _
          & "Note libere da stampare sul documento, solitamente al fondo")
        TrattaCampi(TIPO, ListFields, _
            "TI_TRAGITTO", Tragitto, "", _
            32000, _
            "Percorso" & vbCrLf _
           & "Elenco delle Tratte - Per ogni tratta indicare Nave/Aereo, data e porto di imbarco, data e porto di arrivo, nome del trasportatore")
        ' Operatore and DataUltMod are set in Salva_SettaProprietaClasse just before each save.
        TrattaCampi(TIPO, ListFields, _
            "TI_OPERATORE", Operatore, "", 2)
        TrattaCampi(TIPO, ListFields, _
            "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")
        '
    End Sub
    '
    Public Overrides Function ComponiFromJoin() As String
        ' Adds the AN_ANAG link on TI_CLIFOR = AN_COD, which supplies the AN_RAGSOC column
        ' declared in TrattaListaCampi.
        Dim Tables As String = Table
        '
        Tables = ComponiFromJoin_TestLinkTable_Master(Tables, "AN_ANAG", Table & ".TI_CLIFOR = AN_ANAG.AN_COD")
        '
        Return "FROM " & Tables
    End Function
    '
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        '
        If TipoTrasporto = GEA_TipoListino.Vendite Then
            ' For sales packages, characters 11–17 of the code (the window Numero also reads) are
            ' converted to a number. If that part converts to 0, the code is discarded and a new
            ' progressive is assigned; for example, a code whose characters 11–17 are "0000000" is
            ' replaced.
            If Conv(Mid(SSCC, 11, 7), VariantType.Long, "") = 0 Then
                W_SSCC = ""
            End If
            If W_SSCC = "" Then
                W_SSCC = AssegnaProgr()
            End If
        End If
        '
        If W_SSCC = "" Then
            ' A package cannot be saved without a key. Purchase packages with no code stop here,
            ' because no code is generated for them.
            Return ErrInt.DbCommandFailed
        End If
        ' When no error is returned, the function ends with its default value 0.
        Operatore = GetSiglaOperatore()
        DataUltMod = Now
    End Function
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' Validation state is reset at each save, so errors from a previous attempt do not carry
        ' over.
        ValidateOnError = False
        ValidateError = ""
        '
        If W_SSCC = "" Then
            ErroreValidazione("Codice SSCC mancante")
        End If
        If TipoTrasporto = GEA_TipoListino.Vendite Then
            ' Sales SSCC codes depend on the company prefix setting; the value "0" is treated as
            ' unset.
            If Gea.GetGBL_EAN_CIFRAESTENSIONE = "0" Then
                ErroreValidazione("Perfisso Azienda x Cod. GS1 SSCC non valorizzato")
            End If
        End If
        ' A package must reference a document, either by parent key or by an explicit document
        ' number.
        If NumeroPkey = 0 And NumDoc.Numero = 0 Then
            ErroreValidazione("Numero Documento mancante")
        End If
        '
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
        '
    End Function
    ''' <summary>
    ''' Builds a new SSCC from the company prefix and the "IM" counter of TA_PRGEST, zero-padded to
    ''' seven digits. For example, counter 42 becomes "0000042" after the prefix. The string is then
    ''' passed through CalcolaEAN, and the result is both stored in the field and returned.
    ''' </summary>
    Public Function AssegnaProgr() As String

        Dim NewnCounter As Long = 0
        NewnCounter = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "IM", True)
        ' Local variable that shadows the field; the field is assigned explicitly through Me
        ' below.
        Dim W_SSCC As String = ""
        W_SSCC = W_SSCC & Gea.SSCC_PrefissoAzienda & ConvNSConZero(NewnCounter, 7)
        ' Assegna il codice
        W_SSCC = CalcolaEAN(W_SSCC)
        Me.W_SSCC = W_SSCC
        Return Me.W_SSCC

    End Function
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, _
        Optional ByVal LabelValidate As Object = Nothing, Optional ByVal [SSCCInp] As String = "", _
        Optional ByVal SaveDetails As Boolean = False) As Integer
        ' A non-empty SSCCInp replaces the current key before the save starts, so both header and
        ' details use it.
        If [SSCCInp] <> "" Then
            W_SSCC = [SSCCInp]
        End If
        Salva_Start(NoVerify, DBM, LabelValidate)
        If SaveDetails Then
            ' Details are written under the final key. Salva_Start runs the property-setting step
            ' first, which may have generated that key.
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveImballi_Righe(W_SSCC))
        End If
        Return Salva_Stop(DBCLASS_ULTERR)

    End Function
    Public Function Elimina(ByVal SSCC As String, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        ' The start step runs before the key is replaced, so the header delete uses the SSCC
        ' passed in.
        Elimina_Start(LabelValidate)
        W_SSCC = SSCC
        If DeleteDetails Then
            ' Detail rows are removed by default. Passing DeleteDetails = False leaves BO_DIMBALLI
            ' untouched.
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteImballi_Righe(W_SSCC))
        End If
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function
    Public ReadOnly Property Numero() As Long
        Get
            ' Characters 11–17 of the SSCC, converted implicitly to Long. This is the same window
            ' that AssegnaProgr fills with the padded counter when the prefix takes the first ten
            ' characters.
            Numero = Mid(W_SSCC, 11, 7)
        End Get
    End Property
    Public ReadOnly Property SSCC() As String
        Get
            SSCC = W_SSCC
        End Get
    End Property
    ''' <summary>
    ''' Maps Imballi_Riga members to BO_DIMBALLI columns. With no type name given, it derives the
    ''' name from CurrentObject, creating a new row first when the current detail table is
    ''' BO_DIMBALLI.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        '
        '
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Righe
                        Dim Row As New Imballi_Riga
                        CurrentObject = Row
                    Case Else
                        ' Any other detail table is reported as a developer error, and the object
                        ' stays Nothing, so no fields are mapped below.
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String, "") + ")")
                End Select
            End If
            If CurrentObject IsNot Nothing Then
                ValueType = CurrentObject.GetType.ToString
            End If
        End If
        '
        Dim ip As Integer = InStr(ValueType, ".")
        Dim ValueTypeR As String = ValueType
        If ip > 0 Then
            ValueTypeR = Mid(ValueType, ip + 1)
        End If
        '
        Select Case ValueTypeR
            Case "Imballi_Riga"
                '
                Dim Row As Imballi_Riga = CurrentObject
                '
                CurrentTableDatails = Table_Details_Righe
                '
                If TIPO = DBClass.TipoTrattaCampi.PrimaryKey Then
                    ' DI_SSCC is declared only in the primary-key pass; in normal writes its value
                    ' comes from the fixed fields supplied by SaveImballi_Righe.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DI_SSCC", Nothing, Nothing, 10, "?")
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_CODART", Row.Prodotto.Art, "", _
                    18, _
                    "Codice Articolo" & vbCrLf _
                    & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf _
                    & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf _
                    & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
                ' The article description is read through the MA_ANAG link built in
                ' ComponiFromJoinImballi_Righe.
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "MA_DESCRI", Row.Prodotto.DescrArt, "", _
                    20, _
                    "Articolo" & vbCrLf _
                    & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf _
                    & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf _
                    & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", _
                    "MA_ANAG", , True)
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_VAR", Row.Prodotto.Var, "", 4, _
                    "Variante" & vbCrLf _
                    & "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf _
                    & "Se non presente si intende il prodotto finito")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_COLLI", Row.NumColli, GBL_DEFAULTQTA, _
                    6, _
                    "Colli" & vbCrLf _
                    & "Numero colli per stampa etichetta")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_LOTTO", Row.Prodotto.Lotto, "", 10, _
                    "Lotto" & vbCrLf _
                    & "E' possibile indicare fino a due lotti di produzione" & vbCrLf _
                    & "Se presente il codice lotto sarà possibile tracciare la produzione" & vbCrLf _
                    & "creando relazioni tra i lotti di acquisto e di produzione")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_DATASCAD", Row.DataScad, Now, 10, _
                    "Data Scadenza" & vbCrLf _
                    & "E' possibile indicare fino a due lotti di produzione" & vbCrLf _
                    & "Se presente il codice lotto sarà possibile tracciare la produzione" & vbCrLf _
                    & "creando relazioni tra i lotti di acquisto e di produzione")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                   "DI_NOTE", Row.Prodotto.Note, "", _
                   32000, _
                   "Note" & vbCrLf _
                  & "Note libere da stampare di seguito alla descrizione della voce di spesa" & vbCrLf _
                  & "Possono contenere la descrizione aggiuntiva dell'articolo o altre informazioni")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_UNMIS", Row.Prodotto.Qta.UnMis, "", _
                    3, _
                    "U.M." & vbCrLf _
                    & "Unità di misura in cui è espressa la quantità")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_QTA", Row.Prodotto.Qta.Qta, GBL_DEFAULTQTA, _
                    9, _
                    "Quantità" & vbCrLf _
                    & "Quantità della compravendita e/o del carico/scarico" & vbCrLf _
                    & "Indicare sia il valore che l'Unità di Misura (ove richiesta)", , , , , , GetGBL_FORMAT_SINGLE_S())
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_QTA_TC", Row.Prodotto.Qta.Qta_TC, "", 32000, "?")
                ' In the SelectAll pass the grid is told how DI_QTA and DI_QTA_TC relate to the
                ' article. CurrentWPF_ListView must already be set, as
                ' RefreshListView_Righe_FixedColumn does.
                If TIPO = DBClass.TipoTrattaCampi.SelectAll Then
                    CurrentWPF_ListView.AddQty_TC("DI_CODART", "DI_QTA", "DI_QTA_TC")
                End If
                '
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_CONTENITORE1", Row.Prodotto.QtaContenitore1, 0, 4, _
                    GetGBL_CONTENITORE(1, CliForFat) & vbCrLf _
                    & "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbCrLf _
                    & "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbCrLf _
                    & "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_CONTENITORE2", Row.Prodotto.QtaContenitore2, 0, 4, _
                    GetGBL_CONTENITORE(2, CliForFat) & vbCrLf _
                    & "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbCrLf _
                    & "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbCrLf _
                    & "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_CONTENITORE3", Row.Prodotto.QtaContenitore3, 0, 4, _
                    GetGBL_CONTENITORE(3, CliForFat) & vbCrLf _
                    & "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbCrLf _
                    & "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbCrLf _
                    & "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_CONTENITORE4", Row.Prodotto.QtaContenitore4, 0, 4, _
                    GetGBL_CONTENITORE(4, CliForFat) & vbCrLf _
                    & "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbCrLf _
                    & "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbCrLf _
                    & "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_CONTENITORE5", Row.Prodotto.QtaContenitore5, 0, 4, _
                    GetGBL_CONTENITORE(5, CliForFat) & vbCrLf _
                    & "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbCrLf _
                    & "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbCrLf _
                    & "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DI_OPERATORE", Operatore, "", 2, "")
                TrattaDettagliCampi(TIPO, ListFields_Details, _
                    "DATAULTMOD", DataUltMod, Now, 32000, _
                     "", , , , True)
                '
                CurrentObject = Row
                '
         End Select
        '
    End Sub

    ''' <summary>
    ''' Relates detail rows to their package through DI_SSCC when the DataSet is exported to XML.
    ''' </summary>
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As DataSet)
        '
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "DI_SSCC", "DI_SSCC")
        '
    End Sub
    ''' <summary>
    ''' Rereads the rows ordered by DI_PROGR. A non-empty SSCCInp first replaces the current key;
    ''' EleCampi is inserted verbatim into the SELECT list.
    ''' </summary>
    Public Sub LoadImballi_Righe(Optional ByVal SSCCInp As String = "", Optional ByVal EleCampi As String = "*")
        '
        If [SSCCInp] <> "" Then
            W_SSCC = [SSCCInp]
        End If
        Dim SQL As String = ""
        SQL = SQL & "SELECT " & EleCampi & " "
        SQL = SQL & ComponiFromJoinImballi_Righe(True) & " "
        SQL = SQL & WhereImballi_Righe() & " ORDER BY DI_PROGR"
        '
        ReadTableDetails(SQL, Imballi_Righe, Imballi_Riga_Current, Table_Details_Righe)
        '
    End Sub
    ''' <summary>
    ''' Detail filter shared by loading, deleting and saving rows. A non-empty WhereClause takes
    ''' precedence over the SSCC filter in all three.
    ''' </summary>
    Private Function WhereImballi_Righe() As String
        '
        If WhereClause = "" Then
            WhereImballi_Righe = "WHERE DI_SSCC = " & CSQL(SSCC, ConvSQL.Text)
        Else
            WhereImballi_Righe = WhereClause
        End If
        '
    End Function
    ''' <summary>
    ''' IsDetails adds the join to the header table on DI_SSCC = TI_SSCC. The MA_ANAG article link
    ''' is added in both cases.
    ''' </summary>
    Public Function ComponiFromJoinImballi_Righe(Optional ByVal IsDetails As Boolean = False) As String
        Dim Tables As String = Table_Details_Righe
        If IsDetails Then
            Tables = DBCreaJoin(Tables, Table, Table_Details_Righe & ".DI_SSCC = " & Table & ".TI_SSCC")
        End If
        Tables = ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, Tables, "MA_ANAG", Table_Details_Righe & ".DI_CODART = MA_ANAG.MA_COD")
        ComponiFromJoinImballi_Righe = "FROM " & Tables
        '
    End Function
    ''' <summary>
    ''' Deletes the rows matched by WhereImballi_Righe, after optionally switching the key.
    ''' </summary>
    Private Function DeleteImballi_Righe(Optional ByVal SSCCInp As String = "") As Integer
        '
        If [SSCCInp] <> "" Then
            W_SSCC = [SSCCInp]
        End If
        Dim SQL As String = Table_Details_Righe
        Dim Where As String = WhereImballi_Righe()
        Return DeleteRecordsDetails(SQL, Where, "Dettagli non eliminati")
        '
    End Function
    ''' <summary>
    ''' Writes Imballi_Righe to BO_DIMBALLI, scoped by WhereImballi_Righe.
    ''' </summary>
    Public Function SaveImballi_Righe(Optional ByVal SSCCInp As String = "") As Integer
        '
        If [SSCCInp] <> "" Then
            W_SSCC = [SSCCInp]
        End If
        Dim SQL As String = Table_Details_Righe
        Dim Where As String = WhereImballi_Righe()
        Dim PRow As Cls_ListFields
        Dim ListaCampi As New Collection
        '
        PRow.FieldName = "DI_SSCC"
        PRow.FieldObject = SSCC ' SSCC
        ListaCampi.Add(PRow)
        PRow.FieldName = "DI_PROGR"
        PRow.FieldObject = "*PROGR*"
        ListaCampi.Add(PRow)
        '
        Return WriteRecordsDetails(Imballi_Righe, Imballi_Riga_Current, ListaCampi, SQL, Where)
        '
    End Function
    '
    Public Sub Stampa()
        ' Prints through the "Imballo" print module, passing the rows as detail data.
        Print(sModuloStampa, Table_Details_Righe, Imballi_Righe)
    End Sub
    '
    Public Function CreaNuovoTrasportoVendita(Optional ByVal SalvaOrig As Boolean = False) As String
        '
        If SalvaOrig Then
            ' Saves the current package under its old key before the key is replaced below.
            If Salva() > 0 Then
                Return 0
            End If
        End If
        '
        W_SSCC = AssegnaProgr()
        Try
            ' Rebuilds the collection from the same row objects, so the copy and the original
            ' share row instances.
            Dim NuoveRighe As New Collection
            ClearCollection(NuoveRighe)
            Dim Progr As Integer = 0
            For Each Riga As Imballi_Riga In Imballi_Righe
                Progr += 1
                NuoveRighe.Add(Riga)
            Next
            Imballi_Righe = NuoveRighe
        Catch ex As Exception
            Return 0
        End Try
        '
        If Salva(True, Nothing, Nothing, "", True) > 0 Then
            Return 0
        End If
        Return W_SSCC
        '
    End Function
    ''' <summary>
    ''' Returns the SSCC codes of packages linked to a document type and key. Index 0 is always an
    ''' empty slot, so two matches give an array of length 3 with the codes at 1 and 2.
    ''' </summary>
    Public Function GetListaSSCC_FromDocumenti(ByVal WDoc As String, ByVal WPKey As Long) As String()
        Dim S(0) As String
        Try
            Dim SQL As String = ""
            SQL = SQL & "SELECT * FROM BO_TIMBALLI "
            SQL = SQL & "WHERE TI_DOCUMENTO = " & CSQL(WDoc, ConvSQL.Text) _
                   & " AND TI_NUMERO_PKEY = " & CSQL(WPKey)
            Dim RS As New DBReader(Nothing, Nothing, SQL)
            Dim n As Integer
            While RS.Read
                ' Grows the array one element per record, keeping earlier values.
                n = UBound(S) + 1
                ReDim Preserve S(n)
                S(n) = Conv(RS.FieldValue("TI_SSCC"), VariantType.String, "")
            End While
            RS.Close()
            GetListaSSCC_FromDocumenti = S
        Catch ex As Exception
            ' On any error, the codes collected so far are returned.
            GetListaSSCC_FromDocumenti = S
        End Try
    End Function
    '
    Public Sub StampaAllegatoImballo(ByVal PRINTER As Printer)
        '
        PRINTER.AddRow("- Serial Shipping Container Code : " & W_SSCC)
        ' Fixed-width header matching the column widths used for each row below: 6 blank, 14 EAN,
        ' 30 description, 7 colli, 20 lot, 10 date.
        Dim Header As String
        Header = ""
        '
        Header = ""
        Header = Header & ConvSSFixedLength("", 6)
        Header = Header & ConvSSFixedLength("EAN Prodotto", 14, False) & " "
        Header = Header & ConvSSFixedLength("Descrizione Prodotto", 30, False) & " "
        Header = Header & ConvSSFixedLength("  Colli", 7, False) & "    "
        Header = Header & ConvSSFixedLength("Lotto", 20, False) & " "
        Header = Header & ConvSSFixedLength("Data Scad.", 10, False) & " "
        PRINTER.AddRow(Header)
        '
        Dim RowCAIP As Boolean = True
        Dim Riga As Imballi_Riga
        Dim CodiceCAIP As String = ""
        For Each Riga In Imballi_Righe
            ' Article data is read per row to get its barcode and description.
            Dim GSART As New Maga(Riga.Prodotto.Art, False)
            Dim EAN As String = GSART.CodBar
            ' A 13-digit barcode is left-padded with "0" to 14 digits, and 14 digits are kept as
            ' is. Any other length prints blank; for example, an 8-digit code shows nothing.
            Select Case Len(EAN)
                Case 13
                    EAN = "0" & EAN
                Case 14
                Case Else
                    EAN = ""
            End Select
            Header = ""
            '
            Header = Header & ConvSSFixedLength("", 6)
            Header = Header & ConvSSFixedLength(Conv(EAN, VariantType.String, ""), 14, False) & " "
            Header = Header & ConvSSFixedLength(Conv(GSART.Descri, VariantType.String, ""), 30, False) & " "
            Header = Header & ConvSSFixedLength(ConvNSFormat(Riga.NumColli, 0, 7, True, True), 7, False) & "    "
            Header = Header & ConvSSFixedLength(Conv(Riga.Prodotto.Lotto, VariantType.String, ""), 20, False) & " "
            ' The expiry date is printed only when it is after today; past or current dates leave
            ' the column blank.
            If Riga.DataScad.Date > Now.Date Then
                Header = Header & ConvSSFixedLength(Conv(Riga.DataScad.Date, VariantType.String, ""), 10, False) & " "
            Else
                Header = Header & ConvSSFixedLength("", 10, False) & " "
            End If
            PRINTER.AddRow(Header)
        Next
        ' Blank line after the table, separating consecutive packages in the printout.
        PRINTER.AddRow("")
    End Sub
    '
    Public Function ImportaOrdini(ByVal ListaArticoli As Collection) As Integer
        '
        DBCLASS_ULTERR = 0
        '
        Dim DBTRANS As New DBClass
        DBTRANS.BeginTrans()
        ' The package joins the transaction, so its final save below commits or rolls back with
        ' the orders.
        Me.SetTransactionObject(DBTRANS)
        '
        Try
            '
            Dim TestataOrdine As New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)
            Dim NumDocPrec As Long = 0
            '
            For Each Articolo As GEA_ListaArticoli_DaDocumenti In ListaArticoli
                '
                Dim NumDoc As Long = Articolo.NumDoc
                Dim ProgrDoc As Long = Articolo.ProgrDoc
                Dim CodArt As String = Articolo.CodArt
                Dim Var As String = Articolo.Var
                Dim QtaSpedita As New GEA_Quantita
                '
                QtaSpedita = Articolo.QTA
                '
                If NumDocPrec <> NumDoc Then
                    '
                    If NumDocPrec <> 0 Then
                        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, TestataOrdine.Salva(True, Nothing, Nothing, 0, True))
                    End If
                    '
                    TestataOrdine = New OrdineClienti(NumDoc, True, Nothing, DBTRANS, Nothing)
                    NumDocPrec = NumDoc
                    '
                End If
                '
                Dim RigheOrdineAggiornato As New Collection
                Dim ProgRiga As Integer = 0
                '
                For Each RigaOrdine As OrdiniCliente_Riga In TestataOrdine.OrdiniCliente_Righe
                    '
                    ProgRiga += 1
                    '
                    If ProgRiga = ProgrDoc Then
                        If Conv(RigaOrdine.Prodotto.Art, VariantType.String, "") = Conv(Articolo.CodArt, VariantType.String, "") Then
                            If Conv(RigaOrdine.Prodotto.Var, VariantType.String, "") = Conv(Articolo.Var, VariantType.String, "") Then
                                '
                                ' Articolo e variante trovati, aggiorna la quantità
                                '
                                RigaOrdine.QtaPro = GEAQTA_Somma(RigaOrdine.QtaPro, QtaSpedita)
                                AggiungiRigaDaRigaOrdine(TestataOrdine, RigaOrdine, QtaSpedita)
                                '
                            End If
                        End If
                    End If
                    ' Every row, changed or not, is carried into the new collection so the order
                    ' keeps all its rows.
                    RigheOrdineAggiornato.Add(RigaOrdine)
                Next
                '
                TestataOrdine.OrdiniCliente_Righe = RigheOrdineAggiornato
                '
            Next
            '
            If NumDocPrec <> 0 Then
                ' Saves the last order, which the change-of-number test above never reaches.
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, TestataOrdine.Salva(True, Nothing, Nothing, 0, True))
            End If
            '
        Catch ex As Exception
            ' Any exception marks the run as failed, which forces a rollback below.
            DBCLASS_ULTERR = ErrInt.SaveDB
            Dim errore As New ClsB_Base.Errore
            errore.UnExpectedError(ClsB_Base.ErrInt.UnExpectedError, "Importazione Ordini fallita")
        End Try
        '
        ' Salva starts again from 0, so the errors met above are joined with its own.
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Salva(True, Nothing, Nothing, "", True))
        '
        If DBCLASS_ULTERR > 0 Then
            DBTRANS.Rollback()
        Else
            DBTRANS.Commit()
        End If
        ' The transaction object is closed after either outcome.
        DBTRANS.Close()
        '
        Return DBCLASS_ULTERR
        '
    End Function
    '
    '
    '
    Public Function AggiungiRigaDaRigaOrdine(ByVal Ordine As OrdineClienti, ByVal RigaOrdine As OrdiniCliente_Riga, ByVal QtaSpedita As GEA_Quantita) As Long
        '
        Try
            '
            ' Aggiungi riga
            '
            Dim RigaImballi As New LormeTo.Imballi_Riga
            RigaImballi.SetDefault()
            RigaImballi.Prodotto = RigaOrdine.Prodotto
            ' The order row's product is copied, and its quantities and containers are recomputed
            ' for a partial shipment of QtaSpedita.
            RigaImballi.Prodotto = Gea.RigaProdotto_CopiaQta_CalcoloQtaContenitoriPerImportParziali(RigaImballi.Prodotto, QtaSpedita)
            '
            Dim DATA As Date
            DATA = Now
            ' The expiry date is today plus the configured maximum days; for example, a setting of
            ' 30 gives today + 30 days, with the time part dropped.
            RigaImballi.DataScad = DATA.Date.AddDays(Gea.GetGBL_MAXGG_DATASCAD)
            '
            RigaImballi.NumColli = QtaSpedita.Qta
            ' As in CaricaDatiDocumentoPadre, a positive first-container count from the order row
            ' replaces the shipped quantity as Colli.
            If Conv(RigaOrdine.Prodotto.QtaContenitore1, VariantType.Integer, "") > 0 Then
                RigaImballi.NumColli = Conv(RigaOrdine.Prodotto.QtaContenitore1, VariantType.Integer, "")
            End If
            '
            Me.Imballi_Righe.Add(RigaImballi)
            '
        Catch ex As Exception
            Return 212
        End Try
        '
        Return 0
        '
    End Function
End Class
