' Handles the detail rows and printing of a customer order. It builds the SQL select items for a
' row's amount and remaining quantity, and it loads, saves and deletes the rows filtered on the
' order number. Printing runs from Stampa through Valorizza to the base Print. When GED archiving
' is on, Stampa then archives a PDF, registers it and can upload it by FTP. The members share
' W_Numero, the OrdiniCliente_Righe collection and sModuloStampa, and Valorizza loads the rows
' first if the collection is empty. The production helpers and CreaNuovoDocumento rebuild
' OrdiniCliente_Righe in place.
Imports ClsB_Base
Imports System.Web


Partial Public Class OrdineClienti
    Inherits Documenti

    Public Function CreaStringaImporto() As String
        Dim sImporto As String = "(DO_QTA * DO_PREZZO)"
        ' Each step wraps the whole expression built so far, so discounts compound. For qty 2,
        ' price 50, SC1 10, SC2 5 and SC3 0 the value goes 100, 90, 85.5, 85.5, not 100 less 15%.
        ' The SQL text roughly doubles at each step.
        sImporto = sImporto & " - (" & sImporto & ") * DO_SC1 / 100"
        sImporto = sImporto & " - (" & sImporto & ") * DO_SC2 / 100"
        sImporto = sImporto & " - (" & sImporto & ") * DO_SC3 / 100"

        ' Rounding to 2 decimals is added only for Access-like or SQL Server-like databases. Other
        ' backends get the unrounded value.
        If DBFunct.GetTipo_IsAccessLike Or DBFunct.GetTipo_IsSQLServerLike Then
            sImporto = "(Round(" & sImporto & ", 2)) "
        End If
        ' The result includes its alias, so it can only be used as a SELECT list item, not inside
        ' a WHERE or an expression.
        sImporto = sImporto & " AS IMPORTO"
        Return sImporto
    End Function

    Public Function CreaStringaQtaRim() As String
        ' Plain difference of ordered and delivered quantity, which goes negative if DO_QTACONS
        ' exceeds DO_QTA.
        Return "(DO_QTA - DO_QTACONS) AS QTARIM" 'NO accesso qta omaggi
    End Function

    ''' <summary>
    ''' A NumInp of 0 keeps the current W_Numero. With the default "*" all row-table columns are
    ''' read and IgnoreLinkTableDetails is cleared, while a custom field list leaves that flag as it
    ''' was. Rows come back ordered by DO_PROGR into OrdiniCliente_Righe.
    ''' </summary>
    Public Sub LoadOrdiniCliente_Righe(Optional ByVal NumInp As Long = 0, Optional ByVal EleCampi As String = "*")
        If NumInp <> 0 Then W_Numero = NumInp
        If EleCampi = "*" Then
            EleCampi = Table_Details_Righe & ".* "
            IgnoreLinkTableDetails = False
        End If

        Dim strSQLEle As String = ""
        strSQLEle = strSQLEle & "SELECT " & EleCampi & " " & ComponiFromJoinOrdiniCliente_Righe() &
            " WHERE DO_NUMERO = " & DBFunct.CSQL(W_Numero, ConvSQL.Should) & " ORDER BY DO_PROGR"
        MyBase.ReadTableDetails(strSQLEle, OrdiniCliente_Righe, OrdiniCliente_Riga_Current, Table_Details_Righe)
    End Sub
    ''' <summary>
    ''' Defaults to a filter on the order number. A non-empty WhereClause is returned verbatim and
    ''' must therefore carry its own WHERE keyword.
    ''' </summary>
    Private Function WhereOrdiniCliente_Righe() As String
        If WhereClause = "" Then
            Return "WHERE DO_NUMERO = " & DBFunct.CSQL(Numero, ConvSQL.Should)
        Else
            Return WhereClause
        End If
    End Function
    ''' <summary>
    ''' The base class always gets the row table joined to the master table, while
    ''' LoadOrdiniCliente_Righe asks for the row table alone.
    ''' </summary>
    Public Overrides Function ComponiFromJoin_Details(ByVal StruttDetail As Object) As String
        Return ComponiFromJoinOrdiniCliente_Righe(True)
    End Function
    Public Function ComponiFromJoinOrdiniCliente_Righe(Optional ByVal JoinMasterTable As Boolean = False) As String
        Dim strFrom = Table_Details_Righe
        ' Rows link to the master through DO_NUMERO = TO_NUMERO.
        If JoinMasterTable Then strFrom = DBFunct.DBCreaJoin(strFrom, Table, Table_Details_Righe & ".DO_NUMERO = " & Table & ".TO_NUMERO")
        strFrom = "FROM " & strFrom
        Return strFrom
    End Function
    ''' <summary>
    ''' Removes the rows matched by WhereOrdiniCliente_Righe and returns the result of the base
    ''' DeleteRecordsDetails. A NumInp of 0 keeps the current number.
    ''' </summary>
    Private Function DeleteOrdiniCliente_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp <> 0 Then W_Numero = NumInp
        DeleteOrdiniCliente_Righe = MyBase.DeleteRecordsDetails(Table_Details_Righe, WhereOrdiniCliente_Righe(), "Dettagli non eliminati")
    End Function
    ''' <summary>
    ''' Passes the fixed key fields to the base writer: DO_NUMERO takes Numero and DO_PROGR takes
    ''' the marker string "*PROGR*", which WriteRecordsDetails handles. The rows are written under
    ''' the same where clause used for deletion.
    ''' </summary>
    Public Function SaveOrdiniCliente_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp <> 0 Then W_Numero = NumInp
        Dim Campi As New Collection
        Dim campo As New Cls_ListFields
        campo.FieldName = "DO_NUMERO"
        campo.FieldObject = Numero
        Campi.Add(campo)
        campo.FieldName = "DO_PROGR"
        campo.FieldObject = "*PROGR*"
        Campi.Add(campo)
        Return MyBase.WriteRecordsDetails(OrdiniCliente_Righe, OrdiniCliente_Riga_Current, Campi, Table_Details_Righe, WhereOrdiniCliente_Righe())
    End Function

    ''' <summary>
    ''' Any failure in looking up or converting the order type falls back to the description
    ''' "Ordine" and the print module "ORDINE".
    ''' </summary>
    Private Sub GetTipoDocumento_Desc()
        Try
            Dim STipo As TipoOrdine = GetTipoOrd(TipoDocumento)
            TipoDocumento_Desc = Conv(STipo.Descri, VariantType.String)
            sModuloStampa = Conv(STipo.Modulo, VariantType.String)
        Catch ex As Exception
            TipoDocumento_Desc = "Ordine"
            sModuloStampa = "ORDINE"
        End Try
    End Sub

    ''' <summary>
    ''' Copies the Word template to the DOCUMENTI archive under the GED file name and fills it
    ''' through the base Print with a replace structure. It then writes WordCollReplaceText into the
    ''' .docx by reflection and opens the file.
    ''' </summary>
    Public Sub GeneraFileDoc(ByVal FileDocTemplate As String)

        Dim NomeCliente As String = Conv(W_Numero, VariantType.String)
        Dim FileDoc As String = GetPath_Archivio("DOCUMENTI") + "\" + GetGEDNomeFile()
        ' Replace is case-sensitive, so only an uppercase ".PDF" extension becomes ".DOCX".
        FileDoc = FileDoc.Replace(".PDF", ".DOCX")
        IOFileCopy(FileDocTemplate, FileDoc, True)

        Dim StrutturaReplace As New OFFICE_WORD_ReplaceText

        Valorizza()

        MyBase.Print(sModuloStampa, Table_Details_Righe, OrdiniCliente_Righe, StrutturaReplace)

        Reflection.Word_DocX_ReplaceTextAndSave(FileDoc, WordCollReplaceText)

        ExecuteWinCmd(FileDoc)

    End Sub


    ''' <summary>
    ''' Uses the external Anag's CodDestinatarioFatturaPA as both the billing and the destination
    ''' code, with "_____" as the placeholder when there is none. It then prints with default type
    ''' and payment texts.
    ''' </summary>
    Public Sub StampaPDF_OnTheFly(Optional ClsAnag_Ext As Anag = Nothing)
        Dim wCliForDest As String = ""
        If ClsAnag_Ext IsNot Nothing Then wCliForDest = Conv(ClsAnag_Ext.CodDestinatarioFatturaPA, VariantType.String)
        If wCliForDest = "" Then wCliForDest = "_____"
        CliForFat = wCliForDest
        CliForDest = wCliForDest
        CambioCliForFat(wCliForDest)
        CambioCliForDest(wCliForDest)
        If ClsAnag_Ext IsNot Nothing Then DatiAnagSped = ClsAnag_Ext.DatiAnag 'Valorizzazione dati destinatario
        W_ClsAnag = ClsAnag_Ext
        W_CODAnag = wCliForDest
        Valorizza()
        If TipoDocumento_Desc = "" Then TipoDocumento_Desc = "Ordine"
        ' With no payment description, the payment is forced to the "come convenuto" code and
        ' text.
        If Pagam_Desc = "" Then Pagam = GetGBL_PAGAM_COMECONVENUTO() : Pagam_Desc = "COME CONVENUTO"
        Dim OldIgnoreLinkTableMaster As Boolean = IgnoreLinkTableMaster 'se deve eseguire una stampa del db corrente e chiudere l'oggetto Cls_Gea ci vuole questa
        IgnoreLinkTableMaster = False                                   'se deve eseguire una stampa del db corrente e chiudere l'oggetto Cls_Gea ci vuole questa
        Stampa()
        IgnoreLinkTableMaster = OldIgnoreLinkTableMaster                'se deve eseguire una stampa del db corrente e chiudere l'oggetto Cls_Gea ci vuole questa
    End Sub

    ''' <summary>
    ''' sModuloStampa is saved here and restored at the end, so TipoStampa overrides the module for
    ''' this call only. "ORDINE" is used when no module is set.
    ''' </summary>
    Public Sub Stampa(Optional ByVal TipoStampa As String = "", Optional ByVal wStampaSenzaPrezzi As Boolean = False)
        Dim TmpsModuloStampa As String = sModuloStampa
        If TipoStampa <> "" Then sModuloStampa = TipoStampa
        If sModuloStampa = "" Then sModuloStampa = "ORDINE"
        sStampaSenzaPrezzi = wStampaSenzaPrezzi
        Valorizza()
        Signature_LoadAndSave()

        MyBase.Print(sModuloStampa, Table_Details_Righe, OrdiniCliente_Righe)

        ' For web projects the in-memory print buffer is uploaded only when it exists and a remote
        ' GED folder is configured.
        If IsWebProject() Then
            If PrintDocument_Buffer Is Nothing = False Then
                If Conv(GetGEA_APPL_FTP_GED_REMOTEFOLDER) <> "" Then
                    Dim FTPCmd As New FtpCommand(GetGEA_APPL_FTP_USERNAME, GetGEA_APPL_FTP_PASSWORD)
                    Dim Doc As New GED_Documenti(GetGEDKey(), Me)
                    Dim sFileName As String = IOPathGetLastNode(Doc.GetFileName())
                    FTPCmd.UploadByte(PrintDocument_Buffer, GetGEA_APPL_FTP_GED_REMOTEFOLDER() + "/" + sFileName)
                End If
            End If
        Else
            If GetGBL_GED() Then
                ' A configured GED folder that does not exist stops archiving with a message.
                If GEA_APPL_GED_FOLDER <> "" And Not IOPathExist(GEA_APPL_GED_FOLDER) Then
                    Messaggio(Traduci("Cartella non trovata") + " : " + Conv(GEA_APPL_GED_FOLDER), "", True)
                Else
                    Dim Doc As New GED_Documenti(GetGEDKey(), Me)
                    ' If the office printer already produced an existing PDF, it is simply copied
                    ' to the GED file name.
                    If PrinterOffice_PDF And IOExist(PrinterOffice_FileName) Then
                        IOFileCopy(PrinterOffice_FileName, Doc.GetFileName(), True)
                    Else
                        '--- Assumo che in realtà mi abbia già fatto solo PDF e che il file sia presente
                        Dim sFileNameTmp As String = PrinterOffice_FileName

                        ' Otherwise the printer settings are saved, and the document is printed
                        ' again as a PDF straight to the GED file with viewing off. GBL_GED is
                        ' false during that nested Stampa and set to True after it. The file name
                        ' and printer settings are then put back.
                        Dim PrinterOffice_Temp = PrinterOffice
                        Dim PrinterOffice_StampaMultipla_Temp = PrinterOffice_StampaMultipla
                        Dim PrDoc As New PrinterDoc(Printer.TypePrint.PDF)
                        PrDoc.ViewFile = False
                        SetPrinterOffice(PrDoc, , Doc.GetFileName())
                        GBL_GED = False
                        Stampa(TipoStampa, wStampaSenzaPrezzi)
                        GBL_GED = True
                        PrinterOffice_FileName = sFileNameTmp
                        PrinterOffice = PrinterOffice_Temp
                        PrinterOffice_StampaMultipla = PrinterOffice_StampaMultipla_Temp
                    End If
                    ' Registers the archived document with the order number, date and billing
                    ' party. Attivo is true for customer documents and false otherwise.
                    Doc.NumDoc.Numero = W_Numero
                    Doc.NumDoc.Data = Num_Es.Data
                    Doc.CliFor = Me.CliForFat
                    If Me.IsCliente Then
                        Doc.Attivo = True
                    Else
                        Doc.Attivo = False
                    End If
                    Doc.Note = ""
                    Doc.Salva(True)
                    ' After saving, the stored file is also sent by FTP when a remote folder is
                    ' configured.
                    If Conv(GetGEA_APPL_FTP_GED_REMOTEFOLDER) <> "" Then
                        Dim FTPCmd As New FtpCommand(GetGEA_APPL_FTP_USERNAME, GetGEA_APPL_FTP_PASSWORD)
                        Dim sFileName As String = IOPathGetLastNode(Doc.GetFileName())
                        FTPCmd.Upload(Doc.GetFileName(), GetGEA_APPL_FTP_GED_REMOTEFOLDER() + "/" + sFileName)
                    End If
                End If
            End If
        End If

        sModuloStampa = TmpsModuloStampa
    End Sub

    ''' <summary>
    ''' Computes each row's Importo with CalcolaImporto from price and quantity and adds it to
    ''' TotMerce. It copies every row into an invoice-row collection for ValorizzaDocumento, and
    ''' totals are saved only when TotOrd is still 0.
    ''' </summary>
    Public Sub Valorizza()
        If OrdiniCliente_Righe.Count = 0 Then LoadOrdiniCliente_Righe()
        Dim Righe_Fattura As New Collection
        ClearCollection(Righe_Fattura)
        ClearCollection(Righe_Prodotto)
        Dim Riga_Ord As OrdiniCliente_Riga
        For Each Riga_Ord In OrdiniCliente_Righe
            Riga_Ord.Prodotto.Importo = CalcolaImporto(Riga_Ord.Prodotto.Pre, Riga_Ord.Prodotto.Qta.Qta, 0)
            TotMerce = TotMerce + Riga_Ord.Prodotto.Importo
            Righe_Prodotto.Add(Riga_Ord.Prodotto)
            Dim Riga_Fat As New FattureCliente_Riga
            Riga_Fat.SetDefault()
            Riga_Fat.Prodotto = Riga_Ord.Prodotto
            'A causa della riga con omaggio
            Riga_Fat.Prodotto.Iva.Omaggio = False
            Riga_Fat.Prodotto.Importo = Riga_Ord.Prodotto.Importo
            Righe_Fattura.Add(Riga_Fat)
        Next

        ValorizzaDocumento(Righe_Fattura)
        If TotOrd = 0 Then ValorizzaESalvaTotali()
        ValorizzaCollectionValue_Private()
    End Sub

    ''' <summary>
    ''' Publishes the document type and totals to PrintCollectionValue for the print module. Any
    ''' error is reported through Errore with code 99 instead of being raised.
    ''' </summary>
    Private Sub ValorizzaCollectionValue_Private()
        Try
            PrintCollectionValue.Add(TipoDocumento_Desc, "TIPODOCUMENTO")
            ' Totals are masked with asterisks when prices are hidden for the party type (sales
            ' for customers, purchases otherwise) or when a print without prices was requested.
            If (IsCliente() And Not VisualizzaPrezziVendita()) Or (Not IsCliente() And Not VisualizzaPrezziAcquisto()) Or sStampaSenzaPrezzi Then
                Dim strSostituto As String = "******************"
                PrintCollectionValue.Add(strSostituto, "TOTORD")
                PrintCollectionValue.Add(strSostituto, "TOTORD_IMPON")
                PrintCollectionValue.Add(strSostituto, "TOTORD_IVA")
                PrintCollectionValue.Add(strSostituto, "TOTORD_PIUSPESE")
                PrintCollectionValue.Add(strSostituto, "TOTORD_IMPONLORDO")
            Else
                PrintCollectionValue.Add(TotOrd, "TOTORD")
                PrintCollectionValue.Add(TotOrd_Impon, "TOTORD_IMPON")
                PrintCollectionValue.Add(TotOrd_IVA, "TOTORD_IVA")
                PrintCollectionValue.Add(TotOrd_PiuSpese, "TOTORD_PIUSPESE")
                PrintCollectionValue.Add(TotOrd_ImponLordo, "TOTORD_IMPONLORDO")
            End If
            Signature_AddPrintCollectionValues()
        Catch ex As Exception
            Dim Errore As New Errore
            Errore.ManagedInternalError("", Me.GetType.ToString, 99, "Valorizzazione CollectionValue fallita ",, False)
        End Try
    End Sub

    Public Function Produzione_QtaAdd(ByVal CodArt As String, ByVal Var As String, ByVal Qta As GEA_Quantita) As Integer
        Return Produzione_QtaAddDelete(CodArt, Var, Qta, True)
    End Function
    Public Function Produzione_QtaDel(ByVal CodArt As String, ByVal Var As String, ByVal Qta As GEA_Quantita) As Integer
        Return Produzione_QtaAddDelete(CodArt, Var, Qta, False)
    End Function
    ''' <summary>
    ''' Spreads Qta over the rows with matching article and variant, in row order, carrying the
    ''' leftover to the next match. Adding fills each row up to ordered minus launched; for example,
    ''' Qta 10 over rows ordered 6 (launched 2) and 8 gives launched 6 then 6. Deleting removes at
    ''' most each row's launched quantity. It returns 213 on an exception and the Integer default 0
    ''' otherwise.
    ''' </summary>
    Private Function Produzione_QtaAddDelete(ByVal CodArt As String, ByVal Var As String, ByVal Qta As GEA_Quantita, Optional ByVal bAdd As Boolean = False) As Integer
        Try

            Dim TmpOrdiniCliente_Righe As New Microsoft.VisualBasic.Collection
            ClearCollection(TmpOrdiniCliente_Righe)
            Dim iPos As Integer = 0
            Dim Riga As OrdiniCliente_Riga
            For Each Riga In OrdiniCliente_Righe
                If (Conv(Riga.Prodotto.Art) = Conv(CodArt) And Conv(Riga.Prodotto.Var) = Conv(Var)) _
                                                    And Qta.Qta > 0 Then
                    If bAdd Then
                        Dim sQtaDisp As GEA_Quantita = Qta
                        If Conv(Riga.Prodotto.Qta.Qta, VariantType.Single) - Conv(Riga.QtaLan.Qta, VariantType.Single) < sQtaDisp.Qta Then
                            sQtaDisp = GEAQTA_Sottrae(Riga.Prodotto.Qta, Riga.QtaLan)
                        End If

                        Riga.QtaLan = GEAQTA_Somma(Riga.QtaLan, sQtaDisp)
                        Qta = GEAQTA_Sottrae(Qta, sQtaDisp)
                    Else
                        Dim sQtaDisp As GEA_Quantita = Qta
                        If Riga.QtaLan.Qta < sQtaDisp.Qta Then sQtaDisp = Riga.QtaLan
                        Riga.QtaLan = GEAQTA_Sottrae(Riga.QtaLan, sQtaDisp)
                        Qta = GEAQTA_Sottrae(Qta, sQtaDisp)
                    End If
                End If
                iPos = iPos + 1
                TmpOrdiniCliente_Righe.Add(Riga)
            Next
            ' The rebuilt collection holds the same rows in the same order, with their launched
            ' quantities updated.
            OrdiniCliente_Righe = TmpOrdiniCliente_Righe

        Catch ex As Exception
            Return 213
        End Try
    End Function

    ''' <summary>
    ''' Duplicates the order as a new document under a new progressive number, with the Num_Es
    ''' number, extension and date cleared and Stato reset. When a new type is given, a first row
    ''' "Rif.&lt;type&gt; n.15/A del &lt;date&gt;" points back to the source. It returns the new
    ''' number, or 0 if rebuilding the rows fails or Salva returns a positive code.
    ''' </summary>
    Public Function CreaNuovoDocumento(Optional ByVal NuovoTipo As String = "") As Long
        Dim sRifRitorno As String = ""
        sRifRitorno = sRifRitorno + Conv(Num_Es.Numero, VariantType.String)
        sRifRitorno = sRifRitorno + Conv(Num_Es.Ext, VariantType.String)
        sRifRitorno = sRifRitorno + " del " + Conv(Num_Es.Data, VariantType.String)
        ' The type record is read before TipoDocumento changes, so the reference row names the
        ' source type.
        Dim REC_TIPOORD As TipoOrdine = GetTipoOrd(TipoDocumento)

        W_Numero = AssegnaProgr()
        Num_Es.Serie = "" : Num_Es.Numero = 0 : Num_Es.Ext = ""
        If NuovoTipo <> "" Then
            TipoDocumento = NuovoTipo
        End If
        Stato = ""
        Try

            Dim TmpOrdiniCliente_Righe As New Microsoft.VisualBasic.Collection
            ClearCollection(TmpOrdiniCliente_Righe)
            If NuovoTipo <> "" Then
                Dim Riga_REF As New OrdiniCliente_Riga
                Riga_REF.SetDefault()
                Dim s As String = "Rif." & REC_TIPOORD.Descri & " n."
                s = s & sRifRitorno
                Riga_REF.Prodotto.DescrArt = s
                TmpOrdiniCliente_Righe.Add(Riga_REF)
            End If
            Dim iPos As Integer = 0
            Dim Riga As OrdiniCliente_Riga
            For Each Riga In OrdiniCliente_Righe
                ' Each quantity field of the copied rows is passed through GEAQTA_SetQta before
                ' saving.
                Riga.QtaCons = GEAQTA_SetQta(Riga.QtaCons)
                Riga.QtaRim = GEAQTA_SetQta(Riga.QtaRim)
                Riga.QtaImp = GEAQTA_SetQta(Riga.QtaImp)
                Riga.QtaLan = GEAQTA_SetQta(Riga.QtaLan)
                Riga.QtaPro = GEAQTA_SetQta(Riga.QtaPro)
                iPos = iPos + 1
                TmpOrdiniCliente_Righe.Add(Riga)
            Next
            OrdiniCliente_Righe = TmpOrdiniCliente_Righe

        Catch ex As Exception
            Return 0
        End Try

        If Salva(True) > 0 Then
            Return 0
        Else
            Return W_Numero
        End If

    End Function

End Class
