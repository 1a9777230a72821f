' Builds a grid that sets the amount due against the amount paid for each SC_SCADENZIARIO entry of
' type 1 in a date range, and shows beside it the matching type 0 instalment of the same invoice.
' The method resets the list view and defines its columns. It then reads the type 1 rows joined
' with FA_TFAT, and for each one runs a second query over the type 0 rows in a three-day window
' from that due date. Agent names come from AnagRead and are cached across consecutive rows, which
' depends on the main query being ordered by SC_CLIFOR. Each row read adds one grid line unless
' processing it throws, and a log entry is created at the end.
#Region "Imports"

Imports System.Net.Mail


Imports ClsB_Base

#End Region

Partial Public Class FatturaClienti

    Inherits Documenti

#Region "Caricamento IMPAGATO C/TER"

    ''' <summary>
    ''' DATA_IN and DATA_FI are inclusive bounds on SC_DATASCAD. An empty SoloCodAg applies no agent
    ''' filter. SoloScadAperte, true by default, keeps only entries whose SC_IMPORTO differs from
    ''' SC_IMPPAGATO.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub UCWPF_SLV_MaturatoAgente2ListView_Wpf(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByVal DATA_IN As Date, ByVal DATA_FI As Date, ByVal SoloCodAg As String, ByVal SoloCodCli As String, Optional ByVal SoloScadAperte As Boolean = True)
        Dim Cont As Integer = 0
        Dim Condizione As String = ""
        Dim MyColl As New Collection

        ClearCollection(MyColl)

        ' SVUOTO il DATATABLE
        UC_ListWiew.SetControl()

        ' The first argument of each column is the key written by the Rig(...) assignments below,
        ' so renaming a column means changing the matching assignment too.
        UC_ListWiew.AddColumn("CodAG", 70, "Cod.Ag.", GetType(String), True)
        UC_ListWiew.AddColumn("DescAG", 150, "Agente", GetType(String), True)
        UC_ListWiew.AddColumn("DataScad", 100, "Data Scad.", GetType(Date), True)
        UC_ListWiew.AddColumn("ImpProvv", 110, "Imp.Provv.", GetType(Double), True, , , , GBL_FORMAT_DOUBLE_S, True)
        UC_ListWiew.AddColumn("ImpProvvPag", 110, "Imp.Pagato Provv.", GetType(Double), True, , , , GBL_FORMAT_DOUBLE_S, True)
        UC_ListWiew.AddColumn("DiffProvv", 110, "Diff.Provv.", GetType(Double), True, , , , GBL_FORMAT_DOUBLE_S, True)
        ' Fat_RifNum has width 0 and holds SC_RIFFATT, the value used to join the invoice and to
        ' look up its instalments.
        UC_ListWiew.AddColumn("Fat_RifNum", 0, "Rif.Fat.", GetType(Long), True)
        UC_ListWiew.AddColumn("Fat_Numero", 80, "Fattura", GetType(String), True)
        UC_ListWiew.AddColumn("Fat_Data", 100, "Data Fat.", GetType(Date), True)
        UC_ListWiew.AddColumn("CodCli", 70, "Cod.Cl.", GetType(String), True)
        UC_ListWiew.AddColumn("DescCli", 150, "Cliente", GetType(String), True)
        UC_ListWiew.AddColumn("ImpRata", 110, "Imp.Rata.", GetType(Double), True, , , , GBL_FORMAT_DOUBLE_S, True)
        UC_ListWiew.AddColumn("ImpRataPag", 110, "Imp.Rata Provv.", GetType(Double), True, , , , GBL_FORMAT_DOUBLE_S, True)
        UC_ListWiew.AddColumn("DiffRata", 110, "Differenza Rata", GetType(Double), True, , , , GBL_FORMAT_DOUBLE_S, True)
        Try

            Dim Rig As DataRow
            Dim CodFor As String = ""
            Dim DescFor As String = ""

            ' ******************************************************************** QUESTA PERMETTE DI CONTROLLARE LE DIFFERENZE TRA IL PAGATO e LO SCADUTO
            Dim Sql As String = "SELECT * " ' Resto su Scad e join con Fatture
            ' The LEFT JOIN keeps entries whose SC_RIFFATT matches no invoice, such as those
            ' selected only through SC_RIFPROVVIGIONE. For these the TF_ fields are read from null
            ' columns.
            Sql &= " FROM SC_SCADENZIARIO LEFT JOIN FA_TFAT ON SC_SCADENZIARIO.SC_RIFFATT = FA_TFAT.TF_NUMERO "
            Sql &= " WHERE SC_TIPO = 1 " ' Fatture Vendita
            Sql &= " AND (SC_RIFFATT > 0 OR SC_RIFPROVVIGIONE > 0)"
            Sql &= " AND (SC_DATASCAD BETWEEN " & CSQL(DATA_IN, ConvSQL.Datetime) & " AND " & CSQL(DATA_FI, ConvSQL.Datetime) & ") "
            If Conv(SoloCodAg, VariantType.String) <> "" Then
                Sql &= " AND SC_CLIFOR = " & CSQL(SoloCodAg, ConvSQL.String)
            End If
            If SoloScadAperte Then
                Sql &= " AND SC_IMPORTO <> SC_IMPPAGATO" 'Se mi chiedi il solo aperto questa è una condizione vera
            End If
            ' Ordering by SC_CLIFOR keeps each agent's rows together, so the AnagRead lookup below
            ' runs once per agent rather than once per row.
            Sql &= " ORDER BY SC_CLIFOR, SC_DATASCAD"
            Dim MyRS As New DBReader(Nothing, Nothing, Sql)
            Do While MyRS.Read()
                ' An exception while handling one entry is swallowed. That entry gets no grid line
                ' and reading goes on with the next.
                Try

                    Dim CodiceAg As String = Conv(MyRS.FieldValue("SC_CLIFOR"), VariantType.String)
                    Dim DescAg As String
                    Dim DataScad_a As Date
                    Dim ImpScad_a As Double
                    Dim ImpPagatoScad_a As Double
                    Dim RifFatt_a As Long
                    Dim NumFatt_a As String
                    Dim DataFatt_a As Date
                    Dim CodCli_a As String
                    Dim DescCli_a As String
                    Dim PagatoFatt_a As String
                    Dim ImpScadRate_a As Double
                    Dim ImpPagatoRate_a As Double
                    ' INSERISCO IN UNA GRIGLIA
                    If Conv(CodFor, VariantType.String) <> Conv(CodiceAg, VariantType.String) Then
                        CodFor = Conv(CodiceAg, VariantType.String)
                        Dim MyAg As New AnagRead(CodFor, "*")
                        DescFor = MyAg.DatiAnag.RagSoc
                    End If
                    DescAg = Conv(DescFor, VariantType.String)

                    DataScad_a = Conv(MyRS.FieldValue("SC_DATASCAD"), VariantType.Date)
                    ImpScad_a = Conv(MyRS.FieldValue("SC_IMPORTO"), VariantType.Double)
                    ImpPagatoScad_a = Conv(MyRS.FieldValue("SC_IMPPAGATO"), VariantType.Double)

                    RifFatt_a = 0
                    NumFatt_a = ""
                    DataFatt_a = New Date(1899, 12, 30)
                    RifFatt_a = Conv(MyRS.FieldValue("SC_RIFFATT"), VariantType.Long)
                    ' The displayed invoice number joins three invoice fields with no separator
                    ' between them.
                    NumFatt_a = Conv(MyRS.FieldValue("TF_TIPO_ES"), VariantType.String) + Conv(MyRS.FieldValue("TF_NUMERO_ES"), VariantType.String) + Conv(MyRS.FieldValue("TF_TIPOEXT_ES"), VariantType.String)
                    DataFatt_a = Conv(MyRS.FieldValue("TF_DATAFAT_ES"), VariantType.Date)
                    CodCli_a = Conv(MyRS.FieldValue("TF_CLIFAT"), VariantType.String)
                    DescCli_a = Conv(MyRS.FieldValue("TF_RAGSOC"), VariantType.String)

                    PagatoFatt_a = "NO"


                    ImpScadRate_a = 0
                    ImpPagatoRate_a = 0


                    Dim SqlRate As String = "SELECT * " ' Resto su Scad e join con Fatture
                    SqlRate &= " FROM SC_SCADENZIARIO "
                    SqlRate &= " WHERE SC_TIPO = 0 " ' Scadenze clienti
                    SqlRate &= " AND SC_RIFFATT = " & CSQL(RifFatt_a, ConvSQL.Numeric)
                    ' The window runs from the due date to three days after it, both ends
                    ' included. For example, a due date of the 10th matches instalments of the
                    ' same invoice due from the 10th to the 13th.
                    SqlRate &= " AND (SC_DATASCAD BETWEEN " & CSQL(DataScad_a, ConvSQL.Datetime) & " AND " & CSQL(DataScad_a.AddDays(3), ConvSQL.Datetime) & ") " ' !!!!!!! Leggo le rate solo per controllo (vedi Sotto)
                    SqlRate &= " ORDER BY SC_CLIFOR, SC_DATASCAD"
                    Dim MyRSRate As New DBReader(Nothing, Nothing, SqlRate)
                    Do While MyRSRate.Read()
                        ' Inserisco solo la riga di prima che è la principale !!!!!!!!!!!!
                        If ImpScadRate_a = ImpPagatoRate_a Then
                            ImpScadRate_a = Conv(MyRSRate.FieldValue("SC_IMPORTO"), VariantType.Double)
                            ImpPagatoRate_a = Conv(MyRSRate.FieldValue("SC_IMPPAGATO"), VariantType.Double)
                        End If

                    Loop
                    MyRSRate.Close()
                    MyRSRate = Nothing

                    ' AGGIUNGO SEMPRE UNA RIGA IN OGNI CASO 
                    Rig = UC_ListWiew.table.NewRow()

                    Rig("CodAG") = Conv(CodiceAg, VariantType.String)
                    Rig("DescAG") = Conv(DescAg, VariantType.String)
                    Rig("DataScad") = Conv(DataScad_a, VariantType.Date)
                    Rig("ImpProvv") = Arrotonda(Conv(ImpScad_a, VariantType.Double))
                    Rig("ImpProvvPag") = Arrotonda(Conv(ImpPagatoScad_a, VariantType.Double))
                    ' The difference is computed before rounding. For example, 120 due and 45 paid
                    ' gives 75, which then goes through Arrotonda like the other amounts.
                    Rig("DiffProvv") = Arrotonda(Conv(ImpScad_a - ImpPagatoScad_a, VariantType.Double))
                    Rig("Fat_RifNum") = Conv(RifFatt_a, VariantType.Long)
                    Rig("Fat_Numero") = Conv(NumFatt_a, VariantType.String)
                    Rig("Fat_Data") = Conv(DataFatt_a, VariantType.Date)
                    Rig("CodCli") = Conv(CodCli_a, VariantType.String)
                    Rig("DescCli") = Conv(DescCli_a, VariantType.String)
                    Rig("ImpRata") = Arrotonda(Conv(ImpScadRate_a, VariantType.Double))
                    Rig("ImpRataPag") = Arrotonda(Conv(ImpPagatoRate_a, VariantType.Double))
                    Rig("DiffRata") = Arrotonda(Conv(ImpScadRate_a - ImpPagatoRate_a, VariantType.Double))

                    UC_ListWiew.table.Rows.Add(Rig)

                Catch MgErr As Exception
                End Try
            Loop

            MyRS.Close()
            MyRS = Nothing

        Catch MgErr As Exception
        End Try

        ' The log entry is created on every call, whether or not any rows were loaded.
        Dim OBJLOG As New Log("Caricata ListView Controllo Gestione Documenti.", Log.LogType.SYSTEM, "")
    End Sub

#End Region

End Class
