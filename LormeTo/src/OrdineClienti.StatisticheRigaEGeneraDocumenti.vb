' Turns accumulated per-article statistics into rows, creates a DDTClienti or FatturaClienti
' document from this order, and renumbers orders during XML import. The statistics routine reads
' the shared Stat_ fields and writes the same figures to a list view table, a DataTable, or both.
' Both generators copy the order header onto the new document, then send each order row's
' still-undelivered quantity to ImportaOrdini. On import, ImportaXML_PK_SetRenum must run on the
' header before ImportaXML_PK_GetRenum handles its detail rows, because it fills
' ImportaXML_collNewPK; ImportaXML_PK_SalvaTuttiIRecord then re-saves every order recorded in that
' map.
Imports System.Data.SqlClient
Imports ClsB_Base
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class OrdineClienti
    Inherits Documenti

    ''' <summary>
    ''' Array slots are fixed: 0 holds the total, 1 to 5 feed the five summary columns, and 11 to 22
    ''' feed MESE1 to MESE12. Any exception, such as a missing column, is swallowed by the empty
    ''' Catch, and rows are added only at the end, so a failure adds no row to either table.
    ''' </summary>
    Private Sub UCWPF_SLV_Statistiche_OrdiniCl_AggiungiRiga(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByRef DT As DataTable, Optional ByVal StatPerQta As Boolean = False, Optional ByVal RiepilogoCommerciale As Boolean = False, Optional ByVal RiepilogoPerMese As Boolean = False)
        Try
            ' An empty code means nothing has been accumulated for the current article, so no row
            ' is produced.
            If Stat_Cod = "" Then Exit Sub
            Dim PrUnitario As Double = 0
            ' Example: an amount of 100 over a quantity of 3 gives 33.333…, rounded to 0.01 as
            ' 33.33. With zero quantity the price stays 0 and no division happens.
            If Stat_TotQta <> 0 Then PrUnitario = Arrotonda(Stat_Impo(0) / Stat_TotQta, 0.01)

            Dim CurrentRow As DataRow = Nothing
            If Not UC_ListWiew Is Nothing Then
                CurrentRow = UC_ListWiew.table.NewRow()
                CurrentRow.Item("CODART") = Conv(Stat_Cod, VariantType.String)
                CurrentRow.Item("DESCRART") = Conv(Stat_Desc, VariantType.String)
                ' Unlike the DataTable row built below, the list view amount goes through
                ' Arrotonda.
                CurrentRow.Item("IMPORTO") = Arrotonda(Conv(Stat_Impo(0), VariantType.Double))
                CurrentRow.Item("QTA") = Arrotonda(Conv(Stat_TotQta, VariantType.Double))
                CurrentRow.Item("PRMEDIO") = Arrotonda(Conv(PrUnitario, VariantType.Double))
                If RiepilogoCommerciale Then
                    ' StatPerQta chooses quantity figures from Stat_Qta over amounts from
                    ' Stat_Impo for the same five columns.
                    If StatPerQta Then
                        CurrentRow.Item("ULTANNO") = Arrotonda(Conv(Stat_Qta(1), VariantType.Single))
                        CurrentRow.Item("ULTMESE") = Arrotonda(Conv(Stat_Qta(2), VariantType.Single))
                        CurrentRow.Item("ANNOPREC") = Arrotonda(Conv(Stat_Qta(3), VariantType.Single))
                        CurrentRow.Item("ULTMESE_ANNOPREC") = Arrotonda(Conv(Stat_Qta(4), VariantType.Single))
                        CurrentRow.Item("MESESUCC_ANNOPREC") = Arrotonda(Conv(Stat_Qta(5), VariantType.Single))

                    Else
                        CurrentRow.Item("ULTANNO") = Arrotonda(Conv(Stat_Impo(1), VariantType.Double))
                        CurrentRow.Item("ULTMESE") = Arrotonda(Conv(Stat_Impo(2), VariantType.Double))
                        CurrentRow.Item("ANNOPREC") = Arrotonda(Conv(Stat_Impo(3), VariantType.Double))
                        CurrentRow.Item("ULTMESE_ANNOPREC") = Arrotonda(Conv(Stat_Impo(4), VariantType.Double))
                        CurrentRow.Item("MESESUCC_ANNOPREC") = Arrotonda(Conv(Stat_Impo(5), VariantType.Double))
                    End If
                End If
            End If

            Dim stat_drTab As DataRow = Nothing
            If Not DT Is Nothing Then
                stat_drTab = DT.NewRow()
                stat_drTab.Item("CODART") = Conv(Stat_Cod, VariantType.String)
                stat_drTab.Item("DESCRART") = Conv(Stat_Desc, VariantType.String)
                stat_drTab.Item("IMPORTO") = Conv(Stat_Impo(0), VariantType.Double)
                stat_drTab.Item("QTA") = Arrotonda(Conv(Stat_TotQta, VariantType.Single))
                stat_drTab.Item("PRMEDIO") = Arrotonda(Conv(PrUnitario, VariantType.Double))
                If RiepilogoCommerciale Then
                    If StatPerQta Then
                        stat_drTab.Item("ULTANNO") = Arrotonda(Conv(Stat_Qta(1), VariantType.Single))
                        stat_drTab.Item("ULTMESE") = Arrotonda(Conv(Stat_Qta(2), VariantType.Single))
                        stat_drTab.Item("ANNOPREC") = Arrotonda(Conv(Stat_Qta(3), VariantType.Single))
                        stat_drTab.Item("ULTMESE_ANNOPREC") = Arrotonda(Conv(Stat_Qta(4), VariantType.Single))
                        stat_drTab.Item("MESESUCC_ANNOPREC") = Arrotonda(Conv(Stat_Qta(5), VariantType.Single))
                    Else
                        stat_drTab.Item("ULTANNO") = Arrotonda(Conv(Stat_Impo(1), VariantType.Double))
                        stat_drTab.Item("ULTMESE") = Arrotonda(Conv(Stat_Impo(2), VariantType.Double))
                        stat_drTab.Item("ANNOPREC") = Arrotonda(Conv(Stat_Impo(3), VariantType.Double))
                        stat_drTab.Item("ULTMESE_ANNOPREC") = Arrotonda(Conv(Stat_Impo(4), VariantType.Double))
                        stat_drTab.Item("MESESUCC_ANNOPREC") = Arrotonda(Conv(Stat_Impo(5), VariantType.Double))
                    End If
                End If
            End If

            ' Month i reads slot 10 + i, so MESE1 takes slot 11 and MESE12 takes slot 22. Each
            ' target row is used only when its own target was supplied, so a Nothing row is never
            ' touched.
            If RiepilogoPerMese Then
                For i As Integer = 12 To 1 Step -1
                    If Not UC_ListWiew Is Nothing Then
                        If StatPerQta Then
                            CurrentRow.Item("MESE" & i) = Arrotonda(Conv(Stat_Qta(10 + i), VariantType.Single))
                        Else
                            CurrentRow.Item("MESE" & i) = Arrotonda(Conv(Stat_Impo(10 + i), VariantType.Double))
                        End If
                    End If
                    If Not DT Is Nothing Then
                        If StatPerQta Then
                            stat_drTab.Item("MESE" & i) = Arrotonda(Conv(Stat_Qta(10 + i), VariantType.Single))
                        Else
                            stat_drTab.Item("MESE" & i) = Arrotonda(Conv(Stat_Impo(10 + i), VariantType.Double))
                        End If
                    End If
                Next i
            End If

            ' Rows are added only after every column has been set, so a partly filled row never
            ' reaches a table.
            If Not UC_ListWiew Is Nothing Then
                UC_ListWiew.table.Rows.Add(CurrentRow)
            End If
            If Not DT Is Nothing Then
                DT.Rows.Add(stat_drTab)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the new document's number, or 0 when ImportaOrdini returns a positive value.
    ''' </summary>
    Public Function GeneraDDTDaOrdine() As Long
        GeneraDDTDaOrdine = 0
        Dim DDT As New DDTClienti
        Dim CMC As CausaleMagazzino = GetCausaleMagazzino(GetGBL_CAUSALI_VENDITA())
        ' Without an existing causale, the series keeps whatever default DDTClienti gives it.
        If CMC.Exist Then DDT.Num_Es.Serie = Conv(CMC.SERIE, VariantType.String)
        DDT.Num_Es.Data = Now.Date
        DDT.CliForFat = CliForFat
        DDT.CambioCliForFat(CliForFat)
        DDT.CliForDest = CliForDest
        DDT.CambioCliForDest(CliForDest)
        DDT.DatiAnagSped = DatiAnagSped
        DDT.CodSedeOp = CodSedeOp
        DDT.Pagam = Pagam
        Dim ACF As Anag = GetAnag(CliForFat)
        DDT.ContoCorrente = ACF.ContoCorrente
        DDT.BancaAppoggio = CaricaBancaAppoggio(DDT.CliForFat, DDT.Pagam, DDT.ContoCorrente)
        DDT.Iva.PercIVA = ACF.PercIva
        DDT.Iva.Esenz = ACF.Esenz
        DDT.Lingua = Lingua
        DDT.AnticipoPagato = AnticipoPagato
        DDT.SpImb = SpImb
        DDT.ScontoAgg = ScontoAgg
        DDT.SpIncasso = SpIncasso
        ' The order's own collection charge and extra discount win. Only when both are zero are
        ' both replaced by the payment terms' cash discount and collection charge.
        If DDT.SpIncasso = 0 And DDT.ScontoAgg = 0 Then
            Dim P As Pagamento = GetPagam(Conv(DDT.Pagam, VariantType.String))
            DDT.ScontoAgg = Conv(P.ScontoCassa, VariantType.String)
            DDT.SpIncasso = Conv(P.SpIncasso, VariantType.String)
        End If
        DDT.SpTrasp = SpTrasp
        DDT.SpMontaggio = SpMontaggio
        DDT.Valuta = Valuta
        DDT.Agente = Agente
        DDT.SubAgente = SubAgente
        DDT.SEGNALATORE = SEGNALATORE
        DDT.Progetto = Progetto
        DDT.Vettore = Vettore
        DDT.Porto = Porto
        DDT.Resa = Resa
        DDT.Mezzo = Mezzo
        DDT.Via = Via
        DDT.Jolly = Jolly
        DDT.SplitPayment = ACF.SplitPayment

        Dim MyList As New Collection
        ClearCollection(MyList)
        Dim prog As Integer = 0
        ' prog numbers the rows from 1 in collection order; with W_Numero, it tells ImportaOrdini
        ' which order row each line came from.
        For Each OrRiga As OrdiniCliente_Riga In OrdiniCliente_Righe
            prog += 1
            Dim GQ As GEA_ListaArticoli_DaDocumenti
            GQ.NumDoc = W_Numero
            GQ.ProgrDoc = prog
            GQ.CodArt = OrRiga.Prodotto.Art
            GQ.Var = OrRiga.Prodotto.Var
            ' Only the residual quantity is passed: ordered minus already delivered (QtaCons).
            Dim myqta As GEA_Quantita = GEAQTA_Sottrae(OrRiga.Prodotto.Qta, OrRiga.QtaCons)
            GQ.QTA = myqta
            ' The return quantity is explicitly zeroed so that no returned goods are imported.
            GQ.QTA_Ritorno.Qta = 0
            GQ.QTA_Ritorno.Qta_TC = ""
            GQ.QTA_Ritorno.UnMis = ""
            MyList.Add(GQ)
        Next
        ' A positive result counts as failure: the function leaves with 0 and does not read
        ' DDT.Numero.
        If DDT.ImportaOrdini(MyList) > 0 Then
            Exit Function
        End If
        GeneraDDTDaOrdine = DDT.Numero
    End Function

    ''' <summary>
    ''' Same header copy and row list as GeneraDDTDaOrdine. Differences: the document type is set
    ''' instead of a series, the CLERK fields are copied, and SetRiferimentoOrdineAcquisto runs
    ''' afterwards.
    ''' </summary>
    Public Function GeneraFattureDaOrdine() As Long
        GeneraFattureDaOrdine = 0
        Dim DDT As New FatturaClienti
        DDT.TipoDocumento = GetGBL_TIPOFATTURA_FATTURA()
        DDT.Num_Es.Data = Now.Date
        DDT.CliForFat = CliForFat
        DDT.CambioCliForFat(CliForFat)
        DDT.CliForDest = CliForDest
        DDT.CambioCliForDest(CliForDest)
        DDT.DatiAnagSped = DatiAnagSped
        DDT.CodSedeOp = CodSedeOp
        DDT.Pagam = Pagam
        Dim ACF As Anag = GetAnag(CliForFat)
        DDT.ContoCorrente = ACF.ContoCorrente
        DDT.BancaAppoggio = CaricaBancaAppoggio(DDT.CliForFat, DDT.Pagam, DDT.ContoCorrente)
        DDT.Iva.PercIVA = ACF.PercIva
        DDT.Iva.Esenz = ACF.Esenz
        DDT.Lingua = Lingua
        DDT.AnticipoPagato = AnticipoPagato
        DDT.SpImb = SpImb
        DDT.ScontoAgg = ScontoAgg
        DDT.SpIncasso = SpIncasso
        If DDT.SpIncasso = 0 And DDT.ScontoAgg = 0 Then
            Dim P As Pagamento = GetPagam(Conv(DDT.Pagam, VariantType.String))
            DDT.ScontoAgg = Conv(P.ScontoCassa, VariantType.String)
            DDT.SpIncasso = Conv(P.SpIncasso, VariantType.String)
        End If
        DDT.SpTrasp = SpTrasp
        DDT.SpMontaggio = SpMontaggio
        DDT.Valuta = Valuta
        DDT.Agente = Agente
        DDT.SubAgente = SubAgente
        DDT.SEGNALATORE = SEGNALATORE
        DDT.Progetto = Progetto
        DDT.Vettore = Vettore
        DDT.Porto = Porto
        DDT.Resa = Resa
        DDT.Mezzo = Mezzo
        DDT.Via = Via
        DDT.Jolly = Jolly
        DDT.SplitPayment = ACF.SplitPayment
        DDT.CLERK_TARGA = CLERK_TARGA
        DDT.CLERK_KM = CLERK_KM
        Dim MyList As New Collection
        ClearCollection(MyList)
        Dim prog As Integer = 0
        For Each OrRiga As OrdiniCliente_Riga In OrdiniCliente_Righe
            prog += 1
            Dim GQ As GEA_ListaArticoli_DaDocumenti
            GQ.NumDoc = W_Numero
            GQ.ProgrDoc = prog
            GQ.CodArt = OrRiga.Prodotto.Art
            GQ.Var = OrRiga.Prodotto.Var
            Dim myqta As GEA_Quantita = GEAQTA_Sottrae(OrRiga.Prodotto.Qta, OrRiga.QtaCons)
            GQ.QTA = myqta
            GQ.QTA_Ritorno.Qta = 0
            GQ.QTA_Ritorno.Qta_TC = ""
            GQ.QTA_Ritorno.UnMis = ""
            MyList.Add(GQ)
        Next
        ' Here a result of zero or less counts as success and yields the invoice number. Otherwise
        ' the return value stays 0.
        If DDT.ImportaOrdini(MyList) <= 0 Then
            GeneraFattureDaOrdine = DDT.Numero
        End If

        ' This is called whether or not the import succeeded.
        DDT.SetRiferimentoOrdineAcquisto()
    End Function

    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As DataSet)
        ' Links detail rows to their header through DO_NUMERO → TO_NUMERO, so the export nests
        ' each order's rows under it.
        MyBase.EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "DO_NUMERO", "TO_NUMERO")
    End Sub

    ''' <summary>
    ''' An imported header reuses the internal number of an existing order with the same series,
    ''' number, extension and date; otherwise it gets a new number. Either way, old → new is stored
    ''' in ImportaXML_collNewPK.
    ''' </summary>
    Protected Overrides Sub ImportaXML_PK_SetRenum(ByVal bDeleteDetails As Boolean)
        Const def_OldNewPK As Long = 0
        Dim OldNewPK As Long = def_OldNewPK
        Dim OldPK As Long = ClsB_Base.Conv(DataRow_Salva("TO_NUMERO"), VariantType.Long)


        Dim NUMERO_ES As GEA_Numero_Esterno
        NUMERO_ES.Serie = Conv(DataRow_Salva.Item("TO_TIPO_ES"), VariantType.String)
        NUMERO_ES.Numero = Conv(DataRow_Salva.Item("TO_NUMERO_ES"), VariantType.Long)
        NUMERO_ES.Ext = Conv(DataRow_Salva.Item("TO_TIPOEXT_ES"), VariantType.String)
        NUMERO_ES.Data = Conv(DataRow_Salva.Item("TO_DATAORD"), VariantType.Date)


        Dim sSQL As String
        sSQL = "SELECT * FROM " & Table
        sSQL += " WHERE TO_NUMERO_ES = " & DBFunct.CSQL(NUMERO_ES.Numero, ConvSQL.DB_INT)
        ' Both bounds are the same date, so only orders of that order date match.
        sSQL += " AND ( TO_DATAORD BETWEEN " & DBFunct.CSQL(NUMERO_ES.Data, ConvSQL.DB_DATE)
        sSQL += " AND " & DBFunct.CSQL(NUMERO_ES.Data, ConvSQL.DB_DATE) & " ) "
        sSQL += " AND TO_TIPO_ES = " & DBFunct.CSQL(NUMERO_ES.Serie, ConvSQL.DB_STR)
        sSQL += " AND TO_TIPOEXT_ES = " & DBFunct.CSQL(NUMERO_ES.Ext, ConvSQL.DB_STR)

        Dim myReader As DBReader = New DBReader(, , sSQL)
        If myReader.Read Then
            OldNewPK = ClsB_Base.Conv(myReader.FieldValue("TO_NUMERO"), VariantType.Long)
            DataRow_Salva("TO_NUMERO") = OldNewPK
            If bDeleteDetails Then
                Dim sSql_Event(0) As String
                ' When bDeleteDetails is set, the matched order's existing rows are removed, so
                ' the imported rows replace them rather than adding to them.
                sSql_Event(0) = "DELETE FROM " & Table_Details_Righe & " WHERE DO_NUMERO = " & DBFunct.CSQL(OldNewPK, ConvSQL.DB_LNG)
                DBFunct.ExecuteSQL_MultipleRows(sSql_Event, , , , True)
            End If
        Else
            ' When no order matches, a new number is taken from LeggiScriviTabellaProgressivi.
            OldNewPK = CLng(LeggiScriviTabellaProgressivi("TA_PRGEST", "OR", True))
            DataRow_Salva("TO_NUMERO") = OldNewPK
        End If
        myReader.Close()
        myReader = Nothing

        ' A zero number records no mapping, so detail rows of this header will find no entry.
        If OldNewPK <> 0 Then
            ' The Collection key is the old number and the item is the new one. Adding the same
            ' old number twice raises an error from Collection.Add.
            ImportaXML_collNewPK.Add(OldNewPK, OldPK)
        End If
    End Sub

    ''' <summary>
    ''' Only detail rows are changed: their DO_NUMERO is looked up by its string form in the map
    ''' filled by ImportaXML_PK_SetRenum. If the key is missing, the exception is swallowed and the
    ''' row keeps its old number.
    ''' </summary>
    Protected Overrides Sub ImportaXML_PK_GetRenum()
        Try
            'Se sono di una tabella detail (TABELLE DELLE RIGHE/DETTAGLI)
            If DataRow_Salva.Table.TableName = Table_Details_Righe Then
                Dim OldNewPK As Long = ClsB_Base.Conv(ImportaXML_collNewPK(CStr(DataRow_Salva("DO_NUMERO"))), VariantType.Long)
                DataRow_Salva("DO_NUMERO") = OldNewPK
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub ImportaXML_PK_SalvaTuttiIRecord()
        Dim PrimoErrore As Exception = Nothing
        Try
            ' Iterating the Collection yields the stored new numbers, so each imported order is
            ' reloaded under its final key.
            For Each CodElemento As Long In ImportaXML_collNewPK
                Try
                    Dim C As OrdineClienti = New OrdineClienti(CodElemento, True)
                    C.Salva(True, , , , True)
                Catch ex As Exception
                    ' A failed save does not stop the loop. Only the first exception is kept, and
                    ' the remaining orders are still saved.
                    If PrimoErrore Is Nothing Then PrimoErrore = ex
                End Try
            Next
        Catch ex As Exception
            If PrimoErrore Is Nothing Then PrimoErrore = ex
        End Try
        ' Raised only after every order has been attempted, so the caller still sees that a save
        ' failed.
        If PrimoErrore IsNot Nothing Then Throw PrimoErrore
    End Sub

End Class
