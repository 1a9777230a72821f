' Prints an internal certificate of withholding-tax payments, one page per payee.
' Stampa_CertificatoRitenuteAcconto reads the rows of the supplied query and collects each payee's
' documents into a tab-separated, CRLF-terminated text buffer. When the payee changes it hands
' that buffer to Stampa_CertificatoRitenuteAcconto_Pagina. That method lays out the header, the
' two parties, the table and the total on the shared printer object. The last call sends the whole
' document to print; every earlier call only starts a new page.
Imports ClsB_Base
Imports LormeTo


Partial Public Class Contab_StampeElenchi
    Inherits DBClass

#Region "Certificato Ritenute Acconto"
    ''' <summary>
    ''' SELEZ is the query run by the reader. Rows are grouped only while consecutive rows share the
    ''' same TF_FORN, so a payee whose rows are not adjacent gets more than one page. Periodo is
    ''' printed into the certificate text as given.
    ''' </summary>
    Public Sub Stampa_CertificatoRitenuteAcconto(ByVal SELEZ As String, ByVal Periodo As String)
        Dim MsgApri As String = ""

        MsgApri = ""
        MsgApri &= "Il versamento delle ritenute d'acconto deve essere notificato tramite modulo CU." & vbCrLf
        MsgApri &= "Questa stampa può essere utilizzata solo per uso interno." & vbCrLf

        Dim objPrinter As Object
        ' The dialog shows MsgApri to the user; a Nothing result means no printer was obtained,
        ' and the method leaves before reading any data.
        objPrinter = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Graphic, False, "", True, "ASK", MsgApri, False)
        If objPrinter Is Nothing Then Exit Sub

        objPrinter.PDoc.DocumentName = "Stampa Certificato Ritenute Acconto"
        Dim DTR As DBReader = Nothing
        Try

            ' RagSocPred holds the payee currently being accumulated and EleFatt its rows; both
            ' start empty, so no page exists until the first row with a withholding.
            Dim RagSocPred As String
            RagSocPred = ""
            Dim EleFatt As String
            EleFatt = ""
            DTR = New DBReader(Nothing, Nothing, SELEZ, False, Nothing, True)
            While DTR.Read() = True
                Try
                    Dim TF_DATAFAT As Date
                    TF_DATAFAT = #1/1/1900#
                    Dim DaDTPAG As Date
                    ' The effective payment date is preferred; if it is earlier than 2000, the
                    ' invoice date TF_DATAFAT is used instead. This value becomes the first column
                    ' of the buffer.
                    DaDTPAG = Conv(DTR.FieldValue("SC_DATAEFFPAG"), VariantType.Date, "")
                    If DaDTPAG < #1/1/2000# Then DaDTPAG = Conv(DTR.FieldValue("TF_DATAFAT"), VariantType.Date, "")
                    TF_DATAFAT = DaDTPAG.AddMonths(1)
                    TF_DATAFAT = New Date(TF_DATAFAT.Year, TF_DATAFAT.Month, 15)
                    Dim DTDOCU As Date
                    DTDOCU = Conv(DTR.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                    Dim NumDOCU As String
                    NumDOCU = Conv(DTR.FieldValue("TF_TIPO_ES"), VariantType.String, "") + Conv(DTR.FieldValue("TF_NUMERO_ES"), VariantType.String, "")
                    Dim RITObj As Double
                    ' Credit notes turn the withholding negative so they reduce the payee's total,
                    ' while self-invoices are zeroed and therefore dropped by the test below.
                    RITObj = Conv(DTR.FieldValue("TF_RITACC"), VariantType.Double, "")
                    If Gea.IsNotaDiCredito(Conv(DTR.FieldValue("TF_TIPO"), VariantType.String, "")) Then
                        RITObj *= -1
                    End If
                    If Gea.IsAutoFatturaFromTipo(Conv(DTR.FieldValue("TF_TIPO"), VariantType.String, "")) Then
                        RITObj *= 0
                    End If
                    If RITObj <> 0 Then
                        Dim RagSoc As String
                        RagSoc = Conv(DTR.FieldValue("TF_FORN"), VariantType.String, "")
                        ' On a payee change the previous payee's page is printed first. On the
                        ' first qualifying row RagSocPred is still empty, so that call returns
                        ' without printing.
                        If Conv(RagSoc, VariantType.String, "") <> Conv(RagSocPred, VariantType.String, "") Then
                            Stampa_CertificatoRitenuteAcconto_Pagina(objPrinter, False, RagSocPred, EleFatt, Periodo)
                            RagSocPred = RagSoc : EleFatt = ""
                        End If
                        ' Each buffer line has seven tab-separated columns: payment date, document
                        ' date, document number (type followed by number), total (taxable plus
                        ' tax), taxable, tax and withholding. The page method reads them back by
                        ' these positions.
                        EleFatt &= Conv(DaDTPAG, VariantType.String, "") & vbTab
                        EleFatt &= Conv(DTDOCU, VariantType.String, "") & vbTab
                        EleFatt &= Conv(NumDOCU, VariantType.String, "") & vbTab
                        EleFatt &= String.Format(GetGBL_FORMAT_DOUBLE_S(), Conv(DTR.FieldValue("TF_IMPONVAL"), VariantType.Double, "") + Conv(DTR.FieldValue("TF_IMPOSVAL"), VariantType.Double, "")) & vbTab
                        EleFatt &= String.Format(GetGBL_FORMAT_DOUBLE_S(), Conv(DTR.FieldValue("TF_IMPONVAL"), VariantType.Double, "")) & vbTab
                        EleFatt &= String.Format(GetGBL_FORMAT_DOUBLE_S(), Conv(DTR.FieldValue("TF_IMPOSVAL"), VariantType.Double, "")) & vbTab
                        EleFatt &= String.Format(GetGBL_FORMAT_DOUBLE_S(), Conv(RITObj, VariantType.Double, "")) & vbCrLf
                    End If
                Catch ex As Exception
                End Try
            End While
            DTR.Close() : DTR = Nothing

            ' Passing True makes this final page trigger the actual print. If no row qualified,
            ' CodForn is empty, the page method exits at once and nothing is printed.
            Stampa_CertificatoRitenuteAcconto_Pagina(objPrinter, True, RagSocPred, EleFatt, Periodo)

            If Conv(RagSocPred, VariantType.String, "") = "" Then
                Messaggio("Nessuna registrazione trovata", "", True, False, False)
            End If

        Catch ex As Exception
            Dim E As New Errore
            E.ManagedInternalError("", "Stampa Certificato Rit.Acconto", 1, "Fallita Stampa Certificato Ritenute Acconto, consultare il file di log per maggior informazioni", Nothing, False)
        Finally
            If DTR IsNot Nothing Then DTR.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Printer is the document shared across all calls, and each call appends to it. Positions
    ''' passed to AddText are x then y, in the printer's units.
    ''' </summary>
    Private Sub Stampa_CertificatoRitenuteAcconto_Pagina(ByVal Printer As ClsB_Base.Printer,
                                                         ByVal bUltimaPagina As Boolean,
                                               ByVal CodForn As String, ByVal EleFatt As String, ByVal Periodo As String)
        ' An empty payee means there is nothing to print. The method returns before the
        ' print/new-page step at its end.
        If Conv(CodForn, VariantType.String, "") = "" Then Exit Sub

        Try

            Printer.AddText("Certificazione dei compensi assoggettati a ritenuta d’acconto", 1.5, 1, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText("(art.25 D.P.R.29 settembre 1973, n.600)", 1.5, 1.4, 0, 0, "Arial", 0, False, False, Nothing, Nothing)

            Dim A As Anag = Gea.GetAnag(CodForn)

            Dim sIndir As String : sIndir = A.DatiAnag.IndirizzoPerBuste()

            Printer.AddText("Sostituto d'imposta", 1.5, 5.5, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText(GetCOMPANY_NAME, 1.5, 6, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText("", 1.5, 6.3, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText(GetCOMPANY_ADDRESS, 1.5, 6.7, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText("", 1.5, 7, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText(GetCOMPANY_CAP & " " & GetCOMPANY_CITY, 1.5, 7.4, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText("P.IVA " & GetCOMPANY_PIVA, 1.5, 7.8, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText("Cod.Fisc. " & GetCOMPANY_CFISC, 1.5, 8.2, 0, 0, "Arial", 0, False, False, Nothing, Nothing)

            Printer.AddText("Percipiente", 11, 5.5, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText(RigaCampoMemo(sIndir, 1), 11, 6, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText(RigaCampoMemo(sIndir, 2), 11, 6.3, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText(RigaCampoMemo(sIndir, 3), 11, 6.7, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText(RigaCampoMemo(sIndir, 4), 11, 7, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText(RigaCampoMemo(sIndir, 5), 11, 7.4, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText("P.IVA " + Conv(A.PartitaIva, VariantType.String, ""), 11, 7.8, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText("Cod.Fisc. " + Conv(A.CodFiscale, VariantType.String, ""), 11, 8.2, 0, 0, "Arial", 0, False, False, Nothing, Nothing)

            Printer.AddText("Per gli adempimenti previsti dall’art.25 D.P.R 29 settembre 1973 n.600 e successive modifiche si attesta ", 1.5, 10, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText("che al percipiente su indicato sono stati corrisposti nel corso del periodo ", 1.5, 10.4, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText(Periodo & " i seguenti compensi assoggettati a ritenuta d’acconto", 1.5, 10.8, 0, 0, "Arial", 0, False, False, Nothing, Nothing)

            '-----------------
            Dim TotRit As Double = 0
            Dim PosTop As Single = 12
            Dim PosTopRett As Single = PosTop

            ' Column widths in characters are read from index 1 to 6; index 0 is never used.
            Dim PPV() As Integer = {14, 14, 10, 13, 13, 13, 13}

            Dim RIGAH As String = ""
            RIGAH &= ConvSSFixedLength("Num.Doc.", PPV(1), False)
            RIGAH &= ConvSSFixedLength("Data Doc.", PPV(2), False)
            RIGAH &= ConvSSFixedLength("  Tot.Fattura", PPV(3), False)
            RIGAH &= ConvSSFixedLength("   Imponibile", PPV(4), False)
            RIGAH &= ConvSSFixedLength("      Imposta", PPV(5), False)
            RIGAH &= ConvSSFixedLength(" Tot.Rit.Acc.", PPV(6), False)
            Printer.AddText(RIGAH, 1.5, PosTop, 0, 0, "", 0, False, False, Nothing, Nothing)
            PosTop += 0.5

            ' Each line of the buffer becomes one table row. Buffer column 1 (payment date) is not
            ' printed, and columns 3 and 2 are printed in that order, giving number then date.
            Dim NR As Integer = NRigheCampoMemo(EleFatt)
            For riga As Integer = 1 To NR

                Dim RIGAUMI As String = ""

                RIGAUMI &= ConvSSFixedLength(Conv(CampoMemoRigaColonna(EleFatt, riga, 3, vbTab), VariantType.String, ""), PPV(1), False)
                RIGAUMI &= ConvSSFixedLength(Conv(CampoMemoRigaColonna(EleFatt, riga, 2, vbTab), VariantType.String, ""), PPV(2), False)

                Dim cell As String = ""
                ' The value is already a string formatted by GetGBL_FORMAT_DOUBLE_S, so the "n2"
                ' specifier has no effect here. PadLeft right-aligns the text within the column
                ' width.
                cell = String.Format("{0:n2}", Conv(CampoMemoRigaColonna(EleFatt, riga, 4, vbTab), VariantType.String, ""))
                cell = cell.PadLeft(PPV(3))
                RIGAUMI &= ConvSSFixedLength(cell, PPV(3), False)

                cell = String.Format("{0:n2}", Conv(CampoMemoRigaColonna(EleFatt, riga, 5, vbTab), VariantType.String, ""))
                cell = cell.PadLeft(PPV(4))
                RIGAUMI &= ConvSSFixedLength(cell, PPV(4), False)

                cell = String.Format("{0:n2}", Conv(CampoMemoRigaColonna(EleFatt, riga, 6, vbTab), VariantType.String, ""))
                cell = cell.PadLeft(PPV(5))
                RIGAUMI &= ConvSSFixedLength(cell, PPV(5), False)

                cell = String.Format("{0:n2}", Conv(CampoMemoRigaColonna(EleFatt, riga, 7, vbTab), VariantType.String, ""))
                cell = cell.PadLeft(PPV(6))
                RIGAUMI &= ConvSSFixedLength(cell, PPV(6), False)

                ' The total is rebuilt by converting the formatted withholding text back to
                ' Double, so it depends on that text parsing under the same number format.
                TotRit += Conv(CampoMemoRigaColonna(EleFatt, riga, 7, vbTab), VariantType.Double, "")

                Printer.AddText(RIGAUMI, 1.5, PosTop, 0, 0, "", 0, False, False, Nothing, Nothing)

                PosTop += 0.4
            Next

            ' The first rectangle frames the header line and the second the data rows. For
            ' example, with three rows the header sits at 12, the rows at 12.5, 12.9 and 13.3, and
            ' PosTop ends at 13.7, so the body box spans 12.5 to 13.7 and the closing text starts
            ' at 14.2.
            Printer.AddRect(1.5, PosTopRett, 19.5, PosTopRett + 0.4, Nothing, Nothing)
            Printer.AddRect(1.5, PosTopRett + 0.5, 19.5, PosTop, Nothing, Nothing)

            Dim SResto As String = String.Format("{0:n2}", TotRit)

            PosTop += 0.5
            Printer.AddText("Si specifica che la ritenuta d’acconto di " + Gea.GetGBL_EURO() + " " & SResto & " è stata versata ", 1.5, PosTop, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            PosTop += 0.4
            Printer.AddText("nei termini di legge. ", 1.5, PosTop, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            PosTop += 0.6
            Printer.AddText("Cordiali Saluti", 11, PosTop, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            PosTop += 0.3
            Printer.AddText(GetCOMPANY_NAME(), 11, PosTop, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            '-----------------

        Catch ex As Exception

            Dim E As New Errore
            E.ManagedInternalError("", "Stampa Certificato Rit.Acconto", 1, "Fallita Stampa effetti e generazione file CBI, consultare il file di log per maggior informazioni", Nothing, False)
        End Try

        ' Only the final call executes the print. Every other call adds a page break so the next
        ' payee starts on a fresh page.
        If bUltimaPagina = True Then
            Stampa_DbClassEseguiStampa(Printer, False, True, False, True)
        Else
            Printer.AddAfterPage(False)
        End If

    End Sub
#End Region

End Class
