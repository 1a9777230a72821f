' Supplier-invoice logic that builds the FROM/JOIN clause used for loading, validates the header
' and each detail row before saving, and fills the invoice with rows taken from customer-order
' lines or from unbilled supplier transport documents. Both validation methods clear the inherited
' ValidateOnError flag and ValidateError text on entry. They raise each failed check through
' ErroreValidazione and return ERROR when the flag is set at their checkpoints, so several
' messages can collect before one result. ImportaOrdini saves the touched orders and this invoice
' inside one DBClass transaction, which is committed only when the summed error code is zero.
' ImportaDDT marks each imported transport document as invoiced and then saves this invoice.
Imports ClsB_Base
Imports ClsB_Base.Enumerations
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.ConnClient

Partial Public Class FatturaFornitore
    Inherits Documenti

#Region " Variabili "

#End Region

#Region " Data access "

    ''' <summary>
    ''' Starts from the bare table name and passes the growing join text through
    ''' ComponiFromJoin_TestLinkTable_Master once per linked table. AN_ANAG joins on TF_FORN, the
    ''' TA_ tables on their codes, MC_TMOV on TF_RIFMOVCONT and FF_TOTSCAD on TF_NUMERO. FROM is
    ''' prefixed only at the end, so no helper call sees it.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim SQL As String

        SQL = Table

        SQL = Me.ComponiFromJoin_TestLinkTable_Master(SQL, "AN_ANAG", Table & ".TF_FORN = AN_ANAG.AN_COD")
        SQL = Me.ComponiFromJoin_TestLinkTable_Master(SQL, "TA_PROGETTI", Table & ".TF_PROGETTO = TA_PROGETTI.TA_COD")
        SQL = Me.ComponiFromJoin_TestLinkTable_Master(SQL, "TA_ESENZ", Table & ".TF_ESENZ = TA_ESENZ.TA_COD")
        SQL = Me.ComponiFromJoin_TestLinkTable_Master(SQL, "TA_PAGAM", Table & ".TF_PAGAM = TA_PAGAM.TA_COD")
        SQL = Me.ComponiFromJoin_TestLinkTable_Master(SQL, "MC_TMOV", Table & ".TF_RIFMOVCONT = MC_TMOV.TM_NUMERO")
        SQL = Me.ComponiFromJoin_TestLinkTable_Master(SQL, "FF_TOTSCAD", Table & ".TF_NUMERO = FF_TOTSCAD.TF_NUMERO")

        SQL = "FROM " & SQL

        Return SQL
    End Function

    ''' <summary>
    ''' Returns True when another record with the same type and supplier has the same external
    ''' series and number, and its external date falls in the same year as Num_Es.Data. TF_NUMERO
    ''' &lt;&gt; W_Numero excludes the record itself, so re-saving an existing invoice never matches
    ''' itself. Any exception leaves the result False.
    ''' </summary>
    Public Function Salva_ValidaClasse_FatturaGiaRegistrata() As Boolean
        Dim tbResult As Boolean = False

        Try
            Dim SQL As String
            Dim CriteraSelect As String
            Dim DBReader As DBReader
            Dim BufSQL As String
            Dim BufData_Es As DateTime

            SQL = "SELECT * FROM " & Table

            CriteraSelect = ""
            CriteraSelect = CriteraSelect & " WHERE TF_TIPO = " & DBFunct.CSQL(TipoDocumento, ConvSQL.Text)
            CriteraSelect = CriteraSelect & " AND TF_FORN = " & DBFunct.CSQL(CliForFat, ConvSQL.Text)
            CriteraSelect = CriteraSelect & " AND TF_TIPO_ES = " & DBFunct.CSQL(Num_Es.Serie, ConvSQL.Text)
            CriteraSelect = CriteraSelect & " AND TF_NUMERO_ES = " & DBFunct.CSQL(Num_Es.Numero, ConvSQL.NumericoLungo)
            CriteraSelect = CriteraSelect & " AND TF_NUMERO <> " & DBFunct.CSQL(W_Numero, ConvSQL.NumericoLungo)

            BufSQL = SQL & " " & CriteraSelect

            DBReader = New DBReader(Nothing, Nothing, BufSQL, False, Nothing, True)
            Do While DBReader.Read()
                ' The year is compared in code for each row, so one matching row is enough. For
                ' example, number 45 of the same series dated in two different years is not
                ' reported.
                BufData_Es = CDate(Conv(DBReader.FieldValue("TF_DATAFAT_ES"), VariantType.Date, ""))

                If Num_Es.Data.Year = BufData_Es.Year Then
                    tbResult = True
                End If
            Loop
            DBReader.Close()
            DBReader = Nothing
        Catch ex As Exception

        End Try

        Return tbResult
    End Function

    ''' <summary>
    ''' Header validation in two phases. The date, IBAN and agreed-due-date checks return ERROR at
    ''' once if any failed or if IsUpdatable(False) refuses the record. The later duplicate,
    ''' protocol, payment, date-window, supplier and cash-VAT checks all run before a single ERROR
    ''' return. When nothing fails, the default 0 held by result is returned.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        Dim result As Integer

        ValidateOnError = False
        ValidateError = ""

        ValidaDocumenti()

        If DataReg < Num_Es.Data Then
            ErroreValidazione("Data Registrazione precedente a Data Documento", "")
        End If

        ' The upper bound is the last day of the document's month plus 15. A document dated the
        ' 10th of a 31-day month may be registered up to day 31 + 15, which is the 15th of the
        ' next month.
        If DataReg > UltimoDelMese(Num_Es.Data.Month, Num_Es.Data.Year).AddDays(15) Then
            ErroreValidazione("Le fatture devono essere registrate entro il giorno 15 del mese successivo alla data del documento", "")
        End If

        If Not ControllaIBAN(BancaAppoggio.IBAN) Then
            ErroreValidazione("Cod.IBAN non corretto (non deve contenere spazi)", "")
        End If

        ' When Gea classifies the upper-cased payment code as agreed terms, at least one entry in
        ' Documenti_Scadenze is required.
        If Gea.IsPagamentoComeConvenuto(UCase(Pagam)) Then
            If Documenti_Scadenze.Count < 1 Then
                ErroreValidazione("Inserire Scadenze concordate (Date Scadenza e Importi)", "")
            End If
        End If

        '*** OPERAZIONI PRE-VALIDAZIONE

        If ValidateOnError Then
            ' Stops before the database-dependent checks when the basic checks have already
            ' failed.
            Return DBClass.SalvaValidateResult.ERROR    'return KO
        End If

        ' A refusal from IsUpdatable(False) also ends validation with ERROR, without adding a
        ' message here.
        If Not IsUpdatable(False) Then
            Return DBClass.SalvaValidateResult.ERROR    'return KO
        End If

        '*** VALIDAZIONI

        If Salva_ValidaClasse_FatturaGiaRegistrata() Then
            ErroreValidazione("Documento già presente", "")
        End If

        ' The supplier record is loaded once and reused by the series choice, the supplier checks
        ' and the cash-VAT check below.
        Dim AnFor As Anag = Gea.GetAnag(Me.CliForFat)

        '07/09/2011-nuovo!
        If Exist = False Then
            ' Protocol checks run only for a record that does not exist yet. The series starts as
            ' FF. A series on the invoice type replaces it. Then the services or goods setting for
            ' IntraCom or ExtraCom suppliers may replace that, and the reverse-charge setting,
            ' applied last, wins over all. Each replacement is H plus the setting, and applies
            ' only when the setting is non-empty.
            Dim Serie As String = "FF"
            Dim TipFat As TipoFatture = Gea.GetTipoFat(Me.TipoDocumento)

            If Conv(TipFat.Serie, VariantType.String, "") <> "" Then
                'SE IN TIPI FATTURE è DEFINITA UNA SERIE, ALLORA UTILIZZO QUELLA
                Serie = "H" & TipFat.Serie
            End If

            If FattServizi Then
                If AnFor.Ites = GEA_AnagraficaITES.IntraCom Then
                    If Conv(Gea.GBL_SERIEPROTACQINTRA_SERVIZI, VariantType.String, "") <> "" Then
                        Serie = "H" & Gea.GBL_SERIEPROTACQINTRA_SERVIZI
                    End If
                ElseIf AnFor.Ites = GEA_AnagraficaITES.ExtraCom Then
                    If Conv(Gea.GBL_SERIEPROTACQEXTRA_SERVIZI, VariantType.String, "") <> "" Then
                        Serie = "H" & Gea.GBL_SERIEPROTACQEXTRA_SERVIZI
                    End If
                End If
            Else
                If AnFor.Ites = GEA_AnagraficaITES.IntraCom Then
                    If Conv(Gea.GBL_SERIEPROTACQINTRA_BENI, VariantType.String, "") <> "" Then
                        Serie = "H" & Gea.GBL_SERIEPROTACQINTRA_BENI
                    End If
                ElseIf AnFor.Ites = GEA_AnagraficaITES.ExtraCom Then
                    If Conv(Gea.GBL_SERIEPROTACQEXTRA_BENI, VariantType.String, "") <> "" Then
                        Serie = "H" & Gea.GBL_SERIEPROTACQEXTRA_BENI
                    End If
                End If
            End If

            If Me.FattReverseCharge Then
                If Conv(Gea.GBL_SERIEPROT_REVERSE_CHARGE, VariantType.String, "") <> "" Then
                    Serie = "H" & Gea.GBL_SERIEPROT_REVERSE_CHARGE
                End If
            End If

            ' Reads the value the progressive table TA_PRGEST holds for this series and
            ' registration year, passing False. AssegnaProgr passes True to the same routine and
            ' stores the result as the document number.
            Dim NumProtSuggerito As Long = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", Serie, False, Year(Me.DataReg), 0)

            ' A suggested number of 1 or less has no earlier protocol to check, so both accounting
            ' queries are skipped.
            If NumProtSuggerito > 1 Then
                Dim PregSerie As String = ""
                ' The accounting side keeps one letter as the protocol type: the second character
                ' after H, so HX gives X. For the default FF, the type stays empty.
                If Mid(Serie, 1, 1) = "H" Then
                    PregSerie = Mid(Serie, 2, 1)
                End If
                '07/09/2011 - verifica situazione della contabilità.
                ' Verifico che nella contabilità esista almeno una registrazione protocollata il cui numero protocollo sia precedente a quello che dovrebbe 
                ' essere assegnato partendo dal progressivo presente nella tabella gestionale

                Try
                    Dim TestSQL As String
                    Dim TestCriteraSelect As String
                    Dim TestDBReader As DBReader
                    Dim BufSQL As String

                    TestSQL = "SELECT * FROM MC_TMOV "

                    TestCriteraSelect = ""
                    ' Movements are limited to the supplier-invoice causal range from the settings
                    ' and to protocol dates in the registration year, passed as day/month/year
                    ' text for the DataOra conversion.
                    TestCriteraSelect = TestCriteraSelect & " WHERE TM_CAUSALE >= " & DBFunct.CSQL(Gea.GetGBL_PRIMACAUSCONTFATTFOR(), ConvSQL.Text)
                    TestCriteraSelect = TestCriteraSelect & " AND TM_CAUSALE <= " & DBFunct.CSQL(Gea.GetGBL_ULTIMACAUSCONTFATTFOR(), ConvSQL.Text)
                    TestCriteraSelect = TestCriteraSelect & " AND TM_DATAPROT >= " & DBFunct.CSQL("01/01/" & Year(Me.DataReg), ConvSQL.DataOra)
                    TestCriteraSelect = TestCriteraSelect & " AND TM_DATAPROT <= " & DBFunct.CSQL("31/12/" & Year(Me.DataReg), ConvSQL.DataOra)

                    TestCriteraSelect = TestCriteraSelect & " AND TM_TIPOPROT = " & DBFunct.CSQL(PregSerie, ConvSQL.Text)
                    ' Looks for the number just before the suggested one. For example, a suggested
                    ' 120 requires a movement of the same type with protocol 119 in that year;
                    ' otherwise the error below is raised.
                    TestCriteraSelect = TestCriteraSelect & " AND TM_NUMPROT = " & DBFunct.CSQL(NumProtSuggerito - 1, ConvSQL.NumericoLungo)

                    BufSQL = TestSQL & " " & TestCriteraSelect

                    TestDBReader = New DBReader(Nothing, Nothing, BufSQL, False, Nothing, True)
                    If TestDBReader.Read() Then
                        'LA REGISTRAZIONE ESISTE!!! OK
                    Else
                        ' Any exception in this query skips the check silently, and validation
                        ' goes on.
                        Me.ErroreValidazione("Nessuna registrazione contabile con numero protocollo precedente" & _
                                " a quello che dovrebbe essere assegnato (" + Conv(NumProtSuggerito, VariantType.String, "") + ")", "")

                    End If
                    TestDBReader.Close()
                    TestDBReader = Nothing
                Catch ex As Exception

                End Try

                '07/09/2011 - verifica situazione della contabilità.
                ' Verifico che nella contabilità se esista già una registrazione protocollata esattamente il numero che dovrebbe essere assegnato

                Try
                    Dim TestSQL As String
                    Dim TestCriteraSelect As String
                    Dim TestDBReader As DBReader
                    Dim BufSQL As String

                    TestSQL = "SELECT * FROM MC_TMOV "

                    TestCriteraSelect = ""
                    TestCriteraSelect = TestCriteraSelect & " WHERE TM_CAUSALE >= " & DBFunct.CSQL(Gea.GetGBL_PRIMACAUSCONTFATTFOR(), ConvSQL.Text)
                    TestCriteraSelect = TestCriteraSelect & " AND TM_CAUSALE <= " & DBFunct.CSQL(Gea.GetGBL_ULTIMACAUSCONTFATTFOR(), ConvSQL.Text)
                    TestCriteraSelect = TestCriteraSelect & " AND TM_DATAPROT >= " & DBFunct.CSQL("01/01/" & Year(Me.DataReg), ConvSQL.DataOra)
                    TestCriteraSelect = TestCriteraSelect & " AND TM_DATAPROT <= " & DBFunct.CSQL("31/12/" & Year(Me.DataReg), ConvSQL.DataOra)

                    TestCriteraSelect = TestCriteraSelect & " AND TM_TIPOPROT = " & DBFunct.CSQL(PregSerie, ConvSQL.Text)
                    ' Same filters as above, but with the suggested number itself. A match means
                    ' the number is already used, and the message quotes that movement's
                    ' TM_NUMERO.
                    TestCriteraSelect = TestCriteraSelect & " AND TM_NUMPROT = " & DBFunct.CSQL(NumProtSuggerito, ConvSQL.NumericoLungo)

                    BufSQL = TestSQL & " " & TestCriteraSelect

                    TestDBReader = New DBReader(Nothing, Nothing, BufSQL, False, Nothing, True)
                    If TestDBReader.Read() = True Then
                        'ESISTE GIA' la registrazione
                        ErroreValidazione("Esiste già una registrazione contabile con numero protocollo uguale a quello che sarà assegnato (ID " + Conv(TestDBReader.FieldValue("TM_NUMERO"), VariantType.String, "") + ")", "")
                    End If
                    TestDBReader.Close()
                    TestDBReader = Nothing
                Catch ex As Exception

                End Try


            End If

        End If

        ' With the paid or offset payment codes from the settings, nothing more is checked.
        ' Otherwise an advance covering the whole total is refused. The AnticipoPagato > 0 term
        ' keeps an invoice with zero total and no advance from failing. For example, total 500
        ' with advance 500 fails, while 499.99 passes.
        If Pagam = Gea.GetGBL_PAGAM_PAGATO() Or Pagam = Gea.GetGBL_PAGAM_ACOMPENSAZIONE() Then
            'vanno bene così
        Else
            If AnticipoPagato >= TotFat And AnticipoPagato > 0 Then
                ErroreValidazione("Pagamento non conforme (usare causale 'PAGATO' oppure togliere 'Anticipo pagato')", "")
            End If
        End If

        ' Registration dates before the fixed lower limit written in the code are rejected.
        If DataReg < Conv("01/01/2001", VariantType.Date, "") Then
            ErroreValidazione("Data Registrazione non valida", "")
        End If

        ' A positive maximum-days setting closes editing: registration date plus that many days
        ' must not be before now. For example, a limit of 30 and a registration 40 days ago fails.
        ' Zero or a negative value disables the check.
        If Gea.GetGBL_MAXGGMODFATTFORN() > 0 Then
            If DataReg.AddDays(Gea.GetGBL_MAXGGMODFATTFORN()) < Now Then
                ErroreValidazione("Non è possibile modificare i documenti con data registrazione inferiore a " & Gea.GetGBL_MAXGGMODFATTFORN() & " giorni.", "")
            End If
        End If

        If CliForFat = "" Then
            ErroreValidazione("Fornitore mancante", "")
        Else
            ' Supplier-role, active-state and completeness checks apply only when the causal
            ' equals the purchase causal from the settings.
            If Causale = Gea.GetGBL_CAUSALI_ACQUISTO() Then
                If Not AnFor.Fornitore Then
                    ErroreValidazione("Fornitore non valido (l'anagrafica selezionata non risulta essere fornitore)", "")
                End If
                If AnFor.NonAttivo Then
                    ErroreValidazione("Anagrafica Cliente/Fornitore non Attiva", "")
                End If
                If Not AnFor.IsValidate() Then ' teniamo conto dentro *TogliSempreDaSpesometro*
                    ' Incomplete supplier data becomes an error only when TogliSempreDaSpesometro
                    ' is not set on this invoice.
                    If Not TogliSempreDaSpesometro Then
                        ErroreValidazione("Dati Fornitore incompleti. Occorre accedere alla sua scheda anagrafica e completarne l'inserimento." & vbCrLf & _
                                          "Qualora non fossero completi si potrebbe incorrere nello scarto dei flussi", "")
                    End If
                End If
            End If
        End If

        ' A zero external number counts as missing.
        If Num_Es.Numero = 0 Then
            ErroreValidazione("Numero Documento mancante", "")
        End If

        If Me.IVAxCassa Then
            ' Cash-basis VAT is refused for IntraCom and ExtraCom suppliers.
            If AnFor.Ites = GEA_AnagraficaITES.IntraCom Or AnFor.Ites = GEA_AnagraficaITES.ExtraCom Then
                ErroreValidazione("Disabilitare IVA x Cassa per fatture estere", "")
            End If
        End If

        '*** OPERAZIONI POST-VALIDAZIONE

        If ValidateOnError Then
            Return DBClass.SalvaValidateResult.ERROR    'return KO
        End If

        Return result
    End Function

    ''' <summary>
    ''' Row validation for one detail table. For the rows table, the row is the passed object, or
    ''' the item at Riga in FattureFornitore_Righe when no object is passed and Riga is positive.
    ''' Any other table name gets no checks and returns 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        Dim OBJRiga As FattureFornitore_Riga

        Dim result As Integer
        Dim ArtEsenz As Esenzione, PercIva As Single

        ValidateOnError = False
        ValidateError = ""

        ' Kept on the instance, so it stays set to the last table validated.
        CurrentTableDatails = Tabella
        Select Case CurrentTableDatails
            Case Table_Details_Righe
                OBJRiga = CurrentObject

                If CurrentObject Is Nothing And Riga > 0 Then
                    OBJRiga = FattureFornitore_Righe.Item(Riga)
                End If

                'ATTENZIONE!!
                'in caso di gestione con tagli/colori occorre testare 
                'il dettaglio che in effetti contiene le singole taglie
                'In caso di griglia occorrerebbe fare il test su tutta la griglia

                If InStr(OBJRiga.Prodotto.Note, Gea.CONST_NONATTIVO) > 0 Then
                    ' A product counts as inactive when Gea.CONST_NONATTIVO appears anywhere in
                    ' its notes.
                    ErroreValidazione("Articolo non Attivo", "")
                End If

                ' When the article's exemption code carries a non-zero VAT rate, the row rate must
                ' equal it. A row rate of 0 is first replaced by the ordinary rate from the
                ' settings. For example, exemption rate 10, row rate 0 and ordinary rate 22 give
                ' 22 against 10, which is an error.
                If Conv(OBJRiga.Prodotto.Iva.Esenz, VariantType.String, "") <> "" Then
                    ArtEsenz = Gea.GetEsenz(OBJRiga.Prodotto.Iva.Esenz)
                    If ArtEsenz.PercIVA <> 0 Then
                        PercIva = OBJRiga.Prodotto.Iva.PercIVA
                        If PercIva = 0 Then
                            PercIva = Gea.GetGBL_IVAORD()
                        End If
                        If ArtEsenz.PercIVA <> PercIva Then
                            ErroreValidazione("Percentuale IVA incongruente con codice di esenzione/raggruppamento", "")
                        End If
                    End If
                End If

                ' With sizes and colours enabled, a row with an article and a positive quantity
                ' whose Qta_TC text equals that quantity, such as 5 and "5", is suspected of an
                ' unloaded grid. The warning is raised only if Maga reports that the article has
                ' sizes and colours.
                If Gea.GetGBL_TAGLIECOLORI() Then
                    Dim bufArt As String = Conv(OBJRiga.Prodotto.Art, VariantType.String, "")
                    If (bufArt <> "") Then
                        Dim bufQTA As Double = Conv(OBJRiga.Prodotto.Qta.Qta, VariantType.Double, "")
                        If Conv(bufQTA, VariantType.Double, "") > 0 Then
                            If Conv(OBJRiga.Prodotto.Qta.Qta_TC, VariantType.String, "") = CStr(bufQTA) Then
                                Dim Mag As New Maga(bufArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                                If Mag.HasTaglieColori() Then
                                    ErroreValidazione("La griglia Quantità potrebbe non essere stata caricata", "")
                                End If
                            End If
                        End If
                    End If
                End If

        End Select

        '*** OPERAZIONI PRE-VALIDAZIONE

        If ValidateOnError Then
            ' Any row error returns ERROR; otherwise the default 0 in result is returned.
            Return DBClass.SalvaValidateResult.ERROR    'return KO
        End If

        Return result
    End Function

    '20/02/2012 - modificata gestione n. protocollo su autoimport ordini fornitori

    Private Function AssegnaProgr() As String

        ' Passes True for the FG series and registration year, stores the value in W_Numero, and
        ' returns it converted to String.
        W_Numero = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "FG", True, Me.DataReg.Year, 0)
        Return W_Numero
    End Function

    ''' <summary>
    ''' Entries are grouped by NumDoc. When NumDoc changes, the previously loaded order is saved and
    ''' the next one is loaded on the shared connection, so consecutive entries for one order update
    ''' it in memory before a single save. If an order number shows up again after another one, that
    ''' order is reloaded and saved again.
    ''' </summary>
    Public Function ImportaOrdini(ByVal ListaArticoli As Collection) As Integer
        DBCLASS_ULTERR = 0

        Dim DBC_Front As New DBClass

        ' The transaction is opened before any load, and SetTransactionObject binds this invoice
        ' to it, so the orders' saves and this invoice's final save are committed or rolled back
        ' together.
        DBC_Front.BeginTrans()
        SetTransactionObject(DBC_Front)

        Try

            Dim FatturaForn As New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)  '07/09/2011 - cambiato con OrdineClienti
            Dim NumDocCorrente As Long = 0
            Dim NumDoc As Long
            Dim ProgrDoc As Long
            Dim CodArt As String
            Dim VarArt As String
            Dim QtaCons As New GEA_Quantita
            Dim Articolo As GEA_ListaArticoli_DaDocumenti

            '18/11/2011 - aggiunto per evitare problemi
            For Each Articolo In ListaArticoli
                NumDoc = Articolo.NumDoc
                ProgrDoc = Articolo.ProgrDoc
                CodArt = Articolo.CodArt
                VarArt = Articolo.Var
                QtaCons = New GEA_Quantita
                QtaCons = Articolo.QTA

                ' A NumDocCorrente of 0 means no order is loaded yet, so the first entry only
                ' loads.
                If Not NumDocCorrente = NumDoc Then
                    If NumDocCorrente <> 0 Then
                        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, FatturaForn.Salva(True, Nothing, Nothing, 0, True))
                    End If
                    FatturaForn = New OrdineClienti(NumDoc, True, Nothing, DBC_Front, Nothing, Nothing)
                    NumDocCorrente = NumDoc
                End If

                Dim Riga_Prod As OrdiniCliente_Riga
                Dim RgFatt As New Collection
                Dim NumRiga As Integer = 0
                ' Lines are counted from 1 to reach position ProgrDoc, so ProgrDoc 3 targets the
                ' third line. A row is added only if that line's article and variant also match
                ' the entry, and QtaCons is summed into the line only if the add succeeded. Every
                ' line is copied into RgFatt, which then replaces the order's line collection.
                For Each Riga_Prod In FatturaForn.OrdiniCliente_Righe
                    NumRiga = NumRiga + 1
                    If NumRiga = ProgrDoc Then
                        If Conv(Riga_Prod.Prodotto.Art, VariantType.String, "") = Conv(Articolo.CodArt, VariantType.String, "") Then
                            If Conv(Riga_Prod.Prodotto.Var, VariantType.String, "") = Conv(Articolo.Var, VariantType.String, "") Then
                                If AggiungiRigaDaRigaOrdine(FatturaForn, Riga_Prod, QtaCons) = ErrInt.NoErr Then
                                    Riga_Prod.QtaCons = Gea.GEAQTA_Somma(Riga_Prod.QtaCons, QtaCons)
                                End If
                            End If
                        End If
                    End If
                    RgFatt.Add(Riga_Prod)

                Next Riga_Prod

                FatturaForn.OrdiniCliente_Righe = RgFatt

            Next Articolo

            ' Saves the last order, which the loop leaves unsaved.
            If NumDocCorrente <> 0 Then
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, FatturaForn.Salva(True, Nothing, Nothing, 0, True))
            End If

        Catch ex As Exception
            ' Any exception sets a generic error code, so the transaction below is rolled back,
            ' and Errore reports the failure.
            DBCLASS_ULTERR = ErrInt.Generic
            Dim MyErr As New Errore
            MyErr.UnExpectedError(1, "Importazione Ordini fallita", Nothing, True, False)
        End Try

        ' This invoice is saved even when the loop failed. Salva starts again from 0, so the errors
        ' met above are joined with its own; DBCLASS_ULTERR then decides between rollback and commit.
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Salva(True, Nothing, Nothing, 0, True))

        If DBCLASS_ULTERR > 0 Then
            DBC_Front.Rollback()
        Else
            DBC_Front.Commit()
        End If

        ' The connection is closed on both paths. A returned 0 means everything was committed.
        DBC_Front.Close()

        Return DBCLASS_ULTERR

    End Function

    ''' <summary>
    ''' Returns ErrInt.DbInsertFailed if building or adding the row throws, otherwise ErrInt.NoErr.
    ''' The row references the order and carries no DDT reference.
    ''' </summary>
    Public Function AggiungiRigaDaRigaOrdine(ByVal Ordine As OrdineClienti, ByVal RigaOrdine As OrdiniCliente_Riga, ByVal QtaCons As GEA_Quantita) As Long

        Try
            Dim newRigaEntr As New FattureFornitore_Riga

            newRigaEntr.SetDefault()

            newRigaEntr.Prodotto = RigaOrdine.Prodotto '10/02/2012
            ' The product is taken from the order line, then Gea recomputes its quantities and
            ' container quantities from QtaCons for a partial import.
            newRigaEntr.Prodotto = Gea.RigaProdotto_CopiaQta_CalcoloQtaContenitoriPerImportParziali(newRigaEntr.Prodotto, QtaCons)


            newRigaEntr.Dipendente = ""
            newRigaEntr.NonStampaPrezzo = False
            newRigaEntr.RifRicFisc = 0
            ' The row keeps only the order number as its source. DDT fields are zeroed and the
            ' bill reference is empty apart from today's date.
            newRigaEntr.NumOrd = Ordine.Numero '07/09/2011
            newRigaEntr.NumDDT = 0
            newRigaEntr.ProgrDDT = 0
            newRigaEntr.RifBol.Tipo = ""
            newRigaEntr.RifBol.Num = 0
            newRigaEntr.RifBol.TipoBolExt = ""
            newRigaEntr.RifBol.Data = Now.Date

            ' The row goes into this invoice's rows, not into the order passed in.
            FattureFornitore_Righe.Add(newRigaEntr)

        Catch ex As Exception
            Return ErrInt.DbInsertFailed
        End Try

        Return ErrInt.NoErr

    End Function

    ''' <summary>
    ''' Imports rows from this supplier's unbilled transport documents of the DDT type from the
    ''' settings, dated up to the document date, then saves this invoice. With SoloDDT -1 outside
    ''' web projects, the user chooses when there is more than one candidate; a positive value
    ''' limits the import to that TF_NUMERO. Returns W_Numero on success or cancel, and 0 if the
    ''' final save reports errors.
    ''' </summary>
    Public Function ImportaDDT(Optional ByVal SoloDDT As Long = -1) As Long
        '01/09/2011- modificato
        'gestione mese/anno
        Dim DataDa As DateTime = Conv("01/" & Num_Es.Data.Month _
                                & "/" & Num_Es.Data.Year, VariantType.Empty, "")

        Dim DataA As DateTime = Num_Es.Data

        Dim SQL As String
        Dim CriteraSelect As String
        Dim DBReader As DBReader
        Dim BufSQL As String

        Dim Riga_Ddt As FattureFornitore_Riga

        ' SELECT DEL DDT a seconda di vari criteri
        SQL = "SELECT * FROM " & Table

        CriteraSelect = ""
        CriteraSelect = CriteraSelect & " WHERE TF_FORN = " & DBFunct.CSQL(CliForFat, ConvSQL.Text)
        CriteraSelect = CriteraSelect & " AND TF_TIPO = " & DBFunct.CSQL(Gea.GetGBL_TIPOFATTURA_DDTFORN(), ConvSQL.Text)
        CriteraSelect = CriteraSelect & " AND TF_FATTURATA = " & DBFunct.CSQL(False, ConvSQL.Logico)
        CriteraSelect = CriteraSelect & " AND TF_DATAFAT_ES <= " & DBFunct.CSQL(DataA, ConvSQL.DataOra)   '20/02/2012 - da data a data

        If SoloDDT = -1 And Not IsWebProject() Then
            'vado a vedere se c'è più di un ddt.

            Dim rifPrima As String = ""

            Dim j As Integer = 0
            Dim PercPrima As String = ""
            ' The prompt offers T for all, then one line per candidate: internal number, DDT
            ' number and date. The user answers with the internal number.
            PercPrima = "Inserire il Documento di Trasporto da importare." & vbCrLf
            PercPrima = PercPrima & "T - Tutti" & vbCrLf


            BufSQL = SQL & " " & CriteraSelect
            DBReader = New DBReader(Nothing, Nothing, BufSQL, False, Nothing, True)
            Do While DBReader.Read()
                rifPrima = ""

                rifPrima = rifPrima + Conv(DBReader.FieldValue("TF_NUMERO"), VariantType.String, "") + " - "
                rifPrima = rifPrima + "DDT N." + Conv(DBReader.FieldValue("TF_NUMERO_ES"), VariantType.String, "") + " del " + Conv(DBReader.FieldValue("TF_DATAFAT_ES"), VariantType.String, "")

                PercPrima = PercPrima & rifPrima & vbCrLf

                j = j + 1
            Loop
            DBReader.Close()
            DBReader = Nothing

            ' With one candidate or none, no choice is asked.
            If j > 1 Then
                Dim PercRisp As String
                PercRisp = ClsB_Base.GlobalF35.Wpf_InputBox(PercPrima, "Importa Documenti di Trasporto", "T", False)
                ' An empty answer cancels: nothing is imported or saved.
                If PercRisp = "" Then
                    Return W_Numero
                End If
                ' Only an answer that converts to a positive number narrows the import. Otherwise
                ' SoloDDT stays -1 and every candidate is imported.
                If Conv(PercRisp, VariantType.Long, "") > 0 Then
                    SoloDDT = Conv(PercRisp, VariantType.Long, "")
                End If
            End If
        End If

        If SoloDDT > 0 Then
            CriteraSelect = CriteraSelect & " AND TF_NUMERO = " & DBFunct.CSQL(SoloDDT, ConvSQL.NumericoLungo)
        End If

        BufSQL = SQL & " " & CriteraSelect
        DBReader = New DBReader(Nothing, Nothing, BufSQL, False, Nothing, True)

        Do While DBReader.Read()
            Dim NumFatt As Long
            NumFatt = Conv(DBReader.FieldValue("TF_NUMERO"), VariantType.Long, "")

            ' An exception skips this DDT without adding its rows, and the next DDT is still
            ' processed.
            Try
                Dim DDT As New FatturaFornitore(NumFatt, True, Nothing, Nothing, False, Nothing, Nothing, Nothing)
                Dim RigheDDT As New Collection

                For Each Riga_Ddt In DDT.FattureFornitore_Righe
                    ' Each copied row points back to its source document's internal number and
                    ' external series, number and date.
                    Riga_Ddt.NumDDT = DDT.Numero
                    Riga_Ddt.ProgrDDT = 0
                    Riga_Ddt.RifBol.Tipo = DDT.Num_Es.Serie
                    Riga_Ddt.RifBol.Num = DDT.Num_Es.Numero
                    Riga_Ddt.RifBol.Data = DDT.Num_Es.Data

                    RigheDDT.Add(Riga_Ddt)
                Next Riga_Ddt

                ' The source is marked invoiced and saved before its rows are copied into this
                ' invoice.
                DDT.Fatturata = True
                DDT.Salva(True, Nothing, Nothing, 0, False)

                For Each Riga_Ddt In RigheDDT
                    FattureFornitore_Righe.Add(Riga_Ddt)
                Next Riga_Ddt

            Catch
            End Try

        Loop
        DBReader.Close()
        DBReader = Nothing

        'riporto in scrittura il mio documento
        If Me.Salva(True, Nothing, Nothing, 0, True) > 0 Then
            Return 0
        Else
            Return W_Numero
        End If

    End Function

#End Region

End Class
