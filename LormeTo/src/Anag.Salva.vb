' Saves, validates and deletes Anag records, builds the FROM clause used to read them, and formats
' sales/purchase totals for a record. Salva fills in derived fields, runs the base save between
' Salva_Start and Salva_Stop, and after a clean save clears cached copies of the record and writes
' its customer and supplier accounts through Conti. The overrides Salva_SettaProprietaClasse and
' Salva_ValidaClasse supply the base class with the pre-save defaults and the rule checks. Errors
' build up in DBCLASS_ULTERR through SommaErrore, so a later step never clears an earlier failure.
' Elimina can refuse deletion while documents still point at the code.
Option Strict Off

Imports ClsB_Base
Imports ClsB_Base.Global

Partial Public Class Anag
    Inherits DBClass


    ''' <summary>
    ''' CFROM is passed through every call, so each join is built onto the string returned by the
    ''' previous one. AN_ANAG is joined to itself five times under separate aliases, because one row
    ''' points to five other rows of the same table. For example, AN_ANAG_FI matches
    ''' Table.AN_FILIALE to AN_ANAG_FI.AN_COD. TA_PAGAM is joined twice, the second time as
    ''' TA_PAGAM_F for AN_PAGAM_F. The "FROM " prefix is added only at the end, after all joins.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim CFROM As String
        CFROM = Table
        'FILIALE/CAPOAREA/AGENTE/SUBAGENTE/VETTORE
        CFROM = ComponiFromJoin_TestLinkTable_Master(CFROM, "AN_ANAG AS AN_ANAG_FI", Table & ".AN_FILIALE = AN_ANAG_FI.AN_COD")
        CFROM = ComponiFromJoin_TestLinkTable_Master(CFROM, "AN_ANAG AS AN_ANAG_CA", Table & ".AN_CAPOAREA = AN_ANAG_CA.AN_COD")
        CFROM = ComponiFromJoin_TestLinkTable_Master(CFROM, "AN_ANAG AS AN_ANAG_AG", Table & ".AN_AGENTE = AN_ANAG_AG.AN_COD")
        CFROM = ComponiFromJoin_TestLinkTable_Master(CFROM, "AN_ANAG AS AN_ANAG_SUB", Table & ".AN_SUBAGENTE = AN_ANAG_SUB.AN_COD")
        CFROM = ComponiFromJoin_TestLinkTable_Master(CFROM, "AN_ANAG AS AN_ANAG_VE", Table & ".AN_VETTORE = AN_ANAG_VE.AN_COD")
        'CONTO CORRENTE/ESENZIONE
        CFROM = ComponiFromJoin_TestLinkTable_Master(CFROM, "TA_CONTOCORRENTE", Table & ".AN_CONTOCORRENTE = TA_CONTOCORRENTE.TA_COD")
        CFROM = ComponiFromJoin_TestLinkTable_Master(CFROM, "TA_ESENZ", Table & ".AN_ESENZ = TA_ESENZ.TA_COD")
        CFROM = ComponiFromJoin_TestLinkTable_Master(CFROM, "TA_PAGAM", Table & ".AN_PAGAM = TA_PAGAM.TA_COD")
        CFROM = ComponiFromJoin_TestLinkTable_Master(CFROM, "TA_PAGAM AS TA_PAGAM_F", Table & ".AN_PAGAM_F = TA_PAGAM_F.TA_COD")
        CFROM = "FROM " & CFROM
        Return CFROM
    End Function

    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True, _
                                    Optional ByVal DBM As DBMaster = Nothing, _
                                    Optional ByVal LabelValidate As Object = Nothing, _
                                    Optional ByVal CodInput As String = "", _
                                    Optional ByVal SaveDetails As Boolean = False) As Integer
        ' A non-empty CodInput replaces the current code. An empty one keeps _Codice, which may
        ' still be empty or "*INS*" and then gets a new number in Salva_SettaProprietaClasse.
        If CodInput <> "" Then
            _Codice = CodInput
        End If
        ' Settore and DimensioniAtt are derived from both business-name lines joined together plus
        ' the fiscal code, and only when they are empty. Salva_ValidaClasse rejects the record if
        ' either one is still empty.
        If Conv(Settore, VariantType.String) = "" Then
            Settore = SetSettoreEDescrAttFromRagSoc(DatiAnag.RagSoc & DatiAnag.RagSoc2, CodFiscale, FornDiServizi_F)
        End If
        If DimensioniAtt = "" Then
            DimensioniAtt = SetDimensioniFromRagSoc(DatiAnag.RagSoc & DatiAnag.RagSoc2, CodFiscale)
        End If
        ' The global record counter goes up only for records that do not exist yet, so re-saving
        ' an existing record leaves it unchanged.
        If Exist = False Then
            GBL_TOTALI_NUMANAG = GBL_TOTALI_NUMANAG + 1
        End If
        Salva_Start(NoVerify, DBM, LabelValidate)
        ' Alternate addresses and marketing data are written only when SaveDetails is set. Each
        ' result goes through SommaErrore, so a failure in either one keeps DBCLASS_ULTERR
        ' non-zero and skips all the steps below.
        If SaveDetails Then
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveIndAlt(_Codice))
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveMarketing(_Codice))
        End If
        ' After a clean save, every cached copy of this code is dropped: two single-slot caches
        ' (code plus instance) and two lists keyed by GetKeyForClsList. Later lookups then reload
        ' the saved data instead of returning an older instance.
        If DBCLASS_ULTERR = 0 Then
            Try
                'OGGETTI STATICI
                If W_CODAnag = _Codice Then
                    W_CODAnag = ""
                    W_ClsAnag = Nothing
                End If
                If W_CODAnagRead = _Codice Then
                    W_CODAnagRead = ""
                    W_ClsAnagRead = Nothing
                End If
                Dim KeyName As String = GetKeyForClsList(_Codice)
                If GetAnag_List.Contains(KeyName) Then
                    GetAnag_List.Remove(KeyName)
                End If
                If GetAnagRead_List.Contains(KeyName) Then
                    GetAnagRead_List.Remove(KeyName)
                End If
            Catch ex As Exception
                Dim appoggio As String = ""
            End Try
        End If
        If DBCLASS_ULTERR = 0 Then
            'PIANO DI CONTI
            Dim GBL_CONTABILITA As Boolean = GetGBL_CONTABILITA()
            If NonAttivo Then
                GBL_CONTABILITA = False
            End If
            If Conv(PartitaIva, VariantType.String) = "" And Conv(CodFiscale, VariantType.String) = "" Then
                GBL_CONTABILITA = False
            End If
            If GBL_CONTABILITA Then
                Dim CONN As Conti
                ' Customer and supplier are separate flags. A record with both flags set saves two
                ' Conti records, one under ContoCliente and one under ContoFornitore. Each copies
                ' the names, VAT percentage and exemption from this record, and each is built with
                ' Me as its owner.
                If Cliente Then
                    CONN = New Conti(ContoCliente, Me, False, Nothing, Nothing)
                    CONN.NomePagina = NomePagina
                    CONN.Validate = Validate
                    CONN.Descr = DatiAnag.RagSoc
                    CONN.DescrAgg = DatiAnag.RagSoc2
                    CONN.PercIva = PercIva
                    CONN.Esenz = Esenz
                    ' The Conti result is merged into the record's own error. A value of 3 is then
                    ' reported as a chart-of-accounts validation message taken from
                    ' CONN.ValidateError.
                    DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, CONN.Salva(True, Nothing, Nothing, "", False))
                    If DBCLASS_ULTERR = 3 Then
                        ValidateError = "VALIDAZIONE PIANO DEI CONTI" & CRLF
                        ValidateError = ValidateError & "   " & CONN.ValidateError & CRLF
                    ElseIf DBCLASS_ULTERR > 0 Then
                        'ERRORE TECNICO
                    End If
                    ' Each Conti instance is closed straight after its save, whatever the outcome.
                    CONN.Close()
                End If
                If Fornitore Then
                    ' Same sequence as the customer branch, using ContoFornitore.
                    CONN = New Conti(ContoFornitore, Me, False, Nothing, Nothing)
                    CONN.NomePagina = NomePagina
                    CONN.Validate = Validate
                    CONN.Descr = DatiAnag.RagSoc
                    CONN.DescrAgg = DatiAnag.RagSoc2
                    CONN.PercIva = PercIva
                    CONN.Esenz = Esenz
                    DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, CONN.Salva(True, Nothing, Nothing, "", False))
                    If DBCLASS_ULTERR = 3 Then
                        ValidateError = "VALIDAZIONE PIANO DEI CONTI" & CRLF
                        ValidateError = ValidateError & "   " & CONN.ValidateError & CRLF
                    ElseIf DBCLASS_ULTERR > 0 Then
                        'ERRORE TECNICO
                    End If
                    CONN.Close()
                End If
            End If
        End If
        ' Salva_Stop receives the combined error code, and its result is what the caller gets
        ' back.
        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

    Public Overloads Function Elimina(ByVal CodInput As String, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        ' Elimina_Start runs before _Codice is replaced by CodInput.
        Elimina_Start(LabelValidate)
        _Codice = CodInput
        ' The pre-delete checks run only when NoVerify is False; the default True skips them. Four
        ' queries run in turn: sales invoices, transport documents, orders and supplier documents.
        ' The first one that finds a row sets DbDeleteFailed, records a translated message and
        ' returns at once.
        If NoVerify = False Then
            'VERIFICHE PREVENTIVE ALL'ELIMINAZIONE
            Dim Trovato As Boolean = False
            Dim CMDR As DBReader
            Dim CSQLR As String
            Trovato = False
            ' The code counts as in use if it is either the billing or the shipping party. Only
            ' whether a row exists matters, so a single Read decides the result.
            CSQLR = "SELECT TF_CLIFAT FROM FA_TFAT WHERE TF_CLIFAT = " & CSQL(_Codice, ConvSQL.Tipo_Stringa) & " OR TF_CLISPED = " & CSQL(_Codice, ConvSQL.Tipo_Stringa)
            CMDR = New DBReader(Nothing, Nothing, CSQLR, False, Nothing, True)
            If CMDR.Read Then
                Trovato = True
            End If
            CMDR.Close()
            CMDR = Nothing
            If Trovato Then
                DBCLASS_ULTERR = ErrInt.DbDeleteFailed
                ErroreValidazione(Traduci("Cancellazione impossibile. L'anagrafica possiede Fatture."))
                Return DBClassErrore(DBCLASS_ULTERR)
            End If
            Trovato = False
            CSQLR = "SELECT TB_CLIFAT FROM BO_TESTATA WHERE TB_CLIFAT = " & CSQL(_Codice, ConvSQL.Tipo_Stringa) & " OR TB_CLISPED = " & CSQL(_Codice, ConvSQL.Tipo_Stringa)
            CMDR = New DBReader(Nothing, Nothing, CSQLR, False, Nothing, True)
            If CMDR.Read Then
                Trovato = True
            End If
            CMDR.Close()
            CMDR = Nothing
            If Trovato Then
                DBCLASS_ULTERR = ErrInt.DbDeleteFailed
                ErroreValidazione(Traduci("Cancellazione impossibile. L'anagrafica possiede Documenti di Trasporto."))
                Return DBClassErrore(DBCLASS_ULTERR)
            End If
            Trovato = False
            CSQLR = "SELECT TO_CLIFAT FROM OR_TESTATA WHERE TO_CLIFAT = " & CSQL(_Codice, ConvSQL.Tipo_Stringa) & " OR TO_CLISPED = " & CSQL(_Codice, ConvSQL.Tipo_Stringa)
            CMDR = New DBReader(Nothing, Nothing, CSQLR, False, Nothing, True)
            If CMDR.Read Then
                Trovato = True
            End If
            CMDR.Close()
            CMDR = Nothing
            If Trovato Then
                DBCLASS_ULTERR = ErrInt.DbDeleteFailed
                ErroreValidazione(Traduci("Cancellazione impossibile. L'anagrafica possiede Ordini."))
                Return DBClassErrore(DBCLASS_ULTERR)
            End If
            Trovato = False
            ' Supplier documents have only one party column, so only that column is matched here.
            CSQLR = "SELECT TF_FORN FROM FF_TFAT WHERE TF_FORN = " & CSQL(_Codice, ConvSQL.Tipo_Stringa)
            CMDR = New DBReader(Nothing, Nothing, CSQLR, False, Nothing, True)
            If CMDR.Read Then
                Trovato = True
            End If
            CMDR.Close()
            CMDR = Nothing
            If Trovato Then
                DBCLASS_ULTERR = ErrInt.DbDeleteFailed
                ErroreValidazione(Traduci("Cancellazione impossibile. L'anagrafica possiede Documenti Passivi."))
                Return DBClassErrore(DBCLASS_ULTERR)
            End If
        End If
        ' Alternate addresses and marketing rows are removed by default (DeleteDetails is True),
        ' and each result is merged into the error code.
        If DBCLASS_ULTERR = 0 Then
            If DeleteDetails Then
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteIndAlt(_Codice))
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteMarketing(_Codice))
            End If
        End If
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' The full-check flag is cleared first, so the duplicate VAT and fiscal-code lookups and the
    ''' web-service check are skipped. The flag stays False after the call. Only a result of 3
    ''' counts as invalid.
    ''' </summary>
    Public Function IsValidate() As Boolean
        Salva_ValidaClasse_EseguiTuttiControlli = False
        If Salva_ValidaClasse() = 3 Then
            Return False
        End If
        Return True
    End Function

    Protected Overloads Overrides Function Salva_ValidaClasse() As Integer
        ' ValidateOnError is cleared here and tested at the end, so any check in between that
        ' raises it makes the method return ErrInt.NoValidate.
        ValidateOnError = False
        ValidateError = ""
        ' The minimum length applies only when GBL_MINCAR_ANAG is positive. For example, with 5,
        ' the code "123" is rejected.
        If GBL_MINCAR_ANAG > 0 And _Codice.Length < GBL_MINCAR_ANAG Then
            ErroreValidazione("Codice troppo corto. Deve essere lungo almeno " & GBL_MINCAR_ANAG & " caratteri.")
        End If
        DescrizioneOggettoDBClass = "Anagrafica Ditte Codice " & _Codice
        'IMPORTANTE NELL'ORDINE
        If DatiAnag.RagSoc = "" Then
            ErroreValidazione("Ragione Sociale mancante")
        End If
        If DatiAnag.Indi = "" Then
            ErroreValidazione("Indirizzo mancante")
        End If
        If DatiAnag.Com = "" Then
            ErroreValidazione("Comune mancante")
        End If
        ' A record counts as Italian when Naz is empty or its first three letters, uppercased, are
        ' "ITA"; for example, "Italia" gives "ITA". Italian records need a province and Ites set
        ' to Italiana. Any other nation must not use Italiana.
        If Conv(DatiAnag.Naz, VariantType.String) = "" Or Mid(UCase(DatiAnag.Naz), 1, 3) = "ITA" Then
            If DatiAnag.Prov = "" Then
                ErroreValidazione("Provincia mancante")
            End If
            If Ites <> GEA_AnagraficaITES.Italiana Then
                ErroreValidazione("Nazione/Regione Appartenenza incongruenti")
            End If
        Else
            If Ites = GEA_AnagraficaITES.Italiana Then
                ErroreValidazione("Nazione/Regione Appartenenza incongruenti")
            End If
        End If
        ' Italian records need at least one of the fiscal code and the VAT number. Even with a VAT
        ' number present, the fiscal code is still required further down.
        If Ites = GEA_AnagraficaITES.Italiana Then
            If CodFiscale = "" And PartitaIva = "" Then
                ErroreValidazione("Codice Fiscale/Partita IVA mancanti")
            Else
                ' A VAT number of "." or "PRIVATO" (any case) skips the VAT check. Duplicate
                ' lookups run only when full checks are on.
                If PartitaIva <> "" And PartitaIva <> "." And UCase(PartitaIva) <> "PRIVATO" Then
                    If ControllaPIVA(PartitaIva) = False Then
                        ErroreValidazione("Partita IVA non corretta")
                    End If
                    If Salva_ValidaClasse_EseguiTuttiControlli Then
                        If IsPIVAAlreadyExist(PartitaIva) Then
                            ErroreValidazione("Partita IVA già presente")
                        End If
                    End If
                End If
                If CodFiscale = "" Then
                    ErroreValidazione("Codice Fiscale mancante")
                Else
                    ' An 11-character fiscal code goes through the VAT-number check; any other
                    ' length goes through ControllaCFis.
                    If CodFiscale.Length = 11 Then
                        If ControllaPIVA(CodFiscale) = False Then
                            ErroreValidazione("Codice Fiscale non corretto")
                        End If
                    Else
                        If ControllaCFis(CodFiscale) = False Then
                            ErroreValidazione("Codice Fiscale non corretto")
                        End If
                    End If
                    If Salva_ValidaClasse_EseguiTuttiControlli Then
                        If IsCFiscAlreadyExist(CodFiscale) Then
                            ErroreValidazione("Codice Fiscale già presente")
                        End If
                    End If
                End If
            End If
        Else
            ' Non-Italian records need a fiscal code whose first two letters match the nation's
            ' two-letter ISO code. The nation is looked up by its uppercased name. If that name's
            ' alpha2 code is "FR", then "FR1234" passes and "DE1234" fails.
            If CodFiscale = "" Then
                ErroreValidazione("Codice Fiscale/Partita IVA mancanti")
            Else
                '1) NAZIONE MANCANTE
                '2) CONTROLLO DIVERSI
                '   SIGLA ISO SU 3 DD
                '   NOME ESATTO DELLA NAZIONE
                Dim AppoNaz As String = UCase(DatiAnag.Naz)
                If Conv(AppoNaz, VariantType.String) = "" Then
                    ErroreValidazione("Nazione Mancante")
                Else
                    Dim CN As Nazioni = New Nazioni(AppoNaz)
                    If CN.Exist Then
                        Dim AppoSiglaCor As String = Conv(CN.Sigla_Int2, VariantType.Empty, "")
                        ' A Sigla_Int2 that is not exactly two characters is reported as a table
                        ' problem, and the prefix test is skipped.
                        If Len(AppoSiglaCor) <> 2 Then
                            ErroreValidazione("La sigla ISO 3166-1 alpha2 dello Stato non è correttamente indicata nella tabella Nazioni")
                        Else
                            If UCase(Mid(CodFiscale, 1, 2)) <> UCase(AppoSiglaCor) Then
                                ErroreValidazione("Codice Fiscale non corretto. Deve iniziare con la sigla ISO 3166-1 alpha2 della Nazione")
                            End If
                        End If
                    Else
                        ErroreValidazione("Nazione non presente in tabella")
                    End If
                End If
            End If
        End If
        'NON IMPORTANTE NELL'ORDINE
        If ControllaIBAN(BANCAAPP.IBAN) = False Then
            ErroreValidazione("Cod.IBAN non corretto (non deve contenere spazi)")
        End If
        If ControllaEmail(DatiAnag.EMail) = False Then
            ErroreValidazione("Indirizzo EMail non corretto (non deve contenere spazi)")
        End If
        If Conv(Settore, VariantType.String) = "" Then
            ErroreValidazione("Settore Mancante")
        End If
        If Conv(DimensioniAtt, VariantType.String) = "" Then
            ErroreValidazione("Dimensione Mancante")
        End If
        If ControllaEmail(Conv(EmailFattCli, VariantType.String)) = False Then
            ErroreValidazione("Indirizzo EMail per Fatture attive non corretto")
        End If
        If ControllaEmail(Conv(EmailFattFor, VariantType.String)) = False Then
            ErroreValidazione("Indirizzo EMail per Fatture passive non corretto")
        End If
        If ControllaEmail(Conv(EmailOrdCli, VariantType.String)) = False Then
            ErroreValidazione("Indirizzo EMail per Ordini attivi non corretto")
        End If
        If ControllaEmail(Conv(EmailOrdFor, VariantType.String)) = False Then
            ErroreValidazione("Indirizzo EMail per Ordini passivi non corretto")
        End If
        ' The same message is reused for both date checks, so it does not say which of the two
        ' fields failed.
        Dim APPERR As String = "Le date di spostamento scadenze devono essere nel formato GG/MM"
        If Salva_ValidaClasse_VerificaDateSpostScad(SPSCADAGO) = False Then
            ErroreValidazione(APPERR)
        End If
        If Salva_ValidaClasse_VerificaDateSpostScad(SPSCADDIC) = False Then
            ErroreValidazione(APPERR)
        End If
        ' The e-invoice destination code is judged by its length. Empty is accepted; 6 characters
        ' requires Settore to equal GEA_SETTORE_PA; 7 is accepted; any other length fails. The
        ' defaults set in Salva_SettaProprietaClasse are 7 characters long.
        Select Case Len(Conv(CodDestinatarioFatturaPA, VariantType.String, ""))
            Case 0
            Case 6
                If Conv(Settore, VariantType.String) <> GEA_SETTORE_PA Then
                    ErroreValidazione("Cod.Dest.Fatt.Elettronica non compatibile con il Settore (selezionare '" & GEA_SETTORE_PA & "')")
                End If
            Case 7
            Case Else
                ErroreValidazione("Cod.Dest.Fatt.Elettronica non corretto")
        End Select
        ' A non-Italian record whose Naz does not contain "MARINO" must carry "XXXXXXX" as its
        ' destination code.
        If Ites <> GEA_AnagraficaITES.Italiana And InStr(DatiAnag.Naz, "MARINO") = 0 Then
            If Conv(CodDestinatarioFatturaPA, VariantType.String) <> "XXXXXXX" Then
                ErroreValidazione("Cod.Dest.Fatt.Elettronica non compatibile con la regione di appartenenza (indicare 'XXXXXXX')")
            End If
        End If
        APPERR = "Pagamento non conforme ('PAGATO' e 'A COMPENSAZIONE' possono essere usati solo su schede fatture"
        ' Both the customer and supplier payment terms are checked against the two codes allowed
        ' only on invoices, and either one matching adds the error.
        If Pagam = GetGBL_PAGAM_PAGATO() Or Pagam = GetGBL_PAGAM_ACOMPENSAZIONE() Then
            ErroreValidazione(APPERR)
        End If
        If Pagam_F = GetGBL_PAGAM_PAGATO() Or Pagam_F = GetGBL_PAGAM_ACOMPENSAZIONE() Then
            ErroreValidazione(APPERR)
        End If
        ' ElencoIndAlt collects the operating-site codes as "A;B;". Prefixing ";" to both the list
        ' and the search keeps "1" from matching inside "11". For example, codes 01, 02, 01 give
        ' ";01;02;" before the third code, which contains ";01;" and is flagged. Empty codes are
        ' ignored.
        If IndAlts.Count > 0 Then
            ElencoIndAlt = ""
            For Each IndAlt_Current In IndAlts
                Dim AppoSedeOp As String
                AppoSedeOp = Conv(IndAlt_Current.CodSedeOp, VariantType.String, "")
                If Conv(AppoSedeOp, VariantType.String) <> "" Then
                    If InStr(";" & ElencoIndAlt, ";" & AppoSedeOp & ";") > 0 Then
                        ErroreValidazione(Traduci("Indirizzi Alternativi : Codice Sede Operativa Doppio") & " - " & Conv(AppoSedeOp, VariantType.String, ""))
                    End If
                    ElencoIndAlt = ElencoIndAlt + Conv(IndAlt_Current.CodSedeOp, VariantType.String, "") + ";"
                End If
            Next
        End If
        ' The remote VAT check runs only in full-check mode and only when no earlier error was
        ' raised, so records that are already invalid never trigger the call.
        If Salva_ValidaClasse_EseguiTuttiControlli Then
            If ValidateOnError = False Then
                If GeaPRM.ControllaPIVA_FromWebService_GNW(Me) = False Then
                    ErroreValidazione("Partita IVA non riconosciuta")
                End If
            End If
        End If
        ' With no error, the function ends without a Return and so yields the Integer default 0.
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function

    ''' <summary>
    ''' Accepts only DD/MM: exactly 5 characters, "/" at position 3, month from 1 to 12, day from 1
    ''' to 31. "15/08" passes; "1/08" fails on length and "15-08" fails on the separator.
    ''' </summary>
    Private Function Salva_ValidaClasse_VerificaDateSpostScad(ByVal sData As String) As Boolean
        If sData.Length <> 5 Then
            Return False
        End If
        If Mid(sData, 3, 1) <> "/" Then
            Return False
        End If
        If Conv(Mid(sData, 4, 2), VariantType.Integer) < 1 Or Conv(Mid(sData, 4, 2), VariantType.Integer) > 12 Then
            Return False
        End If
        If Conv(Mid(sData, 1, 2), VariantType.Integer) < 1 Or Conv(Mid(sData, 1, 2), VariantType.Integer) > 31 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The next number is taken from the progressive table under "TA_PRGEST"/"AN" and also written
    ''' into _Codice, so the instance now carries the new code.
    ''' </summary>
    Public Function AssegnaProgr() As String
        _Codice = LeggiScriviTabellaProgressivi("TA_PRGEST", "AN", True, 0, 0)
        Return _Codice
    End Function

    Protected Overloads Overrides Function Salva_SettaProprietaClasse() As Integer
        ' An empty or "*INS*" code gets a new number. If numbering still gives empty or "*INS*",
        ' the step fails with DbCommandFailed before any other field is touched.
        If _Codice = "" Or _Codice = "*INS*" Then
            _Codice = AssegnaProgr()
        End If
        If _Codice = "" Or _Codice = "*INS*" Then
            Return ErrInt.DbCommandFailed
        End If
        ' The ZIP fields are aligned, and the IBAN is rebuilt from ABI/CAB/account only when it is
        ' empty.
        AllineamentoCapZIP()
        If BANCAAPP.IBAN = "" Then
            BANCAAPP.GetIban_FromAbiCabCC()
        End If
        ' An empty destination code defaults to "0000000" for Italian records and "XXXXXXX" for
        ' others. Both pass the 7-character case in validation, and the second one meets the
        ' non-Italian rule.
        If Conv(CodDestinatarioFatturaPA, VariantType.String) = "" Then
            If Ites = GEA_AnagraficaITES.Italiana Then
                CodDestinatarioFatturaPA = "0000000"
            Else
                CodDestinatarioFatturaPA = "XXXXXXX"
            End If
        End If
        ' ElencoIndAlt is rebuilt here as the alternate addresses' business names, one per line,
        ' replacing the site-code list that validation built.
        If IndAlts.Count > 0 Then
            ElencoIndAlt = ""
            For Each IndAlt_Current In IndAlts
                ElencoIndAlt = ElencoIndAlt + Conv(IndAlt_Current.DatiAnag.RagSoc, VariantType.String) + vbCrLf
            Next
        End If
        ' The last-modified time is set on every save. Like validation, the method returns the
        ' Integer default 0 on success.
        DataUltMod = Now
    End Function

    Public ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property

    ''' <summary>
    ''' TipoSelezione "A" leaves out sales and "V" leaves out purchases; any other value allows
    ''' both. Each section also needs the Cliente or Fornitore flag. Returns an empty string when
    ''' nothing applies.
    ''' </summary>
    Public Function StatisticheVendutoAcquistato(ByVal TipoSelezione As String) As String
        Dim APPO As String
        APPO = ""
        If TipoSelezione <> "A" And Cliente Then
            ' Statistiche_VendAcq leaves its total in Statistiche_VendAcq_TotImpo, so each total
            ' must be read right after its own call, before the next call overwrites it. "UA" goes
            ' with the last-year line and "UM" with the last-month line.
            Statistiche_VendAcq("V", "UA", "", Me.Codice)
            Dim APPO_VENDUTO_ANNO As Double = Statistiche_VendAcq_TotImpo
            Statistiche_VendAcq("V", "UM", "", Me.Codice)
            Dim APPO_VENDUTO_MESE As Double = Statistiche_VendAcq_TotImpo
            ' Amounts are formatted with 2 decimals in a 13-character field and followed by the
            ' currency symbol from GetGBL_EURO, one line each.
            APPO = APPO & "Tot.Ven. Ultimo Anno : " & ConvNSFormat(APPO_VENDUTO_ANNO, 2, 13, True, True) & " " & GetGBL_EURO() & vbCrLf
            APPO = APPO & "Tot.Ven. Ultimo Mese : " & ConvNSFormat(APPO_VENDUTO_MESE, 2, 13, True, True) & " " & GetGBL_EURO() & vbCrLf
        End If
        If TipoSelezione <> "V" And Fornitore Then
            Statistiche_VendAcq("A", "UA", "", Me.Codice)
            Dim APPO_ACQUISTATO_ANNO As Double = Statistiche_VendAcq_TotImpo
            Statistiche_VendAcq("A", "UM", "", Me.Codice)
            Dim APPO_ACQUISTATO_MESE As Double = Statistiche_VendAcq_TotImpo
            APPO = APPO & "Tot.Acq. Ultimo Anno : " & ConvNSFormat(APPO_ACQUISTATO_ANNO, 2, 13, True, True) & " " & GetGBL_EURO() & vbCrLf
            APPO = APPO & "Tot.Acq. Ultimo Mese : " & ConvNSFormat(APPO_ACQUISTATO_MESE, 2, 13, True, True) & " " & GetGBL_EURO() & vbCrLf
        End If
        Return APPO
    End Function

End Class
