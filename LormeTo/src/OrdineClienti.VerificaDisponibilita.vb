' Shows stock availability for the open order lines of one customer or supplier. A grouped query
' over OR_DETTAGLIO sums ordered and consumed quantities per article and variant. For each result,
' Maga supplies stock on hand, the committed, ordered and in-process quantities and the
' description and unit. One row per article and variant then goes into the list view's table. The
' list view columns are created first because rows are filled by those column names. A failure on
' one article skips only that article, while a query failure is reported and ends the method.
Imports ClsB_Base
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System

Imports System.Data
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports System.Web.HttpUtility


Partial Public Class OrdineClienti
    Inherits Documenti


#Region "Gestione Ordini"


    <System.CLSCompliant(False)> _
    Public Sub UCWPF_SLV_VerificaDisponibilitaXCliFor(ByVal W_IsCliente As Boolean, ByVal W_CodCli As String, ByVal ListView1 As ClsB_BaseUC.UCWPF_SuperListView, ByRef DT As DataTable)

        If Not ListView1 Is Nothing Then

            ListView1.SetControl(Nothing, False, False, "", "", Nothing, 24)

            ' The column keys set here are the names used later in MyRow.Item, so renaming one
            ' means renaming both.
            ListView1.AddColumn("CodComp", 120, "Cod.Articolo", GetType(System.String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("Comp", 90, "Articolo", GetType(System.String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("Var", 50, "Variante", GetType(System.String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("UM", 40, "Un.Mis", GetType(System.String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("QTA", 55, "Quantità", GetType(System.Single), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("DACONS", 55, "Q.Riman.", GetType(System.Single), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("GIAC", 55, "Giacenza", GetType(System.Single), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("MANCANTI", 55, "MANCANTI", GetType(System.Single), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("INORDCLI", 55, "Impegnato Ordini Clienti", GetType(System.Single), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("INORDLAV", 55, "Impegnato Lavorazione", GetType(System.Single), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("INORDFOR", 55, "Ordinato a fornitori", GetType(System.Single), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("INLAVOR", 55, "In Lavorazione", GetType(System.Single), True, "", Nothing, Nothing, "", True)

        End If

        If Not DT Is Nothing Then
        End If

        Try

            Dim SQL As String = ""

            Dim StrSelectQta As String = "SUM(DO_QTA) AS QO, SUM(DO_QTACONS) AS QC"
            Dim StrWhereQta As String = "DO_QTA > DO_QTACONS"

            ' When W_IsCliente is False, both the sums and the filter switch to the _UNMIS1
            ' columns, so SELECT and WHERE always compare the same pair of quantities.
            If W_IsCliente = False Then
                ' Fornitore
                StrSelectQta = "SUM(DO_QTA_UNMIS1) AS QO, SUM(DO_QTACONS_UNMIS1) AS QC"
                StrWhereQta = "DO_QTA_UNMIS1 > DO_QTACONS_UNMIS1"
            End If

            SQL = "SELECT DO_ART, DO_VAR, " & StrSelectQta & " FROM OR_DETTAGLIO "
            ' The code is passed through DBFunct.CSQL as a string value instead of being
            ' concatenated raw into the statement.
            SQL &= " WHERE DO_CLI = " & DBFunct.CSQL(W_CodCli, ConvSQL.Stringa, False)
            SQL &= " AND DO_ART > " & DBFunct.CSQL("", ConvSQL.Stringa, False)
            ' Only lines with quantity still to deliver are counted, so fully consumed lines add
            ' nothing to the sums.
            SQL &= " AND " & StrWhereQta
            ' Grouping gives one result row, and so one list row, per article and variant pair.
            SQL &= " GROUP BY DO_ART, DO_VAR "

            Dim RDT As New DBReader(Nothing, Nothing, SQL, False, Nothing, True)

            Do While RDT.Read

                ' An exception for one article is swallowed here, so that article is missing from
                ' the list while the loop continues.
                Try

                    Dim WCodArt As String = Conv(RDT.FieldValue("DO_ART"), VariantType.String, "")
                    Dim WCodVar As String = Conv(RDT.FieldValue("DO_VAR"), VariantType.String, "")
                    Dim WQO As Single = Conv(RDT.FieldValue("QO"), VariantType.Single, "")
                    ' Remaining quantity is ordered minus consumed, for example QO 10 and QC 4
                    ' give 6.
                    Dim WQC As Single = Conv(RDT.FieldValue("QO"), VariantType.Single, "") - Conv(RDT.FieldValue("QC"), VariantType.Single, "")

                    Dim W_Giac As Single = 0
                    Dim W_Mancanti As Single = 0

                    Dim MyMaga As New Maga(WCodArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

                    If MyMaga.Exist Then
                        ' Stock is read from the day after GBL_DATACH_MAGAZ up to the far 2100
                        ' date, and only the first returned value is used. For an article Maga
                        ' does not find, stock stays 0.
                        W_Giac = MyMaga.GetGiacenza(GBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, WCodVar, "")(0)
                    End If
                    Dim W_Ubicaz As String = MyMaga.Ubicazione

                    ' The shortfall is remaining minus stock, floored at zero. With remaining 6,
                    ' stock 2 gives 4, while stock 8 gives -2, which becomes 0.
                    W_Mancanti = WQC - W_Giac
                    If W_Mancanti < 0 Then W_Mancanti = 0

                    ' All four figures refer to the GetGBL_MAGAZ warehouse. Only the order-based
                    ' ones take the 2100 horizon.
                    Dim W_impOrd As GEA_Quantita = MyMaga.GetImpegnatoDaOrdini_GEAQTA(WCodVar, GetGBL_MAGAZ, #12/31/2100#)
                    Dim W_impLav As GEA_Quantita = MyMaga.GetImpegnatoDaLavorazioni_GEAQTA(WCodVar, GetGBL_MAGAZ)
                    Dim W_ordinato As GEA_Quantita = MyMaga.GetOrdinato_GEAQTA(WCodVar, GetGBL_MAGAZ, #12/31/2100#)
                    Dim W_inLav As GEA_Quantita = MyMaga.GetInLavorazioni_GEAQTA(WCodVar, GetGBL_MAGAZ)


                    If Not ListView1 Is Nothing Then

                        ' The row comes from the list view's own table, so it already has the
                        ' columns defined above.
                        Dim MyRow As DataRow = ListView1.table.NewRow

                        MyRow.Item("CodComp") = Conv(WCodArt, VariantType.String, "")

                        MyRow.Item("Comp") = Conv(MyMaga.Descri, VariantType.String, "")

                        MyRow.Item("Var") = Conv(WCodVar, VariantType.String, "")
                        MyRow.Item("UM") = Conv(MyMaga.UnMis1, VariantType.String, "")

                        MyRow.Item("QTA") = Conv(WQO, VariantType.Single, "")
                        MyRow.Item("DACONS") = Conv(WQC, VariantType.Single, "")

                        MyRow.Item("GIAC") = Conv(W_Giac, VariantType.Single, "")
                        MyRow.Item("MANCANTI") = Conv(W_Mancanti, VariantType.Single, "")

                        MyRow.Item("INORDCLI") = Conv(W_impOrd.Qta, VariantType.Single, "")
                        MyRow.Item("INORDLAV") = Conv(W_impLav.Qta, VariantType.Single, "")
                        MyRow.Item("INORDFOR") = Conv(W_ordinato.Qta, VariantType.Single, "")
                        MyRow.Item("INLAVOR") = Conv(W_inLav.Qta, VariantType.Single, "")

                        ListView1.table.Rows.Add(MyRow)

                    End If


                    If Not DT Is Nothing Then


                        Dim MyRow As DataRow = DT.NewRow

                        DT.Rows.Add(MyRow)

                    End If


                Catch EX As Exception
                End Try

            Loop

            ' The reader is closed once every grouped row has been read.
            RDT.Close()
            RDT = Nothing

        Catch ex As Exception
            ' The failure is reported through Errore with the class name, code 212 and the
            ' exception message, and Exit Sub then skips the trace log below.
            Dim wErrore As New Errore : wErrore.ManagedInternalError("", Me.GetType.ToString, 212, ex.Message, Nothing, False)
            Exit Sub
        End Try

        ' The log entry is written only when loading completes: a query failure is shown and ends
        ' the load.
        Dim L As New Log("Caricata Disponibilità in Giacenza. Oggetto " & Me.GetType.ToString, Log.LogType.TRACE, "", #1/1/1900#, "")

    End Sub


#End Region


End Class
