' Validates customer delivery notes (DDT) and fills their rows from other documents: customer
' orders, or earlier notes for goods sent on approval. Saving goes through the base Documenti
' class, which calls the two overridden validation hooks here; their checks report through
' ErroreValidazione, and the shared ValidateOnError flag turns into the return code. The import
' methods match each requested entry to a source row by its 1-based position plus article and
' variant, then adjust quantities and append rows to DDTCliente_Righe. ImportaOrdini saves the
' touched orders and this document inside one DBClass transaction, which it commits or rolls back
' as a unit.
Imports System
Imports System.Math
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports System.Windows

Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.Global.FuncStringa
Imports ClsB_Base.ConsoleApp
Imports ClsB_Base.DBFunct
Imports System.Windows.Forms

Partial Public Class DDTClienti
    Inherits Documenti


    ''' <summary>
    ''' Builds the FROM clause by starting from the document table and passing the growing string
    ''' through the base join helper once per linked table. The linked tables are the customer
    ''' registry, reason code, project, exemption and payment tables, each matched on the document's
    ''' code column. The "FROM " keyword is prefixed only after the last join is added.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim strFrom As String = Table
        strFrom = MyBase.ComponiFromJoin_TestLinkTable_Master(strFrom, "AN_ANAG", Table & ".TB_CLIFAT = AN_ANAG.AN_COD")
        strFrom = MyBase.ComponiFromJoin_TestLinkTable_Master(strFrom, "TA_CAUSALE", Table & ".TB_CAUSALE = TA_CAUSALE.TA_COD")
        strFrom = MyBase.ComponiFromJoin_TestLinkTable_Master(strFrom, "TA_PROGETTI", Table & ".TB_PROGETTO = TA_PROGETTI.TA_COD")
        strFrom = MyBase.ComponiFromJoin_TestLinkTable_Master(strFrom, "TA_ESENZ", Table & ".TB_ESENZ = TA_ESENZ.TA_COD")
        strFrom = MyBase.ComponiFromJoin_TestLinkTable_Master(strFrom, "TA_PAGAM", Table & ".TB_PAGAM = TA_PAGAM.TA_COD")
        strFrom = "FROM " & strFrom
        Return strFrom
    End Function


    ''' <summary>
    ''' Header validation hook. Each failed check is reported through ErroreValidazione and the
    ''' checks continue, so one run can collect several messages. The result is 0 when nothing was
    ''' flagged and ErrInt.NoValidate otherwise.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' Both fields are cleared here and ValidateOnError is read at the end, so flags from an
        ' earlier validation do not carry over.
        ValidateOnError = False
        ValidateError = ""
        ValidaDocumenti()
        If Conv(Magaz, vbString, "") = "" Then MyBase.ErroreValidazione("Magazzino mancante", "")
        Dim RetVal As Integer
        Dim CausMag As CausaleMagazzino = Gea.GetCausaleMagazzino(Causale)
        If Not CausMag.Exist Then MyBase.ErroreValidazione("Causale non valida", "")
        If Num_Es.Data < Conv("01/01/2001", vbDate, "") Then MyBase.ErroreValidazione("Data Documento non valida", "")
        If InizioTrasp < Num_Es.Data Then MyBase.ErroreValidazione("Data e Ora Inizio Trasporto/Intervento minore della Data Documento", "")
        If CliForFat = "" Then
            MyBase.ErroreValidazione("Cliente mancante", "")
        Else
            ' Customer status flags are checked only for the sales reason code, and only when the
            ' billing code differs from the warehouse code returned by GetGBL_MAGAZ.
            If Causale = Gea.GetGBL_CAUSALI_VENDITA() And CliForFat <> Gea.GetGBL_MAGAZ() Then
                Dim Anag As AnagRead = Gea.GetAnagRead(CliForFat)
                If Not Anag.Cliente Then MyBase.ErroreValidazione("Cliente non valido (l'anagrafica selezionata non risulta essere cliente)", "")
                If Anag.NONATTIVO Then MyBase.ErroreValidazione("Anagrafica Cliente/Fornitore non Attiva", "")
                If Anag.RISCHIO Then MyBase.ErroreValidazione("Cliente a rischio insolvenza", "")
                If Anag.INSOLVENTE Then MyBase.ErroreValidazione("Cliente insolvente", "")
            End If
        End If
        ' A printed document must keep a number, so a zero number is rejected once
        ' DocumentoStampato is set.
        If DocumentoStampato And Num_Es.Numero = 0 Then MyBase.ErroreValidazione("Numero documento mancante (documento già stampato)", "")
        ' Shipping data is required only when the global setting is on, and never for the services
        ' series returned by GetGBL_TIPODDT_PRESTAZIONI. A carrier code is required only when
        ' transport is by carrier.
        If Gea.GetGBL_DDT_VERIFICA_DATISPED() Then
            If Num_Es.Serie <> Gea.GetGBL_TIPODDT_PRESTAZIONI() Then
                If Conv(Magaz, vbString, "") = "" Then MyBase.ErroreValidazione("Magazzino mancante", "")
                If Conv(Porto, vbString, "") = "" Then MyBase.ErroreValidazione("Porto Mancante", "")
                If NColli = 0 Then MyBase.ErroreValidazione("Numero Colli Mancante", "")
                If Peso = 0 Then MyBase.ErroreValidazione("Peso Mancante", "")
                If Mezzo = GEA_TrasportoACuraDel.Vettore Then
                    If Conv(Vettore, vbString, "") = "" Then MyBase.ErroreValidazione("Vettore Mancante", "")
                End If
            End If
        End If
        Try
            ' Checks numbering against the other notes of the same year, series and extension.
            ' This record and approval-type notes are excluded, and approval-type notes skip the
            ' check entirely. Rows are sorted by number descending, so the first row is the
            ' highest number at or below this one. Example: this note is number 15 and notes 12
            ' and 15 exist, so row 15 comes first and the note is a duplicate. If only 12 exists
            ' and it is dated later than this note, the date check fails.
            If Num_Es.Numero <> 0 And Causale <> Gea.GetGBL_CAUSALI_VISIONE() Then
                Dim strSelect As String = "SELECT TB_NUMERO_ES,TB_DATABOL_ES FROM " & Table
                Dim strWhere As String = ""
                strWhere = strWhere & " WHERE TB_ANNO_ES = " & CSQL(Num_Es.Data.Year, 6, False)
                strWhere = strWhere & " AND TB_TIPO_ES = " & CSQL(Num_Es.Serie, 1, False)
                strWhere = strWhere & " AND TB_NUMERO_ES <= " & CSQL(Num_Es.Numero, 7, False)
                strWhere = strWhere & " AND TB_TIPOEXT_ES = " & CSQL(Num_Es.Ext, 1, False)
                strWhere = strWhere & " AND TB_NUMERO <> " & CSQL(W_Numero, 7, False)
                strWhere = strWhere & " AND TB_CAUSALE <> " & CSQL(Gea.GetGBL_CAUSALI_VISIONE(), 1, False)
                strWhere &= " ORDER BY TB_NUMERO_ES DESC "
                Dim strSQL As String = strSelect & " " & strWhere
                Dim Reader As New DBReader(Nothing, Nothing, strSQL, False, Nothing, True)
                If Reader.Read() Then
                    Dim NumPrec As Long = Conv(Reader.FieldValue("TB_NUMERO_ES"), vbLong, "")
                    If Conv(Num_Es.Numero, vbLong, "") = Conv(NumPrec, vbLong, "") Then
                        MyBase.ErroreValidazione("Documento già presente", "")
                    Else
                        Dim DataPrec As Date = Conv(Reader.FieldValue("TB_DATABOL_ES"), vbDate, "")
                        If Conv(Num_Es.Data, vbDate, "") < Conv(DataPrec, vbDate, "") Then MyBase.ErroreValidazione("Data documento minore rispetto a quella del documento precedente", "")
                    End If
                End If
                Reader.Close()
                Reader = Nothing
            End If
        Catch ex As Exception
            MyBase.ErroreValidazione(ex.Message, "")
        End Try
        If ValidateOnError Then
            RetVal = ErrInt.NoValidate
        End If
        Return RetVal
    End Function


    ''' <summary>
    ''' Row validation hook, called with the table name and either the row object or its 1-based
    ''' position. Only rows of Table_Details_Righe are checked; for other tables the result is 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(Tabella As String, Riga As Integer, CurrentObject As Object) As Integer
        ValidateOnError = False
        ValidateError = ""
        CurrentTableDatails = Tabella
        Dim RetVal As Integer
        Select Case CurrentTableDatails
            Case Table_Details_Righe
                Dim Riga_Item As DDTCliente_Riga = CurrentObject
                ' When no object is passed, the row is read from the collection by its 1-based
                ' index. Riga must then be greater than 0.
                If CurrentObject Is Nothing And Riga > 0 Then
                    Riga_Item = DDTCliente_Righe(Riga)
                End If
                If InStr(Riga_Item.Prodotto.Note, Gea.CONST_NONATTIVO) > 0 Then MyBase.ErroreValidazione("Articolo non Attivo", "")
                If Gea.GetGBL_TAGLIECOLORI() Then
                    Dim QtaTot As Double = Conv(Riga_Item.Prodotto.Qta.Qta, vbDouble, "")
                    If Conv(QtaTot, vbDouble, "") > 0 Then
                        ' The size/colour grid counts as possibly not loaded when its text equals
                        ' the plain total. For example, a total of 5 with Qta_TC "5" is flagged,
                        ' but only if the article really has sizes and colours.
                        If Conv(Riga_Item.Prodotto.Qta.Qta_TC, vbString, "") = CStr(QtaTot) Then
                            Dim CodArt As String = Conv(Riga_Item.Prodotto.Art, vbString, "")
                            Dim Articolo As New Maga(CodArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                            If Articolo.HasTaglieColori() Then MyBase.ErroreValidazione("La griglia Quantità potrebbe non essere stata caricata", "")
                        End If
                    End If
                End If
        End Select
        If ValidateOnError Then
            RetVal = ErrInt.NoValidate
        End If
        Return RetVal
    End Function


    ''' <summary>
    ''' Records goods returned from an approval shipment by subtracting both the kept and the
    ''' returned quantity from the matching rows of this note. Failures set code 213 and show an
    ''' error dialog. Salva runs afterwards in every case, and the function returns DBCLASS_ULTERR.
    ''' </summary>
    Public Function DDTVisione_Reso(ListaArticoli As Collection) As Integer
        DBCLASS_ULTERR = 0

        Try
            For Each ChiaveGea As GEA_ListaArticoli_DaDocumenti In ListaArticoli
                Dim Num As Long = ChiaveGea.NumDoc
                Dim Progr As Long = ChiaveGea.ProgrDoc
                Dim Art As String = ChiaveGea.CodArt
                Dim Var As String = ChiaveGea.Var

                Dim QTA As New GEA_Quantita
                QTA = ChiaveGea.QTA
                Dim QTA_Ritorno As New GEA_Quantita
                QTA_Ritorno = ChiaveGea.QTA_Ritorno

                Dim DDTCliente_Righe_Tmp As New Collection
                Dim indice As Integer = 0
                ' Rows are compared by position: the counter starts at 1, so ProgrDoc 3 targets
                ' the third row, and only if its article and variant also match the entry. Every
                ' row, changed or not, is copied into a new collection that replaces
                ' DDTCliente_Righe after each entry. The next entry therefore walks the updated
                ' rows.
                For Each DDTCliente_Riga_Item As DDTCliente_Riga In DDTCliente_Righe
                    indice += 1
                    If indice = Progr Then
                        If Conv(DDTCliente_Riga_Item.Prodotto.Art, vbString, "") = Conv(ChiaveGea.CodArt, vbString, "") Then
                            If Conv(DDTCliente_Riga_Item.Prodotto.Var, vbString, "") = Conv(ChiaveGea.Var, vbString, "") Then
                                ' The quantities are subtracted only if at least one of them is
                                ' positive.
                                If QTA.Qta > 0 Or QTA_Ritorno.Qta > 0 Then
                                    DDTCliente_Riga_Item.Prodotto.Qta = GEAQTA_Sottrae(DDTCliente_Riga_Item.Prodotto.Qta, QTA)
                                    DDTCliente_Riga_Item.Prodotto.Qta = GEAQTA_Sottrae(DDTCliente_Riga_Item.Prodotto.Qta, QTA_Ritorno)
                                End If
                            End If
                        End If
                    End If
                    DDTCliente_Righe_Tmp.Add(DDTCliente_Riga_Item)
                Next
                DDTCliente_Righe = DDTCliente_Righe_Tmp
            Next
        Catch ex As Exception
            DBCLASS_ULTERR = 213
            Dim Errore As New ClsB_Base.Errore
            Errore.UnExpectedError(1, "Fallita Importazione prodotti in conto visione", Nothing, True, False)
        End Try
        Salva(True, Nothing, Nothing, 0, True, True)
        DDTVisione_Reso = DBCLASS_ULTERR
    End Function


    ''' <summary>
    ''' Copies rows from an approval note into this one. The source note is opened once, from the
    ''' NumDoc of the first entry, so every entry is looked up in that same note. Error handling and
    ''' the final Salva work as in DDTVisione_Reso.
    ''' </summary>
    Private Function DDTVisione_Importa(ListaArticoli As Collection) As Integer
        DBCLASS_ULTERR = 0
        Try
            Dim DDTClienti As DDTClienti = Nothing
            For Each ChiaveGea As GEA_ListaArticoli_DaDocumenti In ListaArticoli
                If DDTClienti Is Nothing Then
                    DDTClienti = New DDTClienti(ChiaveGea.NumDoc, True, Nothing, Nothing, Nothing, Nothing)
                End If

                Dim Num As Long = ChiaveGea.NumDoc
                Dim Progr As Long = ChiaveGea.ProgrDoc
                Dim Art As String = ChiaveGea.CodArt
                Dim Var As String = ChiaveGea.Var

                Dim QTA As New GEA_Quantita
                QTA = ChiaveGea.QTA

                Dim indice As Integer = 0
                For Each DDTCliente_Riga_Item As DDTCliente_Riga In DDTClienti.DDTCliente_Righe
                    indice += 1
                    If indice = Progr Then
                        If Conv(DDTCliente_Riga_Item.Prodotto.Art, vbString, "") = Conv(ChiaveGea.CodArt, vbString, "") Then
                            If Conv(DDTCliente_Riga_Item.Prodotto.Var, vbString, "") = Conv(ChiaveGea.Var, vbString, "") Then
                                ' A matched row with a positive quantity takes the requested
                                ' quantity as its own, and its CONAI contribution is recalculated
                                ' for that amount. The row is then appended to this note's rows,
                                ' and the scan stops at the first match.
                                If QTA.Qta > 0 Then
                                    DDTCliente_Riga_Item.Prodotto.Qta = QTA
                                    CalcolaConai(DDTCliente_Riga_Item.Prodotto)

                                    DDTCliente_Righe.Add(DDTCliente_Riga_Item)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Catch ex As Exception
            DBCLASS_ULTERR = 213
            Dim Errore As New ClsB_Base.Errore
            Errore.UnExpectedError(1, "Fallita Importazione prodotti in conto visione", Nothing, True, False)
        End Try
        Salva(True, Nothing, Nothing, 0, True, True)
        DDTVisione_Importa = DBCLASS_ULTERR
    End Function


    ''' <summary>
    ''' Builds delivery rows from customer order rows and updates the delivered quantity on each
    ''' order. Entries are expected grouped by order number. When the number changes, the previous
    ''' order is saved and the next one is loaded inside the shared transaction. The function
    ''' returns 0 or ErrInt.SaveDB, and ImportazioneOrdini_Warning collects a line for each order
    ''' whose payment terms differ from this note's.
    ''' </summary>
    Public Function ImportaOrdini(ListaArticoli As Collection) As Integer
        Dim Import_LiveAvanzamento As Boolean = False

        DBCLASS_ULTERR = 0
        ImportazioneOrdini_Warning = ""

        Dim DDTClienti_Map As New Collection
        ClearCollection(DDTClienti_Map)

        ' The transaction is passed to the base class and to every order loaded below, so the
        ' order updates and this note are committed or rolled back together.
        Dim Trans As New DBClass
        Trans.BeginTrans()
        MyBase.SetTransactionObject(Trans)

        If Import_LiveAvanzamento Then
            Causale = Gea.GetGBL_CAUSALI_LAVORAZIONE
        End If

        Try
            ' This order with number 0 only fills the variable. It is never saved, because saving
            ' happens only once Num_Old is nonzero.
            Dim OrdineCliente As New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)
            Dim Num_Old As Long = 0
            For Each ChiaveGea As GEA_ListaArticoli_DaDocumenti In ListaArticoli

                Dim Num As Long = ChiaveGea.NumDoc
                Dim Progr As Long = ChiaveGea.ProgrDoc
                Dim Art As String = ChiaveGea.CodArt
                Dim Var As String = ChiaveGea.Var

                Dim QTA As New GEA_Quantita
                QTA = ChiaveGea.QTA

                ' For example, entries for orders 7, 7 and 9 load order 7 once, then save it when
                ' 9 arrives. Order 9 is saved after the loop.
                If Num_Old <> Num Then
                    If Num_Old <> 0 Then
                        OrdineCliente.Salva(True, Nothing, Nothing, 0, True)
                    End If
                    OrdineCliente = New OrdineClienti(Num, True, Nothing, Trans, Nothing, Nothing)
                    If Conv(OrdineCliente.Pagam, vbString, "") <> Conv(Pagam, vbString, "") Then
                        ImportazioneOrdini_Warning = ImportazioneOrdini_Warning + "Ord.n." + Conv(OrdineCliente.Num_Es.Numero, vbString, "") + " : Pagamento diverso" + Chr(13) & Chr(10)
                    End If

                    'aggiunta riga di servizio che riporta il rif ordine ( inserita solo una volta )
                    If Gea.GetGBL_DDT_STAMPA_RIGARIFORDINE Then
                        Dim DDTCliente_Riga_Item As New DDTCliente_Riga
                        DDTCliente_Riga_Item.SetDefault()
                        DDTCliente_Riga_Item.Prodotto.DescrArt = getDescrizioneRifOrdine(OrdineCliente)
                        DDTCliente_Riga_Item.Prodotto.Qta.UnMis = ""
                        DDTCliente_Righe.Add(DDTCliente_Riga_Item)
                    End If

                    Num_Old = Num
                End If

                ' The order's rows are rebuilt into a new collection, as in DDTVisione_Reso, and
                ' the matched row is located by its 1-based position plus article and variant.
                Dim NewOrdiniCliente_Righe As New Collection
                Dim indice As Integer = 0
                For Each OrdiniCliente_Riga_Item As OrdiniCliente_Riga In OrdineCliente.OrdiniCliente_Righe
                    indice += 1
                    If indice = Progr Then
                        If Conv(OrdiniCliente_Riga_Item.Prodotto.Art, vbString, "") = Conv(ChiaveGea.CodArt, vbString, "") Then
                            If Conv(OrdiniCliente_Riga_Item.Prodotto.Var, vbString, "") = Conv(ChiaveGea.Var, vbString, "") Then
                                If Import_LiveAvanzamento Then
                                    OrdiniCliente_Riga_Item.QtaLan = GEAQTA_Somma(OrdiniCliente_Riga_Item.QtaLan, QTA)
                                Else
                                    OrdiniCliente_Riga_Item.QtaCons = GEAQTA_Somma(OrdiniCliente_Riga_Item.QtaCons, QTA)
                                End If

                                ' With merging on, rows are grouped under an "article;price" key,
                                ' so the same article at the same price from several orders
                                ' becomes one delivery row. For example, 3 units from order 7 and
                                ' 2 from order 9 at the same price give one row of 5. Removing and
                                ' re-adding the entry stores the updated row under the same key.
                                ' CONAI is left until the merged totals are known.
                                If Gea.GetGBL_IMPORTRIGHEORDINE_ACCORPA Then
                                    'creo la chiave dell'articolo
                                    Dim Chiave_Riga As String = Conv(Conv(OrdiniCliente_Riga_Item.Prodotto.Art, vbString, ""), vbEmpty, "") + ";" + Conv(Conv(OrdiniCliente_Riga_Item.Prodotto.Pre.Prezzo, vbString, ""), vbEmpty, "")
                                    If DDTClienti_Map.Contains(Chiave_Riga) Then
                                        'bypasso il flag calcola-conai e accorpo qui direttamente le righe
                                        Dim DDTCliente_Riga_Item As DDTCliente_Riga = DDTClienti_Map.Item(Chiave_Riga)
                                        DDTCliente_Riga_Item.Prodotto.Qta = GEAQTA_Somma(DDTCliente_Riga_Item.Prodotto.Qta, QTA)
                                        DDTClienti_Map.Remove(Chiave_Riga)
                                        DDTClienti_Map.Add(DDTCliente_Riga_Item, Chiave_Riga)
                                    Else
                                        Dim DDTCliente_Riga_Item As New DDTCliente_Riga
                                        DDTCliente_Riga_Item.SetDefault()
                                        DDTCliente_Riga_Item.Prodotto = OrdiniCliente_Riga_Item.Prodotto
                                        DDTCliente_Riga_Item.Prodotto.Qta = QTA 'la messa in consegna viene gestita dopo
                                        DDTClienti_Map.Add(DDTCliente_Riga_Item, Chiave_Riga)
                                    End If
                                Else
                                    If Import_LiveAvanzamento Then
                                    Else
                                        AggiungiRigaDaRigaOrdine(OrdineCliente, OrdiniCliente_Riga_Item, QTA)
                                    End If

                                End If
                            End If
                        End If
                    End If
                    NewOrdiniCliente_Righe.Add(OrdiniCliente_Riga_Item)
                Next

                OrdineCliente.OrdiniCliente_Righe = NewOrdiniCliente_Righe
            Next

            ' Merged rows are added only after every order has been read, so CONAI is calculated
            ' once on each final quantity. Any error here is rethrown to the outer handler.
            If Gea.GetGBL_IMPORTRIGHEORDINE_ACCORPA Then
                'aggiungo le righe accorpate alla lista delle righe
                Try
                    For Each DDTCliente_Riga_Item As DDTCliente_Riga In DDTClienti_Map
                        CalcolaConai(DDTCliente_Riga_Item.Prodotto)
                        DDTCliente_Righe.Add(DDTCliente_Riga_Item)
                    Next
                Catch ex As Exception
                    Throw
                End Try
            End If

            If Num_Old <> 0 Then
                OrdineCliente.Salva(True, Nothing, Nothing, 0, True)
            End If

        Catch ex As Exception
            DBCLASS_ULTERR = ErrInt.SaveDB
            Dim Errore As New ClsB_Base.Errore
            Errore.UnExpectedError(1, "Importazione Ordini fallita", Nothing, True, False)
        End Try
        ' This note is saved inside the same transaction before DBCLASS_ULTERR is checked. The
        ' commit or rollback decision is taken only after this save.
        Salva(True, Nothing, Nothing, 0, True, True)

        If DBCLASS_ULTERR > 0 Then
            Trans.Rollback()
        Else
            Trans.Commit()
        End If
        Trans.Close()

        ImportaOrdini = DBCLASS_ULTERR
    End Function

    ''' <summary>
    ''' Writes descriptive service rows for an order line to be assembled: the quantity, the article
    ''' description and code, the order number and reference, the lot, and the expected delivery
    ''' date. It then calls the recursive bill-of-materials explosion at level 1.
    ''' </summary>
    Public Function OLD_AggiungiRigaDaRigaOrdinePerLavorazione(ByVal Ordine As OrdineClienti, ByVal RigaOrdine As OrdiniCliente_Riga, ByVal QtaCons As GEA_Quantita, Optional ByVal EsplodiDistinta As Boolean = False) As Long
        Try
            '#prima riga di servizio NAN
            Dim mMaga As New Maga(RigaOrdine.Prodotto.Art, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
            Dim DDTCliente_Riga_Item As New DDTCliente_Riga
            DDTCliente_Riga_Item.Prodotto.DescrArt = "NS.MATERIALE PER ASSEMBLARE N." + Conv(QtaCons.Qta, vbString, "")
            DDTCliente_Righe.Add(DDTCliente_Riga_Item)

            '#seconda riga di servizio con descrizione articolo in ns possesso
            DDTCliente_Riga_Item.Prodotto.DescrArt = mMaga.Descri & " (" & RigaOrdine.Prodotto.Art & ")"
            DDTCliente_Righe.Add(DDTCliente_Riga_Item)

            '#terza riga di servizio con estremi ordine e ns.rif
            DDTCliente_Riga_Item.Prodotto.DescrArt = "N.ORDINE " + Conv(Ordine.Numero, vbString, "") + " - Rif." + Conv(Ordine.VsRif, vbString, "")
            DDTCliente_Righe.Add(DDTCliente_Riga_Item)

            '#quarta riga di servizio con numero lotto
            DDTCliente_Riga_Item.Prodotto.DescrArt = "N.LOTTO " + Conv(RigaOrdine.Prodotto.Lotto, vbString, "")
            DDTCliente_Righe.Add(DDTCliente_Riga_Item)

            '#riga di servizio con data di consegna prevista
            DDTCliente_Riga_Item.Prodotto.DescrArt = "CONSEGNA PREVISTA PER IL " + Conv(Ordine.DataCons, vbString, "")
            DDTCliente_Righe.Add(DDTCliente_Riga_Item)


            'controlli
            If mMaga.DistintaBases.Count = 0 Then
                'errore
                DDTCliente_Riga_Item.Prodotto.DescrArt = Traduci("Attenzione !!", 98, True, True, False) & " " & RigaOrdine.Prodotto.Art & " non possiede distinta base"
                DDTCliente_Righe.Add(DDTCliente_Riga_Item)
                OLD_AggiungiRigaDaRigaOrdinePerLavorazione = 0
                Exit Function
            End If

            '#richiamo la funzione ricorsiva che esegue l'esplosione
            OLD_AggiungiRigaDaRigaOrdinePerLavorazione_Ricorsivo(mMaga, Ordine, RigaOrdine, QtaCons, EsplodiDistinta, 1)

        Catch ex As Exception
            OLD_AggiungiRigaDaRigaOrdinePerLavorazione = 212
            Exit Function
        End Try
        OLD_AggiungiRigaDaRigaOrdinePerLavorazione = 0
    End Function

End Class
