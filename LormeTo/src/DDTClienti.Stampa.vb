' Builds a plain-text summary of a customer delivery note and prints the note through the base
' document's Print routine, optionally archiving the result as a PDF. Report_DatiDDT writes header
' lines and one line per row, and adds each row's unit amount times its quantity to a total.
' StampaPDF_OnTheFly fills the customer fields from an optional Anag, applies default descriptions
' and then calls Stampa as a test print. Stampa saves the document on its first real print,
' chooses the print module, updates the progressive table, prints, and then either uploads the
' print buffer by FTP (web) or stores a PDF in the GED folder and registers it. The value of
' sModuloStampa on entry is restored at the end of Stampa, so the module chosen there lasts only
' for that call.
Imports ClsB_Base
Imports LormeTo.Documenti

Imports LormeTo.SQLMaster
Imports System.Xml.Serialization
Partial Public Class DDTClienti
    Inherits Documenti

    'RIGA DDT

    Public Function Report_DatiDDT() As String
        ' ***** Dati Documento *****
        Dim obj_cr As String = [Global].TrovaCRLF
        Dim obj_Dati_Documento As String = ""
        ' Every line ends with the separator returned by TrovaCRLF, and each value passes through
        ' Conv before concatenation.
        obj_Dati_Documento += "Numero ......... : " + [Global].Conv(Num_Es.Numero) + " " + [Global].Conv(Num_Es.Serie) + obj_cr
        obj_Dati_Documento += "Data ........... : " + [Global].Conv(Num_Es.Data) + obj_cr
        obj_Dati_Documento += "Cliente ........ : " + [Global].Conv(DatiAnagSped.RagSoc) + " - Codice " + [Global].Conv(CliForFat) + obj_cr
        obj_Dati_Documento += "Rif.Cliente .... : " + [Global].Conv(VsRif) + obj_cr
        ' The payment text is read from TA_PAGAM by matching TA_COD to Pagam, and the raw code
        ' follows it.
        obj_Dati_Documento += "Pagamento ...... : " + [Global].Conv(DBFunct.ReadRecordDescription("TA_PAGAM", "TA_DESCRI", "TA_COD", Pagam)) + " - Codice " + [Global].Conv(Pagam) + obj_cr

        obj_Dati_Documento += obj_cr
        obj_Dati_Documento += "Elenco Articoli  :" + obj_cr
        Dim TotaleDDTImporto As Double = 0
        Dim obj_DDT_Riga As DDTCliente_Riga
        For Each obj_DDT_Riga In Me.DDTCliente_Righe
            ' The unit amount comes from CalcolaImporto with quantity 1 and is then scaled by the
            ' row quantity, e.g. a unit of 2.5 with quantity 4 adds 10 to the total.
            Dim importoUnitario As Double = Gea.CalcolaImporto(obj_DDT_Riga.Prodotto.Pre, 1)
            TotaleDDTImporto += importoUnitario * obj_DDT_Riga.Prodotto.Qta.Qta
            obj_Dati_Documento += "-" + [Global].Conv(obj_DDT_Riga.Prodotto.Qta.UnMis)
            obj_Dati_Documento += " " + [Global].Conv(obj_DDT_Riga.Prodotto.Qta.Qta)
            obj_Dati_Documento += " " + [Global].Conv(obj_DDT_Riga.Prodotto.DescrArt)
            obj_Dati_Documento += "(" + [Global].Conv(obj_DDT_Riga.Prodotto.Art)
            ' The article code and variant are joined with no separator inside the parentheses.
            obj_Dati_Documento += "" + [Global].Conv(obj_DDT_Riga.Prodotto.Var) + ")"

            obj_Dati_Documento += " - Importo unitario " + [Global].Conv(importoUnitario)
            obj_Dati_Documento += " " + [Global].Conv(Valuta) + obj_cr

        Next

        ' The total uses the same currency Valuta that is printed on each row.
        obj_Dati_Documento += "Totale DDT .. : " + [Global].Conv(TotaleDDTImporto) + " " + [Global].Conv(Valuta) + obj_cr


        Return obj_Dati_Documento
    End Function

    Public Sub StampaPDF_OnTheFly(Optional ClsAnag_Ext As Anag = Nothing)

        Dim varCodice As String = ""
        ' With no Anag or an empty code, "_____" is used, and the same code is set as both billing
        ' and destination customer.
        If ClsAnag_Ext IsNot Nothing Then varCodice = [Global].Conv(ClsAnag_Ext.CodDestinatarioFatturaPA)
        If varCodice = "" Then varCodice = "_____"
        Me.CliForFat = varCodice
        Me.CliForDest = varCodice
        Me.CambioCliForFat(varCodice, False)
        Me.CambioCliForDest(varCodice)
        ' DatiAnagSped is replaced only when an Anag is passed.
        If ClsAnag_Ext IsNot Nothing Then Me.DatiAnagSped = ClsAnag_Ext.DatiAnag

        ' These Gea fields are shared state and keep these values after the call returns.
        Gea.W_ClsAnag = ClsAnag_Ext
        Gea.W_CODAnag = varCodice

        Me.Valorizza()

        ' The defaults apply only when Valorizza left the descriptions empty.
        If TipoDocumento_Desc = "" Then TipoDocumento_Desc = "DOC.di TRASP."
        If Pagam_Desc = "" Then
            Pagam = Gea.GetGBL_PAGAM_COMECONVENUTO
            Pagam_Desc = "COME CONVENUTO"
        End If

        ' IgnoreLinkTableMaster is forced to False just for the print and then restored, so the
        ' caller's setting survives.
        Dim bkpIgnoreLinkTableMaster As Boolean = IgnoreLinkTableMaster
        IgnoreLinkTableMaster = False
        ' StampaDiProva True skips marking as printed, saving, the progressive table and
        ' validation.
        Me.Stampa(, True)
        IgnoreLinkTableMaster = bkpIgnoreLinkTableMaster

    End Sub

    Private Sub GetNomeModuloStampa()

        Try
            ' When the warehouse causal has a non-empty module or document type, it overrides the
            ' defaults; any exception is swallowed and printing goes on with the defaults.
            Dim obj_CaMag As CausaleMagazzino = Gea.GetCausaleMagazzino(Me.Causale)
            If [Global].Conv(obj_CaMag.Modulo, VariantType.String, "") <> "" Then
                Me.sModuloStampa = [Global].Conv(obj_CaMag.Modulo, VariantType.String, "")
            End If
            If [Global].Conv(obj_CaMag.TipoDocumento, VariantType.String, "") <> "" Then

                Me.TipoDocumento_Desc = [Global].Conv(obj_CaMag.TipoDocumento, VariantType.String, "")

            End If

        Catch ex As Exception

        End Try

    End Sub

    Public Sub Stampa(Optional ByVal TipoStampa As String = "", Optional ByVal StampaDiProva As Boolean = False)

        Dim osModuloStampa As String = Me.sModuloStampa
        If StampaDiProva = False Then
            ' Only the first real print marks DocumentoStampato and saves; later prints skip the
            ' save.
            If DocumentoStampato = False Then
                Me.DocumentoStampato = True
                Me.Salva(True, , , , , True)

            End If
        End If

        ' The defaults are reset on every call; an explicit TipoStampa wins, otherwise the causal
        ' decides.
        Me.sModuloStampa = "DDT"
        TipoDocumento_Desc = "DOC.di TRASP."

        If TipoStampa <> "" Then
            Me.sModuloStampa = TipoStampa
            If Me.sModuloStampa = "INTERVENTI" Then
                TipoDocumento_Desc = "INT.TECNICO"
            End If
            If Me.sModuloStampa = "LISTAPRELIEVO" Then
                TipoDocumento_Desc = "LISTA PRELIEVO"
            End If
        Else
            Me.GetNomeModuloStampa()
        End If
        Me.Valorizza()
        If StampaDiProva = True Then
        Else
            ' The progressive key is "BS" with no series, or "C" plus the series, e.g. series "A"
            ' gives "CA"; the year of the document date and its number go with it.
            Dim varSerie As String = "BS"
            If Num_Es.Serie <> "" Then
                varSerie = "C" & Num_Es.Serie
            End If

            'GetProgressivo
            Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", varSerie, True, Year(Num_Es.Data), Num_Es.Numero)
            Me.Salva_ValidaClasse()
            ' A validation error is only shown, and printing continues.
            If ValidateError <> "" Then
                [Global].Messaggio(ValidateError)
            End If

        End If

        Me.Signature_LoadAndSave()
        MyBase.Print(Me.sModuloStampa, Me.Table_Details_Righe, DDTCliente_Righe)
        If [Global].IsWebProject() = True Then

            ' On the web, the in-memory print is uploaded only when a remote FTP folder is
            ' configured, and no GED record is saved.
            If PrintDocument_Buffer IsNot Nothing Then
                If [Global].Conv(Gea.GetGEA_APPL_FTP_GED_REMOTEFOLDER()) <> "" Then
                    'come leggere le credenziali FTP 
                    Dim obj_ftp As New FtpCommand(Gea.GetGEA_APPL_FTP_USERNAME(), Gea.GetGEA_APPL_FTP_PASSWORD())
                    Dim obj_Doc As New GED_Documenti(GetGEDKey(), Me)
                    Dim varNomeFile_NoPath As String = ClsB_Base.IO.IOPathGetLastNode(obj_Doc.GetFileName(), "\")

                    obj_ftp.UploadByte(PrintDocument_Buffer, Gea.GetGEA_APPL_FTP_GED_REMOTEFOLDER() & "/" & varNomeFile_NoPath)
                End If
            End If

        Else

            If Gea.GetGBL_GED() = True Then
                ' A configured but missing folder only shows a message; an empty folder path goes
                ' to the archiving branch.
                If Gea.GEA_APPL_GED_FOLDER <> "" And ClsB_Base.IO.IOPathExist(Gea.GEA_APPL_GED_FOLDER) = False Then
                    Dim varMsg As String = [Global].Traduci("Cartella non trovata") + " : " + [Global].Conv(Gea.GEA_APPL_GED_FOLDER)
                    [Global].Messaggio(varMsg)
                Else
                    Dim obj_Doc As New GED_Documenti(GetGEDKey(), Me)
                    ' When the current print already went to an existing PDF file, that file is
                    ' copied to the GED file name.
                    If PrinterOffice_PDF = True And ClsB_Base.IO.IOExist(PrinterOffice_FileName) = True Then
                        ClsB_Base.IO.IOFileCopy(PrinterOffice_FileName, obj_Doc.GetFileName(), True)
                    Else
                        'SE STAMPA CORRENTE NON è IN PDF 
                        'STAMPO IN PDF E POI LO APRO E LO RISTAMPO CON LA STAMPANTE SCELTA
                        Dim obj_bkpPrinterOffice_filename = PrinterOffice_FileName
                        Dim obj_bkpPrinterOffice = PrinterOffice
                        Dim obj_bkpPrinterOffice_StampaMultipla = PrinterOffice_StampaMultipla

                        ' Otherwise the note is printed again as PDF into the GED file name;
                        ' GBL_GED is off during that recursive call so it does not archive again,
                        ' and the printer settings are restored afterwards.
                        Dim obj_stampa As New ClsB_Base.PrinterDoc(ClsB_Base.Printer.TypePrint.PDF, False)
                        obj_stampa.ViewFile = False
                        Me.SetPrinterOffice(obj_stampa, ,
                                            obj_Doc.GetFileName())

                        Gea.GBL_GED = False
                        Me.Stampa(TipoStampa, StampaDiProva)
                        Gea.GBL_GED = True

                        PrinterOffice_FileName = obj_bkpPrinterOffice_filename
                        PrinterOffice = obj_bkpPrinterOffice
                        PrinterOffice_StampaMultipla = obj_bkpPrinterOffice_StampaMultipla

                    End If

                    ' The GED record gets the document number and billing customer, is marked
                    ' active and is saved.
                    obj_Doc.NumDoc = Num_Es
                    obj_Doc.CliFor = CliForFat
                    obj_Doc.Attivo = True
                    obj_Doc.Note = ""
                    obj_Doc.Salva(True)

                    If [Global].Conv(Gea.GetGEA_APPL_FTP_GED_REMOTEFOLDER()) <> "" Then

                        'come leggere le credenziali FTP 
                        Dim obj_ftp As New FtpCommand(Gea.GetGEA_APPL_FTP_USERNAME(), Gea.GetGEA_APPL_FTP_PASSWORD())

                        Dim varNomeFile_NoPath As String = ClsB_Base.IO.IOPathGetLastNode(obj_Doc.GetFileName(), "\")
                        ' The file keeps its name, taken as the last part after a backslash, in
                        ' the remote folder.
                        obj_ftp.Upload(obj_Doc.GetFileName(), Gea.GetGEA_APPL_FTP_GED_REMOTEFOLDER() & "/" & varNomeFile_NoPath)
                    End If
                End If

            End If

        End If

        Me.sModuloStampa = osModuloStampa

    End Sub


End Class
