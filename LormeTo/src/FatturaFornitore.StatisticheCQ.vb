' Produces quality-check statistics for supplier invoice lines and loads them into a list view.
' One query sums the invoiced, accepted and rejected quantities per article and variant, and
' optionally also per supplier. Columns are then added to the list, and each result row is copied
' into the list's table. The verified total and the two percentages are computed in code from the
' summed values. The bRipartizXCDC flag must shape the SELECT, GROUP BY, ORDER BY, columns and row
' filling in the same way, or the reader would look up fields the query never returned.
#If Not BUILD_DEMO
#Region " Imports "
Imports System.Data.SqlClient
Imports System.Windows

Imports ClsB_BaseUC
Imports DorroVo.FCConvert

Imports ClsB_Base
Imports ClsB_Base.Log.LogType
Imports ClsB_Base.UtilityLayerFarmacie
Imports ClsB_Base.PhLite_DB
#End Region

#Region " FatturaFornitore: Statistiche CQ "
Partial Public Class FatturaFornitore
	Inherits Documenti

#Region " Funzioni specifiche per questo tipo di documento "


	<CLSCompliant(False)> _
	Public Sub CQ_Statistiche_Wpf(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByVal WHERE As String, ByVal bRipartizXCDC As Boolean)
		Dim sSQL As String = ""
		Dim FROM_DB As String = ""

           sSQL = "SELECT "
           ' Supplier fields come first when per-supplier breakdown is requested, and they are
           ' also repeated in GROUP BY, because every non-aggregated SELECT column must be
           ' grouped.
           If bRipartizXCDC Then sSQL += "TF_FORN, TF_RAGSOCFORN,  "
           sSQL += " DF_ART, DF_DESCRART, DF_VAR, "

           sSQL += " SUM(DF_QTA) AS QTAPROD, SUM(DF_CQ_QTAOK) AS QTAOK, SUM(DF_CQ_QTASCARTATA) AS QTASCARTATA "

           FROM_DB = "FF_DFAT"
           ' Each detail line is matched to its invoice header on the invoice number, which makes
           ' the supplier code and name available.
           FROM_DB = DBCreaJoin(FROM_DB, "FF_TFAT", "FF_DFAT.DF_NUMERO = FF_TFAT.TF_NUMERO")

           sSQL += "FROM " & FROM_DB & " "
           ' WHERE is appended as given, right after "FROM ... ", so it must be empty or a
           ' complete clause including its keyword.
           sSQL += WHERE
           sSQL += " GROUP BY "
           If bRipartizXCDC Then sSQL += "TF_FORN, TF_RAGSOCFORN,  "
           sSQL += " DF_ART, DF_DESCRART, DF_VAR "

           sSQL += " ORDER BY "
           If bRipartizXCDC Then sSQL += "TF_FORN,  "
           sSQL += " DF_ART, DF_VAR"

		Try
			UC_ListWiew.SetControl(Nothing)

               If bRipartizXCDC Then
                   UC_ListWiew.AddColumn("FORN", 100, "Cod.Forn.", GetType(String))
                   UC_ListWiew.AddColumn("DESCFORN", 200, "Fornitore", GetType(String))
               End If
               UC_ListWiew.AddColumn("CODART", 80, "Cod.Articolo", GetType(String))
               UC_ListWiew.AddColumn("DESCRI", 200, "Articolo", GetType(String))
               UC_ListWiew.AddColumn("VAR", 40, "Variante", GetType(String))

               UC_ListWiew.AddColumn("QTAPROD", 90, "Qta Acquistata", GetType(Single))
               ' QTAVER has no matching query column; it is filled from accepted plus rejected
               ' quantities.
               UC_ListWiew.AddColumn("QTAVER", 90, "Qta Verificata", GetType(Single))
               UC_ListWiew.AddColumn("QTAOK", 90, "Qta Conforme", GetType(Single))
               UC_ListWiew.AddColumn("QTASCARTATA", 90, "Qta Scartata", GetType(Single))

               UC_ListWiew.AddColumn("PERC_OK", 70, "% OK", GetType(Single))
               UC_ListWiew.AddColumn("PERC_SCARTI", 70, "% Scartata", GetType(Single))

			' Errors while reading rows reach the log below; the reader is closed in any case.
			Dim DBRd As New DBReader
			Try

				DBRd.Open("", Nothing, sSQL, False)

                   While DBRd.Read()
                       Dim R As DataRow = UC_ListWiew.table.NewRow

                       If bRipartizXCDC Then
                           R.Item("FORN") = Conv(DBRd.FieldValue("TF_FORN"), VariantType.String)
                           R.Item("DESCFORN") = Conv(DBRd.FieldValue("TF_RAGSOCFORN"), VariantType.String)
                       End If
                       R.Item("CODART") = Conv(DBRd.FieldValue("DF_ART"), VariantType.String)
                       R.Item("DESCRI") = Conv(DBRd.FieldValue("DF_DESCRART"), VariantType.String)
                       R.Item("VAR") = Conv(DBRd.FieldValue("DF_VAR"), VariantType.String)

                       Try
                           Dim AcquistoTot As Single = Conv(DBRd.FieldValue("QTAPROD"), VariantType.Single)
                           Dim AcquistoOK As Single = Conv(DBRd.FieldValue("QTAOK"), VariantType.Single)
                           Dim AcquistoScar As Single = Conv(DBRd.FieldValue("QTASCARTATA"), VariantType.Single)
                           ' Verified quantity is accepted plus rejected, not the invoiced total.
                           ' For example, 45 accepted and 5 rejected give 50 verified, even if 60
                           ' were invoiced.
                           Dim AcquistoVer As Single = Conv(AcquistoOK + AcquistoScar, VariantType.Single)

                           R.Item("QTAPROD") = Conv(AcquistoTot, VariantType.Single)
                           R.Item("QTAVER") = Conv(AcquistoVer, VariantType.Single)
                           R.Item("QTAOK") = Conv(AcquistoOK, VariantType.Single)
                           R.Item("QTASCARTATA") = Conv(AcquistoScar, VariantType.Single)

                           ' With nothing verified, the percentage cells stay empty, which avoids
                           ' dividing by zero. With 45 OK out of 50 verified, the raw values are
                           ' 90 and 10 before being passed to Arrotonda with 0.01.
                           If AcquistoVer > 0 Then
                               Dim PercOk As Single = Arrotonda(AcquistoOK / AcquistoVer * 100, 0.01, False)
                               Dim PercScar As Single = Arrotonda(AcquistoScar / AcquistoVer * 100, 0.01, False)
                               R.Item("PERC_OK") = Conv(PercOk, VariantType.Single)
                               R.Item("PERC_SCARTI") = Conv(PercScar, VariantType.Single)
                           End If
                       Catch ex As Exception

                       End Try
                       ' The row is added even if the quantity block fails, so the article columns
                       ' still show.
                       UC_ListWiew.table.Rows.Add(R)
                   End While

			Finally
				DBRd.Close()
				DBRd = Nothing
			End Try

		Catch Err As Exception
               ' A failure while building the columns or opening the query ends the load, and a
               ' log entry naming the concrete object type is created.
               Dim L As New Log("Caricata ListView Statistiche CQ. Oggetto " & Me.GetType.ToString, Log.LogType.CCRLine)
		End Try
	End Sub

#End Region

End Class
#End Region
#End If
