' Maps one row of SC_SCADENZIARIO, a payment instalment that is either receivable or payable, onto
' public fields by way of the DBClass base. The constructor sets the table and defaults, and reads
' the row when the key has a CliFor. The two TrattaLista overrides receive a TipoTrattaCampi mode.
' They pair each column with its field, default, width and header text. Descriptive columns come
' from linked tables (AN_ANAG, TA_PROGETTI, TA_CONTOCORRENTE, FA_TFAT, FF_TFAT), and
' ComponiFromJoin builds the joins for them. BIC, CodiceMAV and Abbuono are not columns of their
' own; they travel inside the SC_BLOB text.
Imports ClsB_Base

Partial Public Class Scadenzario
    Inherits DBClass

#Region "Variabili Private contenenti la Chiave"

    ''' <summary>
    ''' simula la PrimaryKey della classe
    ''' </summary>
    ''' <remarks></remarks>
    Private _Chiave As Scadenzario_Chiave

#End Region

#Region "Variabili Pubbliche"

    ''' <summary>
    ''' Filled from AN_RAGSOC of the joined AN_ANAG row; it is never written back as a column of
    ''' this table.
    ''' </summary>
    Public DescClifor As String
    ''' <summary>
    ''' Header captions for the debtor/creditor columns and the bank fields. LeggiScadenzario
    ''' replaces the generic text with the customer or supplier wording.
    ''' </summary>
    Public DescrizioneHeaderCodCliFor As String = "Cod.C/F"
    Public DescrizioneHeaderDescCliFor As String = "Cliente/Fornitore"
    Private _NumLis As Integer

    ''' <summary>
    ''' Invoice and accounting references; SC_RIFFATT and SC_RIFFATTFORN are joined to TF_NUMERO of
    ''' FA_TFAT and FF_TFAT respectively.
    ''' </summary>
    Public RifFatt As Long
    Public RifFattForn As Long
    Public RifProvvigioni As Long
    Public RifMovCont As Long

    Public DataEffPag As DateTime
    Public Importo As Double
    Public ImportoPagato As Double
    Public Abbuono As Double
    ''' <summary>
    ''' Persisted in column SC_PAGATO, which Get_QS_SCADUTA also tests when it decides whether an
    ''' instalment is overdue.
    ''' </summary>
    Public IsChiusa As Boolean
    Public Commissioni As Double
    Public Valuta As String
    Public Cambio As Double
    Public Modalita As String
    Public Progetto As String
    Public Progetto_Desc As String
    Public ContoCorrente As String
    Public ContoCorrente_Desc As String
    Public DescriPagam As String
    Public PagamConvAtt As String
    Public PagamConvPass As String
    Public Agente As String
    ''' <summary>
    ''' ABI, CAB, NumCC and IBAN map to their own SC_ columns, while BIC is stored inside SC_BLOB.
    ''' </summary>
    Public BANCAAPP As ClsB_Base.Global.Global_ContiCorrente
    Public Presentato As Boolean
    Public Note As String
    ''' <summary>
    ''' Persisted in column SC_IVAINSOSPENSIONE, not in a column named after the field.
    ''' </summary>
    Public SplitPayment As Boolean
    Public IVAxCassa As Boolean
    Public IVAxCassa_Imponibile As Double
    Public IVAxCassa_Imposta As Double
    Public IVAxCassa_Note As String
    Public CodiceMAV As String
    ''' <summary>
    ''' Set to today's date, with no time part, when the object is created.
    ''' </summary>
    Public WC_DataRegIns As DateTime = Now.Date

#End Region

#Region "New e Load/Save/Canc"

    Public Function GetChiave() As Scadenzario_Chiave
        Return _Chiave
    End Function

    Public Sub New(Optional ByVal Key As Scadenzario_Chiave = Nothing, Optional ByVal ClsFather As DBClass = Nothing)
        If Not (ClsFather Is Nothing) Then
            ' Runs before anything else so that a read started below already has the transaction
            ' object taken from ClsFather.
            SetTransactionObject(ClsFather)
        End If

        ' Table must be set before any read, because ComponiFromJoin starts the FROM clause from
        ' it.
        Me.Table = "SC_SCADENZIARIO"
        Me.DescrizioneOggettoDBClass = "Scadenzario"

        ' Runs before the optional read, so a loaded row overwrites these defaults and a new
        ' instalment keeps them.
        SetPropertiesDefault()

        ' The row is read only when the key carries a CliFor code; otherwise the object stays at
        ' its defaults.
        If Not Key.CliFor Is Nothing Then
            LeggiScadenzario(Key)
        End If

        ' Runs after any read. When no IBAN was stored or loaded, one is derived from the
        ' ABI/CAB/account number already in BANCAAPP.
        If BANCAAPP.IBAN = "" Then
            BANCAAPP.GetIban_FromAbiCabCC()
        End If
    End Sub
    ''' <summary>
    ''' The key columns are SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC and SC_DATADOC.
    ''' Each _Chiave member is passed both as the value and as the default, so its current value is
    ''' kept as the default. Editing DataScad or the document fields therefore identifies a
    ''' different row.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "SC_TIPO", _Chiave.Tipo, _Chiave.Tipo, 5, "Tipo (0=Attive/1=Passive)" & vbCrLf & "Tipo della scadenza che può essere Attiva (0) o Passiva (1)")
        ' The caption uses whatever DescrizioneHeaderCodCliFor holds at this moment. After
        ' LeggiScadenzario with Passive it reads "Cod.Fornitore".
        TrattaCampi(TIPO, ListPrimaryKeys, "SC_CLIFOR", _Chiave.CliFor, _Chiave.CliFor, 5, DescrizioneHeaderCodCliFor & vbCrLf & "Debitore o creditore")
        'campo inserito solo per informativa sull'anagrafica
        TrattaCampi(TIPO, ListPrimaryKeys, "AN_RAGSOC", DescClifor, "", 20, DescrizioneHeaderDescCliFor, "AN_ANAG", "", True)
        TrattaCampi(TIPO, ListPrimaryKeys, "SC_DATASCAD", _Chiave.DataScad, _Chiave.DataScad, 10, "Data Scadenza" & vbCrLf & "Data effettiva della scadenza" & vbCrLf & "Se la scadenza è collegata ad una fattura, la data viene ricavata in base alle regole definite dal tipo di pagamento" & vbCrLf & "In caso di insoluti, per convenzione, la scadenza viene riaperta per il giorno successivo della Ri.Ba.")

        TrattaCampi(TIPO, ListPrimaryKeys, "SC_TIPODOC", _Chiave.TipoDoc, _Chiave.TipoDoc, 1, "Serie Documento" & vbCrLf & "Serie, Numero ed estensione del documento" & vbCrLf & "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, ListPrimaryKeys, "SC_NUMDOC", _Chiave.NumDoc, _Chiave.NumDoc, 5, "N.Documento" & vbCrLf & "Numero ed estensione del documento" & vbCrLf & "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, ListPrimaryKeys, "SC_DATADOC", _Chiave.DataDoc, _Chiave.DataDoc, 10, "Data Documento" & vbCrLf & "Data in cui è stato emesso il documento")
    End Sub
    ''' <summary>
    ''' The order matters for the blob: on write the blob text is assembled before SC_BLOB is
    ''' handled, and on read it is decoded only after SC_BLOB has been filled.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        TrattaCampi(TIPO, ListFields, "SC_DATAEFFPAG", Me.DataEffPag, Now.Date, 10, "Data Eff.Pagamento" & vbCrLf &
                                                                                    "Data in cui avviene il pagamento" & vbCrLf &
                                                                                    "Deve corrispondere a quanto riportato sull'Estratto Conto Bancario" & vbCrLf &
                                                                                    "Determina la data in cui avviene la scrittura di Prima Nota")
        TrattaCampi(TIPO, ListFields, "SC_IMPORTO", Me.Importo, 0, 11, "Importo" & vbCrLf & "Importo della rata", "", "", False, False, "{0:n2}")
        Dim MsgParz As String = "Se l'importo pagato è inferiore la scadenza viene considerata ancora aperta" & vbCrLf &
                                "pertanto in caso di abbuoni conviene inserire l'importo da pagare e modificare il movimento di Prima Nota" & vbCrLf &
                                "Qualora il pagamento avvenga i due tempi occorre modificare l'importo da pagare e creare una seconda rata"
        TrattaCampi(TIPO, ListFields, "SC_IMPPAGATO", Me.ImportoPagato, 0, 11, "Importo Pagato" & vbCrLf &
                                                                               MsgParz, "", "", False, False, "{0:n2}")
        TrattaCampi(TIPO, ListFields, "SC_PAGATO", Me.IsChiusa, False, 4, "CHIUSA" & vbCrLf & "Identifica che la rata è stata pagata o comunque è da considerare chiusa")
        ' Instead of a column name, this passes the SQL expression from Get_QS_SCADUTA. The result
        ' is a computed, read-only SCADUTA flag with no backing field.
        TrattaCampi(TIPO, ListFields, Get_QS_SCADUTA, False, 0, 5, "SCADUTA", "", "", True)

        TrattaCampi(TIPO, ListFields, "SC_COMMISSIONI", Me.Commissioni, 0, 11, "Commissioni" & vbCrLf &
                                                                               "Costo delle commissioni bancarie associate alla scadenza", "", "", False, False, "{0:n2}")
        TrattaCampi(TIPO, ListFields, "SC_VALUTA", Me.Valuta, Gea.GetGBL_EURO(), 4, "Divisa" & vbCrLf &
                                                                       "Codice della divisa in cui è espressa la rata")
        TrattaCampi(TIPO, ListFields, "SC_CAMBIO", Me.Cambio, 1, 11, "Cambio" & vbCrLf &
                                                                     "Per documenti in divisa estera indica il valore di cambio al momento in cui è stato emesso il documento")
        TrattaCampi(TIPO, ListFields, "SC_MODALITA", Me.Modalita, "", 2, "Modalità" & vbCrLf &
                                                                         "Modalità in cui avviene il pagamento")
        TrattaCampi(TIPO, ListFields, "SC_PROGETTO", Me.Progetto, "", 10, "Cod.Progetto" & vbCrLf &
                                                                          "Il progetto serve per collegare tra loro diversi documenti" & vbCrLf &
                                                                          "Per un'impresa edile il progetto può essere un cantiere, per una società informatica un software, ecc." & vbCrLf &
                                                                          "Serve anche per il raggruppamento di entrate e uscite al fine di determinare un budget" & vbCrLf &
                                                                          "Può essere usato in modo differente in base alla metodologia adottata in azienda" & vbCrLf &
                                                                          "E' liberamente gestibile dall'azienda utente secondo proprie regole commerciali")
        ' Comes from TA_PROGETTI through the SC_PROGETTO = TA_COD join built in ComponiFromJoin.
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Me.Progetto_Desc, "", 30, "Progetto", "TA_PROGETTI", "", True)

        TrattaCampi(TIPO, ListFields, "SC_CONTOCORRENTE", Me.ContoCorrente, "", 5, "Cod.Conto Corrente" & vbCrLf &
                                                                                   "Conto Corrente su cui avviene l'accredito/addebito" & vbCrLf &
                                                                                   "Se non indicato si intende che il pagamento avviene per cassa")
        TrattaCampi(TIPO, ListFields, "TA_BANCA", Me.ContoCorrente_Desc, "", 20, "Conto Corrente", "TA_CONTOCORRENTE", "", True)

        TrattaCampi(TIPO, ListFields, "SC_DESCRIPAGAM", Me.DescriPagam, "", 50, "Descrizione Pagamento" & vbCrLf &
                                                                                "La descrizione del debito/credito compare su stampe di riferimento o personalizzate")


        ' The same column name TF_PAGAMCONV is taken twice. The customer-invoice table FA_TFAT and
        ' the supplier-invoice table FF_TFAT tell the two apart, joined through SC_RIFFATT and
        ' SC_RIFFATTFORN.
        TrattaCampi(TIPO, ListFields, "TF_PAGAMCONV", Me.PagamConvAtt, "", 250, "Pagam.Conv.Att.", "FA_TFAT", "", True)
        TrattaCampi(TIPO, ListFields, "TF_PAGAMCONV", Me.PagamConvPass, "", 250, "Pagam.Conv.Pass.", "FF_TFAT", "", True)
        TrattaCampi(TIPO, ListFields, "TF_AGENTE", Me.Agente, "", 4, "Cod.Agente", "FA_TFAT", "", True)

        TrattaCampi(TIPO, ListFields, "SC_RIFFATT", Me.RifFatt, 0, 32000, "ID Fatt.Cl.")
        TrattaCampi(TIPO, ListFields, "SC_RIFFATTFORN", Me.RifFattForn, 0, 32000, "ID Fatt.Forn.")
        TrattaCampi(TIPO, ListFields, "SC_RIFPROVVIGIONE", Me.RifProvvigioni, 0, 32000)
        TrattaCampi(TIPO, ListFields, "SC_RIFMOVCONT", Me.RifMovCont, 0, 32000, "ID Mov.Cont.")


        ' The caption is built when this runs. For a receivable read through LeggiScadenzario it
        ' ends with "banca del Cliente".
        TrattaCampi(TIPO, ListFields, "SC_BANCAAPP", Me.BANCAAPP.Banca, "", 50, "Banca Cliente/Fornitore o Rifer.Pagamento" & vbCrLf &
                                                                                     "Indicare le coordinate della banca del " & DescrizioneHeaderDescCliFor)
        TrattaCampi(TIPO, ListFields, "SC_ABI", Me.BANCAAPP.Abi, "", 5, "ABI" & vbCrLf & "Indicare le coordinate della banca del " & DescrizioneHeaderDescCliFor)
        TrattaCampi(TIPO, ListFields, "SC_CAB", Me.BANCAAPP.Cab, "", 5, "CAB" & vbCrLf & "Indicare le coordinate della banca del " & DescrizioneHeaderDescCliFor)
        TrattaCampi(TIPO, ListFields, "SC_NUMCC", Me.BANCAAPP.NumCC, "", 12, "Num.CC" & vbCrLf & "Indicare le coordinate della banca del " & DescrizioneHeaderDescCliFor)
        TrattaCampi(TIPO, ListFields, "SC_IBAN", Me.BANCAAPP.IBAN, "", 50, "Codice IBAN" & vbCrLf & "Indicare le coordinate della banca del " & DescrizioneHeaderDescCliFor)
        TrattaCampi(TIPO, ListFields, "SC_PRESENTATO", Me.Presentato, False, 10, "Presentata" & vbCrLf &
                                                                                 "Identifica se la scadenza per Ri.Ba è stata presentata in banca")
        Dim MsgIVA As String = "L'importo è relativo ad un documento con IVA per cassa o Split Payment (in sospensione se precedente al 2015)" & vbCrLf &
                                "Durante la registrazione della fattura è stato calcolato come deve avvenire la ripartizione" & vbCrLf &
                                "L'operatore ha la possibilità di ripartire in modo differente ma si deve far carico che essa sia compatibile con gli importi del documento e delle altre scadenze"
        TrattaCampi(TIPO, ListFields, "SC_IVAXCASSA", Me.IVAxCassa, False, 32000, "IVA x Cassa" & vbCrLf &
                                                                                 MsgIVA)
        TrattaCampi(TIPO, ListFields, "SC_IVAINSOSPENSIONE", Me.SplitPayment, False, 32000, "Split Payment" & vbCrLf &
                                                                                           MsgIVA)
        TrattaCampi(TIPO, ListFields, "SC_IVAXCASSA_IMPONIBILE", Me.IVAxCassa_Imponibile, 0, 11, "Imponibile IVA x Cassa" & vbCrLf &
                                                                                                 MsgIVA, "", "", False, False, "{0:n2}")
        TrattaCampi(TIPO, ListFields, "SC_IVAXCASSA_IMPOSTA", Me.IVAxCassa_Imposta, 0, 11, "Imposta IVA x Cassa" & vbCrLf &
                                                                                           MsgIVA, "", "", False, False, "{0:n2}")
        TrattaCampi(TIPO, ListFields, "SC_IVAXCASSA_NOTE", Me.IVAxCassa_Note, "", 32000, "Ripartizione per Aliquota")


        TrattaCampi(TIPO, ListFields, "SC_NOTE", Me.Note, "", 250, "Note" & vbCrLf & "Possono essere riportate note interne relativa alla scadenza")
        'sono stati isolati in una Stringa BLOB
        '--------------------------------------------------------------------

        If TIPO = TipoTrattaCampi.WriteData Then
            ' Reset first so that entries from an earlier write are not carried over. The three
            ' values are then appended under the keys BIC, CodiceMAV and Abbuono, which the read
            ' branch below uses again.
            Me.Blob = ""
            CopiaInBlob("BIC", Me.BANCAAPP.BIC)
            CopiaInBlob("CodiceMAV", Me.CodiceMAV)
            CopiaInBlob("Abbuono", Me.Abbuono)
        End If

        ' Must stay between the write block above and the read block below; moving it would write
        ' a stale blob or decode one not yet loaded.
        TrattaCampi(TIPO, ListFields, "SC_BLOB", Me.Blob, "", 32000, "Varie")

        If TIPO = TipoTrattaCampi.ReadData Then
            ' Each value is recovered from the blob by its key and converted through Conv, which
            ' is also given a fallback value.
            Me.BANCAAPP.BIC = Conv(CopiaDaBlob("BIC"), VariantType.String, "")
            Me.CodiceMAV = Conv(CopiaDaBlob("CodiceMAV"), VariantType.String, "")
            Me.Abbuono = Conv(CopiaDaBlob("Abbuono"), VariantType.Double, "")
        End If
        '--------------------------------------------------------------------

        'campo automatico da TAB_Operatore
        TrattaCampi(TIPO, ListFields, "SC_OPERATORE", Me.Operatore, "", 2)
        ' Defaults to Now with the time of day, unlike the date-only default of SC_DATAEFFPAG.
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", Me.DataUltMod, Now, 10, "Data Ult.Mod.")
    End Sub
    ''' <summary>
    ''' Returns a boolean SQL expression aliased W_SCADUTA that is true when the instalment is
    ''' unpaid and its due date is strictly before today. For example, an unpaid row due yesterday
    ''' gives true, one due today gives false, and a paid row gives false. The string is built
    ''' before the Try, so if the database-type checks throw, the first version is returned
    ''' unchanged.
    ''' </summary>
    Public Function Get_QS_SCADUTA() As String
        Dim W_SCADUTA As String = CastUguaglianzaBoolean("(SC_PAGATO = " & CSQL(False, ConvSQL.Booleano, False) & " AND SC_DATASCAD < " & CSQL(Now.Date, ConvSQL.Data, False) & " )") & " As W_SCADUTA"

        Try
            If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
                W_SCADUTA = CastUguaglianzaBoolean("(SC_PAGATO = " & CSQL(False, ConvSQL.Booleano, False) & " AND SC_DATASCAD < " & CSQL(Now.Date, ConvSQL.Data, False) & " )") & " AS W_SCADUTA"
            End If
        Catch ex As Exception

        End Try

        Return W_SCADUTA
    End Function

    ''' <summary>
    ''' Each call to ComponiFromJoin_TestLinkTable_Master receives the text built so far, a linked
    ''' table and its join condition, and returns the updated text. The tables are the ones named as
    ''' link tables in TrattaCampi.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        'questa funzione serve a collegare tabelle collegate
        'le variabili sono:
        'Table --> sempre pieno
        'LinkTables --> prendere il dato da TrattaCampi

        Dim SQL As String = Table

        SQL = ComponiFromJoin_TestLinkTable_Master(SQL, "AN_ANAG", Table & ".SC_CLIFOR = AN_ANAG.AN_COD")
        SQL = ComponiFromJoin_TestLinkTable_Master(SQL, "TA_CONTOCORRENTE", Table & ".SC_CONTOCORRENTE = TA_CONTOCORRENTE.TA_COD")
        SQL = ComponiFromJoin_TestLinkTable_Master(SQL, "TA_PROGETTI", Table & ".SC_PROGETTO = TA_PROGETTI.TA_COD")
        SQL = ComponiFromJoin_TestLinkTable_Master(SQL, "FA_TFAT", Table & ".SC_RIFFATT = FA_TFAT.TF_NUMERO")
        SQL = ComponiFromJoin_TestLinkTable_Master(SQL, "FF_TFAT", Table & ".SC_RIFFATTFORN = FF_TFAT.TF_NUMERO")

        ' "FROM " is added only after all link steps, so the helper always works on the bare table
        ' text that starts with Table.
        SQL = "FROM " & SQL

        Return SQL
    End Function

    ''' <summary>
    ''' Stores the key, sets the captions from its Tipo, then reads. A Tipo that is neither Passive
    ''' nor Attive leaves the captions as they are, for example the initial "Cod.C/F".
    ''' </summary>
    Public Sub LeggiScadenzario(ByVal Key As Scadenzario_Chiave)
        _Chiave = Key

        If _Chiave.Tipo = GEA_TipoScadenze.Passive Then
            DescrizioneHeaderCodCliFor = "Cod.Fornitore"
            DescrizioneHeaderDescCliFor = "Fornitore"
        ElseIf _Chiave.Tipo = GEA_TipoScadenze.Attive Then
            DescrizioneHeaderCodCliFor = "Cod.Cliente"
            DescrizioneHeaderDescCliFor = "Cliente"
        End If

        ' Called last because the key columns in TrattaListaChiavi take both their values and
        ' their header captions from _Chiave and the fields set just above.
        Me.ReadTable()
    End Sub
#End Region

End Class
