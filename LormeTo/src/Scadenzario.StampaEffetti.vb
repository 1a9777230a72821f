' Presents a batch of due items to a bank. For each row of the given DataTable it loads the
' matching Scadenzario record, marks it presented and saves it, prints three report lines and a
' blank line, and adds a disposition to a DistintaCBI built for the chosen mode. Header checks and
' per-row checks collect messages in Errori during the loop. After the report and totals are
' printed, any collected message blocks file generation and is shown instead. Otherwise the
' desktop path writes the CBI file, plus the SEPA file for BO and RI, while the web path writes
' only the CBI file, and only when asked for it.
Option Explicit On
Imports System
Imports System.Collections
Imports System.String
Imports System.Data
Imports System.Math
Imports ClsB_Base
Imports ClsB_Base.Funzioni

Partial Public Class Scadenzario
  Inherits DBClass

    Public Sub Effetti_StampaEffetti(ByVal DT As DataTable, ByVal Modalita As String, ByVal ContoCorrente As String _
                                         , Optional ByVal PDF As Boolean = False _
                                         , Optional ByVal PDF_FileName As String = "" _
                                         , Optional ByVal TipoEstr_WebProject As String = "")
        ' Only the four accepted modes continue. Any other value shows a message and returns
        ' before a printer is requested or any record is touched.
        Select Case Modalita
            Case "RB", "RI", "BO", "MV"
            Case Else
                Messaggio("Tipo Disposizione non gestita")
                Exit Sub
        End Select
        Dim Errori As New ArrayList
        Dim ListaRecordCBI As New ArrayList
        Dim Dist As New DistintaCBI(Modalita)
        Dim CC As ContoCorrente = GetContoCorrente(ContoCorrente)
        Dim Tesoreria As String = ""
        ' Holds bank, branch and IBAN of the sending account, as in "Banca Sportello (IBAN)". It
        ' is used only in the printed document name.
        Tesoreria = Tesoreria + Conv(CC.CC.Banca, VariantType.String) + " "
        Tesoreria = Tesoreria + Conv(CC.CC.Sportello, VariantType.String) + " ("
        Tesoreria = Tesoreria + Conv(CC.CC.IBAN, VariantType.String) + ")"
        Dim Message As String = ""
        Message = Message + Traduci("Si stanno per presentare tutti gli effetti sul conto", GlobalLanguage.tedesco) + " "
        Message = Message + ContoCorrente + " " + vbCrLf
        Message = Message + Traduci("Verificare i valori contenuti nella stampa prima di generare il file CBI", GlobalLanguage.tedesco) + vbCrLf

        ' If the printer or confirmation step returns Nothing, the method exits before the loop,
        ' so no item is marked presented.
        Dim P As Object = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.documento, PDF, PDF_FileName, True, "ASK", Message)
        If P Is Nothing Then Exit Sub
        P.PDoc.DocumentName = Traduci("Stampa Effetti Presentati", GlobalLanguage.tedesco) + " (" + Modalita + ")  - " + Tesoreria

        Try
            ' Column widths for Scadenza, Num.Doc., Data Doc., recipient, bank and amount. Each
            ' printed row is 12+11+12+35+50 characters, then a space, then 12 more: 133 in all.
            Dim dim_comp() As Integer = {12, 11, 12, 35, 50, 12}
            Dim rig As String = ""
            rig = rig + ConvSSFixedLength(Traduci("Scadenza", GlobalLanguage.tedesco), dim_comp(0))
            rig = rig + ConvSSFixedLength(Traduci("Num.Doc.", GlobalLanguage.tedesco), dim_comp(1))
            rig = rig + ConvSSFixedLength(Traduci("Data Doc.", GlobalLanguage.tedesco), dim_comp(2))
            rig = rig + ConvSSFixedLength(Traduci("Destinatario", GlobalLanguage.tedesco) + " - " + Traduci("Partita IVA", GlobalLanguage.tedesco), dim_comp(3))
            rig = rig + ConvSSFixedLength(Traduci("Banca Appoggio", GlobalLanguage.tedesco), dim_comp(4))
            rig = rig + " " + ConvSSFixedLength(Traduci("Importo", GlobalLanguage.tedesco), dim_comp(5))
            P.AddRow(rig, Printer.TypeOfRow.Header)
            Dim TotImp As Double = 0
            Dim TotDisp As Integer = 0
            Dist.CUCMittente = GetGBL_CUC_CBI()
            Dist.SiaMittente = GetGBL_CODSIA()
            Dist.IBANMittente = CC.CC.IBAN
            Dist.SEPA_IdMittente = GetGBL_SEPA_IdMittente()
            ' The SIA/CUC error is raised only when both codes are empty and the mode is BO,
            ' because the RB, RI and MV branches are left empty.
            If Conv(GetGBL_CUC_CBI(), VariantType.String, "") = "" And Conv(GetGBL_CODSIA(), VariantType.String, "") = "" Then
                If Modalita = "RB" Or Modalita = "RI" Then
                ElseIf Modalita = "MV" Then
                Else
                    Errori.Add("Dati Testata : Manca Codice SIA / CUC SEPA")
                End If
            End If
            If Conv(CC.CC.IBAN, VariantType.String, "") = "" Then
                Errori.Add("Dati Testata : Manca Codice IBAN Mittente")
            End If
            If Modalita = "RI" Then
                If Conv(GetGBL_SEPA_IdMittente(), VariantType.String, "") = "" Then
                    Errori.Add("Dati Testata : Manca Codice Identificativo dell'azienda presso SEPA")
                End If
            End If
            Dim num_dis As Integer = 0
            ' num_dis counts every DataTable row, including rows whose item is not found. Error
            ' labels "Disp.N" therefore give the 1-based row position in DT.
            For Each ROW As DataRow In DT.Rows
                num_dis = num_dis + 1
                Dim Key As New Scadenzario_Chiave
                Key = Key.GetKeyDefaultValue
                Dim Scadenza As Scadenzario
                ' If a conversion fails, the rest of the key keeps its default values and the item
                ' is still looked up. Such a key usually finds no record and the row is skipped.
                Try
                    Key.Tipo = GEA_TipoScadenze.Attive
                    If Modalita = "BO" Then Key.Tipo = GEA_TipoScadenze.Passive
                    Try
                        ' When SC_TIPO is "1", the key becomes passive in any mode. A missing
                        ' column or a failed comparison is ignored and the earlier choice stays.
                        If ROW("SC_TIPO") = "1" Then Key.Tipo = GEA_TipoScadenze.Passive
                    Catch
                    End Try
                    Key.CliFor = Conv(ROW("SC_CLIFOR"), VariantType.String)
                    Key.DataScad = Conv(ROW("SC_DATASCAD"), VariantType.Date)
                    Try
                        Key.TipoDoc = Conv(ROW("SC_TIPODOC"), VariantType.String)
                    Catch ex As Exception
                        Key.TipoDoc = ""
                    End Try
                    Key.NumDoc = Conv(ROW("SC_NUMDOC"), VariantType.Long)
                    Key.DataDoc = Conv(ROW("SC_DATADOC"), VariantType.Date)
                Catch ex As Exception
                End Try
                Scadenza = New Scadenzario(Key)
                If Scadenza.Exist Then
                    ' The presented flag is saved at once, before the row's checks run. It
                    ' therefore stays set even when the batch later ends with errors and no files.
                    Scadenza.Presentato = True
                    Scadenza.Salva(True)
                    Dim ANa As Anag = GetAnag(Key.CliFor)
                    Dim PartitaIVA As String = ANa.PartitaIva
                    If Conv(PartitaIVA, VariantType.String) = "" Then PartitaIVA = ANa.CodFiscale
                    rig = ""
                    rig = rig + ConvSSFixedLength(Conv(Key.DataScad, VariantType.String), dim_comp(0))
                    rig = rig + ConvSSFixedLength(Key.TipoDoc + Conv(Key.NumDoc, VariantType.String), dim_comp(1))
                    rig = rig + ConvSSFixedLength(Conv(Key.DataDoc, VariantType.String), dim_comp(2))
                    ' The company name is cut to 35-13=22 characters, followed by "-" and the VAT
                    ' number, then the whole is fitted to 35. This line prints ANa.PartitaIva
                    ' directly, so the tax-code fallback in PartitaIVA reaches only the
                    ' disposition.
                    rig = rig + ConvSSFixedLength(ConvSSFixedLength(ANa.DatiAnag.RagSoc, dim_comp(3) - 13) + "-" + Conv(ANa.PartitaIva, VariantType.String), dim_comp(3))
                    rig = rig + ConvSSFixedLength(Scadenza.BANCAAPP.Banca, dim_comp(4))
                    ' The first detail line shows the currency in the amount column. The amount
                    ' itself goes on the second line.
                    rig = rig + " " + ConvSSFixedLength(Scadenza.Valuta, dim_comp(5))
                    P.AddRow(rig)
                    rig = ""
                    rig = rig + ConvSSFixedLength("", dim_comp(0))
                    rig = rig + ConvSSFixedLength("", dim_comp(1))
                    rig = rig + ConvSSFixedLength("", dim_comp(2))
                    rig = rig + ConvSSFixedLength(Conv(ANa.DatiAnag.Indi, VariantType.String) + " " + Conv(ANa.DatiAnag.Indi2, VariantType.String), dim_comp(3))
                    rig = rig + ConvSSFixedLength("Iban:" + Scadenza.BANCAAPP.IBAN, dim_comp(4))
                    ' The amount is formatted with two decimals using the current culture's
                    ' separators, then padded on the left to 12 so totals line up. For example,
                    ' 1234.5 becomes "1,234.50" under an English culture, then gets four leading
                    ' spaces.
                    Dim vl_str As String = String.Format("{0:n2}", Scadenza.Importo)
                    vl_str = vl_str.PadLeft(dim_comp(5))
                    rig = rig + " " + ConvSSFixedLength(vl_str, dim_comp(5))
                    P.AddRow(rig)
                    rig = ""
                    rig = rig + ConvSSFixedLength("", dim_comp(0))
                    rig = rig + ConvSSFixedLength("", dim_comp(1))
                    rig = rig + ConvSSFixedLength("", dim_comp(2))
                    rig = rig + ConvSSFixedLength(Conv(ANa.DatiAnag.Zip, VariantType.String) + " " + Conv(ANa.DatiAnag.Com, VariantType.String) + " (" + Conv(ANa.DatiAnag.Prov, VariantType.String) + ")", dim_comp(3))
                    ' Stored Abi, Cab and account number are cleared first, so the third line
                    ' shows only what GetAbiCabCC_FromIBAN sets from the IBAN.
                    Scadenza.BANCAAPP.Abi = ""
                    Scadenza.BANCAAPP.Cab = ""
                    Scadenza.BANCAAPP.NumCC = ""
                    Scadenza.BANCAAPP.GetAbiCabCC_FromIBAN()
                    ' This test uses the item's own Modalita, not the batch mode, to choose
                    ' between the MAV code and the BIC/Abi/Cab line.
                    If Scadenza.Modalita = "MV" Then
                        rig = rig + ConvSSFixedLength("Cod.MAV:" + Scadenza.CodiceMAV, dim_comp(4))
                    Else
                        rig = rig + ConvSSFixedLength("BIC:" + Scadenza.BANCAAPP.BIC + _
                                                " - Abi:" + Scadenza.BANCAAPP.Abi + " - Cab:" + Scadenza.BANCAAPP.Cab + _
                                                " - CC:" + Scadenza.BANCAAPP.NumCC, dim_comp(4))
                    End If
                    rig = rig + " " + ConvSSFixedLength("", dim_comp(5))
                    P.AddRow(rig)
                    P.AddRow("")
                    TotImp = TotImp + Scadenza.Importo
                    TotDisp = TotDisp + 1
                    ' Builds the payment reason. For TipoDoc "F", NumDoc 15 and a document date,
                    ' it gives "Rif.Doc.N.F15 del <date>", then adds CIG and CUP from the linked
                    ' invoice when they are present.
                    Dim CausaleDoc As String = "Rif.Doc.N." + Key.TipoDoc + Conv(Key.NumDoc, VariantType.String)
                    CausaleDoc = CausaleDoc + " del " + Conv(Key.DataDoc, VariantType.String)
                    Dim Fatt As FatturaClienti = New FatturaClienti(Scadenza.RifFatt)
                    If Fatt.FPA_CodiceCIG <> "" Then
                        CausaleDoc = CausaleDoc + " CIG:" + Conv(Fatt.FPA_CodiceCIG, VariantType.String)
                    End If
                    If Fatt.FPA_CodiceCUP <> "" Then
                        CausaleDoc = CausaleDoc + " CUP:" + Conv(Fatt.FPA_CodiceCUP, VariantType.String)
                    End If
                    If Conv(Scadenza.DescriPagam, VariantType.String) <> "" Then
                        CausaleDoc = CausaleDoc + " (" + Conv(Scadenza.DescriPagam, VariantType.String) + ")"
                        ' With no document number and a payment description present, the whole
                        ' reason is replaced by the description plus the note text from
                        ' RigaCampoMemo. The reference, CIG and CUP are dropped.
                        If Conv(Key.NumDoc, VariantType.Long) = 0 Then
                            CausaleDoc = Conv(Scadenza.DescriPagam, VariantType.String) + " " + RigaCampoMemo(Conv(Scadenza.Note, VariantType.String), 1)
                        End If
                    End If
                    Dim AddAnag As String = ""
                    AddAnag = Conv(ANa.DatiAnag.Zip, VariantType.String) + " "
                    AddAnag = AddAnag + Conv(ANa.DatiAnag.Com, VariantType.String)
                    If Conv(ANa.DatiAnag.Prov, VariantType.String) <> "" Then
                        AddAnag = AddAnag + " (" + Conv(ANa.DatiAnag.Prov, VariantType.String) + ")"
                    End If
                    ' The MV mode does not need a recipient IBAN, so that check is skipped only
                    ' there.
                    If Modalita <> "MV" Then
                        If Conv(Scadenza.BANCAAPP.IBAN, VariantType.String) = "" Then Errori.Add("Disp." + CStr(num_dis) + " : Manca Codice IBAN Destinatario")
                    End If
                    If Conv(ANa.DatiAnag.RagSoc, VariantType.String) = "" Then Errori.Add("Disp." + CStr(num_dis) + " : Manca Ragione Sociale Destinatario")
                    If Conv(ANa.DatiAnag.Indi, VariantType.String) = "" Then Errori.Add("Disp." + CStr(num_dis) + " : Manca Indirizzo Destinatario")
                    If Conv(AddAnag, VariantType.String) = "" Then Errori.Add("Disp." + CStr(num_dis) + " : Manca Comune Destinatario")
                    If Conv(CausaleDoc, VariantType.String) = "" Then Errori.Add("Disp." + CStr(num_dis) + " : Manca Causale")
                    ' CodiceMAV is not declared in this method. It is overwritten for every found
                    ' item and keeps the last value after the loop.
                    CodiceMAV = Conv(Scadenza.CodiceMAV, VariantType.String)
                    Select Case Modalita
                        Case "RI"
                            If Conv(ANa.SEPA_IdMandato, VariantType.String) = "" Then Errori.Add("Disp." + CStr(num_dis) + " : Manca Id Mandato per Incassi su canali SEPA")
                        Case "MV"
                            If Conv(CodiceMAV, VariantType.String) = "" Then
                                Errori.Add("Disp." + CStr(num_dis) + " : Manca Codice Mav")
                            Else
                                Dim DistMav As New DistintaCBI("MV")
                                ' The MAV code is checked against the current amount using a
                                ' separate DistintaCBI. A failed check only adds an error, which
                                ' blocks file creation for the whole batch.
                                If DistMav.VerificaCodiceMav(CodiceMAV, Scadenza.Importo) = False Then
                                    Errori.Add("Disp." + CStr(num_dis) + " : Il codice MAV potrebbe essere errato. Se è stato cambiato l'importo il codice MAV deve essere riassegnato. Per bypassare questo controllo inserire '*NOVERCODMAV*' in 'Altre Info' nel Profilo")
                                End If
                            End If
                    End Select
                    ' Every found item is added to the distinta even when errors were recorded for
                    ' it. Errors only decide later whether files are generated.
                    Dist.AggiungiDisposizione(Key.DataScad, Scadenza.Importo, Scadenza.BANCAAPP.IBAN _
                                              , Scadenza.BANCAAPP.BIC, Scadenza.Valuta, Scadenza.BANCAAPP.Banca _
                                              , ANa.DatiAnag.RagSoc, ANa.DatiAnag.RagSoc2, ANa.DatiAnag.Indi _
                                              , AddAnag, CausaleDoc, PartitaIVA, Key.CliFor _
                                              , ANa.DatiAnag.Zip, ANa.DatiAnag.Com, ANa.DatiAnag.Prov, ANa.DatiAnag.Naz _
                                              , ANa.SEPA_IdMandato, ANa.SEPA_DataMandato, CodiceMAV)
                    ' Only RI produces a CSV record: eight semicolon-terminated fields, the
                    ' seventh always empty. Any failure while building it is ignored, and the item
                    ' stays in the distinta.
                    Try
                        Select Case Modalita
                            Case "RI"
                                Dim r_str As String = ""
                                r_str = r_str + Conv(ANa.DatiAnag.RagSoc, VariantType.String) + ";"
                                r_str = r_str + Conv(Scadenza.BANCAAPP.IBAN, VariantType.String) + ";"
                                r_str = r_str + Conv(Scadenza.Importo, VariantType.String) + ";"
                                r_str = r_str + Conv(Key.DataScad, VariantType.String) + ";"
                                r_str = r_str + Conv(ANa.SEPA_IdMandato, VariantType.String) + ";"
                                r_str = r_str + Conv(ANa.SEPA_DataMandato, VariantType.String) + ";"
                                r_str = r_str + Conv("", VariantType.String) + ";"
                                r_str = r_str + Conv(CausaleDoc, VariantType.String) + ";"
                                ListaRecordCBI.Add(r_str)
                            Case "MV"
                        End Select
                    Catch

                    End Try
                End If
                ' Close runs for every row, whether or not the item was found.
                Scadenza.Close()
            Next
            ' --- TOTALE -----------------------------------------------------
            rig = ""
            rig = rig + ConvSSFixedLength("", dim_comp(0))
            rig = rig + ConvSSFixedLength("", dim_comp(1))
            rig = rig + ConvSSFixedLength("", dim_comp(2))
            rig = rig + ConvSSFixedLength("", dim_comp(3))
            ' TotDisp counts only items that were found and printed, so it can be lower than the
            ' number of DataTable rows.
            rig = rig + ConvSSFixedLength(Traduci("TOTALE", GlobalLanguage.tedesco) + " : " + CStr(TotDisp), dim_comp(4))
            Dim vl_str2 As String = String.Format("{0:n2}", TotImp)
            vl_str2 = vl_str2.PadLeft(dim_comp(5))
            rig = rig + " " + ConvSSFixedLength(vl_str2, dim_comp(5))
            P.AddRow(rig, Printer.TypeOfRow.Detail)
            Try
                If ListaRecordCBI.Count > 0 Then
                    If Not IsWebProject() Then
                        ' The file name takes five IBAN characters starting at position 6, plus
                        ' the current date and time. Example: "CSV_RI_xxxxx_<date>_<time>.CSV" in
                        ' the export folder.
                        Dim NomeFileExp As String = GetPath_Export("") + "\CSV_" + Conv(Modalita, VariantType.String) + "_" + Mid(Conv(CC.CC.IBAN, VariantType.String), 6, 5) + "_" + ConvD_AAMMGG(Now) + "_" + ConvD_OOMMSS(Now) + ".CSV"
                        ' The CSV is written before the error check. It is produced even when
                        ' Errori later blocks the CBI/SEPA files, and a write failure is ignored.
                        ClsB_Base.IO.IOWriteTextFile(NomeFileExp, ListaRecordCBI, False)
                    End If
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Any failure in the loop is reported here and added to Errori, so the partial list is
            ' still printed but no files are generated from a partial batch.
            Errori.Add(ex.Message)
            Dim E As New Errore
            E.ManagedInternalError("", "StampaEffetti", ErrInt.Generic, "Fallita Stampa effetti e generazione file CBI, consultare il file di log per maggior informazioni")
        End Try
        ' Printing happens even after a caught exception. On the web with no extraction type, the
        ' method prints and returns without showing errors or generating files.
        If Not IsWebProject() Then
            Stampa_DbClassEseguiStampa(P, PDF)
        Else
            If TipoEstr_WebProject = "" Then
                Stampa_DbClassEseguiStampa(P, PDF)
                Exit Sub
            End If
        End If
        ' ---------------------------------------------------------------------------
        ' Stampa Errori Trovati
        ' ---------------------------------------------------------------------------
        If Errori.Count > 0 Then
            ' A single error anywhere in the batch stops all CBI/SEPA file generation. All
            ' collected messages are shown together, one per line.
            Dim msg As String = "Files CBI/SEPA non creati : " + vbCrLf
            For Each s As String In Errori
                msg = msg + s + vbCrLf
            Next
            Messaggio(msg)
        Else
            If Not IsWebProject() Then
                Select Case Modalita
                    Case "RB", "BO", "RI", "MV"
                        ' All four modes produce the CBI file. BO also produces the SEPA payments
                        ' file and RI the SEPA collections file, and only from the accumulated
                        ' distinta.
                        Dist.GeneraFileCBI()
                End Select
                Select Case Modalita
                    Case "BO"
                        Dist.GeneraFilePagamentiSEPA()
                End Select
                Select Case Modalita
                    Case "RI"
                        Dist.GeneraFileIncassiSEPA()
                End Select
                Messaggio("Files CBI/SEPA creati nella cartella" + vbCrLf + GetPath_Export(""))
            Else
                ' On the web, only the CBI file can be produced, and only when the extraction type
                ' is "CBI". No confirmation message is shown.
                If TipoEstr_WebProject = "CBI" Then Dist.GeneraFileCBI()
            End If
        End If
    End Sub

End Class
