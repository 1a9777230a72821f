' Builds a statement of account for one customer or supplier from a DataTable of due-date rows and
' sends it to a print manager, which Stampa_DbClassSetPrinter creates and
' Stampa_DbClassEseguiStampa prints. The page is laid out from top to bottom by a running vertical
' coordinate y: a company header (logo image or text address), the recipient address, a subject or
' city/date line, a fixed-width column header, one line per matching due date, framing boxes, a
' total and closing text. Each row becomes a Scadenzario_Chiave key. That key is reopened as a
' Scadenzario to read the amounts and linked to its invoice to get the document total. The
' bPassive flag switches between supplier and customer handling throughout.
Partial Public Class Scadenzario

    Inherits ClsB_Base.DBClass

#Region "Funzioni"

    ''' <summary>
    ''' DT may hold rows for several accounts, and only those whose SC_CLIFOR equals CodCliFor are
    ''' printed. The PDF, PDF_FileName and bViewFile arguments are passed to both printer calls.
    ''' </summary>
    Public Sub StampaEstrattoConto(ByVal DT As DataTable, ByVal CodCliFor As String, ByVal bPassive As Boolean, Optional ByVal PDF_FileName As String = "", Optional ByVal bViewFile As Boolean = True, Optional ByVal PDF As Boolean = False)

        Dim objMOMgr As Object
        ' The manager is typed as Object, so AddText, AddRect, AddImage and AddAfterPage are
        ' resolved at run time. If it comes back Nothing, the method exits without printing or
        ' logging.
        objMOMgr = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.TPStampa, PDF, PDF_FileName, bViewFile, "ASK", "", False)
        If objMOMgr Is Nothing Then Exit Sub
        objMOMgr.PDoc.DocumentName = "Stampa Estratto Conto"

        ' An exception anywhere in the layout stops adding content at that step and is reported by
        ' the Catch. Execution then still reaches the print call after the Try, so whatever was
        ' already added gets printed.
        Try
            Dim bLogoGrafico As Boolean = False
            If ClsB_Base.Global.GetCOMPANY_LOGO() <> "" Then
                Dim filename As String = ClsB_Base.IO.IO_GetFileName_AppPath(ClsB_Base.Global.GetCOMPANY_LOGO())
                If ClsB_Base.IO.IOExist(filename) Then
                    ' Fields 1 and 2 of the ";"-separated result are read as the X and Y extents.
                    ' They are added to the 1,1 origin to give the image's opposite corner.
                    Dim strDimImg As String = ClsB_Base.Global.GetMaxDimImage(filename, 4.5)
                    Dim nDimX As Single = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(strDimImg, 1, 1, ";"), VariantType.Single)
                    Dim nDimY As Single = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(strDimImg, 1, 2, ";"), VariantType.Single)

                    objMOMgr.AddImage(filename, 1, 1, 1 + nDimX, 1 + nDimY)
                    bLogoGrafico = True
                End If
            End If

            If bLogoGrafico = False Then
                Dim strStampAz As String = Gea.GetIndirizzoAziendaPerDocumenti()
                objMOMgr.AddText(ClsB_Base.Global.GetCOMPANY_NAME(), 1, 1, , , "Arial", 14)
                objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strStampAz, 1), 1, 2, , , "Arial")
                objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strStampAz, 2), 1, 2.3, , , "Arial")
                objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strStampAz, 3), 1, 2.6, , , "Arial")
                objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strStampAz, 4), 1, 2.9, , , "Arial")
                objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strStampAz, 5), 1, 3.3, , , "Arial")
                objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strStampAz, 6), 1, 3.6, , , "Arial")
                objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strStampAz, 7), 1, 3.9, , , "Arial")
                objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strStampAz, 8), 1, 4.2, , , "Arial")
            End If

            '
            ' Intestazione Cliente
            '
            Dim DataAnagr As AnagRead
            Dim strIndirizzoLetFattura As String

            ' IndirizzoPerBuste is a multi-line memo, and its first five lines are printed at x=11
            ' as the recipient block.
            DataAnagr = Gea.GetAnagRead(CodCliFor)

            strIndirizzoLetFattura = DataAnagr.DatiAnag.IndirizzoPerBuste
            objMOMgr.AddText("Spett.", 11, 5.5, , , "Arial")
            objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strIndirizzoLetFattura, 1), 11, 6, , , "Arial")
            objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strIndirizzoLetFattura, 2), 11, 6.3, , , "Arial")
            objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strIndirizzoLetFattura, 3), 11, 6.7, , , "Arial")
            objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strIndirizzoLetFattura, 4), 11, 7, , , "Arial")
            objMOMgr.AddText(ClsB_Base.Global.RigaCampoMemo(strIndirizzoLetFattura, 5), 11, 7.4, , , "Arial")
            ' Phone, fax and email are printed only when non-empty, on the left at heights 6.7, 7
            ' and 7.3 beside the lower address lines.
            If ClsB_Base.Global.Conv(DataAnagr.DatiAnag.Telefono, VariantType.String) <> "" Then objMOMgr.AddText("Tel. " + ClsB_Base.Global.Conv(DataAnagr.DatiAnag.Telefono, VariantType.String), 1.5, 6.7, , , "Arial")
            If ClsB_Base.Global.Conv(DataAnagr.DatiAnag.Fax, VariantType.String) <> "" Then objMOMgr.AddText("Fax " + ClsB_Base.Global.Conv(DataAnagr.DatiAnag.Fax, VariantType.String), 1.5, 7, , , "Arial")
            If ClsB_Base.Global.Conv(DataAnagr.DatiAnag.EMail, VariantType.String) <> "" Then objMOMgr.AddText("Email " + ClsB_Base.Global.Conv(DataAnagr.DatiAnag.EMail, VariantType.String), 1.5, 7.3, , , "Arial")

            ' When no global note text is set, or for supplier statements, a subject line and a
            ' standard intro sentence are printed. Otherwise only city and date appear here, and
            ' the note text is printed after the table.
            If Gea.GetGBL_STAMPA_NOTEESTRATTOCONTO() = "" Or bPassive Then
                objMOMgr.AddText(ClsB_Base.Global.Traduci("Oggetto : Stampa estratto conto", 98) + " " + ClsB_Base.Global.GetCOMPANY_NAME() + " - " + ClsB_Base.Global.Conv(Now.Date, VariantType.String), 1.5, 9, , , "Arial")
                objMOMgr.AddText(ClsB_Base.Global.Traduci("Ci permettiamo di trasmettere l'estratto conto con elencate le fatture in scadenza.", 98), 1.5, 10, , , "Arial")
            Else
                objMOMgr.AddText(ClsB_Base.Global.GetCOMPANY_CITY() + ", " + ClsB_Base.Global.Conv(Now.Date, VariantType.String), 1.5, 9, , , "Arial")
            End If

            Dim y As Single
            Dim nY As Single
            ' The bound 7 gives eight columns (indices 0 to 7) with a total width of 80
            ' characters. The header and every row are padded to the same widths so their columns
            ' line up.
            Dim ColWidthDiario(7) As Integer
            Dim StrRigaFat As String
            y = 11
            nY = y

            ColWidthDiario(0) = 14
            ColWidthDiario(1) = 10
            ColWidthDiario(2) = 12
            ColWidthDiario(3) = 5
            ColWidthDiario(4) = 5
            ColWidthDiario(5) = 12
            ColWidthDiario(6) = 11
            ColWidthDiario(7) = 11

            StrRigaFat = ""
            StrRigaFat += ClsB_Base.Global.ConvSSFixedLength("   " + ClsB_Base.Global.Traduci("Scadenza", 98), ColWidthDiario(0))
            StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Num.Doc.", 98), ColWidthDiario(1))
            StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Data Doc.", 98), ColWidthDiario(2))
            StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Mod.", 98), ColWidthDiario(3))
            StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Div.", 98), ColWidthDiario(4))
            StrRigaFat += ClsB_Base.Global.ConvSSFixedLength("    " + ClsB_Base.Global.Traduci("Imp.Doc.", 98), ColWidthDiario(5))
            StrRigaFat += ClsB_Base.Global.ConvSSFixedLength("  " + ClsB_Base.Global.Traduci("Imp.Scad.", 98), ColWidthDiario(6))
            StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Saldo Scad.", 98), ColWidthDiario(7))

            ' The header sits at y=11, and nY keeps its top so the boxes can be drawn once the
            ' rows are done.
            objMOMgr.AddText(StrRigaFat, 1.5, y)
            y += 0.5

            '
            ' Stampo Scadenze
            '
            Dim StrRigaFat_Tot As String
            Dim nTot As Double
            Dim Val As String
            ' The header text is kept so it can be repeated at the top of each new page.
            StrRigaFat_Tot = StrRigaFat
            nTot = 0
            Val = ""

            Dim R As DataRow
            For Each R In DT.Rows
                Dim OSMS As Scadenzario_Chiave
                OSMS = New Scadenzario_Chiave
                ' Tipo starts as Attive. If reading SC_TIPO throws, bPassive decides Passive or
                ' Attive instead.
                OSMS.Tipo = GEA_TipoScadenze.Attive
                Try
                    OSMS.Tipo = R("SC_TIPO")
                Catch ex As Exception
                    If bPassive Then OSMS.Tipo = GEA_TipoScadenze.Passive Else OSMS.Tipo = GEA_TipoScadenze.Attive
                End Try
                ' If any field conversion fails, the fields after it keep their defaults without
                ' notice. SC_TIPODOC has its own Try, so a failure there only blanks TipoDoc.
                Try
                    OSMS.CliFor = ClsB_Base.Global.Conv(R("SC_CLIFOR"), VariantType.String)
                    OSMS.DataScad = ClsB_Base.Global.Conv(R("SC_DATASCAD"), VariantType.Date)
                    Try
                        OSMS.TipoDoc = ClsB_Base.Global.Conv(R("SC_TIPODOC"), VariantType.String)
                    Catch ex As Exception
                        OSMS.TipoDoc = ""
                    End Try
                    OSMS.NumDoc = ClsB_Base.Global.Conv(R("SC_NUMDOC"), VariantType.Long)
                    OSMS.DataDoc = ClsB_Base.Global.Conv(R("SC_DATADOC"), VariantType.Date)
                Catch ex As Exception
                End Try

                If ClsB_Base.Global.Conv(OSMS.CliFor, VariantType.String) = ClsB_Base.Global.Conv(CodCliFor, VariantType.String) Then

                    ' Controllo salto pagina
                    If y > 22 Then
                        objMOMgr.AddText("* CONTINUA *", 15, y)
                        objMOMgr.AddRect(1.5, nY, 19.5, nY + 0.4)
                        objMOMgr.AddRect(1.5, nY + 0.5, 19.5, y)
                        objMOMgr.AddAfterPage()
                        y = 3
                        nY = y
                        objMOMgr.AddText(StrRigaFat_Tot, 1.5, y)
                        y += 0.5
                    End If

                    ' La stampo
                    Dim OSM As Scadenzario
                    ' The Scadenzario opened from the key supplies Modalita, Valuta, Importo,
                    ' ImportoPagato and the invoice references. It is closed after the row is
                    ' printed.
                    OSM = New Scadenzario(OSMS)
                    Dim ImportoDoc As Double
                    ImportoDoc = 0

                    ' Recupero imp doc
                    If bPassive Then
                        Dim FF As FatturaFornitore
                        FF = New FatturaFornitore(OSM.RifFattForn)
                        ImportoDoc = ClsB_Base.Global.Conv(FF.GetTotFat, VariantType.Double)
                    Else
                        Dim FF As FatturaClienti
                        FF = New FatturaClienti(OSM.RifFatt)
                        ImportoDoc = ClsB_Base.Global.Conv(FF.GetTotFat, VariantType.Double)
                    End If

                    StrRigaFat = ""
                    StrRigaFat += ClsB_Base.Global.ConvSSFixedLength("  " + ClsB_Base.Global.Conv(OSMS.DataScad, VariantType.String), ColWidthDiario(0))
                    ' The document-number column is the first character of TipoDoc followed by the
                    ' number fitted to seven characters. The pair is then fitted to the
                    ' 10-character column.
                    StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.ConvSSFixedLength(OSMS.TipoDoc, 1, False) + ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(OSMS.NumDoc, VariantType.String), 7, True), ColWidthDiario(1))
                    StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(OSMS.DataDoc, VariantType.String), ColWidthDiario(2))
                    StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(OSM.Modalita, ColWidthDiario(3))
                    StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(OSM.Valuta, ColWidthDiario(4))

                    Dim Formatter As String
                    ' "#.##" prints the document total with no grouping and no trailing zeros, so
                    ' 1234.5 gives "1234.5" and 0 gives an empty string. The two amount columns
                    ' below use "n2" (1234.5 becomes "1,234.50" under a comma-grouping culture).
                    ' PadLeft right-aligns each value in its column.
                    Formatter = String.Format("{0:#.##}", ImportoDoc)
                    Formatter = Formatter.PadLeft(ColWidthDiario(5))
                    StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(Formatter, ColWidthDiario(5))

                    Formatter = String.Format("{0:n2}", OSM.Importo)
                    Formatter = Formatter.PadLeft(ColWidthDiario(6))
                    StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(Formatter, ColWidthDiario(6))

                    ' This is the remaining balance of the due date. For example, 1000 due with
                    ' 400 paid prints 600.00.
                    Formatter = String.Format("{0:n2}", OSM.Importo - OSM.ImportoPagato)
                    Formatter = Formatter.PadLeft(ColWidthDiario(7))
                    StrRigaFat += ClsB_Base.Global.ConvSSFixedLength(Formatter, ColWidthDiario(7))

                    objMOMgr.AddText(StrRigaFat, 1.5, y)
                    y += 0.4

                    ' The first printed row sets the currency. Any later row with a different
                    ' currency turns Val into "?", which then stays and suppresses the total.
                    If Val = "" Then Val = OSM.Valuta
                    If ClsB_Base.Global.Conv(Val, VariantType.String) <> ClsB_Base.Global.Conv(OSM.Valuta, VariantType.String) Then Val = "?"

                    ' nTot adds up the outstanding balance of every printed row, so negative
                    ' balances lower it.
                    nTot = nTot + OSM.Importo - OSM.ImportoPagato

                    OSM.Close()
                End If

            Next

            ' These boxes close the last page. Earlier pages had theirs drawn at the page break.
            objMOMgr.AddRect(1.5, nY, 19.5, nY + 0.4)
            objMOMgr.AddRect(1.5, nY + 0.5, 19.5, y)
            y += 0.5

            ' The total is printed only when it is positive and in a single currency. For example,
            ' balances 600 and -100 in EUR give "TOTALE NS. CREDITO 500.00 EUR", or "VS. CREDITO"
            ' for suppliers.
            If nTot > 0 And Val <> "?" Then
                Dim StrRig As String
                StrRig = "NS. CREDITO"
                If bPassive Then StrRig = "VS. CREDITO"

                Dim nTotStr As String
                nTotStr = ""
                nTotStr = String.Format("{0:n2}", nTot) + " " + Val

                objMOMgr.AddText(ClsB_Base.Global.Traduci("TOTALE " + StrRig, 98) + " " + nTotStr, 11, y, , , "Arial", , True)
                y += 1
            End If

            ' Customer statements end with either the standard two-line reminder and salutation or
            ' the configured note text. Supplier statements end with the salutation only.
            If Not bPassive Then
                If Gea.GetGBL_STAMPA_NOTEESTRATTOCONTO() = "" Then
                    objMOMgr.AddText(ClsB_Base.Global.Traduci("Favorite voler controllare pregandovi di effettuare il saldo alla scadenza. Qualora le partite sopra elencate ", 98), 1.5, y, , , "Arial")
                    y += 0.4
                    objMOMgr.AddText(ClsB_Base.Global.Traduci("fossero state nel frattempo liquidate, vogliate ritenere superato il presente estratto conto.", 98), 1.5, y, , , "Arial")
                    y += 1
                    objMOMgr.AddText("Cordiali Saluti", 11, y, , , "Arial")
                    y += 0.3
                    objMOMgr.AddText(ClsB_Base.Global.GetCOMPANY_NAME(), 11, y, , , "Arial")
                Else

                    Dim strRig As String
                    strRig = Gea.GetGBL_STAMPA_NOTEESTRATTOCONTO()

                    Dim nR As Integer
                    ' Each memo line is printed from 1 to nR. Past y=25 a new page starts at y=3,
                    ' without boxes or a repeated header.
                    nR = ClsB_Base.Global.NRigheCampoMemo(strRig)
                    Dim i As Integer
                    For i = 1 To nR
                        Dim StrRigaMemo As String
                        StrRigaMemo = ClsB_Base.Global.Conv(ClsB_Base.Global.RigaCampoMemo(strRig, i), VariantType.String)
                        objMOMgr.AddText(StrRigaMemo, 1.5, y, , , "Arial")
                        y += 0.4

                        If y > 25 Then
                            objMOMgr.AddAfterPage()
                            y = 3
                        End If
                    Next
                End If

            Else
                y += 0.6
                objMOMgr.AddText("Cordiali Saluti", 11, y, , , "Arial")
                y += 0.3
                objMOMgr.AddText(ClsB_Base.Global.GetCOMPANY_NAME(), 11, y, , , "Arial")
            End If
            ' The footer is always placed at y=27.5 in 8-point text on the current page, whatever
            ' the value of y.
            objMOMgr.AddText("Esente da bollo : iva addebitata in fattura. circ. minist. n. 431633 del 21/2/1975.", 1.5, 27.5, , , "Arial", 8)

        Catch ex As Exception
            Dim clsErr As New ClsB_Base.Errore
            ' A fixed message is reported, and the layout added before the failure is kept for
            ' printing.
            clsErr.ManagedInternalError("", "StampaEstrattoConto", 1, "Fallita Stampa effetti e generazione file CBI, consultare il file di log per maggior informazioni")
        End Try

        ' Printing runs whether or not the layout step raised an error.
        Stampa_DbClassEseguiStampa(objMOMgr, PDF, True, , bViewFile)

        Dim clsLog2 As ClsB_Base.Log
        ' After printing, a ClsB_Base.Log of type LProgrammazione is created whose text includes
        ' the account code.
        clsLog2 = New ClsB_Base.Log("Stampa Estratto Conto " + CodCliFor, ClsB_Base.Log.LogType.LProgrammazione)
    End Sub


#End Region

End Class
