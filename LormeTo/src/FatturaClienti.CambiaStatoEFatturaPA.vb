' Creates customer invoices, moves them to a higher state, and builds the pieces of the FatturaPA
' electronic invoice and of its batch upload over FTP. InserisciFattura fills the document from
' its parameters, copies the qualifying rows, computes values with Valorizza and saves through
' Salva. The CreaFatturaPA_ helpers write child elements into an XmlTextWriter opened by the
' caller, so each one must be called while that writer sits inside the right parent element.
' CreaFatturaElettronica_CreaZipXSDIFTP copies the XML files into a uniquely named temporary
' folder and adds a quadrature file written by CreaFatturaElettronica_CreaZipXSDIFTP_CreaXML. It
' then zips the folder into the e-invoice path and deletes the temporary folder.
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global
Imports ClsB_Base.IO
Imports VB = Microsoft.VisualBasic

Partial Public Class FatturaClienti
    Inherits Documenti

    ''' <summary>
    ''' The state can only move forward: a NuovoStato not greater than the current StatoFattura
    ''' returns False without touching the database. StatoFattura in memory is assigned before the
    ''' UPDATE runs, so it holds the new state whatever the statement returns. The result is True
    ''' only when ExecuteSQL returns zero or less, and False when it returns a positive value.
    ''' </summary>
    Function CambiaStatoFattura(ByVal NuovoStato As GEA_StatoFatturaClienti, Optional ByVal NoteStato As String = "") As Boolean
        Dim StrSql As String
        Dim nTable As Long

        If NuovoStato <= StatoFattura Then Return False

        StatoFattura = NuovoStato

        ' The new state goes into TF_TIPOFAT of the row whose TF_NUMERO equals W_Numero, and both
        ' values pass through CSQL for their SQL type.
        StrSql = "UPDATE " & Table
        StrSql = StrSql & " SET TF_TIPOFAT = " & CSQL(NuovoStato, ClsB_Base.ConvSQL.Integer_, False)
        If NoteStato = "MC" Then
        End If

        StrSql = StrSql & " WHERE TF_NUMERO = " & CSQL(W_Numero, ClsB_Base.ConvSQL.Long_, False)

        nTable = ClsB_Base.DBFunct.ExecuteSQL(StrSql, DBC_Command, "", DBC_CN, False, False, 0, -1, False, Nothing, "", True, False)

        If nTable > 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' The archive key has type "XMLFE" and uses only the file-name part of NomeFile, so the same
    ''' file gives the same key whatever folder it is in.
    ''' </summary>
    Public Function CreaFatturaPA_GetGEDKey(ByVal NomeFile As String) As GED_Documenti_Chiave
        Dim wGED_Documenti_Chiave As New GED_Documenti_Chiave

        wGED_Documenti_Chiave.TipoDoc = "XMLFE"
        wGED_Documenti_Chiave.NomeFile = IOFileProperty_Name(NomeFile)

        Return wGED_Documenti_Chiave
    End Function

    ''' <summary>
    ''' Writes one DatiDDT block for a delivery note reference, and writes nothing when the note
    ''' number is zero or its series equals Gea.GBL_TIPODDT_PRESTAZIONI.
    ''' </summary>
    Public Sub CreaFatturaPA_EleRifDDT(ByRef myXmlTextWriter As Xml.XmlTextWriter, ByVal RigaNumEs As GEA_Numero_Esterno, ByVal RigaNumEs_ElencoNR As ArrayList)
        Dim NRif As String
        Dim nNR As Integer
        Dim NR As Integer

        If RigaNumEs.Numero = 0 Then Exit Sub
        If RigaNumEs.Serie = Gea.GBL_TIPODDT_PRESTAZIONI Then Exit Sub

        myXmlTextWriter.WriteStartElement("DatiDDT")

        ' NumeroDDT joins series, number and extension with no separator, so series "A", number 12
        ' and an empty extension give "A12".
        NRif = Conv(RigaNumEs.Serie, VariantType.String) + Conv(RigaNumEs.Numero, VariantType.String) + Conv(RigaNumEs.Ext, VariantType.String)
        myXmlTextWriter.WriteElementString("NumeroDDT", NRif)

        myXmlTextWriter.WriteElementString("DataDDT", CreaFatturaPA_Date(Conv(RigaNumEs.Data, VariantType.Date)))

        nNR = 0
        ' Each entry in RigaNumEs_ElencoNR becomes one RiferimentoNumeroLinea tying the note to
        ' that invoice line; an empty list writes none, and every entry must convert to Integer.
        For Each NR In RigaNumEs_ElencoNR
            nNR = NR
            myXmlTextWriter.WriteElementString("RiferimentoNumeroLinea", nNR)
        Next

        myXmlTextWriter.WriteEndElement()


    End Sub

    ''' <summary>
    ''' Writes DatiOrdineAcquisto only when wNumOrd is nonzero and the order loads with Exist set.
    ''' Children are written in the order RiferimentoNumeroLinea, IdDocumento, Data, NumItem,
    ''' CodiceCommessaConvenzione, CodiceCUP, CodiceCIG, the sequence the FatturaPA schema expects.
    ''' </summary>
    Public Sub CreaFatturaPA_EleRifOrd(ByRef myXmlTextWriter As Xml.XmlTextWriter, ByVal wNumOrd As Long, ByVal RigaNumEs_ElencoNR As ArrayList)
        Dim myOrdineClienti As OrdineClienti

        Dim nNR As Integer
        Dim NR As Integer
        Dim wNumero As String
        Dim wData As Date

        If wNumOrd = 0 Then Exit Sub

        myOrdineClienti = New OrdineClienti(wNumOrd, False, Nothing, Nothing, Nothing, Nothing)
        If myOrdineClienti.Exist Then

            myXmlTextWriter.WriteStartElement("DatiOrdineAcquisto")

            nNR = 0
            For Each NR In RigaNumEs_ElencoNR
                nNR = NR
                myXmlTextWriter.WriteElementString("RiferimentoNumeroLinea", nNR)
            Next


            ' IdDocumento falls back from FPA_OrdAcq_Num to VsRif to the order's series plus
            ' number, each used only when the one before is empty.
            wNumero = Conv(myOrdineClienti.FPA_OrdAcq_Num, VariantType.String)
            If wNumero = "" Then
                wNumero = Conv(myOrdineClienti.VsRif, VariantType.String)
            End If
            If wNumero = "" Then
                wNumero = Conv(myOrdineClienti.Num_Es.Serie, VariantType.String) + Conv(myOrdineClienti.Num_Es.Numero, VariantType.String)
            End If
            ' When the company name contains the string tested here, Jolly.J1 replaces the number
            ' chosen above, even if J1 is empty.
            If InStr(UCase(COMPANY_NAME), "TORRAVAN S") > 0 Then
                'Caso specifico cliente
                wNumero = Conv(myOrdineClienti.Jolly.J1, VariantType.String)
            End If
            ' A purchase-order date before year 2020, such as an unset default date, counts as
            ' missing, and the order's own document date is used instead.
            wData = Conv(myOrdineClienti.FPA_OrdAcq_Data, VariantType.Date)
            If wData.Year < 2020 Then
                wData = Conv(myOrdineClienti.Num_Es.Data, VariantType.Date)
            End If
            myXmlTextWriter.WriteElementString("IdDocumento", Conv(wNumero, VariantType.String))

            myXmlTextWriter.WriteElementString("Data", CreaFatturaPA_Date(Conv(wData, VariantType.Date)))

            ' NumItem comes from FPA_NumItem; Jolly.J2 is used only when that is empty and the
            ' company test matches, and the element is left out when both are empty.
            If Conv(myOrdineClienti.FPA_NumItem, VariantType.String) <> "" Then

                myXmlTextWriter.WriteElementString("NumItem", Conv(myOrdineClienti.FPA_NumItem, VariantType.String))

            Else

                If InStr(UCase(COMPANY_NAME), "TORRAVAN S") > 0 Then
                    'Caso specifico cliente
                    If Conv(myOrdineClienti.Jolly.J2, VariantType.String) <> "" Then
                        myXmlTextWriter.WriteElementString("NumItem", Conv(myOrdineClienti.Jolly.J2, VariantType.String))
                    End If
                End If

            End If

            ' The commessa, CUP and CIG codes are optional elements, each written only when it is
            ' not empty.
            If Conv(myOrdineClienti.FPA_CodiceCommessaConvenzione, VariantType.String) <> "" Then

                myXmlTextWriter.WriteElementString("CodiceCommessaConvenzione", Conv(myOrdineClienti.FPA_CodiceCommessaConvenzione, VariantType.String))

            End If

            If Conv(myOrdineClienti.FPA_CodiceCUP, VariantType.String) <> "" Then

                myXmlTextWriter.WriteElementString("CodiceCUP", Conv(myOrdineClienti.FPA_CodiceCUP, VariantType.String))

            End If

            If Conv(myOrdineClienti.FPA_CodiceCIG, VariantType.String) <> "" Then

                myXmlTextWriter.WriteElementString("CodiceCIG", Conv(myOrdineClienti.FPA_CodiceCIG, VariantType.String))

            End If

            myXmlTextWriter.WriteEndElement()

        End If

    End Sub

    ''' <summary>
    ''' Formats an amount with at least two decimals: nDec 0 or 1 is raised to 2, while 3 or more is
    ''' kept as given.
    ''' </summary>
    Public Function CreaFatturaPA_Importi(ByVal Value As Double, Optional nDec As Integer = 2) As String
        Dim wRet As String

        If nDec < 2 Then nDec = 2

        wRet = ConvNSFormat(Value, nDec, 0, False, True, False, True)

        Return wRet
    End Function

    ''' <summary>
    ''' Month and day are padded to two digits, so the 5th of March gives "03" and "05" after the
    ''' four-digit year.
    ''' </summary>
    Public Function CreaFatturaPA_Date(ByVal DataIn As Date) As String
        Dim wRet As String

        'yyyy-MM-dd
        wRet = Year(DataIn) & "-" & ConvNSConZero(Month(DataIn), 2) & "-" & ConvNSConZero(Microsoft.VisualBasic.DateAndTime.Day(DataIn), 2)

        Return wRet
    End Function

    ''' <summary>
    ''' Fills this invoice from the parameters and saves it, returning 0 on success and
    ''' ErrInt.DbInsertFailed when Salva reports failure or any exception is thrown. A new
    ''' progressive number is taken only when W_Numero is 0, so an invoice that already has a number
    ''' keeps it.
    ''' </summary>
    Public Function InserisciFattura(ByVal iCodCli As String, ByVal iPagam As String, ByVal iValuta As String, ByVal iDataReg As Date, _
                                     ByVal iNumDoc As GEA_Numero_Esterno, _
                                     ByVal iRitAcc As Double, ByVal iPagato As Double, _
                                     ByVal iRighe As ArrayList, ByVal iTotImposXControllo As Double, _
                                     ByVal wFattServizi As Boolean, ByVal wReverseCharge As Boolean, ByVal wIVAxCassa As Boolean, ByVal wTogliDaSpesometro As Boolean, _
                                     ByVal iRitCassaProf As Double, _
                                     Optional ByVal iNote As String = "", Optional ByVal iSetTipoDocDiversoDaFA As String = "", _
                                     Optional ByVal iDocDefinitivo As Boolean = False, Optional ByVal iDocumenti_Scadenze As VB.Collection = Nothing, Optional ByVal bSaltaControlliValidazione As Boolean = False) As Long


        Try


            If Me.W_Numero = 0 Then

                '**********
                'Nuova Fattura
                '**********
                Me.W_Numero = Me.AssegnaProgr


            End If

            ' CliForFat has to be set before GetAnag and CaricaBancaAppoggio below, because both
            ' read it.
            Me.CliForFat = iCodCli        'Quando creo i F.to Cliente poi non è più possibile modificare il cliente. Il metodo CambioCliFor(.) veniva chiamato solo da SaveData(..) che, in caso di Inserimento F.to (e quindi W_Numero = 0) è ignorato !
            Me.CambioCliForFat(Me.CliForFat, False)
            Me.CambioCliForDest(Me.CliForFat)

            If iSetTipoDocDiversoDaFA <> "" Then
                Me.CambioTipoDocumento(iSetTipoDocDiversoDaFA)
            End If

            ' Registration, competence and VAT settlement dates all take the document date from
            ' iNumDoc, and the header-level VAT exemption and percentages are cleared.
            Me.Num_Es = iNumDoc
            Me.DataReg = iNumDoc.Data
            Me.DataComp = iNumDoc.Data
            Me.DataLiqIVA = iNumDoc.Data
            Me.Pagam = iPagam
            Me.Valuta = iValuta
            Me.Iva.Esenz = ""
            Me.Iva.PercIVA = 0
            Me.Iva.PercINDED = 0

            Dim Anagrafica As Anag

            Anagrafica = Gea.GetAnag(Me.CliForFat)
            ' Only ContoCorrente from this block reaches the save, since FattServizi is assigned
            ' again from wFattServizi further down.
            With Anagrafica
                If .Exist Then
                    Me.ContoCorrente = .ContoCorrente
                    Me.FattServizi = ClsB_Base.Global.GetCOMPANY_DITTASERVIZI
                End If
            End With

            ' The support bank depends on customer, payment code and the account read just above,
            ' so this call must follow the Anagrafica block.
            Me.BancaAppoggio = Gea.CaricaBancaAppoggio(Me.CliForFat, iPagam, Me.ContoCorrente, False)

            Me.Note = iNote
            Me.AnticipoPagato = iPagato
            Me.RitAcc = iRitAcc
            Me.RitCassaProf = iRitCassaProf

            Me.RifMovCont = 0
            Me.RifMovMag = 0

            Me.FattServizi = wFattServizi
            Me.FattReverseCharge = wReverseCharge
            Me.IVAxCassa = wIVAxCassa
            Me.TogliSempreDaSpesometro = wTogliDaSpesometro

            'Righe Fattura
            '****
            Dim iRiga As FattureCliente_Riga
            Dim iFattureCliente_Riga As FattureCliente_Riga
            Dim TotImposta As Double
            Dim TotImponibile As Double

            TotImposta = 0
            TotImponibile = 0
            ' Only input rows whose product has a non-empty Contropartita are added; the others
            ' are dropped. Each kept row starts from SetDefault and then takes the product, the
            ' price, three discounts and the forced VAT total.
            For Each iFattureCliente_Riga In iRighe
                iRiga = iFattureCliente_Riga

                If Conv(iRiga.Prodotto.Contropartita, VariantType.String) <> "" Then

                    Dim wNewRiga As FattureCliente_Riga
                    wNewRiga = New FattureCliente_Riga
                    wNewRiga.SetDefault()
                    wNewRiga.Prodotto = iRiga.Prodotto
                    wNewRiga.Prodotto.Contropartita = iRiga.Prodotto.Contropartita
                    wNewRiga.Prodotto.Pre.Prezzo = iRiga.Prodotto.Pre.Prezzo
                    wNewRiga.Prodotto.Pre.Sc1 = iRiga.Prodotto.Pre.Sc1
                    wNewRiga.Prodotto.Pre.Sc2 = iRiga.Prodotto.Pre.Sc2
                    wNewRiga.Prodotto.Pre.Sc3 = iRiga.Prodotto.Pre.Sc3
                    wNewRiga.Prodotto.TotaleIVA_Forzata = iRiga.Prodotto.TotaleIVA_Forzata

                    Me.FattureCliente_Righe.Add(wNewRiga)

                    ' With automatic price-list update on, each kept row with an article code and
                    ' a nonzero price writes its prices into the sales list for this customer,
                    ' currency, article and variant.
                    If Gea.GetGBL_AGGIORNA_LISTINI_VENDITA_AUTOMATICO Then
                        If Conv(iRiga.Prodotto.Art, VariantType.String) <> "" Then
                            If Conv(iRiga.Prodotto.Pre.Prezzo, VariantType.Double) <> 0 Then
                                Dim myListinoKey As New Listino_Chiave
                                myListinoKey.Tipo = GEA_TipoListino.Vendite
                                myListinoKey.CliFor = Conv(iCodCli, VariantType.String)
                                myListinoKey.Valuta = Conv(iValuta, VariantType.String)
                                myListinoKey.CodArt = Conv(iRiga.Prodotto.Art, VariantType.String)
                                myListinoKey.Var = Conv(iRiga.Prodotto.Var, VariantType.String)
                                Dim myPrezzi As New GEA_Prezzi
                                myPrezzi.SetDefault()
                                myPrezzi = iRiga.Prodotto.Pre
                                Gea.AggiornaListino(myListinoKey, myPrezzi, False)
                            End If
                        End If
                    End If

                End If

            Next

            ' The due-date schedule is replaced only when a collection is passed; otherwise the
            ' current one stays.
            If Not (iDocumenti_Scadenze Is Nothing) Then
                Me.Documenti_Scadenze = iDocumenti_Scadenze
            End If

            If iDocDefinitivo = True Then
                Me.DocumentoStampato = True
            End If

            ' Valorizza computes the document values from the rows, so it runs after they are
            ' added and before the payment check and the save.
            Me.Valorizza(False)

            If bSaltaControlliValidazione = False Then
                ' For SDI payment mode MP13 with no MAV codes, CodiciMAV is set to "?" before
                ' saving; this is skipped when validation is skipped.
                If Me.ModalitaPagamento_SDI = "MP13" Then
                    If Conv(Me.CodiciMAV, VariantType.String) = "" Then
                        Me.CodiciMAV = "?"
                    End If
                End If
            End If

            ' Salva returning True means the save failed, and this method maps it to
            ' DbInsertFailed.
            If Salva(bSaltaControlliValidazione, Nothing, Nothing, 0, True, 0, True) Then
                Return ErrInt.DbInsertFailed
            End If

            Return 0

        Catch ex As Exception

            Return ErrInt.DbInsertFailed

        End Try

    End Function

    ''' <summary>
    ''' Sets one named field on every row; only "Lotto" is handled, and a Value of "?" leaves the
    ''' lot unchanged.
    ''' </summary>
    Sub Righe_ModificaValoreSuTutteLeRighe(Campo As String, Value As Object)
        Dim import_FattureCliente_Righe As VB.Collection = New VB.Collection
        Dim FattureCliente_Riga_Item As FattureCliente_Riga

        ' Every row, changed or not, goes into a new collection that then replaces
        ' FattureCliente_Righe, so the stored rows are the ones modified in the loop, in the same
        ' order.
        For Each FattureCliente_Riga_Item In Me.FattureCliente_Righe
            Select Case Campo
                Case "Lotto"
                    If Value <> "?" Then FattureCliente_Riga_Item.Prodotto.Lotto = Conv(Value, VariantType.String)
                Case Else

            End Select
            import_FattureCliente_Righe.Add(FattureCliente_Riga_Item)
        Next

        Me.FattureCliente_Righe = import_FattureCliente_Righe

        ' This flag is set True on every call, even when no row changed.
        Me.LoadListView_RowManagement_Accesso_Avvenuto = True
    End Sub

    ''' <summary>
    ''' Packs the files in alListaFileXML into one zip under Gea.GetPath_EFATTURE and returns its
    ''' full path. The base name is shared by the zip, the temporary folder and the quadrature XML
    ''' inside it.
    ''' </summary>
    Function CreaFatturaElettronica_CreaZipXSDIFTP(ByVal alListaFileXML As ArrayList) As String
        Dim PathDest As String

        Dim wPathFolderDaComprimere As String = ""

        Dim wNomeFileXML As String = ""

        Dim wNomeFile As String = ""

        Try


            PathDest = Gea.GetPath_EFATTURE()
            Dim wOraAttuale As Date

            wOraAttuale = Now

            Dim wNumFile As Integer

            Dim wFileName As String

            '***************************************************************
            '**   Crea il nomefile dell'Archivio ZIP dell'xE-Fattura      ***
            wNumFile = 1
            ' The name is "FI.", the company VAT number, the year with the three-digit day of the
            ' year, the first four characters of ConvD_OOMMSS, and a three-digit counter. The
            ' counter starts at "001" and moves to "002" and so on while the zip already exists in
            ' PathDest or the temporary folder exists.
            Do
                wFileName = "FI." + ClsB_Base.Global.GetCOMPANY_PIVA() + "." + Conv(wOraAttuale.Year, VariantType.String) + ConvNSConZero(ConvD_Julian(wOraAttuale), 3) + "." + Mid(ConvD_OOMMSS(wOraAttuale), 1, 4) + "." + ConvNSConZero(wNumFile, 3) + ""
                wNomeFileXML = PathDest & "\" & wFileName & ".zip"
                wPathFolderDaComprimere = ClsB_Base.Global.GetPath_Temp("") & "\" & wFileName
                wNomeFile = ClsB_Base.Global.GetPath_Temp("") & "\" & wFileName & "\" & wFileName & ".xml"

                Dim Esc As Boolean

                Esc = False
                If IOExist(wNomeFileXML) Then Esc = True
                If IOPathExist(wPathFolderDaComprimere) Then Esc = True
                If Esc Then

                    wNumFile = wNumFile + 1

                Else
                    Exit Do
                End If

            Loop
            '*** 3.0 FINE CICLO                                       ***
            '***************************************************************
            IOPathCreate(wPathFolderDaComprimere)


            '***************************************************************
            '**   Copia i Files nella cartella da comprimere in ZIP      ***
            Dim wNumFilePresentiNellaCartella As Integer
            Dim wFolderXML As String = ""

            wNumFilePresentiNellaCartella = 0
            ' Files are copied by file name only with overwrite on, so when two sources share a
            ' name the last one copied remains; the count still includes every copy.
            For Each wFolderXML In alListaFileXML
                Dim NomeFileZip As String

                NomeFileZip = wPathFolderDaComprimere & "\" & ClsB_Base.IO.IOFileProperty_Name(wFolderXML)

                ClsB_Base.IO.IOFileCopy(wFolderXML, NomeFileZip, True)
                wNumFilePresentiNellaCartella = wNumFilePresentiNellaCartella + 1
            Next
            '*** 4.0 FINE CICLO                                       ***
            '***************************************************************


            '***************************************************************
            '**   QUADRATURA DI TUTTI I FILE                       ***
            Call Me.CreaFatturaElettronica_CreaZipXSDIFTP_CreaXML(wNomeFile, wNumFilePresentiNellaCartella, wOraAttuale, False)
            '***************************************************************


            '**********************************************************************
            '**   Effettua la Compressione della Cartella in Directory       ***
            Global.DorroVo.Zip.ZipDirectory(wNomeFileXML, wPathFolderDaComprimere, False, "", False)
            '*** X.2 FINE FASE -- Compressione della cartella          ***
            '**********************************************************************

            '**************************************************************
            '**   Elimina il Folder Temp. servito per la Compressione  ***
            IOPathDelete(wPathFolderDaComprimere, False, False)
            '*** 11.0 FINE ELIMINAZIONE TEMP                          ***
            '**************************************************************

        Catch ex As Exception

            wNomeFileXML = ""

        End Try

        ' The path is returned only when the steps above completed; if any step fails, the Catch
        ' block clears it and an empty string is returned.
        Return wNomeFileXML

    End Function

    ''' <summary>
    ''' Writes the FileQuadraturaFTP file, version 2.0, which gives the sending node, creation time,
    ''' archive name and number of invoice files. The folder of NomeFileXML is created first.
    ''' </summary>
    Sub CreaFatturaElettronica_CreaZipXSDIFTP_CreaXML(ByVal NomeFileXML As String, ByVal wNumFile As Integer, ByVal wDataCreazione As Date, Optional ByVal CreateFileOnBrowser As Boolean = False)
        Dim MyStream As New System.IO.MemoryStream
        Dim myXmlTextWriter As System.Xml.XmlTextWriter = Nothing
        Dim UTF8Enc As New System.Text.UTF8Encoding(False)

        Dim DataOra As String
        Dim NomeFileZip As String

        Dim isOKCreazioneFile As Boolean = False

        IOPathCreate(IOFileProperty_Path(NomeFileXML))

        ' A global setting chooses whether the UTF-8 file starts with a byte order mark.
        If Gea.GetGBL_EFATT_INVIOSDI_XML_WITHOUT_BOM() = True Then
            myXmlTextWriter = New Xml.XmlTextWriter(NomeFileXML, UTF8Enc)         'per creare il file SENZA BOM
        Else
            myXmlTextWriter = New Xml.XmlTextWriter(NomeFileXML, System.Text.Encoding.UTF8)     'per creare il file CON BOM
        End If


        myXmlTextWriter.Formatting = System.Xml.Formatting.Indented

        myXmlTextWriter.WriteStartDocument(False)

        ' The ns2 prefix is part of the element name, and its namespace is declared by the
        ' xmlns:ns2 attribute written next.
        myXmlTextWriter.WriteStartElement("ns2:FileQuadraturaFTP")

        myXmlTextWriter.WriteAttributeString("xmlns:ns2", "http://www.fatturapa.it/sdi/ftp/v2.0")
        myXmlTextWriter.WriteAttributeString("versione", "2.0")

        ' TESTATA XML
        DataOra = ConvD_AAAA_MM_GG(wDataCreazione, "-") & "T" & Format(wDataCreazione, "HH:mm:ss")

        ' NomeSupporto is this file's name with ".xml" replaced by ".zip". It matches the archive
        ' because the caller gives the XML the same base name as the zip.
        NomeFileZip = SOSTSTRINGA(NomeFileXML, ".xml", ".zip", True)
        NomeFileZip = IOFileProperty_Name(NomeFileZip)

        ' IdentificativoNodo is the company tax code.
        myXmlTextWriter.WriteElementString("IdentificativoNodo", ClsB_Base.Global.GetCOMPANY_CFISC())
        myXmlTextWriter.WriteElementString("DataOraCreazione", DataOra)
        myXmlTextWriter.WriteElementString("NomeSupporto", NomeFileZip)

        '<NumeroFile>
        myXmlTextWriter.WriteStartElement("NumeroFile")

        '
        '      <File>
        myXmlTextWriter.WriteStartElement("File")

        Dim IsCompress As Boolean

        IsCompress = True


        '        <Tipo>FA</Tipo>
        myXmlTextWriter.WriteElementString("Tipo", "FA")

        '        <Numero>1</Numero>
        myXmlTextWriter.WriteElementString("Numero", wNumFile)

        myXmlTextWriter.WriteEndElement() '        </File>

        myXmlTextWriter.WriteEndElement() ' '</NumeroFile>

        ' The writer is flushed and closed before XMLOmitXmlDeclaration, so the complete file is
        ' on disk and released when it is passed on.
        myXmlTextWriter.Flush()
        myXmlTextWriter.Close()

        XMLOmitXmlDeclaration(NomeFileXML)

    End Sub

End Class
