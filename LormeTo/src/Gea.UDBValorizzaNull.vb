' Fills NULL columns in the order, invoice, delivery-note, supplier-invoice, schedule and lot
' tables with values derived from sibling columns or fixed defaults, one UPDATE per column sent
' through ExecuteSQL. Every UPDATE touches only rows where its target is still NULL, so values
' already set are never overwritten. Some statements depend on earlier ones, because a column
' filled first is then copied into another. Finally the FA_TOTSCAD and FF_TOTSCAD totals are
' seeded from SC_SCADENZIARIO, but only when those tables hold no rows.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global
Imports ClsB_Base.Finestre
Imports ClsB_Base.FileFunct
Imports ClsB_Base.Conv


Imports DorroVo.AziendaFunct

Partial Public Module Gea


    Public Sub UDB_ValorizzaNull()
        Dim sSql As String = ""
        Dim lRecAggiornati As Long = 0



        ' Unit-of-measure-1 quantities take the base quantity; if the source is also NULL the
        ' target stays NULL and is picked up again on a later run.
        sSql = "UPDATE OR_DETTAGLIO SET DO_QTA_UNMIS1 = DO_QTA WHERE DO_QTA_UNMIS1 IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)
        sSql = "UPDATE OR_DETTAGLIO SET DO_QTA_UNMIS1_TC = DO_QTA_TC WHERE DO_QTA_UNMIS1_TC IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)
        sSql = "UPDATE OR_DETTAGLIO SET DO_QTACONS_UNMIS1 = DO_QTACONS WHERE DO_QTACONS_UNMIS1 IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)
        sSql = "UPDATE OR_DETTAGLIO SET DO_QTACONS_UNMIS1_TC = DO_QTACONS_TC WHERE DO_QTACONS_UNMIS1_TC IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)


        'Valorizza la data ultima rata di fatt
        sSql = "UPDATE FA_TFAT SET TF_DATA_ULTIMARATA = TF_DATAFAT_ES WHERE TF_DATA_ULTIMARATA IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)

        'Valorizza la data Liquidata Provvisoriamente con la data Ultima Rata
        sSql = "UPDATE FA_TFAT SET TF_DATA_LIQPROVV = TF_DATA_ULTIMARATA WHERE TF_DATA_LIQPROVV IS NULL"
        ' Must follow the previous UPDATE: an invoice with both dates NULL first gets
        ' TF_DATA_ULTIMARATA from TF_DATAFAT_ES, and this step then copies that date.
        lRecAggiornati = ExecuteSQL(sSql)

        'Valorizza il PROVVIGIONE DI VENDITA dei documenti con i dati nulli
        sSql = "UPDATE FA_DFAT SET DF_IMPPROVV_SEGNALATORE = 0 WHERE DF_IMPPROVV_SEGNALATORE IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)
        'Valorizza i campi Importo originale e Importo originale in Euro con i vecchi importi dei documenti dove sono nulli

        Dim sVal As String = "(FA_DFAT.DF_QTA * FA_DFAT.DF_PREZZO)"
        ' Each discount wraps the whole expression built so far, so discounts cascade: qty 2,
        ' price 50, SC1 10, SC2 5, SC3 0 gives 100, then 90, then 85.5, then 85.5. A NULL discount
        ' makes the whole result NULL in SQL.
        sVal = sVal & " - (" & sVal & ") * FA_DFAT.DF_SC1 / 100"
        sVal = sVal & " - (" & sVal & ") * FA_DFAT.DF_SC2 / 100"
        sVal = sVal & " - (" & sVal & ") * FA_DFAT.DF_SC3 / 100"
        sSql = "UPDATE FA_DFAT SET DF_IMPORTORIGA = " & sVal & " WHERE DF_IMPORTORIGA IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)
        ' Runs after the amount UPDATE so newly computed row amounts are copied too; the euro
        ' column gets the same value with no conversion.
        sSql = "UPDATE FA_DFAT SET DF_IMPORTORIGA_INEURO = DF_IMPORTORIGA WHERE DF_IMPORTORIGA_INEURO IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)


        'Valorizza i campi Importo originale e Importo originale in Euro con i vecchi importi delle bolle dove sono nulli

        sVal = "(BO_DETTAGLIO.DB_QTA * BO_DETTAGLIO.DB_PREZZO)"
        ' Same cascading-discount expression as for FA_DFAT, built on delivery-note lines.
        sVal = sVal & " - (" & sVal & ") * BO_DETTAGLIO.DB_SC1 / 100"
        sVal = sVal & " - (" & sVal & ") * BO_DETTAGLIO.DB_SC2 / 100"
        sVal = sVal & " - (" & sVal & ") * BO_DETTAGLIO.DB_SC3 / 100"
        sSql = "UPDATE BO_DETTAGLIO SET DB_IMPORTORIGA = " & sVal & " WHERE DB_IMPORTORIGA IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)
        sSql = "UPDATE BO_DETTAGLIO SET DB_IMPORTORIGA_INEURO = DB_IMPORTORIGA WHERE DB_IMPORTORIGA_INEURO IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)

        'Valorizza i campi Importo originale e Importo originale in Euro con i vecchi importi degli ORDINI dove sono nulli

        sVal = "(OR_DETTAGLIO.DO_QTA * OR_DETTAGLIO.DO_PREZZO)"
        ' Same cascading-discount expression, built on order lines.
        sVal = sVal & " - (" & sVal & ") * OR_DETTAGLIO.DO_SC1 / 100"
        sVal = sVal & " - (" & sVal & ") * OR_DETTAGLIO.DO_SC2 / 100"
        sVal = sVal & " - (" & sVal & ") * OR_DETTAGLIO.DO_SC3 / 100"
        sSql = "UPDATE OR_DETTAGLIO SET DO_IMPORTORIGA = " & sVal & " WHERE DO_IMPORTORIGA IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)
        sSql = "UPDATE OR_DETTAGLIO SET DO_IMPORTORIGA_INEURO = DO_IMPORTORIGA WHERE DO_IMPORTORIGA_INEURO IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)

        ' Header lire totals are copied unchanged from the value totals.
        sSql = "UPDATE FF_TFAT SET TF_IMPONLIRE = TF_IMPONVAL WHERE TF_IMPONLIRE IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)
        sSql = "UPDATE FF_TFAT SET TF_IMPOSLIRE = TF_IMPOSVAL WHERE TF_IMPOSLIRE IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)


        'Valorizza i campi Importo originale e Importo originale in Euro con i vecchi importi dei documenti dove sono nulli

        sVal = "(FF_DFAT.DF_QTA * FF_DFAT.DF_PREZZO)"
        ' Same cascading-discount expression, built on supplier-invoice lines, followed by the
        ' euro copy.
        sVal = sVal & " - (" & sVal & ") * FF_DFAT.DF_SC1 / 100"
        sVal = sVal & " - (" & sVal & ") * FF_DFAT.DF_SC2 / 100"
        sVal = sVal & " - (" & sVal & ") * FF_DFAT.DF_SC3 / 100"
        sSql = "UPDATE FF_DFAT SET DF_IMPORTORIGA = " & sVal & " WHERE DF_IMPORTORIGA IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)
        sSql = "UPDATE FF_DFAT SET DF_IMPORTORIGA_INEURO = DF_IMPORTORIGA WHERE DF_IMPORTORIGA_INEURO IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)


        ' SC_PAGATO is set from whether the instalment amount equals the amount paid, with the
        ' comparison expression built by CastUguaglianzaBoolean.
        sSql = "UPDATE SC_SCADENZIARIO SET SC_PAGATO = " & CastUguaglianzaBoolean("(SC_IMPORTO = SC_IMPPAGATO)") & " WHERE SC_PAGATO IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)

        ' Orders with no warehouse get the value of GetGBL_MAGAZ(), passed through CSQL as a
        ' string literal.
        sSql = "UPDATE OR_TESTATA SET TO_MAGAZ = " & CSQL(GetGBL_MAGAZ(), ConvSQL.TP_STR) & " WHERE TO_MAGAZ IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)

        ' Missing lot quantities, both bought and used, default to zero.
        sSql = "UPDATE MA_LOTTI_ACQUISTO SET MA_QTA = " & CSQL(0, ConvSQL.TP_NUM) & " WHERE MA_QTA IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)
        sSql = "UPDATE MA_LOTTI_ACQUISTO SET MA_QTAUSATA = " & CSQL(0, ConvSQL.TP_NUM) & " WHERE MA_QTAUSATA IS NULL"
        lRecAggiornati = ExecuteSQL(sSql)

        Dim rd As DBReader
        Dim bEsiste As Boolean
        bEsiste = False
        ' Any exception in this block, such as a failed read or insert, is swallowed so the
        ' supplier block below still runs.
        Try
            bEsiste = False
            ' Only used to test for rows: a single successful Read means the table already has
            ' data and seeding is skipped.
            rd = New DBReader(Nothing, Nothing, "SELECT * FROM FA_TOTSCAD")
            If rd.Read Then
                bEsiste = True
            End If
            rd.Close()
            rd = Nothing
            If bEsiste = False Then
                ' One row per customer invoice number, summing instalment amounts and payments;
                ' TF_SCAD_PAGATE records whether the two sums are equal. Rows with SC_RIFFATT
                ' zero, negative or NULL are left out.
                sSql = "INSERT INTO FA_TOTSCAD ( TF_NUMERO, TF_SCAD_TOTIMPORTO, TF_SCAD_TOTIMPPAGATO, TF_SCAD_PAGATE) "
                sSql = sSql & "SELECT SC_RIFFATT AS TF_NUMERO, SUM(SC_IMPORTO) AS TF_SCAD_TOTIMPORTO, SUM(SC_IMPPAGATO) AS TF_SCAD_TOTIMPPAGATO, "
                sSql = sSql & CastUguaglianzaBoolean("(SUM(SC_IMPORTO) = SUM(SC_IMPPAGATO) )")
                sSql = sSql & " AS TF_SCAD_PAGATE "
                sSql = sSql & " FROM SC_SCADENZIARIO where SC_RIFFATT > 0 GROUP BY SC_RIFFATT "
                lRecAggiornati = ExecuteSQL(sSql)
            End If
        Catch ex As Exception

        End Try

        Try
            bEsiste = False
            ' Same seeding for supplier invoices, grouped on SC_RIFFATTFORN instead of SC_RIFFATT.
            rd = New DBReader(Nothing, Nothing, "SELECT * FROM FF_TOTSCAD")
            If rd.Read Then
                bEsiste = True
            End If
            rd.Close()
            rd = Nothing
            If bEsiste = False Then
                sSql = "INSERT INTO FF_TOTSCAD ( TF_NUMERO, TF_SCAD_TOTIMPORTO, TF_SCAD_TOTIMPPAGATO, TF_SCAD_PAGATE) "
                sSql = sSql & "SELECT SC_RIFFATTFORN AS TF_NUMERO, SUM(SC_IMPORTO) AS TF_SCAD_TOTIMPORTO, SUM(SC_IMPPAGATO) AS TF_SCAD_TOTIMPPAGATO, "
                sSql = sSql & CastUguaglianzaBoolean("(SUM(SC_IMPORTO) = SUM(SC_IMPPAGATO) )")
                sSql = sSql & " AS TF_SCAD_PAGATE "
                sSql = sSql & " FROM SC_SCADENZIARIO where SC_RIFFATTFORN > 0 GROUP BY SC_RIFFATTFORN "
                lRecAggiornati = ExecuteSQL(sSql)
            End If
        Catch ex As Exception

        End Try

    End Sub


End Module
