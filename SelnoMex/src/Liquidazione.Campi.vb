' Maps the columns of a settlement record to the properties of Liquidazione and back, through one
' overridden routine whose direction depends on the TipoTrattaCampi value it is given. Most
' columns go through TrattaCampi one at a time. Eight per-cash and split-payment amounts are
' packed into the single LT_BLOB column on writing and unpacked from it after reading. The payment
' date column defaults to a value derived from _DataLiq, which the Elimina and Salva overloads set
' from their optional date argument before handling the detail rows for that date.
Imports ClsB_Base

Partial Public Class Liquidazione
    Inherits DBClass

    'Dim con parametro Data liquidazione a fine periodo

    '=========================================================
    ' Dichiarazione delle PROPERTY aggiuntive non a DB
    ' Queste sono delle proprietà aggiuntive alla classe. Sono circondati dalla chiave </MeType> e </MeProperties> questi campi vanno preservati
    ' quindi se si aggiungono altre proprietà calcolate, aggiungerle tra queste chiavi.
    '=========================================================
    '</MeType>
    '<MeProperties>
    '</MeProperties>

    ''' <summary>
    ''' Funzione che prepara la lista dei campi dei Database
    ''' </summary>
    ''' <param name="TIPO"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        ' Every call passes TIPO and ListFields with the column name, the bound property, a
        ' default, a length and a label, so one list serves both directions; call order matters
        ' only around the blob column.
        With Me

            'ListFields deve sempre essere quella (ListFields) è la lista dei campi che deve usare
            TrattaCampi(TIPO, ListFields, "LT_DADATA", .DaData, #1/1/2000#, 32000, "Data Inizio",,,,, "")
            ' The date columns default to #1/1/2000#, the same date that Elimina and Salva read as
            ' meaning no date was passed.
            TrattaCampi(TIPO, ListFields, "LT_ADATA", .AData, #1/1/2000#, 32000, "Data Fine",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_ULTPAG_REGIVAACQ", .ULTPAG_REGIVAACQ, 0, 6, "Ult.Pag. Reg.IVA Acquisti",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_ULTRIGA_REGIVAACQ", .ULTRIGA_REGIVAACQ, 0, 6, "Ult.Riga Reg.IVA Acquisti",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_ULTPAGINE_SEZACQ", .ULTPAGINE_SEZACQ, "", 32000, "Progr.Sezionali Acquisti",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_TOTIMPONACQ", .TOTIMPONACQ, 0, 9, "Impon.Acquisti",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IMPONACQINTRA", .IMPONACQINTRA, 0, 9, "Impon.Acq.Intracomunitari",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IMPONACQEXTRA", .IMPONACQEXTRA, 0, 9, "Impon.Acq.Extracomunitari",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IMPONACQ_REVERSE_CHARGE", .IMPONACQ_REVERSECHARGE, 0, 9, "Impon.Acq.Reverse Charge",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_TOTIVAACQ", .TOTIVAACQ, 0, 9, "IVA Acquisti",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IVAACQINTRA", .IVAACQINTRA, 0, 9, "IVA Acq.Intracomunitari",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IVAACQEXTRA", .PurchaseExtraVat, 0, 9, "IVA Acq.Extracomunitari",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IVAACQ_REVERSE_CHARGE", .IVAACQ_REVERSECHARGE, 0, 9, "IVA Acq.Reverse Charge",,,,, "")

            TrattaCampi(TIPO, ListFields, "LT_ULTPAG_REGIVAVEN", .ULTPAG_REGIVAVEN, 0, 6, "Ult.Pag. Reg.IVA Vendite",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_ULTRIGA_REGIVAVEN", .ULTRIGA_REGIVAVEN, 0, 6, "Ult.Riga Reg.IVA Vendite",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_ULTPAGINE_SEZVEN", .ULTPAGINE_SEZVEN, "", 32000, "Progr.Sezionali Vendite",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_TOTIMPONVEN", .TOTIMPONVEN, 0, 9, "Impon.Vendite",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IMPONVENINTRA", .IMPONVENINTRA, 0, 9, "Impon.Ven.Intracomunitari",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_TOTIVAVEN", .TOTIVAVEN, 0, 9, "IVA Vendite",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IVAVENINTRA", .IVAVENINTRA, 0, 9, "IVA Ven.Intracomunitari",,,,, "")

            TrattaCampi(TIPO, ListFields, "LT_ULTPAG_REGIVACORR", .ULTPAG_REGIVACORR, 0, 9, "Ult.Pag. Reg.IVA Corrispettivi",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_ULTRIGA_REGIVACORR", .ULTRIGA_REGIVACORR, 0, 9, "Ult.Riga Reg.IVA Corrispettivi",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_ULTPAGINE_SEZCORR", .ULTPAGINE_SEZCORR, "", 32000, "Progr.Sezionali Corrispettivi",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IMPONCORR", .IMPONCORR, 0, 9, "Impon.Corrispettivi",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IVACORR", .IVACORR, 0, 9, "IVA Corrispettivi",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_IVADASOSP", .IVADASOSP, 0, 9, "Diff.IVA x Cassa/DataDoc.",,,,, "")

            'Dati in blob
            If TIPO = TipoTrattaCampi.CopyToDB Then
                'Pulisco il BLOB
                .Blob = ""
                ' These keys must be added before the LT_BLOB call below, because that call is the
                ' step that copies Blob into its column; reading runs in the reverse order.
                .CopiaInBlob("PERCASSA_IMPONVEN", .PERCASSA_IMPONVEN)
                .CopiaInBlob("PERCASSA_IVAVEN", .PERCASSA_IVAVEN)
                .CopiaInBlob("PERCASSA_IMPONACQ", .PERCASSA_IMPONACQ)
                .CopiaInBlob("PERCASSA_IVAACQ", .PERCASSA_IVAACQ)
                .CopiaInBlob("PERCASSA_IMPONDASOSP", .PERCASSA_IMPONDASOSP)
                .CopiaInBlob("PERCASSA_IVADASOSP", .PERCASSA_IVADASOSP)
                .CopiaInBlob("SPLITPAYMENT_IMPON", .SPLITPAYMENT_IMPON)
                .CopiaInBlob("SPLITPAYMENT_IVA", .SPLITPAYMENT_IVA)
            End If
            ' On writing this stores the Blob just built; on reading it fills Blob first, so the
            ' extraction below has data to work on.
            TrattaCampi(TIPO, ListFields, "LT_BLOB", .Blob, "", 32000, "Varie",,,,, "")
            If TIPO = TipoTrattaCampi.CopyFromDB Then
                ' Each amount is fetched by the same key it was stored under and converted to
                ' Double with Conv; a key that differs from its CopiaInBlob counterpart above
                ' would read a value that was never written.
                .PERCASSA_IMPONVEN = Conv(CopiaDaBlob("PERCASSA_IMPONVEN"), VariantType.Double, "")
                .PERCASSA_IVAVEN = Conv(CopiaDaBlob("PERCASSA_IVAVEN"), VariantType.Double, "")
                .PERCASSA_IMPONACQ = Conv(CopiaDaBlob("PERCASSA_IMPONACQ"), VariantType.Double, "")
                .PERCASSA_IVAACQ = Conv(CopiaDaBlob("PERCASSA_IVAACQ"), VariantType.Double, "")
                .PERCASSA_IMPONDASOSP = Conv(CopiaDaBlob("PERCASSA_IMPONDASOSP"), VariantType.Double, "")
                .PERCASSA_IVADASOSP = Conv(CopiaDaBlob("PERCASSA_IVADASOSP"), VariantType.Double, "")
                .SPLITPAYMENT_IMPON = Conv(CopiaDaBlob("SPLITPAYMENT_IMPON"), VariantType.Double, "")
                .SPLITPAYMENT_IVA = Conv(CopiaDaBlob("SPLITPAYMENT_IVA"), VariantType.Double, "")
            End If

            ' From here the amount columns pass "{0:n2}" as format, a number with group separators
            ' and two decimals, where the earlier amounts pass an empty format.
            TrattaCampi(TIPO, ListFields, "LT_IMPOSTATRIM", .IMPOSTATRIM, 0, 9, "Imposta Trimestrale",,,,, "{0:n2}")
            TrattaCampi(TIPO, ListFields, "LT_IVADALIQ", .IVADALIQ, 0, 9, "IVA Da Liquidare",,,,, "{0:n2}")
            TrattaCampi(TIPO, ListFields, "LT_ACCONTO", .ACCONTO, 0, 9, "Acconto",,,,, "{0:n2}")
            TrattaCampi(TIPO, ListFields, "LT_IVAACREDITO", .IVAACREDITO, 0, 9, "IVA Credito",,,,, "{0:n2}")
            TrattaCampi(TIPO, ListFields, "LT_IVAADEBITO", .IVAADEBITO, 0, 9, "IVA Debito",,,,, "{0:n2}")
            TrattaCampi(TIPO, ListFields, "LT_PLAFOND_ART8C", .PLAFOND_ART8C, 0, 9, "Plafond Art.8/C",,,,, "{0:n2}")
            TrattaCampi(TIPO, ListFields, "LT_ARROTIVA", .ARROTIVA, 0, 9, "IVA Arrotondata",,,,, "{0:n2}")
            TrattaCampi(TIPO, ListFields, "LT_IVAVERSATA", .IVAVERSATA, 0, 9, "IVA Versata",,,,, "{0:n2}")
            TrattaCampi(TIPO, ListFields, "LT_PAGAM_CONTOCORRENTE", .PAGAM_CONTOCORRENTE, "", 5, "CC Versamento IVA",,,,, "")
            ' The default comes from DataLiq_Default, so _DataLiq should already hold the
            ' settlement date when this list is processed.
            TrattaCampi(TIPO, ListFields, "LT_PAGAM_DATALIQUIDAZIONE", .PAGAM_DATALIQUIDAZIONE, DataLiq_Default, 32000, "Data Versamento IVA",,,,, "")
            TrattaCampi(TIPO, ListFields, "LT_PAGAM_IVALIQ", .PAGAM_IVALIQ, 0, 9, "IVA Liquidata",,,,, "{0:n2}")
            ' These last columns pass an empty label and leave the trailing optional arguments at
            ' their defaults; LT_DATAEFFREG defaults to the current time through Now.
            TrattaCampi(TIPO, ListFields, "LT_PAGAM_RIFMOVCONT", .RifMovCont, 0, 32000, "")
            TrattaCampi(TIPO, ListFields, "LT_PAGAM_RIFMOVCONT2", .RifMovCont2, 0, 32000, "")
            TrattaCampi(TIPO, ListFields, "LT_OPERATORE", .Operatore, "", 2, "")
            TrattaCampi(TIPO, ListFields, "LT_DATAEFFREG", .DataEffReg, Now, 32000, "")

        End With

    End Sub

    ''' <summary>
    ''' Adds 16 days to _DataLiq and moves a weekend result to the following Monday: from a
    ''' Thursday, sixteen days later is a Saturday, plus two gives Monday; from a Friday it is a
    ''' Sunday, plus one gives Monday.
    ''' </summary>
    Private Function DataLiq_Default() As Date
        Dim Result As Date = _DataLiq.AddDays(16)
        If Result.DayOfWeek = DayOfWeek.Saturday Then Result = Result.AddDays(2)
        If Result.DayOfWeek = DayOfWeek.Sunday Then Result = Result.AddDays(1)
        Return Result
    End Function

#Region "Sovrapposizione Property per gestione chiave"

    ''' <summary>
    ''' A DataLiq of #1/1/2000# keeps the current _DataLiq, and any other date replaces it. When
    ''' DeleteDetails is True, which is the default, the result of DeleteLiquidazione_Righe is
    ''' merged into DBCLASS_ULTERR with SommaErrore. Elimina_Stop receives the combined code and
    ''' produces the return value.
    ''' </summary>
    Public Overloads Function Elimina(ByVal DataLiq As Date, Optional ByVal DeleteDetails As Boolean = True,
                                      Optional ByVal LabelValidate As Object = Nothing,
                                      Optional ByVal NoVerify As Boolean = True) As Integer
        Elimina_Start(LabelValidate)
        If DataLiq <> #1/1/2000# Then _DataLiq = DataLiq
        If DeleteDetails Then Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, Me.DeleteLiquidazione_Righe(_DataLiq))
        Return Elimina_Stop(Me.DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Detail rows are saved through SaveLiquidazione_Righe only when SaveDetails is True, and
    ''' their error code is merged into DBCLASS_ULTERR before Salva_Stop returns. Unlike Elimina,
    ''' the date is applied to _DataLiq before Salva_Start runs, and detail saving is off by default
    ''' while detail deletion is on.
    ''' </summary>
    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True,
                                    Optional ByVal DBM As DBMaster = Nothing,
                                    Optional ByVal LabelValidate As Object = Nothing,
                                    Optional ByVal DataLiq As Date = #1/1/2000#,
                                    Optional ByVal SaveDetails As Boolean = False) As Integer
        If DataLiq <> #1/1/2000# Then _DataLiq = DataLiq
        Salva_Start(NoVerify, DBM, LabelValidate)
        If SaveDetails Then Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, Me.SaveLiquidazione_Righe(_DataLiq))
        Return Salva_Stop(Me.DBCLASS_ULTERR)
    End Function

#End Region

End Class
