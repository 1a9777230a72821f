' Imports customers, suppliers and articles from CSV files in a user-chosen folder into the
' LormeTo registry and warehouse objects. The two price-list files are read first into keyed
' collections, because the later article pass looks up each article's purchase price and supplier
' in them. Customers, then suppliers, then articles are each saved one row at a time. A failing
' row shows a message and the loop goes on. A shared counter is reset for each file and shown
' through LabelCounter.
Imports ClsB_Base.Global

Partial Public Module AddIn_ImportaDati

    ' ---------------------------------------------------------
    ' <summary>
    ' DB ARTEL ARCA :  importa file csv contenuti in cartella
    ' </summary>
    ' ---------------------------------------------------------
    Public Function ImportaDB_Arca(Optional ByVal LabelCounter As Object = Nothing) As Integer

        ' selezione della cartella contenente i files da importare
        Dim Path As String = "C:\IMPORT"
        ' The prompt text is built in two translated parts joined by a line break, and shown by
        ' the InputBox below.
        Dim MSG As String = ""
        MSG = MSG & Traduci("Verranno Importati Clienti,Fornitori e Articoli da file EXCEL in formato csv estratti da DB Artel Arca.", GlobalLanguage.ITALIANO, True) & vbCrLf
        MSG = MSG & Traduci("Inserire il nome della cartella in cui si trovano i files da importare.", GlobalLanguage.ITALIANO, True)
        ' The default answer is C:\IMPORT, so pressing OK without typing imports from that folder.
        Path = InputBox(MSG, "Importa Artel Arca", Path)
        ' Nothing is read or saved unless the entered folder exists.
        If ClsB_Base.IO.IOPathExist(Path) Then

            Dim buffer() As String
            Dim FileName As String
            Dim buf As String = ""
            ' kont counts the rows handled in the current file and is reset to zero before each
            ' import loop.
            Dim kont As Integer = 0

            ' raddoppio collection
            Dim col1 As New Collection 'clienti
            ' col1 holds customer price-list rows and col2 supplier price-list rows, each keyed by
            ' article code. VB Collection keys are compared without regard to case.
            Dim col2 As New Collection 'fornitori

            ' leggo clienti
            FileName = Path & "\listinoclienti.csv"
            ' Each element of the returned array is one row. Its fields are taken with
            ' CampoMemoRigaColonna by column number.
            buffer = ClsB_Base.IO.IOReadTextFile(FileName)
            For Each buf In buffer
                Dim CodArt As String
                Try
                    ' Column 2 of a price-list row is the article code used as the key. If a code
                    ' repeats, Add throws, the empty Catch drops the row, and the first row for
                    ' that code is kept.
                    CodArt = Conv(CampoMemoRigaColonna(buf, 1, 2), VariantType.String)
                    ' aggiungo in collection
                    col1.Add(buf, CodArt)
                Catch ex As Exception
                End Try
            Next

            ' leggo fornitori
            FileName = Path & "\listinofornitori.csv"
            ' Same keying as the customer list. col2 also supplies the supplier code (column 3)
            ' and purchase price (column 6) used in the article pass.
            buffer = ClsB_Base.IO.IOReadTextFile(FileName)
            For Each buf In buffer
                Dim CodArt As String
                Try
                    CodArt = Conv(CampoMemoRigaColonna(buf, 1, 2), VariantType.String)
                    ' aggiungo in collection
                    col2.Add(buf, CodArt)
                Catch ex As Exception
                End Try
            Next

            ' leggo clienti
            FileName = Path & "\clienti.csv"
            ' Customer rows map columns 1–13 and 29–33 to registry fields. Columns 14–28 are not
            ' read.
            buffer = ClsB_Base.IO.IOReadTextFile(FileName)
            kont = 0
            Dim cli As New LormeTo.Anag
            For Each buf In buffer
                ' The code is read outside the Try, so a failure here is not caught by the per-row
                ' handler.
                Dim CodCli As String = Conv(CampoMemoRigaColonna(buf, 1, 1), VariantType.String)
                Try
                    ' A new Anag is built from the code for each row and then filled and saved.
                    cli = New LormeTo.Anag(CodCli)
                    cli.Cliente = True
                    cli.Fornitore = False
                    cli.DatiAnag.RagSoc = Conv(CampoMemoRigaColonna(buf, 1, 2), VariantType.String)
                    cli.DatiAnag.RagSoc2 = Conv(CampoMemoRigaColonna(buf, 1, 3), VariantType.String)
                    cli.DatiAnag.Indi = Conv(CampoMemoRigaColonna(buf, 1, 4), VariantType.String)
                    cli.DatiAnag.Indi2 = ""
                    cli.DatiAnag.Zip = Conv(CampoMemoRigaColonna(buf, 1, 5), VariantType.String)
                    cli.DatiAnag.Com = Conv(CampoMemoRigaColonna(buf, 1, 6), VariantType.String)
                    cli.DatiAnag.Prov = Conv(CampoMemoRigaColonna(buf, 1, 7), VariantType.String)
                    cli.PartitaIva = Conv(CampoMemoRigaColonna(buf, 1, 11), VariantType.String)
                    cli.CodFiscale = Conv(CampoMemoRigaColonna(buf, 1, 12), VariantType.String)
                    ' When the fiscal code column is empty, the VAT number is used in its place.
                    If cli.CodFiscale = "" Then cli.CodFiscale = cli.PartitaIva
                    cli.DatiAnag.Telefono = Conv(CampoMemoRigaColonna(buf, 1, 8), VariantType.String)
                    cli.DatiAnag.Fax = Conv(CampoMemoRigaColonna(buf, 1, 9), VariantType.String)
                    cli.DatiAnag.EMail = Conv(CampoMemoRigaColonna(buf, 1, 10), VariantType.String)
                    cli.Note = Conv(CampoMemoRigaColonna(buf, 1, 29), VariantType.String)
                    cli.EmailFattCli = Conv(CampoMemoRigaColonna(buf, 1, 30), VariantType.String)
                    cli.EmailOrdCli = Conv(CampoMemoRigaColonna(buf, 1, 31), VariantType.String)
                    cli.EmailOrdFor = Conv(CampoMemoRigaColonna(buf, 1, 32), VariantType.String)
                    cli.BANCAAPP.IBAN = Conv(CampoMemoRigaColonna(buf, 1, 33), VariantType.String)

                    ' Column 13 holds the source payment code. Listed codes map to local codes,
                    ' for example R061 → "24", and any unlisted or empty code becomes "10".
                    Dim cpag As String = Conv(CampoMemoRigaColonna(buf, 1, 13), VariantType.String)
                    Select Case cpag
                        Case "B000"
                            cpag = "50"
                        Case "B030"
                            cpag = "52"
                        Case "B090"
                            cpag = "58"
                        Case "R030", "R032", "R036"
                            cpag = "20"
                        Case "R060", "R061", "R069"
                            cpag = "24"
                        Case "R090", "R091", "R094", "R095"
                            cpag = "27"
                        Case "R120", "R122"
                            cpag = "30"
                        Case Else
                            cpag = "10"
                    End Select
                    cli.Pagam = cpag
                    cli.Salva()
                Catch e As Exception
                    ' A failed customer is reported by code, and the loop continues with the next
                    ' row.
                    Messaggio("Non è stato possibile aggiornare il cliente con codice " & CodCli)
                End Try

                ' The counter goes up for every row, including rows that failed to save, so it
                ' shows rows processed rather than rows saved.
                kont = kont + 1
                LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate", GlobalLanguage.ITALIANO, True) & " (Clienti) : " & kont)
            Next

            ' leggo fornitori
            FileName = Path & "\fornitori.csv"
            buffer = ClsB_Base.IO.IOReadTextFile(FileName)
            kont = 0
            For Each buf In buffer
                Dim CodFor As String = Conv(CampoMemoRigaColonna(buf, 1, 1), VariantType.String)
                ' Supplier codes are rebuilt as "1" plus characters 2–5 of the source code. For
                ' example, "F0123" becomes "10123". A shorter code gives fewer characters after
                ' the "1".
                CodFor = "1" & Mid(CodFor, 2, 4)
                Try
                    cli = New LormeTo.Anag(CodFor)
                    cli.Cliente = False
                    cli.Fornitore = True
                    cli.DatiAnag.RagSoc = Conv(CampoMemoRigaColonna(buf, 1, 2), VariantType.String)
                    cli.DatiAnag.RagSoc2 = Conv(CampoMemoRigaColonna(buf, 1, 3), VariantType.String)
                    cli.DatiAnag.Indi = Conv(CampoMemoRigaColonna(buf, 1, 4), VariantType.String)
                    cli.DatiAnag.Indi2 = ""
                    cli.DatiAnag.Zip = Conv(CampoMemoRigaColonna(buf, 1, 5), VariantType.String)
                    cli.DatiAnag.Com = Conv(CampoMemoRigaColonna(buf, 1, 6), VariantType.String)
                    cli.DatiAnag.Prov = Conv(CampoMemoRigaColonna(buf, 1, 7), VariantType.String)
                    cli.PartitaIva = Conv(CampoMemoRigaColonna(buf, 1, 11), VariantType.String)
                    cli.CodFiscale = Conv(CampoMemoRigaColonna(buf, 1, 12), VariantType.String)
                    If cli.CodFiscale = "" Then cli.CodFiscale = cli.PartitaIva
                    cli.DatiAnag.Telefono = Conv(CampoMemoRigaColonna(buf, 1, 8), VariantType.String)
                    cli.DatiAnag.Fax = Conv(CampoMemoRigaColonna(buf, 1, 9), VariantType.String)
                    cli.DatiAnag.EMail = Conv(CampoMemoRigaColonna(buf, 1, 10), VariantType.String)
                    cli.Note = Conv(CampoMemoRigaColonna(buf, 1, 29), VariantType.String)
                    cli.EmailFattFor = Conv(CampoMemoRigaColonna(buf, 1, 30), VariantType.String)
                    ' For suppliers, EmailOrdCli comes from column 32 and EmailOrdFor from column
                    ' 31, the reverse of the customer mapping above.
                    cli.EmailOrdCli = Conv(CampoMemoRigaColonna(buf, 1, 32), VariantType.String)
                    cli.EmailOrdFor = Conv(CampoMemoRigaColonna(buf, 1, 31), VariantType.String)
                    cli.BANCAAPP.IBAN = Conv(CampoMemoRigaColonna(buf, 1, 33), VariantType.String)

                    ' Supplier payment mapping repeats the customer table, adds CON1 and RID/RID1,
                    ' and is stored in Pagam_F instead of Pagam.
                    Dim cpag As String = Conv(CampoMemoRigaColonna(buf, 1, 13), VariantType.String)
                    Select Case cpag
                        Case "B000"
                            cpag = "50"
                        Case "B030"
                            cpag = "52"
                        Case "B090"
                            cpag = "58"
                        Case "R030", "R032", "R036"
                            cpag = "20"
                        Case "R060", "R061", "R069"
                            cpag = "24"
                        Case "R090", "R091", "R094", "R095"
                            cpag = "27"
                        Case "R120", "R122"
                            cpag = "30"
                        ' These two extra cases exist only in the supplier table. A customer with
                        ' CON1 or RID falls through to "10".
                        Case "CON1"
                            cpag = "06"
                        Case "RID", "RID1"
                            cpag = "07"
                        Case Else
                            cpag = "10"
                    End Select
                    ' Pagam_F holds the supplier-side payment code, separate from the
                    ' customer-side Pagam set in the previous loop.
                    cli.Pagam_F = cpag
                    cli.Salva()
                Catch e As Exception
                    Messaggio("Non è stato possibile aggiornare il cliente con codice " & CodFor)
                End Try

                ' The progress label is labelled "(fornitori)" and counts every row, failed or
                ' not.
                kont = kont + 1
                LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate", GlobalLanguage.ITALIANO, True) & " (fornitori) : " & kont)
            Next

            ' leggo articoli
            FileName = Path & "\articoli.csv"
            ' Article rows supply the code (column 1), description (2), unit of measure (4),
            ' family (5) and category (6). Prices come from the two price-list collections.
            buffer = ClsB_Base.IO.IOReadTextFile(FileName)
            kont = 0
            Dim ART As New LormeTo.Maga()
            For Each buf In buffer
                Dim CodArt As String = Conv(CampoMemoRigaColonna(buf, 1, 1), VariantType.String)
                Try
                    ' CodBar is always cleared, so any existing barcode is replaced with an empty
                    ' string on save.
                    ART = New LormeTo.Maga(CodArt)
                    ART.CodBar = ""
                    ART.Descri = Conv(CampoMemoRigaColonna(buf, 1, 2), VariantType.String)

                    ' cerco su colelction1 (clienti) e 2 ( fornitori)
                    Dim cforn As String = LormeTo.Gea.GetGBL_MAGAZ()
                    ' Both prices start at 0 and stay 0 when the article has no row in the
                    ' matching price list.
                    Dim PrzAcq As Double = 0
                    Dim PrzVen As Double = 0
                    Try
                        ' Item throws when the key is missing. The empty Catch then skips the
                        ' supplier and purchase-price assignments for this article.
                        Dim s As String = col2.Item(CodArt)
                        cforn = Conv(CampoMemoRigaColonna(s, 1, 3), VariantType.String)
                        ' The supplier code comes from characters 3–6 of column 3 with a leading
                        ' "1". For example, "XX0123" becomes "10123". This differs from the
                        ' characters 2–5 used for supplier records.
                        cforn = "1" & Mid(cforn, 3, 4)
                        ' Supplier code 10010 is redirected to 10276 before being assigned.
                        If cforn = "10010" Then cforn = "10276"
                        ' ART.Forn is set only when the article is found in col2. Otherwise the
                        ' GetGBL_MAGAZ default held in cforn is not assigned.
                        ART.Forn = cforn
                        PrzAcq = Conv(CampoMemoRigaColonna(s, 1, 6), VariantType.Double)
                    Catch e As Exception

                    End Try
                    Try
                        ' The sale price is column 6 of the customer price-list row with the same
                        ' article code.
                        Dim s As String = col1.Item(CodArt)
                        PrzVen = Conv(CampoMemoRigaColonna(s, 1, 6), VariantType.Double)
                    Catch e As Exception
                    End Try
                    ART.Categ = Conv(CampoMemoRigaColonna(buf, 1, 6), VariantType.String)
                    ART.Famiglia = Conv(CampoMemoRigaColonna(buf, 1, 5), VariantType.String)
                    ART.UnMis1 = Conv(CampoMemoRigaColonna(buf, 1, 4), VariantType.String)
                    ART.PrezzoVendita.Prezzo = PrzVen
                    ART.PrezzoAcquisto.Prezzo = PrzAcq
                    ' Salva is called with True. Its returned value is kept in k.
                    Dim k As Integer = ART.Salva(True)
                Catch e As Exception
                    Messaggio("Non è stato possibile aggiornare l'articolo con codice " & CodArt)
                End Try

                ' As in the other loops, the article counter includes rows whose save threw.
                kont = kont + 1
                LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate", GlobalLanguage.ITALIANO, True) & " (Articoli) : " & kont)
            Next

        End If


    End Function

End Module
