' Builds the electronic invoice XML (FatturaElettronica, version FPA12 or FPR12) for one client
' invoice and delivers it. CreaFatturaPA checks the user's right, picks the client record and the
' intermediary settings, may print a PDF copy, calls Valorizza and loads per-article code
' mappings. It then streams header and body through one XmlTextWriter, into either a file or a
' MemoryStream. Line details feed shared accumulators (VetIVA, VetDesPrinter, N4_Nat), so the
' balancing lines and summaries written afterwards agree with the document totals. The resulting
' bytes may then raise the invoice state, and are sent by FTP, archived in GED or returned as a
' browser download.
Imports ClsB_Base

Partial Public Class FatturaClienti
    Inherits Documenti

    ''' <summary>
    ''' NomeFile is the target XML path, and its last path node also names the FTP upload and the
    ''' browser download. With CreateFileOnBrowser the XML is built in memory and sent as an
    ''' attachment instead of being saved and archived. ClsAnag_Ext, when given, replaces the client
    ''' record loaded from CliForFat for every client field written.
    ''' </summary>
    Public Sub CreaFatturaPA(ByVal NomeFile As String, Optional ByVal CreateFileOnBrowser As Boolean = False, Optional ByVal ClsAnag_Ext As Anag = Nothing)

        ' Users who cannot see selling prices get a message and nothing is generated: no file and
        ' no state change.
        If Gea.VisualizzaPrezziVendita() = False Then
            [Global].Messaggio("Utente non abilitato a questa operazione")
            Exit Sub
        End If


        ' The intermediary is used only when sending through it is enabled, its code is neither
        ' empty nor 0000000, and its company name and VAT number are both filled. If any check
        ' fails, the company itself is the transmitter. EseguiFattIntermedio then drives
        ' IdTrasmittente, ContattiTrasmittente and the TerzoIntermediarioOSoggettoEmittente block.
        Dim EseguiFattIntermedio As Boolean = False
        If Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_INVIA_TRAMITE() = True Then
            If Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_CODICE() <> "0000000" And Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_CODICE() <> "" Then
                If Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_RAGIONESOCIALE() <> "" Then
                    If Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_PARTITAIVA() <> "" Then
                        EseguiFattIntermedio = True
                    End If
                End If
            End If
        End If

        ' The record for CliForFat is loaded even when ClsAnag_Ext is passed, and is then replaced
        ' by it.
        Dim ClsAg As Anag = Gea.GetAnag(Me.CliForFat)
        If Not ClsAnag_Ext Is Nothing Then
            ClsAg = ClsAnag_Ext
        End If

        ' The length of CodDest decides much of what follows. Six characters select FPA12, seven
        ' select FPR12, and any other length is later turned into 0000000.
        Dim CodDest As String = [Global].Conv(ClsAg.CodDestinatarioFatturaPA, vbString)

        ' Missing or invalid recipient data only produce a warning that names the client code.
        ' Generation continues, and PECDestinatario is later written if EmailFattCli is not empty.
        If Len(CodDest) <> 6 And Len(CodDest) <> 7 Then
            If [Global].Conv(ClsAg.EmailFattCli, vbString) = "" Or [Global].ControllaEmail(ClsAg.EmailFattCli) = False Then
                Dim Desc As String = ""
                Desc = Desc & [Global].Traduci("Codice id E-Fatture o indirizzo PEC non presenti o non validi. Se si tratta di privato indicare id '0000000' in anagrafica.") & " (cod.cliente " & Me.CliForFat & ")"
                [Global].Messaggio(Desc)
            End If
        End If

        ' NomeFileNoExt is the PDF path in the DOCUMENTI archive folder. The same path is checked
        ' and embedded as an attachment near the end of the body.
        Dim Pathfinale As String = [Global].GetPath_Archivio("DOCUMENTI")
        Dim NomeFileNoExt As String = Pathfinale & "\" & Me.GetGEDNomeFile()
        'carico l'impostazione in modo che non venga considerata la bozza DdVisible ma elaborata la fatture salvata. se prova anche PRIMA poi l'ANTEPRIMA la carica bozza e nn la salva più definitivamente --> non corrisponde +
        Try
            ' The PDF copy is printed when PDF attachments are enabled, or when the first 15
            ' uppercased characters of the company name match a fixed value. In the second case
            ' the PDF is printed but not attached unless the attachment option is also on.
            ' Printing errors are swallowed, so the XML is still generated and the attachment step
            ' may find no file.
            If Gea.GetGBL_EFATT_INSERT_ALLEGATO_PDF() = True Or UCase(Mid([Global].GetCOMPANY_NAME(), 1, 15)) = "JALMEVO MIDANOR" Then
                PrinterOffice = New PrinterDoc(Printer.TypePrint.Office)
                PrinterOffice.ViewFile = False
                Me.SetPrinterOffice(PrinterOffice, False, NomeFileNoExt)
                Me.Stampa("")
            End If
        Catch ex As Exception
        End Try

        ' Valorizza runs after the optional print and before any total, VAT summary or installment
        ' is read below.
        Me.Valorizza()

        ' col maps an article code to "CodiceTipo;CodiceValore", taken from the article's BLOB. It
        ' is read when each line's CodiceArticolo is written.
        Dim col As New Collection
        [Global].ClearCollection(col)

        Try
            ' The query joins the invoice rows, the invoice header and the article master on this
            ' invoice number, and returns each row's article with its BLOB. Any database error is
            ' swallowed and leaves col partly or wholly empty, so lines fall back to the other
            ' CodiceArticolo rules.
            Dim JoinTextDoc As String = DBFunct.DBCreaJoin("FA_DFAT", "FA_TFAT", "FA_DFAT.DF_NUMERO = FA_TFAT.TF_NUMERO")
            JoinTextDoc = DBFunct.DBCreaJoin(JoinTextDoc, "MA_ANAG", "FA_DFAT.DF_ART = MA_ANAG.MA_COD")
            Dim Sql As String = "SELECT FA_DFAT.DF_ART, MA_ANAG.MA_BLOB"
            Sql = Sql & " FROM " & JoinTextDoc & " "
            Sql = Sql & " WHERE DF_NUMERO = " & DBFunct.CSQL(Me.W_Numero)
            Dim rst As New DBReader
            rst.Open("", Nothing, Sql)
            Do While rst.Read
                Dim Art As String = [Global].Conv(rst.FieldValue("DF_ART"), vbString)
                Dim Blob As String = [Global].Conv(rst.FieldValue("MA_BLOB"), vbString)
                If Art <> "" And Blob <> "" Then
                    Dim CodTipo As String = [Global].Conv(Gea.GetFromBlob(Blob, "FPA_CodiceTipo"), vbString)
                    Dim CodValore As String = [Global].Conv(Gea.GetFromBlob(Blob, "FPA_CodiceValore"), vbString)
                    ' An article is mapped when at least one of the two BLOB values is set, and
                    ' the missing half gets a default when the line is written. When the same
                    ' article appears on several rows, Collection.Add throws on the duplicate key
                    ' and the catch keeps the first entry.
                    If CodTipo <> "" Or CodValore <> "" Then
                        Try
                            col.Add(CodTipo & ";" & CodValore, Art)
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Loop
            rst.Close()
            rst = Nothing
        Catch ex As Exception

        End Try


        ' FlagCheckFiscale_Ita selects FPA12 only for six-character codes. Example: a
        ' five-character code is neither 6 nor 7 long, so it becomes 0000000 and the document is
        ' FPR12, addressed by PEC if an email exists.
        Dim FlagCheckFiscale_Ita As Boolean = False
        If Len(CodDest) = 6 Then
            FlagCheckFiscale_Ita = True
        Else
            If Len(CodDest) <> 7 Then
                CodDest = "0000000"
            End If
        End If

        ' There is one slot per invoice row plus two. Slots are addressed by the line number Riga,
        ' which starts at 1, and hold the deposit code written as a DP datum on that line.
        Dim VetDesPrinter(Me.FattureCliente_Righe.Count + 1) As String

        ' MemoryXML receives the XML only in browser mode. In file mode it stays empty and the
        ' bytes are read back from NomeFile afterwards.
        Dim MemoryXML As New System.IO.MemoryStream
        Dim xmlW As System.Xml.XmlTextWriter = Nothing

        ' UTF8Encoding(False) writes no byte order mark, while Encoding.UTF8 writes one, so the
        ' WITHOUT_BOM setting decides whether the output starts with a BOM.
        Dim _Utf8 As New System.Text.UTF8Encoding(False)

        If CreateFileOnBrowser Then
            If Gea.GetGBL_EFATT_INVIOSDI_XML_WITHOUT_BOM() = True Then
                xmlW = New System.Xml.XmlTextWriter(MemoryXML, _Utf8)
            Else
                xmlW = New System.Xml.XmlTextWriter(MemoryXML, System.Text.Encoding.UTF8)
            End If
        Else
            ' The target directory is created first so the XmlTextWriter can open NomeFile.
            ClsB_Base.IO.IOPathCreate(ClsB_Base.IO.IOFileProperty_Path(NomeFile))
            If Gea.GetGBL_EFATT_INVIOSDI_XML_WITHOUT_BOM = True Then
                xmlW = New System.Xml.XmlTextWriter(NomeFile, _Utf8)
            Else
                xmlW = New System.Xml.XmlTextWriter(NomeFile, System.Text.Encoding.UTF8)
            End If
        End If


        ' Every write below sits in this Try. On any exception the writer is closed and the
        ' exception rethrown, so a partial file may stay on disk and none of the delivery steps
        ' run.
        Try
        xmlW.Formatting = System.Xml.Formatting.Indented
        ' False writes standalone="no" in the XML declaration.
        xmlW.WriteStartDocument(False)

        ' The p prefix is written as part of the element name and bound by the xmlns:p attribute
        ' that follows. The versione attribute repeats the FPA12/FPR12 choice used for
        ' FormatoTrasmissione.
        xmlW.WriteStartElement("p:FatturaElettronica")
        If FlagCheckFiscale_Ita = True Then
            xmlW.WriteAttributeString("versione", "FPA12")
        Else
            xmlW.WriteAttributeString("versione", "FPR12")
        End If

        xmlW.WriteAttributeString("xmlns:ds", "http://www.w3.org/2000/09/xmldsig#")

        xmlW.WriteAttributeString("xmlns:p", "http://ivaservizi.agenziaentrate.gov.it/docs/xsd/fatture/v1.2")

        xmlW.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")

        xmlW.WriteAttributeString("xsi:schemaLocation", "http://ivaservizi.agenziaentrate.gov.it/docs/xsd/fatture/v1.2 fatturaordinaria_v1.2.xsd ")

        ' The If True blocks only group the writes of each nested element. Every WriteStartElement
        ' must meet its own WriteEndElement inside the same block, or the nesting shifts for
        ' everything written after it.
        xmlW.WriteStartElement("FatturaElettronicaHeader")

        If True Then
            xmlW.WriteStartElement("DatiTrasmissione")

            If True Then
                xmlW.WriteStartElement("IdTrasmittente")

                If True Then
                    xmlW.WriteStartElement("IdPaese")
                    xmlW.WriteString("IT")
                    xmlW.WriteEndElement()
                End If

                If True Then
                    xmlW.WriteStartElement("IdCodice")
                    ' IdCodice is the intermediary's VAT number when it transmits, otherwise the
                    ' company's fiscal code.
                    If EseguiFattIntermedio = True Then
                        xmlW.WriteString(Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_PARTITAIVA())
                    Else
                        xmlW.WriteString([Global].GetCOMPANY_CFISC())
                    End If

                    xmlW.WriteEndElement()
                End If

                ' Closes IdTrasmittente. ProgressivoInvio then joins three parts: characters three
                ' and four of the year string ConvNSConZero builds at width 4, the series, and the
                ' number built at width 5.
                xmlW.WriteEndElement()
            End If

            'cod progressivo unico X azienda 5 car
            xmlW.WriteElementString("ProgressivoInvio", Mid([Global].ConvNSConZero(Me.Num_Es.Anno, 4), 3, 2) + [Global].Conv(Me.Num_Es.Serie, vbString) + [Global].ConvNSConZero(Me.Num_Es.Numero, 5))

            If FlagCheckFiscale_Ita = True Then
                xmlW.WriteElementString("FormatoTrasmissione", "FPA12")
            Else
                xmlW.WriteElementString("FormatoTrasmissione", "FPR12")
            End If

            ' At this point CodDest is six or seven characters long, or 0000000 after the
            ' normalisation above.
            xmlW.WriteElementString("CodiceDestinatario", CodDest)

            ' The company phone and email are the defaults. With an intermediary, both are
            ' replaced by its values even if those are empty. ContattiTrasmittente is written only
            ' if at least one of them is non-empty.
            If True Then
                Dim Telefono As String = [Global].GetCOMPANY_TEL()
                Dim Email As String = [Global].GetCOMPANY_EMAIL()

                If EseguiFattIntermedio = True Then
                    Telefono = Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_TELEFONO()
                    Email = Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_EMAIL()
                End If

                If Telefono <> "" Or Email <> "" Then
                    xmlW.WriteStartElement("ContattiTrasmittente")

                    If Telefono <> "" Then
                        xmlW.WriteElementString("Telefono", Telefono)
                    End If

                    If Email <> "" Then
                        xmlW.WriteElementString("Email", Email)
                    End If

                    xmlW.WriteEndElement()
                End If
            End If

            ' PECDestinatario is written whenever the code is 0000000, whether it was entered so
            ' or set by normalisation, and EmailFattCli is not empty. Its validity is not checked
            ' again here.
            If CodDest = "0000000" Then
                If [Global].Conv(ClsAg.EmailFattCli, vbString) <> "" Then
                    xmlW.WriteElementString("PECDestinatario", ClsAg.EmailFattCli)
                End If
            End If

            xmlW.WriteEndElement()
        End If

        ' FatturaxAutofattura is the inverse of IsAutoFattura. True writes the company as seller
        ' and the client as buyer; False swaps the roles in both blocks below.
        Dim FatturaxAutofattura As Boolean = True
        Dim IsAutoFatt As Boolean = Me.IsAutoFattura()
        If IsAutoFatt = True Then
            FatturaxAutofattura = False
        End If

        Dim IsAutoFatturaPassiva As Boolean = False
        If IsAutoFatt = True Then
            IsAutoFatturaPassiva = True
        End If

        ' In the normal case, CedentePrestatore holds the company's VAT number, optional fiscal
        ' code, name, tax regime and seat, and the country is always IT.
        If FatturaxAutofattura = True Then
            xmlW.WriteStartElement("CedentePrestatore")

            If True Then
                xmlW.WriteStartElement("DatiAnagrafici")

                If True Then
                    xmlW.WriteStartElement("IdFiscaleIVA")
                    xmlW.WriteElementString("IdPaese", "IT")
                    xmlW.WriteElementString("IdCodice", [Global].GetCOMPANY_PIVA())
                    xmlW.WriteEndElement()

                    If Gea.GetGBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODFISC_CEDENTEPRESTATORE() = True Then
                        xmlW.WriteElementString("CodiceFiscale", [Global].GetCOMPANY_CFISC())
                    End If
                End If

                If True Then
                    xmlW.WriteStartElement("Anagrafica")
                    xmlW.WriteElementString("Denominazione", [Global].GetCOMPANY_NAME())
                    xmlW.WriteEndElement()
                End If


                xmlW.WriteElementString("RegimeFiscale", [Global].GetCOMPANY_FPA_REGIMEFISCALE())

                xmlW.WriteEndElement()
            End If

            If True Then
                xmlW.WriteStartElement("Sede")
                xmlW.WriteElementString("Indirizzo", [Global].GetCOMPANY_ADDRESS())
                xmlW.WriteElementString("CAP", [Global].GetCOMPANY_CAP())
                xmlW.WriteElementString("Comune", [Global].GetCOMPANY_CITY())
                xmlW.WriteElementString("Provincia", UCase([Global].GetCOMPANY_PROV()))
                xmlW.WriteElementString("Nazione", "IT")
                xmlW.WriteEndElement()
            End If

            ' IscrizioneREA is written only if the REA office is set. CapitaleSociale and
            ' SocioUnico (SU when the single-member flag is set, SM otherwise) appear only when
            ' GetCOMPANY_DITTAIND is False. StatoLiquidazione is always written: LS when in
            ' liquidation, LN otherwise.
            If [Global].Conv([Global].GetCOMPANY_REA_UFFICIO(), vbString) <> "" Then
                xmlW.WriteStartElement("IscrizioneREA")
                xmlW.WriteElementString("Ufficio", [Global].GetCOMPANY_REA_UFFICIO_PROV())
                xmlW.WriteElementString("NumeroREA", [Global].GetCOMPANY_REA_NUMERO())
                If [Global].GetCOMPANY_DITTAIND() = False Then
                    'riguarda solo società di persone 
                    xmlW.WriteElementString("CapitaleSociale", Me.CreaFatturaPA_Importi([Global].Conv([Global].GetCOMPANY_REA_CAPITALE_SOCIALE(), vbDouble), 2))
                    If [Global].GetCOMPANY_REA_SOCIO_UNICO() = True Then
                        xmlW.WriteElementString("SocioUnico", "SU")
                    Else
                        xmlW.WriteElementString("SocioUnico", "SM")
                    End If
                End If

                If [Global].GetCOMPANY_INLIQUIDAZIONE() = True Then
                    xmlW.WriteElementString("StatoLiquidazione", "LS")
                Else
                    xmlW.WriteElementString("StatoLiquidazione", "LN")
                End If
                xmlW.WriteEndElement()
            End If

            ' RiferimentoAmministrazione is taken from the client record, although it sits inside
            ' the seller block.
            If [Global].Conv(ClsAg.RifAmmEFatt, vbString) <> "" Then
                xmlW.WriteElementString("RiferimentoAmministrazione", ClsAg.RifAmmEFatt)
            End If

            xmlW.WriteEndElement()
        Else    'AUTOFATTURA .. SCAMBIO I RUOLI
            ' In a self-invoice, the record read for Magaz becomes the seller and the company
            ' becomes the buyer.
            Dim AnagAzienda As AnagRead = Gea.GetAnagRead(Me.Magaz)

            Dim Nazione_Azienda As String = "IT"
            ' The country is IT when the first three characters of Naz, uppercased, are empty or
            ' ITA. Otherwise the Nazioni lookup supplies Sigla_Int2. If that is empty, the first
            ' two characters of the VAT number are used; for example, a VAT number starting with
            ' FR gives FR.
            Dim NazioneAnagStr As String = UCase(Mid([Global].Conv(AnagAzienda.DatiAnag.Naz, vbString), 1, 3))
            Dim NazioneAnagClassBaseStr As String
            If NazioneAnagStr = "" OrElse NazioneAnagStr = "ITA" Then 'riconosce NULLO o "ITA" 
            Else
                NazioneAnagClassBaseStr = [Global].Conv(AnagAzienda.DatiAnag.Naz, vbString)
                Dim NazioneConClassBase As Nazioni = New Nazioni(NazioneAnagClassBaseStr) '"ITA"
                Nazione_Azienda = [Global].Conv(NazioneConClassBase.Sigla_Int2, vbString)
                If Nazione_Azienda = "" Then
                    Nazione_Azienda = Mid([Global].Conv(AnagAzienda.PartitaIva, vbString), 1, 2)
                End If
            End If

            xmlW.WriteStartElement("CedentePrestatore")

            If True Then
                xmlW.WriteStartElement("DatiAnagrafici")

                If True Then
                    ' For an Italian seller, IdFiscaleIVA is written only if a VAT number exists,
                    ' and CodiceFiscale falls back to the VAT number when no fiscal code is set.
                    ' For a foreign seller, the fiscal code is sent as IdCodice under the derived
                    ' country, and no CodiceFiscale is written.
                    If Nazione_Azienda = "IT" Then
                        If [Global].Conv(AnagAzienda.PartitaIva, vbString) <> "" Then
                            xmlW.WriteStartElement("IdFiscaleIVA")
                            xmlW.WriteElementString("IdPaese", "IT")
                            xmlW.WriteElementString("IdCodice", AnagAzienda.PartitaIva)
                            xmlW.WriteEndElement()
                        End If

                        If [Global].Conv(AnagAzienda.CodFiscale, vbString) <> "" Then
                            xmlW.WriteElementString("CodiceFiscale", AnagAzienda.CodFiscale)
                        Else
                            xmlW.WriteElementString("CodiceFiscale", AnagAzienda.PartitaIva)
                        End If
                    Else
                        xmlW.WriteStartElement("IdFiscaleIVA")
                        xmlW.WriteElementString("IdPaese", Nazione_Azienda)
                        xmlW.WriteElementString("IdCodice", AnagAzienda.CodFiscale)
                        xmlW.WriteEndElement()
                    End If
                End If

                If True Then
                    xmlW.WriteStartElement("Anagrafica")
                    xmlW.WriteElementString("Denominazione", AnagAzienda.DatiAnag.RagSoc + AnagAzienda.DatiAnag.RagSoc2)
                    xmlW.WriteEndElement()
                End If

                ' The swapped seller always declares regime RF01, whatever its record holds.
                xmlW.WriteElementString("RegimeFiscale", "RF01")

                xmlW.WriteEndElement()
            End If

            If True Then
                xmlW.WriteStartElement("Sede")

                Dim IndiAnag As String = Gea.SetIndiComxAE(AnagAzienda.DatiAnag.Indi + AnagAzienda.DatiAnag.Indi2)
                xmlW.WriteElementString("Indirizzo", IndiAnag)
                Dim CapAnag As String = Gea.SetCapxAE(AnagAzienda.DatiAnag.Zip)
                xmlW.WriteElementString("CAP", CapAnag)
                Dim ComuneAnag As String = Gea.SetIndiComxAE(AnagAzienda.DatiAnag.Com)
                xmlW.WriteElementString("Comune", ComuneAnag)

                ' Provincia is written only for Italy; a foreign seat carries just the country
                ' code.
                If Nazione_Azienda = "IT" Then
                    xmlW.WriteElementString("Provincia", UCase([Global].Conv(AnagAzienda.DatiAnag.Prov, vbString)))
                    xmlW.WriteElementString("Nazione", "IT")
                Else
                    xmlW.WriteElementString("Nazione", Nazione_Azienda)
                End If

                xmlW.WriteEndElement()
            End If

            xmlW.WriteEndElement()
        End If

        ' Applies the same country derivation as for the self-invoice seller, this time to the
        ' client record ClsAg.
        If FatturaxAutofattura = True Then
            Dim Nazione_Cliente As String = "IT" '"ITA" ---> "IT"
            Dim NazioneAnagStr As String = UCase(Mid([Global].Conv(ClsAg.DatiAnag.Naz, vbString), 1, 3))
            Dim NazioneAnagClassBaseStr As String
            If NazioneAnagStr = "" OrElse NazioneAnagStr = "ITA" Then 'riconosce NULLO o "ITA" 
            Else
                NazioneAnagClassBaseStr = [Global].Conv(ClsAg.DatiAnag.Naz, vbString)
                Dim NazioneConClassBase As Nazioni = New Nazioni(NazioneAnagClassBaseStr) '"ITA"
                Nazione_Cliente = [Global].Conv(NazioneConClassBase.Sigla_Int2, vbString)
                If Nazione_Cliente = "" Then
                    Nazione_Cliente = Mid([Global].Conv(ClsAg.PartitaIva, vbString), 1, 2)
                End If
            End If

            xmlW.WriteStartElement("CessionarioCommittente")

            If True Then
                xmlW.WriteStartElement("DatiAnagrafici")

                ' For an Italian client, IdFiscaleIVA is written only with a VAT number. A fiscal
                ' code of exactly "?" suppresses CodiceFiscale, and an empty one is replaced by
                ' the VAT number, which may itself be empty.
                If Nazione_Cliente = "IT" Then
                    If [Global].Conv(ClsAg.PartitaIva, vbString) <> "" Then
                        xmlW.WriteStartElement("IdFiscaleIVA")
                        xmlW.WriteElementString("IdPaese", "IT")
                        xmlW.WriteElementString("IdCodice", ClsAg.PartitaIva)
                        xmlW.WriteEndElement()
                    End If

                    If [Global].Conv(ClsAg.CodFiscale, vbString) <> "" Then
                        If [Global].Conv(ClsAg.CodFiscale, vbString) = "?" Then
                        Else
                            xmlW.WriteElementString("CodiceFiscale", ClsAg.CodFiscale)
                        End If
                    Else
                        xmlW.WriteElementString("CodiceFiscale", ClsAg.PartitaIva)
                    End If
                Else
                    ' For a foreign client, CodFiscale is sent as IdCodice. For country SM every
                    ' occurrence of "SM" is removed, not only a prefix, so SM12345 becomes 12345.
                    Dim CodfisCliente As String = ClsAg.CodFiscale

                    If Nazione_Cliente = "SM" Then
                        CodfisCliente = CodfisCliente.Replace("SM", "")
                    End If

                    xmlW.WriteStartElement("IdFiscaleIVA")
                    xmlW.WriteElementString("IdPaese", Nazione_Cliente)
                    xmlW.WriteElementString("IdCodice", CodfisCliente)
                    xmlW.WriteEndElement()
                End If


                If True Then
                    xmlW.WriteStartElement("Anagrafica")
                    xmlW.WriteElementString("Denominazione", ClsAg.DatiAnag.RagSoc + ClsAg.DatiAnag.RagSoc2)
                    xmlW.WriteEndElement()
                End If

                xmlW.WriteEndElement()
            End If

            If True Then
                xmlW.WriteStartElement("Sede")

                Dim IndiAnag As String = Gea.SetIndiComxAE(ClsAg.DatiAnag.Indi + ClsAg.DatiAnag.Indi2)
                xmlW.WriteElementString("Indirizzo", IndiAnag)
                Dim CapAnag As String = Gea.SetCapxAE(ClsAg.DatiAnag.Zip)
                xmlW.WriteElementString("CAP", CapAnag)
                Dim ComuneAnag As String = Gea.SetIndiComxAE(ClsAg.DatiAnag.Com)
                xmlW.WriteElementString("Comune", ComuneAnag)

                If Nazione_Cliente = "IT" Then
                    xmlW.WriteElementString("Provincia", UCase([Global].Conv(ClsAg.DatiAnag.Prov, vbString)))
                    xmlW.WriteElementString("Nazione", "IT")
                Else
                    xmlW.WriteElementString("Nazione", Nazione_Cliente)
                End If

                xmlW.WriteEndElement()
            End If

            xmlW.WriteEndElement()
        Else 'AUTOFATTURA ... SCAMBIO I RUOLI'
            ' The self-invoice buyer is the company. The block mirrors the normal seller block but
            ' has no RegimeFiscale and no REA data.
            xmlW.WriteStartElement("CessionarioCommittente")

            If True Then
                xmlW.WriteStartElement("DatiAnagrafici")

                If True Then
                    xmlW.WriteStartElement("IdFiscaleIVA")
                    xmlW.WriteElementString("IdPaese", "IT")

                    xmlW.WriteElementString("IdCodice", [Global].GetCOMPANY_PIVA())
                    xmlW.WriteEndElement()

                    If Gea.GetGBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODFISC_CEDENTEPRESTATORE() = True Then
                        xmlW.WriteElementString("CodiceFiscale", [Global].GetCOMPANY_CFISC())
                    End If
                End If

                If True Then
                    xmlW.WriteStartElement("Anagrafica")
                    xmlW.WriteElementString("Denominazione", [Global].GetCOMPANY_NAME())
                    xmlW.WriteEndElement()
                End If

                xmlW.WriteEndElement()
            End If

            If True Then
                xmlW.WriteStartElement("Sede")
                xmlW.WriteElementString("Indirizzo", [Global].GetCOMPANY_ADDRESS())
                xmlW.WriteElementString("CAP", [Global].GetCOMPANY_CAP())
                xmlW.WriteElementString("Comune", [Global].GetCOMPANY_CITY())
                xmlW.WriteElementString("Provincia", UCase([Global].GetCOMPANY_PROV()))
                xmlW.WriteElementString("Nazione", "IT")
                xmlW.WriteEndElement()
            End If

            xmlW.WriteEndElement()
        End If


        ' This block is written only when EseguiFattIntermedio holds. The intermediary's VAT
        ' number also fills CodiceFiscale, and SoggettoEmittente TZ follows the block.
        If EseguiFattIntermedio = True Then
            xmlW.WriteStartElement("TerzoIntermediarioOSoggettoEmittente")
            If True Then
                xmlW.WriteStartElement("DatiAnagrafici")

                If True Then
                    xmlW.WriteStartElement("IdFiscaleIVA")
                    xmlW.WriteElementString("IdPaese", "IT")
                    xmlW.WriteElementString("IdCodice", Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_PARTITAIVA())
                    xmlW.WriteEndElement()

                    xmlW.WriteElementString("CodiceFiscale", Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_PARTITAIVA())
                End If

                If True Then
                    xmlW.WriteStartElement("Anagrafica")
                    xmlW.WriteElementString("Denominazione", Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_RAGIONESOCIALE())
                    xmlW.WriteEndElement()
                End If

                xmlW.WriteEndElement()
            End If

            xmlW.WriteEndElement()

            xmlW.WriteElementString("SoggettoEmittente", "TZ")
        End If

        ' Closes FatturaElettronicaHeader.
        xmlW.WriteEndElement()

        ' VetIVA accumulates the taxable amounts written on lines, indexed by VAT percentage, with
        ' slot 0 for exempt amounts. It is compared with Valorizza_IVA and TotCodiciEsenzioni to
        ' emit balancing lines, so percentages must stay between 0 and 99 to index it.
        Dim VetIVA(99) As Double
        Dim Count As Integer = 0
        For Count = 0 To 99
            VetIVA(Count) = 0
        Next

        xmlW.WriteStartElement("FatturaElettronicaBody")


        If True Then
            xmlW.WriteStartElement("DatiGenerali")
            If True Then
                xmlW.WriteStartElement("DatiGeneraliDocumento")
                ' The invoice number is series, number and extension joined together, cut to 20
                ' characters.
                Dim NFattt As String = [Global].Conv(Me.Num_Es.Serie, vbString) + [Global].Conv(Me.Num_Es.Numero, vbString) + [Global].Conv(Me.Num_Es.Ext, vbString)
                NFattt = Mid(NFattt, 1, 20)

                Dim TipoF As TipoFatture = Gea.GetTipoFat(TipoDocumento)

                xmlW.WriteElementString("TipoDocumento", TipoF.FPA_TIPO)

                ' Empty, E or EURO, in any case, become EUR; any other currency text is written as
                ' given, uppercased.
                Dim Valuta_Fat As String = Me.Valuta
                Valuta_Fat = UCase(Valuta_Fat)
                If Valuta_Fat = "" Or Valuta_Fat = "E" Or Valuta_Fat = "EURO" Then
                    Valuta_Fat = "EUR"
                End If
                xmlW.WriteElementString("Divisa", Valuta_Fat) 'obblig EUR

                xmlW.WriteElementString("Data", CreaFatturaPA_Date([Global].Conv(Me.Num_Es.Data, vbDate)))

                xmlW.WriteElementString("Numero", [Global].Conv(NFattt, vbString))

                ' DatiRitenuta appears when either withholding amount is non-zero, but
                ' ImportoRitenuta carries only RitAcc. The type is RT01 when GetCOMPANY_DITTAIND
                ' is True and RT02 otherwise. The rate is the client's PERCRITACC, or the global
                ' default when that is zero, and CausalePagamento is always A.
                If [Global].Conv(Me.RitAcc, vbDouble) <> 0 Or [Global].Conv(Me.RitCassaProf, vbDouble) <> 0 Then
                    xmlW.WriteStartElement("DatiRitenuta")
                    Dim TipoRitenuta As String = "RT01"
                    If [Global].GetCOMPANY_DITTAIND() = False Then
                        TipoRitenuta = "RT02"
                    End If

                    Dim ImportoRitenuta As Double = [Global].Conv(Me.RitAcc, vbDouble)

                    Dim PercRitAcc As Single = ClsAg.PERCRITACC
                    If PercRitAcc = 0 Then
                        PercRitAcc = Gea.GetGBL_RITACC_PERC()
                    End If
                    Dim CausalePagamento As String = "A"
                    xmlW.WriteElementString("TipoRitenuta", TipoRitenuta)
                    xmlW.WriteElementString("ImportoRitenuta", Me.CreaFatturaPA_Importi(ImportoRitenuta, 2))


                    xmlW.WriteElementString("AliquotaRitenuta", Me.CreaFatturaPA_Importi(PercRitAcc, 2))

                    xmlW.WriteElementString("CausalePagamento", CausalePagamento)
                    xmlW.WriteEndElement()
                End If

                'IMPORTO DEL BOLLO
                Dim ValoreBollo As Double = 0
                ' Virtual stamp duty applies once the exempt total reaches the configured
                ' threshold. For example, with a threshold of 80 an exempt total of 100 writes the
                ' configured cost as ImportoBollo, while 50 writes no DatiBollo.
                If [Global].Conv(Me.TotCodiciEsenzioni_xBolloVirtuale, vbDouble) >= Gea.GetGBL_IMPOFATT_X_BOLLI() Then
                    ValoreBollo = Gea.GetGBL_COSTO_BOLLO()
                End If

                ' The cost is compared as a Single, so a configured cost of zero suppresses the
                ' block.
                If [Global].Conv(ValoreBollo, vbSingle) <> 0 Then
                    xmlW.WriteStartElement("DatiBollo")
                    xmlW.WriteElementString("BolloVirtuale", "SI")
                    xmlW.WriteElementString("ImportoBollo", Me.CreaFatturaPA_Importi(ValoreBollo, 2))
                    xmlW.WriteEndElement()
                End If


                Dim ImportoTotaleCassaPrev As Double
                Dim TipoCassaPrev, RiferimentoTestoCassaPREV As String
                Dim AliqivaCassaPrev, ImportoContributoCassaPrev, ImponibileCassaPrev As Double
                'la ricaviam dalla RIGA con un'ID creato ad hoc al suo interno con valore predefinito 

                For Each fcr As FattureCliente_Riga In Me.FattureCliente_Righe

                    ' Rows whose Matr starts with CONCP, in any case, carry a cassa previdenziale
                    ' contribution. They produce DatiCassaPrevidenziale here and are skipped by
                    ' the DDT references and by DettaglioLinee.
                    If Mid(UCase([Global].Conv(fcr.Prodotto.Matr, vbString)), 1, 5) = "CONCP" Then
                        ' The contribution amount is the row's quantity times its computed price,
                        ' rounded by Arrotonda; for example, price 4 and quantity 25 give 100.
                        ImportoContributoCassaPrev = [Global].Conv(fcr.Prodotto.Qta.Qta, vbSingle)
                        RiferimentoTestoCassaPREV = [Global].Conv(fcr.Prodotto.Qta.UnMis, vbString)

                        AliqivaCassaPrev = Gea.CalcolaImporto(fcr.Prodotto.Pre, 1, 0)

                        ImportoTotaleCassaPrev = System.Convert.ToDouble([Global].Arrotonda(AliqivaCassaPrev * ImportoContributoCassaPrev))

                        ' The contribution's VAT starts from the document-level Iva and uses the
                        ' global ordinary rate when that percentage is zero. The row's own
                        ' exemption, or its non-zero percentage, overrides both. Taxed amounts go
                        ' into VetIVA at their rate, exempt ones into slot 0.
                        Dim IvaCass As String = Iva.Esenz
                        Dim PercIvaCass As Single = Iva.PercIVA
                        If PercIvaCass = 0 Then PercIvaCass = Gea.GetGBL_IVAORD()


                        If [Global].Conv(fcr.Prodotto.Iva.Esenz, vbString) <> "" Then
                            IvaCass = [Global].Conv(fcr.Prodotto.Iva.Esenz, vbString)
                        End If

                        If Not fcr.Prodotto.Iva.PercIVA = 0 Then
                            PercIvaCass = fcr.Prodotto.Iva.PercIVA
                        End If

                        If [Global].Conv(IvaCass, vbString) = "" Then
                            VetIVA(PercIvaCass) = VetIVA(PercIvaCass) + ImportoTotaleCassaPrev
                        Else
                            VetIVA(0) = VetIVA(0) + ImportoTotaleCassaPrev
                        End If

                        ' The rate, fund type and taxable base written to the XML come from fields
                        ' three, four and six of the semicolon-separated Matr, as read by
                        ' CampoMemoRigaColonna. This overwrites the price held earlier in
                        ' AliqivaCassaPrev.
                        Dim AliNome As String = [Global].Conv(fcr.Prodotto.Matr, vbString)
                        TipoCassaPrev = [Global].CampoMemoRigaColonna(AliNome, 1, 4, ";")
                        AliqivaCassaPrev = [Global].Conv([Global].CampoMemoRigaColonna(AliNome, 1, 3, ";"), vbSingle)
                        ImponibileCassaPrev = [Global].Conv([Global].CampoMemoRigaColonna(AliNome, 1, 6, ";"), vbDouble)

                        xmlW.WriteStartElement("DatiCassaPrevidenziale")
                        xmlW.WriteElementString("TipoCassa", TipoCassaPrev)
                        xmlW.WriteElementString("AlCassa", Me.CreaFatturaPA_Importi(AliqivaCassaPrev, 2))
                        xmlW.WriteElementString("ImportoContributoCassa", Me.CreaFatturaPA_Importi(ImportoTotaleCassaPrev, 2))
                        xmlW.WriteElementString("ImponibileCassa", Me.CreaFatturaPA_Importi(ImponibileCassaPrev, 2))

                        ' A taxed contribution writes its rate. An exempt one writes rate 0 plus
                        ' the Natura of the exemption looked up by its code.
                        If [Global].Conv(IvaCass, vbString) = "" Then

                            xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(PercIvaCass, 2))
                        Else
                            Dim ClEsen As Esenzione = Gea.GetEsenz(IvaCass)
                            xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(0, 2))
                            xmlW.WriteElementString("Natura", [Global].Conv(ClEsen.FPA_Natura, vbString))
                        End If

                        xmlW.WriteEndElement()
                    End If

                Next

                ' The total comes from GetTotFat and does not depend on the line amounts written
                ' later.
                xmlW.WriteElementString("ImportoTotaleDocumento", Me.CreaFatturaPA_Importi(Me.GetTotFat(), 2))

                'ALTRO: messo causale = note + note_DOC 
                Dim CausaleDoc As String = [Global].Conv(Me.Note, vbString) + " " + [Global].Conv(Me.NoteDoc, vbString)
                ' CRLF pairs are replaced before lone LF, so each pair becomes one space. The text
                ' is then cut to 200 characters, set to "." if empty, and converted to ASCII.
                CausaleDoc = CausaleDoc.Replace(vbCrLf, " ")
                CausaleDoc = CausaleDoc.Replace(vbLf, " ")
                CausaleDoc = Mid(CausaleDoc, 1, 200)
                If [Global].Conv(CausaleDoc, vbString) = "" Then CausaleDoc = "."
                CausaleDoc = [Global].ConvUnicodeToAscii(CausaleDoc)
                xmlW.WriteElementString("Causale", CausaleDoc)

                ' Closes DatiGeneraliDocumento. The order, contract, linked-invoice, DDT and
                ' transport blocks follow as its siblings inside DatiGenerali.
                xmlW.WriteEndElement()

                ' Header order data take priority. When FPA_OrdAcq_Num is set, a single
                ' DatiOrdineAcquisto is built from header fields and per-row order numbers are
                ' ignored. Dates are written only when later than the fixed cutoff in the code.
                Dim UsaDatiGeneraliOrd As Boolean = False
                If [Global].Conv(Me.FPA_OrdAcq_Num, vbString) <> "" Then
                    UsaDatiGeneraliOrd = True
                End If

                If UsaDatiGeneraliOrd = True Then
                    xmlW.WriteStartElement("DatiOrdineAcquisto")

                    If [Global].Conv(Me.FPA_OrdAcq_Num, vbString) <> "" Then
                        xmlW.WriteElementString("IdDocumento", [Global].Conv(Me.FPA_OrdAcq_Num, vbString))
                    End If
                    If [Global].Conv(Me.FPA_OrdAcq_Data, vbDate) > #1/1/2001# Then
                        xmlW.WriteElementString("Data", CreaFatturaPA_Date([Global].Conv(Me.FPA_OrdAcq_Data, vbDate)))
                    End If
                    If [Global].Conv(Me.FPA_NumItem, vbString) <> "" Then
                        xmlW.WriteElementString("NumItem", [Global].Conv(Me.FPA_NumItem, vbString))
                    End If
                    If [Global].Conv(Me.FPA_CodiceCommessaConvenzione, vbString) <> "" Then
                        xmlW.WriteElementString("CodiceCommessaConvenzione", [Global].Conv(Me.FPA_CodiceCommessaConvenzione, vbString))
                    End If
                    If [Global].Conv(Me.FPA_CodiceCUP, vbString) <> "" Then
                        xmlW.WriteElementString("CodiceCUP", [Global].Conv(Me.FPA_CodiceCUP, vbString))
                    End If
                    If [Global].Conv(Me.FPA_CodiceCIG, vbString) <> "" Then
                        xmlW.WriteElementString("CodiceCIG", [Global].Conv(Me.FPA_CodiceCIG, vbString))
                    End If

                    xmlW.WriteEndElement()
                Else
                    ' Each row with an order number yields a key made of the order at width 10 and
                    ' the row position at width 5. For example, order 42 at row 3 gives
                    ' 000000004200003, and sorting the keys groups rows by order, then by
                    ' position. RigaOrd counts every row, including CONCP rows.
                    Dim ListDatiOrd As New ArrayList
                    Dim tempCofr As String = ""
                    Dim RigaOrd As Integer = 0
                    For Each cofr As FattureCliente_Riga In Me.FattureCliente_Righe
                        RigaOrd = RigaOrd + 1
                        If [Global].Conv(cofr.NumOrd, vbLong) <> 0 Then
                            tempCofr = ""
                            tempCofr = tempCofr + [Global].ConvNSConZero([Global].Conv(cofr.NumOrd, vbLong), 10)
                            tempCofr = tempCofr + [Global].ConvNSConZero([Global].Conv(RigaOrd, vbLong), 5)

                            ListDatiOrd.Add(tempCofr)
                        End If
                    Next

                    ListDatiOrd.Sort()

                    Dim Saved_Ord As Long = 0
                    Dim VetListRighexOrd As New ArrayList
                    VetListRighexOrd.Clear()

                    ' Rows are collected until the order number changes, and the group is then
                    ' passed to CreaFatturaPA_EleRifOrd with the previous order. On the first key,
                    ' Saved_Ord is still 0 with an empty list. With no ordered rows, the final
                    ' call also receives 0 and an empty list.
                    For Each RecInList As String In ListDatiOrd
                        Dim CofrOrd As Long = Mid(RecInList, 1, 10)
                        Dim CofrRig As Integer = Mid(RecInList, 11, 5)

                        If CofrOrd <> Saved_Ord Then
                            Me.CreaFatturaPA_EleRifOrd(xmlW, Saved_Ord, VetListRighexOrd)
                            VetListRighexOrd.Clear()
                        End If

                        Saved_Ord = CofrOrd
                        VetListRighexOrd.Add(CofrRig)
                    Next

                    Me.CreaFatturaPA_EleRifOrd(xmlW, Saved_Ord, VetListRighexOrd)
                End If

                ' DatiContratto and DatiFattureCollegate come only from header fields. The linked
                ' invoice's date follows the same cutoff rule as the order date.
                If [Global].Conv(Me.FPA_CodiceContratto, vbString) <> "" Then
                    xmlW.WriteStartElement("DatiContratto")

                    xmlW.WriteElementString("IdDocumento", [Global].Conv(Me.FPA_CodiceContratto, vbString))

                    xmlW.WriteEndElement()
                End If

                If [Global].Conv(Me.FattureCollegate_Numero, vbString) <> "" Then
                    xmlW.WriteStartElement("DatiFattureCollegate")
                    If [Global].Conv(Me.FattureCollegate_Numero, vbString) <> "" Then
                        xmlW.WriteElementString("IdDocumento", [Global].Conv(Me.FattureCollegate_Numero, vbString))
                    End If
                    If [Global].Conv(Me.FattureCollegate_Data, vbDate) > #1/1/2001# Then
                        xmlW.WriteElementString("Data", CreaFatturaPA_Date([Global].Conv(Me.FattureCollegate_Data, vbDate)))
                    End If

                    xmlW.WriteEndElement()
                End If

                ' GestioneDati groups DDT references when the global option is set or the client
                ' has a deposit code. Otherwise each row gets its own DatiDDT.
                Dim GestioneDati As Boolean = False
                If Gea.GetGBL_EFATT_INVIOSDI_XML_RAGGRUPPA_RIGHE_RIFDDT() = True Then
                    GestioneDati = True
                End If

                If [Global].Conv(ClsAg.CodDeposito, vbString) <> "" Then
                    GestioneDati = True
                End If

                Dim SavedRifDDt As New GEA_Numero_Esterno
                Dim VetListRighe As New ArrayList

                Dim First As Boolean = True

                Dim RifDepos As String = ""
                Dim Riga As Integer = 0

                ' Riga counts only non-CONCP rows, so it matches NumeroLinea in DettaglioLinee and
                ' indexes VetDesPrinter. Only rows that reference a DDT and are not receipt rows
                ' enter the branch below.
                For Each cofr As FattureCliente_Riga In Me.FattureCliente_Righe
                    If Mid(UCase([Global].Conv(cofr.Prodotto.Matr, vbString)), 1, 5) = "CONCP" Then Continue For
                    Riga = Riga + 1
                    If cofr.RifRicFisc = 0 And cofr.RifBol.Num <> 0 Then
                        If GestioneDati = False Then
                            ' In ungrouped mode, one DatiDDT is written per row, skipping DDTs of
                            ' type GBL_TIPODDT_PRESTAZIONI.
                            If Not cofr.RifBol.Tipo = Gea.GBL_TIPODDT_PRESTAZIONI Then
                                xmlW.WriteStartElement("DatiDDT")
                                xmlW.WriteElementString("NumeroDDT", CStr(cofr.RifBol.Num))
                                xmlW.WriteElementString("DataDDT", CreaFatturaPA_Date([Global].Conv(cofr.RifBol.Data, vbDate)))

                                xmlW.WriteElementString("RiferimentoNumeroLinea", CStr(Riga))
                                xmlW.WriteEndElement()
                            End If
                        End If

                        Dim CofrRifDdt As New GEA_Numero_Esterno
                        CofrRifDdt.Data = [Global].Conv(cofr.RifBol.Data, vbDate)
                        CofrRifDdt.Serie = [Global].Conv(cofr.RifBol.Tipo, vbString)
                        CofrRifDdt.Numero = [Global].Conv(cofr.RifBol.Num, vbLong)
                        CofrRifDdt.Ext = [Global].Conv(cofr.RifBol.TipoBolExt, vbString)

                        CofrRifDdt.Anno = Year([Global].Conv(cofr.RifBol.Data, vbDate))

                        ' A new group starts when the year or number differs from the previous
                        ' row; the series is not compared. The previous group is flushed first, so
                        ' on the first DDT row CreaFatturaPA_EleRifDDT receives the initial
                        ' SavedRifDDt and an empty list.
                        If SavedRifDDt.Anno <> Year([Global].Conv(cofr.RifBol.Data, vbDate)) Or SavedRifDDt.Numero <> [Global].Conv(cofr.RifBol.Num, vbLong) Then
                            If GestioneDati = True Then
                                CreaFatturaPA_EleRifDDT(xmlW, SavedRifDDt, VetListRighe)
                            End If
                            VetListRighe.Clear()

                            ' For deposit clients, the DDT is looked up once per group. Its
                            ' destination decides whether the client's own deposit code or the
                            ' destination's code applies. If the lookup finds nothing, RifDepos
                            ' keeps the previous group's value.
                            If [Global].Conv(ClsAg.CodDeposito, vbString) <> "" Then
                                If [Global].Conv(cofr.RifBol.Num, vbLong) > 0 Then
                                    Dim ClgDDT_Search As New DDTClienti()
                                    Dim Idxdel As Long = ClgDDT_Search.GetPK(CofrRifDdt)
                                    If Idxdel > 0 Then
                                        Dim ClgDDT As New DDTClienti(Idxdel)
                                        If [Global].Conv(ClgDDT.CliForDest, vbString) = [Global].Conv(ClsAg.Codice, vbString) Then
                                            RifDepos = [Global].Conv(ClsAg.CodDeposito, vbString) ' DA DLL ANAG
                                        Else
                                            Dim AnagDepos As Anag = New Anag(ClgDDT.CliForDest)
                                            RifDepos = AnagDepos.CodDeposito ' DA DLL ANAG
                                        End If
                                    End If
                                End If
                            End If

                        End If

                        ' The deposit code is stored against the line number and later written as
                        ' an AltriDatiGestionali of type DP.
                        If [Global].Conv(ClsAg.CodDeposito, vbString) <> "" Then
                            If [Global].Conv(cofr.RifBol.Num, vbLong) > 0 Then
                                VetDesPrinter(Riga) = RifDepos ' DA DLL ANAG
                            End If
                        End If

                        SavedRifDDt = CofrRifDdt
                        VetListRighe.Add(Riga)

                    End If
                Next

                ' Flushes the last DDT group in grouped mode.
                If GestioneDati = True Then
                    CreaFatturaPA_EleRifDDT(xmlW, SavedRifDDt, VetListRighe)
                End If

                ' Transport data are written only for documents that move stock. The carrier block
                ' appears only when transport is by carrier, a carrier code is set and its record
                ' exists. IdCodice is written with the carrier's VAT number as stored, even if
                ' empty.
                If MagazzinoDaMovimentare = True Then
                    xmlW.WriteStartElement("DatiTrasporto")

                    If Mezzo = GEA_TrasportoACuraDel.Vettore Then
                        If [Global].Conv(Vettore, vbString) <> "" Then
                            Dim AnagVettore As AnagRead = Gea.GetAnagReadFromList(Vettore)
                            If AnagVettore.Exist Then
                                Dim flgLetture As Boolean = True
                                If flgLetture = True Then
                                    xmlW.WriteStartElement("DatiAnagraficiVettore")

                                    Dim flgPivaImposto As Boolean = True


                                    If flgPivaImposto = True Then
                                        xmlW.WriteStartElement("IdFiscaleIVA")
                                        xmlW.WriteElementString("IdPaese", "IT")
                                        xmlW.WriteElementString("IdCodice", AnagVettore.PartitaIva)
                                        xmlW.WriteEndElement()
                                        If [Global].Conv(AnagVettore.CodFiscale, vbString) <> "" Then
                                            xmlW.WriteElementString("CodiceFiscale", AnagVettore.CodFiscale)
                                        End If
                                    End If


                                    Dim flgAnagImposto As Boolean = True

                                    If flgAnagImposto = True Then
                                        xmlW.WriteStartElement("Anagrafica")
                                        Dim RagSoc As String = AnagVettore.DatiAnag.RagSoc
                                        xmlW.WriteElementString("Denominazione", RagSoc)
                                        xmlW.WriteEndElement()
                                    End If

                                    xmlW.WriteEndElement()

                                End If
                            End If
                        End If
                    End If

                    If [Global].Conv(Via, vbString) <> "" Then
                        xmlW.WriteElementString("MezzoTrasporto", [Global].Conv(Via, vbString))
                    End If

                    If [Global].Conv(Causale, vbString) <> "" Then
                        Dim CausaleMag As CausaleMagazzino = Gea.GetCausaleMagazzino([Global].Conv(Causale, vbString))
                        ' The description of the warehouse reason is sent, not its code.
                        xmlW.WriteElementString("CausaleTrasporto", CausaleMag.Descri)
                    End If

                    If [Global].Conv(NColli, vbInteger) > 0 Then
                        xmlW.WriteElementString("NumeroColli", [Global].Conv(NColli, vbInteger))
                    End If

                    If [Global].Conv(AspettoBeni, vbString) <> "" Then
                        xmlW.WriteElementString("Descrizione", [Global].Conv(AspettoBeni, vbString))
                    End If

                    ' Weight is sent as net weight in Kg with two decimals, and only when
                    ' positive.
                    If [Global].Conv(Peso, vbSingle) > 0 Then
                        Dim ValPeso As Double = [Global].Conv(Peso, vbSingle)
                        xmlW.WriteElementString("UnitaMisuraPeso", "Kg")
                        xmlW.WriteElementString("PesoNetto", Me.CreaFatturaPA_Importi(ValPeso, 2))
                    End If

                    ' DataInizioTrasporto is written whenever this block is written.
                    xmlW.WriteElementString("DataInizioTrasporto", CreaFatturaPA_Date([Global].Conv(InizioTrasp, vbDate)))

                    xmlW.WriteEndElement()
                End If

                ' Closes DatiGenerali.
                xmlW.WriteEndElement()
            End If

            If True Then
                xmlW.WriteStartElement("DatiBeniServizi")

                ' N4_Nat starts as N4. It takes the Natura of each exempt line, or N1 for a gift
                ' line on a taxed row. Its current value drives the INTENTO check on each line and
                ' the Natura of the exempt balancing line.
                Dim N4_Nat As String = "N4"

                Dim Riga As Integer = 0
                For Each cofr As FattureCliente_Riga In Me.FattureCliente_Righe
                    'NOTA PER RIGA (x inserimento su stamp con ALT sconti + ptz indic)
                    If Mid(UCase([Global].Conv(cofr.Prodotto.Matr, vbString)), 1, 5) <> "CONCP" Then
                        ' Line numbers count non-CONCP rows from 1. They must match Riga in the
                        ' DDT loop, since VetDesPrinter and RiferimentoNumeroLinea rely on them.
                        Riga = Riga + 1
                        xmlW.WriteStartElement("DettaglioLinee")
                        xmlW.WriteElementString("NumeroLinea", CStr(Riga))
                        '<Tipo>AltroTipo</Tipo> – da valorizzare solo nel caso di codice non appartenente al sistema ABI
                        Dim Cod As String = [Global].Conv(cofr.Prodotto.Art, vbString)
                        If Cod <> "" Then
                            ' A mapped article writes CodiceTipo and CodiceValore from the BLOB.
                            ' AltroTipo fills an empty type and the article code fills an empty
                            ' value; for example, a mapping with an empty type and value X1 writes
                            ' AltroTipo / X1.
                            If col.Contains(Cod) = True Then
                                Dim CodTipo As String = CStr(col(Cod))
                                If CodTipo <> "" Then
                                    Dim CodTipoNome As String = [Global].CampoMemoRigaColonna(CodTipo, 1, 1, ";")
                                    Dim CodValoreNome As String = [Global].CampoMemoRigaColonna(CodTipo, 1, 2, ";")
                                    If [Global].Conv(CodTipoNome, vbString) = "" Then CodTipoNome = "AltroTipo"
                                    If [Global].Conv(CodValoreNome, vbString) = "" Then CodValoreNome = Cod

                                    xmlW.WriteStartElement("CodiceArticolo")
                                    If [Global].Conv(CodTipoNome, vbString) <> "" Then xmlW.WriteElementString("CodiceTipo", [Global].Conv(CodTipoNome, vbString))
                                    If [Global].Conv(CodValoreNome, vbString) <> "" Then xmlW.WriteElementString("CodiceValore", [Global].Conv(CodValoreNome, vbString))

                                    xmlW.WriteEndElement()
                                End If
                            Else
                                ' An unmapped article gets CodArtForn when the global option is
                                ' on. Otherwise it gets CodFornitore only when the company name
                                ' contains a fixed text.
                                If [Global].Conv(cofr.Prodotto.Art, vbString) <> "" Then
                                    If Gea.GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODICE_ARTICOLO = True Then
                                        xmlW.WriteStartElement("CodiceArticolo")
                                        xmlW.WriteElementString("CodiceTipo", "CodArtForn")
                                        xmlW.WriteElementString("CodiceValore", [Global].Conv(cofr.Prodotto.Art, vbString))

                                        xmlW.WriteEndElement()
                                    Else
                                        If InStr(UCase([Global].COMPANY_NAME), "TORRAVAN S") > 0 Then
                                            xmlW.WriteStartElement("CodiceArticolo")
                                            xmlW.WriteElementString("CodiceTipo", "CodFornitore")
                                            xmlW.WriteElementString("CodiceValore", [Global].Conv(cofr.Prodotto.Art, vbString))

                                            xmlW.WriteEndElement()
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The description is the article text plus its notes, with CRLF replaced
                        ' by spaces, cut to 1000 characters, set to "." when empty, then converted
                        ' to ASCII. This final text is also reused for RITCP lines.
                        Dim Desc As String = [Global].Conv(cofr.Prodotto.DescrArt, vbString)
                        If [Global].Conv(cofr.Prodotto.Note, vbString) <> "" Then
                            Desc = Desc + vbCrLf + [Global].Conv(cofr.Prodotto.Note, vbString)
                        End If
                        Desc = Desc.Replace(vbCrLf, " ")
                        Desc = Mid(Desc, 1, 1000)
                        If Desc = "" Then Desc = "."
                        Desc = [Global].ConvUnicodeToAscii(Desc)
                        xmlW.WriteElementString("Descrizione", Desc)

                        ' Quantity is rounded to the configured quantity decimals and written with
                        ' the same number of decimals.
                        Dim Quantita As Double = [Global].Conv(cofr.Prodotto.Qta.Qta, vbSingle)
                        Dim DecAttr As Single = [Global].Arrotonda_GetValRound(Gea.GetGBL_DECIMALI_QTA)
                        Quantita = [Global].Arrotonda(Quantita, DecAttr)
                        xmlW.WriteElementString("Quantita", Me.CreaFatturaPA_Importi(Quantita, Gea.GetGBL_DECIMALI_QTA()))

                        Dim UnMis As String = [Global].Conv(cofr.Prodotto.Qta.UnMis, vbString)
                        If [Global].Conv(UnMis, vbString) <> "" Then
                            xmlW.WriteElementString("UnitaMisura", UnMis)
                        End If

                        ' With SENZA_SCONTI, the computed price is written directly, recomputed
                        ' with the price-decimal setting when more than two decimals are
                        ' configured. Otherwise Pre.Prezzo is written with up to three
                        ' ScontoMaggiorazione, and the price used for the total is recomputed by
                        ' CalcolaImporto with third argument 0.000001.
                        Dim PrezzoUnitario As Double = Gea.CalcolaImporto(cofr.Prodotto.Pre, 1, 0) 'SENZA SCONTI DA CALCOLARE

                        If Gea.GetGBL_DECIMALI_PREZZI() > 2 Then
                            Dim DecAttrPrezzi As Single = [Global].Arrotonda_GetValRound(Gea.GetGBL_DECIMALI_PREZZI)
                            PrezzoUnitario = Gea.CalcolaImporto(cofr.Prodotto.Pre, 1, DecAttrPrezzi)
                        End If

                        If Gea.GetGBL_EFATT_INVIOSDI_XML_SENZA_SCONTI() = True Then
                            xmlW.WriteElementString("PrezzoUnitario", Me.CreaFatturaPA_Importi(PrezzoUnitario, Gea.GetGBL_DECIMALI_PREZZI))
                        Else

                            xmlW.WriteElementString("PrezzoUnitario", Me.CreaFatturaPA_Importi(cofr.Prodotto.Pre.Prezzo, Gea.GetGBL_DECIMALI_PREZZI))

                            Dim Sconto As Single
                            ' Sc1, Sc2 and Sc3 are checked in order, and zero values are skipped.
                            ' A positive value is a discount SC; a negative one is a surcharge MG
                            ' written as its absolute value, so Sc2 = -5 gives MG 5.00.
                            For I As Integer = 1 To 3
                                Sconto = [Global].Conv(cofr.Prodotto.Pre.Sc1, vbSingle)
                                If I = 2 Then
                                    Sconto = [Global].Conv(cofr.Prodotto.Pre.Sc2, vbSingle)
                                End If

                                If I = 3 Then
                                    Sconto = [Global].Conv(cofr.Prodotto.Pre.Sc3, vbSingle)
                                End If

                                If [Global].Conv(Sconto, vbSingle) <> 0 Then
                                    Dim TipoScon As String = "SC"
                                    If [Global].Conv(Sconto, vbSingle) < 0 Then
                                        TipoScon = "MG"
                                        Sconto = [Global].Conv(Sconto * (-1), vbSingle)
                                    End If
                                    xmlW.WriteStartElement("ScontoMaggiorazione")
                                    xmlW.WriteElementString("Tipo", TipoScon)
                                    xmlW.WriteElementString("Percentuale", Me.CreaFatturaPA_Importi(Sconto, 2))
                                    xmlW.WriteEndElement()
                                End If
                            Next

                            PrezzoUnitario = Gea.CalcolaImporto(cofr.Prodotto.Pre, 1, 0.000001)
                        End If

                        ' PrezzoTotale is the rounded product of unit price and quantity; for
                        ' example, 10.5 × 3 gives 31.5. Small differences from the header totals
                        ' are absorbed by the balancing lines below.
                        Dim ImportoTotRiga As Double = System.Convert.ToDouble([Global].Arrotonda(PrezzoUnitario * Quantita))

                        xmlW.WriteElementString("PrezzoTotale", Me.CreaFatturaPA_Importi(ImportoTotRiga, 2)) 'SCONTATO
                        'ERRORE DI APPROX. CON LA DIFF DEL IMP. IN TESTATA --> DEVO ARROTONDARE IL TOTALE X ABBASSARE IL COEFF

                        Dim AliIva As String = Iva.Esenz
                        ' Line VAT follows the same precedence as contribution rows. It starts
                        ' from the document Iva, uses the global ordinary rate when the percentage
                        ' is zero, and is overridden by the row's own exemption or non-zero
                        ' percentage.
                        Dim PercIva As Single = Iva.PercIVA
                        If PercIva = 0 Then PercIva = Gea.GetGBL_IVAORD()
                        If [Global].Conv(cofr.Prodotto.Iva.Esenz, vbString) <> "" Then
                            AliIva = [Global].Conv(cofr.Prodotto.Iva.Esenz, vbString)
                        End If

                        If Not cofr.Prodotto.Iva.PercIVA = 0 Then
                            PercIva = cofr.Prodotto.Iva.PercIVA
                        End If

                        ' A taxed line adds its total to VetIVA at its rate. An exempt line writes
                        ' rate 0 with the exemption's Natura and adds to slot 0.
                        If [Global].Conv(AliIva, vbString) = "" Then
                            xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(PercIva, 2))
                            VetIVA(PercIva) = VetIVA(PercIva) + ImportoTotRiga

                            If cofr.Prodotto.Iva.Omaggio = True Then
                                N4_Nat = "N1"
                            End If

                        Else
                            Dim ClEsen As Esenzione = Gea.GetEsenz(AliIva)
                            xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(0, 2))
                            xmlW.WriteElementString("Natura", [Global].Conv(ClEsen.FPA_Natura, vbString))
                            VetIVA(0) = VetIVA(0) + ImportoTotRiga 'al posto della %
                            N4_Nat = [Global].Conv(ClEsen.FPA_Natura, vbString)
                        End If

                        Dim RifAmmin As String = [Global].Conv(cofr.Prodotto.RiferimentoAmministrazione, vbString)

                        If [Global].Conv(RifAmmin, vbString) <> "" Then
                            xmlW.WriteElementString("RiferimentoAmministrazione", RifAmmin)
                        End If

                        ' RITCP rows also carry a CASSA-PREV datum. It holds the description
                        ' without "Ritenuta " and the negated rounded unit price, so a price of
                        ' -40 gives 40.00.
                        If Mid(UCase([Global].Conv(cofr.Prodotto.Matr, vbString)), 1, 5) = "RITCP" Then
                            Dim IntTest As String = Desc
                            IntTest = IntTest.Replace("Ritenuta ", "")
                            Dim IntImp As Double = System.Convert.ToDouble([Global].Arrotonda(PrezzoUnitario * -1))

                            xmlW.WriteStartElement("AltriDatiGestionali")
                            xmlW.WriteElementString("TipoDato", "CASSA-PREV")
                            xmlW.WriteElementString("RiferimentoTesto", IntTest)
                            xmlW.WriteElementString("RiferimentoNumero", Me.CreaFatturaPA_Importi(IntImp, 2))

                            xmlW.WriteEndElement()
                        End If

                        ' Receipt rows carry a RICEVUTA datum. It is built from the referenced
                        ' document's type, number and extension, plus that number and its date.
                        If cofr.RifRicFisc <> 0 Then
                            Dim IntTest As String = ""
                            IntTest = IntTest + [Global].Conv(cofr.RifBol.Tipo, vbString)
                            IntTest = IntTest + [Global].Conv(cofr.RifBol.Num, vbString)
                            IntTest = IntTest + [Global].Conv(cofr.RifBol.TipoBolExt, vbString)
                            xmlW.WriteStartElement("AltriDatiGestionali")
                            xmlW.WriteElementString("TipoDato", "RICEVUTA")
                            xmlW.WriteElementString("RiferimentoTesto", IntTest)
                            xmlW.WriteElementString("RiferimentoNumero", Me.CreaFatturaPA_Importi(cofr.RifBol.Num, 2))
                            xmlW.WriteElementString("RiferimentoData", CreaFatturaPA_Date([Global].Conv(cofr.RifBol.Data, vbDate)))

                            xmlW.WriteEndElement()
                        End If

                        ' An INTENTO datum with the client's protocol and receipt date is added
                        ' while the current N4_Nat is N3.5, so it depends on the lines processed
                        ' so far.
                        If UCase(N4_Nat) = "N3.5" Then
                            If [Global].Conv(ClsAg.INTENTO_Protocollo, vbString) <> "" Then
                                xmlW.WriteStartElement("AltriDatiGestionali")
                                xmlW.WriteElementString("TipoDato", "INTENTO")
                                xmlW.WriteElementString("RiferimentoTesto", ClsAg.INTENTO_Protocollo)
                                xmlW.WriteElementString("RiferimentoData", CreaFatturaPA_Date([Global].Conv(ClsAg.INTENTO_DataRicevuta, vbDate)))
                                xmlW.WriteEndElement()
                            End If
                        End If

                        ' For deposit clients, a DP datum is added to each line whose DDT resolved
                        ' a deposit code.
                        If [Global].Conv(ClsAg.CodDeposito, vbString) <> "" Then
                            If [Global].Conv(VetDesPrinter(Riga), vbString) <> "" Then
                                xmlW.WriteStartElement("AltriDatiGestionali")
                                xmlW.WriteElementString("TipoDato", "DP")
                                xmlW.WriteElementString("RiferimentoTesto", [Global].Conv(VetDesPrinter(Riga), vbString))
                                xmlW.WriteEndElement()
                            End If
                        End If

                        xmlW.WriteEndElement()
                    End If
                Next

                ' Extra lines continue the numbering after the last article line.
                Dim Riga1 As Integer = Riga
                Dim Riga2 As Integer = 0

                ' The five header charges each become one line with quantity 1, and only when
                ' non-zero. Their VAT comes from the document-level Iva alone: its percentage if
                ' above zero, else the global ordinary rate, or its exemption with rate 0 and a
                ' Natura.
                For Riga2 = 1 To 5
                    Dim ImportoSpesa As Double = 0
                    Dim Descr As String = "Spese"
                    Select Case Riga2
                        Case 1
                            ImportoSpesa = [Global].Conv(SpTrasp, vbDouble)
                            Descr = "Spese Trasporto"
                        Case 2
                            ImportoSpesa = [Global].Conv(SpImb, vbDouble)
                            Descr = "Spese Imballo"
                        Case 3
                            ImportoSpesa = [Global].Conv(SpIncasso, vbDouble)
                            Descr = "Spese Incasso"
                        Case 4
                            ImportoSpesa = [Global].Conv(SpMontaggio, vbDouble)
                            Descr = "Spese Montaggio"
                        Case 5
                            ImportoSpesa = [Global].Conv(ImpConai, vbDouble)
                            Descr = "Contributo CONAI"
                    End Select

                    If Not ImportoSpesa = 0 Then
                        Riga1 = Riga1 + 1
                        xmlW.WriteStartElement("DettaglioLinee")
                        xmlW.WriteElementString("NumeroLinea", CStr(Riga1))
                        xmlW.WriteElementString("Descrizione", Descr)

                        xmlW.WriteElementString("Quantita", Me.CreaFatturaPA_Importi(1, 2))

                        xmlW.WriteElementString("PrezzoUnitario", Me.CreaFatturaPA_Importi(ImportoSpesa, 2))
                        xmlW.WriteElementString("PrezzoTotale", Me.CreaFatturaPA_Importi(ImportoSpesa, 2))

                        Dim PercIva As Single = Gea.GetGBL_IVAORD()
                        If Iva.PercIVA > 0 Then
                            PercIva = Iva.PercIVA
                        End If

                        If [Global].Conv(Iva.Esenz, vbString) = "" Then
                            xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(PercIva, 2))
                            VetIVA(PercIva) = VetIVA(PercIva) + ImportoSpesa
                        Else
                            Dim ClEsen As Esenzione = Gea.GetEsenz([Global].Conv(Iva.Esenz, vbString))
                            xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(0, 2))
                            xmlW.WriteElementString("Natura", [Global].Conv(ClEsen.FPA_Natura, vbString))
                            VetIVA(0) = VetIVA(0) + ImportoSpesa
                        End If

                        xmlW.WriteEndElement()
                    End If
                Next

                ' Stamp charges get a separate line that is always exempt with Natura N1 and is
                ' counted in slot 0.
                If [Global].Conv(SpBolli, vbDouble) <> 0 Then
                    Riga1 = Riga1 + 1
                    xmlW.WriteStartElement("DettaglioLinee")
                    xmlW.WriteElementString("NumeroLinea", CStr(Riga1))
                    xmlW.WriteElementString("Descrizione", "Bolli")

                    xmlW.WriteElementString("Quantita", Me.CreaFatturaPA_Importi(1, 2))

                    xmlW.WriteElementString("PrezzoUnitario", Me.CreaFatturaPA_Importi(SpBolli, 2))
                    xmlW.WriteElementString("PrezzoTotale", Me.CreaFatturaPA_Importi(SpBolli, 2))

                    xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(0, 2))
                    'esente

                    xmlW.WriteElementString("Natura", "N1")

                    VetIVA(0) = VetIVA(0) + [Global].Conv(SpBolli, vbDouble)

                    xmlW.WriteEndElement()
                End If

                ' Each VAT rate's taxable amount from Valorizza_IVA is compared with what the
                ' lines accumulated, and a non-zero difference becomes a balancing line at that
                ' rate. For example, a taxable amount of 1000.00 against a line sum of 999.98
                ' gives a line of 0.02.
                For Each OIva As Documenti_Valorizza_IVA In Valorizza_IVA

                    Dim Diff As Double = [Global].Arrotonda([Global].Conv(OIva.Impon, vbDouble) - VetIVA(OIva.PercIVA), Gea.GBL_ARROTONDAMENTO_EURO)

                    If Not Diff = 0 Then
                        Riga1 = Riga1 + 1
                        xmlW.WriteStartElement("DettaglioLinee")
                        xmlW.WriteElementString("NumeroLinea", CStr(Riga1))
                        xmlW.WriteElementString("Descrizione", "Varie (Sconti/Arrotondamenti/Differenze/Spese/CONAI) (1)")

                        xmlW.WriteElementString("Quantita", Me.CreaFatturaPA_Importi(1, 2))

                        xmlW.WriteElementString("PrezzoUnitario", Me.CreaFatturaPA_Importi(Diff, 2))
                        xmlW.WriteElementString("PrezzoTotale", Me.CreaFatturaPA_Importi(Diff, 2))

                        xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(OIva.PercIVA, 2))
                        'diff aliq iva
                        xmlW.WriteEndElement()
                    End If
                Next

                ' Exempt totals are balanced the same way against slot 0, using the current N4_Nat
                ' as Natura. For example, 150.00 exempt against 149.99 from the lines gives a line
                ' of 0.01.
                Dim DiffEsen As Double = [Global].Arrotonda([Global].Conv(Me.TotCodiciEsenzioni, vbDouble) - VetIVA(0), Gea.GBL_ARROTONDAMENTO_EURO)
                If Not DiffEsen = 0 Then
                    Riga1 = Riga1 + 1
                    xmlW.WriteStartElement("DettaglioLinee")
                    xmlW.WriteElementString("NumeroLinea", CStr(Riga1))
                    xmlW.WriteElementString("Descrizione", "Varie (Sconti/Arrotondamenti/Differenze/Spese/CONAI) (2)")

                    xmlW.WriteElementString("Quantita", Me.CreaFatturaPA_Importi(1, 2))

                    xmlW.WriteElementString("PrezzoUnitario", Me.CreaFatturaPA_Importi(DiffEsen, 2))
                    xmlW.WriteElementString("PrezzoTotale", Me.CreaFatturaPA_Importi(DiffEsen, 2))
                    xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(0, 2))
                    'esenzione

                    If DiffEsen < 1 Then
                        xmlW.WriteElementString("Natura", N4_Nat)
                    Else
                        xmlW.WriteElementString("Natura", N4_Nat)
                    End If

                    xmlW.WriteEndElement()
                End If


                For Each OIva As Documenti_Valorizza_IVA In Valorizza_IVA
                    xmlW.WriteStartElement("DatiRiepilogo")
                    xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(OIva.PercIVA, 2))
                    xmlW.WriteElementString("ImponibileImporto", Me.CreaFatturaPA_Importi(OIva.Impon, 2))
                    xmlW.WriteElementString("Imposta", Me.CreaFatturaPA_Importi(OIva.Impos, 2))
                    If Me.SplitPayment = True And Num_Es.Data >= #1/1/2015# Then
                        xmlW.WriteElementString("EsigibilitaIVA", "S")
                    Else
                        xmlW.WriteElementString("EsigibilitaIVA", "I")
                    End If
                    xmlW.WriteEndElement()
                Next

                ' One DatiRiepilogo is written per exemption code, with rate 0 and tax 0, the
                ' exemption's Natura, and its description as RiferimentoNormativo.
                For Each OEsen As Documenti_Valorizza_Esenz In Valorizza_Esenz
                    Dim Flg As Boolean = True

                    If Flg = True Then
                        xmlW.WriteStartElement("DatiRiepilogo")
                        Dim ClEsen As Esenzione = Gea.GetEsenz(OEsen.Esenz)
                        xmlW.WriteElementString("AliquotaIVA", Me.CreaFatturaPA_Importi(0, 2))
                        xmlW.WriteElementString("Natura", [Global].Conv(ClEsen.FPA_Natura, vbString))
                        xmlW.WriteElementString("ImponibileImporto", Me.CreaFatturaPA_Importi(OEsen.Impon, 2))
                        xmlW.WriteElementString("Imposta", Me.CreaFatturaPA_Importi(0, 2))
                        If Me.SplitPayment = True And Num_Es.Data >= #1/1/2015# Then
                            xmlW.WriteElementString("EsigibilitaIVA", "S")
                        Else
                            xmlW.WriteElementString("EsigibilitaIVA", "I")
                        End If

                        xmlW.WriteElementString("RiferimentoNormativo", [Global].Conv(ClEsen.Descrizione, vbString))

                        xmlW.WriteEndElement()
                    End If
                Next

                ' Closes DatiBeniServizi.
                xmlW.WriteEndElement()

            End If

            If True Then
                ' Payment data use the FPA codes of the document's payment terms.
                xmlW.WriteStartElement("DatiPagamento")

                Dim Pag As Pagamento = Gea.GetPagam(Pagam)

                xmlW.WriteElementString("CondizioniPagamento", [Global].Conv(Pag.FPA_Tipo, vbString))

                'automa valororizzato nelle condizioni iniziali del metodo me.valorizza al suo interno
                Dim ARR_ScadeRata_temp As Microsoft.VisualBasic.Collection = Me.CollScadenze

                ' ARR_ScadeRata_temp refers to the same Collection as CollScadenze, so
                ' installments added here join the document's own list. With no installments, one
                ' is made for TotDaPagare, or for AnticipoPagato when that is zero, due on the
                ' document date. Otherwise, a paid advance adds an extra installment on the
                ' document date.
                If ARR_ScadeRata_temp.Count = 0 Then
                    Dim Scad As New Scadenze
                    Scad.ImpRata = [Global].Conv(TotDaPagare, vbDouble)
                    If Scad.ImpRata = 0 Then
                        Scad.ImpRata = [Global].Conv(AnticipoPagato, vbDouble)
                    End If
                    Scad.DataScad = [Global].Conv(Me.Num_Es.Data, vbDate)
                    ARR_ScadeRata_temp.Add(Scad)
                Else
                    If AnticipoPagato > 0 Then
                        Dim Scad As New Scadenze
                        Scad.ImpRata = [Global].Conv(AnticipoPagato, vbDouble)
                        Scad.DataScad = [Global].Conv(Me.Num_Es.Data, vbDate)
                        ARR_ScadeRata_temp.Add(Scad)
                    End If
                End If

                For Each ScadeRata As Scadenze In ARR_ScadeRata_temp
                    Me.DataUltimaRata = ScadeRata.DataScad ' VARIABILE PUBBLICA IN SORGENTE CHE LEGGE VALORE DELL'ULTIMA RATA

                    Dim TrueRiga As Boolean = True

                    If TrueRiga = True Then
                        xmlW.WriteStartElement("DettaglioPagamento")

                        ' Each installment repeats the payment mode and the same bank data; only
                        ' the due date and amount change.
                        xmlW.WriteElementString("ModalitaPagamento", [Global].Conv(Pag.FPA_Modalita, vbString))
                        xmlW.WriteElementString("DataScadenzaPagamento", CreaFatturaPA_Date(ScadeRata.DataScad))
                        xmlW.WriteElementString("ImportoPagamento", Me.CreaFatturaPA_Importi(ScadeRata.ImpRata, 2))

                        If [Global].Conv(BancaAppoggio.Banca, vbString) <> "" Then
                            xmlW.WriteElementString("IstitutoFinanziario", [Global].Conv(BancaAppoggio.Banca, vbString))
                        End If

                        Dim TrueABICCCAB As Boolean = True

                        If TrueABICCCAB = True Then 'se banca di appoggio è presente...
                            If [Global].Conv(BancaAppoggio.IBAN, vbString) <> "" Then
                                xmlW.WriteElementString("IBAN", [Global].Conv(BancaAppoggio.IBAN, vbString))
                            End If

                            ' GetAbiCabCC_FromIBAN runs before Abi and Cab are read, so the values
                            ' written are those present after this call.
                            BancaAppoggio.GetAbiCabCC_FromIBAN()
                            If [Global].Conv(BancaAppoggio.Abi, vbString) <> "" Then
                                xmlW.WriteElementString("ABI", [Global].Conv(BancaAppoggio.Abi, vbString))
                            End If

                            If [Global].Conv(BancaAppoggio.Cab, vbString) <> "" Then
                                xmlW.WriteElementString("CAB", [Global].Conv(BancaAppoggio.Cab, vbString))
                            End If

                            If [Global].Conv(BancaAppoggio.BIC, vbString) <> "" Then
                                xmlW.WriteElementString("BIC", [Global].Conv(BancaAppoggio.BIC, vbString))
                            End If
                        End If

                        xmlW.WriteEndElement()
                    End If
                Next

                xmlW.WriteEndElement()
            End If

            ' The PDF printed at the start is embedded as base64 only if it exists at
            ' NomeFileNoExt. Errors here are swallowed and just leave the attachment out.
            If Gea.GetGBL_EFATT_INSERT_ALLEGATO_PDF() = True Then
                Try
                    If ClsB_Base.IO.IOExist(NomeFileNoExt) Then
                        xmlW.WriteStartElement("Allegati")
                        xmlW.WriteElementString("NomeAttachment", Me.GetGEDNomeFile())
                        xmlW.WriteElementString("FormatoAttachment", [Global].Conv("PDF", vbString))
                        xmlW.WriteElementString("DescrizioneAttachment", [Global].Conv("fattura in formato pdf", vbString))
                        xmlW.WriteElementString("Attachment", [Global].ConvertFileToBase64(NomeFileNoExt))
                        xmlW.WriteEndElement()
                    End If
                Catch ex As Exception

                End Try
            End If


            ' A second attachment comes from NomeFileAllegato1_XmlEFatt when that file exists and
            ' has an extension; the uppercased extension becomes its format.
            Dim TrueAllBase64 As Boolean = True

            If TrueAllBase64 = True Then
                Try
                    Dim NomeFileAll As String = [Global].Conv(Me.NomeFileAllegato1_XmlEFatt, vbString)
                    If ClsB_Base.IO.IOExist(NomeFileAll) = True Then
                        Dim EstensioneAll As String = [Global].Conv(UCase(ClsB_Base.IO.IOFileProperty_Extension(NomeFileAll)), vbString)
                        If EstensioneAll <> "" Then
                            xmlW.WriteStartElement("Allegati")
                            xmlW.WriteElementString("NomeAttachment", ClsB_Base.IO.IOFileProperty_Name(NomeFileAll))
                            xmlW.WriteElementString("FormatoAttachment", [Global].Conv(EstensioneAll, vbString))
                            xmlW.WriteElementString("DescrizioneAttachment", [Global].Conv("Allegato in formato " & EstensioneAll, vbString))
                            xmlW.WriteElementString("Attachment", [Global].ConvertFileToBase64(NomeFileAll))
                            xmlW.WriteEndElement()
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If

            ' Closes FatturaElettronicaBody.
            xmlW.WriteEndElement()
        End If

        Catch
            xmlW.Close()
            Throw
        End Try

        ' Flush and Close complete the output before its bytes are read.
        xmlW.Flush()
        xmlW.Close()

        ' Browser mode reads the bytes from MemoryXML, while file mode reads the saved file again.
        Dim vetResp() As Byte = [Global].ConvMemoryStreamToByteArray(MemoryXML)

        If CreateFileOnBrowser = False Then
            vetResp = [Global].ConvFileToByteArray(NomeFile)
        End If

        ' File1.xml is kept if the last path node of NomeFile cannot be extracted.
        Dim NomeFileSalvato As String = "File1.xml"
        Try
            NomeFileSalvato = ClsB_Base.IO.IOPathGetLastNode(NomeFile, "\")
        Catch ex As Exception

        End Try

        ' The state is raised to GeneratoXML only from states below 2, so a later state is never
        ' moved back.
        If CInt(Me.StatoFattura) < 2 Then
            Me.CambiaStatoFattura(GEA_StatoFatturaClienti.GeneratoXML)
        End If

        ' When a remote GED folder is configured, the same bytes are uploaded by FTP under the
        ' saved file name, in both modes.
        If [Global].Conv(Gea.GetGEA_APPL_FTP_GED_REMOTEFOLDER, vbString) <> "" Then
            Dim FTP_GED As New FtpCommand(Gea.GetGEA_APPL_FTP_USERNAME(), Gea.GetGEA_APPL_FTP_PASSWORD())
            FTP_GED.UploadByte(vetResp, Gea.GetGEA_APPL_FTP_GED_REMOTEFOLDER + "/" + NomeFileSalvato)
        End If


        If CreateFileOnBrowser = False Then

            ' In file mode with GED enabled, a configured but missing GED folder stops the method
            ' with a message. Otherwise the XML is copied into a new GED document keyed by
            ' CreaFatturaPA_GetGEDKey and saved with the invoice number and client.
            If Gea.GetGBL_GED = True Then
                If Gea.GEA_APPL_GED_FOLDER <> "" And Not ClsB_Base.IO.IOPathExist(Gea.GEA_APPL_GED_FOLDER) Then
                    [Global].Messaggio([Global].Traduci("Cartella non trovata") + " : " + [Global].Conv(Gea.GEA_APPL_GED_FOLDER, vbString))
                    Exit Sub
                Else
                    Dim GEDDoc As New GED_Documenti(CreaFatturaPA_GetGEDKey(NomeFile), Me)
                    ClsB_Base.IO.IOFileCopy(NomeFile, GEDDoc.GetFileName(), True)
                    GEDDoc.NumDoc = Me.Num_Es
                    GEDDoc.CliFor = Me.CliForFat
                    GEDDoc.Attivo = True
                    GEDDoc.Note = "" 'Non previsto note documento!
                    GEDDoc.Salva(True)
                End If
            End If

        End If

        ' Browser mode sends the bytes as an attachment download, and Response.End then ends the
        ' request.
        If CreateFileOnBrowser = True Then
            System.Web.HttpContext.Current.Response.Clear()
            System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" & NomeFileSalvato)
            System.Web.HttpContext.Current.Response.AddHeader("Content-Length", vetResp.Length.ToString())
            System.Web.HttpContext.Current.Response.ContentType = "application/octet-stream"

            System.Web.HttpContext.Current.Response.BinaryWrite(vetResp)
            System.Web.HttpContext.Current.Response.End()

        End If

    End Sub


End Class
