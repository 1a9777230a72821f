' Deletes and prints customer invoices as part of the partial FatturaClienti class. Elimina checks
' the premium licence and whether the record can be updated, removes the rows, rolls back the
' numbering progressive and refreshes the due-date totals. CambioTipoDocumento loads the per-type
' flags (series, stock, accounting, schedules, print module). Those flags steer Stampa, which
' InviaEmail and StampaPDF_OnTheFly both call with different arguments. When archiving to GED
' needs a PDF, Stampa calls itself again with the printer switched to PDF.
Imports ClsB_Base
Imports System.Windows
Imports DorroVo
Imports ClsB_BaseUC

Partial Public Class FatturaClienti
    Inherits Documenti

    '****************************************
    '* Collezioni
    '****************************************


    '****************************************************************************
    '*  ELIMINA
    '****************************************************************************
    Public Function Elimina(ByVal NumInp As Long, Optional ByVal NoVerify As Boolean = False, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        ' Validation state is reset first so that errors left by an earlier operation are not
        ' reported as this deletion's errors.
        ValidateOnError = False
        ValidateError = ""

        '*****************************************************************
        '* Premium
        '*****************************************************************
        If Not GeaPRM.IsPremiumVersion(False, , "FatturaClienti_Elimina") Then
            '* Cliente non Premium
            ErroreValidazione("Funzioni Premium non Attive" + vbNewLine + vbNewLine + "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno")
            ' Without the premium licence, the vendor service page is opened and 213 is returned,
            ' the same code used when the record is not updatable.
            [Global].ExecuteWinCmd([Global].VENDOR_SITE_SERVICES & "#ASSANN")
            Return 213
        End If

        '**************************************************************************
        '* Attenzione, queste istruzioni vanno prima dell'inizializzazione e della
        '* verifica HOLD
        '**************************************************************************
        If Not IsUpdatable(NoVerify) Then
            '* ATTENZIONE, EMETTERE UN ERRORE, MAI UN MESSAGGIO
            Return 213
        End If
        '****************************
        '* Iizializzazione
        '****************************
        Call Elimina_Start(LabelValidate)

        ' The number is stored before the checks below, because Numero, the row deletion and the
        ' due-date refresh all read W_Numero.
        W_Numero = NumInp

        '****************************************
        '* Stampata ?
        '****************************************
        If Stampata Then
            '* Non può eliminare, è in stampa ...
            DBCLASS_ULTERR = ErrInt.DbDeleteFailed
            ' A printed document is refused before any change is made, so nothing needs undoing on
            ' this path.
            ErroreValidazione("Cancellazione impossibile. Il documento risulta stampato e non sarà possibile eliminarlo se prima non si esegua 'Annulla Stampa'")
            Return DBClassErrore(DBCLASS_ULTERR)
        End If

        ' A document that was printed before is made temporary first. Any error is merged into
        ' DBCLASS_ULTERR by SommaErrore rather than stopping the deletion.
        If OldStampata Then
            '* ERRORI
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Me.RendiTemporanea())
        End If

        ' Callers can keep the rows by passing DeleteDetails = False. The errors from the row
        ' deletion are accumulated with the earlier ones.
        If DeleteDetails Then
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Me.DeleteFattureCliente_Righe(W_Numero))
        End If


        '* SEGNALO CHE CANCELLATO
        DBCLASS_ULTERR = Elimina_Stop(DBCLASS_ULTERR)

        ' The progressive is rolled back only when every step so far left DBCLASS_ULTERR at zero.
        If DBCLASS_ULTERR = 0 Then
            '*****************************************
            '*
            '* Siamo riusciti a eliminare il documento
            '* provvedo a gestire il progressivo
            '*
            '*****************************************
            If Num_Es.Ext = "" Then
                ' XTD is the progressive key and follows the same rule Stampa uses when it
                ' advances the counter. With no series it is "FS"; with series "A" it becomes
                ' "GA".
                Dim XTD As String

                XTD = "FS"
                If Num_Es.Serie <> "" Then
                    XTD = "G" + Num_Es.Serie
                End If

                '--> Se cancello un documento senza cancellare anche il relativo
                '--> estensivo devo liberare il progressivo
                Call EliminaDoc_RiportaIndietroProgressivo(XTD, Num_Es.Anno, Num_Es.Numero)
            End If
        End If

        ' Due-date totals are recomputed for the deleted number only after a clean deletion.
        If DBCLASS_ULTERR = 0 Then
            Gea.Set_TotaliScadenze(True, W_Numero)
        End If

        ' Zero means success. Otherwise the value is whatever Elimina_Stop produced from the
        ' accumulated errors.
        Return DBCLASS_ULTERR

    End Function
    '****************************************************************************
    '*	PROPRIETÀ
    '* NOTE  LE PROPRIETà DEVONO ESSERE valorizzate DOPO setConnessione E PRIMA DI Leggi
    '****************************************************************************
    Public ReadOnly Property Numero As Long
        Get
            ' Holds the number last assigned by Elimina or elsewhere in the class.
            Return W_Numero
        End Get
    End Property
    ''' <summary>
    ''' Reports bMovMag, which CambioTipoDocumento forces to False for credit notes even if the type
    ''' table says otherwise.
    ''' </summary>
    Public ReadOnly Property MagazzinoDaMovimentare As Boolean
        Get
            Return bMovMag
        End Get
    End Property

    '****************************************************************************
    '* CAMBIO TIPO DOCUMENTO
    '****************************************************************************
    Public Sub CambioTipoDocumento(ByVal CodTipoDoc As String)
        ' CLS holds the document-type record whose fields set every flag below.
        Dim CLS As TipoFatture

        CLS = Gea.GetTipoFat(CodTipoDoc)

        ' Every field goes through Conv with a default, so missing type values become empty
        ' strings or False instead of failing.
        TipoDocumento = Conv(CodTipoDoc, VariantType.String, "")
        TipoDocumento_Desc = Conv(CLS.Descri, VariantType.String, "")
        Num_Es.Serie = Conv(CLS.Serie, VariantType.String, "")
        '*****************************************
        '* Serie
        '*****************************************
        If SalvaTipoDocumentoDaReadTable = TipoDocumento Then
            ' If the code matches the type read from the table, the series read with the record is
            ' kept, so reloading the same type does not overwrite a stored series.
            Num_Es.Serie = SalvaSerieDaReadTable
        End If

        '*****************************************
        '* Fattura
        '*****************************************
        bNoteCredito = Conv(CLS.NOTACREDITO, VariantType.Boolean, "")

        ' Stock movement comes from the type record and is then cleared for credit notes whatever
        ' MOVMAG says.
        bMovMag = Conv(CLS.MOVMAG, VariantType.Boolean, "")
        If Gea.IsNotaDiCredito(TipoDocumento) Then
            '* MOVMAG lo considreamo sempre FALSE per le note Credito
            bMovMag = False
        End If
        bMovCont = Conv(CLS.MOVCONT, VariantType.Boolean, "")

        ' Self-invoices never write due dates, regardless of NO_SCADENZE.
        bNonScrivereScadenze = Conv(CLS.NO_SCADENZE, VariantType.Boolean, "")
        If IsAutoFattura() Then bNonScrivereScadenze = True

        ' This sets the default print module. Stampa may replace it temporarily through
        ' TipoStampa.
        sModuloStampa = Conv(CLS.Modulo, VariantType.String, "")

        '****************************************************
        '* Salvtaggio
        '****************************************************
        OldTipoDocumento = TipoDocumento
    End Sub

    ''' <summary>
    ''' Prints a document that has no stored customer, using the recipient code of the optional
    ''' external record.
    ''' </summary>
    Public Sub StampaPDF_OnTheFly(Optional ByVal ClsAnag_Ext As Anag = Nothing)
        Dim CodAnag As String

        ' When there is no external record, or its recipient code is empty, the placeholder
        ' "_____" is used so the customer fields are never blank.
        CodAnag = ""
        If ClsAnag_Ext IsNot Nothing Then CodAnag = Conv(ClsAnag_Ext.CodDestinatarioFatturaPA, VariantType.String)
        If CodAnag = "" Then CodAnag = "_____"
        ' Both the invoicing and the destination customer get the same code before the change
        ' handlers run.
        CliForFat = CodAnag
        CliForDest = CodAnag
        Call CambioCliForFat(CodAnag)
        Call CambioCliForDest(CodAnag)
        If ClsAnag_Ext IsNot Nothing Then DatiAnagSped = ClsAnag_Ext.DatiAnag
        Gea.W_ClsAnag = ClsAnag_Ext
        Gea.W_CODAnag = CodAnag

        ' Valorizza recomputes the totals before the missing labels below are filled.
        Call Valorizza()

        ' Blank labels get fallbacks: "FATTURA" for the type, and the global as-agreed payment
        ' with the description "COME CONVENUTO".
        If TipoDocumento_Desc = "" Then
            TipoDocumento_Desc = "FATTURA"
        End If
        If Pagam_Desc = "" Then
            Pagam = Gea.GetGBL_PAGAM_COMECONVENUTO()
            Pagam_Desc = "COME CONVENUTO"
        End If

        '* Ripristino su vecchio flgo per tentare la stampa ONTHEFLY non considerando il file modello standard ma l'ultimo linkato
        '* NOTA: non so quali side-effects può portare questa riga nella stessa transazione!!!!
        Dim H As Boolean
        ' H keeps the current flag so it can be restored after the print.
        H = IgnoreLinkTableMaster
        IgnoreLinkTableMaster = False

        ' Calls Stampa as a trial, on-the-fly print, so the document is not marked printed, no
        ' progressive is advanced and no GED archiving happens.
        Call Stampa("", True, True)

        IgnoreLinkTableMaster = H
    End Sub
    '****************************************************************************
    '* STAMPA
    '* TipoStampa Fa riferimento al campo TA_TIPFAT.FATELETT, per scrivere degli
    '* appositi moduli di stampa
    '****************************************************************************
    Public Sub Stampa(Optional ByVal TipoStampa As String = "", Optional ByVal StampaDiProva As Boolean = False, Optional ByVal StampaOnTheFly As Boolean = False)
        ' The print module is saved so any TipoStampa override lasts only for this call and is
        ' restored at the end.
        Dim MemoModuloStampa As String

        MemoModuloStampa = sModuloStampa

        ' Users who cannot see sale prices get a message and nothing is printed or saved.
        If Not Gea.VisualizzaPrezziVendita Then
            [Global].Messaggio("Utente non abilitato a questa operazione")
            Return
        End If

        ' For receipts the rows are dumped to XML and the method returns without printing. For
        ' number 57 the file is the GED prefix plus "SC_57.XML" in the SCONTRINI archive.
        If TipoDocumento = Gea.GetGBL_TIPOFATTURA_SCONTRINO Then
            '* FONDAMENTALE PER LA STAMPA DOPO CHE LO SCONTRINO è STATO ELIMINATO
            Dim SQL As String
            Dim CLS As DBMaster

            SQL = "SELECT * FROM " + Table_Details_Righe
            SQL = SQL + " WHERE DF_NUMERO = " + CSQL(W_Numero, ConvSQL.None)
            CLS = New DBMaster(Nothing, Nothing, SQL)
            CLS.WriteXML([Global].GetPath_Archivio("SCONTRINI") + "\" + Gea.GED_AddPref2FileName() + "SC_" + Conv(W_Numero, VariantType.String) + ".XML")
            CLS.Close()
            CLS = Nothing

            ' The receipt is marked printed and saved, and the method returns before any print
            ' module or progressive handling.
            DocumentoStampato = True
            Call Salva()
            Return
        End If

        ' A real print marks the document printed once and saves it. Trial prints leave the flag
        ' untouched.
        If Not StampaDiProva Then
            If Not DocumentoStampato Then
                DocumentoStampato = True
                Call Salva()
            End If
        End If

        ' An explicit TipoStampa replaces the module. "CONAI" also changes TipoDocumento_Desc,
        ' which is not restored afterwards.
        If TipoStampa <> "" Then
            sModuloStampa = TipoStampa
            If sModuloStampa = "CONAI" Then
                TipoDocumento_Desc = [Global].Traduci("CONTRIB.CONAI")
            End If
        End If

        '*****************************************************************
        '* Rivaloriizo per bilanciarmi un'eventuale spesa trasporto equità
        '*****************************************************************
        Call Valorizza()

        '*******************************************************************
        '* SE LA FATTURA è ACCOMPAGNATORIA NON METTO IL DEST LEGALE
        '*******************************************************************
        If sModuloStampa = "FATTACC" And sAnag_SedeLegale = "*_*_* DONTPRINT *_*_*" Then
            ' For accompanying invoices, a registered-office value equal to the DONTPRINT marker
            ' is replaced with the invoice heading address.
            sAnag_SedeLegale = sAnag_IntFattura
        End If
        If sModuloStampa = "FATTACC" Then
            ' The sale causal is also pushed into PrintCollectionValue under the key "CAUSALE" so
            ' the print layout can read it.
            Causale_Desc = "VENDITA"
            PrintCollectionValue.Add(Causale_Desc, "CAUSALE")
        End If

        ' Only a real, non-on-the-fly print writes the progressive.
        If StampaDiProva Then
            '* Non incremento nulla, il progressivo è già stato aggiornato 
            '* Durante il passaggio secco
        ElseIf StampaOnTheFly Then
            '* PASSAGGIO SECCO
        Else
            Dim T1 As Boolean
            Dim XTD As String

            T1 = True

            ' XTD follows the same rule as in Elimina: "FS", or "G" followed by the series.
            XTD = "FS"
            If Num_Es.Serie <> "" Then
                XTD = "G" + Num_Es.Serie
            End If

            '------------------------------------------------------
            Call Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", XTD, True, Year(Num_Es.Data), Num_Es.Numero)

            ' Validation errors found after the write are only shown as a message and do not stop
            ' the print.
            Call Salva_ValidaClasse()
            If ValidateError <> "" Then
                [Global].Messaggio(ValidateError)
            End If
        End If

        '*****************************************************************
        '* Provvedimento momentaneo
        '*****************************************************************

        Call Signature_LoadAndSave()


        '*****************************************************************
        '* Printing with Base
        '*****************************************************************
        Call Print(sModuloStampa, Me.Table_Details_Righe, Me.FattureCliente_Righe)


        '* Pubblicazione
        '* Facciamo GED solo se viene richiesta la stampa e non una stampa di prova
        If Not StampaDiProva Then
            ' Web projects upload the in-memory print buffer to the FTP GED folder, and only when
            ' both the buffer and the remote folder are present.
            If [Global].IsWebProject Then
                If PrintDocument_Buffer IsNot Nothing Then
                    If Conv(Gea.GetGEA_APPL_FTP_GED_REMOTEFOLDER(), VariantType.String, "") <> "" Then
                        Dim Ftp As FtpCommand
                        Dim GED As GED_Documenti
                        Dim GEDFileName As String

                        Ftp = New FtpCommand(Gea.GetGEA_APPL_FTP_USERNAME(), Gea.GetGEA_APPL_FTP_PASSWORD())

                        GED = New GED_Documenti(GetGEDKey(), Me)
                        GEDFileName = IOPathGetLastNode(GED.GetFileName(), "\")
                        Ftp.UploadByte(PrintDocument_Buffer, Gea.GetGEA_APPL_FTP_GED_REMOTEFOLDER() + "/" + GEDFileName)
                    End If
                End If

            Else
                ' Desktop archiving runs only when GED is enabled, and shows a message if a
                ' configured GED folder is missing.
                If Gea.GetGBL_GED() Then

                    If Gea.GEA_APPL_GED_FOLDER <> "" And Not IOPathExist(Gea.GEA_APPL_GED_FOLDER) Then
                        [Global].Messaggio([Global].Traduci("Cartella non trovata") + " : " + Gea.GEA_APPL_GED_FOLDER)
                    Else
                        Dim GED As GED_Documenti

                        GED = New GED_Documenti(GetGEDKey(), Me)
                        ' If the print already went to an existing PDF file, that file is copied
                        ' into the GED path. Otherwise a second PDF print is produced.
                        If PrinterOffice_PDF And IOExist(PrinterOffice_FileName) Then
                            Call IOFileCopy(PrinterOffice_FileName, GED.GetFileName(), True)
                        Else
                            Dim OldPrinterOffice_FileName As String
                            Dim OldPrinterOffice As Object
                            Dim OldPrinterOffice_StampaMultipla As Boolean
                            Dim PDF As PrinterDoc

                            ' The current printer settings are saved because SetPrinterOffice
                            ' redirects output to the GED file name.
                            OldPrinterOffice_FileName = PrinterOffice_FileName
                            OldPrinterOffice = PrinterOffice
                            OldPrinterOffice_StampaMultipla = PrinterOffice_StampaMultipla

                            PDF = New PrinterDoc(Printer.TypePrint.PDF, False)
                            PDF.ViewFile = False
                            Call SetPrinterOffice(PDF, False, GED.GetFileName())

                            ' The nested Stampa call uses the default arguments, so it runs as a
                            ' full non-trial print. Gea.GBL_GED is cleared around it and then set
                            ' to True rather than to its previous value.
                            Gea.GBL_GED = False
                            Call Stampa(, , )
                            Gea.GBL_GED = True

                            ' The saved printer settings are put back so later prints do not keep
                            ' writing to the GED PDF.
                            PrinterOffice_FileName = OldPrinterOffice_FileName
                            PrinterOffice = OldPrinterOffice
                            PrinterOffice_StampaMultipla = OldPrinterOffice_StampaMultipla
                        End If
                        '... Salvataggio dell'archivio
                        GED.NumDoc = Num_Es
                        ' The GED record is saved with the document number, the invoicing
                        ' customer, active state and an empty note.
                        GED.CliFor = CliForFat
                        GED.Attivo = True
                        GED.Note = ""
                        Call GED.Salva()

                        If Conv(Gea.GetGEA_APPL_FTP_GED_REMOTEFOLDER(), VariantType.String, "") <> "" Then
                            Dim Ftp As FtpCommand
                            Dim GEDFileName As String
                            '* PUSH GED FILE REPOSITORY
                            Ftp = New FtpCommand(Gea.GetGEA_APPL_FTP_USERNAME(), Gea.GetGEA_APPL_FTP_PASSWORD())
                            GEDFileName = IOPathGetLastNode(GED.GetFileName(), "\")
                            ' When a remote folder is configured, the archived file is also pushed
                            ' by FTP under its last path segment.
                            Ftp.Upload(GED.GetFileName(), Gea.GetGEA_APPL_FTP_GED_REMOTEFOLDER() + "/" + GEDFileName)
                        End If
                    End If
                End If
            End If
        End If

        ' This restores the module that was replaced by TipoStampa on every path that reaches
        ' printing.
        sModuloStampa = MemoModuloStampa


    End Sub


    '****************************************************************************
    '* InviaEmail
    '****************************************************************************
    Public Sub InviaEmail(ByVal IndirizzoEmail As String)
        Dim I As String = ""
        Dim T As String

        ' The subject is the type description, " N. ", then series, number and extension joined
        ' with no separator. Series "A" and number 12 give "FATTURA N. A12".
        I = I & [Global].Conv(TipoDocumento_Desc + " N. " + [Global].Conv(Num_Es.Serie, VariantType.String, "") + [Global].Conv(Num_Es.Numero, VariantType.String, "") + [Global].Conv(Num_Es.Ext, VariantType.String, ""), VariantType.String, "")
        I = I + " del " + [Global].ConvDS(Num_Es.Data)

        ' The body comes from the global email note. When that note is empty, a translated
        ' greeting with the company name is used.
        T = Gea.GetGBL_NOTEEMAIL()
        If T = "" Then
            T = [Global].Traduci("Inviamo in allegato quanto in oggetto") + vbNewLine
            T = T + vbNewLine + [Global].Traduci("Cordiali Saluti") + vbNewLine + [Global].GetCOMPANY_NAME()
        End If

        Dim C3 As New PrinterDoc

        ' Sends the output to the address with the subject and body built above.
        Call SetPrinterOffice(C3, False, , , IndirizzoEmail, I, T)

        ' The email is sent through a normal, non-trial Stampa call, so it also marks the document
        ' printed and advances the progressive.
        Call Stampa()

    End Sub


End Class
