' Imports orders from an XML order file into the order archive and returns the numbers of the
' orders it saves. Importa_OrdiniNSO_DaXML streams the file with XmlTextReader. It keeps the names
' of open elements in the class-level array ImportaDaXML_NodiPrec, indexed by depth with the root
' at 1, so each text value is identified by its element name plus the ancestors at fixed depths.
' Text values fill counterpart data, delivery data, header fields and the current line. Closing an
' order line stores it and creates its article if missing; closing Order finds or creates the
' counterpart and saves the order with its lines. AttPass decides which party is the counterpart
' and which order type is written.
Imports System.XML
Imports System.IO

Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBClass
Imports ClsB_Base.ParamSetting
Imports LormeTo.Gea

Partial Public Class Documenti
    Inherits DBClass

#Region "Codice funzionale dei Tag del file XML"

    ''' <summary>
    ''' FileXML is the path handed to XmlTextReader. With AttPass "A" the buyer is the counterpart
    ''' and an ordinary order is written; with any other value the seller is the counterpart, but
    ''' only "A" and "P" lead to a saved order. The result holds the Numero of each order saved, and
    ''' orders saved before a failure are still listed.
    ''' </summary>
    Public Function Importa_OrdiniNSO_DaXML(ByVal FileXML As String, _
                                            Optional ByVal wDataReg As Date = Nothing, _
                                            Optional ByVal NOT_USED As Boolean = False, _
                                            Optional ByVal AttPass As String = "P") As ArrayList ' "A"=Attivo "P"=Passivo)

        Dim ElencoDocumenti As New ArrayList
        ElencoDocumenti.Clear()

        If wDataReg = Nothing Then wDataReg = Now.Date

        Dim NumNodoPrec As Integer = 0
        Dim wNodo As String = ""

        ' The path array is a class member and would keep names from an earlier call, so slots 0
        ' to 20 are emptied. Slot 0 is never filled afterwards because the depth is raised before
        ' each store.
        For NumNodoPrec = 0 To 20
            ImportaDaXML_NodiPrec(NumNodoPrec) = ""
        Next
        NumNodoPrec = 0

        ' Carries the reason shown in the error message when the function raises its own error on
        ' an unknown closing tag.
        Dim wTesti_Info As String = ""

        ' Campi per la gestione dell'importazione da file XML 
        ' **********************************************************************************
        Dim AnagOrdini_CodiceCliente As String = ""
        ' VAT number of the counterpart, read from cbc:CompanyID with a leading "IT" removed; it
        ' is used to look up or create the counterpart when Order closes.
        Dim AnagOrdini_CodiceFisc As String = ""
        Dim AnagOrdini_DatiAnag As New Global_DatiAnag
        AnagOrdini_DatiAnag.SetDefault()

        Dim recCodFiscale As String = ""
        ' Recipient code from cbc:EndpointID, kept only when exactly 6 characters long, otherwise
        ' left empty.
        Dim wCodFiscale_CodDestinatario As String = ""

        ' Contropartita assigned to each line when its item name is read; it is replaced from the
        ' counterpart's record when an Order closes.
        Dim wCONTRACQ As String = GetGBL_CONTRACQ()
        Dim wPAGAM_RIMDIR As String = GetGBL_PAGAM_RIMDIR()

        Dim AnagOrdini_EsenzBolleEFatture As String = ""

        ' Delivery address from a cac:Delivery element at depth 3; it overrides the order's
        ' shipping data only when a street was read.
        Dim Ordine_DatiAnagConsegna As New Global_DatiAnag
        Ordine_DatiAnagConsegna.SetDefault()

        Dim wNumOrdCliente As String = ""
        ' Order date, reset to today at each Order start, so an order without cbc:IssueDate is
        ' dated today.
        Dim recDataUltimoIntervento As Date = Now.Date
        Dim wValuta As String = GetGBL_EURO()
        Dim wNoteTestataOrdini As String = ""

        Dim Documento_CodiceCUPCIG As String = ""
        Dim Documento_CodiceContratto As String = ""
        ' Lines collected for the current order; emptied at each Order start and copied into the
        ' order when Order closes.
        Dim Documento_OrdiniCliente_Righe As New ArrayList
        Documento_OrdiniCliente_Righe.Clear()
        ' An initial line object so that text met before the first cac:OrderLine has a target;
        ' each cac:OrderLine start replaces it.
        Dim Riga As New OrdiniCliente_Riga

        Dim CliOrFor_Destinatario As Anag
        Dim recMaga As Maga
        Dim recMagaRead As MagaRead
        Dim wAgg As Boolean
        Dim wAzzera As Boolean
        Dim recCodicePartitaIVA As String

        '
        Dim myReader As XmlTextReader = Nothing
        Try

            myReader = New XmlTextReader(FileXML)
            ' With no resolver, external DTDs and entities referenced by the file are not fetched.
            myReader.XmlResolver = Nothing

            ' Disabling Whitespace-only Text Nodes
            myReader.WhitespaceHandling = WhitespaceHandling.None

            ' Read until end of file
            ' ***********************************************************************************
            While myReader.Read()

                Dim DoctoImportare As String = ""

                ' Return the node type. 

                Select Case myReader.NodeType

                    ' Alla aprtura della nodo ricerca il caricamento delle Variabili da caricare
                    ' *******************************************
                    Case XmlNodeType.Element

                        ' The root element lands in slot 1, its child in slot 2, and so on. For
                        ' Root/A/cac:Delivery, every text nested inside sees cac:Delivery in slot
                        ' 3. A self-closing element raises the depth with no end tag, and the name
                        ' search on closing tags brings the depth back.
                        NumNodoPrec = NumNodoPrec + 1
                        ImportaDaXML_NodiPrec(NumNodoPrec) = myReader.Name
                        ' wNodo holds the name of the last element opened or closed, and text
                        ' nodes are attributed to it.
                        wNodo = myReader.Name

                        ' At each Order start the header fields of the previous order are cleared.
                        ' Counterpart and delivery data are not, so a second Order in the same
                        ' file keeps them unless the file supplies them again.
                        If UCase(wNodo) = UCase("Order") Then

                            wNumOrdCliente = ""
                            recDataUltimoIntervento = Now.Date
                            wValuta = GetGBL_EURO()
                            wNoteTestataOrdini = ""
                            Documento_CodiceCUPCIG = ""
                            Documento_CodiceContratto = ""
                            Documento_OrdiniCliente_Righe.Clear()
                        End If

                        If UCase(wNodo) = UCase("cac:OrderLine") Then

                            ' A new line object for each cac:OrderLine, so lines already in the
                            ' list are not touched by later text.
                            Riga = New OrdiniCliente_Riga
                            Riga.SetDefault()
                        End If
                        ' ***********************************
                        ' Alla chiusura della nodo esegue le Azioni e il relativo reset della variabile
                        ' ************************************
                    Case XmlNodeType.EndElement

                        wNodo = myReader.Name

                        ' -------------------------------------------
                        ' Chiusura di un nodo ORDINE 
                        ' Caricamento o ricerca Anagrafica
                        ' -------------------------------------------
                        If UCase(wNodo) = UCase("Order") Then

                            ' On closing Order the counterpart is looked up by the VAT number
                            ' read; an empty code means none was found, and one is created from
                            ' the data collected so far.
                            CliOrFor_Destinatario = New Anag

                            AnagOrdini_CodiceCliente = CliOrFor_Destinatario.GetCodiceFromPIVA(AnagOrdini_CodiceFisc)

                            If AnagOrdini_CodiceCliente = "" Then
                                ' Caricamento anagrafica con i dati letti dal file
                                ' **************************************************
                                CliOrFor_Destinatario.DatiAnag = AnagOrdini_DatiAnag

                                ' For "A" the new record is marked as not a supplier; otherwise it
                                ' is marked as not a customer.
                                Select Case AttPass
                                    Case "A"
                                        ' Cliente
                                        CliOrFor_Destinatario.Fornitore = False
                                    Case Else
                                        ' Fornitore
                                        CliOrFor_Destinatario.Cliente = False
                                End Select
                                CliOrFor_Destinatario.PartitaIva = AnagOrdini_CodiceFisc

                                ' The tax code falls back to the VAT number when no value was
                                ' read.
                                If conv(recCodFiscale, vbString) = "" Then
                                    ' Se Codice Fiscale non assengnato
                                    recCodFiscale = AnagOrdini_CodiceFisc
                                End If
                                CliOrFor_Destinatario.CodFiscale = recCodFiscale
                                CliOrFor_Destinatario.CodDestinatarioFatturaPA = wCodFiscale_CodDestinatario


                                ' New counterparts get the "as agreed" payment on both the
                                ' customer and supplier sides, plus the GEA_SETTORE_PA sector.
                                CliOrFor_Destinatario.Pagam = GetGBL_PAGAM_COMECONVENUTO()
                                CliOrFor_Destinatario.Pagam_F = GetGBL_PAGAM_COMECONVENUTO()
                                CliOrFor_Destinatario.Settore = (GEA_SETTORE_PA)

                                ' Salvataggio Anagrafica
                                CliOrFor_Destinatario.Salva(True)
                                ' The code is read back after Salva so the order can reference the
                                ' new record.
                                AnagOrdini_CodiceCliente = CliOrFor_Destinatario.Codice
                            Else
                                CliOrFor_Destinatario = GetAnag(AnagOrdini_CodiceCliente)
                            End If

                            ' Payment, contropartita and exemption come from the customer-side
                            ' fields for "A" and from the supplier-side fields otherwise. Each
                            ' falls back to the global default when empty. Line texts of this
                            ' order were read before this point, so the new contropartita reaches
                            ' the lines of any following Order in the file.
                            Select Case AttPass
                                Case "A"
                                    ' Cliente
                                    wPAGAM_RIMDIR = CliOrFor_Destinatario.Pagam
                                    If wPAGAM_RIMDIR = "" Then wPAGAM_RIMDIR = GetGBL_PAGAM_COMECONVENUTO()

                                    wCONTRACQ = CliOrFor_Destinatario.CONTRVEN
                                    If wCONTRACQ = "" Then wCONTRACQ = GetGBL_CONTRVEN()

                                    AnagOrdini_EsenzBolleEFatture = CliOrFor_Destinatario.Esenz
                                Case Else
                                    ' Fornitore
                                    wPAGAM_RIMDIR = CliOrFor_Destinatario.Pagam_F
                                    If wPAGAM_RIMDIR = "" Then wPAGAM_RIMDIR = GetGBL_PAGAM_COMECONVENUTO()

                                    wCONTRACQ = CliOrFor_Destinatario.CONTRACQ
                                    If wCONTRACQ = "" Then wCONTRACQ = GetGBL_CONTRACQ()

                                    AnagOrdini_EsenzBolleEFatture = CliOrFor_Destinatario.Esenz_F
                            End Select
                        End If
                        ' ***************************************************************
                        ' Inserimento dati nella classe DocRow
                        ' ***************************************************************
                        If UCase(wNodo) = UCase("Order") Then

                            ' Only "A" and "P" produce an order: "A" starts with the ordinary
                            ' order type, and "P" switches to the supplier order type.
                            Select Case AttPass
                                Case "A", "P"


                                    Dim DocRow As New OrdineClienti
                                    DocRow.TipoDocumento = GetGBL_TIPOORDINE_ORDINE()
                                    If AttPass = "P" Then
                                        DocRow.TipoDocumento = GetGBL_TIPOORDINE_ORDFOR()
                                    End If

                                    ' Both the document date and FPA_OrdAcq_Data take the last
                                    ' cbc:IssueDate read in this order.
                                    DocRow.Num_Es.Data = recDataUltimoIntervento

                                    DocRow.VsRif = wNumOrdCliente

                                    ' Cliente carica i suoi dati per la fatturazione
                                    DocRow.CliForFat = AnagOrdini_CodiceCliente
                                    ' The same counterpart is used for billing and destination,
                                    ' and each Cambio call loads its stored data into the order.
                                    DocRow.CambioCliForFat(AnagOrdini_CodiceCliente)

                                    DocRow.CliForDest = AnagOrdini_CodiceCliente
                                    ' Cliente carica i suoi dati per la Destinazione
                                    ' ***************************************************
                                    DocRow.CambioCliForDest(AnagOrdini_CodiceCliente)

                                    ' A non-empty delivery street is the sign that the file gave
                                    ' its own delivery address.
                                    If Ordine_DatiAnagConsegna.Indi <> "" Then
                                        ' Il destinatario ha una sua indicazione
                                        DocRow.DatiAnagSped = Ordine_DatiAnagConsegna
                                    End If

                                    DocRow.Valuta = wValuta
                                    DocRow.Note = wNoteTestataOrdini

                                    ' The order number from the file is stored both as VsRif and
                                    ' as the referenced purchase order, together with the CUP/CIG
                                    ' and contract codes read at depth 3.
                                    DocRow.FPA_OrdAcq_Num = wNumOrdCliente
                                    DocRow.FPA_OrdAcq_Data = recDataUltimoIntervento

                                    DocRow.FPA_CodiceCIG = Documento_CodiceCUPCIG
                                    DocRow.FPA_CodiceContratto = Documento_CodiceContratto


                                    ' Lines are copied in the order they closed in the file.
                                    For Each Riga In Documento_OrdiniCliente_Righe
                                        DocRow.OrdiniCliente_Righe.Add(Riga)
                                    Next

                                    ' **********************************************************************
                                    ' Salvataggio row
                                    ' ******************************************************************

                                    DocRow.Salva(True, Nothing, Nothing, 0, True)

                                    ' The saved order's Numero is what the caller receives.
                                    ElencoDocumenti.Add(DocRow.Numero)


                            End Select
                        End If

                        ' -------------------------------------------
                        ' Chiusura di un nodo RIGA ORDINE
                        ' Caricamento Magazzino se non presente
                        ' -------------------------------------------
                        wAgg = True
                        If UCase(wNodo) = UCase("cac:OrderLine") Then

                            ' If no stock record is found for the article code, searched with "*",
                            ' one is created carrying the line description before the line is
                            ' kept.
                            recMagaRead = New MagaRead(Riga.Prodotto.Art, "*")
                            If recMagaRead.Exist = False Then
                                recMaga = New Maga(Riga.Prodotto.Art, False, False)
                                recMaga.Descri = Riga.Prodotto.DescrArt
                                recMaga.Salva(True)

                            End If


                            ' Calcolo importo riga
                            ' ********************
                            Riga.Prodotto.Importo = Gea.CalcolaImporto(Riga.Prodotto.Pre, Riga.Prodotto.Qta.Qta, 0)
                            ' The euro amount is a plain copy of the amount computed from price
                            ' and quantity, with no currency conversion.
                            Riga.Prodotto.Importo_InEuro = Riga.Prodotto.Importo
                            Documento_OrdiniCliente_Righe.Add(Riga)
                        End If

                        Dim indPolTr As Integer = 20
                        wAzzera = False
                        ' The closed name is searched in slots 0 to 20. On a match the depth is
                        ' set to that slot, and each slot from the depth upward is emptied; after
                        ' the decrement the depth is one below the match. Example: with
                        ' Root(1)/X(2)/cac:OrderLine(3) open, closing cac:OrderLine empties slots
                        ' 3 to 20 and leaves the depth at 2. When a name sits in several slots,
                        ' the last match wins.
                        For indPolTr = 0 To 20

                            If UCase(ImportaDaXML_NodiPrec(indPolTr)) = UCase(wNodo) Then

                                NumNodoPrec = indPolTr
                                wAzzera = True
                            End If

                            If indPolTr >= NumNodoPrec Then
                                ImportaDaXML_NodiPrec(indPolTr) = ""
                            End If
                        Next


                        NumNodoPrec = NumNodoPrec - 1

                        ' A closing tag whose name is not on the path raises an error, which the
                        ' outer Catch reports with this message before ending the import.
                        If wAzzera = False Then
                            wTesti_Info = Traduci("Non è stato riconosciuto il tag di fine elemento", 98)
                            Err.Raise(1)
                        End If

                        ' ***********************************
                        ' Caricamento della variabile richiesta
                        ' ************************************
                    Case XmlNodeType.Text, XmlNodeType.CDATA


                        Dim CaratteriDaImportare As String = conv(myReader.Value, vbString)

                        Dim AnagOrdini_CodiceCliente_SocCliente, AnagOrdini_CodiceCliente_SocFornitore As Boolean

                        ' String.Format with no arguments still parses braces: doubled braces
                        ' collapse to one, and a lone brace throws, in which case the raw text is
                        ' kept.
                        Try
                            DoctoImportare = String.Format(CaratteriDaImportare)
                        Catch ex As Exception
                            DoctoImportare = CaratteriDaImportare
                        End Try

                        AnagOrdini_CodiceCliente_SocCliente = False
                        AnagOrdini_CodiceCliente_SocFornitore = False

                        ' The element at depth 3 decides whose data this text is. With "A", buyer
                        ' and accounting-customer parties describe the counterpart, and the seller
                        ' is checked against the own company. Otherwise the seller is the
                        ' counterpart and the accounting customer is checked.
                        Select Case AttPass
                            Case "A"
                                If UCase(ImportaDaXML_NodiPrec(3)) = UCase("cac:BuyerCustomerParty") Then
                                    AnagOrdini_CodiceCliente_SocCliente = True
                                End If

                                If UCase(ImportaDaXML_NodiPrec(3)) = UCase("cac:AccountingCustomerParty") Then
                                    AnagOrdini_CodiceCliente_SocCliente = True
                                End If

                                If UCase(ImportaDaXML_NodiPrec(3)) = UCase("cac:SellerSupplierParty") Then
                                    AnagOrdini_CodiceCliente_SocFornitore = True
                                End If

                            Case Else
                                If UCase(ImportaDaXML_NodiPrec(3)) = UCase("cac:SellerSupplierParty") Then
                                    AnagOrdini_CodiceCliente_SocCliente = True
                                End If

                                If UCase(ImportaDaXML_NodiPrec(3)) = UCase("cac:AccountingCustomerParty") Then
                                    AnagOrdini_CodiceCliente_SocFornitore = True
                                End If
                        End Select

                        If AnagOrdini_CodiceCliente_SocFornitore = True Then

                            Select Case UCase(wNodo)
                                Case UCase("cbc:CompanyID")

                                    recCodicePartitaIVA = conv(DoctoImportare, vbString)
                                    ' A mismatch with COMPANY_PIVA only gives a warning, and only
                                    ' outside web projects; the import goes on either way.
                                    If recCodicePartitaIVA <> COMPANY_PIVA Then
                                        If IsWebProject() = True Then

                                        Else
                                            Messaggio("Attenzione !!" & vbCrLf & "La Partita IVA del Destinatario contenuta nel file non è quella dell'azienda : " & recCodicePartitaIVA)
                                        End If
                                    End If

                            End Select
                        End If

                        If AnagOrdini_CodiceCliente_SocCliente = True Then

                            Select Case UCase(wNodo)

                                Case UCase("cbc:CompanyID")

                                    recCodFiscale = conv(DoctoImportare, vbString)
                                    ' A leading "IT" country prefix is dropped, so IT12345678901
                                    ' becomes 12345678901.
                                    If Mid(recCodFiscale, 1, 2) = "IT" Then
                                        recCodFiscale = Mid(recCodFiscale, 3)
                                    End If
                                    AnagOrdini_CodiceFisc = recCodFiscale

                                Case UCase("cbc:EndpointID")

                                    wCodFiscale_CodDestinatario = conv(DoctoImportare, vbString)
                                    If wCodFiscale_CodDestinatario.Length <> 6 Then
                                        wCodFiscale_CodDestinatario = ""
                                    End If

                                Case UCase("cbc:Name")
                                    AnagOrdini_DatiAnag.RagSoc = conv(DoctoImportare, vbString)
                                    ' Names over 30 characters are split: characters 1 to 30 go to
                                    ' RagSoc and 31 to 60 to RagSoc2. Anything past 60 is dropped,
                                    ' so a 75-character name loses its last 15.
                                    If AnagOrdini_DatiAnag.RagSoc.Length > 30 Then
                                        AnagOrdini_DatiAnag.RagSoc = Mid(conv(DoctoImportare, vbString), 1, 30)
                                        AnagOrdini_DatiAnag.RagSoc2 = Mid(conv(DoctoImportare, vbString), 31, 30)
                                    End If

                                Case UCase("cbc:StreetName")
                                    AnagOrdini_DatiAnag.Indi = conv(DoctoImportare, vbString)
                                    ' The street uses the same 30 plus 30 split into Indi and
                                    ' Indi2.
                                    If AnagOrdini_DatiAnag.Indi.Length > 30 Then
                                        AnagOrdini_DatiAnag.Indi = Mid(conv(DoctoImportare, vbString), 1, 30)
                                        AnagOrdini_DatiAnag.Indi2 = Mid(conv(DoctoImportare, vbString), 31, 30)
                                    End If

                                Case UCase("cbc:PostalZone")
                                    AnagOrdini_DatiAnag.Zip = conv(DoctoImportare, vbString)

                                Case UCase("cbc:CityName")
                                    AnagOrdini_DatiAnag.Com = conv(DoctoImportare, vbString)

                                Case UCase("cbc:CountrySubentity")
                                    AnagOrdini_DatiAnag.Prov = conv(DoctoImportare, vbString)

                            End Select
                        End If

                        ' Delivery data is taken from a cac:Delivery element at depth 3, whatever
                        ' the direction.
                        If UCase(ImportaDaXML_NodiPrec(3)) = UCase("cac:Delivery") Then

                            Select Case UCase(wNodo)
                                Case UCase("cbc:Name")
                                    Ordine_DatiAnagConsegna.RagSoc = conv(DoctoImportare, vbString)
                                    If Ordine_DatiAnagConsegna.RagSoc.Length > 30 Then
                                        Ordine_DatiAnagConsegna.RagSoc = Mid(conv(DoctoImportare, vbString), 1, 30)
                                        Ordine_DatiAnagConsegna.RagSoc2 = Mid(conv(DoctoImportare, vbString), 31, 30)
                                    End If

                                Case UCase("cbc:StreetName")
                                    ' The delivery data takes the counterpart's data as its base
                                    ' before the street is set. Fields not given under
                                    ' cac:Delivery therefore come from the counterpart, and a
                                    ' delivery name read before the street ends up as the
                                    ' counterpart's name.
                                    Ordine_DatiAnagConsegna = AnagOrdini_DatiAnag
                                    Ordine_DatiAnagConsegna.Indi = conv(DoctoImportare, vbString)
                                    If Ordine_DatiAnagConsegna.Indi.Length > 30 Then
                                        Ordine_DatiAnagConsegna.Indi = Mid(conv(DoctoImportare, vbString), 1, 30)
                                        Ordine_DatiAnagConsegna.Indi2 = Mid(conv(DoctoImportare, vbString), 31, 30)
                                    End If

                                Case UCase("cbc:PostalZone")
                                    Ordine_DatiAnagConsegna.Zip = conv(DoctoImportare, vbString)

                                Case UCase("cbc:CityName")
                                    Ordine_DatiAnagConsegna.Com = conv(DoctoImportare, vbString)

                                Case UCase("cbc:CountrySubentity")
                                    Ordine_DatiAnagConsegna.Prov = conv(DoctoImportare, vbString)

                            End Select
                        End If
                        ' *************************************************************

                        wAgg = True

                        Select Case UCase(wNodo)

                            ' The code "EUR" maps to the application's euro code; any other code
                            ' is stored as read.
                            Case UCase("cbc:DocumentCurrencyCode")
                                wValuta = GetGBL_EURO()
                                If conv(DoctoImportare, vbString) <> "EUR" Then
                                    wValuta = conv(DoctoImportare, vbString)
                                End If

                            Case UCase("cbc:ID")

                                ' Any cbc:ID text becomes the order number while none is set since
                                ' the Order start, so the first ID in document order wins.
                                If wNumOrdCliente = "" Then
                                    Dim xx As String
                                    xx = conv(DoctoImportare, vbString)
                                    wNumOrdCliente = conv(xx, vbString)
                                End If

                                ' IDs under cac:OriginatorDocumentReference or cac:Contract at
                                ' depth 3 also fill the CUP/CIG and contract codes.
                                If UCase(ImportaDaXML_NodiPrec(3)) = UCase("cac:OriginatorDocumentReference") Then
                                    Documento_CodiceCUPCIG = conv(DoctoImportare, vbString)
                                End If

                                If UCase(ImportaDaXML_NodiPrec(3)) = UCase("cac:Contract") Then
                                    Documento_CodiceContratto = conv(DoctoImportare, vbString)
                                End If

                            Case UCase("cbc:IssueDate")

                                ' Each cbc:IssueDate overwrites the date, so the last one in the
                                ' order is kept.
                                Dim recDataUltimoInterventoIMP As Date = conv(DoctoImportare, vbDate)
                                recDataUltimoIntervento = conv(recDataUltimoInterventoIMP, vbDate)

                            Case UCase("cbc:Note")
                                ' Each cbc:Note is appended as its own line of the header notes.
                                wNoteTestataOrdini = wNoteTestataOrdini + conv(DoctoImportare, vbString) + vbCrLf


                        End Select

                        ' *************************************************************
                        ' Righe dell'ordine
                        ' ***********************************************************
                        If UCase(ImportaDaXML_NodiPrec(4)) = UCase("cac:LineItem") Then

                            ' Line fields are read from text under a cac:LineItem at depth 4 and
                            ' written to the current Riga.
                            Dim DoctoImportareRif As String = conv(DoctoImportare, vbString)
                            Select Case UCase(wNodo)

                                Case UCase("cbc:Name")
                                    ' Only a cbc:Name directly under cac:Item, at depths 5 and 6,
                                    ' counts as the item description.
                                    If UCase(ImportaDaXML_NodiPrec(5)) = UCase("cac:Item") And
                                        UCase(ImportaDaXML_NodiPrec(6)) = UCase("cbc:Name") Then

                                        ' The line gets whichever contropartita is current when
                                        ' its name is read.
                                        Riga.Prodotto.Contropartita = wCONTRACQ

                                        Dim DoctoImportareRif1 As String = conv(DoctoImportareRif, vbString)
                                        Dim DoctoImportareRif2 As String = ""

                                        ' Descriptions longer than 50 characters keep the first 50
                                        ' in DescrArt, and the rest becomes a note line. A
                                        ' 70-character name gives 50 plus a 20-character note.
                                        If DoctoImportareRif.Length > 50 Then
                                            DoctoImportareRif1 = conv(Mid(DoctoImportareRif, 1, 50), vbString)
                                            DoctoImportareRif2 = conv(Mid(DoctoImportareRif, 51), vbString)

                                        End If
                                        Riga.Prodotto.DescrArt = conv(DoctoImportareRif1, vbString)
                                        If DoctoImportareRif2 <> "" Then

                                            Riga.Prodotto.Note = Riga.Prodotto.Note & DoctoImportareRif2 & vbCrLf
                                        End If

                                        ' A cbc:AccountingCost already read for this line is moved
                                        ' into the notes and cleared; one read after the name
                                        ' stays in RiferimentoAmministrazione.
                                        If conv(Riga.Prodotto.RiferimentoAmministrazione, vbString) <> "" Then
                                            Riga.Prodotto.Note = Riga.Prodotto.Note & Riga.Prodotto.RiferimentoAmministrazione & vbCrLf
                                            Riga.Prodotto.RiferimentoAmministrazione = ""
                                        End If

                                    End If

                                Case UCase("cbc:AccountingCost")
                                    Riga.Prodotto.RiferimentoAmministrazione = conv(DoctoImportare, vbString)

                                Case UCase("cbc:Percent")

                                    ' The dot in the XML number is turned into a comma before
                                    ' conversion, so "22.00" is converted as "22,00".
                                    DoctoImportareRif = DoctoImportareRif.Replace(".", ",")
                                    Riga.Prodotto.Iva.PercIVA = conv(DoctoImportareRif, vbDouble)

                                Case UCase("cbc:Quantity")
                                    DoctoImportareRif = DoctoImportareRif.Replace(".", ",")

                                    ' The unit is set to "N" at each quantity, and Qta_TC keeps
                                    ' the quantity as text with the comma.
                                    Riga.Prodotto.Qta.UnMis = "N"
                                    Riga.Prodotto.Qta.Qta = conv(DoctoImportareRif, vbSingle)
                                    Riga.Prodotto.Qta.Qta_TC = conv(DoctoImportareRif, vbString)

                                Case UCase("cbc:PriceAmount")
                                    DoctoImportareRif = DoctoImportareRif.Replace(".", ",")

                                    Riga.Prodotto.Pre.Prezzo = conv(DoctoImportareRif, vbDouble)

                                Case UCase("cbc:ID")
                                    ' The article code comes from the seller's identification for
                                    ' "A" and from the buyer's for "P", checked at depth 6. An ID
                                    ' under cac:ItemSpecificationDocumentReference goes to the
                                    ' line notes instead.
                                    If UCase(ImportaDaXML_NodiPrec(6)) = UCase("cac:SellersItemIdentification") Then
                                        If AttPass = "A" Then

                                            Riga.Prodotto.Art = conv(DoctoImportare, vbString)
                                        End If
                                    End If

                                    If UCase(ImportaDaXML_NodiPrec(6)) = UCase("cac:BuyersItemIdentification") Then
                                        If AttPass = "P" Then
                                            Riga.Prodotto.Art = conv(DoctoImportare, vbString)
                                        End If
                                    End If

                                    If UCase(ImportaDaXML_NodiPrec(6)) = UCase("cac:ItemSpecificationDocumentReference") Then

                                        Riga.Prodotto.Note = Riga.Prodotto.Note + conv(DoctoImportare, vbString) + vbCrLf
                                    End If

                                ' Classification codes are appended to the line notes, one per
                                ' line.
                                Case UCase("cbc:ItemClassificationCode")

                                    Riga.Prodotto.Note = Riga.Prodotto.Note + conv(DoctoImportare, vbString) + vbCrLf

                            End Select

                        End If

                    ' Other node types, such as declarations or comments, are read past with no
                    ' effect.
                    Case Else

                        ' Traps and displays all 
                        ' the node types that
                        ' this code does not
                        ' currently handle.
                        Dim s As String = myReader.NodeType.ToString()

                End Select
            End While


        Catch ex As Exception
            ' Any exception raised in the loop ends the import. The user sees the file name and
            ' wTesti_Info, and the error is logged as unreadable input; orders saved before it
            ' remain in the returned list.
            Messaggio("Non caricato file " & FileXML & vbCrLf & wTesti_Info)

            Dim appErr As New Errore
            appErr.UnExpectedError(ErrInt.IO_InputNotRead, "Non caricato file " & FileXML & vbCrLf & "Il file potrebbe essere non formalmente corretto" & vbCrLf & wTesti_Info)


        Finally
            ' Always close the XmlTextReader.
            If Not myReader Is Nothing Then
                myReader.Close()
            End If
        End Try

        Return ElencoDocumenti

    End Function

#End Region


End Class
