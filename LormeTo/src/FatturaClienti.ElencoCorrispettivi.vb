' Builds a per-day summary of invoices whose invoice type is flagged for corrispettivi and shows
' it in a list view control. It also changes or zeroes the product price on the invoice lines, and
' fills the invoice's public-administration order reference fields. The summary walks one day at a
' time from DataIn to DataOut, runs one aggregate query per day and adds one row per day, with
' zeros when no row is read. The reference method tries, in order, the invoice's own order number,
' its project, and then the one customer order that its lines point to. It returns a short code
' telling which case ended the search.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ClsB_Base
Imports ClsB_BaseUC

Partial Public Class FatturaClienti
	Inherits Documenti

	<CLSCompliant(False)>
	Public Sub UCWPF_SLV_ElencoCorrispettivi(ByVal UC_ListWiew As UCWPF_SuperListView, Optional ByVal DataIn As Date = #1/1/1900#, Optional ByVal DataOut As Date = #1/1/1900#)
		' These four column names are the keys that the AddColumn calls at the end refer to.
		Dim objTable As DataTable = New DataTable("Tabella")
		Dim objColumn As DataColumn
		Dim objData As DataSet

		Try
			objColumn = New DataColumn("DATA") : objColumn.DataType = Type.GetType("System.DateTime") : objTable.Columns.Add(objColumn)
			objColumn = New DataColumn("NRIGHE") : objColumn.DataType = Type.GetType("System.Int64") : objTable.Columns.Add(objColumn)
			objColumn = New DataColumn("IMPON") : objColumn.DataType = Type.GetType("System.Double") : objTable.Columns.Add(objColumn)
			objColumn = New DataColumn("IMPOS") : objColumn.DataType = Type.GetType("System.Double") : objTable.Columns.Add(objColumn)
		Catch ex As Exception

		End Try

		Try
			Dim objRow As DataRow
			Dim rsMy As DBReader
			Dim nIma As Integer
			Dim X As Date
			Dim nRighe As Double
			Dim nImpon As Double
			Dim nImpos As Double
			Dim Sql As String

			nIma = 0
			X = DataIn
			' The comparison uses only the date part of X. For example, DataIn 3 March and DataOut
			' 5 March give three rows: the 3rd, the 4th and the 5th.
			While X.Date <= DataOut
				' The totals are reset on each pass, so a day whose reader returns no row is added
				' with zero totals.
				nRighe = 0
				nImpon = 0
				nImpos = 0
				'----------------------
				Sql = ""
                ' The amounts come from the TF_IMPONLIRE and TF_IMPOSLIRE columns of invoices
                ' joined to their type, and the filter keeps only types whose TA_CORRISPETTIVI
                ' flag is true.
                Sql = "SELECT COUNT(*) AS RIGHE, SUM(TF_IMPONLIRE) AS IMPON, SUM(TF_IMPOSLIRE) AS IMPOS "
				Sql &= " FROM FA_TFAT INNER JOIN TA_TIPOFATTURA ON FA_TFAT.TF_TIPO = TA_TIPOFATTURA.TA_COD "
                Sql &= " WHERE TA_TIPOFATTURA.TA_CORRISPETTIVI = " & CSQL(True, ConvSQL.BOOL_SQL, False)
				WhereClause = " "
				WhereClause &= " AND (TF_DATAFAT_ES BETWEEN " & CSQL(ClsB_Base.Global.Conv(DataIn, VariantType.Date, ""), ConvSQL.DATE_SQL, False)
				WhereClause &= " AND " & CSQL(ClsB_Base.Global.Conv(DataOut, VariantType.Date, ""), ConvSQL.DATE_SQL, False)
				WhereClause &= ") "
				WhereClause = " "
				' The condition starts with AND, so it extends the corrispettivi filter already in
				' Sql and limits the counts to invoices dated exactly X.
				WhereClause &= " AND TF_DATAFAT_ES = " & CSQL(ClsB_Base.Global.Conv(X, VariantType.Date, ""), ConvSQL.DATE_SQL, False)
				rsMy = New ClsB_Base.DBReader(Nothing, Nothing, Sql & WhereClause, False, Nothing, True)
				If rsMy.Read Then
					nRighe = Conv(rsMy.FieldValue("RIGHE"), VariantType.Double, "")
					nImpon = Conv(rsMy.FieldValue("IMPON"), VariantType.Double, "")
					nImpos = Conv(rsMy.FieldValue("IMPOS"), VariantType.Double, "")
				End If
				' The reader is closed on every pass, before the next day's query opens a new one.
				rsMy.Close() : rsMy = Nothing
				'----------------------
				objRow = objTable.NewRow
				objRow("DATA") = X
				objRow("NRIGHE") = nRighe
				objRow("IMPON") = nImpon
				objRow("IMPOS") = nImpos
				objTable.Rows.Add(objRow)
				X = X.AddDays(1)
			End While

		Catch ex As Exception
			ErroreGestito(NomePagina, "Elenco Corrispettivi", 0, ex.Message, Nothing)
		End Try


		objData = New DataSet
		objData = New DataSet
		objData.Tables.Add(objTable)


		' The data set is bound first. The AddColumn calls that follow set the header, width and
		' type of each column, and the two amount columns use the global double format.
		UC_ListWiew.SetControl(objData, False, False, "", "", Nothing, 24)

		UC_ListWiew.AddColumn("DATA", 100, "Data", GetType(Date), True, "", Nothing, Nothing, "", True)
		UC_ListWiew.AddColumn("NRIGHE", 130, "Tot.N.Documenti", GetType(Int64), True, "", Nothing, Nothing, "", True)
		UC_ListWiew.AddColumn("IMPON", 130, "Imponibile", GetType(Double), True, "", Nothing, Nothing, ClsB_Base.Global.GetGBL_FORMAT_DOUBLE_S(), True)
		UC_ListWiew.AddColumn("IMPOS", 130, "Imposta", GetType(Double), True, "", Nothing, Nothing, ClsB_Base.Global.GetGBL_FORMAT_DOUBLE_S(), True)
	End Sub

	''' <summary>
	''' If PercRicarico is positive, each line's product price is raised by that percentage and
	''' rounded with Gea.ArrotondamentoPrezzi. For example, 10 with 20 gives 10 * 120 / 100 = 12.
	''' Zero or a negative value leaves prices unchanged. AzzeraPrezzi is checked afterwards, so
	''' when set it wins and every price becomes 0. Exceptions are swallowed.
	''' </summary>
	Public Sub RicaricaPrezzi(ByVal PercRicarico As Single, ByVal AzzeraPrezzi As Boolean)
		Try
			Dim Righe As Collection
			Dim FattureCliente_Riga As FattureCliente_Riga
			Dim nIma As Integer

			' The lines are copied in their original order into a fresh collection, which then
			' replaces FattureCliente_Righe.
			Righe = New Collection
			Call ClsB_Base.Global.ClearCollection(Righe)
			nIma = 0
			For Each FattureCliente_Riga In FattureCliente_Righe
				With FattureCliente_Riga
					If PercRicarico > 0 Then
						.Prodotto.Pre.Prezzo = .Prodotto.Pre.Prezzo * (100 + PercRicarico) / 100
						.Prodotto.Pre.Prezzo = ClsB_Base.Global.Arrotonda(.Prodotto.Pre.Prezzo, Gea.ArrotondamentoPrezzi(), False)
					End If
					If AzzeraPrezzi Then
						.Prodotto.Pre.Prezzo = 0
					End If
				End With
				nIma = nIma + 1
				Righe.Add(FattureCliente_Riga)
			Next
			FattureCliente_Righe = Righe
		Catch ex As Exception

		End Try
	End Sub

    ''' <summary>
    ''' Returns "E0" if FPA_OrdAcq_Num is already filled, and "E2" if the lines point to different
    ''' orders. Returns "E3" if no line has an order, and "E1" on any exception. Otherwise it
    ''' returns an empty string, which covers a project with any reference code and a single order.
    ''' </summary>
    Public Function SetRiferimentoOrdineAcquisto() As String
        Try
            Dim FattureCliente_Riga As FattureCliente_Riga

            If FPA_OrdAcq_Num <> "" Then
                Return "E0"
            End If

            If Conv(Progetto, VariantType.String, "") <> "" Then
                Dim Pro As Progetti

                ' The project's values are copied even when they are all empty; in that case the
                ' search goes on to the invoice lines.
                Pro = New Progetti(Progetto)
                If Pro.Exist Then
                    FPA_OrdAcq_Num = Pro.FPA_OrdAcq_Num
                    FPA_OrdAcq_Data = Pro.FPA_OrdAcq_Data
                    FPA_NumItem = Pro.FPA_NumItem
                    FPA_CodiceCommessaConvenzione = Pro.FPA_CodiceCommessaConvenzione
                    FPA_CodiceCIG = Pro.FPA_CodiceCIG
                    FPA_CodiceCUP = Pro.FPA_CodiceCUP
                    If FPA_OrdAcq_Num <> "" Or FPA_CodiceCommessaConvenzione <> "" Or FPA_CodiceCIG <> "" Or FPA_CodiceCUP <> "" Then
                        Return ""
                    End If
                End If
            End If

            Dim nOrd As Long
            Dim nOrd2 As Long
            nOrd = 0
            ' Only lines with NumOrd above zero take part. For example, lines with 0, 15 and 15
            ' give order 15, while 15 and 16 return "E2".
            For Each FattureCliente_Riga In FattureCliente_Righe
                nOrd2 = FattureCliente_Riga.NumOrd
                If Conv(FattureCliente_Riga.NumOrd, VariantType.Long, "") > 0 Then
                    If nOrd = 0 Then
                        nOrd = Conv(FattureCliente_Riga.NumOrd, VariantType.Long, "")
                    Else
                        If nOrd <> Conv(FattureCliente_Riga.NumOrd, VariantType.Long, "") Then
                            Return "E2"
                        End If
                    End If
                End If
            Next
            If nOrd > 0 Then
                Dim Ord As OrdineClienti

                Ord = New OrdineClienti(nOrd, False, Nothing, Nothing, Nothing, Nothing)
                ' The fields are reset and refilled only for orders of the ordine type. For any
                ' other type nothing changes, but an empty string is still returned.
                If Ord.TipoDocumento = Gea.GetGBL_TIPOORDINE_ORDINE() Then
                    Me.FPA_OrdAcq_Num = ""
                    FPA_OrdAcq_Data = Ord.Num_Es.Data
                    FPA_NumItem = ""
                    FPA_CodiceCommessaConvenzione = ""
                    FPA_CodiceCIG = ""
                    FPA_CodiceCUP = ""
                    FPA_CodiceContratto = ""
                    ' The whole VsRif text starts as the order number. Each recognised token that
                    ' GetWord returns is then removed from it and moved to its own field.
                    If Ord.VsRif <> "" Then
                        Me.FPA_OrdAcq_Num = Ord.VsRif
                        Dim n As Integer
                        n = InStr(Ord.VsRif, "#")
                        If n > 0 Then
                            Dim w As String
                            w = ClsB_Base.Global.GetWord(Ord.VsRif, n)
                            Me.FPA_OrdAcq_Num = Me.FPA_OrdAcq_Num.Replace(w, "")
                            Me.FPA_CodiceCommessaConvenzione = w
                        End If
                        'Pezza x gestione campo VsRif
                        Dim nCIG As Integer
                        nCIG = InStr(UCase(Ord.VsRif), "CIG:")
                        If nCIG > 0 Then
                            Dim w As String
                            w = ClsB_Base.Global.GetWord(Ord.VsRif, nCIG)
                            Me.FPA_OrdAcq_Num = Me.FPA_OrdAcq_Num.Replace(w, "")
                            ' Mid from position 5 skips the first four characters of the returned
                            ' word.
                            Me.FPA_CodiceCIG = Mid(w, 5)
                        End If
                        Dim nCUP As Integer
                        nCUP = InStr(UCase(Ord.VsRif), "CUP:")
                        If nCUP > 0 Then
                            Dim w As String
                            w = ClsB_Base.Global.GetWord(Ord.VsRif, nCUP)
                            Me.FPA_OrdAcq_Num = Me.FPA_OrdAcq_Num.Replace(w, "")
                            ' This also drops the four-character "CUP:" prefix, so the value is
                            ' taken as written after it.
                            Me.FPA_CodiceCUP = Mid(w, 5)
                        End If

                        ' If nothing is left once the tokens are removed, the order's own document
                        ' number is used instead.
                        If Conv(Me.FPA_OrdAcq_Num, VariantType.String, "") = "" Then
                            Me.FPA_OrdAcq_Num = Ord.Num_Es.Numero
                        End If
                    End If
                    ' Values stored on the order itself override what was parsed from VsRif, but
                    ' only when they are not empty. The date is taken only when it is later than
                    ' 1/1/2000.
                    If Conv(Ord.FPA_OrdAcq_Num, VariantType.String, "") <> "" Then Me.FPA_OrdAcq_Num = Conv(Ord.FPA_OrdAcq_Num, VariantType.String, "") 'Prevale
                    If Conv(Ord.FPA_OrdAcq_Data, VariantType.Date, "") > #1/1/2000# Then Me.FPA_OrdAcq_Data = Conv(Ord.FPA_OrdAcq_Data, VariantType.Date, "") 'Prevale
                    If Conv(Ord.FPA_NumItem, VariantType.String, "") <> "" Then Me.FPA_NumItem = Conv(Ord.FPA_NumItem, VariantType.String, "")
                    If Conv(Ord.FPA_CodiceCommessaConvenzione, VariantType.String, "") <> "" Then Me.FPA_CodiceCommessaConvenzione = Conv(Ord.FPA_CodiceCommessaConvenzione, VariantType.String, "")
                    If Conv(Ord.FPA_CodiceCUP, VariantType.String, "") <> "" Then Me.FPA_CodiceCUP = Conv(Ord.FPA_CodiceCUP, VariantType.String, "")
                    If Conv(Ord.FPA_CodiceCIG, VariantType.String, "") <> "" Then Me.FPA_CodiceCIG = Conv(Ord.FPA_CodiceCIG, VariantType.String, "")
                    If Conv(Ord.FPA_CodiceContratto, VariantType.String, "") <> "" Then Me.FPA_CodiceContratto = Conv(Ord.FPA_CodiceContratto, VariantType.String, "")

                End If

                Return ""
            Else
                Return "E3"
            End If
        Catch ex As Exception
            Return "E1"
        End Try
    End Function

End Class
