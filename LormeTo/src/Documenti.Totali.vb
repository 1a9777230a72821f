' Exposes the document's totals and breakdowns, builds the send-by-mail defaults and logs each
' send, and names archive (GED) files. It also computes the CONAI packaging contribution for a
' row, keeps postal codes aligned, rolls back the numbering counter and finds or creates a
' customer record. GetTotImponXSpesometro calls ValorizzaFattura to refresh Valorizza_Esenz before
' reading it. GetGEDKey combines GetGEDTipoDoc with GetGEDNomeFile. Print_Special_Before prepares
' the send dialog's data, and Print_Special_After stores a Comunicazioni record for what was sent.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_BaseUC

Partial Public Class Documenti
    Inherits DBClass

    Public Function GetTotImponEuro() As Double
        Return Me.TotImponEuro
    End Function
    Public Function GetTotImposEuro() As Double
        Return Me.TotImposEuro
    End Function

    Public Function GetTotImpon() As Double
        Return Me.TotImpon
    End Function
    ''' <summary>
    ''' Starts from the caller's header taxable total and subtracts the Impon of each exemption row
    ''' whose code matches an entry of CodEsenzDaEscludere. Codes are compared as strings. A code
    ''' listed twice is subtracted twice. Example: total 1000, rows E1=200 and E2=50, list {E1}
    ''' gives 800, which is then rounded to GBL_ARROTONDAMENTO_EURO.
    ''' </summary>
    Public Function GetTotImponXSpesometro(TotImponDaTestata As Double, CodEsenzDaEscludere As ArrayList) As Double
        Dim TotImpon As Double = TotImponDaTestata
        ' Rebuilds the exemption breakdown so the loop below reads values that match the current
        ' rows.
        Me.ValorizzaFattura(False)
        Dim R_Esenz As Documenti_Valorizza_Esenz = New Documenti_Valorizza_Esenz
        For Each R_Esenz In Me.Valorizza_Esenz
            For Each CodEsen As String In CodEsenzDaEscludere
                If Conv(R_Esenz.Esenz, VariantType.String, "") = Conv(CodEsen, VariantType.String, "") Then
                    TotImpon -= R_Esenz.Impon
                End If
            Next
        Next

        TotImpon = Arrotonda(TotImpon, GBL_ARROTONDAMENTO_EURO, False)

        Return TotImpon
    End Function
    Public Function GetTotEsenz() As Double
        Return Me.TotCodiciEsenzioni
    End Function
    Public Function GetTotEsente() As Double
        Return Me.TotEsente
    End Function
    Public Function GetTotImpos() As Double
        Return Me.TotImpos
    End Function
    Public Function GetTotNonImpon() As Double
        Return Me.TotNonImpon
    End Function

    ''' <summary>
    ''' Lazily computes the total and caches it in TotFat. The sum of taxable, tax and exemption
    ''' totals is built only while TotFat is 0 and is rounded with the currency's rounding. Example:
    ''' 100 + 22 + 5 gives 127. A document whose real total is 0 repeats the calculation on every
    ''' call.
    ''' </summary>
    Public Function GetTotFat() As Double
        If Me.TotFat = 0 Then
            Me.TotFat += Me.TotImpon + Me.TotImpos + Me.TotCodiciEsenzioni
            Me.TotFat = Arrotonda(Me.TotFat, Me.sValuta_Arrotondamento, False)
        End If
        Return Me.TotFat
    End Function

    Public Function GetTotDaPagare() As Double
        Return Me.TotDaPagare
    End Function

    Public Overridable Function GetTotMerce() As Double
        Return Me.TotMerce
    End Function
    ''' <summary>
    ''' Withholding base is the goods part plus transport, packaging, assembly and collection
    ''' charges. Example: 500 + 20 + 10 + 0 + 5 gives 535.
    ''' </summary>
    Public Overridable Function GetTotXCalcoloRitenute() As Double
        Dim X As Double = Me.TotMerceXCalcoloRitenute
        X += Me.SpTrasp
        X += Me.SpImb
        X += Me.SpMontaggio
        X += Me.SpIncasso
        Return X
    End Function
    Public Function GetElencoScadenze() As String
        Return Me.sELENCOSCADENZE
    End Function
    Public Function GetElencoIVA() As String
        Return Me.sELENCOIVA
    End Function

    ''' <summary>
    ''' These accessors turn any exception raised while reading the collection into Nothing, so
    ''' callers must check for Nothing rather than catch.
    ''' </summary>
    Public Function GetColl_Valorizza_IVA() As Collection
        Try
            Return Me.Valorizza_IVA
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function GetColl_Valorizza_Esenz() As Collection
        Try
            Return Me.Valorizza_Esenz
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function GetColl_Valorizza_Controp() As Collection
        Try
            Return Me.Valorizza_Controp
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' An index that the collection rejects yields Nothing instead of an exception. The same holds
    ''' for the two accessors below.
    ''' </summary>
    Public Function GetElemento_Valorizza_IVA(Indice As Integer) As Documenti_Valorizza_IVA
        Dim R As Documenti_Valorizza_IVA
        Try
            R = Me.Valorizza_IVA(Indice)
        Catch ex As Exception
            R = Nothing
        End Try
        Return R
    End Function
    Public Function GetElemento_Valorizza_Esenz(Indice As Integer) As Documenti_Valorizza_Esenz
        Dim R As Documenti_Valorizza_Esenz
        Try
            R = Me.Valorizza_Esenz(Indice)
        Catch ex As Exception
            R = Nothing
        End Try
        Return R
    End Function
    Public Function GetElemento_Valorizza_Controp(Indice As Integer) As Documenti_Valorizza_Controp
        Dim R As Documenti_Valorizza_Controp
        Try
            R = Me.Valorizza_Controp(Indice)
        Catch ex As Exception
            R = Nothing
        End Try
        Return R
    End Function

    ''' <summary>
    ''' Records a sent document as a Comunicazioni entry. The key defaults are loaded first so that
    ''' fields not set here have values. Channel, subject and recipient are then stored, dated
    ''' today, and the record is saved.
    ''' </summary>
    Public Overrides Sub Print_Special_After(ByVal Canale As String, ByVal Oggetto As String, ByVal IndirizzoDest As String, ByVal CliFor As String, ByVal Note As String, ByVal Altro As String)
        Dim R As Comunicazioni_Chiave = New Comunicazioni_Chiave
        R.GetKeyDefaultValue()
        R.Canale = Canale
        R.Oggetto = Oggetto
        R.IndirizzoDest = IndirizzoDest
        R.DataCom = Now.Date
        Dim RC_Comunicazioni As Comunicazioni = New Comunicazioni(R, Nothing)

        RC_Comunicazioni.CliFor = CliFor
        RC_Comunicazioni.CodArt = ""
        RC_Comunicazioni.Note = Note

        RC_Comunicazioni.Salva(True, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Builds the send dialog defaults from the billing party's record: fax, email, recipient name,
    ''' subject and body. Any exception returns Nothing.
    ''' </summary>
    Public Overrides Function Print_Special_Before() As GestForm_Print_Special
        Dim R As GestForm_Print_Special
        Try
            Dim R_Anag As Anag = Gea.GetAnag(CliForFat)
            R.FaxNumber = R_Anag.DatiAnag.Fax
            R.EMailAddress = R_Anag.DatiAnag.EMail
            ' For customer or supplier invoices and orders, a type-specific email replaces the
            ' general one only when it is not empty.
            Select Case W_Tipo
                Case GEA_TipoDocumento.FatturaClienti
                    If Conv(R_Anag.EmailFattCli, VariantType.String, "") <> "" Then
                        R.EMailAddress = Conv(R_Anag.EmailFattCli, VariantType.String, "")
                    End If
                Case GEA_TipoDocumento.FatturaFornitori
                    If Conv(R_Anag.EmailFattFor, VariantType.String, "") <> "" Then
                        R.EMailAddress = Conv(R_Anag.EmailFattFor, VariantType.String, "")
                    End If
                Case GEA_TipoDocumento.OrdineClienti
                    If Conv(R_Anag.EmailOrdCli, VariantType.String, "") <> "" Then
                        R.EMailAddress = Conv(R_Anag.EmailOrdCli, VariantType.String, "")
                    End If
                Case GEA_TipoDocumento.OrdineFornitori
                    If Conv(R_Anag.EmailOrdFor, VariantType.String, "") <> "" Then
                        R.EMailAddress = Conv(R_Anag.EmailOrdFor, VariantType.String, "")
                    End If
            End Select


            R.CliFor = Me.CliForFat
            R.Destination = R_Anag.DatiAnag.RagSoc
            Select Case W_Tipo
                ' W_Tipo values 1 to 4 use the description, number and date, followed by the
                ' company name.
                Case 1, 2, 3, 4
                    R.Subject = Conv(Me.TipoDocumento_Desc + " N." + Conv(Me.Num_Es.Numero, VariantType.String, "") + " del " + ConvDS(Me.Num_Es.Data), VariantType.String, "") + " di " + GetCOMPANY_NAME()
                Case Else
                    Dim WTipoDesc As String = Conv(Me.TipoDocumento_Desc, VariantType.String, "")
                    If WTipoDesc = "" Then WTipoDesc = "DOCUMENTO"
                    ' Other types join series, number and extension with no separators, and an
                    ' empty description becomes "DOCUMENTO".
                    R.Subject = Conv(WTipoDesc + " N." +
                                     Conv(Me.Num_Es.Serie, VariantType.String, "") +
                                     Conv(Me.Num_Es.Numero, VariantType.String, "") +
                                     Conv(Me.Num_Es.Ext, VariantType.String, ""), VariantType.String, "")

                    ' The date is added only when its year is after 2000, so an unset or default
                    ' date is left out of the subject.
                    If Me.Num_Es.Data.Year > 2000 Then
                        R.Subject = R.Subject + " del " + ConvDS(Me.Num_Es.Data)
                    End If

                    ' Documents that are not customer documents get a "Vs." prefix. Customer
                    ' documents end with the company name.
                    If Not (Me.IsCliente) Then
                        R.Subject = "Vs." + R.Subject
                    Else
                        R.Subject = R.Subject + " di " + GetCOMPANY_NAME()
                    End If

            End Select
            ' A configured global email note replaces the translated default greeting entirely.
            If Gea.GetGBL_NOTEEMAIL = "" Then
                R.Body = Traduci("Inviamo in allegato quanto in oggetto", GlobalLanguage.Italiano, True, True, False) + vbNewLine
                R.Body = R.Body + vbNewLine + Traduci("Cordiali Saluti", GlobalLanguage.Italiano, True, True, False) + vbNewLine + GetCOMPANY_NAME()
            Else
                R.Body = Gea.GetGBL_NOTEEMAIL()
            End If

            Return R
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds the document notes to the print detail lines, either before the body ("PRIMA") or after
    ''' it ("DOPO"). This happens only when notes exist and the matching flag is set. Notes are
    ''' wrapped at 100 characters per line. A blank separator always sits between the notes and the
    ''' body. Any other Tipo prints the notes with no separator.
    ''' </summary>
    Public Sub Print_LoadDetailsPrintLine_NoteTestata(ByVal Tipo As String)
        Dim I As Integer
        Dim NR As Integer
        Dim WRiga As String
        Dim WNote As String
        If Conv(Me.NoteDoc, VariantType.String, "") = "" Then
            Exit Sub
        End If
        If Tipo = "PRIMA" And Not (Me.StNoteTesta) Then
            Exit Sub
        End If
        If Tipo = "DOPO" And Not (Me.StNoteCoda) Then
            Exit Sub
        End If
        WNote = ""
        WRiga = Me.NoteDoc
        WRiga = ConvSMultilineMaxChr(WRiga, 100, True)
        If Tipo = "DOPO" Then
            Print_DetailLine.Add("", Nothing, Nothing, Nothing)
        End If
        ' Each wrapped line of the memo becomes its own detail line, indexed from 1.
        NR = NRigheCampoMemo(WRiga)
        For I = 1 To NR
            Print_DetailLine.Add(WNote + RigaCampoMemo(WRiga, I), Nothing, Nothing, Nothing)
        Next

        If Tipo = "PRIMA" Then
            Print_DetailLine.Add("", Nothing, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The key combines the document-type code with the generated file name. When a suffix is
    ''' given, the generated name is passed through IOFileProperty_NameWithoutExt and joined to the
    ''' suffix with an underscore. No extension is added afterwards.
    ''' </summary>
    Public Function GetGEDKey(Optional ByVal NomeFile As String = "") As GED_Documenti_Chiave
        Dim Key As GED_Documenti_Chiave = New GED_Documenti_Chiave

        Key.TipoDoc = Me.GetGEDTipoDoc
        Key.NomeFile = Me.GetGEDNomeFile()

        If NomeFile <> "" Then
            Key.NomeFile = IOFileProperty_NameWithoutExt(Key.NomeFile) + "_" + NomeFile
        End If

        Return Key
    End Function

    ''' <summary>
    ''' Customer DDT, invoice and order map to short codes, and the supplier versions add "_A".
    ''' Every other type falls back to "DOC".
    ''' </summary>
    Private Function GetGEDTipoDoc() As String
        Dim Rit As String = ""
        Select Case W_Tipo
            Case GEA_TipoDocumento.DDTClienti
                Rit = "DDT"
            Case GEA_TipoDocumento.FatturaClienti
                Rit = "FAT"
            Case GEA_TipoDocumento.OrdineClienti
                Rit = "ORD"
            Case GEA_TipoDocumento.DDTFornitori
                Rit = "DDT_A"
            Case GEA_TipoDocumento.FatturaFornitori
                Rit = "FAT_A"
            Case GEA_TipoDocumento.OrdineFornitori
                Rit = "ORD_A"
            Case Else
                Rit = "DOC"
        End Select

        Return Rit
    End Function
    ''' <summary>
    ''' Name layout: GED prefix, type code, then either year_[series]number[_ext]_ or
    ''' ND+series_+date_, then the cleaned party name, "_", W_Numero and ".PDF". If an exception
    ''' occurs inside the Try, it is swallowed and whatever part of Filename was already built is
    ''' kept.
    ''' </summary>
    Public Function GetGEDNomeFile(Optional ByVal wCLI As String = "") As String
        Dim R As String
        Dim Filename As String
        Dim vElenco() As String
        Dim sStringa As String
        Dim n As Integer
        Filename = ""
        Try
            Filename = Me.GetGEDTipoDoc + "_"
            ' Unnumbered documents and pro-forma invoices have no definitive number, so the date
            ' is used in its place.
            If Num_Es.Numero <> 0 And TipoDocumento <> Gea.GetGBL_TIPOFATTURA_FATTURAPROFORMA() Then
                Filename += Conv(Num_Es.Anno, VariantType.String, "") + "_"
                If Conv(Num_Es.Serie, VariantType.String, "") <> "" Then
                    Filename += Conv(Num_Es.Serie, VariantType.String, "")
                End If
                Filename += Conv(Num_Es.Numero, VariantType.String, "")

                If Conv(Num_Es.Ext, VariantType.String, "") <> "" Then
                    Filename += "_" + Conv(Num_Es.Ext, VariantType.String, "")
                End If
                Filename += "_"
            Else
                Filename += "ND" + Num_Es.Serie + "_"
                Filename += ConvD_AAAAMMGG(Num_Es.Data, False)
                Filename += "_"
            End If
            'Cliente/Spedizione
            If Conv(wCLI, VariantType.String, "") = "" Then
                ' With no name supplied, the billing party's company name is used.
                Dim RBase As AnagRead = Gea.GetAnagRead(CliForFat)
                wCLI = RBase.DatiAnag.RagSoc
            End If
            'Sostitusico gli spazi con degli '_'
            wCLI = wCLI.Replace(" ", "_")
            'Sostituisco i punti ('.') con nulla
            wCLI = wCLI.Replace(".", "")
            'estraggo la ragione sociale
            vElenco = New String() {"SNC", "SRL", "_DI_"}
            sStringa = ""
            n = 0
            ' Each marker is searched case-insensitively in the name already truncated by earlier
            ' markers, and the name is cut just before it. Example: "BETA COSTRUZIONI S.R.L."
            ' becomes "BETA_COSTRUZIONI_SRL", is cut to "BETA_COSTRUZIONI_", and the trailing
            ' underscore is dropped below.
            For Each sStringa In vElenco
                n = InStr(UCase(wCLI), sStringa)
                If n > 0 Then
                    wCLI = Mid(wCLI, 1, n - 1)
                End If
            Next
            'elimino eventuali filename sfasati per la troncatura della ragione sociale
            If Right(wCLI, 1) = "_" Then
                wCLI = Mid(wCLI, 1, Len(wCLI) - 1)
            End If

            Filename += Conv(wCLI, VariantType.String, "")
        Catch ex As Exception
        End Try

        R = Gea.GED_AddPref2FileName() + Filename + "_" + Conv(Me.W_Numero, VariantType.String, "") + ".PDF"

        ' When the company name begins with this specific value, the trailing "_" plus W_Numero is
        ' left out of the name.
        If UCase(Mid(ClsB_Base.Global.GetCOMPANY_NAME(), 1, 15)) = "ESEMPIO ALFREDO" Then
            R = Gea.GED_AddPref2FileName() + Filename + ".PDF"
        End If

        Return R
    End Function


    ''' <summary>
    ''' Works only when packaging handling is enabled globally. It fills the row's total
    ''' contribution and the chargeable share, both rounded to GBL_ARROTONDAMENTO_EURO. The row is
    ''' passed ByRef and updated in place. Without an article code or with a quantity of 0 or less,
    ''' both fields are set to 0.
    ''' </summary>
    Public Sub CalcolaConai(ByRef Prodotto As Documenti_Riga)
        If Gea.GetGBL_IMBALLI Then
            Dim WImb As String = Conv(Prodotto.Art, VariantType.String, "")
            Dim WQta As Single = Conv(Prodotto.Qta.Qta, VariantType.Single, "")

            Dim RMaga As MagaRead
            Dim RImballoTab As ImballoTab
            Dim ImballoTab_CostoXTon As Double
            Dim TaraLordo As Double
            Dim WTotContrConai As Double = 0
            Dim WImpConai As Double = 0
            If WImb <> "" And WQta > 0 Then
                RMaga = Gea.GetMagaRead(WImb)
                If RMaga.ImportoConaiCobat > 0 Then
                    'Importo contributo espresso a kg
                    WTotContrConai = RMaga.ImportoConaiCobat * WQta
                Else
                    ' With no per-unit amount, the contribution is cost per ton times weight
                    ' divided by 1,000,000. Weight is tare times quantity, or unit weight times
                    ' quantity when the tare gives 0. Example: cost 50, tare 2, quantity 100 gives
                    ' 50 × 200 / 1,000,000 = 0.01.
                    If Conv(RMaga.TipoImballo, VariantType.String, "") <> "" Then
                        RImballoTab = Gea.GetImballoTab(Conv(RMaga.TipoImballo, VariantType.String, ""))
                        'Informazioni contributo conai dal tipo di imballo
                        ImballoTab_CostoXTon = Conv(RImballoTab.COSTOXTONN, VariantType.Double, "")

                        TaraLordo = Conv(RMaga.Tara * WQta, VariantType.Double, "")
                        If TaraLordo = 0 Then
                            TaraLordo = Conv(RMaga.PESOUNIT * WQta, VariantType.Double, "")
                        End If
                        WTotContrConai = Conv(ImballoTab_CostoXTon * TaraLordo / 1000000, VariantType.Double, "")
                    End If
                End If

                'Arrotondo totale contributo conai
                WTotContrConai = Arrotonda(WTotContrConai, GBL_ARROTONDAMENTO_EURO, False)

                'Percentuale conai da anagrafica cliente   
                If Conv(Me.PercConai, VariantType.Single, "") > 0 Then
                    ' The chargeable share is the customer's percentage of the total. Example: a
                    ' total of 10 at 30% gives 3. With no percentage set, it stays 0.
                    WImpConai = WTotContrConai * Conv(Me.PercConai, VariantType.Single, "") / 100
                    'Arrotondo imponibile conai
                    WImpConai = Arrotonda(WImpConai, GBL_ARROTONDAMENTO_EURO, False)
                End If
            End If

            Prodotto.ImpConai = WImpConai
            Prodotto.TotContrConai = WTotContrConai
        End If

    End Sub

    ''' <summary>
    ''' Keeps the two postal code fields aligned. An empty Zip is filled from CAP, formatted to 5
    ''' characters by ConvNSConZero. Otherwise CAP is overwritten with Zip converted to Long.
    ''' </summary>
    Public Sub AllineamentoCapZIP()
        'verifica che non sia settato solo uno dei due campi
        If Conv(Me.DatiAnagSped.Zip, VariantType.String, "") = "" Then
            Me.DatiAnagSped.Zip = ConvNSConZero(Me.DatiAnagSped.CAP, 5) 'sistemato per arrivare al numero di albaran 1219
        Else
            Me.DatiAnagSped.CAP = Conv(Me.DatiAnagSped.Zip, VariantType.Long, "")
        End If
    End Sub

    ''' <summary>
    ''' Moves the shared counter back one step for the given series. The update matches only a row
    ''' whose value is "year-number" for the deleted document, so it changes something only when
    ''' that document was the last one issued. Example: the key for number 15 becomes the key for
    ''' number 14. Errors are swallowed.
    ''' </summary>
    Public Sub EliminaDoc_RiportaIndietroProgressivo(ByVal SerieElim As String, ByVal AnnoDocElim As Long, ByVal NumDocElim As Long)
        Try
            'Salvo (come esempio!!) il provvedimento che collegava l'eliminazione dell'ultimo
            'documento con il riporto indietro del progressivo n.doc

            '15/06/12 (provedimento) 
            '*********************************************************************************************
            'Creo chiave Storico conta documenti condiviso
            Dim WKeyAnnoDoc As String = ConvSSFixedLength(Conv(AnnoDocElim, VariantType.String, ""), 4, False) + "-" + Conv(NumDocElim, VariantType.String, "")
            Dim WKeyAnnoDocInd As String = ConvSSFixedLength(Conv(AnnoDocElim, VariantType.String, ""), 4, False) + "-" + Conv(NumDocElim - 1, VariantType.String, "")
            Dim sSQL As String
            sSQL = "UPDATE TA_PRGEST SET" +
                     " TA_VALORE = " + CSQL(WKeyAnnoDocInd, ConvSQL.Stringa, False) +
                     " WHERE TA_COD = " + CSQL(SerieElim, ConvSQL.Stringa, False) +
                      " AND TA_VALORE = " + CSQL(WKeyAnnoDoc, ConvSQL.Stringa, False)
            DBFunct.ExecuteSQL(sSQL, Nothing, "", Nothing, False, False, 0, 1, False, Nothing, "", True, False)
            '*********************************************************************************************
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns iCodCli when that record exists. Otherwise it returns the code found for the VAT
    ''' number. Failing both, it fills a record under iCodCli, saves it and returns its code.
    ''' Payment and currency, when given, go to both the customer and supplier fields.
    ''' </summary>
    Public Function GetCodiceClienteOrInsertAnag(iCodCli As String, iDatiAnag As Global_DatiAnag, iPIVA As String, iCodFisc As String, Optional iCodPagam As String = "", Optional iCodDivisa As String = "") As String
        Dim R As Anag = New Anag("", False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        If Conv(iCodCli, VariantType.String, "") <> "" Then
            R = Gea.GetAnag(Conv(iCodCli, VariantType.String, ""))
            If R.Exist Then
                Return Conv(iCodCli, VariantType.String, "")
            End If
        End If
        ' When iCodCli is empty, this lookup runs on the blank Anag created above.
        Dim WCodCli As String = R.GetCodiceFromPIVA(iPIVA)
        If Conv(WCodCli, VariantType.String, "") <> "" Then
            Return Conv(WCodCli, VariantType.String, "")
        Else
            If Conv(iCodCli, VariantType.String, "") <> "" Then
                ' A numeric code is zero-padded to 5 digits, for example "42" becomes "00042".
                ' Non-numeric codes are kept as given.
                Dim WCodCliNew As String = ConvNSConZero(Conv(iCodCli, VariantType.Long, ""), 5)
                If IsNumeric(iCodCli) Then
                    iCodCli = WCodCliNew
                End If
            End If
            R = Gea.GetAnag(iCodCli)
            R.DatiAnag = iDatiAnag
            R.PartitaIva = iPIVA
            R.CodFiscale = iCodFisc
            If Conv(iCodPagam, VariantType.String, "") <> "" Then
                R.Pagam = iCodPagam
                R.Pagam_F = iCodPagam
            End If
            If Conv(iCodDivisa, VariantType.String, "") <> "" Then
                R.VALUTA = iCodDivisa
                R.VALUTA_F = iCodDivisa
            End If

            R.Salva(True, Nothing, Nothing, "", True)
            Return R.Codice
        End If
    End Function
End Class
