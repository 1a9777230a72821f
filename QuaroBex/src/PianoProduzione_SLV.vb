' Fills a WPF list view with production plan detail rows and a status computed for each row. The
' caller's filter is appended to a query that joins each detail row to its header, article,
' contractor, work center and customer order. The columns and coloring triggers are defined first,
' so the reader loop can create rows that match them. The loop builds one table row per record,
' deriving STATOPROD from the production date, the done flag and the quality check date. Read
' errors end the loading and are logged, and any rows already added stay.
Imports System.Windows.Media
Imports ClsB_Base

Partial Public Class PianoProduzione
    Inherits DBClass

    <System.CLSCompliant(False)> _
    Public Sub UCWPF_SLV_VisuaStatoRighe(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByVal WHERE As String)
        ' Sql di base

        Dim SQL As String = "SELECT MM_PPROD_D.*, MM_PPROD_T.*, MA_ANAG.MA_DESCRI, AN_ANAG.AN_RAGSOC, AN_DALRIVIK.AN_DESCRI, OR_TESTATA.TO_CLIFAT, OR_TESTATA.TO_RAGSOC, OR_TESTATA.TO_NUMERO_ES, OR_TESTATA.TO_DATAORD  "
        ' The inner join drops detail rows with no matching header; the left joins keep rows whose
        ' article, contractor, work center or order is missing.
        SQL += " FROM (((((MM_PPROD_D INNER JOIN MM_PPROD_T ON MM_PPROD_D.MM_NUMERO = MM_PPROD_T.TM_NUMERO) "
        SQL += " LEFT JOIN MA_ANAG ON MM_PPROD_D.MM_CODART = MA_ANAG.MA_COD) "
        SQL += " LEFT JOIN AN_ANAG ON MM_PPROD_D.MM_TERZISTA = AN_ANAG.AN_COD) "
        SQL += " LEFT JOIN AN_DALRIVIK ON MM_PPROD_D.MM_DALRIVIK = AN_DALRIVIK.AN_COD) "
        SQL += " LEFT JOIN OR_TESTATA ON MM_PPROD_D.MM_RIFORD = OR_TESTATA.TO_NUMERO) "
        ' No WHERE keyword is added here, so the caller passes the whole clause text, keyword
        ' included, or an empty string to get every row.
        SQL += WHERE


        Try
            UC_ListWiew.SetControl(Nothing, False)
            ' Definiscie le colonne
            UC_ListWiew.AddColumn("STATOPROD", 0, "Stato", GetType(String))
            UC_ListWiew.AddColumn("MM_DATA_PRODUZIONE", 90, "Data Produzione", GetType(Date))
            UC_ListWiew.AddColumn("MM_NUMERO", 50, "ID", GetType(Long))
            UC_ListWiew.AddColumn("MM_PROGR", 50, "Riga", GetType(Integer))
            UC_ListWiew.AddColumn("MM_CAUSALE_LAVORAZIONE", 30, "Causale (A=Assemblaggio/C=Lavorazione)", GetType(String))
            UC_ListWiew.AddColumn("MM_TIPO_LAVORAZIONE", 60, "Tipo Lavorazione", GetType(String))
            UC_ListWiew.AddColumn("MM_PRIORITA", 70, "Priorità", GetType(String))
            UC_ListWiew.AddColumn("MM_DATA_PIANIFICAZIONE", 90, "Data Pianificazione", GetType(Date))
            UC_ListWiew.AddColumn("MM_CODART", 80, "Cod.Articolo", GetType(String))
            UC_ListWiew.AddColumn("DESCART", 200, "Articolo", GetType(String))
            UC_ListWiew.AddColumn("MM_QTA", 70, "Quantità", GetType(Single))
            UC_ListWiew.AddColumn("MM_QTA_TC", 0, "Quantità TC", GetType(String))
            UC_ListWiew.AddQty_TC("MM_CODART", "MM_QTA", "MM_QTA_TC")
            UC_ListWiew.AddColumn("MM_NOTE", 100, "Note", GetType(String))
            UC_ListWiew.AddColumn("MM_ORDINE_TERZISTA", 70, "Inviato Ordine Lavorazione", GetType(Boolean))
            UC_ListWiew.AddColumn("MM_DDT_TERZISTA", 70, "Inviata Merce", GetType(Boolean))
            UC_ListWiew.AddColumn("MM_ESEGUITO", 70, "Eseguito", GetType(Boolean))
            UC_ListWiew.AddColumn("MM_LOTTO1_ORDCLI", 100, "Lotto Ordine", GetType(String))
            UC_ListWiew.AddColumn("MM_DALRIVIK", 50, "CDL", GetType(String))
            UC_ListWiew.AddColumn("DESCCDC", 170, "Centro di Lavorazione", GetType(String))
            UC_ListWiew.AddColumn("MM_TERZISTA", 70, "Cod.Terzista", GetType(String))
            UC_ListWiew.AddColumn("DESCTERZISTA", 170, "Terzista", GetType(String))
            UC_ListWiew.AddColumn("TO_CLIFAT", 70, "Cod.Cliente", GetType(String))
            UC_ListWiew.AddColumn("TO_RAGSOC", 170, "Cliente", GetType(String))
            UC_ListWiew.AddColumn("TO_NUMERO_ES", 70, "N.Ordine", GetType(String))
            ' The order date column is typed String and the loop fills it with a string
            ' conversion, not a Date.
            UC_ListWiew.AddColumn("TO_DATAORD", 80, "Data Ordine", GetType(String))
            UC_ListWiew.AddColumn("MAGAZ", 100, "Magazzino di Riferimento", GetType(String))
            UC_ListWiew.AddColumn("MM_CQ_DATAVERIFICA", 90, "Data Controllo Qualità", GetType(Date))

            ' Two triggers use LightCoral: one for rows with ALTA priority and one for late rows.
            ' Finished rows are colored green, and checked ones also get the second color
            ' argument.
            UC_ListWiew.AddRowDataTrigger("MM_PRIORITA", "ALTA", Colors.LightCoral, Nothing, True, False, Nothing)
            UC_ListWiew.AddRowDataTrigger("STATOPROD", "RITARDO", Colors.LightCoral, Nothing, True, False, Nothing)
            UC_ListWiew.AddRowDataTrigger("STATOPROD", "ESEGUITO", Colors.LightGreen, Nothing, False, True, Nothing)
            UC_ListWiew.AddRowDataTrigger("STATOPROD", "CONTROLLATO", Colors.LightGreen, Colors.LightGreen, False, True, Nothing)

            Dim RifRiga As DataRow


            Dim NoDrowWarning As Boolean = True
            ' An error while reading ends the loop here and is logged. Rows already added stay in
            ' the table.
            Dim Reader As DBReader = Nothing
            Try
                Reader = New DBReader()
                Reader.Open("", Nothing, SQL)
                While Reader.Read()
                    RifRiga = UC_ListWiew.table.NewRow()
                    RifRiga("STATOPROD") = ""

                    ' Late means the production date is before today and the row is not done. For
                    ' example, a row due yesterday and not done gets RITARDO, while one due
                    ' tomorrow keeps the empty status.
                    If Conv(Reader.FieldValue("MM_DATA_PRODUZIONE"), VariantType.Date) < Now.Date Then
                        If Conv(Reader.FieldValue("MM_ESEGUITO"), VariantType.Boolean) = False Then
                            RifRiga("STATOPROD") = "RITARDO"
                        End If

                    End If

                    ' This runs after the late check and overwrites it, so a done row is never
                    ' RITARDO, whatever its date.
                    If Conv(Reader.FieldValue("MM_ESEGUITO"), VariantType.Boolean) = True Then
                        RifRiga("STATOPROD") = "ESEGUITO"
                        ' A done row becomes CONTROLLATO only if its quality check date is later
                        ' than 1 January 2001; otherwise it stays ESEGUITO.
                        If Conv(Reader.FieldValue("MM_CQ_DATAVERIFICA"), VariantType.Date) > #1/1/2001# Then
                            RifRiga("STATOPROD") = "CONTROLLATO"
                        End If
                    End If


                    RifRiga("MM_DATA_PRODUZIONE") = Conv(Reader.FieldValue("MM_DATA_PRODUZIONE"), VariantType.Date)
                    RifRiga("MM_NUMERO") = Conv(Reader.FieldValue("MM_NUMERO"), VariantType.Long)
                    RifRiga("MM_PROGR") = Conv(Reader.FieldValue("MM_PROGR"), VariantType.Integer)
                    RifRiga("MM_CAUSALE_LAVORAZIONE") = Conv(Reader.FieldValue("MM_CAUSALE_LAVORAZIONE"), VariantType.String)
                    RifRiga("MM_TIPO_LAVORAZIONE") = Conv(Reader.FieldValue("MM_TIPO_LAVORAZIONE"), VariantType.String)
                    RifRiga("MM_PRIORITA") = Conv(Reader.FieldValue("MM_PRIORITA"), VariantType.String)
                    RifRiga("MM_DATA_PIANIFICAZIONE") = Conv(Reader.FieldValue("MM_DATA_PIANIFICAZIONE"), VariantType.Date)
                    RifRiga("MM_CODART") = Conv(Reader.FieldValue("MM_CODART"), VariantType.String)
                    ' List columns with DESC names take their text from the joined tables: DESCART
                    ' from MA_DESCRI, DESCCDC from AN_DESCRI and DESCTERZISTA from AN_RAGSOC.
                    ' MAGAZ is filled from the header's TM_MAGAZ.
                    RifRiga("DESCART") = Conv(Reader.FieldValue("MA_DESCRI"), VariantType.String)
                    RifRiga("MM_QTA") = Conv(Reader.FieldValue("MM_QTA"), VariantType.Single)
                    RifRiga("MM_QTA_TC") = Conv(Reader.FieldValue("MM_QTA_TC"), VariantType.String)
                    RifRiga("MM_NOTE") = Conv(Reader.FieldValue("MM_NOTE"), VariantType.String)
                    RifRiga("MM_ORDINE_TERZISTA") = Conv(Reader.FieldValue("MM_ORDINE_TERZISTA"), VariantType.Boolean)
                    RifRiga("MM_DDT_TERZISTA") = Conv(Reader.FieldValue("MM_DDT_TERZISTA"), VariantType.Boolean)
                    RifRiga("MM_ESEGUITO") = Conv(Reader.FieldValue("MM_ESEGUITO"), VariantType.Boolean)
                    RifRiga("MM_LOTTO1_ORDCLI") = Conv(Reader.FieldValue("MM_LOTTO1_ORDCLI"), VariantType.String)
                    RifRiga("MM_DALRIVIK") = Conv(Reader.FieldValue("MM_DALRIVIK"), VariantType.String)
                    RifRiga("DESCCDC") = Conv(Reader.FieldValue("AN_DESCRI"), VariantType.String)
                    RifRiga("MM_TERZISTA") = Conv(Reader.FieldValue("MM_TERZISTA"), VariantType.String)
                    RifRiga("DESCTERZISTA") = Conv(Reader.FieldValue("AN_RAGSOC"), VariantType.String)
                    ' The order header fields are looked up with table-qualified names, unlike the
                    ' other fields.
                    RifRiga("TO_CLIFAT") = Conv(Reader.FieldValue("OR_TESTATA.TO_CLIFAT"), VariantType.String)
                    RifRiga("TO_RAGSOC") = Conv(Reader.FieldValue("OR_TESTATA.TO_RAGSOC"), VariantType.String)
                    RifRiga("TO_NUMERO_ES") = Conv(Reader.FieldValue("OR_TESTATA.TO_NUMERO_ES"), VariantType.String)
                    RifRiga("TO_DATAORD") = Conv(Reader.FieldValue("OR_TESTATA.TO_DATAORD"), VariantType.String)
                    RifRiga("MAGAZ") = Conv(Reader.FieldValue("TM_MAGAZ"), VariantType.String)
                    RifRiga("MM_CQ_DATAVERIFICA") = Conv(Reader.FieldValue("MM_CQ_DATAVERIFICA"), VariantType.Date)

                    ' The row is added only after every field is set, so an error partway through
                    ' a record leaves that record out.
                    UC_ListWiew.table.Rows.Add(RifRiga)
                End While
                Reader.Close()
                ' Clearing the reference after the normal close keeps the Finally block from
                ' closing the reader a second time.
                Reader = Nothing
            Catch ex As Exception
                ' Records the exception message and the runtime type name as an error entry; the
                ' method then returns without rethrowing.
                Dim LogErr As ClsB_Base.Log = New ClsB_Base.Log("Errore lettura righe Piano Produzione: " & ex.Message & ". Oggetto " & Me.GetType.ToString, ClsB_Base.Log.LogType.LTError)
            Finally
                ' Closes the reader only when the loop ended early by an exception.
                If Reader IsNot Nothing Then
                    Reader.Close()
                    Reader = Nothing
                End If
            End Try
        Catch ex As Exception
            ' Catches failures outside the read loop, such as column or trigger setup, and writes
            ' an information-level entry naming the object type.
            Dim Log As ClsB_Base.Log = New ClsB_Base.Log("Caricata ListView Stato Avanzamento Piano Produzione. Oggetto " & Me.GetType.ToString, ClsB_Base.Log.LogType.LTInfo)
        End Try
    End Sub

End Class
