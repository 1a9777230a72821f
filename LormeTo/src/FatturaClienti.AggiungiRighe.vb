' Builds customer-invoice rows from several sources: sales-order rows, ready product rows, fixed
' articles expanded through their bill of materials, and delivery-note (DDT) rows. It also turns
' the loaded invoice into a new saved document. Every add path appends a FattureCliente_Riga to
' FattureCliente_Righe, and most of them run CalcolaConai on the product first. The row-level
' adders return 0 on success and 212 when an exception occurs, and AggiungiDDT uses that code to
' insert a warning row for each DDT row it could not import. CreaNuovoDocumento clears numbering
' and source references, can merge equal rows through RaggruppaRigheFattura, and then calls Salva.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.SqlClient
Imports LormeTo.Gea
Imports ClsB_Base
Imports ClsB_BaseUC

Partial Public Class FatturaClienti
    Inherits Documenti

    ' DA RIGA ORDINE
    Public Function AggiungiRigaDaRigaOrdine(ByVal Ordine As OrdineClienti, ByVal RigaOrdine As OrdiniCliente_Riga, ByVal QtaCons As GEA_Quantita) As Long
        ' Builds an invoice row for the quantity treated as delivered (QtaCons), not the ordered
        ' quantity. VAT comes from CalcolaIVAdaRigaDocImportato, which gets both the order row's
        ' product and the order's VAT. Add is the last step, so an exception returns 212 with
        ' nothing appended.
        Try
            Dim WRiga As New FattureCliente_Riga

            WRiga.SetDefault()
            WRiga.Prodotto = RigaOrdine.Prodotto
            ' ----------------------------------------------------------------------------------------------------------
            ' ATTENZIONE: QUI' LA QUANTITA' DELL'ARTICOLO E' SETTATA CON LA QUANTITA' CONSIDERATA COME CONSEGNATA SULLA 
            '             RIGA ORDINE. L'IMPORTAZIONE PARZIALE E' TRATTATA NELLA FUNZIONE CHIAMANTE ImportaDDTOrdine
            ' ----------------------------------------------------------------------------------------------------------
            WRiga.Prodotto = RigaProdotto_CopiaQta_CalcoloQtaContenitoriPerImportParziali(WRiga.Prodotto, QtaCons) ' Mantiene l'eventuale contenitore e calcola le quantità in base al rapporto tra unità di misura principale e secondaria
            WRiga.Prodotto.Iva = CalcolaIVAdaRigaDocImportato(RigaOrdine.Prodotto, Ordine.Iva)
            WRiga.Prodotto.Lotto = RigaOrdine.Prodotto.Lotto


            ' Only the order number is kept as a reference; the delivery-note reference fields
            ' keep the values set by SetDefault.
            WRiga.NumOrd = Ordine.Numero

            CalcolaConai(WRiga.Prodotto)
            Me.FattureCliente_Righe.Add(WRiga)

        Catch ex As Exception
            Return 212
        End Try

        Return 0
    End Function

    ' DA RIGA BUONO CONSEGNA
    Public Function AggiungiRigaDaProdotto(ByVal Prodotto As Documenti_Riga) As Long
        ' Wraps an already-built product row with no employee, fiscal-receipt, order or
        ' delivery-note reference. RifBol.Data still gets the current time even though no delivery
        ' note is referenced.
        Try
            Dim WRiga As New FattureCliente_Riga

            WRiga.Prodotto = Prodotto
            WRiga.Dipendente = ""
            WRiga.NonStampaPrezzo = False
            WRiga.RifRicFisc = 0
            WRiga.NumOrd = 0
            WRiga.RifBol.Tipo = ""
            WRiga.RifBol.Num = 0
            WRiga.RifBol.TipoBolExt = ""
            WRiga.RifBol.Data = Now

            CalcolaConai(WRiga.Prodotto)
            Me.FattureCliente_Righe.Add(WRiga)

        Catch ex As Exception
            Return 212
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Adds the rows for an article that must appear on every invoice, and an empty code adds
    ''' nothing. If the article has a bill of materials, the article itself is skipped and one row
    ''' is added per component, with that component's quantity.
    ''' </summary>
    Public Sub AggiungiRiga_ArticoloSempreInFattura(wArtDaInserire As String)

        Dim wListaArt As ArrayList
        Dim wQta As Single
        Dim wArtRead As MagaRead


        If Conv(wArtDaInserire, VariantType.String, "") = "" Then Return

        wListaArt = New ArrayList

        wListaArt.Clear()
        ' Each wListaArt entry is either a bare code, which means quantity 1, or a code fixed to
        ' 18 characters followed by the quantity as text. The loop below tells them apart by
        ' length.
        wListaArt.Add(wArtDaInserire)

        Dim Art_Maga = New Maga(wArtDaInserire, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

        If Art_Maga.HasDistintaBase() Then
            ' L'articolo principale non lo inserisco perchè lo trascendo, ma inserisco tutti i componenti imballi inclusi
            wListaArt.Clear()
            For Each DistintaBase As Maga_DistintaBase In Art_Maga.DistintaBases
                ' Encodes a component as its code fixed to 18 characters plus its quantity. For
                ' example, component "AB" with quantity 2 becomes "AB" widened to 18 characters
                ' followed by "2", 19 characters in all.
                wListaArt.Add(ConvSSFixedLength(DistintaBase.CodFiglio, 18, False) + Conv(DistintaBase.Qta, VariantType.String, ""))
            Next
        End If

        For Each wArtDaCariare As String In wListaArt

            wQta = 1

            ' Everything after position 18 is parsed as the quantity. With the 19-character
            ' example above, Mid from 19 gives "2", so wQta = 2, and the first 18 characters are
            ' used as the code.
            If Len(wArtDaCariare) > 18 Then
                wQta = Conv(Mid(wArtDaCariare, 19), VariantType.Single, "")
                wArtDaCariare = Conv(Mid(wArtDaCariare, 1, 18), VariantType.String, "")
            End If

            Dim wFatRega = New FattureCliente_Riga

            wFatRega.SetDefault()
            wFatRega.Prodotto.Art = wArtDaCariare
            ' Description, VAT rate, exemption, revenue account and first unit of measure come
            ' from the article master read here. The extended description goes into the notes only
            ' when the article's DesAggInDoc flag is set.
            wArtRead = Gea.GetMagaRead(wArtDaCariare)
            wFatRega.Prodotto.DescrArt = wArtRead.Descri
            wFatRega.Prodotto.Iva.PercIVA = wArtRead.IVA
            wFatRega.Prodotto.Iva.Esenz = wArtRead.Esenz
            wFatRega.Prodotto.Contropartita = wArtRead.ContrVen


            If wArtRead.DesAggInDoc = True Then
                wFatRega.Prodotto.Note = wArtRead.DesAgg
            End If


            wFatRega.Prodotto.Qta.UnMis = wArtRead.UnMis1
            wFatRega.Prodotto.Qta.Qta = wQta
            wFatRega.Prodotto.Qta.Qta_TC = wQta
            Dim wPrezzi As GEA_Prezzi
            ' The price list is read for quantity 1 whatever wQta is, and the full price structure
            ' replaces the row's price.
            wPrezzi = LeggiListinoCompleto(Conv(wArtDaCariare, VariantType.String, ""), "", Conv(1, VariantType.Single, ""), Nothing)
            wFatRega.Prodotto.Pre = wPrezzi

            Me.FattureCliente_Righe.Add(wFatRega)

        Next

    End Sub

    ''' <summary>
    ''' With SoloRifer, adds a single descriptive row quoting the DDT series, number, extension and
    ''' date; otherwise each DDT row is imported through AggiungiRigaDaRigaDDT. In both cases the
    ''' DDT is then marked as invoiced, and its transport, packing and assembly charges are added to
    ''' the invoice totals.
    ''' </summary>
    Public Sub AggiungiDDT(ByVal ClsDDT As DDTClienti, ByVal SoloRifer As Boolean)

        Dim WRiga As FattureCliente_Riga
        Dim DDTRow As DDTCliente_Riga
        Dim WNumeroDDT As Integer

        ' The DDT number is captured before any row is added and is passed to the marking call
        ' after the rows.
        WNumeroDDT = ClsDDT.Numero
        If SoloRifer = True Then
            WRiga = New FattureCliente_Riga
            WRiga.SetDefault()
            ' The reference row carries no article, so it takes the default revenue account
            ' ContrDefault_Cod.
            WRiga.Prodotto.Contropartita = ContrDefault_Cod
            WRiga.Prodotto.DescrArt = "Rif.DDT N." + Conv(ClsDDT.Num_Es.Serie, VariantType.String, "") + Conv(ClsDDT.Num_Es.Numero, VariantType.String, "") + Conv(ClsDDT.Num_Es.Ext, VariantType.String, "") + " del " + Conv(ClsDDT.Num_Es.Data, VariantType.String, "")
            WRiga.RifBol.Tipo = ClsDDT.Num_Es.Serie
            WRiga.RifBol.Num = ClsDDT.Num_Es.Numero
            WRiga.RifBol.TipoBolExt = ClsDDT.Num_Es.Ext
            WRiga.RifBol.Data = ClsDDT.Num_Es.Data
            Me.FattureCliente_Righe.Add(WRiga)
        Else
            ' Ciclo per importazione DDT nella fattura
            ' --------------------------------------------------------

            For Each DDTRow In ClsDDT.DDTCliente_Righe

                ' A nonzero result (212) means this DDT row threw and was not added. A warning row
                ' naming the DDT is appended in its place, one per failed row.
                If Me.AggiungiRigaDaRigaDDT(ClsDDT, DDTRow) > 0 Then
                    WRiga = New FattureCliente_Riga
                    WRiga.SetDefault()
                    WRiga.Prodotto.Contropartita = ContrDefault_Cod
                    WRiga.Prodotto.DescrArt = "** Articoli non importati DDT.N." + Conv(ClsDDT.Num_Es.Serie, VariantType.String, "") + Conv(ClsDDT.Num_Es.Numero, VariantType.String, "") + Conv(ClsDDT.Num_Es.Ext, VariantType.String, "") + " del " + Conv(ClsDDT.Num_Es.Data, VariantType.String, "") + "**"
                    Me.FattureCliente_Righe.Add(WRiga)
                End If


            Next
        End If

        '-------------------------------------------------
        ' marcatura del DDT come fatturato
        '-------------------------------------------------
        ClsDDT.GeneraFatture_MarcaDDTComeFatturato(WNumeroDDT)
        ' Errors while adding the charges are ignored. The DDT stays marked as invoiced, and any
        ' charge already added before the failure is kept.
        Try
            Me.SpTrasp += Conv(ClsDDT.SpTrasp, VariantType.Double, "")
            Me.SpImb += Conv(ClsDDT.SpImb, VariantType.Double, "")
            Me.SpMontaggio += Conv(ClsDDT.SpMontaggio, VariantType.Double, "")

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Merges DDT rows that share item, variant, price and the three discounts into one invoice row
    ''' with the summed quantity, then appends the merged rows with CONAI computed. The key is the
    ''' article code, or the description when the code is empty, fixed to 18 characters, then
    ''' variant 4, price 11 and each discount 5, 48 characters in all.
    ''' </summary>
    Public Function CompattazioneArticoli(ByVal cDDTCliente_Righe As Collection) As Long

        Dim DDTRow As DDTCliente_Riga
        Dim wCollRighe As New Collection
        Dim wRigaNew As FattureCliente_Riga

        ClearCollection(wCollRighe)

        For Each DDTRow In cDDTCliente_Righe
            ' A row that throws while building its key or merging is skipped silently and never
            ' reaches the invoice.
            Try
                Dim wChiave As String
                wChiave = ""

                ' Determino gli elementi che formano la chiave
                If Conv(DDTRow.Prodotto.Art, VariantType.String, "") <> "" Then
                    wChiave += ConvSSFixedLength(DDTRow.Prodotto.Art, 18, False)
                Else
                    wChiave += ConvSSFixedLength(DDTRow.Prodotto.DescrArt, 18, False)
                End If

                wChiave += ConvSSFixedLength(DDTRow.Prodotto.Var, 4, False)
                wChiave += ConvSSFixedLength(Conv(DDTRow.Prodotto.Pre.Prezzo, VariantType.Double, ""), 11, False)
                wChiave += ConvSSFixedLength(Conv(DDTRow.Prodotto.Pre.Sc1, VariantType.Single, ""), 5, False)
                wChiave += ConvSSFixedLength(Conv(DDTRow.Prodotto.Pre.Sc2, VariantType.Single, ""), 5, False)
                wChiave += ConvSSFixedLength(Conv(DDTRow.Prodotto.Pre.Sc3, VariantType.Single, ""), 5, False)


                ' Example: two rows with the same code, variant, price and discounts and
                ' quantities 3 and 4 give one entry with quantity 7. Remove followed by Add stores
                ' the updated row back under the same key and moves it to the end of the
                ' collection, which changes the output order.
                If wCollRighe.Contains(wChiave) Then
                    Dim wRiga As Documenti_Riga
                    wRiga = wCollRighe(wChiave)
                    wRiga.Qta = GEAQTA_Somma(wRiga.Qta, DDTRow.Prodotto.Qta)
                    wCollRighe.Remove(wChiave)
                    wCollRighe.Add(wRiga, wChiave)
                Else
                    wCollRighe.Add(DDTRow.Prodotto, wChiave)
                End If

            Catch ex As Exception

            End Try
        Next

        ' Only the first DDT row seen for each key supplies price, description and the other
        ' fields; later matches add only their quantity.
        For Each wRigaDoc As Documenti_Riga In wCollRighe

            ' Inserisco rigo fattura
            wRigaNew = New FattureCliente_Riga
            wRigaNew.SetDefault()
            wRigaNew.Prodotto = wRigaDoc
            CalcolaConai(wRigaNew.Prodotto)
            Me.FattureCliente_Righe.Add(wRigaNew)

        Next


    End Function

    ' DA RIGA DDT
    Public Function AggiungiRigaDaRigaDDT(ByVal DDT As DDTClienti, ByVal RigaDDT As DDTCliente_Riga) As Long

        ' Imports one DDT row. When the row has neither a VAT rate nor an exemption, VAT is filled
        ' from the DDT header or, if the header has none either, from the article master.
        ' Employee, order number and every delivery-note reference field are taken from the DDT,
        ' so the invoice row points back to its source. Returns 212 on any exception and 0
        ' otherwise.
        Dim WRiga As FattureCliente_Riga
        Try
            WRiga = New FattureCliente_Riga
            WRiga.SetDefault()
            WRiga.Prodotto = RigaDDT.Prodotto


            If Conv(RigaDDT.Prodotto.Iva.PercIVA, VariantType.Integer, "") = 0 And Conv(RigaDDT.Prodotto.Iva.Esenz, VariantType.String, "") = "" Then
                If Conv(DDT.Iva.PercIVA, VariantType.Integer, "") <> 0 Or Conv(DDT.Iva.Esenz, VariantType.String, "") <> "" Then
                    ' Utilizzo lo stesso codice IVA del DDT di Origine
                    WRiga.Prodotto.Iva = DDT.Iva
                Else
                    ' Provo a leggere la classificazione IVA dell'articolo


                    Dim WArt2 As New MagaRead(RigaDDT.Prodotto.Art, "*", GlobalLanguage.LingDefault)

                    WRiga.Prodotto.Iva.PercIVA = WArt2.IVA
                    WRiga.Prodotto.Iva.Esenz = WArt2.Esenz
                    ' Determino l'aliquota più bassa che se non è = 0 la prendo in considerazione

                    If DDT.Iva.PercIVA <> 0 Then
                        If Conv(WRiga.Prodotto.Iva.Esenz, VariantType.Empty, "") = "" Then

                            If WRiga.Prodotto.Iva.PercIVA = 0 Or WRiga.Prodotto.Iva.PercIVA > DDT.Iva.PercIVA Then
                                WRiga.Prodotto.Iva.PercIVA = DDT.Iva.PercIVA
                            End If

                        End If
                    End If

                End If
            End If

            WRiga.Prodotto.Lotto = RigaDDT.Prodotto.Lotto
            WRiga.Dipendente = DDT.Dipendente
            WRiga.NonStampaPrezzo = False
            WRiga.RifRicFisc = 0
            WRiga.NumOrd = RigaDDT.NumOrd
            WRiga.RifBol.Tipo = DDT.Num_Es.Serie
            WRiga.RifBol.Num = DDT.Num_Es.Numero
            WRiga.RifBol.TipoBolExt = DDT.Num_Es.Ext
            WRiga.RifBol.Data = DDT.Num_Es.Data
            CalcolaConai(WRiga.Prodotto)
            Me.FattureCliente_Righe.Add(WRiga)


        Catch ex As Exception
            Return 212
        End Try

        Return 0
    End Function


    ''' <summary>
    ''' Turns the loaded invoice into a new document. It takes a new progressive number and clears
    ''' the printing and state flags, the numbering, the accounting and warehouse links and the
    ''' per-row references, then saves. It returns the new number, or 0 when rebuilding the rows
    ''' throws or Salva reports an error.
    ''' </summary>
    Public Function CreaNuovoDocumento(Optional ByVal Raggruppa As Boolean = False _
                                       , Optional ByVal NotaCredito As Boolean = False) As Long ' Numero documento creato se ok, 0 se errore
        Dim WRiga As FattureCliente_Riga
        Dim WProgrRiga As Integer

        W_Numero = AssegnaProgr()
        Stampata = False
        OldStampata = False
        StatoFattura = GEA_StatoFatturaClienti.Nessuno
        OldStatoFattura = GEA_StatoFatturaClienti.Nessuno

        ' This must run before the Num_Es fields are cleared below: for a credit note, the number
        ' and date of the invoice being copied are stored as the linked invoice.
        If NotaCredito = True Then
            FattureCollegate_Numero = Conv(Num_Es.Numero, VariantType.String, "")
            FattureCollegate_Data = Conv(Num_Es.Data, VariantType.Date, "")
        End If
        Num_Es.Serie = ""
        Num_Es.Numero = 0
        Num_Es.Ext = ""
        Num_Es.Data = Now.Date
        Num_Partita.Serie = ""
        Num_Partita.Numero = 0
        Num_Partita.Ext = ""
        Num_Partita.Data = #1/1/2000#

        ' The document type changes only for a credit note; otherwise the current type is kept.
        If NotaCredito = True Then CambioTipoDocumento(Gea.GetGBL_TIPOFATTURA_NOTACREDITO())
        InizioTrasp = Now

        DataCons = Now


        RifMovCont = 0
        RifMovCont2 = 0
        RifMovMag = 0

        ' The rows are copied into a new Collection with their fiscal-receipt, order and DDT
        ' references cleared and CONAI recalculated. If anything throws, the method returns 0
        ' before saving, and FattureCliente_Righe still holds the old collection because it is
        ' replaced only after the loop.
        Try
            Dim wCollRighe As New Collection

            ClearCollection(wCollRighe)
            WProgrRiga = 0
            For Each WRiga2 As FattureCliente_Riga In FattureCliente_Righe
                WRiga = WRiga2
                WRiga.RifRicFisc = 0
                WRiga.NumOrd = 0
                WRiga.RifBol.Tipo = ""
                WRiga.RifBol.Num = 0
                WRiga.RifBol.TipoBolExt = ""
                WRiga.RifBol.Data = Now
                CalcolaConai(WRiga.Prodotto)
                WProgrRiga += 1
                wCollRighe.Add(WRiga, Nothing, Nothing, Nothing)
            Next

            FattureCliente_Righe = wCollRighe

        Catch ex As Exception
            Return 0
        End Try

        ' Raggruppamento di righe analoghe
        If Raggruppa Then
            RaggruppaRigheFattura()

            ' After grouping, the merged rows are copied back into the base-class dataset; without
            ' grouping this copy is not made.
            MyBase.CopyCollectionToDataSet(FattureCliente_Righe, Nothing)
        End If

        ' A positive Salva result is treated as failure and mapped to 0; otherwise the new number
        ' W_Numero is returned.
        If Salva(True, Nothing, Nothing, 0, True, 0, True) > 0 Then
            Return 0
        Else
            Return W_Numero
        End If
    End Function


    ''' <summary>
    ''' Merges equal invoice rows by keeping the first row's fields and summing the quantities.
    ''' FattureCliente_Righe is replaced only after every row is processed, so an exception keeps
    ''' the previous collection.
    ''' </summary>
    Private Sub RaggruppaRigheFattura()
        Try
            '-------------------------------------------------------------------------------------
            ' Raggruppamento di righe analoghe
            '----------------------------------------
            ' Creo la nuova collection per le righe fattura raggruppate
            Dim wCollRiga As Collection
            Dim wRigaLetta, wRigaTrovata As FattureCliente_Riga
            Dim wRaggruppa As Boolean
            Dim k As Integer

            wCollRiga = New Collection
            ClearCollection(wCollRiga)
            wRigaLetta = New FattureCliente_Riga
            wRigaTrovata = New FattureCliente_Riga

            For Each WRiga As FattureCliente_Riga In FattureCliente_Righe
                wRigaLetta = WRiga

                wRaggruppa = False
                ' Each row joins the first earlier row with the same article, variant, unit,
                ' price, discounts and employee. Rows without an article code must also have the
                ' same description.
                For k = 1 To wCollRiga.Count

                    ' Collection indexes start at 1, so k runs from 1 to Count.
                    wRigaTrovata = wCollRiga(k)

                    ' Inizializzo il flag di raggruppamento come true
                    Dim wCanRaggruppa As Boolean = True

                    ' Controllo condizioni per poter raggruppare
                    If Conv(wRigaLetta.Prodotto.Art, VariantType.String, "") <> Conv(wRigaTrovata.Prodotto.Art, VariantType.String, "") Then wCanRaggruppa = False
                    If Conv(wRigaLetta.Prodotto.Art, VariantType.String, "") = "" AndAlso Conv(wRigaLetta.Prodotto.DescrArt, VariantType.String, "") <> Conv(wRigaTrovata.Prodotto.DescrArt, VariantType.String, "") Then wCanRaggruppa = False
                    If Conv(wRigaLetta.Prodotto.Var, VariantType.String, "") <> Conv(wRigaTrovata.Prodotto.Var, VariantType.String, "") Then wCanRaggruppa = False
                    If Conv(wRigaLetta.Prodotto.Qta.UnMis, VariantType.String, "") <> Conv(wRigaTrovata.Prodotto.Qta.UnMis, VariantType.String, "") Then wCanRaggruppa = False
                    If Conv(wRigaLetta.Prodotto.Pre.Prezzo, VariantType.Double, "") <> Conv(wRigaTrovata.Prodotto.Pre.Prezzo, VariantType.Double, "") Then wCanRaggruppa = False
                    If Conv(wRigaLetta.Prodotto.Pre.Sc1, VariantType.Single, "") <> Conv(wRigaTrovata.Prodotto.Pre.Sc1, VariantType.Single, "") Then wCanRaggruppa = False
                    If Conv(wRigaLetta.Prodotto.Pre.Sc2, VariantType.Single, "") <> Conv(wRigaTrovata.Prodotto.Pre.Sc2, VariantType.Single, "") Then wCanRaggruppa = False
                    If Conv(wRigaLetta.Prodotto.Pre.Sc3, VariantType.Single, "") <> Conv(wRigaTrovata.Prodotto.Pre.Sc3, VariantType.Single, "") Then wCanRaggruppa = False
                    If Conv(wRigaLetta.Dipendente, VariantType.String, "") <> Conv(wRigaTrovata.Dipendente, VariantType.String, "") Then wCanRaggruppa = False

                    ' Se posso raggruppare le righe, sommo la quantita della riga letta a quella trovata
                    If wCanRaggruppa = True Then
                        wRigaTrovata.Prodotto.Qta = GEAQTA_Somma(wRigaTrovata.Prodotto.Qta, wRigaLetta.Prodotto.Qta)
                        wRaggruppa = True
                        ' Exit For leaves k at the matching position, which the Remove below
                        ' depends on. When nothing matches, k ends past Count but is not used.
                        Exit For
                    End If

                Next
                If wRaggruppa = False Then
                    wCollRiga.Add(wRigaLetta, Nothing, Nothing, Nothing)
                Else
                    ' The merged row is removed and appended again, which moves it to the end.
                    ' Example: rows A(2), B(1), A(3) give A(2), B(1) after two passes. The third
                    ' row matches A at k = 1, so A becomes 5 and is moved, and the result is B(1),
                    ' A(5).
                    wCollRiga.Remove(k)
                    wCollRiga.Add(wRigaTrovata, Nothing, Nothing, Nothing)
                End If

            Next

            Me.FattureCliente_Righe = wCollRiga

        Catch ex As Exception
            Dim wErrore As String = ""
        End Try
    End Sub
End Class
