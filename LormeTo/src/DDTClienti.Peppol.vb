' Builds a Peppol UBL DespatchAdvice XML document for the current customer delivery note, as part
' of the DDTClienti class. The method first checks the user's permission, works out the customer's
' two-letter country code and reads per-article standard item codes from the database into a keyed
' collection. It then streams the header, the supplier, delivery customer, buyer and seller
' parties, the shipment and one DespatchLine per row of DDTCliente_Righe through a single
' XmlTextWriter. The XML goes either to the file NomeFile or to memory, and in browser mode it is
' sent as an HTTP download. It reads class members such as CliForFat, W_Numero, DatiAnagSped,
' Causale, Peso, NColli, Vettore and DDTCliente_Righe, and it writes Causale_Desc back.
Imports System.Data.SqlClient
Imports ClsB_Base.ExecutionEngine.cls_query
Imports ClsB_Base.ExecutionEngine.cls_mytimer
Imports ClsB_Base.ExecutionEngine.cls_execuutentecall
Imports System.Resources
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global
Imports ClsB_Base.IO
Imports System.Xml
Imports System.Text
Imports System.IO
Imports System.Windows.Forms
Imports System.Web

Partial Public Class DDTClienti
    Inherits Documenti


    ''' <summary>
    ''' NomeFile is used in both modes: it gives the document cbc:ID and the download file name, and
    ''' when CreateFileOnBrowser is False it is also the path the XML is written to and read back
    ''' from. When CreateFileOnBrowser is True nothing is written to disk and the bytes go to the
    ''' current HTTP response.
    ''' </summary>
    Public Sub Crea_E_DDT_Peppol( _
NomeFile As String, _
Optional ByVal CreateFileOnBrowser As Boolean = False)
        ' Users without the VisualizzaPrezziVendita right get a message and the method returns
        ' before any query, file or response is touched.
        If Gea.VisualizzaPrezziVendita = False Then
            Messaggio("Utente non abilitato a questa operazione")
            Exit Sub
        End If


        '-----------------------------------------------------------------------------------------
        ' carica Codice paese
        '-----------------------------------------------------------------------------------------

        Dim CliAnag As Anag = Gea.GetAnag(Me.CliForFat)


        Dim C_Naz_Sigla As String = "IT"
        ' Takes the first three characters of the customer's Naz field in upper case. An empty
        ' value or "ITA" keeps the default "IT" and jumps past the lookup. Any other value,
        ' including a two-letter "IT", goes through the Nazioni lookup below.
        Dim Naz_Param As String = UCase(Mid(Conv(CliAnag.DatiAnag.Naz, VariantType.String), 1, 3))

        If Naz_Param <> "" AndAlso Naz_Param <> "ITA" Then
            ' continua

        Else
            GoTo Prosegui
        End If

        '----------------------------------------------------------------------------------
        ' se vi è la sigla, controllo se lancio lo standard
        '----------------------------------------------------------------------------------
        Dim V_Nazioni As Nazioni
        Dim CodNaz As String = Conv(CliAnag.DatiAnag.Naz, VariantType.String)
        V_Nazioni = New Nazioni(CodNaz)

        ' The Sigla_Int2 of the Nazioni record becomes the country code used for the delivery
        ' customer and the buyer addresses.
        C_Naz_Sigla = Conv(V_Nazioni.Sigla_Int2, VariantType.String)

        If C_Naz_Sigla = "" Then
            ' Fallback when the Nazioni record gives no code: use the first two characters of the
            ' VAT number. For example, PartitaIva "FR12345678901" gives "FR". An empty VAT number
            ' leaves the code empty.
            C_Naz_Sigla = Mid(Conv(CliAnag.PartitaIva, VariantType.String), 1, 2)
        End If


