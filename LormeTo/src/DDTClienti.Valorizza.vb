Imports ClsB_Base

Partial Public Class DDTClienti
    Inherits Documenti


    ''' <summary>
    ''' GET totale della merce = totale clientefor senza conto terzi
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function GetTotMerce() As Double

        TotMerce = 0

        '----------------------------------
        'Confronto con il singolo prodotto
        '----------------------------------
        For Each j As DDTCliente_Riga In DDTCliente_Righe
            Dim evImp As Double = CalcolaImporto(j.Prodotto.Pre, j.Prodotto.Qta.Qta, 0)
            ' This sums the Importo already stored on each line, so the total matches the last
            ' Valorizza run.
            TotMerce += j.Prodotto.Importo
        Next

        Return TotMerce

    End Function

    ''' <summary>
    ''' Prices each line, copies the lines into invoice rows to value the document, then fills the
    ''' print values.
    ''' </summary>
    Public Sub Valorizza()

        '----------------------------------------------------------
        'CONTROLLO PER CARICARE NUOVAMENTE LE DDTCliente_Righe
        'Se non carico i prodotti prima della valorizzazione del
        'documento non avrò alcun valore
        '----------------------------------------------------------
        If DDTCliente_Righe.Count = 0 Then
            'Devo caricare le testate e passarle al metodo di valorizzazione
            LoadDDTCliente_Righe(0, "*")
        End If
        ' The total is reset so that running Valorizza again does not add onto the previous sum.
        TotMerce = 0
        '----------------------------------------
        'Cotrollo se contiene dei prodotti già
        '----------------------------------------
        ClearCollection(Righe_Prodotto)
        '------------------------------------------------------------
        'Copio le DDTCliente_Righe nelle FattureCliente_Righeper calcolare
        'il documento, oppure sommo semplicmente gli importi come fa
        'il metodo "CalcolaImporto" dell'ordine stesso
        '------------------------------------------------------------
        'dichiaro una varibile di Fattua Rigo e aggiungo alla collection.
        Dim evRowFattura As FattureCliente_Riga

        Dim evFatture_Righe As New Collection
        ClearCollection(evFatture_Righe)

        For Each j As DDTCliente_Riga In DDTCliente_Righe
            'giro le righe della fattura e setto i valori che devono essere valorizzati
            '----------------------------------------------------------------
            '                              IMPORTANTE!!!
            '----------------------------------------------------------------
            '-----------------------------------------------------------
            'è VALORIZZAZIONE IMPORTANTISSIMA! altrimenti non avrò certezze
            'Se l'importo della riga del ddt non è valorizzato, non posso
            'calcolare l'importo del ddt stesso
            '-----------------------------------------------------------
            j.Prodotto.Importo = CalcolaImporto(j.Prodotto.Pre, j.Prodotto.Qta.Qta, 0)
            ' Each line's Importo must be set here, before the line goes into Righe_Prodotto and
            ' the invoice rows. GetTotMerce also sums these stored amounts without pricing them
            ' again.
            TotMerce += j.Prodotto.Importo
            '---------------------------------
            'Rigo dei prodotti della fattura
            '---------------------------------
            Righe_Prodotto.Add(j.Prodotto)

            '--------------------------------------
            'Rigo del documento per le fatture!!!
            '--------------------------------------
            evRowFattura = New FattureCliente_Riga
            '--------------------------------------------------------------
            '                              Attenzione inizilizzazione
            '--------------------------------------------------------------
            evRowFattura.SetDefault()
            evRowFattura.Prodotto = j.Prodotto
            evRowFattura.Prodotto.Iva.Omaggio = False
            '----------------------------------------
            'Non serve calcolare di nuovo l'importo
            '----------------------------------------
            evRowFattura.Prodotto.Importo = j.Prodotto.Importo
            '----------------------------------------
            'Aggiungo alla collection l'oggetto che
            ' ho valorizzato con i valori dell'ordine
            '----------------------------------------
            evFatture_Righe.Add(evRowFattura)
        Next

        '-----------------------------------------------
        'Valorizzo i nuovi valori di questo documento
        '-----------------------------------------------
        ValorizzaDocumento(evFatture_Righe)

        '------------------------------------------------------
        'Mi valorizzo tutta la chicca dei valori in testata
        ' per la stampa da mettere nell'oggetto CollectionValue
        '------------------------------------------------------
        ValorizzaCollectionValue_Private()

    End Sub

    Private Sub ValorizzaCollectionValue_Private()
        Try
            ' PrintCollectionValue is keyed, and Collection.Add throws on a key that already
            ' exists. If these keys are already present, the Catch below takes the error and every
            ' later value is left out, so the print values are not refreshed.
            PrintCollectionValue.Add(TipoDocumento_Desc, "TIPODOCUMENTO")
            Dim evAnag As Anag = GetAnag(Me.CliForDest)
            ' Both branches add the same five keys, so a document without prices still supplies
            ' every key as an empty string.
            If evAnag.PRBOLLA Then
                Dim mImpSpeseBanca_Imponibile As Double = GetTotImpon()
                Dim mImpSpeseBanca_Impos As Double = GetTotImpos()
                Dim mImpSpeseBanca As Double = GetTotFat()
                ' For example, a total of 122.00 with an AnticipoPagato of 22.00 leaves 100.00 to
                ' pay. The result is negative if the advance is larger than the total.
                Dim mTotDaPagare As Double = mImpSpeseBanca - AnticipoPagato
                Dim mTotMerce As Double = GetTotMerce()

                PrintCollectionValue.Add(mImpSpeseBanca_Imponibile, "TOTDDT_IMPON")
                PrintCollectionValue.Add(mImpSpeseBanca_Impos, "TOTDDT_IVA")
                PrintCollectionValue.Add(mImpSpeseBanca, "TOTDDT_IMPON_PIU_IVA")
                PrintCollectionValue.Add(mTotDaPagare, "TOTDDT_DAPAGARE")
                PrintCollectionValue.Add(mTotMerce, "TOTDDT_TOTMERCE")
            Else
                PrintCollectionValue.Add("", "TOTDDT_IMPON")
                PrintCollectionValue.Add("", "TOTDDT_IVA")
                PrintCollectionValue.Add("", "TOTDDT_IMPON_PIU_IVA")
                PrintCollectionValue.Add("", "TOTDDT_DAPAGARE")
                PrintCollectionValue.Add("", "TOTDDT_TOTMERCE")
            End If

            '------------------------------------
            'Attacco le date della firma digitale
            '------------------------------------
            Signature_AddPrintCollectionValues()
        Catch ex As Exception
            Dim err As New Errore
            ' The exception is reported but not rethrown, so Valorizza ends normally even when the
            ' print values are incomplete.
            err.ManagedInternalError("", Me.GetType.ToString, 99, "Valorizzazione CollectionValue fallita ", Nothing, False)
        End Try

    End Sub


End Class
