Imports ClsB_Base.Errore
Imports ClsB_Base.IO
Imports ClsB_Base.Global
Imports System.IO
Imports System.Xml
Imports System.Text

''' <summary>
''' Collects instalments for one disposal type (TipoDispo RB, BO, RI, MV or another code) and writes
''' them as CBI text or SEPA XML. Set IBANMittente before generating: the sender ABI, CAB and
''' account come only from it, and the ABI appears in file names and records.
''' </summary>
Public Class DistintaCBI


    Private TipoDispo As String

    Private CUC_CBI As String = ""
    Public Property CUCMittente As String
        Get
            Return CUC_CBI
        End Get
        Set(ByVal value As String)
            CUC_CBI = value
        End Set
    End Property
    Private Sia As String = ""
    Public Property SiaMittente As String
        Get
            Return Sia
        End Get
        Set(ByVal value As String)
            Sia = value
        End Set
    End Property
    Private AbiMitt As String = ""
    Private CabMitt As String = ""
    Private CCMitt As String = ""

    Private IBANMitt As String = ""
    Public Property IBANMittente As String
        Get
            Return IBANMitt
        End Get
        Set(ByVal value As String)
            ' ABI, CAB and account are derived here only. Changing them takes a new IBAN
            ' assignment.
            Dim wc As New Global_ContiCorrente
            IBANMitt = value
            wc.IBAN = IBANMitt
            Call wc.GetAbiCabCC_FromIBAN()
            AbiMitt = wc.Abi
            CabMitt = wc.Cab
            CCMitt = wc.NumCC
        End Set
    End Property
    '''<summary>
    ''' Identificativo Mandati (SEPA_IdMittente)
    ''' </summary>
    Public SEPA_IdMittente As String = ""
    Public Supporto As String = ""
    Public RagSocMitt As String = ""
    Public RagSoc2Mitt As String = ""
    Public RagSoc3Mitt As String = ""
    Public PivaMitt As String = ""
    ''' <summary>
    ''' Running totals, reset and recomputed by each generator.
    ''' </summary>
    Private TotDispo As Integer = 0
    Private TotImpo As Double = 0


    Private Dispo As New Collection
    ''' <summary>
    ''' Sender name and address are read from company settings at construction. Supporto is the
    ''' AAMMGG date plus the name fitted to 26, 32 characters in all.
    ''' </summary>
    Public Sub New(ByVal TipoDisposizione As String)
        TipoDispo = TipoDisposizione
        Call ClearCollection(Dispo)

        Supporto = ConvD_AAMMGG(Now) & ConvSSFixedLength(GetCOMPANY_NAME, 26)

        RagSocMitt = GetCOMPANY_NAME()
        RagSoc2Mitt = GetCOMPANY_ADDRESS()
        RagSoc3Mitt = ""
        ' RagSoc3Mitt reads "CAP City (PR)", e.g. "20900 MONZA (MB)". The CAP is left out when it
        ' is zero, and the parentheses when the province is empty.
        If COMPANY_CAP <> 0 Then RagSoc3Mitt = Conv(GetCOMPANY_CAP(), VariantType.String) + " "
        RagSoc3Mitt = RagSoc3Mitt & GetCOMPANY_CITY()
        If Conv(COMPANY_PROV, vbString) <> "" Then RagSoc3Mitt = RagSoc3Mitt + " (" + Conv(GetCOMPANY_PROV(), VariantType.String) + ")"
        PivaMitt = GetCOMPANY_PIVA()
    End Sub
    ''' <summary>
    ''' Adds one instalment and derives the client ABI, CAB and account from wIBAN. The order of
    ''' calls is the order of instalments in every file.
    ''' </summary>
    Sub AggiungiDisposizione(ByVal DataScad As Date, ByVal Importo As Double, ByVal wIBAN As String, ByVal wBIC As String, ByVal wDivisa As String, ByVal Banca As String, _
                             ByVal RagsocDest As String, ByVal Ragsoc2Dest As String, ByVal IndiDest As String, ByVal Indi2Dest As String, ByVal Causale As String, _
                             ByVal pivaDest As String, ByVal CodiceDest As String, _
                             Optional ByVal Dest_Zip As String = "", Optional ByVal Dest_Com As String = "", Optional ByVal Dest_Prov As String = "", _
                             Optional ByVal Dest_Naz As String = "", Optional ByVal wSEPA_IDMandato As String = "", Optional ByVal wSEPA_DataMandato As Date = #1/1/1901#, _
                             Optional ByVal wCodiceMAV As String = "")
        Dim wd As New DisposizioniCBI
        Dim wContoCorrente As New Global_ContiCorrente

        wd.DataScad = DataScad
        wd.Importo = Importo
        wd.Divisa = Conv(wDivisa, vbString)
        wd.IBAN = wIBAN
        wd.BIC = Conv(wBIC, vbString)
        wContoCorrente.IBAN = wIBAN
        Call wContoCorrente.GetAbiCabCC_FromIBAN()
        wd.Abi = wContoCorrente.Abi
        wd.Cab = wContoCorrente.Cab
        wd.CC = wContoCorrente.NumCC
        wd.Banca = Banca
        wd.CodiceDest = CodiceDest
        wd.RagsocDest = RagsocDest
        wd.Ragsoc2Dest = Ragsoc2Dest
        wd.IndiDest = IndiDest
        wd.Indi2Dest = Indi2Dest
        wd.Causale = Causale
        wd.pivaDest = pivaDest
        wd.ZipDest = Dest_Zip
        wd.ComDest = Dest_Com
        wd.ProvDest = Dest_Prov
        wd.NazDest = Dest_Naz

        ' In the old format, city and province are taken from Indi2Dest when it looks like "MONZA
        ' (MB)". There "(" at 7 and ")" at 10 are 3 apart, giving province "MB" and city "MONZA "
        ' with its trailing blank. Without a two-letter group in parentheses nothing is set.
        If Dest_Com = "" Then ' Cerco Citta Prov negli Altri Dati, se Citta non presente nel Vecchio Formato
            ' l'Indirizzo e' TOTALE_INDIRIZZO senza CAP con Realtiva Citta e Provincia ad esempio
            ' MONZA (MB)
            Dim wPos1 As String
            Dim wPos2 As String
            wPos1 = InStr(wd.Indi2Dest, "(")
            wPos2 = InStr(wd.Indi2Dest, ")")
            If wPos1 + 3 = wPos2 Then
                wd.ProvDest = Mid(wd.Indi2Dest, wPos1 + 1, 2)
                wd.ComDest = Mid(wd.Indi2Dest, 1, wPos1 - 1)
            End If
        End If

        wd.SEPA_IdMandato = wSEPA_IDMandato
        wd.SEPA_DataMandato = wSEPA_DataMandato
        wd.CodiceMAV = wCodiceMAV


        ' No duplicate check is made; the same instalment added twice is written twice.
        Dispo.Add(wd)
    End Sub

    ''' <summary>
    ''' Builds a CBI SEPA direct-debit XML (CBISDDReqLogMsg), CORE and one-off (OOFF), with one
    ''' PmtInf per instalment. With CreateFileOnBrowser the XML is built in memory and sent as a
    ''' download; otherwise it is written to the export folder.
    ''' </summary>
    Sub GeneraFileIncassiSEPA(Optional ByVal CreateFileOnBrowser As Boolean = False)
        Dim wRecord As DisposizioniCBI
        ' The name ends in date and time to the second. ID is this name without extension and
        ' becomes MsgId and the prefix of every EndToEndId, so two files made in the same second
        ' repeat them.
        Dim NomeFile As String = GetPath_Export() + "\SEPA_" + Conv(TipoDispo, vbString) + "_" + Conv(AbiMitt, vbString) + "_" + ConvD_AAMMGG(Now) + "_" + ConvD_OOMMSS(Now) + ".XML"
        Dim NomeOggetto As String = IOFileProperty_Name(NomeFile)
        Dim ID As String = IOFileProperty_NameWithoutExt(NomeFile)

        Dim Controllo As New ArrayList

        ' Totals are recomputed from the current list on every call. CtrlSum must equal the sum of
        ' the InstdAmt values.
        TotDispo = Dispo.Count
        TotImpo = 0
        For Each wRecord In Dispo
            Dim Arrotond As Double = Arrotonda(wRecord.Importo, GBL_ARROTONDAMENTO_EURO)
            TotImpo = Arrotonda(TotImpo + Arrotond, GBL_ARROTONDAMENTO_EURO)
        Next wRecord

        Dim ms As MemoryStream
        Dim sw As XmlTextWriter
        ms = New MemoryStream()
        sw = Nothing


        '*************************************************************************************************************************
        '*************************************************************************************************************************

        If CreateFileOnBrowser Then
            sw = New XmlTextWriter(ms, Encoding.UTF8)
        Else
            Call IOPathCreate(IOFileProperty_Path(NomeFile))
            sw = New XmlTextWriter(NomeFile, Encoding.UTF8)
        End If

        Try
        sw.Formatting = Formatting.Indented

        sw.WriteStartDocument()
        sw.WriteStartElement("CBISDDReqLogMsg") ' <!-- ROOT -->
        sw.WriteAttributeString("xsi:schemaLocation", "urn:CBI:xsd:CBISDDReqLogMsg.00.01.00 CBISDDReqLogMsg.00.01.00.xsd")
        sw.WriteAttributeString("xmlns", "urn:CBI:xsd:CBISDDReqLogMsg.00.01.00")
        sw.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")

        sw.WriteStartElement("GrpHdr") ' <!-- HEADER DEL MESSAGGIO -->
        '<MsgId>FCD_20131217_1056_A</MsgId> 
        sw.WriteElementString("MsgId", ID)  ' <!-- Identificativo del messaggio (b.2) = NomeFile senza Estensione -->
        ' The offset is taken from the local clock.
        Dim wOra As String = ConvD_AAAA_MM_GG(Now, "-") & "T" & Format(Now, "HH:mm:sszzz")
        sw.WriteElementString("CreDtTm", wOra) ' <!-- Creation Date/Time (b.3) = ex (2014-11-27T02:30:46+03:00) -->
        sw.WriteElementString("NbOfTxs", Conv(TotDispo, VariantType.String)) ' <!-- Number of operations (b.7) = da impostare con il numero totale delle disposizioni --> 
        sw.WriteElementString("CtrlSum", ConvNSFormat(TotImpo, 2, 0, False, True)) ' <!-- Total of amounts (b.8) = da impostare alla somma dell’importo monetario (tag <InstdAmt>) delle disposizioni --> 

        sw.WriteStartElement("InitgPty") ' <!-- Presentatore -->
        sw.WriteElementString("Nm", GetCOMPANY_NAME()) ' <!-- Payment initiator name (b.11) -->
        sw.WriteStartElement("Id")
        sw.WriteStartElement("OrgId")
        sw.WriteStartElement("Othr")
        sw.WriteElementString("Id", CUCMittente)
        sw.WriteElementString("Issr", "CBI") ' <!-- Business code (b.13) = da valorizzare al dominio CBI di emissione del CUC --> 
        sw.WriteEndElement() '---Fine Othr
        sw.WriteEndElement()  '---Fine OrgId
        sw.WriteEndElement()  '---Fine Id
        sw.WriteEndElement()  '---Fine  InitgPty

        sw.WriteEndElement() ' <!-- fine GrpHdr -->

        Dim iCount As Integer = 0
        For Each wRecord In Dispo
            Dim inRecord As DisposizioniCBI = wRecord
            iCount = iCount + 1
            ' Each instalment gets its own PmtInf so it can carry its own ReqdColltnDt from
            ' DataScad. NbOfTxs and CtrlSum still count the whole file.
            sw.WriteStartElement("PmtInf") ' <!-- DATI DI INIZIALIZZAZIONE DELLA COMPLESSIVA SOTTO-DISTINTA -->
            sw.WriteElementString("PmtInfId", "SottoDistinta " & iCount) ' <!-- Payment information identification (b.15) = da attribuire un identificativo della sotto distinta --> 
            sw.WriteElementString("PmtMtd", "DD") ' <!-- Tipologia di ordinante (b.16) --> 

            sw.WriteStartElement("PmtTpInf") '<!-- Qui sono definiti i caratteri generali dei mandati inclusi nell'intero file --> 
            sw.WriteStartElement("SvcLvl")
            sw.WriteElementString("Cd", "SEPA")   ' <!-- Identifica la modalità di ingresso --> 
            sw.WriteEndElement() ' Fine SvcLvl
            sw.WriteStartElement("LclInstrm")
            sw.WriteElementString("Cd", "CORE") ' <!-- Esecuzione per pagamenti "CORE" --> 
            sw.WriteEndElement() ' Fine LocalInstrm
            sw.WriteElementString("SeqTp", "OOFF") ' <!-- OOFF=Singolo, RCUR=Ricorrente --> 
            sw.WriteEndElement() ' Fine PmtTpInf

            Dim rDataScad As String = ConvD_AAAA_MM_GG(inRecord.DataScad, "-")
            sw.WriteElementString("ReqdColltnDt", rDataScad) '<!-- Requested collection Date (b.18) = data in cui la banca dell’ordinante è autorizzata a addebitare il debitore -->
            sw.WriteStartElement("Cdtr") ' <!-- Creditore in numerario (payment end beneficiary) -->
            sw.WriteElementString("Nm", GetCOMPANY_NAME)
            sw.WriteEndElement() ' fine creditore

            sw.WriteStartElement("CdtrAcct") ' <!-- Identificativo numerario del creditore -->
            sw.WriteStartElement("Id")
            sw.WriteElementString("IBAN", IBANMittente)
            sw.WriteEndElement() ' Fine Id
            sw.WriteEndElement() ' Fine CdtrAcct

            sw.WriteStartElement("CdtrAgt") ' <!-- Identificativo della banca dell’ordinante --> 
            sw.WriteStartElement("FinInstnId")
            sw.WriteStartElement("ClrSysMmbId")
            sw.WriteElementString("MmbId", AbiMitt) ' <!-- ABI della banca ordinante e assuntrice -->
            sw.WriteEndElement() ' Fine ClrSysMmbId
            sw.WriteEndElement() ' fine FinInstId
            sw.WriteEndElement() ' fine CdtrAgt

            sw.WriteStartElement("CdtrSchmeId") ' <!-- Ente di Supplenza -->
            sw.WriteElementString("Nm", GetCOMPANY_NAME) ' <!-- Identifica l'azienda del Creditore --> 

            ' Il Codice "Id" è il codice identificativo del mandato SEPA verso il Debitore che sarà
            ' per tutti i pagamenti ricorrenti uguale sia lato Creditore sia lato Debitore
            ' il Codice è assegnato dal Creditore e deve essere comunicato al Debitore che lo dovrà 
            ' indicare su tutte le sue disposizioni, lato Creditore quando invia il file UGIS 
            ' appena viene pagato,dovrà aggiornare SEPA_DataUltimoPagamento del Mandato
            ' per ogni invio successivo dovrà testare SEPA_NumeroPagamenti di quel mandto
            ' cosa detto un mandato SEPA può prevedere un solo pagamento oppure N 
            ' se SEPAA_NumeroPagamenti = 1 al Pagamento dovra essere OOFF = Una Tantum
            ' se SEPAA_NumeroPagamenti > 1 al Pagamento dovra essere RCUR = Ricorrente


            sw.WriteStartElement("Id")  ' <!--  Codice identificativo del mandato SEPA verso il Debitore (obbligatorio) --> 
            ' ' <!-- Questo identificativo deve e nessuna effetto eseguire doppi mandati sullo stesso conto corrente del debitore --> 
            sw.WriteStartElement("PrvtId")
            sw.WriteStartElement("Othr") ' <!-- Il campo può avere un solo carattere --> 
            ' The same creditor identifier is written in every block. The mandate reference and
            ' signature date come from each instalment.
            sw.WriteElementString("Id", SEPA_IdMittente)
            sw.WriteEndElement() ' fine Othr
            sw.WriteEndElement() ' fine PrvId
            sw.WriteEndElement() ' fine Id
            sw.WriteEndElement() ' fine CdtrSchmeId

            sw.WriteStartElement("DrctDbtTxInf") '  <!-- Ogni blocco rappresenta un mandato di addebito -->
            sw.WriteStartElement("PmtId")
            sw.WriteElementString("InstrId", iCount) '  <!-- Le disposizioni devono essere numerate  -->
            sw.WriteElementString("EndToEndId", ID & "_" & iCount) '  <!-- Viene data la possibilità al cliente di inserire un suo riferimento -->
            sw.WriteEndElement() ' fine PmtId

            sw.WriteStartElement("InstdAmt") '  <!--  Importo monetario dell’incasso (obbligatorio) --> 
            sw.WriteAttributeString("Ccy", inRecord.Divisa)
            sw.WriteString(ConvNSFormat(inRecord.Importo, 2, 0, False, True))
            sw.WriteEndElement() ' fine InstAmt


            sw.WriteStartElement("DrctDbtTx") ' <!-- Apertura blocco relativo Id mandato -->
            sw.WriteStartElement("MndtRltdInf") ' <!--  Contiene informazioni supplementari relative al mandato di incasso --> 
            sw.WriteElementString("MndtId", Conv(inRecord.SEPA_IdMandato, vbString)) ' <!-- Codice Riferimento Mandato e' NumeroFattura -->
            ' When no mandate date was given, the default of 1/1/1901 from AggiungiDisposizione is
            ' written here.
            Dim rDataMandato As String = ConvD_AAAA_MM_GG(inRecord.SEPA_DataMandato, "-")
            sw.WriteElementString("DtOfSgntr", rDataMandato) ' <!-- Data Stipula Mandato -->
            ' Si dichiara inoltre che il Codice Id Univoco Mandato non puo essere riutilizzato da altre aziende Ente di Supplenza o creditore 
            sw.WriteElementString("AmdmntInd", "false") ' <!-- Indicatore di modifica = false--> 

            sw.WriteEndElement() ' fine MndtRltdInf
            sw.WriteEndElement() ' fine DrctDbtTx

            ' DbtrAgt is left out when no BIC is given.
            If Conv(inRecord.BIC, vbString) <> "" Then
                sw.WriteStartElement("DbtrAgt") ' <!-- Banca richiesta BIC Debitore --> 
                sw.WriteStartElement("FinInstnId") ' <!-- Dati del Bic/Abi della banca del debitore -->
                sw.WriteElementString("BIC", Conv(inRecord.BIC, vbString)) ' <!-- Bic richiesto da HellasPay --> 
                sw.WriteEndElement() ' Fine FinInstnId
                sw.WriteEndElement() ' Fine DbtrAgt
            End If


            sw.WriteStartElement("Dbtr") ' <!-- Debitore in numerario (payment end beneficiary) --> 
            sw.WriteElementString("Nm", inRecord.RagsocDest + inRecord.Ragsoc2Dest) ' <!-- Nome del cliente richiesto da HellasPay --> 
            sw.WriteEndElement() ' Fine dbtr

            sw.WriteStartElement("DbtrAcct") ' <!-- Identificativo numerario del debitore --> 
            sw.WriteStartElement("Id")
            sw.WriteElementString("IBAN", inRecord.IBAN)
            sw.WriteEndElement() ' Fine Id
            sw.WriteEndElement() ' Fine DbrAcct

            sw.WriteStartElement("Purp") ' <!-- Finalità del pagamento --> 
            sw.WriteElementString("Cd", "GDSV") ' <!-- Si imposta il valore di causale pagamento “GDSV = Goods or services”.  deve utilizzarLo --> 
            sw.WriteEndElement() ' Fine Purp

            sw.WriteStartElement("RgltryRptg")
            sw.WriteElementString("DbtCdtRptgInd", "CRED") ' <!-- Reporting regulatory CRED o DEBT -->
            sw.WriteEndElement() ' Fine RgltryRptg

            sw.WriteStartElement("RmtInf") ' <!-- Informazioni di rendicontazione --> 
            Dim wCausale As String = inRecord.Causale
            ' Foreign IBANs get an English reference in which every word "del" is replaced. For
            ' example, "Rif.Doc.N. 12 del 5" becomes "Invoice N. 12  -  5".
            If UCase(Left(inRecord.IBAN, 2)) <> "IT" Then
                wCausale = wCausale.Replace("Rif.Doc.N.", "Invoice N.")
                wCausale = System.Text.RegularExpressions.Regex.Replace(wCausale, "\bdel\b", " - ")
            End If
            sw.WriteElementString("Ustrd", wCausale) ' <!-- Invoice nr da DispoAddebitoDiretto.ProBillNumber - inRecord.SEPA_IdMandato -->

            sw.WriteEndElement() '  Fine RmtInf
            sw.WriteEndElement() '  Fine Dispo
            sw.WriteEndElement() '  Fine PmtInf

        Next


        sw.WriteEndElement() '  chiusura elemento principale

        sw.Flush()
        Finally
            sw.Close()
        End Try


        '*************************************************************************************************************************
        '*************************************************************************************************************************

        If CreateFileOnBrowser Then


            Dim byteseq As Byte()
            byteseq = ConvMemoryStreamToByteArray(ms)
            System.Web.HttpContext.Current.Response.Clear()

            'set response header for content disposition, 
            'content disposition specify how to handle the file ----- 
            System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" + NomeOggetto)

            'content length as file length 
            System.Web.HttpContext.Current.Response.AddHeader("Content-Length", byteseq.Length.ToString())

            'set content type of HTTP response 
            System.Web.HttpContext.Current.Response.ContentType = "application/octet-stream"

            'output file to client 
            System.Web.HttpContext.Current.Response.BinaryWrite(byteseq)

            ' Response.End stops the request thread after the download, so nothing after this call
            ' runs.
            System.Web.HttpContext.Current.Response.End()
        End If

    End Sub

    ''' <summary>
    ''' Builds a CBI SEPA credit-transfer XML (CBIBdyPaymentRequest) with a single PmtInf for all
    ''' instalments. Output goes to the browser or the export folder as in GeneraFileIncassiSEPA.
    ''' </summary>
    Sub GeneraFilePagamentiSEPA(Optional ByVal CreateFileOnBrowser As Boolean = False)
        Dim wRecord As DisposizioniCBI
        Dim NomeFile As String = GetPath_Export() + "\SEPA_" + Conv(TipoDispo, vbString) + "_" + Conv(AbiMitt, vbString) + "_" + ConvD_AAMMGG(Now) + "_" + ConvD_OOMMSS(Now) + ".XML"
        Dim NomeOggetto As String = IOFileProperty_Name(NomeFile)
        Dim ID As String = IOFileProperty_NameWithoutExt(NomeFile)

        Dim Controllo As New ArrayList

        TotDispo = Dispo.Count
        TotImpo = 0
        For Each wRecord In Dispo
            Dim Arrotond As Double = Arrotonda(wRecord.Importo, GBL_ARROTONDAMENTO_EURO)
            TotImpo = Arrotonda(TotImpo + Arrotond, GBL_ARROTONDAMENTO_EURO)
        Next wRecord

        '*************************************************************************************************************************
        '*************************************************************************************************************************
        '*************************************************************************************************************************
        '*************************************************************************************************************************
        Dim ms As MemoryStream
        Dim sw As XmlTextWriter
        ms = New MemoryStream()
        sw = Nothing



        '*************************************************************************************************************************
        '*************************************************************************************************************************

        If CreateFileOnBrowser Then
            sw = New XmlTextWriter(ms, Encoding.UTF8)
        Else
            Call IOPathCreate(IOFileProperty_Path(NomeFile))
            sw = New XmlTextWriter(NomeFile, Encoding.UTF8)
        End If

        Try
        sw.Formatting = Formatting.Indented

        sw.WriteStartDocument()
        sw.WriteStartElement("CBIBdyPaymentRequest") ' <!-- ROOT -->
        sw.WriteAttributeString("xmlns", "urn:CBI:xsd:CBIBdyPaymentRequest.00.04.00")
        sw.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
        sw.WriteAttributeString("xsi:schemaLocation", "urn:CBI:xsd:CBIBdyPaymentRequest.00.04.00 CBIBdyPaymentRequest.00.04.00.xsd")
        sw.WriteStartElement("CBIEnvelPaymentRequest")
        sw.WriteStartElement("CBIPaymentRequest")

        sw.WriteStartElement("GrpHdr") ' <!-- HEADER DEL MESSAGGIO -->
        ' GrpHdr, PmtInf and each CdtTrfTxInf redeclare the default namespace as
        ' CBIPaymentRequest.00.04.00, so they sit in a different namespace from the envelope.
        ' Dropping these attributes would move them into the body namespace.
        sw.WriteAttributeString("xmlns", "urn:CBI:xsd:CBIPaymentRequest.00.04.00")
        '<MsgId>FCD_20131217_1056_A</MsgId> 
        sw.WriteElementString("MsgId", ID)  ' <!-- Identificativo del messaggio (b.2) = NomeFile senza Estensione -->
        Dim wOra As String = ConvD_AAAA_MM_GG(Now, "-") & "T" & Format(Now, "HH:mm:sszzz")
        sw.WriteElementString("CreDtTm", wOra) ' <!-- Creation Date/Time (b.3) = ex (2014-11-27T02:30:46+03:00) -->
        sw.WriteElementString("NbOfTxs", Conv(TotDispo, VariantType.String)) ' <!-- Number of operations (b.7) = da impostare con il numero totale delle disposizioni --> 
        sw.WriteElementString("CtrlSum", ConvNSFormat(TotImpo, 2, 0, False, True)) ' <!-- Total of amounts (b.8) = da impostare alla somma dell’importo monetario (tag <InstdAmt>) delle disposizioni --> 
        sw.WriteStartElement("InitgPty") ' <!-- Presentatore -->
        sw.WriteElementString("Nm", GetCOMPANY_NAME()) ' <!-- Payment initiator name (b.11) -->
        sw.WriteStartElement("Id")
        sw.WriteStartElement("OrgId")
        sw.WriteStartElement("Othr")
        sw.WriteElementString("Id", CUCMittente)
        sw.WriteElementString("Issr", "CBI") ' <!-- Business code (b.13) = da valorizzare al dominio CBI di emissione del CUC --> 
        sw.WriteEndElement() '---Fine Othr
        sw.WriteEndElement()  '---Fine OrgId
        sw.WriteEndElement()  '---Fine Id
        sw.WriteEndElement()  '---Fine  InitgPty


        sw.WriteEndElement() ' <!-- fine GrpHdr -->


        sw.WriteStartElement("PmtInf")
        sw.WriteAttributeString("xmlns", "urn:CBI:xsd:CBIPaymentRequest.00.04.00")
        sw.WriteElementString("PmtInfId", ID)
        sw.WriteElementString("PmtMtd", "TRF")


        sw.WriteStartElement("PmtTpInf")


        sw.WriteElementString("InstrPrty", "NORM")

        ' Qui sono definiti i caratteri generali dei mandati inclusi nell'intero file 
        sw.WriteStartElement("SvcLvl")
        sw.WriteElementString("Cd", "SEPA")   ' <!-- Identifica la modalità di ingresso --> 
        sw.WriteEndElement() ' Fine SvcLvl


        sw.WriteEndElement() ' Fine PmtTpInf

        ' There is one requested execution date, today, for every transfer; the instalment due
        ' dates are not used.
        Dim rDataScad As String = ConvD_AAAA_MM_GG(Now, "-")
        sw.WriteElementString("ReqdExctnDt", rDataScad) '<!-- Requested execution Date = data di esecuzione richiesta -->
        sw.WriteStartElement("Dbtr") ' <!-- Ordinante (debitore) -->
        sw.WriteElementString("Nm", GetCOMPANY_NAME)

        sw.WriteStartElement("Id")
        sw.WriteStartElement("OrgId")
        sw.WriteStartElement("Othr")
        ' The ordering party is identified by the company VAT number with issuer "ADE".
        sw.WriteElementString("Id", GetCOMPANY_PIVA)
        sw.WriteElementString("Issr", "ADE")
        sw.WriteEndElement() '---Fine Othr
        sw.WriteEndElement()  '---Fine OrgId
        sw.WriteEndElement()  '---Fine Id

        sw.WriteEndElement() ' fine Dbtr

        sw.WriteStartElement("DbtrAcct") ' <!-- Identificativo numerario dell'ordinante -->
        sw.WriteStartElement("Id")
        sw.WriteElementString("IBAN", IBANMittente)
        sw.WriteEndElement() ' Fine Id
        sw.WriteEndElement() ' Fine DbtrAcct

        sw.WriteStartElement("DbtrAgt") ' <!-- Identificativo della banca dell’ordinante --> 
        sw.WriteStartElement("FinInstnId")
        sw.WriteStartElement("ClrSysMmbId")
        sw.WriteElementString("MmbId", AbiMitt) ' <!-- ABI della banca ordinante e assuntrice -->
        sw.WriteEndElement() ' Fine ClrSysMmbId
        sw.WriteEndElement() ' fine FinInstId
        sw.WriteEndElement() ' fine DbtrAgt

        sw.WriteElementString("ChrgBr", "SLEV")

        ' Causale :
        'CROS
        'DEBT
        'DEVA
        'SHAR
        'SLEV

        Dim qq As Integer

        For Each wRecord In Dispo
            Dim inRecord As DisposizioniCBI = wRecord
            qq += 1



            sw.WriteStartElement("CdtTrfTxInf")
            sw.WriteAttributeString("xmlns", "urn:CBI:xsd:CBIPaymentRequest.00.04.00")

            sw.WriteStartElement("PmtId") ' dati generali del messaggio 
            ' InstrId and EndToEndId restart at 1 on every call, so uniqueness across files rests
            ' on ID.
            sw.WriteElementString("InstrId", qq) '  <!-- Le disposizioni devono essere numerate  -->
            sw.WriteElementString("EndToEndId", ID & "_" & qq) '  <!-- Viene data la possibilità al soggetto emittente di inserire un riferimento proprio della transazione. 
            '            “NOTPROVIDED” se il campo non è utilizzato dal Cliente. --> 
            sw.WriteEndElement() ' fine PmtId

            ' DATI DEL BENEFICIARIO DEL PAGAMENTO 
            sw.WriteStartElement("Amt") ' <!--  Importo monetario del pagamento in euro (obbligatorio)  campo obbligatorio -->
            sw.WriteStartElement("InstdAmt") '  <!--  Importo monetario del pagamento (obbligatorio) --> 
            sw.WriteAttributeString("Ccy", inRecord.Divisa)
            sw.WriteString(ConvNSFormat(inRecord.Importo, 2, 0, False, True))
            sw.WriteEndElement() ' fine InstAmt
            sw.WriteEndElement() ' fine Amt


            If Conv(inRecord.BIC, vbString) <> "" Then
                sw.WriteStartElement("CdtrAgt") ' <!-- Banca richiesta BIC Beneficiario --> 
                sw.WriteStartElement("FinInstnId") ' <!-- Dati del Bic/Abi della banca del beneficiario -->
                sw.WriteElementString("BIC", Conv(inRecord.BIC, vbString)) ' <!-- Bic richiesto da HellasPay --> 
                sw.WriteEndElement() ' Fine FinInstnId
                sw.WriteEndElement() ' Fine CdtrAgt
            End If


            sw.WriteStartElement("Cdtr") ' <!-- Beneficiario in numerario (payment end beneficiary) --> 
            sw.WriteElementString("Nm", inRecord.RagsocDest + inRecord.Ragsoc2Dest) ' <!-- Nome del cliente richiesto da HellasPay --> 
            sw.WriteStartElement("PstlAdr")
            sw.WriteElementString("AdrTp", "ADDR")
            sw.WriteElementString("StrtNm", inRecord.IndiDest)
            ' Postal code, province and country are written only when present. Street and town are
            ' always written, even when empty.
            If Conv(inRecord.ZipDest, vbString) <> "" Then sw.WriteElementString("PstCd", inRecord.ZipDest)
            sw.WriteElementString("TwnNm", inRecord.ComDest)
            If Conv(inRecord.ProvDest, vbString) <> "" Then sw.WriteElementString("CtrySubDvsn", inRecord.ProvDest)
            If Conv(inRecord.NazDest, vbString) <> "" Then sw.WriteElementString("Ctry", inRecord.NazDest)

            ' Per informazioni complete riguardo il tag AdrLine :  
            ' Method 1 of the address = Domestic Address e’ riportato nel tag Subtag “AdrTp” valorizzato con il testo  “HOME”.

            ' The address present only two AdrLine, named OrganizationPartyName and DomicilePartyName, 
            ' the last one corresponding with the line of the address `UIMS 
            ' “PAESE-CAP-CITTA-SIGLAPROVINCIA CAP Città e Sigla Provincia  

            ' Method 2 of the address = Unstructured Address 
            ' Se non disponibile l’indirizzo del creditore è obbligatorio comunque non inviare solo identificazione fiscale 
            ' “1234567890“ (come già detto sopra)nel caso di indirizzo non strutturato il tag AdrLine  può 
            ' “Contenere 70 caratteri nella prima tag di AdrLine: e 16 caratteri nel secondo tag di AdrLine 


            sw.WriteEndElement() ' fine PstlAdr
            sw.WriteEndElement() ' fine dati beneficiario

            sw.WriteStartElement("CdtrAcct") ' <!-- Identificativo numerario del beneficiario --> 
            sw.WriteStartElement("Id")
            sw.WriteElementString("IBAN", inRecord.IBAN)
            sw.WriteEndElement() ' Fine Id
            sw.WriteEndElement() ' Fine CdtrAcct


            sw.WriteStartElement("RgltryRptg")
            sw.WriteElementString("DbtCdtRptgInd", "DEBT") ' <!-- Reporting regulatory CRED o DEBT -->
            sw.WriteEndElement() ' Fine RgltryRptg

            ' Testo non Strutturato 140 Caratteri Totale 3 Tag 48 - 48 -  44
            sw.WriteStartElement("RmtInf") ' <!-- Informazioni di rendicontazione --> 

            Dim wCausale As String = inRecord.Causale
            If UCase(Left(inRecord.IBAN, 2)) <> "IT" Then
                wCausale = wCausale.Replace("Rif.Doc.N.", "Invoice N.")
                wCausale = System.Text.RegularExpressions.Regex.Replace(wCausale, "\bdel\b", " - ")
            End If
            sw.WriteElementString("Ustrd", wCausale) ' <!-- Invoice nr da DispoAddebitoDiretto.ProBillNumber - inRecord.SEPA_IdMandato -->

            sw.WriteEndElement() '  Fine RmtInf
            sw.WriteEndElement() '  Fine Dispo

        Next

        sw.WriteEndElement() '  Fine PmtInf
        sw.WriteEndElement() ' Fine CBIPaymentRequest


        sw.WriteEndElement() ' Fine CBIEnvelPaymentRequest
        sw.WriteEndElement() '  chiusura elemento principale

        sw.Flush()
        Finally
            sw.Close()
        End Try

        '*************************************************************************************************************************
        '*************************************************************************************************************************

        If CreateFileOnBrowser Then


            Dim byteseq As Byte()
            byteseq = ConvMemoryStreamToByteArray(ms)
            System.Web.HttpContext.Current.Response.Clear()

            'set response header for content disposition, 
            'content disposition specify how to handle the file ----- 
            System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" + NomeOggetto)

            'content length as file length 
            System.Web.HttpContext.Current.Response.AddHeader("Content-Length", byteseq.Length.ToString())

            'set content type of HTTP response 
            System.Web.HttpContext.Current.Response.ContentType = "application/octet-stream"

            'output file to client 
            System.Web.HttpContext.Current.Response.BinaryWrite(byteseq)

            System.Web.HttpContext.Current.Response.End()
        End If

    End Sub


    ''' <summary>
    ''' Writes a fixed-width CBI text file: a header line, a group of records per instalment, and an
    ''' EF footer. Given the field widths, every line is 120 characters including the leading blank.
    ''' Missing data do not stop the file; they are collected in a list and written beside it.
    ''' </summary>
    Sub GeneraFileCBI()
        ' CBI Standard
        ' Separatore di campo Standard Euralcodici CBI
        Dim NomeFile As String = GetPath_Export() + "\CBI_" + Conv(TipoDispo, vbString) + "_" + Conv(AbiMitt, vbString) + "_" + ConvD_AAMMGG(Now) + "_" + ConvD_OOMMSS(Now) + ".TXT"

        Dim o As New ArrayList
        Dim o1 As String
        Dim c(0) As String
        Dim e As New ArrayList
        Dim e1(0) As String


        Try
            ' SIA falls back to the ABI when empty or "?????". This changes the field behind
            ' SiaMittente, so the fallback stays for later calls.
            If Sia = "" Then Sia = AbiMitt
            If Sia = "?????" Then Sia = AbiMitt

            ' 
            'TIPO di REC vale sempre 4
            '1 = Intestazione di Testata (TIPO 4-10)
            '10 = Intestazione Dell’Ordinante (TIPO 4-10)
            '14 = Banca d’Appoggio (TIPO 4-10)
            '16 = IBAN del Debitore (Azienda), 
            '17 = IBAN del Creditore (Cliente), 
            '20 = Denominazione dell’Ordinante (Azienda) (TIPO 4–10)
            '30 = Denominazione del Destinatario (Cliente) (TIPO 4–10)
            '40 = Indirizzo del Destinatario (Cliente) (TIPO 4–10)
            '50 = Identificazione del credito o debito  (TIPO 4-10)
            'Record 16   Posizione  Campo 
            '1-2   Tipo di record = 16 ad esempio è ad INPUT 16 vuol dire I 
            '3-7   NDG/NAG = Codice cliente dispo nella tabella clienti viene usato solo su disposizioni di INCASSO e per forza da passare 
            '8   Filler = blank 
            '9-18   Data scadenza dd/mm/aa (se per mancata emissione documento non 
            'specificato) oppure futura di scadenza documento, se scaduta (ad esempio per mesi 
            'da 08 al 12 perché il sistema per il 2003 utilizza 09 al 12 e 01 al 08 scaduta indietro 
            'se il 2002 oppure quello che aveva inteso il cliente) 
            '19-44   Filler = Causale di Incasso "....." (conterrà la Descrizione ) 
            '45   Importo del bonifico (Se deve essere + mette 40.000, 
            '46-56   se – mette 50.000) 
            '57-61   ABI IBAN cliente  equivale in Ascii 57-71 
            '62-66   CAB IBAN cliente 72-76 

            '67-77   C/C IBAN cliente 77-88 
            '78-82   ABI  ditta  89-93 
            '83-87   CAB  ditta  94-98
            '88-99   C/C  ditta  99-110 
            '100-104  Sia creditore 111-115 
            '105   Causale creditríce (4=altre comunicazioni ABI) 116 
            '106-121 Identificativo Personale 117-132 
            '122-127 Filler 133-138 
            '128   EOR 139 

            '*********** Testata Ripulita
            '------------------------------
            'Creare una Testata 
            ' questa viene inviata prima di tutto il flusso
            'poi si inviano le 10 , 16 , 17 , 20 , 30 , 40 , 50 seguendo lo schemino Sotto

            o1 = "" '  SKIP
            'Record Testata    Posizione  Campo 
            '1-2   Tipo di record = IB / PC / IR / IM 
            '3-7   Sia banca ordinante (o se non la possiede quella del supporto) 
            '8-12  ABI della banca ordinante 
            '13-18   Data consegna supporto gg/mm/aa 
            '19-44   Descrizione del supporto 
            '45-112   Filler (blank o zeri) 
            '113   EOR 
            '*********** Testata Ripulita
            '------------------------------

            o1 = o1 & " " '  EOR
            ' Header type per TipoDispo: RB gives IB, BO gives PC, RI gives IR and MV gives IM.
            ' Any other code is written as given, fitted to 2 characters.
            If TipoDispo = "RB" Then
                o1 = o1 & ConvSSFixedLength("IB", 2)
            ElseIf TipoDispo = "BO" Then
                o1 = o1 & ConvSSFixedLength("PC", 2)
            ElseIf TipoDispo = "RI" Then
                o1 = o1 & ConvSSFixedLength("IR", 2)
            ElseIf TipoDispo = "MV" Then
                o1 = o1 & ConvSSFixedLength("IM", 2)
            Else
                o1 = o1 & ConvSSFixedLength(TipoDispo, 2)
            End If

            o1 = o1 & ConvSSFixedLength(Sia, 5)    'Codice Sia
            o1 = o1 & ConvSSFixedLength(AbiMitt, 5) 'Codice Abi
            o1 = o1 & ConvD_GGMMAA(Now.Date)        'Data di creazione Flusso
            ' Supporto is 6 date characters plus 26 name characters, cut here to 26. Only the
            ' first 20 characters of the company name reach the header and footer.
            o1 = o1 & ConvSSFixedLength(Supporto, 26)    'Descrizione del supporto

            o1 = o1 & ConvSSFixedLength("", 68)  'Filler

            o1 = o1 & "E" 'EOR
            o1 = o1 & ConvSSFixedLength("", 6) 'FILLER DI CANALE CBI

            ' e1(0) holds the header. Detail records follow in instalment order, and the EF footer
            ' is appended last.
            e1(UBound(e1)) = o1


            If Conv(Sia, vbString) = "" Then e.Add("Riga Testata : Manca Codice Sia")
            If Conv(AbiMitt, vbString) = "" Or Conv(AbiMitt, VariantType.Long) = 0 Then e.Add("Riga Testata : Manca Codice Banca Assuntrice")
            If Conv(Supporto, vbString) = "" Then e.Add("Riga Testata : Manca Descrizione del Supporto")



            TotDispo = 0
            TotImpo = 0


            ' TotDispo is the instalment number. Every record of instalment n carries n as its
            ' 7-digit progressive, and the error messages use it as "Disp.n".
            For Each inRecord As DisposizioniCBI In Dispo
                TotDispo = TotDispo + 1
                ' Calcolo Imp

                Dim Arrotond As Double = Arrotonda(inRecord.Importo, GBL_ARROTONDAMENTO_EURO)
                ' Each amount is rounded, then the running total is rounded again, so float drift
                ' does not build up (three amounts of 0.10 stay 0.30).
                TotImpo = Arrotonda(TotImpo + Arrotond, GBL_ARROTONDAMENTO_EURO)
                ' Inizializzo Le Righe Standard Euralcodici CBI
                Dim af As String = " " & "10" & ConvNSConZero(TotDispo, 7)
                Dim ag As String = " " & "14" & ConvNSConZero(TotDispo, 7)
                Dim ah As String = " " & "16" & ConvNSConZero(TotDispo, 7)
                Dim ai As String = " " & "17" & ConvNSConZero(TotDispo, 7)
                Dim aj As String = " " & "20" & ConvNSConZero(TotDispo, 7)
                Dim ak As String = " " & "30" & ConvNSConZero(TotDispo, 7)
                Dim al As String = " " & "40" & ConvNSConZero(TotDispo, 7)
                Dim am As String = " " & "50" & ConvNSConZero(TotDispo, 7)
                Dim an As String = " " & "51" & ConvNSConZero(TotDispo, 7)
                Dim ao As String = " " & "70" & ConvNSConZero(TotDispo, 7)

                'Record 10  Posizione  Campo 
                '1-2   Tipo di record = 10 
                '3-9   N° progressivo record 
                '10-15  Data di info = data del supporto 
                '16-21  Filler 
                '22-27  Data di scadenza (la prima scadenza dei RiBa 
                '28-32  Codice causale* del credito 
                '33-44  Importo in cents 
                '45   +/- (cessata validità) 
                '46-50  ABI della Banca  ditta (assuntrice) 
                '51-55  CAB della Banca  ditta (assuntrice) 
                '56-67  C/C della Banca  ditta (assuntrice) 
                '68-72  ABI della Banca d’appoggio del cliente (creditore) 
                '73-77  CAB della Banca d’appoggio del cliente (creditore) 
                '78-89  C/C della Banca d’appoggio del cliente (creditore) 
                '90-94  Codice Sia creditore 
                '95   Causale (4 = altre comunicazioni ABI) 
                '96-111  Codice Cliente (serve a star con NDG;NAG) 
                '112-117 Filler 
                '118   EOR 
                af = af & ConvD_GGMMAA(Now) ' data del supporto 10-15 'data info
                af = af & ConvSSFixedLength("", 6) ' Filler 16-21
                af = af & ConvD_GGMMAA(inRecord.DataScad)   '22-27 'Data Scadenza


                ' RI rows carry causale 50000 and sign "-"; all other types carry 48000 and "+".
                ' The amount is in cents, zero-padded to 13, e.g. 12.34 becomes 0000000001234.
                If TipoDispo = "RI" Then
                    af = af & "50000" ' 28-32 Incasso
                    af = af & ConvNSConZero(Arrotond * 100, 13) '33-44 'importo
                    af = af & "-" '45 +/-
                Else
                    af = af & "48000" ' 28-32 Incasso
                    af = af & ConvNSConZero(Arrotond * 100, 13) '33-44 'importo
                    af = af & "+" '45 +/-
                End If
                af = af & ConvSSFixedLength(AbiMitt, 5)  '46-50  'ABI della Banca  ditta (assuntrice)
                af = af & ConvSSFixedLength(CabMitt, 5)  '51-55  'CAB della Banca  ditta (assuntrice)
                af = af & ConvSSFixedLength(CCMitt, 12)  '56-67  'C/C della Banca  ditta (assuntrice)
                af = af & ConvSSFixedLength(inRecord.Abi, 5)  '68-72  'ABI della Banca d'appoggio
                af = af & ConvSSFixedLength(inRecord.Cab, 5)  '73-77  'CAB della Banca d'appoggio
                af = af & ConvSSFixedLength(inRecord.CC, 12)  '78-89  'C/C della Banca d'appoggio
                af = af & ConvSSFixedLength(Sia, 5)      '90-94  'Codice Sia
                af = af & "4" '95 CausaleCreditrice
                af = af & ConvSSFixedLength(inRecord.CodiceDest, 16)  '96-111 = Codice Cliente
                af = af & ConvSSFixedLength("", 6) ' Filler 112-117
                af = af & "E" ' 118 EOR

                '*****************************************
                ' ERRORI
                If TipoDispo = "BO" Then
                    If Conv(AbiMitt, vbString) = "" Or Conv(AbiMitt, VariantType.Long) = 0 Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 10 : Manca Codice ABI Banca Assuntrice")
                    If Conv(CabMitt, vbString) = "" Or Conv(CabMitt, VariantType.Long) = 0 Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 10 : Manca Codice CAB Banca Assuntrice")
                    If Conv(CCMitt, vbString) = "" Or Conv(CCMitt, VariantType.Long) = 0 Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 10 : Manca Conto Corrente Banca Assuntrice")
                End If

                'Record 14  Posizione  Campo 
                '1-2   Tipo di record = 14 
                '3-9   N°progressivo record 
                '10-21  Filler = (blank o zeri) 
                '22-27  Data di scadenza  (la prima scadenza dei RiBa 
                '28-32  Codice causale* del credito 
                '33-44  Importo in cents 
                '45   +/- (cessata validità) 
                '46-50  ABI della Banca ditta (assuntrice)* 
                '51-55  CAB della Banca ditta (assuntrice) 
                '56-67  C/C della Banca ditta (assuntrice) 
                '68-72  ABI della Banca d’appoggio (creditore)* 
                '73-77  CAB della Banca d’appoggio (creditore) 
                '78-89  C/C della Banca d’appoggio (creditore) 
                '90-94  Codice Sia creditore 
                '95   Causale (2 = cessata validità) 
                '96-111  Codice Cliente (serve a star con NDG;NAG) 
                '112-117 Filler 
                '118   EOR 

                ag = ag & ConvSSFixedLength("", 12)   '10-21  'Filler (blank o zeri) 
                ag = ag & ConvD_GGMMAA(inRecord.DataScad)   '22-27  Data di scadenza  (la prima scadenza dei RiBa 
                ' Record 14 carries 07000 for MAV, and 30000 for RB and any other type.
                If TipoDispo = "RB" Then
                    ag = ag & "30000" ' 28-32 'Ricevute Bancarie
                ElseIf TipoDispo = "MV" Then
                    ag = ag & "07000" ' 28-32 'MAV
                Else
                    ag = ag & "30000" ' 28-32 'Ricevute Bancarie ???
                End If

                ag = ag & ConvNSConZero(Arrotond * 100, 13) '33-44 'importo
                ag = ag & "-" '45 +/-      ' IMPOSTA FACOLTATO

                ag = ag & ConvSSFixedLength(AbiMitt, 5)  '46-50  'ABI della Banca  ditta (assuntrice)
                ag = ag & ConvSSFixedLength(CabMitt, 5)  '51-55  'CAB della Banca  ditta (assuntrice)
                ag = ag & ConvSSFixedLength(CCMitt, 12)  '56-67  'C/C della Banca  ditta (assuntrice)
                ag = ag & ConvSSFixedLength(inRecord.Abi, 5)  '68-72  'ABI della Banca d'appoggio
                ag = ag & ConvSSFixedLength(inRecord.Cab, 5)  '73-77  'CAB della Banca d'appoggio
                ag = ag & ConvSSFixedLength(inRecord.CC, 12)  '78-89  'C/C della Banca d'appoggio
                ag = ag & ConvSSFixedLength(Sia, 5)      '90-94  'Codice Sia
                ag = ag & "4" '95 CausaleCreditrice
                ag = ag & ConvSSFixedLength(inRecord.CodiceDest, 16)    '96-111  'Codice Cliente
                ag = ag & ConvSSFixedLength("", 6) ' Filler 112-117 Filler
                ag = ag & "E" ' 118 EOR

                '*****************************************
                ' ERRORI
                If TipoDispo = "RB" Then
                    If Conv(AbiMitt, vbString) = "" Or Conv(AbiMitt, VariantType.Long) = 0 Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 14 : Manca Codice ABI Banca Assuntrice")
                    If Conv(CabMitt, vbString) = "" Or Conv(CabMitt, VariantType.Long) = 0 Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 14 : Manca Codice CAB Banca Assuntrice")
                    If Conv(inRecord.Abi, vbString) = "" Or Conv(inRecord.Abi, VariantType.Long) = 0 Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 14 : Manca Codice ABI Banca Domiciliataria")
                End If
                'a) segue immediatamente il record 14 e contiene l’IBAN della ns azienda,
                'Record 16  Posizione  Campo 
                '1-2   Tipo di record = 16 
                '3-9   N°progressivo record 
                '10-43  IBAN della Banca ditta (assuntrice) 
                '44-119  Filler (blank) 
                ah = ah & ConvSSFixedLength(IBANMitt, 34) '10-43 IBANMittente
                ah = ah & ConvSSFixedLength("", 76)  '44-119

                If TipoDispo = "BO" Then
                    If Conv(IBANMitt, vbString) = "" Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 16 : Manca Codice IBAN Banca Assuntrice")
                End If
                'b) segue subito sotto immediatamente il record 14 e contiene solo l'IBAN del cliente,
                'Record 17  Posizione  Campo 
                '1-2   Tipo di record = 17 
                '3-9   N° progressivo record 
                '10-43  IBAN del Cliente 
                '44-119  Filler (blank) 

                ai = ai & ConvSSFixedLength(inRecord.IBAN, 34) '10-43 IBAN Creditore
                ai = ai & ConvSSFixedLength("", 76)  '44-119
                If TipoDispo = "BO" Then
                    If Conv(inRecord.IBAN, vbString) = "" Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 17 : Manca Codice IBAN Banca Domiciliataria")
                End If

                'Record 20  Posizione  Campo 
                '1-2   Tipo di record = 20 
                '3-9   N° progressivo record 
                '10-39  Denominazione  azienda 
                '40-69  Integrazione della denominazione ditta 
                '70-99  Secondo indirizzo ditta 
                '100-119  Partita IVA ditta 

                aj = aj & ConvSSFixedLength(RagSocMitt, 24) '10-33 ' Ragione Sociale
                aj = aj & ConvSSFixedLength(RagSoc2Mitt, 24) '34-57 'Ragione Sociale Sede Legale
                aj = aj & ConvSSFixedLength(RagSoc3Mitt, 24) '58-81 'Sede Legale CAP Citta Prov
                aj = aj & ConvSSFixedLength("", 24) '82-105
                aj = aj & ConvSSFixedLength("", 14)  '106-119 Colonne non Gestita
                ' BO and RI rebuild record 20 with three 30-character name lines and the VAT
                ' number. RB and MV use the 24-character layout above. Both layouts total 120
                ' characters.
                If TipoDispo = "BO" Or TipoDispo = "RI" Then
                    aj = " " & "20" & ConvNSConZero(TotDispo, 7) '1-2,3-9
                    aj = aj & ConvSSFixedLength(RagSocMitt, 30) '10-39 ' Ragione Sociale
                    aj = aj & ConvSSFixedLength(RagSoc2Mitt, 30) '40-69
                    aj = aj & ConvSSFixedLength(RagSoc3Mitt, 30) '70-99
                    aj = aj & ConvSSFixedLength(PivaMitt, 20) '100-119 'partita iva ditta
                End If

                'Controllo Testata Record 20
                Dim Controll As Boolean = True
                If Conv(RagSocMitt, vbString) = "" Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 20 : Manca Ragione Sociale del Mittente")


                'Record 30  Posizione  Campo 
                '1-2   Tipo di record = 30 
                '3-9   N°progressivo record 
                '10-39  Ragione Sociale cliente 
                '40-69  Integrazione Ragione Sociale cliente  
                '70-119  Partita IVA del Cliente 
                ak = ak & ConvSSFixedLength(inRecord.RagsocDest, 30) '10-39 'Ragione Sociale destinatario
                ak = ak & ConvSSFixedLength(inRecord.Ragsoc2Dest, 30) '40-69 'Integrazione Ragione Sociale

                ak = ak & ConvSSFixedLength(inRecord.pivaDest, 50)   '70-119


                ' Record 30 splits the same way. BO and RI put the client VAT number in the last
                ' 20 positions; RB and MV use a 50-wide field from position 70.
                If TipoDispo = "BO" Or TipoDispo = "RI" Then
                    ak = " " & "30" & ConvNSConZero(TotDispo, 7) '1-2,3-9
                    ak = ak & ConvSSFixedLength(inRecord.RagsocDest, 30) '10-39 'Ragione Sociale destinatario
                    ak = ak & ConvSSFixedLength(inRecord.Ragsoc2Dest, 30) '40-69 'Integrazione Ragione Sociale
                    ak = ak & ConvSSFixedLength("", 30) '70-99
                    ak = ak & ConvSSFixedLength(inRecord.pivaDest, 20)   '100-119
                End If


                'Controllo Testata Record 30
                Dim Controll30 As Boolean = True
                If Conv(inRecord.RagsocDest, vbString) = "" Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 30 : Manca Ragione Sociale del Destinatario")

                'Record 40  Posizione  Campo 
                '1-2   Tipo di record = 40 
                '3-9   N°progressivo record 
                '10-39  Indirizzo (via) 
                '40-69  CAP +n°(città) +Provincia 
                '70-119  Banca 
                al = al & ConvSSFixedLength(inRecord.IndiDest, 30) '10-39
                al = al & ConvSSFixedLength(inRecord.Indi2Dest, 30) '40-69
                al = al & ConvSSFixedLength(inRecord.Banca, 50) '70-119

                If TipoDispo = "RB" Then
                    If Conv(inRecord.IndiDest, vbString) = "" Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 40 : Manca Indirizzo del Destinatario")
                    If Conv(inRecord.Indi2Dest, vbString) = "" Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 40 : Manca CAP del Destinatario")
                End If


                'Record 50  Posizione  Campo 
                '1-2   Tipo di record = 50 
                '3-9   N°progressivo record 
                '10-99  Causale 
                '100-119  Partita iva ditta 

                am = am & ConvSSFixedLength(inRecord.Causale, 90) '10-99
                If TipoDispo = "BO" Then
                    am = am & ConvSSFixedLength("", 20) '100-119
                Else
                    am = am & ConvSSFixedLength(PivaMitt, 20) '100-119
                End If

                If TipoDispo = "RB" Then
                    If Conv(inRecord.Causale, vbString) = "" Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 50 : Manca la descrizione del credito/debito")
                End If

                'Record 51  Posizione  Campo 
                '1-2   Tipo di record = 51 
                '3-9   n° progressivo 
                '10-19  Codice Univoco 
                '20-39  Nome del creditore 
                '40-119  filler 

                an = an & ConvSSFixedLength(ConvD_AAMMGG(Now.Date) & ConvNSConZero(TotDispo, 4), 10)
                If TipoDispo = "RB" Then

                    an = an & ConvSSFixedLength(GetCOMPANY_NAME, 20)
                    an = an & ConvSSFixedLength("", 80)
                ElseIf TipoDispo = "MV" Then
                    an = an & ConvSSFixedLength("", 54)
                    ' Removing the first 5 characters (the ABI) from a 17-character code leaves
                    ' exactly 12: year digit, 8-digit progressive, CIN-1 and CIN-93.
                    an = an & ConvSSFixedLength(Right(inRecord.CodiceMAV, 12), 12)
                    an = an & ConvSSFixedLength("", 34)
                Else
                    an = an & ConvSSFixedLength(GetCOMPANY_NAME, 20)
                    an = an & ConvSSFixedLength("", 80)
                End If
                If TipoDispo = "RB" Then
                    If Conv(GetCOMPANY_NAME(), vbString) = "" Then e.Add("Disp." & CStr(TotDispo) & "-" & "Riga 51 : Manca il nome dell'azienda mittente")
                End If

                'Record 70  Posizione  Campo 
                '1-2   Tipo di record = 70 
                '3-9   n° progressivo 
                '10-119  filler 

                ao = ao & ConvSSFixedLength("", 110)
                If TipoDispo = "RB" Then
                    ' For one specific company name, position 101 of the record 70 data is set to
                    ' "1". The split of 100 + 1 + 19 characters keeps the record at 120.
                    If InStr(UCase(COMPANY_NAME), "PRIVOZO ING") > 0 Then ao = Mid(ao, 1, 100) & "1" & ConvSSFixedLength("", 19)
                End If

                ' Records each type emits, in order: RB and MV emit 14, 20, 30, 40, 50, 51, 70. BO
                ' emits 10, 16, 17, 20, 30, 40, 50, 70. RI emits 10, 20, 30, 40, 50, 70. Any other
                ' TipoDispo emits no detail rows, only header and footer. ReDim grows the array by
                ' the number of records, and the last index always receives record 70.
                If TipoDispo = "RB" Then
                    ReDim Preserve e1(UBound(e1) + 6 + 1) '+ Campi
                    e1(UBound(e1) - 6) = ag
                    e1(UBound(e1) - 5) = aj
                    e1(UBound(e1) - 4) = ak
                    e1(UBound(e1) - 3) = al
                    e1(UBound(e1) - 2) = am
                    e1(UBound(e1) - 1) = an
                    e1(UBound(e1)) = ao
                ElseIf TipoDispo = "BO" Then
                    ReDim Preserve e1(UBound(e1) + 7 + 1) '+ Campi
                    e1(UBound(e1) - 7) = af
                    e1(UBound(e1) - 6) = ah
                    e1(UBound(e1) - 5) = ai
                    e1(UBound(e1) - 4) = aj
                    e1(UBound(e1) - 3) = ak
                    e1(UBound(e1) - 2) = al
                    e1(UBound(e1) - 1) = am
                    e1(UBound(e1)) = ao
                ElseIf TipoDispo = "RI" Then
                    ReDim Preserve e1(UBound(e1) + 5 + 1) '+ Campi 
                    e1(UBound(e1) - 5) = af
                    e1(UBound(e1) - 4) = aj
                    e1(UBound(e1) - 3) = ak
                    e1(UBound(e1) - 2) = al
                    e1(UBound(e1) - 1) = am
                    e1(UBound(e1)) = ao
                ElseIf TipoDispo = "MV" Then
                    ReDim Preserve e1(UBound(e1) + 6 + 1) '+ Campi
                    e1(UBound(e1) - 6) = ag
                    e1(UBound(e1) - 5) = aj
                    e1(UBound(e1) - 4) = ak
                    e1(UBound(e1) - 3) = al
                    e1(UBound(e1) - 2) = am
                    e1(UBound(e1) - 1) = an
                    e1(UBound(e1)) = ao
                End If
            Next

            Dim TotImpoAvere As Double = 0
            Dim TotImpoDare As Double = 0
            'Record EF  Posizione  Campo 
            '1-2   Tipo di record = EF
            '3-7   Sia 
            '8-12  ABI 
            '13-18  Data 
            '19-44  Descrizione del supporto 
            '45-51  N° disposizioni 
            '52-66  Importo cumulativo dare  
            '67-81  Importo cumulativo avere   
            '82-88  N° di record nel supporto 
            '89-112  Filler = (blank) 
            '113   EOR 
            'NB. Se registrazioni dare = 0 totimpoavere = 0 e al contrario

            If TipoDispo = "BO" Then
                ' BO totals go to "avere" and every other type to "dare"; the other total stays 0.
                TotImpoAvere = TotImpo ' in Bonifici Pagamento Fornitori di solito total impo avere e' totImpo
            Else
                'InCasso come le Ribba
                TotImpoDare = TotImpo '  in Incassi Clienti Total Impo Dare e' TotImpo
            End If


            o1 = "" '  SKIP
            o1 = o1 & " " '  EOR
            o1 = o1 & "EF" '1-2
            o1 = o1 & ConvSSFixedLength(Sia, 5) 'SiaMittente
            o1 = o1 & ConvSSFixedLength(AbiMitt, 5) 'AbiMittente
            o1 = o1 & ConvD_GGMMAA(Now.Date) 'Data
            o1 = o1 & ConvSSFixedLength(Supporto, 26) 'Descrizione
            o1 = o1 & ConvNSConZero(TotDispo, 7)  'Numero di disposizioni
            ' Totals are in cents, rounded with step 1 before being padded to 15 digits.
            o1 = o1 & ConvNSConZero(Arrotonda(TotImpoDare * 100, 1), 15) 'total impo dare 
            o1 = o1 & ConvNSConZero(Arrotonda(TotImpoAvere * 100, 1), 15)  'total impo avere
            ' The record count includes header and footer. With 2 RB instalments, e1 holds 1 + 14
            ' lines, so UBound is 14, and 14 + 2 = 16 also counts the footer about to be added.
            o1 = o1 & ConvNSConZero(UBound(e1) + 2, 7) 'Total Records
            o1 = o1 & ConvSSFixedLength("", 24) 'Filler
            o1 = o1 & "E" 'EOR

            o1 = o1 & ConvSSFixedLength("", 6)  'FILLER DI CANALE CBI

            ReDim Preserve e1(UBound(e1) + 1)
            e1(UBound(e1)) = o1

            If Conv(Sia, vbString) = "" Then e.Add("Riga Coda : Manca Codice Sia")
            If Conv(AbiMitt, vbString) = "" Or Conv(AbiMitt, VariantType.Long) = 0 Then e.Add("Riga Coda : Manca Codice Banca Assuntrice")
            If Conv(Supporto, vbString) = "" Then e.Add("Riga Coda : Manca Descrizione del Supporto")

        Catch Err As Exception
            ' An exception while building is reported, but the lines built so far are still
            ' converted and written below.
            Dim wErrore As New ClsB_Base.Errore
            Call wErrore.UnExpectedError(ClsB_Base.ErrInt.Err, "Fallita generazione file CBI ", Nothing, True, False)
        End Try
        c = e1
        o = e

        Dim i As Integer = 0
        ' The loop starts at 0, so the header at index 0 is converted too.
        For i = 0 To UBound(c)
            c(i) = ConvUnicodeToAscii(c(i))
        Next

        ' Any failure while writing is caught and reported.
        Try
            If Not IsWebProject() Then
                Call IOWriteTextFile(NomeFile, c)
                ' Outside the web, missing data produce a second file named like the export plus
                ' _Errori.TXT, and both files are opened. The export is written in either case.
                If o.Count > 0 Then
                    Dim NomeFileError As String = IOFileProperty_Path(NomeFile) & "\" & IOFileProperty_NameWithoutExt(NomeFile) & "_Errori.TXT"
                    Call IOWriteTextFile(NomeFileError, o)
                    Messaggio(Traduci("Attenzione !!", GlobalLanguage.Italiano) & vbCrLf & Traduci("Si sono verificati degli errori che potrebbero impedire l'importazione del flusso CBI", GlobalLanguage.Italiano))
                    Call ExecuteWinCmd(NomeFile)
                    Call ExecuteWinCmd(NomeFileError)
                End If
            Else
                ' The web copy goes to a shared folder, named by ABI and date only. Runs on the
                ' same day for the same ABI target the same path.
                NomeFile = GEA_APPL_COMMONFILES_FOLDER + "\CBI_" + Conv(AbiMitt, vbString) + "_" + ConvD_GGMMAA(Now) + ".TXT"
                Call IOWriteTextFile(NomeFile, c, False, True)
            End If
        Catch ex As Exception
            Dim wErrore As New ClsB_Base.Errore
            Call wErrore.UnExpectedError(ClsB_Base.ErrInt.Err, "Fallita scrittura file CBI ", Nothing, True, False)
        End Try

    End Sub
    Public Function GeneraCodiceMav(ByVal iIBANMitt As String, ByVal iImpo As Double, ByVal iScadenza As Date) As String
        Dim Mgo As String
        Dim Mip As String
        ' In an Italian IBAN, characters 6 to 10 are the ABI bank code, used here as the 5-digit
        ' prefix.
        Mgo = ConvSSFixedLength(Mid(iIBANMitt, 6, 5), 5)
        GeneraCodiceMav = ""
        ' An ABI of 00000 yields just "00000" with no check digits. VerificaCodiceMav accepts any
        ' code starting with 00000 for the same reason.
        If Mgo <> "00000" Then
        Else
            GeneraCodiceMav = "00000"
            Exit Function
        End If
        '
        ' Codice MGO + flag credito/debito MVI
        ' 15 posizioni
        ' Codifica CBI 1.2 tipo operazione 05034
        '
        Dim Oggi As Date = Now.Date
        ' Only the last digit of the year enters the code, e.g. a year ending in 7 gives "7". The
        ' progressive key M0 to M9 therefore repeats every ten years.
        Dim Icc As String = Right(CStr(Year(Oggi)), 1)
        Mip = LeggiScriviTabellaProgressivi("TA_PRGEST", "M" & Icc, True, Year(Oggi), 0)
        ' A progressive of 1 is taken as a sign the table was not set up for this year. It only
        ' shows a message; the code is still built.
        If Mip = "1" Then
            Messaggio("Attenzione !! la tabella progressivi MAV potrebbe non essere aggiornata")
        End If

        Dim i14 As String
        i14 = ""
        i14 = i14 & ConvSSFixedLength(Mgo, 5)
        i14 = i14 & ConvSSFixedLength(Icc, 1)
        ' 5 ABI characters, 1 year digit and 8 progressive digits make the 14 characters
        ' GeneraCodiceMav_Cin_05034 expects.
        i14 = i14 & ConvNSConZero(CLng(Mip), 8)

        GeneraCodiceMav = GeneraCodiceMav_Cin_05034(i14, iImpo)
        If Len(GeneraCodiceMav) <> 17 Then
            Messaggio("Errore nel calcolo del codice MAV")
        End If
    End Function
    Public Function VerificaCodiceMav(ByVal iCodMav As String, ByVal iImpo As Double) As Boolean
        VerificaCodiceMav = False
        ' The *NOVERCODMAV* flag sets the result to True, and nothing below sets it back to False,
        ' so with the flag every code passes.
        If InStr(COMPANY_ALTREINFO, "*NOVERCODMAV*") > 0 Then VerificaCodiceMav = True
        '
        ' Codice MGO + flag credito/debito MVI
        ' 15 posizioni
        ' Codifica CBI 1.2 tipo operazione 05034
        '
        Dim Mgo As String
        Mgo = Mid(iCodMav, 1, 5)
        If Mgo <> "00000" Then
        Else
            VerificaCodiceMav = True
            Exit Function
        End If

        Dim iCodiceMav As String
        ' Only the first 14 characters are reused. The check passes when the recomputed 17
        ' characters equal the whole input, so the amount must be the one used when the code was
        ' made.
        iCodiceMav = GeneraCodiceMav_Cin_05034(Mid(iCodMav, 1, 14), iImpo)
        If iCodMav = iCodiceMav Then
            VerificaCodiceMav = True
        End If

    End Function
    ''' <summary>
    ''' Adds two check parts to a 14-character code (5-digit ABI, 1 year digit, 8-digit
    ''' progressive): one CIN-1 digit and a two-digit CIN-93, giving 17 characters. The amount
    ''' enters CIN-1, so a code checks only against the same amount it was made with.
    ''' </summary>
    Public Function GeneraCodiceMav_Cin_05034(ByVal CodMav14 As String, ByVal iImpo As Double) As String
        GeneraCodiceMav_Cin_05034 = ""
        ' A wrong length only shows a message; the calculation still runs on whatever was passed.
        If Len(CodMav14) <> 14 Then
            Messaggio("Errore nel calcolo del codice MAV (Assegnazione CIN-1)")
        End If
        Dim Mgo As String
        Dim Mvi As String
        Dim Mip As String
        Mgo = Mid(CodMav14, 1, 5)
        Mvi = Mid(CodMav14, 6, 1)
        Mip = Mid(CodMav14, 7, 8)
        '
        ' assegnazione del CIN-1

        Dim iImpoInCent As Long
        Dim iCIN As String
        Dim CinUno As Integer
        Dim iStr As String
        Dim iLen As Integer
        Dim i As Integer
        ' CIN-1 works on a number, not on the code text. It adds the ABI value, the value of year
        ' digit plus progressive, and the amount in cents. Example: ABI 01234, digit 4,
        ' progressive 12, amount 12.34 gives 1234 + 400000012 + 1234 = 400002480.
        iImpoInCent = CLng(Conv(Mgo, VariantType.Long) + Conv(Mvi + Mip, VariantType.Long) + Conv(iImpo * 100, VariantType.Long))
        iCIN = Conv(iImpoInCent, VariantType.String)
        CinUno = 0
        iStr = ""
        iLen = Len(iCIN)
        ' Digits are read right to left, but doubling depends on the index counted from the left.
        ' Only indices 1, 3, 5, 7 and 9 are doubled, with the two digits of the result added.
        ' Every other index, 11 and above included, is added as it is. For 400002480 the doubled
        ' digits give 8+0+0+8+0 and the others 0+0+2+8, so the sum is 26.
        For i = iLen To 1 Step -1
            Dim iCarT As String
            Dim iTot As String
            iCarT = Mid(iCIN, i, 1)
            Select Case i
                Case 1, 3, 5, 7, 9
                    iTot = Conv(iCarT, VariantType.Integer) * 2
                    If Len(iTot) = 1 Then
                        CinUno = CinUno + Conv(iTot, VariantType.Integer)
                        iStr = iStr & iTot & " + "
                    Else
                        CinUno = CinUno + Conv(Mid(iTot, 1, 1), VariantType.Integer)
                        iStr = iStr & Mid(iTot, 1, 1) & "+"
                        CinUno = CinUno + Conv(Mid(iTot, 2, 1), VariantType.Integer)
                        iStr = iStr & Mid(iTot, 2, 1) & " + "
                    End If
                Case Else
                    CinUno = CinUno + Conv(iCarT, VariantType.Integer)
                    iStr = iStr & iCarT & " + "
            End Select
        Next i
        Dim iCin1 As Integer
        Dim iCin1S As String

        ' CIN-1 is 10 minus the last digit of the sum padded to two digits, with 10 folded to 0. A
        ' sum of 26 gives 4; a sum of 30 gives 0.
        iCin1 = 10 - Conv(Mid(ConvNSConZero(CInt(CinUno), 2), 2, 1), VariantType.Integer)
        If iCin1 = 10 Then
            iCin1 = 0
        End If
        iCin1S = ConvNSConZero(CInt(iCin1), 1)

        ' 1 Cin su 93
        Dim iCodMovS As String
        Dim iCodMovI As Decimal
        Dim iCin93 As Decimal
        Dim iCin93s As String

        ' CIN-93 is taken over the 15 characters of code plus CIN-1. Decimal holds the 15-digit
        ' value and keeps the fractional quotient for the rounding step.
        iCodMovS = CodMav14 + iCin1S
        iCodMovI = CDec(Conv(iCodMovS, VariantType.Decimal))
        iCin93 = iCodMovI / 93
        iCin93 = Arrotonda(iCin93, 1, True)
        ' The check pair is the value minus 93 times the rounded quotient, padded to two digits.
        ' With the quotient taken down this is the remainder modulo 93, from 00 to 92. Example:
        ' 200 gives 200 - 2*93 = 14.
        iCin93s = ConvNSConZero(iCodMovI - iCin93 * 93, 2)

        If Len(iCin93s) <> 2 Then
            Messaggio("Errore nel calcolo del codice MAV (CIN93)")
        End If

        GeneraCodiceMav_Cin_05034 = CodMav14 + ConvSSFixedLength(iCin1S, 1) + ConvSSFixedLength(iCin93s, 2)

        If Len(GeneraCodiceMav_Cin_05034) <> 17 Then
            Messaggio("Errore nel calcolo del codice MAV (Assegnazione CIN-2)")
        End If
    End Function


End Class
