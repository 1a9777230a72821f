Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_Base.DBFunct

Partial Public Class OrdineClienti
    Inherits Documenti

    ''' <summary>
    ''' Progress of the customer order lines (UCWPF_SLV_StatoAvanzamentoOrdini) with, in the hidden
    ''' column PKTerz, the delivery notes made from each line (one internal number per memo line).
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub UCWPF_SLV_StatoAvanzamentoOrdineProduzione(ByVal WhereClause As String, ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByRef DT As DataTable, Optional SoloArt As String = "", Optional SoloCli As String = "", Optional ByVal Window As Object = Nothing)
        UCWPF_SLV_StatoAvanzamentoOrdini(WhereClause, UC_ListWiew, DT, SoloArt, SoloCli, Window)
        If UC_ListWiew Is Nothing Then Exit Sub
        If Not UC_ListWiew.table.Columns.Contains("PKTerz") Then UC_ListWiew.table.Columns.Add("PKTerz", GetType(String))
        For Each row As DataRow In UC_ListWiew.table.Rows
            row("PKTerz") = GetElencoDDTDaRigaOrdine(Conv(row("PK"), VariantType.Long, ""), Conv(row("CodArt"), VariantType.String, ""))
        Next
    End Sub

    ''' <summary>Internal numbers of the delivery notes whose rows refer to order NumOrd for article CodArt, one per memo line.</summary>
    Private Function GetElencoDDTDaRigaOrdine(ByVal NumOrd As Long, ByVal CodArt As String) As String
        Dim Elenco As String = ""
        Dim CN As Object = ApriConnection("")
        Try
            Dim CMD As Object = ApriCommand("SELECT DISTINCT DB_NUMERO FROM BO_DETTAGLIO WHERE DB_NUMORD = @p0 AND DB_ART = @p1 ORDER BY DB_NUMERO", CN)
            Gea.Gea_AddParametro(CMD, "@p0", NumOrd)
            Gea.Gea_AddParametro(CMD, "@p1", CodArt)
            Dim R As Object = CMD.ExecuteReader()
            While R.Read()
                If Elenco <> "" Then Elenco &= vbNewLine
                Elenco &= Conv(R("DB_NUMERO"), VariantType.String, "")
            End While
            R.Close()
        Finally
            ChiudiConnection(CN)
        End Try
        Return Elenco
    End Function

    ''' <summary>
    ''' Lines of the stock orders (orders for the company's own warehouse) chosen by WhereClause, with
    ''' the quantity still to deliver, the part of it already assigned to customer orders (OR_SCORTE)
    ''' and what is left to assign. PK is the order's internal number and PKArt the article.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub UCWPF_SLV_ElencoScorte(ByVal WhereClause As String, ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, Optional SoloArt As String = "", Optional ByVal Window As Object = Nothing)
        Dim NumeroProcesso As Integer = 0
        Try
            If Window IsNot Nothing Then NumeroProcesso = Window.ProcessNumber
        Catch ex As Exception
        End Try

        Dim sqlQuery As String = "SELECT TO_NUMERO, TO_TIPO_ES, TO_NUMERO_ES, TO_DATAORD, TO_VSRIF, TO_PROGETTO, DO_ART, DO_DESCRART, DO_DATAPCONS, DO_LOTTO1, DO_QTA, DO_QTACONS, "
        sqlQuery &= "(SELECT SUM(OR_QTA) FROM OR_SCORTE WHERE OR_SCORTE.OR_NUMERO = " & Table_Details_Righe & ".DO_NUMERO AND OR_SCORTE.OR_ART = " & Table_Details_Righe & ".DO_ART) AS ASSEGNATA "
        sqlQuery &= "FROM " & DBCreaJoin(Table_Details_Righe, Table, Table_Details_Righe & ".DO_NUMERO = " & Table & ".TO_NUMERO") & " " & WhereClause

        ' With one article chosen its columns say nothing: they are hidden.
        Dim LarghezzaArt As Integer = 100
        Dim LarghezzaDesArt As Integer = 250
        If SoloArt <> "" Then
            LarghezzaArt = 0
            LarghezzaDesArt = 0
        End If
        If UC_ListWiew IsNot Nothing Then
            UC_ListWiew.SetControl(Nothing, False, False, "", "", Nothing, 24)
            UC_ListWiew.AddColumn("PK", 0, "Primary Key", GetType(Long), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("PKArt", 0, "Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("TOrd", 40, "Serie", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("NOrd", 70, "N.Ordine", GetType(Long), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("DtOrd", 100, "Data Ordine", GetType(Date), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("CodArt", LarghezzaArt, "Cod.Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Art", LarghezzaDesArt, "Descrizione", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("DtCons", 100, "Data Consegna", GetType(Date), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Lotto", 70, "Lotto", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Residuo", 70, "Residuo", GetType(Single), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Assegnata", 70, "Assegnata", GetType(Single), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Disponibile", 70, "Disponibile", GetType(Single), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("VsRif", 70, "Vs.Rif.", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Progetto", 50, "Progetto", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddRowDataTrigger("Disponibile", "0", Colors.LightGray, Nothing, False, Nothing, Nothing)
        End If

        Try
            Dim DBRd As New ClsB_Base.DBReader(Nothing, Nothing, sqlQuery, False, Nothing, True)
            While DBRd.Read
                Form.DoEvents()
                Try
                    If Window IsNot Nothing AndAlso NumeroProcesso <> Window.ProcessNumber Then Exit While
                Catch ex As Exception
                End Try
                Dim Residuo As Single = Conv(DBRd.FieldValue("DO_QTA"), VariantType.Single, "") - Conv(DBRd.FieldValue("DO_QTACONS"), VariantType.Single, "")
                Dim Assegnata As Single = Conv(DBRd.FieldValue("ASSEGNATA"), VariantType.Single, "")
                If UC_ListWiew IsNot Nothing Then
                    Dim row As DataRow = UC_ListWiew.table.NewRow
                    row("PK") = Conv(DBRd.FieldValue("TO_NUMERO"), VariantType.Long, "")
                    row("PKArt") = Conv(DBRd.FieldValue("DO_ART"), VariantType.String, "")
                    row("TOrd") = Conv(DBRd.FieldValue("TO_TIPO_ES"), VariantType.String, "")
                    row("NOrd") = Conv(DBRd.FieldValue("TO_NUMERO_ES"), VariantType.Long, "")
                    row("DtOrd") = Conv(DBRd.FieldValue("TO_DATAORD"), VariantType.Date, "")
                    row("CodArt") = Conv(DBRd.FieldValue("DO_ART"), VariantType.String, "")
                    row("Art") = Conv(DBRd.FieldValue("DO_DESCRART"), VariantType.String, "")
                    row("DtCons") = Conv(DBRd.FieldValue("DO_DATAPCONS"), VariantType.Date, "")
                    row("Lotto") = Conv(DBRd.FieldValue("DO_LOTTO1"), VariantType.String, "")
                    row("Residuo") = Residuo
                    row("Assegnata") = Assegnata
                    row("Disponibile") = Residuo - Assegnata
                    row("VsRif") = Conv(DBRd.FieldValue("TO_VSRIF"), VariantType.String, "")
                    row("Progetto") = Conv(DBRd.FieldValue("TO_PROGETTO"), VariantType.String, "")
                    UC_ListWiew.table.Rows.Add(row)
                End If
            End While
            DBRd.Close()
        Catch ex As System.Exception
        End Try

        Dim lg As New ClsB_Base.Log("Caricata ListView Elenco Scorte. Oggetto " & Me.GetType.ToString, Log.LogType.Generico, "", #1/1/1900#, "")
    End Sub

    ''' <summary>
    ''' The customer orders that this stock order's article CodArt is assigned to (OR_SCORTE), each
    ''' as an OrdiniCliente_Scorte with the assigned quantity.
    ''' </summary>
    Public Function GetListaOrdiniDestinazioneScorte(ByVal CodArt As String) As Collection
        Dim Lista As New Collection
        Dim CN As Object = ApriConnection("")
        Try
            Dim CMD As Object = ApriCommand("SELECT * FROM OR_SCORTE WHERE OR_NUMERO = @p0 AND OR_ART = @p1 ORDER BY OR_NUMORDCLI", CN)
            Gea.Gea_AddParametro(CMD, "@p0", W_Numero)
            Gea.Gea_AddParametro(CMD, "@p1", Conv(CodArt, VariantType.String, ""))
            Dim R As Object = CMD.ExecuteReader()
            While R.Read()
                Dim S As New OrdiniCliente_Scorte
                S.NumInt = Conv(R("OR_NUMERO"), VariantType.Long, "")
                S.CliFor = Conv(R("OR_CLIDEST"), VariantType.String, "")
                S.Prodotto.Art = Conv(R("OR_ART"), VariantType.String, "")
                S.Prodotto.Var = Conv(R("OR_VAR"), VariantType.String, "")
                S.Prodotto.Qta.Qta = Conv(R("OR_QTA"), VariantType.Single, "")
                S.Prodotto.Qta.Qta_TC = Conv(R("OR_QTA_TC"), VariantType.String, "")
                S.NumIntCli = Conv(R("OR_NUMORDCLI"), VariantType.Long, "")
                Lista.Add(S)
            End While
            R.Close()
        Finally
            ChiudiConnection(CN)
        End Try
        Return Lista
    End Function

End Class
