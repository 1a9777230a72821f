' Produces two outputs for the balance sheet extraction by groups: a printed page header and an
' XBRL instance document. The header routine shares the page counter StaBil_Pag and the row
' counter StaBil_RIGA with the rest of the class, and uses StaBil_TIPOSTA to pick the statement
' title. The XBRL routine writes two contexts (an instant at the end date and a duration from
' start to end date), three units and the company registry facts. It then writes one fact for each
' entry of XBRL_Lista_Voci_itcc, taking its value from XBRL_cVal_Voci_itcc. The result goes to a
' file on disk or is sent as a download in the current web response.
Imports ClsB_Base.Global
Imports ClsB_Base.IO
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Text


Partial Public Class BilancioChiusure
    Inherits ClsB_Base.DBClass


#Region "GESTIONE ESTRAZIONE BILANCIO CEE PER GRUPPI"
    ''' <summary>
    ''' Prints one page header. The page counter starts at 0, so the first call adds no page break
    ''' and numbers the page 1; each later call breaks the page first and then increments the
    ''' counter.
    ''' </summary>
    Private Sub EstraiBilancioCEE_StampaTestata(ByRef Printer As Object)
        Try


            If StaBil_Pag > 0 Then
                Printer.AddAfterPage()
            End If
            StaBil_Pag += 1

            Dim sRigaT1 As String = Traduci("Azienda") + " :  " + GetCOMPANY_NAME() + " - " + Traduci("Data") + " : " + Conv(Now.Date) + " - " + Traduci("Pag.") + CStr(StaBil_Pag)

            Dim sRigaT2 As String = Traduci("SITUAZIONE DI BILANCIO") + "     " + Traduci("Anno") + " " + Conv(StaBil_Anno, VariantType.String)


            Dim sRigaT3 As String = "", sRigaI1_1 As String = ""
            ' Any StaBil_TIPOSTA other than CE, ATT or PASS leaves the third title line empty, but
            ' the row is still printed.
            Select Case StaBil_TIPOSTA
                Case "CE"
                    sRigaT3 = Traduci("Conto Economico")
                Case "ATT"
                    sRigaT3 = Traduci("Situazione Patrimoniale - Attività")
                Case "PASS"
                    sRigaT3 = Traduci("Situazione Patrimoniale - Passività")
            End Select

            ' Column headings are padded to widths 10, 60, 25, 15 and 15, each followed by a
            ' space, so the heading row is 130 characters against the 132-character rule below.
            sRigaI1_1 = sRigaI1_1 & ConvSSFixedLength(Traduci("Cod.Conto"), 10) & " "
            sRigaI1_1 = sRigaI1_1 & ConvSSFixedLength(Traduci("Descrizione Conto"), 60) & " "
            sRigaI1_1 = sRigaI1_1 & ConvSSFixedLength(Traduci("Valore"), 25, True) & " "
            sRigaI1_1 = sRigaI1_1 & ConvSSFixedLength(Traduci("Totale Voce"), 15, True) & " "
            sRigaI1_1 = sRigaI1_1 & ConvSSFixedLength(Traduci("Totale"), 15, True) & " "

            ' The rule is built by padding an empty string to 132 characters and turning every
            ' space into a dash, so it relies on the padding being made of spaces.
            Dim sRigaI1 As String = ConvSSFixedLength("", 132)
            sRigaI1 = sRigaI1.Replace(" ", "-")

            Printer.AddRow(sRigaT1)
            Printer.AddRow("") : Printer.AddRow(sRigaT2)
            Printer.AddRow(sRigaT3)
            Printer.AddRow("") : Printer.AddRow(sRigaI1)
            Printer.AddRow(sRigaI1_1)
            Printer.AddRow(sRigaI1)


            ' The header writes exactly eight rows (title, blank, year, statement, blank, rule,
            ' headings, rule), so the row counter restarts at 8 for the lines that follow.
            StaBil_RIGA = 8


        Catch ex As Exception
            ' Any exception is swallowed, so a failure leaves the header partly printed and the
            ' counters as they were at that point.
            Dim strMessaggio As String = ""
        End Try

    End Sub

    ''' <summary>
    ''' Builds the XBRL instance for the period wDaData to wAData. When CreateFileOnBrowser is
    ''' False, NomeFile is the output path and its folder is created if needed; otherwise the
    ''' document is built in memory and streamed to the client.
    ''' </summary>
    Private Sub EstraiBilancioCEE_Crea_xbrl(ByVal wDaData As Date, ByVal wAData As Date, Optional ByVal NomeFile As String = "", Optional ByVal CreateFileOnBrowser As Boolean = False)

        ' When the end date fails the document-date check, the method returns before anything is
        ' written or sent.
        If Not LormeTo.GeaPRM.IsValidDateDoc(CDate(Conv(wAData, VariantType.Date))) Then Exit Sub


        ' Context ids come only from the end date, with slashes turned into dashes, so "i_" and
        ' "d_" prefixes keep the instant and duration contexts distinct.
        Dim snode_i As String = "i_" & ConvD_GG_MM_AAAA(wAData)
        snode_i = SOSTSTRINGA(snode_i, "/", "-")

        Dim snode_d As String = "d_" & ConvD_GG_MM_AAAA(wAData)
        snode_d = SOSTSTRINGA(snode_d, "/", "-")

        Dim snamespace As String = "ese"
        Dim scurr As String = "eur" : Dim sdecimals As String = "2"


        Dim ms As New System.IO.MemoryStream()
        Dim xmlw As XmlTextWriter = Nothing

        ' In browser mode the writer targets the memory stream; otherwise it writes straight to
        ' NomeFile.
        If CreateFileOnBrowser Then
            xmlw = New XmlTextWriter(ms, System.Text.Encoding.UTF8)
        Else
            Dim sPath As String = IOFileProperty_Path(NomeFile)
            IOPathCreate(sPath)
            xmlw = New XmlTextWriter(NomeFile, System.Text.Encoding.UTF8)
        End If

        xmlw.Formatting = Formatting.Indented
        ' Passing False declares standalone="no" in the XML declaration.
        xmlw.WriteStartDocument(False)

        xmlw.WriteStartElement("xbrl")

        ' Namespaces are declared as plain attributes; the default namespace and xbrli share the
        ' instance URI, so the unprefixed context and unit elements belong to the instance
        ' namespace.
        xmlw.WriteAttributeString("xmlns", "http://www.xbrl.org/2003/instance")
        xmlw.WriteAttributeString("xmlns:link", "http://www.xbrl.org/2003/linkbase")
        xmlw.WriteAttributeString("xmlns:xlink", "http://www.w3.org/1999/xlink")
        xmlw.WriteAttributeString("xmlns:xbrli", "http://www.xbrl.org/2003/instance")
        xmlw.WriteAttributeString("xmlns:iso4217", "http://www.xbrl.org/2003/iso4217")
        xmlw.WriteAttributeString("xmlns:itcc-ci", "http://www.infocamere.it/itnn/fr/itcc/ci/2014-11-17")
        ' snamespace also feeds the schemaRef file name and the scenario element names below, so
        ' the taxonomy variant is chosen in this one place.
        xmlw.WriteAttributeString("xmlns:itcc-ci-" & snamespace, "http://www.infocamere.it/itnn/fr/itcc/ci/" & snamespace & "/2014-11-17")


        xmlw.WriteStartElement("link:schemaRef")
        xmlw.WriteAttributeString("xlink:type", "simple")
        xmlw.WriteAttributeString("xlink:arcrole", "http://www.w3.org/1999/xlink/properties/linkbase")
        xmlw.WriteAttributeString("xlink:href", "itcc-ci-" & snamespace & "-2014-11-17.xsd")
        xmlw.WriteEndElement()

        'Context - Data
        Dim bOK As Boolean = True : xmlw.WriteStartElement("context")
        ' Instant context at the end date; it is used by the registry facts and by every item
        ' whose list entry starts with "P".
        xmlw.WriteAttributeString("id", snode_i)

        Dim bOK_2 As Boolean = True : xmlw.WriteStartElement("entity")
        xmlw.WriteStartElement("identifier")
        xmlw.WriteAttributeString("scheme", "http://www.infocamere.it")
        xmlw.WriteString(GetCOMPANY_PIVA())
        xmlw.WriteEndElement() : xmlw.WriteEndElement()

        Dim bOK_3 As Boolean = True : xmlw.WriteStartElement("period")
        xmlw.WriteStartElement("instant")
        ' Period dates are written year first with dashes, which is the form XBRL dates take.
        Dim sdata As String = ConvD_AAAA_MM_GG(wAData)
        sdata = SOSTSTRINGA(sdata, "/", "-")
        xmlw.WriteString(sdata)
        xmlw.WriteEndElement() : xmlw.WriteEndElement()

        Dim bOK_4 As Boolean = True : xmlw.WriteStartElement("scenario")
        xmlw.WriteStartElement("itcc-ci-" & snamespace & ":scen")
        xmlw.WriteString("Depositato")
        xmlw.WriteEndElement() : xmlw.WriteEndElement()

        xmlw.WriteEndElement()

        'Context - Intervallo
        bOK = True : xmlw.WriteStartElement("context")
        ' Duration context from the start date to the end date; it is used by every item whose
        ' list entry does not start with "P".
        xmlw.WriteAttributeString("id", snode_d)

        bOK_2 = True : xmlw.WriteStartElement("entity")
        xmlw.WriteStartElement("identifier")
        xmlw.WriteAttributeString("scheme", "http://www.infocamere.it")
        xmlw.WriteString(GetCOMPANY_PIVA())
        xmlw.WriteEndElement() : xmlw.WriteEndElement()

        bOK_3 = True : xmlw.WriteStartElement("period")
        xmlw.WriteStartElement("startDate")
        sdata = ConvD_AAAA_MM_GG(wDaData)
        sdata = SOSTSTRINGA(sdata, "/", "-")
        xmlw.WriteString(sdata)
        xmlw.WriteEndElement()
        xmlw.WriteStartElement("endDate")
        sdata = ConvD_AAAA_MM_GG(wAData)
        sdata = SOSTSTRINGA(sdata, "/", "-")
        xmlw.WriteString(sdata)
        xmlw.WriteEndElement() : xmlw.WriteEndElement()

        Dim bOK_4_2 As Boolean = True : xmlw.WriteStartElement("scenario")
        xmlw.WriteStartElement("itcc-ci-" & snamespace & ":scen")
        xmlw.WriteString("Depositato")
        xmlw.WriteEndElement() : xmlw.WriteEndElement()

        xmlw.WriteEndElement()

        'Unita - Euro
        bOK = True : xmlw.WriteStartElement("unit")
        ' This id must equal scurr, since every monetary fact refers to it through unitRef.
        xmlw.WriteAttributeString("id", "eur")

        bOK_2 = True : xmlw.WriteStartElement("measure")
        xmlw.WriteString("iso4217:EUR")
        xmlw.WriteEndElement() : xmlw.WriteEndElement()


        'Unita - shares
        bOK = True : xmlw.WriteStartElement("unit")
        xmlw.WriteAttributeString("id", "shares")

        bOK_2 = True : xmlw.WriteStartElement("measure")
        xmlw.WriteString("xbrli:shares")
        xmlw.WriteEndElement() : xmlw.WriteEndElement()

        'Unita - pure
        bOK = True : xmlw.WriteStartElement("unit")
        xmlw.WriteAttributeString("id", "pure")

        bOK_2 = True : xmlw.WriteStartElement("measure")
        xmlw.WriteString("xbrli:pure")
        xmlw.WriteEndElement() : xmlw.WriteEndElement()


        '========================================================================================================
        'DATI ANAGRAFICI
        '========================================================================================================
        xmlw.WriteStartElement("itcc-ci:DatiAnagraficiDenominazione")
        ' All registry facts refer to the instant context.
        xmlw.WriteAttributeString("contextRef", snode_i)
        xmlw.WriteString(Conv(GetCOMPANY_NAME(), VariantType.String))
        xmlw.WriteEndElement()

        xmlw.WriteStartElement("itcc-ci:DatiAnagraficiSede")
        xmlw.WriteAttributeString("contextRef", snode_i)
        xmlw.WriteString(Conv(GetCOMPANY_ADDRESS() & ", " & GetCOMPANY_CITY(), VariantType.String))
        xmlw.WriteEndElement()

        xmlw.WriteStartElement("itcc-ci:DatiAnagraficiPartitaIva")
        xmlw.WriteAttributeString("contextRef", snode_i)
        xmlw.WriteString(Conv(GetCOMPANY_PIVA(), VariantType.String))
        xmlw.WriteEndElement()

        xmlw.WriteStartElement("itcc-ci:DatiAnagraficiCodiceFiscale")
        xmlw.WriteAttributeString("contextRef", snode_i)
        xmlw.WriteString(Conv(GetCOMPANY_CFISC(), VariantType.String))
        xmlw.WriteEndElement()

        ' The optional registry facts are emitted only when their source value is non-empty, or
        ' when the flag is true for the sole-shareholder and liquidation facts.
        If GetCOMPANY_REA_CAPITALE_SOCIALE() <> "" Then
            xmlw.WriteStartElement("itcc-ci:DatiAnagraficiCapitaleSociale")
            xmlw.WriteAttributeString("contextRef", snode_i)
            xmlw.WriteAttributeString("unitRef", scurr) : xmlw.WriteAttributeString("decimals", "0")
            ' Share capital is converted to a number and written with decimals 0, unlike the items
            ' below, which use two decimals.
            Dim dVal As Double = CDbl(Conv(GetCOMPANY_REA_CAPITALE_SOCIALE(), VariantType.Double))
            xmlw.WriteString(Conv(dVal, VariantType.String))
            xmlw.WriteEndElement()
        End If

        If GetCOMPANY_REA_UFFICIO_PROV() <> "" Then
            xmlw.WriteStartElement("itcc-ci:DatiAnagraficiCodiceCciaa")
            xmlw.WriteAttributeString("contextRef", snode_i)
            xmlw.WriteString(Conv(GetCOMPANY_REA_UFFICIO_PROV(), VariantType.String))
            xmlw.WriteEndElement()
        End If

        If GetCOMPANY_REA_NUMERO() <> "" Then
            xmlw.WriteStartElement("itcc-ci:DatiAnagraficiNumeroRea")
            xmlw.WriteAttributeString("contextRef", snode_i)
            xmlw.WriteString(Conv(GetCOMPANY_REA_NUMERO(), VariantType.String))
            xmlw.WriteEndElement()
        End If

        If GetCOMPANY_CODICEATECO2007() <> "" Then
            xmlw.WriteStartElement("itcc-ci:DatiAnagraficiSettoreAttivitaPrevalenteAteco")
            xmlw.WriteAttributeString("contextRef", snode_i)
            xmlw.WriteString(Conv(GetCOMPANY_CODICEATECO2007(), VariantType.String))
            xmlw.WriteEndElement()
        End If


        If GetCOMPANY_REA_SOCIO_UNICO() Then
            xmlw.WriteStartElement("itcc-ci:DatiAnagraficiSocietaConSocioUnico")
            xmlw.WriteAttributeString("contextRef", snode_i)
            xmlw.WriteString("true")
            xmlw.WriteEndElement()
        End If

        If GetCOMPANY_INLIQUIDAZIONE() Then
            xmlw.WriteStartElement("itcc-ci:DatiAnagraficiSocietaLiquidazione")
            xmlw.WriteAttributeString("contextRef", snode_i)
            xmlw.WriteString("true")
            xmlw.WriteEndElement()
        End If

        '========================================================================================================
        'INDICATORI DI BILANCIO
        '========================================================================================================
        If XBRL_cVal_Voci_itcc.Count <> XBRL_Lista_Voci_itcc.Count Then
            Messaggio("XBRL : Voci/Totali Disallineati")
        End If

        Dim row As String
        For Each row In XBRL_Lista_Voci_itcc
            ' Each entry is a one-letter period marker followed by the element name; for example
            ' "PNome" becomes itcc-ci:Nome in the instant context, while "XNome" uses the duration
            ' context.
            Dim node_first As String = Mid(row, 1, 1)
            Dim node_second As String = Mid(row, 2)
            Dim dVal As Double = 0
            ' The value is looked up by the full entry, prefix included. A missing key or a
            ' non-numeric value is swallowed and leaves dVal at 0.
            Try
                dVal = CDbl(XBRL_cVal_Voci_itcc(row))
                dVal = Arrotonda(dVal)
            Catch ex As Exception

            End Try

            xmlw.WriteStartElement("itcc-ci:" & node_second)
            If node_first = "P" Then
                xmlw.WriteAttributeString("contextRef", snode_i)
            Else
                xmlw.WriteAttributeString("contextRef", snode_d)
            End If
            xmlw.WriteAttributeString("unitRef", scurr) : xmlw.WriteAttributeString("decimals", sdecimals)

            ' Two decimals after a point and no thousands separator (as XBRL reads numbers), matching sdecimals on the same fact.
            xmlw.WriteString(Conv(ConvNSFormat(dVal, 2, 0, False, True, False, True), VariantType.String))

            xmlw.WriteEndElement()
        Next


        ' The writer is closed before the bytes are read, so in file mode the file is complete
        ' before it is read back.
        xmlw.Flush()
        xmlw.Close()


        Dim byte_str() As Byte = ConvMemoryStreamToByteArray(ms)
        ' In file mode the bytes are re-read from the written file, replacing those taken from the
        ' unused memory stream.
        If CreateFileOnBrowser = False Then
            byte_str = ConvFileToByteArray(NomeFile)
        End If

        If CreateFileOnBrowser Then

            ' The default name is "Bil_", then the end date in AAMMGG form, then ".xbrl". It is
            ' replaced by the last backslash-separated segment of NomeFile when that call
            ' succeeds.
            Dim csfile As String = "Bil_" & ConvD_AAMMGG(wAData) & ".xbrl"
            Try
                csfile = IOPathGetLastNode(NomeFile, "\")
            Catch ex As Exception
            End Try

            ' The response is cleared so that only the XBRL bytes reach the client. Ending it
            ' stops any further output from being appended to the download.
            Web.HttpContext.Current.Response.Clear()
            Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" & csfile)
            Web.HttpContext.Current.Response.AddHeader("Content-Length", byte_str.Length.ToString())
            Web.HttpContext.Current.Response.ContentType = "application/octet-stream"
            Web.HttpContext.Current.Response.BinaryWrite(byte_str)
            Web.HttpContext.Current.Response.End()
        End If

    End Sub

#End Region

End Class
