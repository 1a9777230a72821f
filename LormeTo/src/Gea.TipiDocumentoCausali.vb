' Holds the shared settings for document, order and invoice types, transport and accounting
' causals, ledger accounts and print options, plus a few tests that classify a code against those
' settings. Most getters pass a module-level field and its own name as text to GetGBL and return
' that call's result, converted to the getter's declared type. IsPagamentoComeConvenuto and
' IsAutoFatturaFromTipo compare a code with configured values by exact match or by its leading
' characters. IsNotaDiCredito and GetGBL_ELENCO_TIPI_NOTECREDITO each load a list from the
' database into a shared module field on first use, then reuse that field on later calls.
Imports ClsB_Base

Partial Public Module Gea
    '------------------------------
    ' PER TIPO ARTICOLO
    '------------------------------
    Public Function GetGBL_LISTE_TIPOARTICOLO() As String
        ' Every plain getter pairs a field with its own name spelled as a string, so renaming a
        ' field means changing both arguments to keep the pair consistent.
        Return GetGBL(GBL_LISTE_TIPOARTICOLO, "GBL_LISTE_TIPOARTICOLO")
    End Function
    Public Function GetGBL_LISTE_FAMIGLIA() As String
        Return GetGBL(GBL_LISTE_FAMIGLIA, "GBL_LISTE_FAMIGLIA")
    End Function
    Public Function GetGBL_LISTE_CATEG() As String
        Return GetGBL(GBL_LISTE_CATEG, "GBL_LISTE_CATEG")
    End Function
    Public Function GetGBL_LISTE_UNITAMISURA() As String
        Return GetGBL(GBL_LISTE_UNITAMISURA, "GBL_LISTE_UNITAMISURA")
    End Function
    Public Function GetGBL_LISTE_PORTO() As String
        Return GetGBL(GBL_LISTE_PORTO, "GBL_LISTE_PORTO")
    End Function
    Public Function GetGBL_LISTE_RESA() As String
        Return GetGBL(GBL_LISTE_RESA, "GBL_LISTE_RESA")
    End Function
    Public Function GetGBL_PAGAM_RIMDIR() As String
        Return GetGBL(GBL_PAGAM_RIMDIR, "GBL_PAGAM_RIMDIR")
    End Function
    Public Function GetGBL_PAGAM_COMECONVENUTO() As String
        Return GetGBL(GBL_PAGAM_COMECONVENUTO, "GBL_PAGAM_COMECONVENUTO")
    End Function
    ''' <summary>
    ''' Reads GBL_PAGAM_COMECONVENUTO directly rather than through GetGBL_PAGAM_COMECONVENUTO, so it
    ''' sees the field's current value as it stands.
    ''' </summary>
    Public Function IsPagamentoComeConvenuto(ByVal iTipoPag As String) As Boolean
        If iTipoPag = GBL_PAGAM_COMECONVENUTO Then
            Return True
        End If

        ' Case-insensitive prefix test on the first two characters against the whole configured
        ' value: with "CC" configured, "cc60" gives True and "C" gives False. Because only two
        ' characters are taken, a configured value longer than two characters can match only
        ' through the exact test above.
        If UCase(Mid(iTipoPag, 1, 2)) = UCase(GBL_PAGAM_COMECONVENUTO) Then
            Return True
        End If

        Return False
    End Function
    Public Function GetGBL_PAGAM_PAGATO() As String
        Return GetGBL(GBL_PAGAM_PAGATO, "GBL_PAGAM_PAGATO")
    End Function
    Public Function GetGBL_PAGAM_ACOMPENSAZIONE() As String
        Return GetGBL(GBL_PAGAM_ACOMPENSAZIONE, "GBL_PAGAM_ACOMPENSAZIONE")
    End Function
    '================================
    '   TIPI ORDINE
    '================================
    Public Function GetGBL_TIPOORDINE_PREVENTIVOCLIENTI() As String
        ' Order-type getters return String codes and, like the others in this module, do no
        ' database work of their own.
        Return GetGBL(GBL_TIPOORDINE_PREVENTIVOCLIENTI, "GBL_TIPOORDINE_PREVENTIVOCLIENTI")
    End Function
    Public Function GetGBL_TIPOORDINE_PREVENTIVOFORNITORI() As String
        Return GetGBL(GBL_TIPOORDINE_PREVENTIVOFORNITORI, "GBL_TIPOORDINE_PREVENTIVOFORNITORI")
    End Function
    Public Function GetGBL_TIPOORDINE_PROPOSTAORDINEVENDITA() As String
        Return GetGBL(GBL_TIPOORDINE_PROPOSTAORDINEVENDITA, "GBL_TIPOORDINE_PROPOSTAORDINEVENDITA")
    End Function
    Public Function GetGBL_TIPOORDINE_PROPOSTAORDINEACQUISTO() As String
        Return GetGBL(GBL_TIPOORDINE_PROPOSTAORDINEACQUISTO, "GBL_TIPOORDINE_PROPOSTAORDINEACQUISTO")
    End Function
    Public Function GetGBL_TIPOORDINE_ORDINE_PERRICERCA() As String
        Return GetGBL(GBL_TIPOORDINE_ORDINE_PERRICERCA, "GBL_TIPOORDINE_ORDINE_PERRICERCA")
    End Function
    Public Function GetGBL_TIPOORDINE_ORDINE() As String
        Return GetGBL(GBL_TIPOORDINE_ORDINE, "GBL_TIPOORDINE_ORDINE")
    End Function
    Public Function GetGBL_TIPOORDINE_ORDFOR() As String
        Return GetGBL(GBL_TIPOORDINE_ORDFOR, "GBL_TIPOORDINE_ORDFOR")
    End Function
    '================================
    '   TIPI FATTURA
    '================================
    Public Function GetGBL_TIPOFATTURA_FATTURA() As String
        ' Invoice-type codes start here; IsNotaDiCredito and IsAutoFatturaFromTipo below compare
        ' document types against some of them.
        Return GetGBL(GBL_TIPOFATTURA_FATTURA, "GBL_TIPOFATTURA_FATTURA")
    End Function
    Public Function GetGBL_TIPOFATTURA_FATTURAPROFORMA() As String
        Return GetGBL(GBL_TIPOFATTURA_FATTURAPROFORMA, "GBL_TIPOFATTURA_FATTURAPROFORMA")
    End Function
    Public Function GetGBL_TIPOFATTURA_NOTACREDITO() As String
        Return GetGBL(GBL_TIPOFATTURA_NOTACREDITO, "GBL_TIPOFATTURA_NOTACREDITO")
    End Function

    ''' <summary>
    ''' Two tests are OR-ed together. The first is equality with the single configured credit-note
    ''' type. The second is membership in the list of TA_COD values flagged TA_NOTACREDITO in
    ''' TA_TIPOFATTURA, cached in the shared GBL_ELENCO_TIPI_NOTECREDITO. The query runs only while
    ''' that field is empty, so a table with no flagged rows is queried again on every call.
    ''' </summary>
    Public Function IsNotaDiCredito(ByVal Tipo As String) As Boolean
        Dim j As Boolean = False
        ' This comparison happens before any database access, so a lookup failure still returns
        ' True for the configured type.
        If Tipo = GetGBL_TIPOFATTURA_NOTACREDITO() Then
            j = True
        End If

        Dim lDbRead As DBReader = Nothing
        Try
            'Elenco Note di accredito
            If GBL_ELENCO_TIPI_NOTECREDITO = "" Then
                ' Runs only when the cached list is empty, meaning on first use or after an error
                ' cleared it.
                lDbRead = New DBReader(Nothing, Nothing, "select TA_COD from TA_TIPOFATTURA  WHERE TA_NOTACREDITO = " & CSQL(True, ConvSQL.Numerico, False), False, Nothing, True)
                While lDbRead.Read
                    ' Each code is followed by ";", so rows "NC" and "NCE" give "NC;NCE;". If
                    ' reading stops partway, the list is cleared so the next call reloads it.
                    GBL_ELENCO_TIPI_NOTECREDITO = GBL_ELENCO_TIPI_NOTECREDITO + Conv(lDbRead.FieldValue("TA_COD"), VariantType.String, "") + ";"
                End While
                ' Setting the reader to Nothing after closing it keeps the Finally block from
                ' closing it a second time.
                lDbRead.Close()
                lDbRead = Nothing
            End If

            ' Searching for ";" plus the type plus ";" means "NC" is not found only by being the
            ' start or the end of another code.
            If InStr(";" & GBL_ELENCO_TIPI_NOTECREDITO, ";" & Tipo & ";") > 0 Then
                j = True
            End If


        Catch ex As Exception
            ' The exception is swallowed, so the caller gets only the result of the direct
            ' comparison made before the query.
            GBL_ELENCO_TIPI_NOTECREDITO = ""
        Finally
            ' The reader is still set here only when an exception interrupted the read loop after
            ' it was opened.
            If lDbRead IsNot Nothing Then lDbRead.Close()
        End Try

        Return j
    End Function

    ''' <summary>
    ''' Fills and returns GBL_LISTINIIVATI, the TA_LISTINO values flagged TA_LISTINOIVATO in
    ''' TA_LISTINI_IVATI. It does not read TA_TIPOFATTURA or GBL_ELENCO_TIPI_NOTECREDITO. A "?" in
    ''' the field marks the list as not yet loaded.
    ''' </summary>
    Public Function GetGBL_ELENCO_TIPI_NOTECREDITO() As String
        If GBL_LISTINIIVATI = "?" Then
            Dim lDbRead As DBReader = Nothing
            Try
                ' Cleared before querying, so the field stops being "?" and the load is tried only
                ' once even if it fails. An error keeps whatever rows were appended before it.
                GBL_LISTINIIVATI = ""
                lDbRead = New DBReader(Nothing, Nothing, "select TA_LISTINO from TA_LISTINI_IVATI  WHERE TA_LISTINOIVATO = " & CSQL(True, ConvSQL.Numerico, False), False, Nothing, True)
                Dim lVal As Integer
                While lDbRead.Read
                    ' Each value passes through Integer before being appended with ";", so price
                    ' lists 1 and 3 produce "1;3;".
                    lVal = Conv(lDbRead.FieldValue("TA_LISTINO"), VariantType.Integer, "")
                    GBL_LISTINIIVATI += lVal & ";"
                End While
                lDbRead.Close()
                lDbRead = Nothing
            Catch ex As Exception

            Finally
                If lDbRead IsNot Nothing Then lDbRead.Close()
            End Try
        End If
        ' The return value is whatever GetGBL gives for the freshly loaded or already cached
        ' field.
        Return GetGBL(GBL_LISTINIIVATI, "GBL_LISTINIIVATI")
    End Function
    Public Function GetGBL_TIPOFATTURA_RICEVUTAFISCALE() As String
        Return GetGBL(GBL_TIPOFATTURA_RICEVUTAFISCALE, "GBL_TIPOFATTURA_RICEVUTAFISCALE")
    End Function
    Public Function GetGBL_TIPOFATTURA_RICEVUTAFISCALE_SEGUEFATTURA() As String
        Return GetGBL(GBL_TIPOFATTURA_RICEVUTAFISCALE_SEGUEFATTURA, "GBL_TIPOFATTURA_RICEVUTAFISCALE_SEGUEFATTURA")
    End Function
    Public Function GetGBL_TIPOFATTURA_FATTURAFISCALE() As String
        Return GetGBL(GBL_TIPOFATTURA_FATTURAFISCALE, "GBL_TIPOFATTURA_FATTURAFISCALE")
    End Function
    Public Function GetGBL_TIPOFATTURA_SCONTRINO() As String
        Return GetGBL(GBL_TIPOFATTURA_SCONTRINO, "GBL_TIPOFATTURA_SCONTRINO")
    End Function
    Public Function GetGBL_TIPOFATTURA_DDTFORN() As String
        Return GetGBL(GBL_TIPOFATTURA_DDTFORN, "GBL_TIPOFATTURA_DDTFORN")
    End Function
    Public Function GetGBL_TIPOFATTURA_AUTOFATTURAESTERO() As String
        Return GetGBL(GBL_TIPOFATTURA_AUTOFATTURAESTERO, "GBL_TIPOFATTURA_AUTOFATTURAESTERO")
    End Function
    Public Function GetGBL_TIPOFATTURA_PREFISSOAUTOFATTURA() As String
        Return GetGBL(GBL_TIPOFATTURA_PREFISSOAUTOFATTURA, "GBL_TIPOFATTURA_PREFISSOAUTOFATTURA")
    End Function
    ''' <summary>
    ''' True for the configured foreign self-invoice type. Also True when the first character of the
    ''' type matches the configured prefix, ignoring case.
    ''' </summary>
    Public Function IsAutoFatturaFromTipo(ByVal iTipoDoc As String) As Boolean
        If iTipoDoc = GetGBL_TIPOFATTURA_AUTOFATTURAESTERO() Then Return True
        ' Only one character is compared: with prefix "A", both "a01" and "A" match. A prefix
        ' longer than one character never satisfies this test.
        If UCase(Mid(iTipoDoc, 1, 1)) = UCase(GetGBL_TIPOFATTURA_PREFISSOAUTOFATTURA()) Then Return True

        Return False

    End Function

    '================================
    '   CAUSALI TRASPORTI
    '================================
    Public Function GetGBL_CAUSALI_VENDITA() As String
        ' Transport causal codes follow the same field-plus-name pattern and come back as String.
        Return GetGBL(GBL_CAUSALI_VENDITA, "GBL_CAUSALI_VENDITA")
    End Function
    Public Function GetGBL_CAUSALI_VISIONE() As String
        Return GetGBL(GBL_CAUSALI_VISIONE, "GBL_CAUSALI_VISIONE")
    End Function
    Public Function GetGBL_CAUSALI_LAVORAZIONE() As String
        Return GetGBL(GBL_CAUSALI_LAVORAZIONE, "GBL_CAUSALI_LAVORAZIONE")
    End Function
    Public Function GetGBL_CAUSALI_ACQUISTO() As String
        Return GetGBL(GBL_CAUSALI_ACQUISTO, "GBL_CAUSALI_ACQUISTO")
    End Function
    Public Function GetGBL_CAUSALI_RESOCLIENTE() As String
        Return GetGBL(GBL_CAUSALI_RESOCLIENTE, "GBL_CAUSALI_RESOCLIENTE")
    End Function
    Public Function GetGBL_CAUSALI_APERTURA() As String
        Return GetGBL(GBL_CAUSALI_APERTURA, "GBL_CAUSALI_APERTURA")
    End Function
    Public Function GetGBL_CAUSALI_CHIUSURA() As String
        Return GetGBL(GBL_CAUSALI_CHIUSURA, "GBL_CAUSALI_CHIUSURA")
    End Function
    Public Function GetGBL_CAUSALI_DIFFERENZA_INVENTARIALE() As String
        Return GetGBL(GBL_CAUSALI_DIFFERENZA_INVENTARIALE, "GBL_CAUSALI_DIFFERENZA_INVENTARIALE")
    End Function
    '================================
    '   TIPO DDT
    '================================
    Public Function GetGBL_TIPODDT_PRESTAZIONI() As String
        ' Single DDT type setting for services, returned as String.
        Return GetGBL(GBL_TIPODDT_PRESTAZIONI, "GBL_TIPODDT_PRESTAZIONI")
    End Function

    '================================
    '   IMPORT NEL DOCUMENTO RIGHE ORDINE COMPLETO = ACCORPA
    '================================
    Public Function GetGBL_IMPORTRIGHEORDINE_ACCORPA() As Boolean
        ' The declared Boolean return type means GetGBL's result for this flag reaches callers as
        ' Boolean.
        Return GetGBL(GBL_IMPORTRIGHEORDINE_ACCORPA, "GBL_IMPORTRIGHEORDINE_ACCORPA")
    End Function

    '================================
    '   STAMPA ALLEGATO IMMAGINI IN ORDINI
    '================================
    Public Function GetGBL_ORDCLI_STAMPA_ALLEGATO_IMMAGINI() As Boolean
        ' Customer and supplier orders have separate image-attachment flags, so each side is
        ' switched independently.
        Return GetGBL(GBL_ORDCLI_STAMPA_ALLEGATO_IMMAGINI, "GBL_ORDCLI_STAMPA_ALLEGATO_IMMAGINI")
    End Function
    Public Function GetGBL_ORDFOR_STAMPA_ALLEGATO_IMMAGINI() As Boolean
        Return GetGBL(GBL_ORDFOR_STAMPA_ALLEGATO_IMMAGINI, "GBL_ORDFOR_STAMPA_ALLEGATO_IMMAGINI")
    End Function
    '================================
    Public Function GetGBL_DDT_STAMPA_RIGARIFORDINE() As Boolean
        ' DDT print options are two independent Boolean flags.
        Return GetGBL(GBL_DDT_STAMPA_RIGARIFORDINE, "GBL_DDT_STAMPA_RIGARIFORDINE")
    End Function
    Public Function GetGBL_DDT_STAMPA_SALDOORDINE() As Boolean
        Return GetGBL(GBL_DDT_STAMPA_SALDOORDINE, "GBL_DDT_STAMPA_SALDOORDINE")
    End Function

    '================================
    '   ALLEGATI FATTURA ELETTRONICA
    '================================
    Public Function GetGBL_EFATT_INSERT_ALLEGATO_PDF() As Boolean
        ' Boolean flag read by whoever builds the electronic invoice; nothing in this module acts
        ' on it.
        Return GetGBL(GBL_EFATT_INSERT_ALLEGATO_PDF, "GBL_EFATT_INSERT_ALLEGATO_PDF")
    End Function


    '================================
    '   BOLLO AUTOMATICO
    '================================
    Public Function GetGBL_FATT_INSERTBOLLO() As Boolean
        ' Boolean flag for the automatic stamp; the check that uses it is elsewhere.
        Return GetGBL(GBL_FATT_INSERTBOLLO, "GBL_FATT_INSERTBOLLO")
    End Function
    Public Function GetGBL_FATTURE_STAMPA_RIGARIFDDT() As Boolean
        Return GetGBL(GBL_FATTURE_STAMPA_RIGARIFDDT, "GBL_FATTURE_STAMPA_RIGARIFDDT")
    End Function
    Public Function GetGBL_OPZIONEEFFETTI() As Integer
        ' One of the few getters declared Integer, so the option reaches callers as a number
        ' rather than a string.
        Return GetGBL(GBL_OPZIONEEFFETTI, "GBL_OPZIONEEFFETTI")
    End Function


    Public Function GetGBL_BLOCCO_MOVCONT_STAMPATI() As Boolean
        ' Boolean flag; this module only reports it and enforces nothing.
        Return GetGBL(GBL_BLOCCO_MOVCONT_STAMPATI, "GBL_BLOCCO_MOVCONT_STAMPATI")
    End Function
    Public Function GetGBL_CONTAB_ULTDATA_REGIVA() As Date
        ' CDate turns GetGBL's result into a Date and .Date drops the time of day, so callers
        ' compare whole days only. A value CDate cannot convert raises InvalidCastException to the
        ' caller.
        Return CDate(GetGBL(GBL_CONTAB_ULTDATA_REGIVA, "GBL_CONTAB_ULTDATA_REGIVA")).Date
    End Function
    Public Function GetGBL_CONTAB_ULTDATA_GIORNALE() As Date
        ' Same conversion and time truncation as the VAT register date above.
        Return CDate(GetGBL(GBL_CONTAB_ULTDATA_GIORNALE, "GBL_CONTAB_ULTDATA_GIORNALE")).Date
    End Function
    Public Function GetGBL_CAUSCONT_GIROCONTO() As String
        ' Accounting causal codes, all returned as String.
        Return GetGBL(GBL_CAUSCONT_GIROCONTO, "GBL_CAUSCONT_GIROCONTO")
    End Function
    Public Function GetGBL_CAUSCONT_NSFATT() As String
        Return GetGBL(GBL_CAUSCONT_NSFATT, "GBL_CAUSCONT_NSFATT")
    End Function
    Public Function GetGBL_CAUSCONT_NSACCREDITO() As String
        Return GetGBL(GBL_CAUSCONT_NSACCREDITO, "GBL_CAUSCONT_NSACCREDITO")
    End Function
    Public Function GetGBL_CAUSCONT_CORRISPETTIVI() As String
        Return GetGBL(GBL_CAUSCONT_CORRISPETTIVI, "GBL_CAUSCONT_CORRISPETTIVI")
    End Function
    Public Function GetGBL_PRIMACAUSCONTFATTCLI() As String
        ' Paired with GetGBL_ULTIMACAUSCONTFATTCLI; both are read as separate settings with no
        ' check between them.
        Return GetGBL(GBL_PRIMACAUSCONTFATTCLI, "GBL_PRIMACAUSCONTFATTCLI")
    End Function
    Public Function GetGBL_ULTIMACAUSCONTFATTCLI() As String
        Return GetGBL(GBL_ULTIMACAUSCONTFATTCLI, "GBL_ULTIMACAUSCONTFATTCLI")
    End Function
    Public Function GetGBL_CAUSCONT_VSFATT() As String
        Return GetGBL(GBL_CAUSCONT_VSFATT, "GBL_CAUSCONT_VSFATT")
    End Function
    Public Function GetGBL_CAUSCONT_VSACCREDITO() As String
        Return GetGBL(GBL_CAUSCONT_VSACCREDITO, "GBL_CAUSCONT_VSACCREDITO")
    End Function
    Public Function GetGBL_CAUSCONT_BOLLADOGANALE() As String
        Return GetGBL(GBL_CAUSCONT_BOLLADOGANALE, "GBL_CAUSCONT_BOLLADOGANALE")
    End Function
    Public Function GetGBL_CAUSCONT_AUTOFATTURAFOR() As String
        Return GetGBL(GBL_CAUSCONT_AUTOFATTURAFOR, "GBL_CAUSCONT_AUTOFATTURAFOR")
    End Function
    Public Function GetGBL_PRIMACAUSCONTFATTFOR() As String
        ' Supplier-side counterpart of the first/last customer causal pair, again two separate
        ' settings.
        Return GetGBL(GBL_PRIMACAUSCONTFATTFOR, "GBL_PRIMACAUSCONTFATTFOR")
    End Function
    Public Function GetGBL_ULTIMACAUSCONTFATTFOR() As String
        Return GetGBL(GBL_ULTIMACAUSCONTFATTFOR, "GBL_ULTIMACAUSCONTFATTFOR")
    End Function
    Public Function GetGBL_CAUSCONT_RIBA() As String
        Return GetGBL(GBL_CAUSCONT_RIBA, "GBL_CAUSCONT_RIBA")
    End Function
    Public Function GetGBL_CAUSCONT_INSOLUTO() As String
        Return GetGBL(GBL_CAUSCONT_INSOLUTO, "GBL_CAUSCONT_INSOLUTO")
    End Function
    Public Function GetGBL_CAUSCONT_PAGAMENTO() As String
        Return GetGBL(GBL_CAUSCONT_PAGAMENTO, "GBL_CAUSCONT_PAGAMENTO")
    End Function
    Public Function GetGBL_CAUSCONT_INCASSO() As String
        Return GetGBL(GBL_CAUSCONT_INCASSO, "GBL_CAUSCONT_INCASSO")
    End Function
    Public Function GetGBL_CAUSCONT_APERTURA() As String
        Return GetGBL(GBL_CAUSCONT_APERTURA, "GBL_CAUSCONT_APERTURA")
    End Function
    Public Function GetGBL_CAUSCONT_CHIUSURA() As String
        Return GetGBL(GBL_CAUSCONT_CHIUSURA, "GBL_CAUSCONT_CHIUSURA")
    End Function
    Public Function GetGBL_STAMPA_CONDIZIONI_GENERALI_ORDINI() As String
        ' Although named for printing, these three getters are declared String, not Boolean.
        Return GetGBL(GBL_STAMPA_CONDIZIONI_GENERALI_ORDINI, "GBL_STAMPA_CONDIZIONI_GENERALI_ORDINI")
    End Function
    Public Function GetGBL_STAMPA_CONDIZIONI_GENERALI_DDT() As String
        Return GetGBL(GBL_STAMPA_CONDIZIONI_GENERALI_DDT, "GBL_STAMPA_CONDIZIONI_GENERALI_DDT")
    End Function
    Public Function GetGBL_STAMPA_CONDIZIONI_GENERALI_FATTURA() As String
        Return GetGBL(GBL_STAMPA_CONDIZIONI_GENERALI_FATTURA, "GBL_STAMPA_CONDIZIONI_GENERALI_FATTURA")
    End Function

    Public Function GetGBL_STAMPA_NOTEESTRATTOCONTO() As String
        ' Note texts for statements, invoices and e-mail, all returned as String.
        Return GetGBL(GBL_STAMPA_NOTEESTRATTOCONTO, "GBL_STAMPA_NOTEESTRATTOCONTO")
    End Function
    Public Function GetGBL_NOTEFATTURE() As String
        Return GetGBL(GBL_NOTEFATTURE, "GBL_NOTEFATTURE")
    End Function
    Public Function GetGBL_NOTEEMAIL() As String
        Return GetGBL(GBL_NOTEEMAIL, "GBL_NOTEEMAIL")
    End Function
    Public Function GetGBL_MASTROPORTAFOGLIOEFFETTI() As String
        ' Ledger (mastro) codes, one getter per setting, all returned as String.
        Return GetGBL(GBL_MASTROPORTAFOGLIOEFFETTI, "GBL_MASTROPORTAFOGLIOEFFETTI")
    End Function
    Public Function GetGBL_MASTROBANCHE() As String
        Return GetGBL(GBL_MASTROBANCHE, "GBL_MASTROBANCHE")
    End Function
    Public Function GetGBL_MASTROCLIENTE() As String
        Return GetGBL(GBL_MASTROCLIENTE, "GBL_MASTROCLIENTE")
    End Function
    Public Function GetGBL_MASTROFORNITORE() As String
        Return GetGBL(GBL_MASTROFORNITORE, "GBL_MASTROFORNITORE")
    End Function
    Public Function GetGBL_PRIMOMASTROECO() As String
        Return GetGBL(GBL_PRIMOMASTROECO, "GBL_PRIMOMASTROECO")
    End Function
    Public Function GetGBL_MASTRO_CONTIORDINE() As String
        Return GetGBL(GBL_MASTRO_CONTIORDINE, "GBL_MASTRO_CONTIORDINE")
    End Function
    Public Function GetGBL_CONTOCASSA() As String
        ' Account codes from here to the end follow the same pattern and return String.
        Return GetGBL(GBL_CONTOCASSA, "GBL_CONTOCASSA")
    End Function
    Public Function GetGBL_CONTRACQ() As String
        Return GetGBL(GBL_CONTRACQ, "GBL_CONTRACQ")
    End Function
    Public Function GetGBL_CONTRVEN() As String
        Return GetGBL(GBL_CONTRVEN, "GBL_CONTRVEN")
    End Function
    Public Function GetGBL_CONTOSPESETRASP() As String
        Return GetGBL(GBL_CONTOSPESETRASP, "GBL_CONTOSPESETRASP")
    End Function
    Public Function GetGBL_CONTOSPESEIMB() As String
        Return GetGBL(GBL_CONTOSPESEIMB, "GBL_CONTOSPESEIMB")
    End Function
    Public Function GetGBL_CONTOSPESEMONTAGGIO() As String
        ' Assembly-expenses account, one of four expense-account settings alongside transport,
        ' packaging and collection.
        Return GetGBL(GBL_CONTOSPESEMONTAGGIO, "GBL_CONTOSPESEMONTAGGIO")
    End Function
    Public Function GetGBL_CONTOSPESEINCASSO() As String
        ' Last getter; it has nothing cached, loaded or converted beyond the declared String type.
        Return GetGBL(GBL_CONTOSPESEINCASSO, "GBL_CONTOSPESEINCASSO")
    End Function

End Module
