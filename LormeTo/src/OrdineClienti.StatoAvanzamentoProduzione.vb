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

End Class
