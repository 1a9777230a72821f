Imports System.Runtime.CompilerServices
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global

''' <summary>
''' Stock orders (customer orders made out to the own warehouse) and their assignments to customer
''' orders (OR_SCORTE, see Scorte), as the stock assignment window asks them of an order.
''' </summary>
Public Module Scorte_Ordini

    ''' <summary>
    ''' Fills the list with the lines of the stock orders selected by Where (it carries its WHERE and
    ''' ORDER BY): PK the order, PKArt the article, Assegnata what OR_SCORTE assigns of it,
    ''' Disponibile the line quantity less that.
    ''' </summary>
    <Extension()>
    Public Sub UCWPF_SLV_ElencoScorte(ByVal Ord As OrdineClienti, ByVal Where As String, ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByVal CodArt As String, ByVal Window As Object)
        Dim NumeroProcesso As Integer = 0
        Try
            If Window IsNot Nothing Then NumeroProcesso = Window.ProcessNumber
        Catch ex As Exception
        End Try

        Dim sqlQuery As String = "SELECT TO_NUMERO, TO_TIPO_ES, TO_NUMERO_ES, TO_DATAORD, TO_DATACONS, DO_ART, DO_DESCRART, DO_LOTTO1, DO_QTA, "
        sqlQuery &= "(SELECT SUM(OR_QTA) FROM OR_SCORTE WHERE OR_NUMERO = TO_NUMERO AND OR_ART = DO_ART) AS ASSEGNATA "
        sqlQuery &= "FROM " & DBCreaJoin("OR_DETTAGLIO", "OR_TESTATA", "OR_DETTAGLIO.DO_NUMERO = OR_TESTATA.TO_NUMERO") & " " & Where

        ' As in the order progress list: one article asked for hides the article columns.
        Dim LarghezzaCodiceAr As Integer = 100
        Dim LarghezzaDesAr As Integer = 200
        If CodArt <> "" Then
            LarghezzaCodiceAr = 0
            LarghezzaDesAr = 0
        End If

        UC_ListWiew.SetControl(Nothing, False, False, "", "", Nothing, 24)
        UC_ListWiew.AddColumn("PK", 0, "Primary Key", GetType(Long), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("TOrd", 40, "Serie", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("NOrd", 70, "N.Ordine", GetType(Long), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("DtOrd", 100, "Data Ordine", GetType(Date), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("DtCons", 100, "Data Consegna", GetType(Date), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("PKArt", LarghezzaCodiceAr, "Cod.Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("Art", LarghezzaDesAr, "Descrizione", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("Lotto", 70, "Lotto", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("Qta", 60, "Quantità", GetType(Single), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("Assegnata", 70, "Assegnata", GetType(Single), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("Disponibile", 70, "Disponibile", GetType(Single), True, "", Nothing, Nothing, "", True)

        Try
            Dim DBRd As New ClsB_Base.DBReader(Nothing, Nothing, sqlQuery, False, Nothing, True)
            While DBRd.Read
                ' A new search started from the window stops this one.
                If Window IsNot Nothing AndAlso NumeroProcesso <> Window.ProcessNumber Then Exit While
                Dim Qta As Single = Conv(DBRd.FieldValue("DO_QTA"), VariantType.Single, "")
                Dim Assegnata As Single = Conv(DBRd.FieldValue("ASSEGNATA"), VariantType.Single, "")
                Dim row As DataRow = UC_ListWiew.table.NewRow
                row("PK") = Conv(DBRd.FieldValue("TO_NUMERO"), VariantType.Long, "")
                row("TOrd") = Conv(DBRd.FieldValue("TO_TIPO_ES"), VariantType.String, "")
                row("NOrd") = Conv(DBRd.FieldValue("TO_NUMERO_ES"), VariantType.Long, "")
                row("DtOrd") = Conv(DBRd.FieldValue("TO_DATAORD"), VariantType.Date, "")
                row("DtCons") = Conv(DBRd.FieldValue("TO_DATACONS"), VariantType.Date, "")
                row("PKArt") = Conv(DBRd.FieldValue("DO_ART"), VariantType.String, "")
                row("Art") = Conv(DBRd.FieldValue("DO_DESCRART"), VariantType.String, "")
                row("Lotto") = Conv(DBRd.FieldValue("DO_LOTTO1"), VariantType.String, "")
                row("Qta") = Qta
                row("Assegnata") = Assegnata
                row("Disponibile") = Qta - Assegnata
                UC_ListWiew.table.Rows.Add(row)
            End While
            DBRd.Close()
        Catch ex As Exception
            ErroreGestito("Scorte_Ordini", "UCWPF_SLV_ElencoScorte", 99, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The assignments of CodArt out of this stock order, one per customer order it goes to: NumInt
    ''' this order, CliFor the customer, Prodotto the article and its assigned quantity, NumIntCli the
    ''' customer order.
    ''' </summary>
    <Extension()>
    Public Function GetListaOrdiniDestinazioneScorte(ByVal Ord As OrdineClienti, ByVal CodArt As String) As Collection
        Dim Lista As New Collection
        Dim CMD As Object = Nothing
        Try
            Dim SQL As String = "SELECT OR_NUMERO, OR_CLIDEST, OR_ART, OR_VAR, OR_NUMORDCLI, OR_QTA, OR_QTA_TC FROM OR_SCORTE WHERE OR_NUMERO = @P0 AND OR_ART = @P1 ORDER BY OR_NUMORDCLI"
            CMD = ApriCommand(SQL)
            If CMD Is Nothing Then Return Lista
            If TypeOf CMD Is System.Data.OleDb.OleDbCommand OrElse TypeOf CMD Is System.Data.Odbc.OdbcCommand Then CMD.CommandText = SQL.Replace("@P0", "?").Replace("@P1", "?")
            Dim Valori() As Object = {Ord.Numero, CodArt}
            For I As Integer = 0 To Valori.Length - 1
                Dim P As Object = CMD.CreateParameter()
                P.ParameterName = "@P" & I
                P.Value = Valori(I)
                CMD.Parameters.Add(P)
            Next
            Using DR As System.Data.IDataReader = CMD.ExecuteReader()
                While DR.Read
                    Dim S As OrdiniCliente_Scorte
                    S.NumInt = Conv(DR("OR_NUMERO"), VariantType.Long, "")
                    S.CliFor = Conv(DR("OR_CLIDEST"), VariantType.String, "")
                    S.Prodotto.Art = Conv(DR("OR_ART"), VariantType.String, "")
                    S.Prodotto.Var = Conv(DR("OR_VAR"), VariantType.String, "")
                    S.Prodotto.Qta.Qta = Conv(DR("OR_QTA"), VariantType.Single, "")
                    S.Prodotto.Qta.Qta_TC = Conv(DR("OR_QTA_TC"), VariantType.String, "")
                    S.NumIntCli = Conv(DR("OR_NUMORDCLI"), VariantType.Long, "")
                    Lista.Add(S)
                End While
            End Using
        Catch ex As Exception
            ErroreGestito("Scorte_Ordini", "GetListaOrdiniDestinazioneScorte", 99, ex.Message)
        Finally
            If CMD IsNot Nothing Then ChiudiConnection(CMD.Connection)
        End Try
        Return Lista
    End Function

End Module
