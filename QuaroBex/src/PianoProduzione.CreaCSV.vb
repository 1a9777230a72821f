' Exports a production plan to semicolon-separated CSV files, turns its simulated purchase rows
' into purchase-proposal orders, and deletes a plan. CreaCSV builds one line per plan row and
' reuses the last looked-up order's header fields while consecutive rows share the same order
' reference. For each row with causale "A" whose article has a bill of materials, it also writes a
' separate file of child components. Salva_ProposteDOrdineAFornitore makes two passes over the
' simulated rows: one collects distinct supplier codes, the other fills one order per code. Numero
' exposes W_Numero, which Elimina sets before deleting.
Imports Global_Auto = ClsB_Base.[Global]

Partial Public Class PianoProduzione
    Inherits ClsB_Base.DBClass

    Sub CreaCSV()
        Dim W_NomeFileCSV As String
        Dim W_RigaToPrint As String
        Dim W_row As Integer
        Dim W_RifOrd As Long
        Dim W_OldRifOrd As Long
        Dim w_OC As LormeTo.OrdineClienti
        Dim w_RifOrdStr As String
        Dim w_Magar As LormeTo.MagaRead

        ' The main file is named from the "PRODUZ" archive path, a prefix from Gea, "PP_" and the
        ' plan number, e.g. plan 15 gives PP_15.CSV in that folder.
        W_NomeFileCSV = Global_Auto.GetPath_Archivio("PRODUZ") & "\" & Gea.GED_AddPref2FileName() & "PP_" & Me.Numero & ".CSV"
        Dim W_Prodotto As Global.QuaroBex.PianiProduzione_Riga
        W_row = 0
        Dim W_Lista As New ArrayList

        ' These two variables cache the last order looked up; the initial ";;;;" keeps four empty
        ' columns until a real order is read.
        W_OldRifOrd = 0
        w_RifOrdStr = ";;;;"

        For Each W_Prodotto In Me.PianiProduzione_Righe
            W_row = W_row + 1

            W_RigaToPrint = ""
            W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv(Me.Numero, VariantType.String) & ";"
            W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv(W_row, VariantType.String) & ";"
            W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv(W_Prodotto.RifOrd, VariantType.String) & ";"

            W_RifOrd = Global_Auto.Conv(W_Prodotto.RifOrd, VariantType.Long)

            ' Case 0 is tested first, so a row without an order reference never uses the cache
            ' even though W_OldRifOrd also starts at 0; only consecutive rows reuse it, so
            ' references 5, 7, 5 load order 5 twice.
            Select Case W_RifOrd
                Case 0
                    ' Four empty fields keep the columns aligned with rows that have an order:
                    ' number, date, destination code and shipping name.
                    W_RigaToPrint = W_RigaToPrint & ";;;;"
                Case W_OldRifOrd
                    W_RigaToPrint = W_RigaToPrint & w_RifOrdStr
                Case Else

                    w_OC = New LormeTo.OrdineClienti(W_Prodotto.RifOrd)

                    w_RifOrdStr = ""
                    ' Series and number are joined with no separator into a single column.
                    w_RifOrdStr = w_RifOrdStr & Global_Auto.Conv(w_OC.Num_Es.Serie, VariantType.String) & Global_Auto.Conv(w_OC.Num_Es.Numero, VariantType.String) & ";"
                    w_RifOrdStr = w_RifOrdStr & Global_Auto.ConvD_GGMMAAAA(Global_Auto.Conv(w_OC.Num_Es.Data, VariantType.Date)) & ";"
                    w_RifOrdStr = w_RifOrdStr & Global_Auto.Conv(w_OC.CliForDest, VariantType.String) & ";"
                    w_RifOrdStr = w_RifOrdStr & Global_Auto.Conv(w_OC.DatiAnagSped.RagSoc, VariantType.String) & ";"

                    ' Updating the cache here is what lets the next row with the same reference
                    ' skip loading the order.
                    W_OldRifOrd = Global_Auto.Conv(W_Prodotto.RifOrd, VariantType.Long)

                    W_RigaToPrint = W_RigaToPrint & w_RifOrdStr
            End Select

            W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv(W_Prodotto.Art, VariantType.String) & ";"

            w_Magar = Gea.GetMagaRead(Global_Auto.Conv(W_Prodotto.Art, VariantType.String))
            W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv(w_Magar.Descri, VariantType.String) & ";"

            ' Causale "A" prints the fixed code "ASS" instead of the processing type, and the same
            ' test below triggers the bill-of-materials file.
            If W_Prodotto.CAUSALE_LAVORAZIONE = "A" Then
                W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv("ASS", VariantType.String) & ";"
            Else
                W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv(W_Prodotto.TIPO_LAVORAZIONE, VariantType.String) & ";"
            End If
            W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv(W_Prodotto.QtaPP.Qta, VariantType.String) & ";"
            ' This column is always left empty.
            W_RigaToPrint = W_RigaToPrint & ";"

            ' Delivery dates on or before 1 Jan 2016 leave the field empty instead of printing a
            ' date.
            If Global_Auto.Conv(W_Prodotto.DataConsegnaOrdine, VariantType.Date) > #1/1/2016# Then
                W_RigaToPrint = W_RigaToPrint & Global_Auto.ConvD_GGMMAAAA(Global_Auto.Conv(W_Prodotto.DataConsegnaOrdine, VariantType.Date)) & ";"
            Else
                W_RigaToPrint = W_RigaToPrint & ";"
            End If

            W_RigaToPrint = W_RigaToPrint & Global_Auto.ConvD_GGMMAAAA(Global_Auto.Conv(W_Prodotto.Data_Pianificazione, VariantType.Date)) & ";"

            W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv(W_Prodotto.DALRIVIK, VariantType.String) & ";"
            W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv(W_Prodotto.Terzista, VariantType.String) & ";"
            W_RigaToPrint = W_RigaToPrint & Global_Auto.Conv(W_Prodotto.LottoOrdine, VariantType.String) & ";"
            W_Lista.Add(W_RigaToPrint)

            'ESPLODO LA DISTINTA PER PASSARE I FIGLI ALLA FASE
            If W_Prodotto.CAUSALE_LAVORAZIONE = "A" Then
                Dim W_Reader As New LormeTo.Maga(Global_Auto.Conv(W_Prodotto.Art, VariantType.String), True, False)

                If W_Reader.HasDistintaBase Then
                    ' Each child file adds the row counter, e.g. plan 15 row 3 gives PP_15_3.CSV;
                    ' its second column repeats that counter to tie it to the main file.
                    Dim W_NomeFileCSVDistinta As String = Global_Auto.GetPath_Archivio("PRODUZ") & "\" & Gea.GED_AddPref2FileName() & "PP_" & Me.Numero & "_" & W_row & ".CSV"
                    Dim W_ListaDB As New ArrayList

                    Dim W_DB As LormeTo.Maga_DistintaBase
                    For Each W_DB In W_Reader.DistintaBases

                        Dim W_CompTC As New LormeTo.Distinta_TC_DistintaBase
                        W_CompTC.CodFiglio = W_DB.CodFiglio
                        W_CompTC.CodFiglio_Desc = W_DB.Descri
                        W_CompTC.VarFiglio = ""
                        W_CompTC.Qta = W_DB.Qta
                        W_CompTC.Qta_TC = W_DB.Qta
                        W_CompTC.PosDis = W_DB.PosDis
                        W_CompTC.Note = W_DB.Note

                        Dim W_RigaToPrintDistinta As String = ""
                        W_RigaToPrintDistinta = W_RigaToPrintDistinta & Global_Auto.Conv(Me.Numero, VariantType.String) & ";"
                        W_RigaToPrintDistinta = W_RigaToPrintDistinta & Global_Auto.Conv(W_row, VariantType.String) & ";"

                        W_RigaToPrintDistinta = W_RigaToPrintDistinta & Global_Auto.Conv(W_DB.CodFiglio, VariantType.String) & ";"
                        W_RigaToPrintDistinta = W_RigaToPrintDistinta & Global_Auto.Conv(W_DB.Descri, VariantType.String) & ";"
                        ' The child quantity is the planned quantity times the quantity per unit
                        ' in the bill, e.g. 10 planned with 2.5 per unit gives 25.
                        W_RigaToPrintDistinta = W_RigaToPrintDistinta & Global_Auto.Conv((W_Prodotto.QtaPP.Qta * W_DB.Qta), VariantType.String) & ";"
                        W_RigaToPrintDistinta = W_RigaToPrintDistinta & ";"
                        W_ListaDB.Add(W_RigaToPrintDistinta)
                    Next

                    ' Child files are written during the loop, so an exception on a later row
                    ' leaves them on disk without the main file.
                    ClsB_Base.IO.IOWriteTextFile(W_NomeFileCSVDistinta, W_ListaDB)
                End If
            End If
        Next

        ' The main file is written only after every row has been processed.
        ClsB_Base.IO.IOWriteTextFile(W_NomeFileCSV, W_Lista)

    End Sub

    Sub Salva_ProposteDOrdineAFornitore()
        Dim w_Lista As New Collection

        Global_Auto.ClearCollection(w_Lista)

        Dim w_Prodotto As Global.QuaroBex.PianiProduzione_Simula_RigaDaOrdinare
        For Each w_Prodotto In PianiProduzione_Simula_RigheDaOrdinare
            ' Adding an existing key to the Collection throws, and this Try swallows it, so each
            ' supplier code is kept once, in first-seen order; any other error on a row is also
            ' ignored.
            Try
                If Global_Auto.Conv(w_Prodotto.QtaDaAcq.Qta, VariantType.Single) > 0 Then
                    Dim w_CodFornit As String = Global_Auto.Conv(w_Prodotto.CodForn, VariantType.String)
                    ' Rows without a supplier are grouped under the code returned by GetGBL_MAGAZ.
                    If Global_Auto.Conv(w_CodFornit, VariantType.String) = "" Then w_CodFornit = Gea.GetGBL_MAGAZ()
                    'DEVONO ESSERE TUTTI UGUALI: UN FORNITORE UN ORDINE
                    w_Lista.Add(Global_Auto.Conv(w_CodFornit, VariantType.String), Global_Auto.Conv(w_CodFornit, VariantType.String))
                End If
            Catch ex As Exception

            End Try
        Next

        Dim W_Codice As String = ""
        ' Each distinct supplier code produces exactly one proposal order.
        For Each W_Codice In w_Lista
            'DEVONO ESSERE TUTTI UGUALI: UN FORNITORE UN ORDINE
            Dim w_OC As New LormeTo.OrdineClienti
            w_OC.DisableTransaction = True

            ' The header uses the proposal order type, the supplier as both billing and
            ' destination party, company shipping data and today's date.
            w_OC.TipoDocumento = Gea.GetGBL_TIPOORDINE_PROPOSTAORDINEACQUISTO()
            w_OC.CliForFat = W_Codice
            w_OC.CambioCliForFat(W_Codice)
            w_OC.CliForDest = W_Codice
            w_OC.CambioCliForDest(W_Codice)
            w_OC.DatiAnagSped = Gea.GetDatiAnagCompany
            w_OC.Num_Es.Data = Now.Date
            w_OC.Num_Es.Numero = 0
            w_OC.Causale = Gea.GetGBL_CAUSALI_ACQUISTO()

            ' This second pass must repeat the quantity filter and the empty-supplier fallback of
            ' the first pass, otherwise a collected code could get an order with no rows.
            For Each w_Prodotto In PianiProduzione_Simula_RigheDaOrdinare
                If Global_Auto.Conv(w_Prodotto.QtaDaAcq.Qta, VariantType.Single) > 0 Then
                    Dim w_CodFornit As String = Global_Auto.Conv(w_Prodotto.CodForn, VariantType.String)
                    If Global_Auto.Conv(w_CodFornit, VariantType.String) = "" Then w_CodFornit = Gea.GetGBL_MAGAZ()
                    'DEVONO ESSERE TUTTI UGUALI: UN FORNITORE UN ORDINE
                    If Global_Auto.Conv(W_Codice, VariantType.String) = Global_Auto.Conv(w_CodFornit, VariantType.String) Then
                        Dim w_Magar As New LormeTo.MagaRead(Global_Auto.Conv(w_Prodotto.Art, VariantType.String))

                        Dim w_RigaOC As New LormeTo.OrdiniCliente_Riga
                        w_RigaOC.SetDefault()

                        w_RigaOC.Prodotto.Art = Global_Auto.Conv(w_Prodotto.Art, VariantType.String)
                        w_RigaOC.Prodotto.DescrArt = w_Magar.Descri
                        w_RigaOC.Prodotto.Var = Global_Auto.Conv(w_Prodotto.Var, VariantType.String)
                        w_RigaOC.Prodotto.Qta = w_Prodotto.QtaDaAcq
                        ' The price is read from the price list using article, variant and
                        ' quantity.
                        w_RigaOC.Prodotto.Pre = w_OC.LeggiListinoCompleto(w_RigaOC.Prodotto.Art, w_RigaOC.Prodotto.Var, w_RigaOC.Prodotto.Qta.Qta, Nothing)
                        ' NumPP links each purchase row back to this plan through W_Numero.
                        w_RigaOC.Prodotto.NumPP = Global_Auto.Conv(W_Numero, VariantType.String)
                        w_RigaOC.Prodotto.Contropartita = w_Magar.ContrAcq
                        w_RigaOC.Prodotto.Qta.UnMis = w_Magar.UnMis1
                        If w_Magar.DesAggInDoc Then w_RigaOC.Prodotto.Note = w_Magar.DesAgg
                        w_RigaOC.Prodotto.Jolly = w_Magar.Jolly

                        w_OC.OrdiniCliente_Righe.Add(w_RigaOC)
                    End If
                End If
            Next

            ' No Try surrounds the save, so a failure stops the orders for the remaining
            ' suppliers.
            w_OC.Salva(True, , , , True)
        Next

    End Sub

    ''' <summary>
    ''' Sets the plan number, optionally deletes the detail rows, removes the plan's "P"
    ''' commitments, and returns what Elimina_Stop reports for the accumulated error.
    ''' </summary>
    Function Elimina(ByVal NumInp As Long, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer

        Elimina_Start(LabelValidate)

        ' W_Numero must be set before the deletions below, which use it, and it also changes what
        ' Numero returns afterwards.
        W_Numero = NumInp

        ' SommaErrore combines the detail-deletion result into DBCLASS_ULTERR, which becomes the
        ' return value.
        If DeleteDetails Then DBCLASS_ULTERR = Global_Auto.SommaErrore(DBCLASS_ULTERR, DeletePianiProduzione_Righe(W_Numero))

        'Delete dell'impegnato
        Dim W_Impegnato As New Impegnato("P", W_Numero, Me)
        ' A commitment-deletion failure only sets BErroreSuInsertImpegnato; it does not enter
        ' DBCLASS_ULTERR, so the return value does not reflect it.
        If W_Impegnato.Elimina_Impegnato("P", W_Numero) <> 0 Then BErroreSuInsertImpegnato = True

        Elimina = Elimina_Stop(DBCLASS_ULTERR)

    End Function

    ''' <summary>
    ''' CreaCSV uses this value in file names and in the first column of every line.
    ''' </summary>
    Public ReadOnly Property Numero() As Long
        Get
            Numero = W_Numero
        End Get
    End Property

End Class
