' Builds a delivery-progress listing of order lines, one row per line, into a list view control, a
' caller-supplied DataTable, or both. A SQL query joins the line table to its order header and to
' AN_ANAG, then appends the caller's filter. The columns of each target are defined first. The
' reader is then walked once: each record yields a residual quantity and a progress status, and
' the same values are written to whichever targets are not Nothing. Read errors are logged and not
' raised, and the success log entry is written only when the whole read completes.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Windows.Media

Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global
Imports ClsB_Base.Log

Partial Public Class OrdineClienti
    Inherits Documenti

#Region " Variabili "

    'Tabelle di Dettaglio in Join
#End Region

#Region " Funzioni "

    <CLSCompliant(False)>
    Overloads Sub UCWPF_SLV_StatoAvanzamentoOrdini(ByVal WhereClause As String, ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByRef DT As DataTable, Optional SoloArt As String = "", Optional SoloCli As String = "", Optional ByVal Window As Object = Nothing)
        ' ---------------------------------------------------------------------------
        ' *** Compone l'oggetto ListView per l'elenco degli articoli sul documento
        ' ---------------------------------------------------------------------------
        Dim NumeroProcesso As Integer = 0
        ' Window is late-bound, so ProcessNumber is resolved at run time; any failure to read it
        ' is swallowed and NumeroProcesso stays 0.
        Try
            If Window IsNot Nothing Then
                NumeroProcesso = Window.ProcessNumber
            End If
        Catch ex As Exception

        End Try

        Dim sqlQuery As String = ""
        ' *** Creazione pezzo di select 
        ' -----------------------------
        sqlQuery = "SELECT "
        ' The selected field names are read back by name in the loop below, so renaming one here
        ' requires the matching FieldValue call to change too.
        sqlQuery = sqlQuery + "TO_TIPO, "
        sqlQuery = sqlQuery + "TO_TIPO_ES, "
        sqlQuery = sqlQuery + "TO_NUMERO_ES, "
        sqlQuery = sqlQuery + "TO_DATAORD, "
        sqlQuery = sqlQuery + "DO_ART, "
        sqlQuery = sqlQuery + "DO_DESCRART, "
        sqlQuery = sqlQuery + "TO_CLIFAT, "
        sqlQuery = sqlQuery + "AN_RAGSOC, "
        sqlQuery = sqlQuery + "TO_NUMERO, "
        sqlQuery = sqlQuery + "TO_VSRIF, "
        sqlQuery = sqlQuery + "DO_DATARCONS, "
        sqlQuery = sqlQuery + "DO_DATAPCONS, "
        sqlQuery = sqlQuery + "DO_DATA_EVASIONE, "
        sqlQuery = sqlQuery + "TO_STATO, "
        sqlQuery = sqlQuery + "TO_EVASO, "
        sqlQuery = sqlQuery + "TO_PROGETTO, "
        sqlQuery = sqlQuery + "DO_LOTTO1, "
        sqlQuery = sqlQuery + "DO_QTA, "
        sqlQuery = sqlQuery + "DO_QTA_TC, "
        sqlQuery = sqlQuery + "DO_QTACONS, "
        sqlQuery = sqlQuery + "DO_QTACONS_TC "

        Dim DJArt As String
        DJArt = Table_Details_Righe
        ' Starts from the line table and joins each line to its header on DO_NUMERO = TO_NUMERO,
        ' then to AN_ANAG on the header's TO_CLIFAT, which supplies AN_RAGSOC for the name column.
        DJArt = DBCreaJoin(DJArt, Table, Table_Details_Righe & ".DO_NUMERO = " & Table & ".TO_NUMERO")
        DJArt = DBCreaJoin(DJArt, "AN_ANAG", "AN_ANAG.AN_COD = " & Table & ".TO_CLIFAT")

        DJArt = "FROM " & DJArt
        sqlQuery = sqlQuery & DJArt & " "
        ' WhereClause is appended verbatim right after the FROM part, so the caller must include
        ' the WHERE keyword and any ORDER BY; an empty string leaves the query unfiltered.
        sqlQuery = sqlQuery + WhereClause

        ' *** Imposta le dimensioni su una listview "normale" (non ad albero)
        Dim LarghezzaCodiceAr As Integer = 100
        Dim LarghezzaDesAr As Integer = 150

        ' Width 0 hides a column, so the two filters below hide whichever pair is constant across
        ' the listing and widen the other.
        Dim LarghezzaCodiceCli As Integer = 50
        Dim LarghezzaDesCli As Integer = 100
        If SoloArt <> "" Then
            LarghezzaCodiceCli = 100
            LarghezzaDesCli = 300

            LarghezzaCodiceAr = 0
            LarghezzaDesAr = 0
        End If
        ' This check runs after the SoloArt one, so when both filters are set the article columns
        ' end up 100/300 wide and the customer columns are hidden.
        If SoloCli <> "" Then
            LarghezzaCodiceAr = 100
            LarghezzaDesAr = 300

            LarghezzaCodiceCli = 0
            LarghezzaDesCli = 0
        End If


        '' ------------------------------------------------------------------

        If UC_ListWiew IsNot Nothing Then
            ' Resets the control before columns are added, so the column list below is the one the
            ' grid shows.
            UC_ListWiew.SetControl(Nothing, False, False, "", "", Nothing, 24)
            ' *** Aggiunge le colonne
            UC_ListWiew.AddColumn("PK", 0, "Primary Key", GetType(Long), True, "", Nothing, Nothing, "", True)
            ' Column keys must match the row("...") names used when rows are filled in the loop,
            ' or the assignment fails and ends the whole load in the Catch.
            UC_ListWiew.AddColumn("Processo", 70, "Processo", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("TOrd", 40, "Serie", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("NOrd", 70, "N.Ordine", GetType(Long), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("DtOrd", 100, "Data Ordine", GetType(Date), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Tipo", 40, "Tipo", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("CodForn", LarghezzaCodiceCli, "Cod.Fornitore", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Forn", LarghezzaDesCli, "Fornitore", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("CodArt", LarghezzaCodiceAr, "Cod.Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Art", LarghezzaDesAr, "Descrizione", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("DtCons", 100, "Data Consegna", GetType(Date), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Lotto", 70, "Lotto", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Qta", 60, "Quantità", GetType(Single), True, "", Nothing, Nothing, "", True)
            ' The TC text columns start hidden at width 0 and are only tied to the article and
            ' quantity columns through AddQty_TC when the sizes-and-colours setting is on.
            UC_ListWiew.AddColumn("QtaTC", 0, "Quantità TC", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Residuo", 60, "Residuo", GetType(Single), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("ResiduoTC", 0, "Residuo TC", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Stato", 70, "Stato", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("DtEvas", 100, "Data Evasione", GetType(Date), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("VsRif", 70, "Vs.Rif.", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("Progetto", 50, "Progetto", GetType(String), True, "", Nothing, Nothing, "", True)
            '-----------------------------------------------------------------------------
            ' *** Gestione Taglie e Colori
            If Gea.GetGBL_TAGLIECOLORI = True Then
                ' Pairs each numeric quantity column with its TC text column, keyed by the article
                ' code in CodArt.
                UC_ListWiew.AddQty_TC("CodArt", "Qta", "QtaTC", True)
                UC_ListWiew.AddQty_TC("CodArt", "Residuo", "ResiduoTC", True)
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            UC_ListWiew.AddRowDataTrigger("Processo", "Evaso", Colors.Green, Nothing, False, Nothing, Nothing)
            ' Rows are coloured by the text in Processo: green when closed or fully delivered,
            ' light grey when still to deliver, orange when late.
            UC_ListWiew.AddRowDataTrigger("Processo", "Consegnata", Colors.Green, Nothing, False, Nothing, Nothing)
            UC_ListWiew.AddRowDataTrigger("Processo", "Da Consegnare", Colors.LightGray, Nothing, False, Nothing, Nothing)
            UC_ListWiew.AddRowDataTrigger("Processo", "Ritardo Consegna", Colors.Orange, Nothing, False, Nothing, Nothing)
        End If

        If DT IsNot Nothing Then
            ' Columns are added to the caller's table, so DT must not already have columns with
            ' these names; DataTable raises a duplicate-name error otherwise. Unlike the list
            ' view, DT gets no Lotto column.
            DT.Columns.Add(New System.Data.DataColumn("PK", GetType(Long)))
            DT.Columns.Add(New System.Data.DataColumn("Processo", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("Tipo", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("TOrd", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("NOrd", GetType(Long)))
            DT.Columns.Add(New System.Data.DataColumn("DtOrd", GetType(Date)))

            DT.Columns.Add(New System.Data.DataColumn("CodForn", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("Forn", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("CodArt", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("Art", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("DtCons", GetType(Date)))
            DT.Columns.Add(New System.Data.DataColumn("Qta", GetType(Single)))
            DT.Columns.Add(New System.Data.DataColumn("QtaTC", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("Residuo", GetType(Single)))
            DT.Columns.Add(New System.Data.DataColumn("ResiduoTC", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("Stato", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("DtEvas", GetType(Date)))
            DT.Columns.Add(New System.Data.DataColumn("VsRif", GetType(String)))
            DT.Columns.Add(New System.Data.DataColumn("Progetto", GetType(String)))
        End If

        ' *** Per ogni articolo legge i dati per l'elenco e crea una riga per la listview
        ' ------------------------------------------------------------------------------
        Dim DBRd As ClsB_Base.DBReader = Nothing
        Try
            ' Runs the composed query; each Read advances one joined line, and every field is
            ' converted through Conv before use.
            DBRd = New ClsB_Base.DBReader(Nothing, Nothing, sqlQuery, False, Nothing, True)
            While (DBRd.Read)
                Dim CODForn As String = Conv(DBRd.FieldValue("TO_CLIFAT"), VariantType.String, "")
                Dim DESForn As String = Conv(DBRd.FieldValue("AN_RAGSOC"), VariantType.String, "")

                ' TO_NUMERO, the internal header number, becomes the PK, while TO_NUMERO_ES is
                ' what the user sees as the order number.
                Dim NOrd As Long = Conv(DBRd.FieldValue("TO_NUMERO"), VariantType.Long, "")
                Dim Tipo As String = Conv(DBRd.FieldValue("TO_TIPO"), VariantType.String, "")
                Dim TOrd As String = Conv(DBRd.FieldValue("TO_TIPO_ES"), VariantType.String, "")
                Dim NOrdES As Long = Conv(DBRd.FieldValue("TO_NUMERO_ES"), VariantType.Long, "")
                Dim DtOrd As Date = Conv(DBRd.FieldValue("TO_DATAORD"), VariantType.Date, "")

                Dim CODArt As String = Conv(DBRd.FieldValue("DO_ART"), VariantType.String, "")
                Dim DESArt As String = Conv(DBRd.FieldValue("DO_DESCRART"), VariantType.String, "")

                ' The due date used for lateness is DO_DATAPCONS; DO_DATARCONS is selected but not
                ' read.
                Dim DtCons As Date = Conv(DBRd.FieldValue("DO_DATAPCONS"), VariantType.Date, "")

                Dim Qta As Single = Conv(DBRd.FieldValue("DO_QTA"), VariantType.Single, "")
                Dim QtaTC As String = Conv(DBRd.FieldValue("DO_QTA_TC"), VariantType.String, "")

                ' The residual is ordered minus delivered quantity. For example, 10 ordered and 4
                ' delivered gives 6 still open, while 12 delivered gives -2, which the status
                ' logic treats as delivered.
                Dim QtaRes As Single = Conv(DBRd.FieldValue("DO_QTA") - DBRd.FieldValue("DO_QTACONS"), VariantType.Single, "")
                ' The TC residual is derived the same way from the two TC text values, through
                ' GEAQTA_Sottrae.
                Dim QtaResTC As String = Gea.GEAQTA_Sottrae(Conv(DBRd.FieldValue("DO_QTA_TC"), VariantType.String, ""), Conv(DBRd.FieldValue("DO_QTACONS_TC"), VariantType.String, ""))
                Dim Stato As String = Conv(DBRd.FieldValue("TO_STATO"), VariantType.String, "")

                Dim DtEvas As Date = Conv(DBRd.FieldValue("DO_DATA_EVASIONE"), VariantType.Date, "")

                Dim ProgEsec As String = Conv(DBRd.FieldValue("TO_PROGETTO"), VariantType.String, "")
                Dim Lotto As String = Conv(DBRd.FieldValue("DO_LOTTO1"), VariantType.String, "")
                Dim VsRif As String = Conv(DBRd.FieldValue("TO_VSRIF"), VariantType.String, "")
                ' *** Aggiunge la riga alla listview
                ' ------------------------------------------------------------
                Dim Processo As String = ""
                Processo = Traduci("Regolare", GlobalLanguage.Corrente, True, True, False)
                ' A closed order wins over quantities, so a line with open residual still shows
                ' Evaso when TO_EVASO is true.
                If Conv(DBRd.FieldValue("TO_EVASO"), VariantType.Boolean, "") = True Then
                    Processo = Traduci("Evaso", GlobalLanguage.Corrente, True, True, False) ' Documento chiuso
                Else
                    ' With ordered 10 and delivered 4, QtaRes is 6, so the line is Da Consegnare.
                    ' If its due date is before today, it becomes Ritardo Consegna.
                    If QtaRes <= 0 Then
                        Processo = Traduci("Consegnata", GlobalLanguage.Corrente, True, True, False) ' Quantità consegnata 
                    Else
                        Processo = Traduci("Da Consegnare", GlobalLanguage.Corrente, True, True, False)
                        ' DtCons is compared with the current date without its time part, so a line
                        ' due today is not late until the following day.
                        If DtCons < Today Then
                            Processo = Traduci("Ritardo Consegna", GlobalLanguage.Corrente, True, True, False)
                        End If
                    End If
                End If

                If UC_ListWiew IsNot Nothing Then
                    ' Rows are created from the control's own table, so they take the columns
                    ' defined above, including Lotto.
                    Dim row As DataRow = UC_ListWiew.table.NewRow
                    ' PK carries the internal header number, so several lines of the same order
                    ' share one PK value.
                    row("PK") = Conv(NOrd, VariantType.Long, "")
                    row("Processo") = Conv(Processo, VariantType.String, "")

                    row("Tipo") = Conv(Tipo, VariantType.String, "")
                    row("TOrd") = Conv(TOrd, VariantType.String, "")
                    row("NOrd") = Conv(NOrdES, VariantType.Long, "")
                    row("DtOrd") = Conv(DtOrd, VariantType.Date, "")
                    row("CodForn") = Conv(CODForn, VariantType.String, "")
                    row("Forn") = Conv(DESForn, VariantType.String, "")
                    row("CodArt") = Conv(CODArt, VariantType.String, "")
                    row("Art") = Conv(DESArt, VariantType.String, "")
                    row("DtCons") = Conv(DtCons, VariantType.Date, "")
                    row("Lotto") = Conv(Lotto, VariantType.String, "")
                    row("Qta") = Conv(Qta, VariantType.Single, "")
                    row("QtaTC") = Conv(QtaTC, VariantType.String, "")
                    row("Residuo") = Conv(QtaRes, VariantType.Single, "")
                    row("ResiduoTC") = Conv(QtaResTC, VariantType.String, "")
                    row("Stato") = Conv(Stato, VariantType.String, "")
                    row("DtEvas") = Conv(DtEvas, VariantType.Date, "")
                    row("VsRif") = Conv(VsRif, VariantType.String, "")
                    row("Progetto") = Conv(ProgEsec, VariantType.String, "")
                    UC_ListWiew.table.Rows.Add(row)

                End If

                Dim rowDT As DataRow = Nothing
                If DT IsNot Nothing Then
                    ' The DT row gets the same converted values as the list view row, built
                    ' independently so that either target may be Nothing.
                    rowDT = DT.NewRow

                    rowDT("PK") = Conv(NOrd, VariantType.Long, "")
                    rowDT("Processo") = Conv(Processo, VariantType.String, "")

                    rowDT("Tipo") = Conv(Tipo, VariantType.String, "")
                    rowDT("TOrd") = Conv(TOrd, VariantType.String, "")
                    rowDT("NOrd") = Conv(NOrdES, VariantType.Long, "")
                    rowDT("DtOrd") = Conv(DtOrd, VariantType.Date, "")

                    rowDT("CodForn") = Conv(CODForn, VariantType.String, "")
                    rowDT("Forn") = Conv(DESForn, VariantType.String, "")
                    rowDT("CodArt") = Conv(CODArt, VariantType.String, "")
                    rowDT("Art") = Conv(DESArt, VariantType.String, "")
                    rowDT("DtCons") = Conv(DtCons, VariantType.Date, "")
                    rowDT("Qta") = Conv(Qta, VariantType.Single, "")
                    rowDT("QtaTC") = Conv(QtaTC, VariantType.String, "")
                    rowDT("Residuo") = Conv(QtaRes, VariantType.Single, "")
                    rowDT("ResiduoTC") = Conv(QtaResTC, VariantType.String, "")
                    rowDT("Stato") = Conv(Stato, VariantType.String, "")
                    rowDT("DtEvas") = Conv(DtEvas, VariantType.Date, "")
                    rowDT("VsRif") = Conv(VsRif, VariantType.String, "")
                    rowDT("Progetto") = Conv(ProgEsec, VariantType.String, "")
                    ' --------------------------------------------------------------
                    DT.Rows.Add(rowDT)

                End If

            End While
            ' Clearing DBRd after closing stops the Finally block from closing the reader a second
            ' time.
            DBRd.Close()
            DBRd = Nothing
        Catch ex As System.Exception
            ' The error goes to the log with the object's runtime type and the exception message,
            ' and nothing is rethrown. Rows read before the failure stay in the list view and in
            ' DT.
            Dim lgErr As New ClsB_Base.Log("Errore caricamento ListView Stato Avanzamento Ordine. Oggetto " & Me.GetType.ToString & ": " & ex.Message, LogType.Generico, "", #1/1/1900#, "")
            ' Leaving here skips the success log entry below; the Finally block still closes an
            ' open reader.
            Exit Sub
        Finally
            ' Reached on both paths; after a normal read DBRd is already Nothing, so only a reader
            ' left open by an exception is closed here.
            If DBRd IsNot Nothing Then
                DBRd.Close()
            End If
        End Try

        ' Written only when every record was read and added without error.
        Dim lg As New ClsB_Base.Log("Caricata ListView Stato Avanzamento Ordine. Oggetto " & Me.GetType.ToString, LogType.Generico, "", #1/1/1900#, "")
    End Sub

#End Region
End Class
