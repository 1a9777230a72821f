' Imports customers, suppliers and warehouse articles from a Jet (Access .mdb) database that the
' user picks into the application's own records. A single procedure opens the file and reads the
' CLIENTE, FORNITORE and ART_MAG tables in that order. It maps each row onto an Anag or Maga
' object and saves it, updating the optional counter label after each row. Articles are read last,
' after all suppliers have been saved, and each article's supplier code comes from a lookup on the
' row's F_PIVA value. A Try/Finally closes the open reader, the lookup object and the connection
' however the import ends.
Imports ClsB_Base
Imports System.Windows.Controls
Imports LormeTo
Imports ClsB_BaseUC
Imports GarroNor

Partial Public Module AddIn_ImportaDati

#Region " ====== GEA Import DB Promek ====== "


    Sub ImportaDB_Promek(Optional ByVal LabelCounter As Object = Nothing)
        ' Only the default shown in the input box; the user can type any other path.
        Dim PathEXEMenu As String = "C:\temp\Promek.mdb"
        Dim ConnImport As OleDb.OleDbConnection
        Dim Esito As Boolean
        Dim StrConn As String
        Dim Msg As String
        Dim DBNewPath As String
        Dim Rec As DBReader = Nothing
        Dim AnagRicerca As Anag = Nothing
        Dim NumRec As Integer
        Msg = ""
        Msg &= Traduci("Verranno Importati Clienti,Fornitori e Articoli da database Promek.") & vbNewLine
        Msg &= Traduci("Inserire il nome del database da importare.")
        DBNewPath = InputBox(Msg, "Importa Promek", PathEXEMenu)

        ' The import runs only if the entered path exists; otherwise just the "not found" message
        ' is shown.
        If IOExist(DBNewPath) Then
            StrConn = "Provider=Microsoft.Jet.OleDb.4.0;Data Source="
            StrConn &= DBNewPath & ";"
            ' If this call yields Nothing, no table is read and the Else branch shows conversion
            ' instructions instead.
            ConnImport = CType(ClsB_Base.DBFunct.ApriConnection_NotGNDB(StrConn), OleDb.OleDbConnection)
            Try
            If ConnImport IsNot Nothing Then
                NumRec = 0
                Rec = New DBReader
                Rec.Open("", ConnImport, "SELECT * FROM CLIENTE", False)
                Do While Rec.Read
                    ' Customer codes are "0" followed by the ID passed through ConvNSConZero with
                    ' 4, and supplier codes use "1" instead, so a customer and a supplier with the
                    ' same ID get different codes; CLng throws on a non-numeric ID, which stops
                    ' the whole import while Finally still closes what is open.
                    Dim CodAnag As String = "0" & ConvNSConZero(CLng(Conv(Rec.FieldValue("ID"), VariantType.String, "")), 4)
                    Dim Anag As New Anag(CodAnag)
                    Anag.Cliente = True : Anag.Fornitore = False
                    Anag.DatiAnag.RagSoc = Conv(Rec.FieldValue("Nome"), VariantType.String, "")
                    Anag.DatiAnag.Indi = Conv(Rec.FieldValue("Indirizzo"), VariantType.String, "")
                    Anag.DatiAnag.Zip = Conv(Rec.FieldValue("CAP"), VariantType.String, "")
                    Anag.DatiAnag.Com = Conv(Rec.FieldValue("Città"), VariantType.String, "")
                    Anag.DatiAnag.Prov = Conv(Rec.FieldValue("Provincia"), VariantType.String, "")
                    Anag.PartitaIva = Conv(Rec.FieldValue("PIVA"), VariantType.String, "")
                    Anag.CodFiscale = Conv(Rec.FieldValue("CodFis"), VariantType.String, "")
                    ' When the fiscal code is empty, the VAT number is copied into it.
                    If Anag.CodFiscale = "" Then Anag.CodFiscale = Anag.PartitaIva
                    Anag.DatiAnag.Telefono = Conv(Rec.FieldValue("Telefono"), VariantType.String, "")
                    Anag.DatiAnag.Fax = Conv(Rec.FieldValue("Fax"), VariantType.String, "")
                    Anag.DatiAnag.EMail = Conv(Rec.FieldValue("EMail"), VariantType.String, "")
                    Anag.DatiAnag.Cell = Conv(Rec.FieldValue("Cell"), VariantType.String, "")
                    Anag.BANCAAPP.Banca = Conv(Rec.FieldValue("BANCA_APP"), VariantType.String, "")
                    Anag.BANCAAPP.Abi = Conv(Rec.FieldValue("ABI"), VariantType.String, "")
                    Anag.BANCAAPP.Cab = Conv(Rec.FieldValue("CAB"), VariantType.String, "")
                    Anag.BANCAAPP.NumCC = Conv(Rec.FieldValue("CC"), VariantType.String, "")
                    Anag.BANCAAPP.IBAN = Conv(Rec.FieldValue("CIN"), VariantType.String, "")
                    Anag.Pagam = ImportaDB_TipoPagamentoEsteso(Conv(Rec.FieldValue("TIPO_PAG"), VariantType.String, ""))

                    ' The counter is incremented before the save, so the label already counts a
                    ' row whose save then fails.
                    NumRec += 1 : LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " (clienti) : " & NumRec)
                    Esito = Anag.Salva(True)
                Loop
                Rec.Close()
                Rec = Nothing

                ' NumRec restarts at zero so the label counts suppliers separately from customers.
                NumRec = 0
                Rec = New DBReader
                Rec.Open("", ConnImport, "SELECT * FROM FORNITORE", False)
                Do While Rec.Read
                    ' The "1" prefix keeps supplier codes apart from the "0"-prefixed customer
                    ' codes.
                    Dim CodAnag As String = "1" & ConvNSConZero(CLng(Conv(Rec.FieldValue("ID"), VariantType.String, "")), 4)
                    Dim Anag As New Anag(CodAnag)
                    Anag.Cliente = False : Anag.Fornitore = True
                    Anag.DatiAnag.RagSoc = Conv(Rec.FieldValue("Nome"), VariantType.String, "")
                    Anag.DatiAnag.Indi = Conv(Rec.FieldValue("Indirizzo"), VariantType.String, "")
                    Anag.DatiAnag.Zip = Conv(Rec.FieldValue("CAP"), VariantType.String, "")
                    Anag.DatiAnag.Com = Conv(Rec.FieldValue("Città"), VariantType.String, "")
                    Anag.DatiAnag.Prov = Conv(Rec.FieldValue("Provincia"), VariantType.String, "")
                    Anag.PartitaIva = Conv(Rec.FieldValue("PIVA"), VariantType.String, "")
                    Anag.CodFiscale = Conv(Rec.FieldValue("CodFis"), VariantType.String, "")
                    If Anag.CodFiscale = "" Then Anag.CodFiscale = Anag.PartitaIva
                    Anag.DatiAnag.Telefono = Conv(Rec.FieldValue("Telefono"), VariantType.String, "")
                    Anag.DatiAnag.Fax = Conv(Rec.FieldValue("Fax"), VariantType.String, "")
                    ' Unlike customers, suppliers get no e-mail, mobile, account number or IBAN
                    ' from the source row.
                    Anag.BANCAAPP.Banca = Conv(Rec.FieldValue("BANCA_APP"), VariantType.String, "")
                    Anag.BANCAAPP.Abi = Conv(Rec.FieldValue("ABI"), VariantType.String, "")
                    Anag.BANCAAPP.Cab = Conv(Rec.FieldValue("CAB"), VariantType.String, "")
                    Anag.Pagam = ImportaDB_TipoPagamentoEsteso(Conv(Rec.FieldValue("TIPO_PAG"), VariantType.String, ""))

                    NumRec += 1 : LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " (fornitori) : " & NumRec)
                    Esito = Anag.Salva(True)
                Loop
                Rec.Close()
                Rec = Nothing


                ' ----------------- IMPORTAZIONE ARTICOLI MAGAZZINO -----------------
                NumRec = 0
                Dim GruppoArt As String = ""
                Dim ArtMaga As String
                Dim ArtForn As String
                Dim ArtCostoUnLastEurWith4 As Double
                Dim ArtScontoUnLast As Single
                Dim ArtCosto As Double
                Dim ArtQtaMovCar As GEA_Quantita
                Dim Maga As Maga
                ' Anag with an empty code serves only as a helper for GetCodiceFromPIVA; it stays
                ' open for the whole article loop and is closed after it.
                AnagRicerca = New Anag("")
                Rec = New DBReader
                Rec.Open("", ConnImport, "SELECT * FROM ART_MAG", False)
                Do While Rec.Read
                    ArtMaga = Conv(Rec.FieldValue("ART_MARCA"), VariantType.String, "")
                    If GruppoArt <> ArtMaga Then
                        GruppoArt = ArtMaga
                    End If
                    Dim CoArt As String = Conv(Rec.FieldValue("COD_ART"), VariantType.String, "")
                    Maga = New Maga(CoArt)
                    Maga.Descri = Conv(Rec.FieldValue("ART_DESC"), VariantType.String, "")
                    Maga.TipoArt = ArtMaga
                    Maga.IVA = Conv(Rec.FieldValue("PERC_IVA"), VariantType.String, "")
                    Maga.UnMis1 = Conv(Rec.FieldValue("UNIT_MIS"), VariantType.String, "")
                    ArtForn = AnagRicerca.GetCodiceFromPIVA(Conv(Rec.FieldValue("F_PIVA"), VariantType.String, ""))
                    Maga.Forn = ArtForn
                    ' If no supplier is found for the VAT number, the article gets the value of
                    ' Gea.GetGBL_MAGAZ() as its supplier.
                    If Conv(Maga.Forn, VariantType.String, "") = "" Then Maga.Forn = Gea.GetGBL_MAGAZ()
                    ArtCostoUnLastEurWith4 = Conv(Rec.FieldValue("PREZZO_UN_LASTE"), VariantType.Double, "")
                    ArtScontoUnLast = Conv(Rec.FieldValue("SCONTO_UN_LAST"), VariantType.Double, "")
                    ' Cost is the last unit price less the percentage discount: price 100 with
                    ' discount 15 gives 100 - 100 * 15 / 100 = 85; a discount of zero or less
                    ' keeps the full price.
                    ArtCosto = ArtCostoUnLastEurWith4
                    If ArtScontoUnLast > 0 Then
                        ArtCosto = Conv(ArtCostoUnLastEurWith4 - ArtCostoUnLastEurWith4 * ArtScontoUnLast / 100, VariantType.Double, "")
                    End If
                    Maga.Costo = ArtCosto
                    ' The purchase price keeps the gross price and the discount as separate
                    ' values, while Costo holds the net figure computed above.
                    Maga.PrezzoAcquisto.Prezzo = ArtCostoUnLastEurWith4 : Maga.PrezzoAcquisto.Sc1 = ArtScontoUnLast
                    Maga.PrezzoVendita.Prezzo = Conv(Rec.FieldValue("PREZZO_UN_LASTE"), VariantType.Double, "")
                    ' GIACENZA is stored both as a number and as text, with the article's first
                    ' unit of measure, and is handed to the article as the quantity to load.
                    With ArtQtaMovCar
                        .Qta = Conv(Rec.FieldValue("GIACENZA"), VariantType.Single, "")
                        .Qta_TC = Conv(Rec.FieldValue("GIACENZA"), VariantType.String, "")
                        .UnMis = Maga.UnMis1
                    End With
                    Maga.QtaDaCaricare = ArtQtaMovCar
                    ' The counter again restarts from zero for articles, and the label shows the
                    ' running count for each row.
                    NumRec += 1 : LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " (Articoli) : " & NumRec)
                    Esito = Maga.Salva(True)
                Loop
                Rec.Close()
                Rec = Nothing
                AnagRicerca.Close()
                AnagRicerca = Nothing

            Else
                ' Reached when no connection could be opened, for example because the file is not
                ' in a format the Jet provider accepts.
                Msg = ""
                Msg &= "Formato Database non valido o non riconosciuto." & vbNewLine
                Msg &= vbNewLine
                Msg &= "Convertire il database :" & vbNewLine
                Msg &= "- Creare un database nuovo con Access2000" & vbNewLine
                Msg &= "- Importare sul nuovo database le tabelle da dati.mdb. Con Access2000 selezionare File -> Carica Dati Esterni -> Importa, Selezionare dati.mdb, Importare tutte le tabelle" & vbNewLine
                Msg &= "- Da questa funzione selezionare il database appena creato." & vbNewLine
                Messaggio(Msg)
            End If
            Finally
                ' Rec and AnagRicerca are set to Nothing after each normal close, so these checks
                ' close only what an exception left open.
                If Rec IsNot Nothing Then Rec.Close()
                If AnagRicerca IsNot Nothing Then AnagRicerca.Close()
                If ConnImport IsNot Nothing Then ConnImport.Close()
            End Try

        Else
            ' Shown when the entered path does not exist, and nothing is imported.
            Messaggio("Database non trovato")
        End If

    End Sub


#End Region

End Module
