' At startup, if the DATI folder is missing, it is seeded from whichever template database is
' found, and then global and Gea base setup run. The two importers read fixed-width supplier
' price-list text files line by line into Maga articles and save each one. Both importers switch
' off APPLICATION_LOG_ENABLED for the loop, restore the previous value afterwards, and report a
' running row count through LabelCounter.
Imports AlriNo.AlriNoTP
Imports ClsB_Base
Imports DorroVo
Imports LormeTo


Module ALRINO_MAIN

    Public Sub MainWpf()

        ' If the security check fails, the method returns before any path or database setup takes
        ' place.
        If (Not ClsB_Base.GlobForm.VerificaCodeAccessSecurity()) Then
            Exit Sub
        End If

        ' SetTerzeParti runs both before and after base setup, and any exception it throws is
        ' discarded each time.
        Try
            SetTerzeParti()
        Catch ex As Exception
        End Try
        Dim args() As String = System.Environment.GetCommandLineArgs()

        Const CON_DB_VUOTO_ZIP As String = "DB_Vuoti"
        Const CON_EXT_DB_VUOTO1 As String = ".zip"
        Const CON_DB_VUOTO As String = "AZIENDA_VUOTO"

        Const CON_EXT_DB_VUOTO2 As String = ".MDB"

        Const CON_CARTELLA_DATI As String = "\DATI"

        Const CON_DB_COPIA As String = "\AZIENDA"

        Const CON_EXT_DB_VUOTO3 As String = ".mdf"
        Const CON_EXT_DB_VUOTO4 As String = "_log.ldf"

        Dim PathFileOrigIN1 As String
        Dim PathFileOrig1 As String
        Dim PathFileOrig2 As String
        Dim PathFileOrig3 As String

        Dim PathCartellaDest As String
        Dim PathFileDest1 As String
        Dim PathFileDest2 As String
        Dim PathFileDestLog As String


        ' All paths are built on APPLICATION_PATH; for example, C:\App gives the target
        ' C:\App\DATI\AZIENDA.mdf with its log at C:\App\DATI\AZIENDA_log.ldf.
        PathFileOrigIN1 = [Global].APPLICATION_PATH & "\" & CON_DB_VUOTO_ZIP & CON_EXT_DB_VUOTO1
        PathFileOrig1 = [Global].APPLICATION_PATH & "\" & CON_DB_VUOTO & CON_EXT_DB_VUOTO2

        PathCartellaDest = [Global].APPLICATION_PATH & CON_CARTELLA_DATI
        PathFileDest1 = PathCartellaDest & CON_DB_COPIA & CON_EXT_DB_VUOTO2

        PathFileOrig2 = [Global].APPLICATION_PATH & "\" & CON_DB_VUOTO & CON_EXT_DB_VUOTO3
        PathFileOrig3 = [Global].APPLICATION_PATH & "\" & CON_DB_VUOTO & CON_EXT_DB_VUOTO4

        PathFileDest2 = PathCartellaDest & CON_DB_COPIA & CON_EXT_DB_VUOTO3
        PathFileDestLog = PathCartellaDest & CON_DB_COPIA & CON_EXT_DB_VUOTO4


        ' Seeding happens only when DATI does not exist. The zip is preferred, but only if
        ' SharpZipLib's dll is also present; the .MDB copy comes next, and the .mdf/.ldf pair is
        ' last.
        If Not ClsB_Base.IO.IOPathExist(PathCartellaDest) Then

            If ClsB_Base.IO.IOExist(PathFileOrigIN1) And
                ClsB_Base.IO.IOExist([Global].APPLICATION_PATH & "\ICSharpCode.SharpZipLib.dll") Then

                Dim ris As Integer = Zip.Unzip(PathFileOrigIN1, PathCartellaDest, "")

            ElseIf ClsB_Base.IO.IOExist(PathFileOrig1) Then

                ClsB_Base.IO.IOFileCopy(PathFileOrig1, PathFileDest1, True)

            Else
                If ClsB_Base.IO.IOExist(PathFileOrig2) Then

                    ClsB_Base.IO.IOFileCopy(PathFileOrig2, PathFileDest2, True)

                    ClsB_Base.IO.IOFileCopy(PathFileOrig3, PathFileDestLog, True)

                    ' Only the SQL template branch sets a connection string: it attaches the
                    ' copied mdf through LocalDB and passes it to SetTIPODB.
                    [Global].APPLICATION_DBCONNSTRING = "Provider=SQLOleDb.1;Server=(LocalDB)\v11.0; Integrated Security=true;AttachDBFilename=" &
                            PathFileDest2 & ";Current Language=English;"
                    [Global].APPLICATION_DBNAME = PathFileDest2

                    DBFunct.SetTIPODB([Global].APPLICATION_DBCONNSTRING)

                Else

                    ' End stops the whole process at this point, so no later setup runs.
                    Messaggio("Database Template Mancante o Cartella DATI non copiata", , True)
                    End

                End If
            End If
            ' The IMMAGINI subfolder is created after any of the three seeding branches succeeds.
            ClsB_Base.IO.IOCreateDirectory(PathCartellaDest & "\IMMAGINI")

            Dim FILE_LIST_TABLES As String = [Global].APPLICATION_PATH & "\LIST_TABLES.XML"
            Dim FILE_LIST_COLUMNS As String = [Global].APPLICATION_PATH & "\LIST_COLUMNS.XML"
            Dim FILE_LIST_INDEXES As String = [Global].APPLICATION_PATH & "\LIST_INDEXES.XML"

            ' Any earlier LIST_COLUMNS.XML.OK is deleted first so that the rename below has a free
            ' target name.
            ClsB_Base.IO.IOKill(FILE_LIST_COLUMNS & ".OK", True, False)
            ClsB_Base.IO.IOFileRename(FILE_LIST_COLUMNS, FILE_LIST_COLUMNS & ".OK")

        End If


        ' Global base setup runs before Gea, and both run on every start, not just the first.
        [Global].SetBase(Nothing, False)

        Gea.SetBase()

        Try
            SetTerzeParti()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each line is a fixed-width record: the code is columns 1-18 (left-trimmed), the barcode
    ''' 20-32, the description 33-74, the purchase price 98-108 and the sale price 109-119. Both
    ''' prices are integers in hundredths.
    ''' </summary>
    Public Function ImportaListinoMETEL(ByVal FileTxt As String, CodForn As String, Optional ByVal LabelCounter As Object = Nothing) As Integer

        Dim log As New Log("Inizio ImportaListinoMETEL " & FileTxt)
        Dim PreviousLog As Boolean = APPLICATION_LOG_ENABLED
        ' The previous logging state is kept so it can be restored once the bulk save finishes.
        APPLICATION_LOG_ENABLED = False

        Dim totRowInserite As Integer = 0
        Dim articoli() As String = ClsB_Base.IO.IOReadTextFile(FileTxt)

        Dim Row As String = ""
        Dim DaStampare As String = ""

        Dim article As New Maga("")


        For Each Row In articoli
            Dim CodArt As String = Mid(Row, 1, 9)
            Try
                CodArt = LTrim(Mid(Row, 1, 18))
                article = New Maga(CodArt)
                article.CodBar = Conv(Mid(Row, 20, 13), VariantType.String)

                article.Descri = Conv(Mid(Row, 33, 42), VariantType.String)
                article.Forn = CodForn
                article.Categ = Conv(Mid(Row, 142, 18), VariantType.String)
                article.Famiglia = Conv(Mid(Row, 160, 18), VariantType.String)
                article.UnMis1 = Conv(Mid(Row, 129, 3), VariantType.String)
                ' Prices are in hundredths: "00000012345" becomes 12345 / 100 = 123.45 before
                ' Arrotonda is applied.
                article.PrezzoVendita.Prezzo = Arrotonda(Conv(Mid(Row, 109, 11), VariantType.Integer) / 100)
                article.PrezzoAcquisto.Prezzo = Arrotonda(Conv(Mid(Row, 98, 11), VariantType.Integer) / 100)
                article.Salva(True, , , , , True)
            Catch ex As Exception
                ' A failed article shows a message and the loop moves on to the next line.
                Messaggio("Non e' stato possibile aggiornare l'articolo con codice " & CodArt)
            End Try
            ' The counter increases even when the save failed, so it counts lines processed, not
            ' articles saved.
            totRowInserite += 1

            LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " : " & totRowInserite)

        Next
        If DaStampare <> "" Then article.Salva(True, , , , True)

        APPLICATION_LOG_ENABLED = PreviousLog
        Dim fine As New Log("Fine ImportaListinoMETEL " & FileTxt)
        Return totRowInserite
    End Function
    ''' <summary>
    ''' Only lines whose first character is "R" are imported. Prices carry four implied decimals.
    ''' </summary>
    Public Function ImportaListinoANGAISA(ByVal FileTxt As String, CodForn As String, Optional ByVal LabelCounter As Object = Nothing) As Integer

        Dim log As New Log("Inizio ImportaListinoANGAISA " & FileTxt)
        Dim previousLog As Boolean = APPLICATION_LOG_ENABLED

        APPLICATION_LOG_ENABLED = False

        Dim totRowInserite As Integer = 0
        Dim articoli() As String = ClsB_Base.IO.IOReadTextFile(FileTxt)

        Dim Row As String = ""
        Dim CodArt As String = ""

        Dim article As New Maga("")


        For Each Row In articoli
            If Mid(Row, 1, 1) = "R" Then
                Dim tmp As String = ""
                Try
                    ' The article key joins columns 2-4 with columns 74-88, so the same product
                    ' code from different sources gives different keys.
                    tmp = Conv(Mid(Row, 2, 3)) + Conv(Mid(Row, 74, 15))
                    article = New Maga(tmp, , True)


                    article.CodBar = Conv(Mid(Row, 61, 13), VariantType.String)
                    article.Descri = Conv(Mid(Row, 89, 50), VariantType.String)
                    article.Forn = CodForn
                    article.Famiglia = Conv(Mid(Row, 189, 18), VariantType.String)
                    article.UnMis1 = Conv(Mid(Row, 209, 3), VariantType.String)
                    ' The sale price is replaced only when it is zero or equal to the stored
                    ' purchase price, so a sale price set separately is kept.
                    If article.PrezzoVendita.Prezzo = 0 Or article.PrezzoVendita.Prezzo = article.PrezzoAcquisto.Prezzo Then
                        ' For example, a field value of 1234500 gives 1234500 / 10000 = 123.45.
                        article.PrezzoVendita.Prezzo = Arrotonda(Conv(Mid(Row, 225, 15), VariantType.Integer) / 10000)
                    End If
                    ' The purchase price is always overwritten with the list price. This comes
                    ' after the comparison above, which therefore uses the old purchase price.
                    article.PrezzoAcquisto.Prezzo = Arrotonda(Conv(Mid(Row, 225, 15), VariantType.Integer) / 10000)

                    article.Salva(True)
                Catch ex As Exception
                    Messaggio("Non e' stato possibile aggiornare l'articolo con codice " & tmp)
                End Try
                ' Only "R" lines are counted, whether or not their save succeeded.
                totRowInserite += 1

                LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " : " & totRowInserite)
            End If

        Next
        If CodArt <> "" Then article.Salva(True, , , , True)

        ' Logging returns to the state it had before the import started.
        APPLICATION_LOG_ENABLED = previousLog

        Dim fine As New Log("Fine ImportaListinoANGAISA " & FileTxt)


        Return totRowInserite
    End Function

End Module
