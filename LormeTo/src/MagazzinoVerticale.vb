' Builds import files for a vertical warehouse from article rows and stock-movement rows that are
' queued in memory. The constructor reads the configured folder and picks one of two output
' layouts; if it cannot, it sets the layout to "X" and stores a message. Callers queue rows with
' the AggiungiRiga_ methods, then call the matching InserisciLista_ method. That method turns each
' queued row into a line of SepMM-terminated fields and writes all the lines to a file in the
' configured folder. Both export methods write a .TMP file first and then rename it into place,
' and both return 0 on success or 212 when an exception is caught.
Imports ClsB_Base

''' <summary>
''' One queued article row, held in AL_Articoli until InserisciLista_Articoli formats it.
''' </summary>
Public Structure MagazzinoVerticale_Articoli
    Public CodArt As String
    Public DescArt As String
    Public DescAgg As String
    Public UnMis As String
    Public GiacMin As GEA_Quantita
    Public PesoUnit As Double

    Public Sub SetDefault()
        CodArt = ""
        DescArt = ""
        DescAgg = ""
        UnMis = ""
        GiacMin = GEAQTA_SetQta(GiacMin, 0, "")
        PesoUnit = 0
    End Sub
End Structure

''' <summary>
''' One queued load/unload row. TipoPV defaults to "P", and only the first queued row's TipoPV
''' reaches the file, in the list header.
''' </summary>
Public Structure MagazzinoVerticale_CaricoScarico
    Public TipoPV As String
    Public CodArt As String
    Public QtaCS As GEA_Quantita

    Public Sub SetDefault()
        TipoPV = "P"
        CodArt = ""
        QtaCS = GEAQTA_SetQta(QtaCS, 0, "")
    End Sub
End Structure

Public Class MagazzinoVerticale

    ''' <summary>
    ''' Closes every field, including the last one on a line, in both layouts. The constructor sets
    ''' it to "|".
    ''' </summary>
    Public SepMM As String
    ''' <summary>
    ''' Set to "MOVIMAT" or "MODULA" when the folder is usable, otherwise to "X". For any other
    ''' value the export methods write nothing, yet they still return 0.
    ''' </summary>
    Public TipoEstrazione As String = "" ' MOVIMAT - MODULA
    Public MsgErrore_TipoEstrazione As String = ""
    ''' <summary>
    ''' Target folder taken from the GBL_IMPEXP_MAGAZ_VERTICALE setting. Output file names are
    ''' joined to it with a backslash.
    ''' </summary>
    Public ConnMV As String = ""

    ''' <summary>
    ''' Filled by the AggiungiRiga_ methods. Nothing in this class empties them after an export, so
    ''' a second export call writes again every row queued so far.
    ''' </summary>
    Private AL_Articoli As New ArrayList
    Private AL_CaricoScarico As New ArrayList
    ''' <summary>
    ''' Collects CR/LF-terminated messages across calls to AggiungiRiga_CaricoScarico and
    ''' InserisciLista_CarichiScarichi. Only the constructor resets it.
    ''' </summary>
    Public InserisciLista_CarichiScarichi_MsgErr As String = ""

    Public Sub New()
        SepMM = "|"
        TipoEstrazione = ""

        ConnMV = Conv(GBL_IMPEXP_MAGAZ_VERTICALE, VariantType.String, "")

        Select Case ConnMV
            Case ""
                TipoEstrazione = "X"
                MsgErrore_TipoEstrazione = "Percorso o Stringa di Connessione al Magazzino Verticale non definita nelle Impostazioni"
                Exit Sub

            Case Else
                ' Only a drive-letter path is recognised: for "D:\Export", characters 2-3 are
                ' ":\". Any other string, such as a UNC path, leaves TipoEstrazione empty and
                ' falls through to the "X" branch below.
                If Mid(ConnMV, 2, 2) = ":\" Then
                    ' The padded layout is the default. The unpadded layout is used when the
                    ' upper-cased path contains the tested text, or when the company name contains
                    ' the fixed marker; the marker applies whatever the path is.
                    TipoEstrazione = "MODULA"
                    If InStr(UCase(ConnMV), "MOVIMAT") > 0 Then
                        TipoEstrazione = "MOVIMAT"
                    End If
                    If InStr(UCase(COMPANY_NAME), "RENMEZO") > 0 Then
                        TipoEstrazione = "MOVIMAT"
                    End If
                    ' Creates the folder so that the later writes into ConnMV find it in place.
                    Call IOPathCreate(ConnMV)
                End If
        End Select

        ' Only a recognised layout resets the queues and the error text. The empty-setting case
        ' has already left through Exit Sub before reaching this point.
        If TipoEstrazione = "" Then
            TipoEstrazione = "X"
            MsgErrore_TipoEstrazione = "Percorso o Stringa di Connessione al Magazzino Verticale non riconosciuta"
        Else
            AL_Articoli.Clear()
            AL_CaricoScarico.Clear()
            InserisciLista_CarichiScarichi_MsgErr = ""
        End If
    End Sub



    ''' <summary>
    ''' Copies the arguments into a new row and queues it without any checks; unit fixing and
    ''' formatting happen later, in InserisciLista_Articoli.
    ''' </summary>
    Public Function AggiungiRiga_Articolo(ByVal iCodArt As String, ByVal iDescArt As String, ByVal iDescAgg As String, ByVal iUnMis As String, ByVal iGiacMin As GEA_Quantita, ByVal iPesoUnit As Double) As Long

        Try
            Dim Riga = New MagazzinoVerticale_Articoli

            Riga.SetDefault()

            Riga.CodArt = iCodArt
            Riga.DescArt = iDescArt
            Riga.DescAgg = iDescAgg
            Riga.UnMis = iUnMis
            Riga.GiacMin = iGiacMin
            Riga.PesoUnit = iPesoUnit

            AL_Articoli.Add(Riga)

        Catch ex As Exception
            Return 212
        End Try

        Return 0

    End Function

    Public Function InserisciLista_Articoli() As Long

        Try
            Dim AL_Lista As New ArrayList

            AL_Lista.Clear()

            Dim WProd As New MagazzinoVerticale_Articoli

            For Each WProd In AL_Articoli

                '  Controlla UM

                Dim WUnMis As String = Conv(WProd.UnMis, VariantType.String, "")
                ' Any unit outside the four accepted codes, including an empty one, is exported as
                ' "Pz". The match is case-sensitive, so "Kg" and "pz" both become "Pz".
                Select Case WUnMis
                    Case "Lt", "Pz", "Ml", "Mq"

                    Case Else
                        WUnMis = "Pz"

                End Select

                ' The unit weight is divided by 1000 and narrowed to Single before it is
                ' formatted; for example, PesoUnit 2500 is exported as 2.5.
                Dim WPesoUnit As Single = Conv(WProd.PesoUnit / 1000, VariantType.Single, "")

                Dim WDescAgg As String = Conv(WProd.DescAgg, VariantType.String, "")
                ' Each CR/LF pair becomes an underscore, so a multi-line description cannot split
                ' one article over several file lines. A lone CR or a lone LF is left as it is.
                WDescAgg = WDescAgg.Replace(Convert.ToChar(13) & Convert.ToChar(10), "_")

                Select Case TipoEstrazione

                    Case "MOVIMAT"
                        Dim strProd As String

                        strProd = ""
                        ' Unpadded layout: eleven fields, with fields 6, 7, 8, 10 and 11 left
                        ' empty. The values are neither trimmed nor padded.
                        strProd = strProd + Conv(WProd.CodArt, VariantType.String, "") + SepMM
                        strProd = strProd + Conv(WProd.DescArt, VariantType.String, "") + SepMM
                        strProd = strProd + Conv(WUnMis, VariantType.String, "") + SepMM
                        strProd = strProd + ConvNSFormat(CDbl(WProd.GiacMin.Qta), 2, 0, False, True, False, False) + SepMM
                        strProd = strProd + ConvNSFormat(CDbl(WPesoUnit), 2, 0, False, True, False, False) + SepMM
                        strProd = strProd + SepMM
                        strProd = strProd + SepMM
                        strProd = strProd + SepMM
                        strProd = strProd + Conv(WDescAgg, VariantType.String, "") + SepMM
                        strProd = strProd + SepMM
                        strProd = strProd + SepMM
                        AL_Lista.Add(strProd)

                    Case "MODULA"
                        Dim strProd As String

                        'TIPO SOUTPUT	Aperto	C	Specifica se è possibile immettere articoli uguali/diversi durante la ricerca di un
                        '                   magazzino,richeista, reso, prelievi, ordini, ordinei clienti
                        '                           V: SI
                        '                           F: NO
                        'PRIORITA PRELIEVO   Aperto	N	Indica la lunghezza del numero d'ordine del cliente da utilizzare,valore di
                        '                  default:6	.Attualmente è questo il nr massimo licenziabile
                        '                    Modi di utilizzo degli ordini dei clienti V(i id.Astucci potranno essere inseriti)

                        strProd = ""
                        ' Padded layout: the code is padded to 25 characters and the description
                        ' to 50. PadRight never truncates, so a longer value shifts every later
                        ' column.
                        strProd = strProd + Conv(WProd.CodArt, VariantType.String, "").PadRight(25) + SepMM
                        strProd = strProd + Conv(WProd.DescArt, VariantType.String, "").PadRight(50) + SepMM
                        ' The unit is padded to 2 characters, so each accepted two-letter code
                        ' fills the column exactly.
                        strProd = strProd + WUnMis.PadRight(2) + SepMM

                        Dim WSubGiacDub As Double = Conv(WProd.GiacMin.Qta, VariantType.Double, "")
                        Dim WSubGiacStr As String = ConvNSFormat(WSubGiacDub, 2, 11, False, True, True, True)
                        strProd = strProd + WSubGiacStr + SepMM

                        Dim WSubPesoUniDub As Double = Conv(WPesoUnit, VariantType.Double, "")
                        Dim WSubPesoUniStr As String = ConvNSFormat(WSubPesoUniDub, 4, 11, False, True, True, True)
                        strProd = strProd + WSubPesoUniStr + SepMM

                        ' The remaining columns are constants and are the same for every article.
                        strProd = strProd + "".PadRight(30) + SepMM
                        strProd = strProd + "V " + SepMM
                        strProd = strProd + "000000" + SepMM
                        strProd = strProd + "".PadRight(50) + SepMM
                        strProd = strProd + "0" + SepMM

                        AL_Lista.Add(strProd)


                End Select

            Next


            Select Case TipoEstrazione

                Case "MOVIMAT", "MODULA"
                    ' The name is always the same, so an existing ARTICOLI.IMP is renamed aside
                    ' with a date, time and millisecond suffix rather than overwritten.
                    Dim WFileName As String = ConnMV + "\ARTICOLI.IMP"

                    If IOExist(WFileName) = True Then
                        'Rinomino vecchio file
                        Dim WFileNameBackUP As String = ConnMV + "\ARTICOLI" + "_" + ConvD_AAMMGG(Now) + "_" + ConvD_OOMMSS(Now) + "_" + ConvNSConZero(Now.Millisecond, 3) + ".IMP"
                        Call IOFileRename(WFileName, WFileNameBackUP)

                    End If

                    '  Scrittura del File
                    Call IOWriteTextFile(WFileName + ".TMP", AL_Lista, False, False)

                    '  Rinomina TMP nel I/F del Win
                    Call IOFileRename(WFileName + ".TMP", WFileName)

            End Select

        Catch ex As Exception
            Return 212
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Queues one movement row. If adding it fails, the article code is also appended to
    ''' InserisciLista_CarichiScarichi_MsgErr.
    ''' </summary>
    Public Function AggiungiRiga_CaricoScarico(ByVal iTipoPV As String, ByVal iCodArt As String, ByVal iQtaCS As GEA_Quantita) As Long

        Try
            Dim Riga = New MagazzinoVerticale_CaricoScarico

            Riga.SetDefault()

            Riga.TipoPV = iTipoPV
            Riga.CodArt = iCodArt
            Riga.QtaCS = iQtaCS

            AL_CaricoScarico.Add(Riga)

        Catch ex As Exception
            InserisciLista_CarichiScarichi_MsgErr += "Export fallito Articolo con codice " + iCodArt + Convert.ToChar(13) & Convert.ToChar(10)
            Return 212
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Writes all queued movement rows as one list: a header line built from the first row, then
    ''' one line for each row. wTipo is either a full list number or a short prefix; wDescMov
    ''' defaults to "ORD_DES - " followed by that number.
    ''' </summary>
    Public Function InserisciLista_CarichiScarichi(ByVal wTipo As String, ByVal wDescMov As String) As Long

        Try
            ' An empty queue counts as an error rather than producing an empty file, so no
            ' progressive number is used up.
            If AL_CaricoScarico.Count = 0 Then
                InserisciLista_CarichiScarichi_MsgErr += "Nessun articolo da movimentare" + Convert.ToChar(13) + Convert.ToChar(10)
                Return 212
            End If

            Dim wNumMov As String = wTipo
            If Conv(wNumMov, VariantType.String, "") = "" Then wNumMov = "NO"
            ' For example, wTipo "OR" becomes "OR_" followed by date, time and three-digit
            ' milliseconds. An empty wTipo becomes "NO" and also gets the stamp, since its length
            ' 0 is two or less. A wTipo longer than two characters is used unchanged.
            If wTipo.Length <= 2 Then
                wNumMov = wNumMov + "_" + ConvD_AAMMGG(Now) + "_" + ConvD_OOMMSS(Now) + "_" + ConvNSConZero(Now.Millisecond, 3)
            End If
            Dim WDescrMov As String = wDescMov
            If Conv(WDescrMov, VariantType.String, "") = "" Then WDescrMov = "ORD_DES - " + wNumMov

            Dim AL_Lista As New ArrayList

            AL_Lista.Clear()
            Dim RigaMain As String = ""

            ' Position of the current row, counted from 1. It controls the one-time header and the
            ' row numbers.
            Dim WCon As Integer = 0

            Dim RigaCS As New MagazzinoVerticale_CaricoScarico

            For Each RigaCS In AL_CaricoScarico

                WCon += 1
                Dim WQtaCS As Double = Conv(RigaCS.QtaCS.Qta, VariantType.Double, "")
                Dim WQtaCSVoceOrd As String = ""

                Select Case TipoEstrazione

                    Case "MOVIMAT"
                        'Export per Movimat GEMA --------------------------------------------------------------

                        wNumMov = Mid(wNumMov, 1, 20)
                        ' The unpadded layout truncates the number to 20 characters and the
                        ' description to 50. The padded layout pads these values without
                        ' truncating them.
                        WDescrMov = Mid(WDescrMov, 1, 50)
                        ' The header is written only for the first row, so the TipoPV of later
                        ' rows never reaches the file.
                        If WCon = 1 Then
                            RigaMain = ""

                            RigaMain = RigaMain + Conv(wNumMov, VariantType.String, "") + SepMM
                            RigaMain = RigaMain + Conv(RigaCS.TipoPV, VariantType.String, "") + SepMM
                            RigaMain = RigaMain + Conv(WDescrMov, VariantType.String, "") + SepMM
                            AL_Lista.Add(RigaMain)
                        End If

                        RigaMain = ""
                        RigaMain = RigaMain + Conv(wNumMov, VariantType.String, "") + SepMM
                        ' Row numbers start at 1 here, while the padded layout writes WCon - 1 and
                        ' so starts at 0.
                        RigaMain = RigaMain + Conv(WCon, VariantType.String, "") + SepMM
                        RigaMain = RigaMain + Conv(RigaCS.CodArt, VariantType.String, "") + SepMM
                        RigaMain = RigaMain + SepMM
                        RigaMain = RigaMain + SepMM
                        RigaMain = RigaMain + SepMM
                        ' The quantity uses plain string conversion here, while the padded layout
                        ' sends it through ConvNSFormat.
                        RigaMain = RigaMain + Conv(WQtaCS, VariantType.String, "")
                        RigaMain = RigaMain + SepMM
                        RigaMain = RigaMain + Conv(WQtaCSVoceOrd, VariantType.String, "") + SepMM
                        RigaMain = RigaMain + SepMM
                        RigaMain = RigaMain + SepMM
                        AL_Lista.Add(RigaMain)

                    Case "MODULA"
                        'Export per Modula Lista.imp -------------------------------------------------
                        If WCon = 1 Then
                            RigaMain = ""
                            RigaMain = RigaMain + Conv(wNumMov, VariantType.String, "").PadRight(20) + SepMM
                            RigaMain = RigaMain + Conv(RigaCS.TipoPV, VariantType.String, "").PadRight(1) + SepMM
                            RigaMain = RigaMain + Conv(WDescrMov, VariantType.String, "").PadRight(50) + SepMM
                            AL_Lista.Add(RigaMain)
                        End If

                        RigaMain = ""
                        RigaMain = RigaMain + Conv(wNumMov, VariantType.String, "").PadRight(20) + SepMM
                        Dim RigaMainSub0 As String = ConvNSFormat(CDbl(WCon - 1), 0, 6, False, True, True, True)
                        RigaMain = RigaMain + RigaMainSub0 + SepMM
                        RigaMain = RigaMain + Conv(RigaCS.CodArt, VariantType.String, "").PadRight(25) + SepMM
                        RigaMain = RigaMain + "".PadRight(20) + SepMM
                        RigaMain = RigaMain + "".PadRight(25) + SepMM
                        RigaMain = RigaMain + "".PadRight(2) + SepMM

                        Dim RigaMainSub1 As String = ConvNSFormat(WQtaCS, 2, 11, False, True, True, True)
                        RigaMain = RigaMain + RigaMainSub1 + SepMM

                        ' The trailing columns are blanks of fixed widths 50, 5, 112 and 50.
                        RigaMain = RigaMain + "".PadRight(50) + SepMM
                        RigaMain = RigaMain + "".PadRight(5) + SepMM
                        RigaMain = RigaMain + "".PadRight(112) + SepMM
                        RigaMain = RigaMain + "".PadRight(50) + SepMM
                        AL_Lista.Add(RigaMain)


                End Select

            Next

            Select Case TipoEstrazione

                Case "MOVIMAT", "MODULA"
                    '  Creo il progressivo
                    Dim NumSered As String
                    ' Each list gets its own file, named from a progressive value padded to six
                    ' digits; for example, 42 gives LISTA_000042.IMP. The value is read only after
                    ' all lines have been built.
                    NumSered = LeggiScriviTabellaProgressivi("TA_PRGEST", "MW", True, 0, 0)
                    NumSered = ConvNSConZero(Conv(NumSered, VariantType.Long, ""), 6)

                    Dim WFileName As String = ConnMV + "\LISTA_" + NumSered + ".IMP"

                    If IOExist(WFileName) = True Then
                        'Rinomino vecchio file
                        Dim WFileNameBackUP As String = WFileName + "_" + ConvD_AAMMGG(Now) + "_" + ConvD_OOMMSS(Now) + "_" + ConvNSConZero(Now.Millisecond, 3) + ".IMP"
                        ' If that name already exists, the old file is kept under its full name
                        ' followed by a timestamp and ".IMP".
                        Call IOFileRename(WFileName, WFileNameBackUP)

                    End If

                    '  Scrittura del File
                    Call IOWriteTextFile(WFileName + ".TMP", AL_Lista, False, False)

                    '  Rinomina TMP nel I/F del Win
                    Call IOFileRename(WFileName + ".TMP", WFileName)

            End Select

        Catch ex As Exception
            ' Any exception, including one raised while writing or renaming the file, adds this
            ' generic message and returns 212.
            InserisciLista_CarichiScarichi_MsgErr += "Si è verificato un errore sull'esportazione dei movimenti" + Convert.ToChar(13) + Convert.ToChar(10)
            Return 212
        End Try

        Return 0

    End Function
End Class
