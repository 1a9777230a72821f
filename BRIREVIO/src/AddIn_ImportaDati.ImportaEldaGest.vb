' Copies customers, suppliers, articles and per-customer prices from an Access database opened
' through the Jet OLE DB provider into the program's own Anag, Maga and Listino records. The user
' picks the file in an InputBox, and the import then runs four read loops in a fixed order on one
' shared OleDbConnection: customers, suppliers, articles, then custom price lists. Each loop opens
' its own DBReader, and lookup readers are opened and closed for every row to resolve payment
' terms, product groups and prices. Progress goes to the optional LabelCounter after each record,
' and the connection is closed in a Finally block.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports LormeTo.Gea

Partial Public Module AddIn_ImportaDati

    ''' <summary>
    ''' LabelCounter is passed unchanged to LabelEstr_SetText after every imported record. Nothing
    ''' is imported unless the chosen file exists and the connection opens.
    ''' </summary>
    Sub ImportaDB_EldaGest(Optional ByVal LabelCounter As Object = Nothing)
        Dim Nome As String = "C:\temp\EldaGest.mdb"
        Dim Mess As String = ""
        Mess &= Traduci("Verranno Importati Clienti,Fornitori e Articoli da database EldaGest.") & vbCrLf
        Mess &= Traduci("Inserire il nome del database da importare.")
        Nome = InputBox(Mess, "Importa EldaGest", Nome)
        If ClsB_Base.IO.IOExist(Nome) Then
            Dim Connection As String
            Connection = "Provider=Microsoft.Jet.OleDb.4.0;Data Source="
            Connection &= Nome
            Connection &= ";"
            ' If this returns Nothing, the Else branch shows conversion instructions instead of
            ' importing. The Finally block still runs and closes only a non-Nothing connection.
            Dim DB As System.Data.OleDb.OleDbConnection = ApriConnection_NotGNDB(Connection)
            Try
            If DB IsNot Nothing Then

                Dim Ret As Integer
                Dim DBReader As DBReader
                Dim NumRec As Integer
                '-------------------------------------------------
                '   Importa Clienti
                '-------------------------------------------------
                NumRec = 0
                DBReader = New DBReader
                ' Rows that share a CODICE come oldest DATA_VALID first. Each row builds and saves
                ' an Anag under the same key.
                DBReader.Open("", DB, "SELECT * FROM CLIENTI ORDER BY CODICE, DATA_VALID")
                Do While DBReader.Read
                    Dim Codice As String
                    ' The source code goes through CLng, so a non-numeric Codice throws. Nothing
                    ' here catches that, so the whole import stops.
                    Codice = "0" & ConvNSConZero(CLng(Conv(DBReader.FieldValue("Codice"), VariantType.String)), 4)
                    ' Customer keys get the prefix "0" and supplier keys get "1". A customer and a
                    ' supplier with the same source code therefore never share an Anag key.
                    Dim Anag As New Anag(Codice)
                    Anag.Cliente = True
                    Anag.Fornitore = False
                    Anag.DatiAnag.RagSoc = Conv(DBReader.FieldValue("Rag_soc"), VariantType.String)
                    ' RagSoc still receives the full name, and any part past character 30 is
                    ' copied again into RagSoc2. For a 45-character name, RagSoc2 gets characters
                    ' 31 to 45.
                    If Len(Conv(DBReader.FieldValue("Rag_soc"), VariantType.String)) > 30 Then Anag.DatiAnag.RagSoc2 = Mid(Conv(DBReader.FieldValue("Rag_soc"), VariantType.String), 31)
                    Anag.DatiAnag.Indi = Conv(DBReader.FieldValue("Indirizzo"), VariantType.String)
                    Anag.DatiAnag.Zip = Conv(DBReader.FieldValue("CAP"), VariantType.String)
                    Anag.DatiAnag.Com = Conv(DBReader.FieldValue("Localita"), VariantType.String)
                    Anag.DatiAnag.Prov = Conv(DBReader.FieldValue("Provincia"), VariantType.String)
                    Anag.DatiAnag.Naz = Conv(DBReader.FieldValue("Nazione"), VariantType.String)
                    Anag.PartitaIva = Conv(DBReader.FieldValue("Part_IVA"), VariantType.String)
                    Anag.CodFiscale = Conv(DBReader.FieldValue("Cod_Fiscale"), VariantType.String)
                    ' An empty fiscal code falls back to the VAT number.
                    If Anag.CodFiscale = "" Then Anag.CodFiscale = Anag.PartitaIva
                    Anag.DatiAnag.Telefono = Conv(DBReader.FieldValue("Telefoni"), VariantType.String)
                    Anag.DatiAnag.Fax = Conv(DBReader.FieldValue("Fax"), VariantType.String)
                    Anag.DatiAnag.EMail = Conv(DBReader.FieldValue("E_Mail"), VariantType.String)
                    Anag.DatiAnag.Web = Conv(DBReader.FieldValue("Internet"), VariantType.String)
                    Anag.BANCAAPP.Banca = Conv(DBReader.FieldValue("Descr_Banca"), VariantType.String)
                    Anag.BANCAAPP.Abi = Conv(DBReader.FieldValue("Cod_ABI"), VariantType.String)
                    Anag.BANCAAPP.Cab = Conv(DBReader.FieldValue("Cod_CAB"), VariantType.String)
                    Anag.BANCAAPP.NumCC = Conv(DBReader.FieldValue("Conto_corr"), VariantType.String)
                    Anag.BANCAAPP.IBAN = Conv(DBReader.FieldValue("Cod_IBAN"), VariantType.String)
                    Anag.Note = Conv(DBReader.FieldValue("Note"), VariantType.String)
                    ' The line break is always added, so Note ends with vbCrLf even when Referente
                    ' is empty.
                    Anag.Note = Anag.Note + vbCrLf + Conv(DBReader.FieldValue("Referente"), VariantType.String)
                    Anag.LISTPREF = True
                    ' "24" stays as the payment code unless a CODPAGAM row matches Cod_Pag. Only
                    ' the first matching row is read.
                    Anag.Pagam = "24"
                    Dim CodPag As String
                    CodPag = Conv(DBReader.FieldValue("Cod_Pag"), VariantType.String)
                    Dim DBReaderPag As New DBReader
                    ' CSQL with ConvSQL.Stringa builds the string literal for the query.
                    DBReaderPag.Open("", DB, "SELECT * FROM CODPAGAM WHERE COD_PAGAM = " & CSQL(CodPag, ConvSQL.Stringa))
                    If DBReaderPag.Read Then
                        Anag.Pagam = ImportaDB_TipoPagamentoEsteso(Conv(DBReaderPag.FieldValue("Desc_Pag1"), VariantType.String))
                    End If
                    DBReaderPag.Close()
                    DBReaderPag = Nothing


                    ' A positive return from Salva is reported for this code, but the loop goes on
                    ' and the record is still counted.
                    Ret = Anag.Salva()
                    If Ret > 0 Then Messaggio("Non Inserito codice " & Codice)
                    NumRec += 1
                    LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " (Clienti) : " & NumRec)
                Loop
                DBReader.Close()
                DBReader = Nothing

                '-------------------------------------------------
                '   Importa Fornitori
                '-------------------------------------------------
                NumRec = 0
                DBReader = New DBReader
                DBReader.Open("", DB, "SELECT * FROM FORNITORI ORDER BY CODICE, DATA_VALID")
                Do While DBReader.Read
                    Dim Codice As String
                    ' The same conversion as for customers, with a "1" prefix. A non-numeric
                    ' Codice makes CLng throw here too.
                    Codice = "1" & ConvNSConZero(CLng(Conv(DBReader.FieldValue("Codice"), VariantType.String)), 4)
                    Dim Anag As New Anag(Codice)
                    Anag.Cliente = False
                    Anag.Fornitore = True
                    Anag.DatiAnag.RagSoc = Conv(DBReader.FieldValue("Rag_soc"), VariantType.String)
                    If Len(Conv(DBReader.FieldValue("Rag_soc"), VariantType.String)) > 30 Then Anag.DatiAnag.RagSoc2 = Mid(Conv(DBReader.FieldValue("Rag_soc"), VariantType.String), 31)
                    Anag.DatiAnag.Indi = Conv(DBReader.FieldValue("Indirizzo"), VariantType.String)
                    Anag.DatiAnag.Zip = Conv(DBReader.FieldValue("CAP"), VariantType.String)
                    Anag.DatiAnag.Com = Conv(DBReader.FieldValue("Localita"), VariantType.String)
                    Anag.DatiAnag.Prov = Conv(DBReader.FieldValue("Provincia"), VariantType.String)
                    Anag.DatiAnag.Naz = Conv(DBReader.FieldValue("Nazione"), VariantType.String)
                    Anag.PartitaIva = Conv(DBReader.FieldValue("Part_IVA"), VariantType.String)
                    Anag.CodFiscale = Conv(DBReader.FieldValue("Cod_Fiscale"), VariantType.String)
                    If Anag.CodFiscale = "" Then Anag.CodFiscale = Anag.PartitaIva
                    Anag.DatiAnag.Telefono = Conv(DBReader.FieldValue("Telefoni"), VariantType.String)
                    Anag.DatiAnag.Fax = Conv(DBReader.FieldValue("Fax"), VariantType.String)
                    Anag.DatiAnag.EMail = Conv(DBReader.FieldValue("E_Mail"), VariantType.String)
                    Anag.DatiAnag.Web = Conv(DBReader.FieldValue("Internet"), VariantType.String)
                    Anag.BANCAAPP.Banca = Conv(DBReader.FieldValue("Descr_Banca"), VariantType.String)
                    Anag.BANCAAPP.Abi = Conv(DBReader.FieldValue("Cod_ABI"), VariantType.String)
                    Anag.BANCAAPP.Cab = Conv(DBReader.FieldValue("Cod_CAB"), VariantType.String)
                    Anag.BANCAAPP.NumCC = Conv(DBReader.FieldValue("Conto_corr"), VariantType.String)
                    Anag.BANCAAPP.IBAN = Conv(DBReader.FieldValue("Cod_IBAN"), VariantType.String)
                    Anag.Note = Conv(DBReader.FieldValue("Note"), VariantType.String)
                    Anag.Note = Anag.Note + vbCrLf + Conv(DBReader.FieldValue("Referente"), VariantType.String)
                    Anag.LISTPREF = True
                    ' The default "10" is set on Pagam_F, and a matched payment description
                    ' replaces it.
                    Anag.Pagam_F = "10"
                    Dim CodPag As String
                    CodPag = Conv(DBReader.FieldValue("Cod_Pag"), VariantType.String)
                    Dim DBReaderPag As New DBReader
                    DBReaderPag.Open("", DB, "SELECT * FROM CODPAGAM WHERE COD_PAGAM = " & CSQL(CodPag, ConvSQL.Stringa))
                    If DBReaderPag.Read Then
                        Anag.Pagam_F = ImportaDB_TipoPagamentoEsteso(Conv(DBReaderPag.FieldValue("Desc_Pag1"), VariantType.String))
                    End If
                    DBReaderPag.Close()
                    DBReaderPag = Nothing



                    Ret = Anag.Salva()
                    If Ret > 0 Then Messaggio("Non Inserito codice " & Codice)
                    NumRec += 1
                    LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " (Fornitori) : " & NumRec)
                Loop
                DBReader.Close()
                DBReader = Nothing


                '-------------------------------------------------
                '   Importa Maga
                '-------------------------------------------------
                NumRec = 0
                ' Anagrafica is not used inside the article loop. It is closed through its DBClass
                ' cast once the price lists are done.
                Dim Anagrafica As Anag
                Dim CodForn As String = ""
                Anagrafica = New Anag("")
                DBReader = New DBReader
                DBReader.Open("", DB, "SELECT * FROM ARTICOLI")
                Do While DBReader.Read
                    Dim CodGrup As String
                    Dim DescGrup As String
                    ' The group code is resolved to its description through GRUPPIPROD. When no
                    ' group row matches, Famiglia is set to an empty string.
                    CodGrup = Conv(DBReader.FieldValue("Cod_gruppo"), VariantType.String)
                    DescGrup = ""
                    Dim DBReaderGrup As New DBReader
                    DBReaderGrup.Open("", DB, "SELECT * FROM GRUPPIPROD WHERE Cod_GP = " & CSQL(CodGrup, ConvSQL.Stringa))
                    If DBReaderGrup.Read Then
                        DescGrup = Conv(DBReaderGrup.FieldValue("Desc_GP"), VariantType.String)
                    End If
                    DBReaderGrup.Close()
                    DBReaderGrup = Nothing

                    Dim Codice As String
                    Codice = Conv(DBReader.FieldValue("Codice"), VariantType.String)
                    ' Article codes are kept as text, with no prefix or numeric conversion, so
                    ' CLng cannot fail on them.
                    Dim Maga As New Maga(Codice)
                    ' Descri joins the two short descriptions. DesAgg joins the extended
                    ' description with the second short description.
                    Maga.Descri = Conv(DBReader.FieldValue("Desc_breve1"), VariantType.String) + Conv(DBReader.FieldValue("Desc_breve2"), VariantType.String)
                    Maga.DesAgg = Conv(DBReader.FieldValue("Desc_estesa"), VariantType.String) + Conv(DBReader.FieldValue("Desc_breve2"), VariantType.String)
                    Maga.Famiglia = DescGrup
                    ' Only these two VAT codes are mapped. For any other Cod_IVA, IVA and Esenz
                    ' keep whatever Maga already holds.
                    If Conv(DBReader.FieldValue("Cod_IVA"), VariantType.String) = "004" Then Maga.IVA = 4
                    If Conv(DBReader.FieldValue("Cod_IVA"), VariantType.String) = "110" Then Maga.Esenz = "10"
                    Maga.UnMis1 = Conv(DBReader.FieldValue("UM_base"), VariantType.String)
                    Maga.UnMis2 = Conv(DBReader.FieldValue("UM_alter1"), VariantType.String)
                    Maga.CoeffConv = Conv(DBReader.FieldValue("Fatt_conv1"), VariantType.Single)

                    Dim DBReaderListV As New DBReader
                    ' Only the first row is read, which is the most recent BASE price list entry
                    ' for this article because of the DATA_VALID DESC sort.
                    DBReaderListV.Open("", DB, "SELECT * FROM LISTVEND WHERE COD_LISTINO = 'BASE' AND Cod_articolo = " & CSQL(Codice, ConvSQL.Stringa) & " ORDER BY DATA_VALID DESC")
                    If DBReaderListV.Read Then
                        Maga.PrezzoVendita.Prezzo = Conv(DBReaderListV.FieldValue("Prezzo"), VariantType.Double)
                        Maga.PrezzoVendita.Sc1 = Conv(DBReaderListV.FieldValue("Sconto1"), VariantType.Single)
                        Maga.PrezzoVendita.Sc2 = Conv(DBReaderListV.FieldValue("Sconto2"), VariantType.Single)

                    End If
                    DBReaderListV.Close()
                    DBReaderListV = Nothing

                    Dim DBReaderListA As New DBReader
                    ' The newest purchase price row wins. Rows with the same date are ordered by
                    ' ascending PREZZO, so the lowest price among them is taken.
                    DBReaderListA.Open("", DB, "SELECT * FROM LISTACQ WHERE Cod_articolo = " & CSQL(Codice, ConvSQL.Stringa) & " ORDER BY DATA_VALID DESC, PREZZO")
                    If DBReaderListA.Read Then
                        Maga.PrezzoAcquisto.Prezzo = Conv(DBReaderListA.FieldValue("Prezzo"), VariantType.Double)
                        Maga.PrezzoAcquisto.Sc1 = Conv(DBReaderListA.FieldValue("Sconto1"), VariantType.Single)
                        Maga.PrezzoAcquisto.Sc2 = Conv(DBReaderListA.FieldValue("Sconto2"), VariantType.Single)
                        ' Cod_forn and the cost inputs below are read from the ARTICOLI row, not
                        ' from LISTACQ. They are applied only when a LISTACQ row exists.
                        CodForn = Trim(Conv(DBReader.FieldValue("Cod_forn"), VariantType.String))
                        ' The supplier code is formatted like the supplier keys built in the loop
                        ' above ("1" prefix), so it points to the imported supplier Anag.
                        If CodForn <> "" Then Maga.Forn = "1" & ConvNSConZero(CLng(CodForn), 4)
                        Dim Prezzo As Double
                        Dim Sconto1 As Single
                        Dim Costo As Double
                        Prezzo = Conv(DBReader.FieldValue("Prezzo"), VariantType.Double)
                        Sconto1 = Conv(DBReader.FieldValue("Sconto1"), VariantType.Double)
                        Costo = Prezzo
                        ' Costo is the price minus Sconto1 percent. For example, Prezzo 200 with
                        ' Sconto1 10 gives 200 - 20 = 180. With no positive discount, Costo equals
                        ' Prezzo.
                        If Sconto1 > 0 Then Costo = Conv(Prezzo - (Prezzo * Sconto1 / 100), VariantType.Double)
                        Maga.Costo = Costo
                    End If
                    DBReaderListA.Close()
                    DBReaderListA = Nothing
                    ' Unlike Anag.Salva above, the return value is not checked here, so a failed
                    ' article save is not reported.
                    Maga.Salva()


                    NumRec += 1
                    LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " (Articoli) : " & NumRec)

                Loop
                DBReader.Close()
                DBReader = Nothing

                '-------------------------------------------------
                '   Importa Listini Personalizzati
                '-------------------------------------------------
                Dim StrListino_1 As String = ""
                Dim StrListino_2 As String = ""
                Dim Listino As Listino
                DBReader = New DBReader
                ' The sort groups rows by customer and article with the newest DATA_VALID first.
                ' Comparing keys then saves only the most recent price of each pair.
                DBReader.Open("", DB, "SELECT * FROM LISTPERS order by Cod_cliente, Cod_articolo, data_valid desc")
                Do While DBReader.Read
                    ' Cod_cliente goes through the same "0" prefix as customer keys, so the price
                    ' list is tied to the imported customer Anag.
                    Dim Codice As String = "0" & ConvNSConZero(CLng(Conv(DBReader.FieldValue("Cod_cliente"), VariantType.String)), 4)
                    Dim CodArt As String = Conv(DBReader.FieldValue("Cod_articolo"), VariantType.String)
                    StrListino_2 = Codice & "/" & CodArt
                    ' For example, rows 00007/A1 (newer), 00007/A1 (older) and 00007/B2 save two
                    ' listini, A1 from the newer row and B2. The older A1 row is skipped.
                    If StrListino_1 <> StrListino_2 Then
                        ' Each new pair creates a sales Listino in GBL_EURO with an empty Var,
                        ' keyed by the customer code and the article.
                        Listino = New Listino(New Listino_Chiave With {.Tipo = GEA_TipoListino.Vendite, .CliFor = Codice, .CodArt = CodArt, .Var = "", .Valuta = GBL_EURO, .SaltaLettura = True})
                        Listino.Pre.Prezzo = Conv(DBReader.FieldValue("Prezzo"), VariantType.Double)
                        Listino.Pre.Sc1 = Conv(DBReader.FieldValue("Sconto1"), VariantType.Single)
                        Listino.Pre.Sc2 = Conv(DBReader.FieldValue("Sconto2"), VariantType.Single)
                        Listino.Salva()
                        StrListino_1 = StrListino_2
                        ' Unlike the other loops, progress text here shows the customer/article
                        ' key rather than a running count, and it updates only on saved rows.
                        LabelEstr_SetText(LabelCounter, "Caricamento Listi personalizzato " + Conv(StrListino_2, VariantType.String))
                    End If
                Loop
                DBReader.Close()
                DBReader = Nothing

                CType(Anagrafica, DBClass).Close()


            Else
                ' Shown when the connection could not be opened. The text tells the user how to
                ' rebuild the data into a new Access2000 database and then select that file again.
                Dim StrMess As String = ""
                StrMess &= "Formato Database non valido o non riconosciuto." & vbCrLf
                StrMess &= vbCrLf
                StrMess &= "Convertire il database :" & vbCrLf
                StrMess &= "- Creare un database nuovo con Access2000" & vbCrLf
                StrMess &= "- Importare sul nuovo database le tabelle da dati.mdb. Con Access2000 selezionare File -> Carica Dati Esterni -> Importa, Selezionare dati.mdb, Importare tutte le tabelle" & vbCrLf
                StrMess &= "- Da questa funzione selezionare il database appena creato." & vbCrLf

                Messaggio(StrMess)
            End If
            Finally
            ' Runs whether the import finishes or stops on an exception, such as a CLng failure on
            ' a non-numeric code, so the Access file is always released.
            If DB IsNot Nothing Then DB.Close()
            End Try
        Else
            ' Reached when the path entered in the InputBox does not exist. No connection is
            ' attempted.
            Messaggio("File non trovato")
        End If
    End Sub

End Module