Prosegui:

        '-----------------------------------------------------------------------------------------
        ' carica IMPOSTE ESENTI
        '-----------------------------------------------------------------------------------------
        Dim OnlyUniqueItemsCol As New Collection

        ClearCollection(OnlyUniqueItemsCol)
        Try
            Dim DbJoin As String
            ' Joins the delivery-note lines to their header and to the article master, so that
            ' each line's article comes with its MA_BLOB.
            DbJoin = DBFunct.DBCreaJoin(T1:="BO_DETTAGLIO", T2:="BO_TESTATA", ON1:="BO_DETTAGLIO.DB_NUMERO = BO_TESTATA.TB_NUMERO")
            DbJoin = DBFunct.DBCreaJoin(DbJoin, T2:="MA_ANAG", ON1:="BO_DETTAGLIO.DB_ART = MA_ANAG.MA_COD")

            Dim SQLString As String
            SQLString = "SELECT BO_DETTAGLIO.DB_ART, MA_ANAG.MA_BLOB"
            SQLString += " FROM " & DbJoin & " "
            ' Only the lines of this delivery note (W_Numero) are read. The collection filled here
            ' is used later by the DespatchLine loop to find each article's standard code.
            SQLString += " WHERE DB_NUMERO = " & CSQL(W_Numero)

            Dim DBC As DBReader
            DBC = New DBReader()
            DBC.Open(QueryString:=SQLString)

            While DBC.Read()


                Dim DB_ART As String = Conv(DBC.FieldValue("DB_ART"), VariantType.String)
                Dim MA_BLOB As String = Conv(DBC.FieldValue("MA_BLOB"), VariantType.String)

                ' Rows without an article code or without a blob are skipped.
                If DB_ART <> "" And MA_BLOB <> "" Then
                Else
                    Continue While
                End If

                Dim FPA_CodiceTipo As String = Conv(Gea.GetFromBlob(MA_BLOB, "FPA_CodiceTipo"), VariantType.String)
                Dim FPA_CodiceValore As String = Conv(Gea.GetFromBlob(MA_BLOB, "FPA_CodiceValore"), VariantType.String)

                ' A row is kept when at least one of the two blob fields is present. It is stored
                ' as "tipo;valore", so "EAN;" or ";12345" are both possible.
                If FPA_CodiceTipo <> "" Or FPA_CodiceValore <> "" Then
                Else
                    Continue While
                End If


                Try
                    ' Collection.Add throws on a key that already exists. The throw is caught, so
                    ' an article that appears on several lines keeps the entry from its first row.
                    OnlyUniqueItemsCol.Add(Key:=DB_ART, Item:=FPA_CodiceTipo & ";" & FPA_CodiceValore)
                Catch ex As Exception

                End Try

            End While
            DBC.Close()
            DBC = Nothing

        Catch ex As Exception

        End Try


        '------------------------------------------------------------------------------------------------------
        ' CARICA IL BUFFER DI SCRITTURA
        '------------------------------------------------------------------------------------------------------
        Dim LocalMemoryStream As New MemoryStream
        ' The writer is chosen before the Try block. If writer creation fails, the exception
        ' leaves the method before any XML is written.
        Dim writer As XmlTextWriter = Nothing

        Dim UTF8EncodingWithoutBOM = New UTF8Encoding(False)

        ' Browser mode writes into LocalMemoryStream, and those bytes become the download.
        If CreateFileOnBrowser = True Then

            ' The global setting decides the byte order mark. UTF8Encoding(False) writes none,
            ' while Encoding.UTF8 emits one at the start of the output.
            If Gea.GetGBL_EFATT_INVIOSDI_XML_WITHOUT_BOM() Then
                writer = New XmlTextWriter(LocalMemoryStream, UTF8EncodingWithoutBOM)
            Else
                writer = New XmlTextWriter(LocalMemoryStream, System.Text.Encoding.UTF8)
            End If


        Else

            ' File mode first ensures the target folder exists, then the writer creates or
            ' overwrites NomeFile directly.
            IOPathCreate(IOFileProperty_Path(NomeFile))

            If Gea.GetGBL_EFATT_INVIOSDI_XML_WITHOUT_BOM() Then
                writer = New XmlTextWriter(NomeFile, UTF8EncodingWithoutBOM)
            Else
                writer = New XmlTextWriter(NomeFile, System.Text.Encoding.UTF8)
            End If

        End If

        ' The Finally block closes the writer even when writing throws. The exception still
        ' propagates, so the download or the file read-back below is not reached.
        Try
        writer.Formatting = System.Xml.Formatting.Indented

        ' Writes the XML declaration with standalone="no".
        writer.WriteStartDocument(False)

        ' The namespaces are declared as plain attributes on the root element. Child elements
        ' carry their "cac:" and "cbc:" prefixes as part of the name strings, so these
        ' declarations must stay on the root for the prefixes to resolve.
        writer.WriteStartElement("DespatchAdvice")
        writer.WriteAttributeString("xmlns", "urn:oasis:names:specification:ubl:schema:xsd:DespatchAdvice-2")
        writer.WriteAttributeString("xmlns:cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")
        writer.WriteAttributeString("xmlns:cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")

        Dim RegioneRiferimento As Boolean = True

        ' CustomizationID and ProfileID are fixed strings and do not depend on the document data.
        writer.WriteStartElement("cbc:CustomizationID")
        writer.WriteString("urn:fdc:peppol.eu:poacc:trns:despatch_advice:3:extended:urn:www.agid.gov.it:trns:ddt:3.1")
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:ProfileID")
        writer.WriteString("urn:fdc:peppol.eu:poacc:bis:despatch_advice:3")
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:ID")
        ' The document ID is the file name without its extension. For example, NomeFile
        ' "C:\out\DDT_123.xml" gives "DDT_123", so renaming the file changes the ID.
        writer.WriteString(IOFileProperty_NameWithoutExt(NomeFile))
        writer.WriteEndElement()

        ' Date time 
        writer.WriteStartElement("cbc:IssueDate")
        writer.WriteString(Crea_E_DDT_Peppol_Date(Me.Num_Es.Data))
        writer.WriteEndElement()

        Dim IdOrdine As String = ""

        ' IdOrdine is set to an empty string just above, so this header-level OrderReference block
        ' is skipped. Order references are written per line inside DespatchLine instead.
        If Conv(IdOrdine, VariantType.String) <> "" Then
            writer.WriteStartElement("cac:OrderReference")
            RegioneRiferimento = True

            writer.WriteStartElement("cbc:ID")
            writer.WriteString(Conv(IdOrdine, VariantType.String))
            writer.WriteEndElement()
            writer.WriteEndElement()
        End If


        RegioneRiferimento = True
        ' The despatch supplier is always the own company, built from the ClsB_Base.Global company
        ' getters. The same values are repeated later for SellerSupplierParty.
        writer.WriteStartElement("cac:DespatchSupplierParty")

        RegioneRiferimento = True
        writer.WriteStartElement("cac:Party")

        RegioneRiferimento = True
        writer.WriteStartElement("cbc:EndpointID")
        writer.WriteAttributeString("schemeID", "0211")
        ' The company VAT number is prefixed with "IT" here and in PartyIdentification. The client
        ' VAT numbers written later get no prefix.
        writer.WriteString("IT" & ClsB_Base.Global.GetCOMPANY_PIVA())
        writer.WriteEndElement()

        ' partita iva cedente
        RegioneRiferimento = True
        writer.WriteStartElement("cac:PartyIdentification")
        RegioneRiferimento = True


        writer.WriteStartElement("cbc:ID")
        writer.WriteAttributeString("schemeID", "0211")
        writer.WriteString("IT" & ClsB_Base.Global.GetCOMPANY_PIVA())
        writer.WriteEndElement()

        writer.WriteEndElement()


        ' Indirizzo
        RegioneRiferimento = True
        ' Every WriteStartElement must be matched by exactly one WriteEndElement in order. The
        ' ones below close Country, then PostalAddress, and then Party and DespatchSupplierParty
        ' close after Contact.
        writer.WriteStartElement("cac:PostalAddress")

        RegioneRiferimento = True

        writer.WriteStartElement("cbc:StreetName")
        writer.WriteString(ClsB_Base.Global.GetCOMPANY_ADDRESS())
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:CityName")
        writer.WriteString(ClsB_Base.Global.GetCOMPANY_CITY())
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:PostalZone")
        writer.WriteString(ClsB_Base.Global.GetCOMPANY_CAP)
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:CountrySubentity")
        writer.WriteString(UCase(ClsB_Base.Global.GetCOMPANY_PROV))
        writer.WriteEndElement()

        ' nazione
        RegioneRiferimento = True
        writer.WriteStartElement("cac:Country")
        RegioneRiferimento = True

        writer.WriteStartElement("cbc:IdentificationCode")
        writer.WriteString(Conv("IT", VariantType.String))
        writer.WriteEndElement()

        writer.WriteEndElement()

        writer.WriteEndElement()

        RegioneRiferimento = True
        writer.WriteStartElement("cac:PartyLegalEntity")
        RegioneRiferimento = True

        writer.WriteStartElement("cbc:RegistrationName")
        writer.WriteString(ClsB_Base.Global.GetCOMPANY_NAME())
        writer.WriteEndElement()

        writer.WriteEndElement()



        ' contatto cedente
        RegioneRiferimento = True
        writer.WriteStartElement("cac:Contact")
        RegioneRiferimento = True

        writer.WriteStartElement("cbc:Name")
        writer.WriteString(ClsB_Base.Global.GetCOMPANY_NAME())
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:Telephone")
        writer.WriteString(ClsB_Base.Global.GetCOMPANY_TEL)
        writer.WriteEndElement()

        writer.WriteEndElement()

        writer.WriteEndElement()

        ' Closes DespatchSupplierParty. The preceding call closes its Party.
        writer.WriteEndElement()

        '^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^
        ' DESTINATARIO MERCE 
        '-------------------------------------------------------------------------------------------
        ' PER DETERMINARE SE RICHIAMERE PARTE ANAGRAFICA DEL CLIENTE
        ' di solito il destinatario merce presenta lo stesso cod chiamero la classe cliente per
        ' per compltare la sua anagrafica però solo per alcune informazioni perchè sare è diverso
        '-------------------------------------------------------------------------------------------
        RegioneRiferimento = True
        ' The delivery customer takes its EndpointID and VAT number from the invoicing client
        ' (CliAnag), but its name, address and telephone from the document's shipping data
        ' DatiAnagSped.
        writer.WriteStartElement("cac:DeliveryCustomerParty")
        RegioneRiferimento = True

        RegioneRiferimento = True
        writer.WriteStartElement("cac:Party")
        RegioneRiferimento = True

        RegioneRiferimento = True
        writer.WriteStartElement("cbc:EndpointID")
        writer.WriteAttributeString("schemeID", "0201")
        ' CodDestinatarioFatturaPA is written as is. An empty value produces an empty EndpointID
        ' element.
        writer.WriteString(CliAnag.CodDestinatarioFatturaPA)
        writer.WriteEndElement()

        ' partita iva cliente
        RegioneRiferimento = True
        writer.WriteStartElement("cac:PartyIdentification")
        RegioneRiferimento = True

        writer.WriteStartElement("cbc:ID")
        writer.WriteAttributeString("schemeID", "0210")
        writer.WriteString(CliAnag.PartitaIva)
        writer.WriteEndElement()

        writer.WriteEndElement()

        ' Indirizzo
        RegioneRiferimento = True
        writer.WriteStartElement("cac:PostalAddress")
        RegioneRiferimento = True

        writer.WriteStartElement("cbc:StreetName")
        ' Indi and Indi2 are joined with no separator, for example "Via Roma 1" and "Scala B"
        ' become "Via Roma 1Scala B". The same joining is used for RagSoc/RagSoc2 and for the
        ' other addresses below.
        writer.WriteString( _
           Conv(DatiAnagSped.Indi, Microsoft.VisualBasic.VariantType.String) + Conv(DatiAnagSped.Indi2, VariantType.String) _
            )
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:CityName")
        writer.WriteString(Conv(DatiAnagSped.Com, VariantType.String))
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:PostalZone")
        writer.WriteString(Conv(DatiAnagSped.Zip, VariantType.String))
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:CountrySubentity")
        writer.WriteString(Conv(DatiAnagSped.Prov, VariantType.String))
        writer.WriteEndElement()

        ' nazione
        RegioneRiferimento = True
        writer.WriteStartElement("cac:Country")

        RegioneRiferimento = True
        writer.WriteStartElement("cbc:IdentificationCode")
        ' C_Naz_Sigla is the code computed at the top from the invoicing client, not from
        ' DatiAnagSped.
        writer.WriteString(Conv(C_Naz_Sigla, VariantType.String))
        writer.WriteEndElement()

        writer.WriteEndElement()

        writer.WriteEndElement()

        RegioneRiferimento = True
        writer.WriteStartElement("cac:PartyLegalEntity")
        RegioneRiferimento = True

        writer.WriteStartElement("cbc:RegistrationName")
        writer.WriteString( _
        Conv(DatiAnagSped.RagSoc, Microsoft.VisualBasic.VariantType.String) _
            + Conv(DatiAnagSped.RagSoc2, Microsoft.VisualBasic.VariantType.String) _
            )
        writer.WriteEndElement()

        writer.WriteEndElement()

        ' contatto destinatario merce
        If Conv(DatiAnagSped.Telefono, VariantType.String) <> "" Then
            ' Reached only when the shipping telephone is non-empty, so an empty telephone omits
            ' the whole Contact element. Its name repeats the shipping company name.
            writer.WriteStartElement("cac:Contact")
            RegioneRiferimento = True

            writer.WriteStartElement("cbc:Name")
            writer.WriteString( _
            Conv(DatiAnagSped.RagSoc, Microsoft.VisualBasic.VariantType.String) _
                + Conv(DatiAnagSped.RagSoc2, Microsoft.VisualBasic.VariantType.String) _
                )
            writer.WriteEndElement()

            writer.WriteStartElement("cbc:Telephone")
            writer.WriteString(Conv(DatiAnagSped.Telefono, VariantType.String))
            writer.WriteEndElement()

            writer.WriteEndElement()

        End If

        ' Closes Party, and the next call closes DeliveryCustomerParty.
        writer.WriteEndElement()

        writer.WriteEndElement()

        '--------------------------------------------------------------------------------------
        ' Acquirente
        '--------------------------------------------------------------------------------------
        RegioneRiferimento = True
        ' The buyer is built entirely from the invoicing client's master data (CliForFat), with
        ' the same VAT scheme as the delivery customer.
        writer.WriteStartElement("cac:BuyerCustomerParty")
        RegioneRiferimento = True

        RegioneRiferimento = True
        writer.WriteStartElement("cac:Party")
        RegioneRiferimento = True

        ' partita iva acquirente
        RegioneRiferimento = True
        writer.WriteStartElement("cac:PartyIdentification")
        RegioneRiferimento = True

        writer.WriteStartElement("cbc:ID")
        writer.WriteAttributeString("schemeID", "0210")
        writer.WriteString(CliAnag.PartitaIva)
        writer.WriteEndElement()


        writer.WriteEndElement()

        RegioneRiferimento = True
        writer.WriteStartElement("cac:PartyName")
        RegioneRiferimento = True

        writer.WriteStartElement("cbc:Name")
        writer.WriteString( _
        Conv(CliAnag.DatiAnag.RagSoc, VariantType.String) _
        + Conv(CliAnag.DatiAnag.RagSoc2, VariantType.String) _
        )

        writer.WriteEndElement()
        writer.WriteEndElement()

        ' Indirizzo
        RegioneRiferimento = True
        writer.WriteStartElement("cac:PostalAddress")

        RegioneRiferimento = True


        writer.WriteStartElement("cbc:StreetName")
        writer.WriteString( _
           Conv(CliAnag.DatiAnag.Indi, VariantType.String) + Conv(CliAnag.DatiAnag.Indi2, VariantType.String) _
            )
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:CityName")
        writer.WriteString(Conv(CliAnag.DatiAnag.Com, VariantType.String))
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:PostalZone")
        writer.WriteString(Conv(CliAnag.DatiAnag.Zip, VariantType.String))
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:CountrySubentity")
        writer.WriteString(Conv(CliAnag.DatiAnag.Prov, VariantType.String))
        writer.WriteEndElement()

        ' nazione
        RegioneRiferimento = True
        writer.WriteStartElement("cac:Country")

        RegioneRiferimento = True
        writer.WriteStartElement("cbc:IdentificationCode")
        writer.WriteString(Conv(C_Naz_Sigla, VariantType.String))
        writer.WriteEndElement()

        writer.WriteEndElement()

        ' These three calls close PostalAddress, Party and BuyerCustomerParty in that order.
        writer.WriteEndElement()
        writer.WriteEndElement()

        writer.WriteEndElement()

        '--------------------------------------------------------------------------------------
        ' Cedente/Prestatore - Seller/Supplier
        '--------------------------------------------------------------------------------------
        RegioneRiferimento = True
        ' The seller repeats the own company's VAT number, name and address, with the country
        ' fixed to "IT".
        writer.WriteStartElement("cac:SellerSupplierParty")
        RegioneRiferimento = True

        RegioneRiferimento = True
        writer.WriteStartElement("cac:Party")
        RegioneRiferimento = True

        RegioneRiferimento = True
        writer.WriteStartElement("cac:PartyIdentification")
        RegioneRiferimento = True

        writer.WriteStartElement("cbc:ID")
        writer.WriteAttributeString("schemeID", "0211")
        writer.WriteString("IT" & ClsB_Base.Global.GetCOMPANY_PIVA)
        writer.WriteEndElement()

        writer.WriteEndElement()

        RegioneRiferimento = True
        writer.WriteStartElement("cac:PartyName")
        RegioneRiferimento = True

        writer.WriteStartElement("cbc:Name")
        writer.WriteString(ClsB_Base.Global.GetCOMPANY_NAME())
        writer.WriteEndElement()

        writer.WriteEndElement()

        ' Indirizzo
        RegioneRiferimento = True
        writer.WriteStartElement("cac:PostalAddress")

        RegioneRiferimento = True
        writer.WriteStartElement("cbc:StreetName")
        writer.WriteString(ClsB_Base.Global.GetCOMPANY_ADDRESS())
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:CityName")
        writer.WriteString(ClsB_Base.Global.GetCOMPANY_CITY())
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:PostalZone")
        writer.WriteString(ClsB_Base.Global.GetCOMPANY_CAP)
        writer.WriteEndElement()

        writer.WriteStartElement("cbc:CountrySubentity")
        writer.WriteString(UCase(ClsB_Base.Global.GetCOMPANY_PROV))
        writer.WriteEndElement()

        ' nazione
        RegioneRiferimento = True
        writer.WriteStartElement("cac:Country")

        RegioneRiferimento = True
        writer.WriteStartElement("cbc:IdentificationCode")
        writer.WriteString(Conv("IT", VariantType.String))
        writer.WriteEndElement()

        writer.WriteEndElement()

        ' These three calls close PostalAddress, Party and SellerSupplierParty.
        writer.WriteEndElement()

        writer.WriteEndElement()

        writer.WriteEndElement()

        '--------------------------------------------------------------------------------------------------
        ' SHIPMENT
        '--------------------------------------------------------------------------------------------------
        RegioneRiferimento = True

        '------------------------------------------------------------
        ' default
        '------------------------------------------------------------
        Dim ID As String = "NA"

        RegioneRiferimento = True
        ' The Shipment element stays open through the optional Consignment, the ShipmentStage and
        ' the optional Delivery, and is closed after them.
        writer.WriteStartElement("cac:Shipment")
        RegioneRiferimento = True

        ' identificativo del servizio 
        writer.WriteStartElement("cbc:ID")
        ' ID stays "NA" and is reused for the Consignment ID and the Delivery TrackingID.
        writer.WriteString(Conv(ID, VariantType.String))
        writer.WriteEndElement()

        ' causale
        If Conv(Causale_Desc, VariantType.String) = "" Then
            Dim CausaleIN As CausaleMagazzino
            ' When the document has no reason description, it is loaded from the warehouse reason
            ' code and stored back into the Causale_Desc member, so later calls find it already
            ' filled.
            CausaleIN = Gea.GetCausaleMagazzino(Causale)
            Causale_Desc = CausaleIN.Descri
        End If
        writer.WriteStartElement("cbc:Information")
        writer.WriteString(Conv(Causale_Desc, VariantType.String))
        writer.WriteEndElement()

        ' peso
        writer.WriteStartElement("cbc:GrossWeightMeasure")
        writer.WriteAttributeString("unitCode", "KGM")
        ' The gross weight is written with 2 decimals in unitCode "KGM".
        writer.WriteString(Crea_E_DDT_Peppol_Numeri(Peso, 2))
        writer.WriteEndElement()

        ' colli
        writer.WriteStartElement("cbc:TotalTransportHandlingUnitQuantity")
        ' The package count is also formatted with 2 decimals.
        writer.WriteString(Crea_E_DDT_Peppol_Numeri(NColli, 2))
        writer.WriteEndElement()

        '------------------------------------------------------------
        ' vettore
        '------------------------------------------------------------
        If Conv(Vettore, VariantType.String) <> "" Then
            RegioneRiferimento = True
            ' Written only when a carrier code is set. Its data is read through AnagRead with "*"
            ' as the second argument.
            writer.WriteStartElement("cac:Consignment")
            RegioneRiferimento = True

            writer.WriteStartElement("cbc:ID")
            writer.WriteString(Conv(ID, VariantType.String))
            writer.WriteEndElement()

            ' carica dati vettore
            Dim CVettore As New AnagRead(Conv(Vettore, VariantType.String), "*")
            writer.WriteStartElement("cac:CarrierParty")
            RegioneRiferimento = True

            writer.WriteStartElement("cac:PartyIdentification")
            RegioneRiferimento = True

            writer.WriteStartElement("cbc:ID")
            writer.WriteAttributeString("schemeID", "0211")
            ' The carrier VAT number gets the "IT" prefix even though its country is written as
            ' fixed "IT" and not looked up.
            writer.WriteString("IT" + Conv(CVettore.PartitaIva, VariantType.String))
            writer.WriteEndElement()

            writer.WriteEndElement()

            RegioneRiferimento = True
            writer.WriteStartElement("cac:PartyName")
            RegioneRiferimento = True

            writer.WriteStartElement("cbc:Name")
            writer.WriteString( _
            Conv(CVettore.DatiAnag.RagSoc, VariantType.String) + Conv(CVettore.DatiAnag.RagSoc2, VariantType.String))
            writer.WriteEndElement()

            writer.WriteEndElement()

            ' Indirizzo
            RegioneRiferimento = True
            writer.WriteStartElement("cac:PostalAddress")

            RegioneRiferimento = True
            writer.WriteStartElement("cbc:StreetName")
            writer.WriteString(Conv(CVettore.DatiAnag.Indi, VariantType.String) + Conv(CVettore.DatiAnag.Indi2, VariantType.String))
            writer.WriteEndElement()

            writer.WriteStartElement("cbc:CityName")
            writer.WriteString(Conv(CVettore.DatiAnag.Com, VariantType.String))
            writer.WriteEndElement()

            writer.WriteStartElement("cbc:PostalZone")
            writer.WriteString(Conv(CVettore.DatiAnag.Zip, VariantType.String))
            writer.WriteEndElement()

            writer.WriteStartElement("cbc:CountrySubentity")
            writer.WriteString(Conv(CVettore.DatiAnag.Prov, VariantType.String))
            writer.WriteEndElement()

            ' nazione
            RegioneRiferimento = True
            writer.WriteStartElement("cac:Country")

            RegioneRiferimento = True
            writer.WriteStartElement("cbc:IdentificationCode")
            writer.WriteString(Conv("IT", VariantType.String))
            writer.WriteEndElement()

            writer.WriteEndElement()

            writer.WriteEndElement()
            ' Closes CarrierParty, and the next call closes Consignment.
            writer.WriteEndElement()


            writer.WriteEndElement()

        End If

        '------------------------------------------------------------
        ' spedizione
        '------------------------------------------------------------

        RegioneRiferimento = True

        ' TransportModeCode is always "0".
        writer.WriteStartElement("cac:ShipmentStage")
        RegioneRiferimento = True
        writer.WriteStartElement("cbc:TransportModeCode")
        writer.WriteString(Conv("0", VariantType.String))
        writer.WriteEndElement()
        writer.WriteEndElement()

        Dim IndirizzoDestinazioneMerce As String = ""

        ' IndirizzoDestinazioneMerce is set to an empty string just above, so the Delivery block
        ' with its DespatchAddress is not written.
        If Conv(IndirizzoDestinazioneMerce, VariantType.String) <> "" Then
            writer.WriteStartElement("cac:Delivery")

            writer.WriteStartElement("cbc:TrackingID")
            writer.WriteString(Conv(ID, VariantType.String))
            writer.WriteEndElement()

            RegioneRiferimento = True
            writer.WriteStartElement("cac:Despatch")

            ' indirizzo di spedizione 
            RegioneRiferimento = True
            writer.WriteStartElement("cac:DespatchAddress")

            RegioneRiferimento = True
            writer.WriteStartElement("cbc:ID")
            writer.WriteString(Conv(IndirizzoDestinazioneMerce, VariantType.String))
            writer.WriteEndElement()

            writer.WriteStartElement("cbc:StreetName")
            writer.WriteString( _
            Conv(CliAnag.DatiAnag.Indi, VariantType.String) + Conv(CliAnag.DatiAnag.Indi2, VariantType.String))
            writer.WriteEndElement()

            writer.WriteStartElement("cbc:CityName")
            writer.WriteString(Conv(CliAnag.DatiAnag.Com, VariantType.String))
            writer.WriteEndElement()

            writer.WriteStartElement("cbc:PostalZone")
            writer.WriteString(Conv(CliAnag.DatiAnag.Zip, VariantType.String))
            writer.WriteEndElement()

            writer.WriteStartElement("cbc:CountrySubentity")
            writer.WriteString(Conv(CliAnag.DatiAnag.Prov, VariantType.String))
            writer.WriteEndElement()

            ' nazione
            RegioneRiferimento = True
            writer.WriteStartElement("cac:Country")

            RegioneRiferimento = True

            writer.WriteStartElement("cbc:IdentificationCode")
            writer.WriteString(Conv(C_Naz_Sigla, VariantType.String))
            writer.WriteEndElement()

            writer.WriteEndElement()

            writer.WriteEndElement()

            writer.WriteEndElement()

            writer.WriteEndElement()

        End If


        ' Closes Shipment. The DespatchLine elements that follow are direct children of the root.
        writer.WriteEndElement()

        RegioneRiferimento = True

        Dim Ordine As OrdineClienti = Nothing
        Dim NumOrdPrec As Long = 0
        Dim NumRigaDDT As Integer = 0

        For Each Fat_Riga1 As DDTCliente_Riga In Me.DDTCliente_Righe


            Dim Fat_Riga As DDTCliente_Riga = Fat_Riga1

            RegioneRiferimento = True

            ' Line IDs run 1, 2, 3… in the order of DDTCliente_Righe, whatever the rows' own
            ' numbering.
            NumRigaDDT = NumRigaDDT + 1

            writer.WriteStartElement("cac:DespatchLine")
            ' The Integer is converted to its decimal text implicitly.
            writer.WriteElementString("cbc:ID", NumRigaDDT)

            ' CAMPI QUANTITA
            Dim QTAPERI As Single = Conv(Fat_Riga.Prodotto.Qta.Qta, VariantType.Single)


            ' --------------------------------------------------------------------------
            ' CORREGGE PER ARROTONDAMENTO
            ' --------------------------------------------------------------------------
            Dim BXDEC As Single = ClsB_Base.Global.Arrotonda_GetValRound(Gea.GetGBL_DECIMALI_QTA())
            ' The quantity is rounded with the decimals setting read through
            ' Arrotonda_GetValRound. The same setting is passed to Crea_E_DDT_Peppol_Numeri below,
            ' so rounding and the printed decimals agree. QTAPERI is a Single, so it keeps only
            ' about seven significant digits.
            QTAPERI = ClsB_Base.Global.Arrotonda(QTAPERI, BXDEC)


            writer.WriteStartElement("cbc:DeliveredQuantity")
            ' The unit code is fixed to "C62" for every line, whatever the article's own unit.
            writer.WriteAttributeString("unitCode", "C62")
            writer.WriteString(Crea_E_DDT_Peppol_Numeri(QTAPERI, Gea.GetGBL_DECIMALI_QTA()))
            writer.WriteEndElement()

            '
            ' riferimento ordine
            '
            Try
                ' A line whose NumOrd equals Nothing (zero for a numeric type) gets no
                ' OrderLineReference.
                If Fat_Riga.NumOrd <> Nothing Then
                    If Fat_Riga.NumOrd = NumOrdPrec Then

                    Else
                        Ordine = New OrdineClienti(Numero:=Fat_Riga.NumOrd)
                    End If

                    If Ordine.Exist = True Then
                        ' The reference is written only when the order exists and carries the
                        ' customer's reference VsRif. That value, not the internal order number,
                        ' becomes the OrderReference ID.
                        If Conv(Ordine.VsRif, VariantType.String) <> "" Then

                            writer.WriteStartElement("cac:OrderLineReference")

                            ' The DDT line keeps no order line number, so the mandatory LineID
                            ' carries "NA", the value for an order line that is not identified.
                            Dim RigaOrdine = "NA"
                            If RigaOrdine <> Nothing Then
                                writer.WriteStartElement("cbc:LineID")
                                writer.WriteString(Conv(RigaOrdine, VariantType.String))
                                writer.WriteEndElement()
                            End If

                            RegioneRiferimento = True
                            writer.WriteStartElement("cac:OrderReference")
                            RegioneRiferimento = True

                            writer.WriteStartElement("cbc:ID")
                            writer.WriteString(Conv(Ordine.VsRif, VariantType.String))
                            writer.WriteEndElement()

                            writer.WriteEndElement()

                            writer.WriteEndElement()
                        End If
                    End If
                End If
            Catch exRIF As Exception
                ' Any exception while loading or reading the order is caught here, and the line
                ' goes on to its Item element.
                Dim diprova As String = "??"

            End Try

            RegioneRiferimento = True
            ' Item holds the description, the seller's article code, the optional standard code
            ' and the optional lot.
            writer.WriteStartElement("cac:Item")

            RegioneRiferimento = True
            writer.WriteStartElement("cbc:Name")
            writer.WriteString(Conv(Fat_Riga.Prodotto.DescrArt, VariantType.String))
            writer.WriteEndElement()

            Dim IDART As String = Conv(Fat_Riga.Prodotto.Art, VariantType.String)

            ' Lines without an article code, such as free-text lines, get neither
            ' SellersItemIdentification nor a standard code lookup.
            If IDART <> "" Then
                writer.WriteStartElement("cac:SellersItemIdentification")
                RegioneRiferimento = True

                writer.WriteStartElement("cbc:ID")
                writer.WriteString(Conv(Fat_Riga.Prodotto.Art, VariantType.String))
                writer.WriteEndElement()

                writer.WriteEndElement()


                ' VB Collection keys compare without regard to case, so article codes that differ
                ' only in case share the entry loaded by the first query.
                If OnlyUniqueItemsCol.Contains(IDART) Then
                    Dim QSTRCAR As String = OnlyUniqueItemsCol(IDART)


                    If QSTRCAR <> "" Then
                        ' Splits the stored "tipo;valore" string into its first and second column
                        ' on the first row.
                        Dim XTipo As String = ClsB_Base.Global.CampoMemoRigaColonna(QSTRCAR, 1, 1, ";")
                        Dim XValore As String = ClsB_Base.Global.CampoMemoRigaColonna(QSTRCAR, 1, 2, ";")
                        ' The standard ID is written only for type EAN or GTIN (trimmed, any case)
                        ' with a non-blank value. For example, "gtin ;12345" writes "12345", while
                        ' "ABC;12345" writes nothing.
                        Dim XGtin As Boolean = (UCase(Trim(Conv(XTipo, VariantType.String))) = "EAN" OrElse UCase(Trim(Conv(XTipo, VariantType.String))) = "GTIN") AndAlso Trim(Conv(XValore, VariantType.String)) <> ""

                        If Conv(XTipo, VariantType.String) = "" Then XTipo = "AltroTipo"
                        ' Example: stored "EAN;" gives tipo "EAN" and an empty valore, so no
                        ' standard item ID is written.
                        If Conv(XValore, VariantType.String) = "" Then XValore = IDART

                        If XGtin Then
                        RegioneRiferimento = True
                        writer.WriteStartElement("cac:StandardItemIdentification")
                        RegioneRiferimento = True

                        writer.WriteStartElement("cbc:ID")
                        ' Scheme "0160" is used only for the EAN/GTIN case selected by XGtin.
                        writer.WriteAttributeString("schemeID", "0160")
                        writer.WriteString(Conv(XValore, VariantType.String))
                        writer.WriteEndElement()


                        writer.WriteEndElement()
                        End If

                    End If

                End If


            End If


            ' lotto
            If Conv(Fat_Riga.Prodotto.Lotto, Microsoft.VisualBasic.VariantType.String) <> "" Then

                ' The lot block is written only for lines with a lot code.
                writer.WriteStartElement("cac:ItemInstance")
                RegioneRiferimento = True

                writer.WriteStartElement("cac:LotIdentification")
                RegioneRiferimento = True

                writer.WriteStartElement("cbc:LotNumberID")
                writer.WriteString(Conv(Fat_Riga.Prodotto.Lotto, Microsoft.VisualBasic.VariantType.String))
                writer.WriteEndElement()

                ' The expiry date is written only when it is later than the fixed cutoff date in
                ' the code. A default Date value, which is earlier, writes no ExpiryDate.
                If Conv(Fat_Riga.DataScadenza, Microsoft.VisualBasic.VariantType.Date) > #1/1/2020# Then
                    writer.WriteStartElement("cbc:ExpiryDate")
                    writer.WriteString(Crea_E_DDT_Peppol_Date(Fat_Riga.DataScadenza))
                    writer.WriteEndElement()
                End If

                writer.WriteEndElement()

                writer.WriteEndElement()

            End If

            ' Closes Item, and the next call closes DespatchLine.
            writer.WriteEndElement()

            writer.WriteEndElement()

        Next

        ' Closes the DespatchAdvice root. Any mismatch in the Start/End pairs above would shift
        ' this close onto the wrong element.
        writer.WriteEndElement()

        ' Flushes buffered output into the file or LocalMemoryStream before Close runs in Finally.
        writer.Flush()

        Finally
        writer.Close()
        End Try

        '-----------------------------------------------------------------------------
        Dim BYTELocalMemoryStream As Byte() = ConvMemoryStreamToByteArray(LocalMemoryStream)

        ' In file mode the memory stream was never written to, so the bytes are read back from
        ' NomeFile instead.
        If CreateFileOnBrowser = False Then
            BYTELocalMemoryStream = ConvFileToByteArray(NomeFile)
        End If

        ' Default download name, used if the last path segment of NomeFile cannot be taken.
        Dim FILENAME1 As String = "File1.xml"

        Try
            ' Takes the part after the last backslash. For example, "C:\out\DDT_123.xml" gives
            ' "DDT_123.xml".
            FILENAME1 = IOPathGetLastNode(NomeFile, "\")
        Catch ex As Exception

        End Try

        If CreateFileOnBrowser = True Then
            ' The response is cleared and the XML is sent as an attachment, with Content-Length
            ' taken from the byte array.
            With HttpContext.Current.Response
                .Clear()
                .AddHeader("Content-Disposition", "attachment; filename=" & FILENAME1)
                .AddHeader("Content-Length", BYTELocalMemoryStream.Length.ToString())
                .ContentType = "application/octet-stream"
                .BinaryWrite(BYTELocalMemoryStream)
                ' HttpResponse.End stops the request, so nothing after this point runs in a web
                ' call.
                .End()
            End With
        End If
    End Sub


End Class
