' Fills a list view with the components needed by unexecuted production plan lines and shows how
' each line draws down the component's stock. One query joins plan rows, header, article data and
' bill of materials, giving one record per plan line and component. Records are read in production
' date and priority order, and two collections keyed by component code carry the remaining stock
' and the supplier on-order quantity from one record to the next. The first record for a component
' reads its stock and on-order quantity from the warehouse, and later records subtract from the
' carried remainder.
Imports ClsB_Base
Imports LormeTo
Imports ClsB_Base.Global
Imports ClsB_BaseUC

Partial Public Class PianoProduzione
    Inherits ClsB_Base.DBClass

#Region "Stato Avanzamento"

    <System.CLSCompliant(False)> _
    Public Sub UCWPF_SLV_VerificaDispoComponenti(ByVal UC_ListWiew As UCWPF_SuperListView, ByVal iDataFin As Date, Optional ByVal iMAGAZ As String = "")
        ' An empty warehouse argument falls back to the global default, so the query and the stock
        ' lookups use the same warehouse.
        If iMAGAZ = "" Then iMAGAZ = Gea.GetGBL_MAGAZ()

        Dim SQLQry As String = "SELECT MM_PPROD_D.*, MM_PPROD_T.*, MA_ANAG.MA_DESCRI, MA_DISTINTA.MA_CODFIGLIO, MA_DISTINTA.MA_DESCRI, MA_DISTINTA.MA_QTA "
        SQLQry &= " FROM (((MM_PPROD_D INNER JOIN MM_PPROD_T ON MM_PPROD_D.MM_NUMERO = MM_PPROD_T.TM_NUMERO) "
        SQLQry &= " LEFT JOIN MA_ANAG ON MM_PPROD_D.MM_CODART = MA_ANAG.MA_COD) "
        ' This is an inner join, so articles with no bill of materials produce no rows, and each
        ' plan line repeats once per component; the left join above keeps lines whose article is
        ' missing, with an empty description.
        SQLQry &= " INNER JOIN MA_DISTINTA ON MM_PPROD_D.MM_CODART = MA_DISTINTA.MA_COD) "
        ' The comparison is strict, so plans dated exactly on iDataFin are excluded.
        SQLQry &= " WHERE MM_DATA_PRODUZIONE < " & CSQL(iDataFin, ConvSQL.Data)
        SQLQry &= " AND MM_CAUSALE_LAVORAZIONE = " & CSQL("A", ConvSQL.SoloStringa)
        SQLQry &= " AND TM_MAGAZ = " & CSQL(iMAGAZ, ConvSQL.SoloStringa)
        ' This ordering is what makes earlier and higher-priority plans consume component stock
        ' first in the running balance below.
        SQLQry &= " AND MM_ESEGUITO = 0 ORDER BY MM_DATA_PRODUZIONE, MM_PRIORITA"

        Try
            UC_ListWiew.SetControl(Nothing, False, False, "", "", Nothing, 24)
            UC_ListWiew.AddColumn("MM_DATA_PRODUZIONE", 90, "Data Produzione", GetType(Date), True)
            UC_ListWiew.AddColumn("MM_NUMERO", 50, "ID", GetType(Long), True)
            UC_ListWiew.AddColumn("MM_PROGR", 50, "Riga", GetType(Integer), True)
            UC_ListWiew.AddColumn("MM_CODART", 80, "Cod.Articolo", GetType(String), True)
            UC_ListWiew.AddColumn("DESCART", 200, "Articolo", GetType(String), True)
            UC_ListWiew.AddColumn("MM_QTA", 70, "Quantità", GetType(Single), True)
            UC_ListWiew.AddColumn("CODCOMP", 80, "Cod.Componente", GetType(String), True)
            UC_ListWiew.AddColumn("DESCCOMP", 200, "Componente", GetType(String), True)
            UC_ListWiew.AddColumn("GIACCOMP", 70, "Qta Giacenza", GetType(Single), True)
            UC_ListWiew.AddColumn("QTACOMP", 70, "Qta Necessaria", GetType(Single), True)
            UC_ListWiew.AddColumn("RIMCOMP", 70, "Qta Rimanente", GetType(Single), True)
            UC_ListWiew.AddColumn("MANCACOMP", 30, "Manca", GetType(String), True)
            UC_ListWiew.AddColumn("INORDFOR", 70, "In Ordine Fornitori", GetType(Single), True)
            ' The row trigger is keyed on the shortage column, which is filled only for rows whose
            ' remainder goes negative.
            UC_ListWiew.AddRowDataTrigger("MANCACOMP", "", Windows.Media.Colors.Red)

            Dim rs As DBReader = Nothing
            Try
                ' coll holds the remaining stock per component code after the rows read so far;
                ' coll2 holds the supplier on-order quantity for the same code.
                Dim coll As New Collection
                ClearCollection(coll)
                Dim coll2 As New Collection
                ClearCollection(coll2)

                rs = New DBReader
                rs.Open("", Nothing, SQLQry)
                Do While rs.Read()
                    Dim CODARTTRAV As String = Conv(rs.FieldValue("MM_CODART"), VariantType.String, "")
                    Dim DESCARTTRAV As String = Conv(rs.FieldValue("MA_ANAG.MA_DESCRI"), VariantType.String, "")
                    Dim iCODCOMP As String = Conv(rs.FieldValue("MA_DISTINTA.MA_CODFIGLIO"), VariantType.String, "")
                    Dim DESCCOMP As String = Conv(rs.FieldValue("MA_DISTINTA.MA_DESCRI"), VariantType.String, "")
                    Dim QTAARTTRAV As Single = Conv(rs.FieldValue("MM_QTA"), VariantType.Single, "")
                    Dim REQQTACOMP As Single = Conv(rs.FieldValue("MA_DISTINTA.MA_QTA"), VariantType.Single, "")
                    ' The bill-of-materials quantity is per unit of the finished article, so it is
                    ' scaled by the planned quantity: 2 per unit for 3 units needs 6.
                    REQQTACOMP = REQQTACOMP * QTAARTTRAV
                    Dim GIACCOMP As Single = 0
                    Dim INORDFOR As Single = 0
                    Dim RIMCOMP As Single = 0

                    Dim riga As DataRow

                    Try
                        ' A cached component continues from its remainder. For example, stock 10
                        ' needs 6, leaving 4; the next row needing 5 leaves -1 and is flagged.
                        If coll.Contains(iCODCOMP) Then
                            GIACCOMP = coll(iCODCOMP)
                            INORDFOR = coll2(iCODCOMP)
                            ' Collection items cannot be overwritten, so both entries are removed
                            ' here and added again with the new values below.
                            coll.Remove(iCODCOMP)
                            coll2.Remove(iCODCOMP)
                        Else
                            Dim MagComp As New Maga(iCODCOMP, False, False)
                            ' Only the first element of the returned stock result is used.
                            GIACCOMP = MagComp.GetGiacenza(Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, "*", iMAGAZ)(0)
                            Dim ordinato As GEA_Quantita = MagComp.GetOrdinato_GEAQTA("", iMAGAZ)
                            INORDFOR = ordinato.Qta
                        End If
                        RIMCOMP = Conv(GIACCOMP - REQQTACOMP, VariantType.Single, "")
                        coll.Add(RIMCOMP, iCODCOMP)
                        coll2.Add(INORDFOR, iCODCOMP)
                    Catch ex As Exception
                        ' After a failed lookup the component is not stored in the collections, so
                        ' its next row reads the warehouse again; this row still shows whatever
                        ' stock was read, or zero.
                        RIMCOMP = Conv(GIACCOMP - REQQTACOMP, VariantType.Single, "")
                        Dim logComp As New Log("Errore lettura giacenza componente " & iCODCOMP & ". Oggetto " & Me.GetType().ToString & ": " & ex.Message)
                    End Try

                    riga = UC_ListWiew.table.NewRow

                    riga("MM_DATA_PRODUZIONE") = Conv(rs.FieldValue("MM_DATA_PRODUZIONE"), VariantType.Date, "") 'DataProduzione
                    riga("MM_NUMERO") = Conv(rs.FieldValue("MM_NUMERO"), VariantType.Long, "")
                    riga("MM_PROGR") = Conv(rs.FieldValue("MM_PROGR"), VariantType.Integer, "")
                    riga("MM_CODART") = Conv(CODARTTRAV, VariantType.String)
                    riga("DESCART") = Conv(DESCARTTRAV, VariantType.String)
                    riga("MM_QTA") = Conv(QTAARTTRAV, VariantType.Single)
                    riga("CODCOMP") = Conv(iCODCOMP, VariantType.String)
                    riga("DESCCOMP") = Conv(DESCCOMP, VariantType.String)
                    riga("GIACCOMP") = Conv(GIACCOMP, VariantType.Single)
                    riga("QTACOMP") = Conv(REQQTACOMP, VariantType.Single)
                    riga("RIMCOMP") = Conv(RIMCOMP, VariantType.Single)
                    ' A negative remainder means this plan line cannot be covered by current
                    ' stock; zero still counts as covered.
                    If RIMCOMP < 0 Then
                        riga("MANCACOMP") = "*"
                    End If
                    riga("INORDFOR") = Conv(INORDFOR, VariantType.Single)

                    UC_ListWiew.table.Rows.Add(riga)
                Loop
                rs.Close()
                ' Clearing the reference after closing keeps the Finally block from closing the
                ' reader a second time.
                rs = Nothing
            Catch ex As Exception
                Dim logEntry As New Log("Errore caricamento ListView Stato Avanzamento Piano Produzione. Oggetto " & Me.GetType().ToString & ": " & ex.Message)
            Finally
                If rs IsNot Nothing Then rs.Close()
            End Try
        Catch ex As Exception
            ' Failures while setting up the list view's columns and trigger end here and are only
            ' logged.
            Dim logEntry As New Log("Caricata ListView Stato Avanzamento Piano Produzione. Oggetto " & Me.GetType().ToString)
        End Try

    End Sub

#End Region

End Class
