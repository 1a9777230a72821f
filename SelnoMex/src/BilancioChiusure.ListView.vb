' Builds a trial balance for the accounts whose codes fall between CODPC_IN and CODPC_IN's upper
' bound CODPC_FI, and writes it to a list view, a DataTable, or both. It reads MC_BILANCIO joined
' to PC_PIANOCONTI and adds one row per account with its debit and credit totals and its net
' balance on the prevailing side. After that it adds three total rows: assets and liabilities,
' income statement, and profit or loss. Rows are added only when the matching target is not
' Nothing. A change in the caller window's ProcessNumber stops the load partway through.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ClsB_BaseUC
Imports GarroNor


Partial Public Class BilancioChiusure
    Inherits DBClass


    '/////////////////////////
    '/// Estrai Bilancio /////
    '/////////////////////////

    <CLSCompliant(False)>
    Public Shadows Sub UCWPF_SLV_EstraiBilancio2ListView(ByVal UC_ListWiew As UCWPF_SuperListView, ByRef DT As DataTable, _
                                    ByVal CODPC_IN As String, ByVal CODPC_FI As String, Optional ByVal Window As Object = Nothing)

        ' Snapshot of the window's ProcessNumber, taken at the start of the run. The read loop
        ' compares it with the live value to detect that a newer load has begun.
        Dim mid As Integer = 0

        Try
            ' Window is typed Object, so ProcessNumber is resolved at run time. If the lookup
            ' fails, the exception is swallowed and mid stays 0.
            If Window IsNot Nothing Then
                mid = Window.ProcessNumber
            End If
        Catch ex As Exception
        End Try

        ' These four titles serve as both the DESCPC text of the total rows and the match values
        ' for the colour triggers, so they must stay identical in both places.
        Dim TitoloRigaPat = "TOTALE CONTI PATRIMONIALI"
        Dim TitoloRigaEco = "TOTALE CONTI ECONOMICI"
        Dim TitoloRigaUtile = "UTILE D'ESERCIZIO"
        Dim TitoloRigaPerdita = "PERDITA D'ESERCIZIO"

        '-----------------------------------------------------------
        '-- REPORT
        '------------------------------------------------------------

        Try


            Dim sql As String = "SELECT * FROM MC_BILANCIO LEFT JOIN PC_PIANOCONTI ON MC_BILANCIO.BI_CODPC = PC_PIANOCONTI.PC_COD"


            Dim SQLCODPC_IN As String = ClsB_Base.DBFunct.CSQL(CODPC_IN, ConvSQL.CHAR_CV, False)
            Dim SQLCODPC_FI As String = ClsB_Base.DBFunct.CSQL(CODPC_FI, ConvSQL.CHAR_CV, False)


            ' BETWEEN includes both bounds, so the accounts equal to CODPC_IN and CODPC_FI are
            ' part of the result.
            sql += " where (BI_CODPC Between " & SQLCODPC_IN & " And " & SQLCODPC_FI & ") "


            '----------------------------------------------------------

            sql += " ORDER BY BI_CODPC"

            Dim CODPC As String

            If UC_ListWiew IsNot Nothing Then

                ' Column keys must match the names used when the rows are filled below. Amount
                ' columns are typed Double and displayed with two decimals through the {0:n2}
                ' format.
                UC_ListWiew.SetControl(Nothing, False, False, "", "", Nothing, 24)

                UC_ListWiew.AddColumn("CODPC", 120, "Partita", GetType(String), True, "", Nothing, Nothing, "", True)
                UC_ListWiew.AddColumn("DESCPC", 300, "Descrizione", GetType(String), True, "", Nothing, Nothing, "", True)
                UC_ListWiew.AddColumn("DARE", 110, "Dare", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)
                UC_ListWiew.AddColumn("AVERE", 110, "Avere", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)
                UC_ListWiew.AddColumn("SALDODARE", 110, "Saldo Dare", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)
                UC_ListWiew.AddColumn("SALDOAVERE", 110, "Saldo Avere", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)

                ' Rows are coloured by an exact DESCPC match. An account whose own description
                ' equals one of these titles would be coloured the same way.
                UC_ListWiew.AddRowDataTrigger("DESCPC", TitoloRigaPat, Colors.LightBlue, Nothing, Nothing, Nothing, Nothing)
                UC_ListWiew.AddRowDataTrigger("DESCPC", TitoloRigaEco, Colors.LightBlue, Nothing, Nothing, Nothing, Nothing)
                UC_ListWiew.AddRowDataTrigger("DESCPC", TitoloRigaUtile, Colors.Green, Nothing, Nothing, Nothing, Nothing)
                UC_ListWiew.AddRowDataTrigger("DESCPC", TitoloRigaPerdita, Colors.Red, Nothing, Nothing, Nothing, Nothing)
            End If

            If DT IsNot Nothing Then

                ' The columns are added to whatever table the caller passes in. If it already has
                ' a column with one of these names, Add throws, and the outer Catch ends the
                ' method after logging the failure.
                DT.Columns.Add(New DataColumn("CODPC", GetType(String)))
                DT.Columns.Add(New DataColumn("DESCPC", GetType(String)))
                DT.Columns.Add(New DataColumn("DARE", GetType(Double)))
                DT.Columns.Add(New DataColumn("AVERE", GetType(Double)))
                DT.Columns.Add(New DataColumn("SALDODARE", GetType(Double)))
                DT.Columns.Add(New DataColumn("SALDOAVERE", GetType(Double)))

            End If

            Dim Rs As ClsB_Base.DBReader = New ClsB_Base.DBReader(Nothing, Nothing, sql, False, Nothing, True)


            While Rs.Read

                ' A record that fails to convert is skipped, and the loop moves on to the next
                ' one.
                Try

                    DoEvents()

                    Try
                        If Window IsNot Nothing Then
                            ' If the window's ProcessNumber has changed since the start, the
                            ' reader is closed and the method returns. No total rows are added in
                            ' that case.
                            If mid <> Window.ProcessNumber Then
                                Rs.Close()
                                Exit Sub
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                    Dim IMPDARE As Double = Conv(Rs.FieldValue("BI_IMPDARE"), VariantType.Double, "")
                    Dim IMPAVERE As Double = Conv(Rs.FieldValue("BI_IMPAVERE"), VariantType.Double, "")
                    Dim SALDODARE As Double = 0
                    Dim SALDOAVERE As Double = 0

                    ' Only one side of the net balance is non-zero. For example, Dare 150 and
                    ' Avere 100 give SALDODARE 50 and SALDOAVERE 0. Equal amounts give 0 on both
                    ' sides.
                    SALDODARE = IMPDARE - IMPAVERE
                    If SALDODARE < 0 Then SALDODARE = 0

                    SALDOAVERE = IMPAVERE - IMPDARE
                    If SALDOAVERE < 0 Then SALDOAVERE = 0

                    CODPC = ClsB_Base.Global.Conv(Rs.FieldValue("BI_CODPC"), VariantType.String, "")
                    Dim DESCPC As String = ClsB_Base.Global.Conv(Rs.FieldValue("PC_DESCR"), VariantType.String, "")
                    ' Each amount is formatted to a string here and then converted back to Double
                    ' before Arrotonda when the rows are filled. The same strings feed both
                    ' targets, so the list view and DT get the same values.
                    Dim DARE As String = ClsB_Base.Global.Conv(ClsB_Base.Global.ConvNSFormat(IMPDARE, 2, 0, True, True, False, False), VariantType.String, "")
                    Dim AVERE As String = ClsB_Base.Global.Conv(ClsB_Base.Global.ConvNSFormat(IMPAVERE, 2, 0, True, True, False, False), VariantType.String, "")
                    Dim SALDODA As String = ClsB_Base.Global.Conv(ClsB_Base.Global.ConvNSFormat(SALDODARE, 2, 0, True, True, False, False), VariantType.String, "")
                    Dim SALDOAVE As String = ClsB_Base.Global.Conv(ClsB_Base.Global.ConvNSFormat(SALDOAVERE, 2, 0, True, True, False, False), VariantType.String, "")


                    ' UC_ListWiew.table is filled directly, so the columns defined through
                    ' AddColumn above must exist on it by this point.
                    If UC_ListWiew IsNot Nothing Then

                        Dim Row As System.Data.DataRow = UC_ListWiew.table.NewRow()

                        Row("CODPC") = Conv(CODPC, VariantType.String, "")
                        Row("DESCPC") = Conv(DESCPC, VariantType.String, "")
                        Row("DARE") = Arrotonda(Conv(DARE, VariantType.Double, ""))
                        Row("AVERE") = Arrotonda(Conv(AVERE, VariantType.Double, ""))
                        Row("SALDODARE") = Arrotonda(Conv(SALDODA, VariantType.Double, ""))
                        Row("SALDOAVERE") = Arrotonda(Conv(SALDOAVE, VariantType.Double, ""))
                        UC_ListWiew.table.Rows.Add(Row)

                    End If

                    If DT IsNot Nothing Then

                        Dim Row As System.Data.DataRow = DT.NewRow()

                        Row("CODPC") = Conv(CODPC, VariantType.String, "")
                        Row("DESCPC") = Conv(DESCPC, VariantType.String, "")
                        Row("DARE") = Arrotonda(Conv(DARE, VariantType.Double, ""))
                        Row("AVERE") = Arrotonda(Conv(AVERE, VariantType.Double, ""))
                        Row("SALDODARE") = Arrotonda(Conv(SALDODA, VariantType.Double, ""))
                        Row("SALDOAVERE") = Arrotonda(Conv(SALDOAVE, VariantType.Double, ""))
                        DT.Rows.Add(Row)

                    End If


                Catch ex As Exception
                End Try

            End While

            ' The reader is closed only on the normal path out of the loop. The cancellation path
            ' closes it itself before returning.
            Rs.Close()
            Rs = Nothing


            '//////////////////////////////////////////////
            '////////// riga totali ///////////////////////
            '//////////////////////////////////////////////

            GetDatiBilancio()

            'stampo tre righe, per stato patrimoniale, economico e saldo positivo cee, o negativo cee.


            For Riga As Integer = 1 To 3

                ' The Bilancio_* totals read here are used only after GetDatiBilancio has been
                ' called. Riga 1 and 2 copy the asset/liability and income-statement sides as they
                ' are, and Riga 3 derives the result row from the income-statement totals.
                Dim Titolo As String = ""

                Dim Dare As Double = 0
                Dim Avere As Double = 0

                Select Case Riga
                    Case 1
                        Titolo = TitoloRigaPat
                        Dare = Bilancio_DARE_PATR
                        Avere = Bilancio_AVERE_PATR
                    Case 2
                        Titolo = TitoloRigaEco
                        Dare = Bilancio_DARE_ECO
                        Avere = Bilancio_AVERE_ECO
                    Case 3
                        ' A tie counts as profit. For example, Avere 800 and Dare 500 give "UTILE
                        ' D'ESERCIZIO" with Avere 300 and Dare 0. Dare 900 and Avere 500 give
                        ' "PERDITA D'ESERCIZIO" with Dare 400.
                        If Bilancio_AVERE_ECO >= Bilancio_DARE_ECO Then
                            Titolo = TitoloRigaUtile
                            Avere = Bilancio_AVERE_ECO - Bilancio_DARE_ECO
                        Else
                            Titolo = TitoloRigaPerdita
                            Dare = Bilancio_DARE_ECO - Bilancio_AVERE_ECO
                        End If

                End Select


                Dim SaldoDare As Double = 0
                Dim SaldoAvere As Double = 0

                ' The same one-sided net balance as in the account rows. On the profit or loss row
                ' only one of Dare and Avere is set, so the balance repeats that amount on the
                ' same side.
                SaldoDare = Dare - Avere
                If SaldoDare < 0 Then SaldoDare = 0

                SaldoAvere = Avere - Dare
                If SaldoAvere < 0 Then SaldoAvere = 0


                If UC_ListWiew IsNot Nothing Then


                    ' Total rows get the codes "TOT.1" to "TOT.3" in CODPC, in place of an account
                    ' code, and appear after all account rows.
                    Dim Row As System.Data.DataRow = UC_ListWiew.table.NewRow()
                    'utitlizzo nella prima colonna il codice


                    Row("CODPC") = Conv("TOT." & Riga, VariantType.String, "")
                    Row("DESCPC") = Conv(Titolo, VariantType.String, "")
                    Row("DARE") = Arrotonda(Conv(Dare, VariantType.Double, ""))
                    Row("AVERE") = Arrotonda(Conv(Avere, VariantType.Double, ""))
                    Row("SALDODARE") = Arrotonda(Conv(SaldoDare, VariantType.Double, ""))
                    Row("SALDOAVERE") = Arrotonda(Conv(SaldoAvere, VariantType.Double, ""))

                    UC_ListWiew.table.Rows.Add(Row)


                End If

                ' DT gets the same three total rows as the list view, built from the same Dare,
                ' Avere and balance values.
                If DT IsNot Nothing Then


                    Dim Row As System.Data.DataRow = DT.NewRow()
                    'utitlizzo nella prima colonna il codice

                    Row("CODPC") = Conv("TOT." & Riga, VariantType.String, "")
                    Row("DESCPC") = Conv(Titolo, VariantType.String, "")
                    Row("DARE") = Arrotonda(Conv(Dare, VariantType.Double, ""))
                    Row("AVERE") = Arrotonda(Conv(Avere, VariantType.Double, ""))
                    Row("SALDODARE") = Arrotonda(Conv(SaldoDare, VariantType.Double, ""))
                    Row("SALDOAVERE") = Arrotonda(Conv(SaldoAvere, VariantType.Double, ""))

                    DT.Rows.Add(Row)

                End If


            Next


        Catch ex As Exception
            ' Any exception that escapes the per-record handler, including failures in the query,
            ' the column setup or the totals, ends up here. The message is logged and the method
            ' returns without the completion log.
            Dim LogErrore As Log = New Log("Fallito caricamento ListView Bilancio. " & ex.Message, Log.LogType.LTError, "", New Date(599266080000000000L), "")
            Exit Sub
        End Try
        ' Logged after normal completion only: a caught exception logs the error above instead,
        ' and the early Exit Sub logs nothing.
        Dim LogEstrazione As Log = New Log("Caricata ListView Bilancio.", Log.LogType.LTInfo, "", New Date(599266080000000000L), "")

    End Sub


End Class
