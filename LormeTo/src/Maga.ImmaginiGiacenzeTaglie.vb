' Finds an article's image and computes and prints its stock quantities by size and colour.
' GetNomeFile_Immagini works out where the image is (a URL in web projects, a file path
' otherwise), and GetNomeFile_Immagini_ToByteArray loads the bytes from that location.
' VisuaGiacenze_TaglieColori adds up the stock movements and combines them with ordered and
' committed quantities. It returns one chosen measure and stores each measure it computes in
' GiacTC_QTA and GiacTC_QTA_TC at the index equal to Scelta. StampaGiacPerTaglie calls it with
' Scelta 99 for each selected row before reading those arrays, and Maga_Reflection reuses one
' cached Maga per base code.
Imports ClsB_Base

''' <summary>
''' Gestione della tabella dei MM (Movimenti Magazzino)
''' </summary>
Partial Public Class Maga
    Inherits DBClass

    ''' <summary>
    ''' In a web project the result is a URL built from Codice with a "jpg" extension, or
    ''' MULTIMEDIA1 when that URL does not exist. Otherwise it is the local path Folder\Codice.JPG,
    ''' or MULTIMEDIA1 when that file is missing.
    ''' </summary>
    Function GetNomeFile_Immagini() As String
        If [Global].IsWebProject() Then
            Dim wFile As String = ClsB_Base.Form.Web_GetFileURL(Codice, "jpg")
            If Not [Global].IsURLExist(wFile) Then
                wFile = MULTIMEDIA1
            End If
            Return wFile
        Else
            Dim wCodice As String
            Dim wFolder As String
            Dim wImageName As String
            Dim wMultimedia1 As String

            wCodice = _Codice
            ' Removes the characters that Windows forbids in file names, so the code can be used
            ' as a file name, e.g. "AB/12*" becomes "AB12".
            wCodice = wCodice.Replace("/", "")
            wCodice = wCodice.Replace("\", "")
            wCodice = wCodice.Replace("<", "")
            wCodice = wCodice.Replace(">", "")
            wCodice = wCodice.Replace("?", "")
            wCodice = wCodice.Replace(":", "")
            wCodice = wCodice.Replace("*", "")
            wCodice = wCodice.Replace("|", "")
            wCodice = wCodice.Replace("""", "")

            wFolder = Gea.GEA_APPL_IMMAGINI_FOLDER
            ' An empty image folder setting falls back to the archive subfolder MAGA\IMMAGINI.
            If [Global].Conv(wFolder, VariantType.String, "") = "" Then
                wFolder = [Global].GetPath_Archivio("MAGA\IMMAGINI")
            End If

            wImageName = wFolder & "\" & wCodice & ".JPG"
            If Not (ClsB_Base.IO.IOExist(wImageName)) Then
                wMultimedia1 = MULTIMEDIA1
                ' A drive-letter path such as "C:\img\a.jpg" has ":\" at positions 2-3, so it is
                ' made relative to the application DB path. Any other value, such as a URL or a
                ' path that is already relative, is returned unchanged.
                If Mid(wMultimedia1, 2, 2) = ":\" Then
                    wImageName = ClsB_Base.IO.IOFileAbs2Rel(wMultimedia1, [Global].GetAPPLICATION_DBPATH())
                Else
                    wImageName = wMultimedia1
                End If
            End If

            Return wImageName
        End If

    End Function

    ''' <summary>
    ''' Loads the image bytes from the location returned by GetNomeFile_Immagini. Any exception
    ''' during the read or the download is swallowed and the method returns Nothing.
    ''' </summary>
    Function GetNomeFile_Immagini_ToByteArray() As Byte()
        Dim wFileDaRestituire As String
        Dim wArrayByte() As Byte = Nothing

        wFileDaRestituire = GetNomeFile_Immagini()

        Try
            ' Verifica se è un path WEB o LOCALE
            If Mid(UCase(wFileDaRestituire), 1, 5) <> "HTTP:" And Mid(UCase(wFileDaRestituire), 1, 6) <> "HTTPS:" Then
                wArrayByte = [Global].ConvFileToByteArray(wFileDaRestituire)
            Else
                Dim myWebClient As New System.Net.WebClient
                wArrayByte = myWebClient.DownloadData(wFileDaRestituire)

            End If
            '
        Catch wErrore As Exception
            '
        End Try
        '
        Return wArrayByte
    End Function

    ''' --------------------------------------------------
    ''' <summary>
    ''' visualizza giacenze per taglie o colori
    ''' </summary>
    ''' <param name="Scelta">1=carico,2=scarico,3=giacenza,
    '''      4=impegnato da ordini clienti,
    '''      5=impegnato da lavorazioni,
    '''      6=differenza (giacenza-impegnato),
    '''      7=ordinato a fornitori,
    '''      8=in lavorazione,
    '''      9=disponibilita,
    '''      99=tutti</param>
    ''' ----------------------------------------------------
    Sub VisuaGiacenze_TaglieColori(
                                ByVal WhereClause As String,
                                ByVal Variante As String,
                                ByVal Magaz As String,
                                ByVal Scelta As Integer,
                                ByRef QtaNum As Single,
                                ByRef QTA_TC As String,
                                ByRef TestoForm As String,
                                Optional ByVal DataConsegnaMax As Date = #12/31/2100#)

        ' Each quantity is tracked twice: as a Single total and as a TC string, which is combined
        ' only through the Gea.GEAQTA_* routines.
        Dim TotCaricoNum As Single = 0
        Dim TotScaricoNum As Single = 0
        Dim TotGiacenzaNum As Single = 0
        Dim TotCarico_TC As String = ""
        Dim TotScarico_TC As String = ""
        Dim TotGiacenza_TC As String = ""

        ' Leggendo i movimenti del magazzino sommo le qta TC e le qta num.
        Dim OkTc As Boolean = True
        Dim w As String

        w = ""
        w &= "SELECT MM_MOV.MM_MAGAZ, "
        w &= "AN_ANAG.AN_RAGSOC, "
        w &= "MM_MOV.MM_CODART, "
        w &= "MA_ANAG.MA_DESCRI, "
        w &= "MA_ANAG.MA_UNMIS1, "
        ' The MM_VAR column is selected only when GBL_VARIANTI is on, but the MM_VAR filter added
        ' below is always applied.
        If Gea.GBL_VARIANTI Then
            w &= "MM_MOV.MM_VAR, "
        End If
        w &= "MM_MOV.MM_QTACAR, "
        w &= "MM_MOV.MM_QTASCAR, "
        w &= "MM_MOV.MM_QTACAR_TC, "
        w &= "MM_MOV.MM_QTASCAR_TC "

        ' The inner join keeps only movements whose article exists in MA_ANAG. The left join keeps
        ' movements whose warehouse code has no AN_ANAG record.
        w &= " FROM ((MM_MOV INNER JOIN MA_ANAG ON MM_MOV.MM_CODART = MA_ANAG.MA_COD) "
        w &= " LEFT JOIN AN_ANAG ON MM_MOV.MM_MAGAZ = AN_ANAG.AN_COD) "
        ' filtro da parametro
        w &= WhereClause
        ' filtro per articolo
        w &= " AND MM_CODART = " & DBFunct.CSQL(Codice, ConvSQL.Stringa, False)
        ' filtro per codice Variante
        w &= " AND MM_VAR = " & DBFunct.CSQL(Variante, ConvSQL.Stringa, False)
        ' filtro per Magazz.
        w &= " AND MM_MAGAZ = " & DBFunct.CSQL(Magaz, ConvSQL.Stringa, False)

        Dim rd As New DBReader(Nothing, Nothing, "", False, Nothing, True)
        Try
        rd.Open("", Nothing, w, False, Nothing)
        Do While rd.Read

            TotCarico_TC = Gea.GEAQTA_Somma(TotCarico_TC, [Global].Conv(rd.FieldValue("MM_QTACAR_TC"), VariantType.String, ""))
            TotScarico_TC = Gea.GEAQTA_Somma(TotScarico_TC, [Global].Conv(rd.FieldValue("MM_QTASCAR_TC"), VariantType.String, ""))

            ' Giacenza is carico minus scarico, row by row. For example, rows (car 10, scar 0) and
            ' (car 0, scar 4) give Carico 10, Scarico 4 and Giacenza 6.
            TotGiacenza_TC = Gea.GEAQTA_Somma(TotGiacenza_TC, [Global].Conv(rd.FieldValue("MM_QTACAR_TC"), VariantType.String, ""))
            TotGiacenza_TC = Gea.GEAQTA_Sottrae(TotGiacenza_TC, [Global].Conv(rd.FieldValue("MM_QTASCAR_TC"), VariantType.String, ""))

            TotCaricoNum += [Global].Conv(rd.FieldValue("MM_QTACAR"), VariantType.Single, "")
            TotScaricoNum += [Global].Conv(rd.FieldValue("MM_QTASCAR"), VariantType.Single, "")
            TotGiacenzaNum += [Global].Conv(rd.FieldValue("MM_QTACAR"), VariantType.Single, "")
            TotGiacenzaNum -= [Global].Conv(rd.FieldValue("MM_QTASCAR"), VariantType.Single, "")

        Loop

        Finally
            ' The reader is closed in Finally so that a failing read does not leave it open, and
            ' then the exception still propagates.
            rd.Close()
        End Try
        rd = Nothing

        ' Estrae Quantita' Impegnate da ordini
        Dim ql As GEA_Quantita = GetImpegnatoDaOrdini_GEAQTA(Variante, Magaz, DataConsegnaMax)

        ' Estrae Quantita' Ordinato da Fornitori.
        Dim qo As GEA_Quantita = GetOrdinato_GEAQTA(Variante, Magaz, DataConsegnaMax)

        ' Estrae Quantita  Impegnate da Lavorazioni
        Dim qv As GEA_Quantita = GetImpegnatoDaLavorazioni_GEAQTA(Variante, Magaz)

        ' Estrae Quantita' In Lavorazioni
        Dim qa As GEA_Quantita = GetInLavorazioni_GEAQTA(Variante, Magaz)

        Dim OkTotCarico As Boolean = True

        ' The outputs are reset here, so a Scelta outside 1-9 and 99 returns 0 and "" with
        ' TestoForm holding only the suffix added at the end.
        QtaNum = 0
        QTA_TC = ""
        TestoForm = ""

        ' 1 = carica
        If Scelta = 1 Or Scelta = 99 Then

            QtaNum = TotCaricoNum
            QTA_TC = TotCarico_TC
            TestoForm = "Quantità Caricata"

            GiacTC_QTA(1) = QtaNum
            GiacTC_QTA_TC(1) = QTA_TC
        End If
        ' 2 = scarica
        If Scelta = 2 Or Scelta = 99 Then

            QtaNum = TotScaricoNum
            QTA_TC = TotScarico_TC
            TestoForm = "Quantità Scaricata"

            GiacTC_QTA(2) = QtaNum
            GiacTC_QTA_TC(2) = QTA_TC
        End If
        ' 3 = giacenza
        If (Scelta = 3 Or Scelta = 99) Then

            QtaNum = TotGiacenzaNum
            QTA_TC = TotGiacenza_TC
            TestoForm = "Giacenza"

            GiacTC_QTA(3) = QtaNum
            GiacTC_QTA_TC(3) = QTA_TC
        End If

        ' 4 = impegnato da ordini
        If (Scelta = 4 Or Scelta = 99) Then

            QtaNum = ql.Qta
            QTA_TC = ql.Qta_TC
            TestoForm = "Impegnato Da Ordini Clienti"

            GiacTC_QTA(4) = QtaNum
            GiacTC_QTA_TC(4) = QTA_TC
        End If

        ' 5 = impegnato da lavorazioni
        If (Scelta = 5 Or Scelta = 99) Then

            QtaNum = qv.Qta
            QTA_TC = qv.Qta_TC
            TestoForm = "Impegnato Da Lavorazioni"

            GiacTC_QTA(5) = QtaNum
            GiacTC_QTA_TC(5) = QTA_TC
        End If

        ' 6 = differenza (giacenza - impegnato)
        If (Scelta = 6 Or Scelta = 99) Then

            ' Differenza subtracts both commitments from stock. Giacenza 6, ordini clienti 2 and
            ' lavorazioni 1 give 3.
            QtaNum = TotGiacenzaNum - ql.Qta - qv.Qta

            QTA_TC = TotGiacenza_TC
            QTA_TC = Gea.GEAQTA_Sottrae(QTA_TC, [Global].Conv(ql.Qta_TC, vbString, ""))
            QTA_TC = Gea.GEAQTA_Sottrae(QTA_TC, [Global].Conv(qv.Qta_TC, vbString, ""))

            TestoForm = "Differenza (Giacenza - Impegnato)"

            GiacTC_QTA(6) = QtaNum
            GiacTC_QTA_TC(6) = QTA_TC

        End If

        ' Ordinato da fornitori
        If (Scelta = 7 Or Scelta = 99) Then

            QtaNum = qo.Qta
            QTA_TC = qo.Qta_TC
            TestoForm = "Ordinato a Fornitori"

            GiacTC_QTA(7) = QtaNum
            GiacTC_QTA_TC(7) = QTA_TC
        End If

        ' In Lavorazione
        If (Scelta = 8 Or Scelta = 99) Then

            QtaNum = qa.Qta
            QTA_TC = qa.Qta_TC
            TestoForm = "In Lavorazione"

            GiacTC_QTA(8) = QtaNum
            GiacTC_QTA_TC(8) = QTA_TC
        End If

        ' Disponibilita'
        If (Scelta = 9 Or Scelta = 99) Then

            ' Using the numbers above with 5 ordered from suppliers and 0 in lavorazione gives 6 -
            ' 2 - 1 + 5 + 0 = 8. The TC string goes through the same four operations in the same
            ' order.
            QtaNum = TotGiacenzaNum - ql.Qta - qv.Qta + qo.Qta + qa.Qta

            QTA_TC = TotGiacenza_TC
            QTA_TC = Gea.GEAQTA_Sottrae(QTA_TC, [Global].Conv(ql.Qta_TC, vbString, ""))
            QTA_TC = Gea.GEAQTA_Sottrae(QTA_TC, [Global].Conv(qv.Qta_TC, vbString, ""))
            QTA_TC = Gea.GEAQTA_Somma(QTA_TC, [Global].Conv(qo.Qta_TC, vbString, ""))
            QTA_TC = Gea.GEAQTA_Somma(QTA_TC, [Global].Conv(qa.Qta_TC, vbString, ""))

            TestoForm = "Disponibilità (Giacenza - Impegnato + Ordinato + In Lavorazione)"

            GiacTC_QTA(9) = QtaNum
            GiacTC_QTA_TC(9) = QTA_TC
        End If

        ' The warehouse, article, variant and the final QtaNum are appended to whichever label the
        ' last branch set.
        TestoForm &= " Magazzino:" & Magaz & ", Articolo:" & Codice & " " & Variante & ", " &
                    "Quantità totale:" & QtaNum

    End Sub

#Region "STAMPE"

    ''' <summary>
    ''' <para>stampa giacenze,ordinato impegnato suddiviso per taglie/colori</para>
    ''' </summary>
    ''' <param name="wTipoSta">tipo di stampa 1=giacenze 2=giacenze, ordinato, impegnato</param>
    ''' <param name="PDF">se true la stampa  viene fatta ad un file .pdf</param>
    Sub StampaGiacPerTaglie(ByVal SELEZWHERE As String, ByVal FILTRO_MOVIM As String, _
                               ByVal NOTUSED As Boolean, ByVal wTipoSta As String, _
                               Optional ByVal PDF As Boolean = False)
        ' SELEZWHERE is the full query for the rows to print, one block per row. FILTRO_MOVIM is
        ' passed on as the WhereClause of VisuaGiacenze_TaglieColori. wTipoSta "2" adds the
        ' Giacenza-Impegnato and Disponibilità lines to the Giacenza line.
        Dim Tit As String = "Giacenze"
        Dim pDoc As Object
        Dim Riga As String

        If wTipoSta = "2" Then
            Tit = "Giacenze, Ordinato, Impegnato"
        End If

        pDoc = MyBase.Stampa_DbClassSetPrinter(Printer.TypePrint.Allineata, PDF, "", True, "ASK", "", False)
        '
        If pDoc Is Nothing Then
            ' niente stampante fine
            Exit Sub
        End If

        pDoc.PDoc.DocumentName = "Stampa " & Tit & " per Taglie"

        '''' TITOLI
        Riga = ""
        Riga = ""

        ' The title widths 17 + 40 + 5 put the TAGLIE column at position 62, and the detail rows
        ' below are padded to the same width.
        Riga &= [Global].ConvSSFixedLength("Magazzino", 17, False)
        Riga &= [Global].ConvSSFixedLength("Articolo", 40, False)
        Riga &= [Global].ConvSSFixedLength("Var.", 5, False)
        Riga &= [Global].ConvSSFixedLength("TAGLIE", 70, False)

        pDoc.AddRow(Riga, Printer.TypeOfRow.Titolo)

        Try

            '''''''''' DETTAGLIO
            Dim wCodice As String
            'Indici:
            Dim k As Integer
            Dim ind As Integer = 0
            Dim wImposField As String = ""
            'Totalizzatori dati da passare a Impon/IVA
            Dim wTotaleFattura As Double = 0

            Dim rd As New DBReader(Nothing, Nothing, SELEZWHERE, False, Nothing, True)

            Do While rd.Read
                If Not [Global].IsWebProject Then
                    ' Lets the desktop message loop run during a long read. Web projects skip this
                    ' call.
                    System.Windows.Forms.Application.DoEvents()
                End If
                Try

                    wCodice = [Global].Conv(rd.FieldValue("MM_MOV.MM_CODART"), VariantType.String, "")
                    ' Articolo
                    Dim wDescri As String
                    wDescri = [Global].Conv(rd.FieldValue("MA_ANAG.MA_DESCRI"), VariantType.String, "")

                    Dim wVariante As String = ""
                    Try
                        ' If the query has no MM_VAR column, the read throws and the variant stays
                        ' blank.
                        wVariante = [Global].Conv(rd.FieldValue("MM_MOV.MM_VAR"), VariantType.String, "")
                    Catch ex As Exception
                        Dim br As String = ""
                    End Try

                    ' If reading the warehouse columns fails, wMagaz keeps the global default
                    ' warehouse and its description stays empty.
                    Dim wMagaz As String = Gea.GetGBL_MAGAZ()
                    Dim wDesc_Magaz As String = ""
                    Try
                        wMagaz = [Global].Conv(rd.FieldValue("MM_MOV.MM_MAGAZ"), VariantType.String, "")
                        wDesc_Magaz = [Global].Conv(rd.FieldValue("AN_ANAG.AN_RAGSOC"), VariantType.String, "")
                    Catch ex As Exception
                        Dim br As String = ""
                    End Try

                    ' A separate Maga is loaded for each row's article, so that row's own size and
                    ' colour configuration and its GiacTC arrays are used.
                    Dim wMaga As New Maga(wCodice, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    Dim wTC_Taglie As String = wMaga.TC_Taglie
                    Dim wTC_Colori As String = wMaga.TC_Colori

                    'stampa: codice e descrizione 
                    Dim wCode_Descri As String
                    wCode_Descri = [Global].Conv(wCodice, VariantType.String, "") + " " + [Global].Conv(wMaga.Descri, VariantType.String, "")

                    Riga = ""

                    ' The warehouse takes 5 + 1 + 10 + 1 = 17 characters, which matches the
                    ' "Magazzino" title width.
                    Riga &= [Global].ConvSSFixedLength([Global].Conv(wMagaz, VariantType.String, ""), 5, False) & " "
                    Riga &= [Global].ConvSSFixedLength([Global].Conv(wDesc_Magaz, VariantType.String, ""), 10, False) & " "

                    Dim wLCode As Integer = 10
                    Dim wLDesc As Integer = 28
                    Dim wLVar As Integer = 5

                    ' Code, description and variant always take 45 characters in total. A short
                    ' code gives 10+1+28+1+5, a code over 10 characters gives 18+1+20+1+5, and
                    ' with no variant the description gains 5 and the variant takes 0
                    ' (10+1+33+1+0). This matches the 40 + 5 of the titles.
                    If Len(wCodice) > 10 Then
                        wLCode = 18
                        wLDesc = 20
                    End If

                    If [Global].Conv(wVariante, VariantType.String, "") = "" Then
                        wLDesc = wLDesc + 5
                        wLVar = 0
                    End If

                    Riga &= [Global].ConvSSFixedLength([Global].Conv(wCodice, VariantType.String, ""), wLCode, False) & " "
                    Riga &= [Global].ConvSSFixedLength([Global].Conv(wDescri, VariantType.String, ""), wLDesc, False) & " "
                    Riga &= [Global].ConvSSFixedLength([Global].Conv(wVariante, VariantType.String, ""), wLVar, False)

                    '        taglie ordinate
                    Dim ITG As Integer = 0
                    Dim wTagl() As String = Gea.GetLista_TaglieColori(wTC_Taglie, "T")
                    Dim wCol() As String = Gea.GetLista_TaglieColori(wTC_Colori, "C")
                    Dim wNextTg As String = ""
                    ' Each size is printed right-aligned in 5 characters, and the first entry of
                    ' the list is not printed. ITG counts all entries, so zero means no sizes are
                    ' configured.
                    For Each wNextTg In (wTagl)
                        ITG += 1
                        If ITG > 1 Then
                            Riga &= [Global].ConvSSFixedLength([Global].Conv(wNextTg, VariantType.String, ""), 5, True)
                        End If
                    Next
                    ' Colours are read from index 1, which skips entry 0. When the list has one
                    ' entry or none, lenCol is forced to 1, the out-of-range read of wCol(1) is
                    ' caught, and the colour stays blank.
                    Dim lenCol As Integer = wCol.Count - 1
                    If lenCol <= 0 Then
                        lenCol = 1
                    End If

                    If ITG = 0 Then
                        Riga &= [Global].ConvSSFixedLength("*** TAGLIE E COLORI NON CONFIGURATI ***", 70, False)
                    End If
                    pDoc.AddRow(Riga)

                    'accumulare qta  in base alla chiave e dettaglio:
                    Dim wQtaAcc As Single = 0
                    Dim wQtaAcc_TC As String = ""
                    Dim w As Integer = 0
                    ' Scelta 99 fills all nine GiacTC slots of wMaga, which the loop below reads.
                    ' The ByRef outputs are overwritten right away.
                    wMaga.VisuaGiacenze_TaglieColori(FILTRO_MOVIM, wVariante, wMagaz, 99, wQtaAcc, wQtaAcc_TC, "")

                    For w = 1 To 9

                        Dim wNome As String = ""

                        ' Only slot 3 is always printed. Slots 6 and 9 are printed only when
                        ' wTipoSta is "2", and the other slots have no label and are skipped.
                        If w = 3 Then
                            wNome = "Giacenza"
                        ElseIf w = 6 Then
                            If wTipoSta = "2" Then
                                wNome = "Giacenza-Impegnato"
                            End If
                        ElseIf w = 9 Then
                            If wTipoSta = "2" Then
                                wNome = "Disponibilità"
                            End If
                        End If
                        wQtaAcc = wMaga.GiacTC_QTA(w)
                        wQtaAcc_TC = wMaga.GiacTC_QTA_TC(w)

                        If wNome <> "" Then

                            For k = 1 To lenCol
                                Riga = ""
                                ' 30 blank characters plus a 27-character label plus a 5-character
                                ' colour add up to 62, so the quantities start under the TAGLIE
                                ' title.
                                Riga &= [Global].ConvSSFixedLength([Global].Conv("", VariantType.String, ""), 30, False)

                                If k = 1 Then
                                    Riga &= [Global].ConvSSFixedLength([Global].Conv(wNome, VariantType.String, ""), 27, False)
                                Else
                                    Riga &= [Global].ConvSSFixedLength([Global].Conv("", VariantType.String, ""), 27, False)
                                End If

                                'stampa Colore
                                Dim wColore As String = ""
                                Try
                                    wColore = [Global].Conv(wCol(k), VariantType.String, "")
                                Catch ex As Exception
                                    Dim br As String = ""
                                End Try
                                Riga &= [Global].ConvSSFixedLength([Global].Conv(Mid(wColore, 1, 4), VariantType.String, ""), 5, False)

                                'qta: (list  numero per ITG
                                Dim wNextTagTra As Integer
                                ' At most 16 size columns are printed, each 5 characters wide and
                                ' with no decimals. Each cell is read from the TC string at colour
                                ' row k and size column wNextTagTra, with tab as the separator.
                                Dim lungitg As Integer = Gea.GetGBL_TAGLIECOLORI_MAXTAGLIE()
                                If lungitg > 16 Then
                                    lungitg = 16
                                End If
                                For wNextTagTra = 1 To lungitg
                                    Dim wCampoMemo As String = [Global].Conv([Global].CampoMemoRigaColonna(wQtaAcc_TC, k, wNextTagTra, vbTab), VariantType.String, "")
                                    Dim wQtaTC As Double = [Global].Conv(wCampoMemo, VariantType.Double, "")
                                    Riga &= [Global].ConvNSFormat([Global].Conv(wQtaTC, VariantType.Double, ""), 0, 5, True, False, False, False)
                                Next

                                pDoc.AddRow(Riga)
                            Next

                        End If
                    Next

                    pDoc.AddRow("")

                Catch Err As Exception

                    Dim br As String = ""

                End Try

            Loop

            rd.Close()
            rd = Nothing

        Catch Err As Exception

            ' Errors outside the per-row handler are reported as a printer setup error, and the
            ' document is still sent to print below.
            Call [Global].ErroreGestito(NomePagina, "Stampa " & Tit & " Per Taglie", ErrInt.NoPrinter, "Errore di impostazione stampa", Nothing)
        End Try

        ' 
        Call MyBase.Stampa_DbClassEseguiStampa(pDoc, PDF, True, False, True)

    End Sub
#End Region

    Delegate Sub CaricaTreeViewWpf_DistintaBase_Delegate(ll1 As System.Windows.Controls.TreeView)

End Class
''' -----------------------------------------------------------------------------------------------
''' <summary>
''' Classe per refletion 
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------------------------
Public Class Maga_Reflection

    ''' <summary>
    ''' Base code of the cached ClsMaga. The cached Maga is rebuilt only when a different CodBase
    ''' arrives or none exists yet, so calls for the same code with GetCodiceCliFor, GetElencoTaglie
    ''' and GetElencoColori share one instance.
    ''' </summary>
    Private CodBaseSalva As String = ""
    Private ClsMaga As Maga = Nothing

    ''' <summary>
    ''' Returns "" when the customer/supplier code association setting is off or CodBase is empty.
    ''' Otherwise it asks the cached Maga for CodBase.
    ''' </summary>
    Function GetCodiceCliFor(ByVal Clifor As String, Optional ByVal CodAlt As String = "", Optional ByVal CodBase As String = "") As String

        ' ritorna il codice del cliente/fornitore in base al parametro GBL_ASSOCIA_CODICI_CLIFOR
        If Gea.GetGBL_ASSOCIA_CODICI_CLIFOR() = False Then
            Return ""
        End If
        ' 
        If [Global].Conv(CodBase, VariantType.String, "") = "" Then
            ' non e definito il codice base,  return 

            Return ""
        End If
        If CodBase <> CodBaseSalva Or ClsMaga Is Nothing Then
            ClsMaga = New LormeTo.Maga(CodBase, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        End If
        CodBaseSalva = CodBase
        ' 
        Dim wCocPC As String = Me.ClsMaga.GetCodiceCliFor(Clifor, CodAlt)
        ' 
        Return wCocPC
    End Function

    Function GetDescri() As String
        ' Always returns the fixed placeholder "****".
        Return "****"
    End Function

    Function IsTaglieColori() As Boolean
        Return Gea.GetGBL_TAGLIECOLORI()
    End Function
    Function IsVarianti() As Boolean
        Return Gea.GetGBL_VARIANTI()
    End Function

    Function GetElencoTaglie(Optional ByVal CodBase As String = "") As String()

        If CodBase <> CodBaseSalva Or ClsMaga Is Nothing Then
            ClsMaga = New LormeTo.Maga(CodBase, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        End If
        CodBaseSalva = CodBase
        '
        Return Gea.GetLista_TaglieColori(ClsMaga.TC_Taglie, "T")

    End Function

    Function GetElencoColori(Optional ByVal CodBase As String = "") As String()

        If CodBase <> CodBaseSalva Or ClsMaga Is Nothing Then
            ClsMaga = New LormeTo.Maga(CodBase, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        End If
        CodBaseSalva = CodBase
        '
        Return Gea.GetLista_TaglieColori(ClsMaga.TC_Colori, "C")

    End Function

    ''' <summary>
    ''' Wraps the TC string in a new GEA_Quantita because GEAQTA_GetQtaFromTC takes that structure.
    ''' </summary>
    Function GetQtaFromTC(ByVal QTA_TC As String) As Single
        Dim Quantita As New GEA_Quantita

        Quantita.Qta_TC = QTA_TC

        Return Gea.GEAQTA_GetQtaFromTC(Quantita)

    End Function

    Function CalcolaQTA_TC(ByVal Segno As String, ByVal QTA_TC1 As String, ByVal QTA_TC2 As String) As String
        ' Esegue la somma o la sottrazione di QTA_TC utilizzando il metodo GEAQTA_Operazione. A seconda del valore di Segno.

        Return Gea.GEAQTA_Operazione(Segno, QTA_TC1, QTA_TC2)
    End Function

End Class
