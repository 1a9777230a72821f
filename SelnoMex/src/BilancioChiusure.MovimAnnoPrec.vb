' Builds balance-sheet working data from ledger movements in three steps.
' EstrazioneBilancio_MovimAnnoPrec sums each account's movements, nets them to one side and looks
' up a CEE code for the balance. It then adds the result into MC_BILANCIO, either under the
' account itself or under a shared four-character prefix. EstraiBilancioCEE copies MC_BILANCIO
' into MC_BILANCIO_CEE for one year, and GetDatiBilancio totals it into the class's patrimonial
' and economic debit/credit fields. The last two read whatever MC_BILANCIO holds, so they reflect
' an extraction only when run after it.
Imports ClsB_Base
Imports LormeTo

Partial Public Class BilancioChiusure
    Inherits DBClass

    ''' <summary>
    ''' Takes account codes from CODPC_IN to CODPC_FI, with movements dated from DATA_IN to DATA_FI.
    ''' PERCDEF and DALRIVIK control the weighting, and RAGGRCONTI is a run of 9-character codes
    ''' whose four-character prefixes merge accounts into one MC_BILANCIO row.
    ''' </summary>
    Private Sub EstrazioneBilancio_MovimAnnoPrec( _
                ByVal CODPC_IN As String, _
                ByVal CODPC_FI As String, _
                ByVal DATA_IN As DateTime, _
                ByVal DATA_FI As DateTime, _
                ByVal PERCDEF As Single, _
                ByVal DALRIVIK As String, _
                ByVal RAGGRCONTI As String)

        Dim strErrore As String = ""

        ' Holds the two-character mastro of the last account reported for a missing CEE code, so
        ' each mastro is reported once per run of adjacent accounts.
        Dim Mastro As String = ""

        Dim imax As Integer

        ' Splits RAGGRCONTI into 9-character pieces stored from index 1. For example, 18
        ' characters give imax 2, with characters 1-9 and 10-18 in Cons_MMCC(1) and Cons_MMCC(2).
        ' Index 0 is never used.
        imax = Len(RAGGRCONTI) / 9
        Dim Cons_MMCC(imax) As String

        For i = 1 To imax
            Cons_MMCC(i) = Conv(Mid(RAGGRCONTI, (i * 9 - 8), 9), VariantType.String)
        Next

        Dim sql As String

        ' Using "0 = 0" lets every later filter be appended starting with AND.
        sql = "SELECT DM_CODPC, SUM(DM_IMPDARE) AS IMPDARE, SUM(DM_IMPAVERE) AS IMPAVERE FROM  MC_DMOV" & _
                    " WHERE 0 = 0"

        Dim STR_DATA_IN As String = CSQL(DATA_IN, ConvSQL.DateTime_)
        Dim STR_DATA_FI As String = CSQL(DATA_FI, ConvSQL.DateTime_)
        sql = sql & " AND (DM_DATACOMP Between " & STR_DATA_IN & " And " & STR_DATA_FI & ") "

        Dim STR_CODPC_IN As String = CSQL(CODPC_IN, ConvSQL.Text_)
        Dim STR_CODPC_FI As String = CSQL(CODPC_FI, ConvSQL.Text_)

        sql = sql & " AND (DM_CODPC Between " & STR_CODPC_IN & " And " & STR_CODPC_FI & ") "

        ' Grouping gives one row per account with summed debit and credit. Ordering by code keeps
        ' accounts of the same mastro adjacent, which the once-per-mastro message below depends
        ' on.
        sql = sql & " GROUP BY DM_CODPC"
        sql = sql & " ORDER BY DM_CODPC"

        Dim rs As New DBReader

        rs.Open("", Nothing, sql, False)
        Do While rs.Read

            ClsB_Base.Form.DoEvents()
            Dim CodicePC As String = Conv(rs.FieldValue("DM_CODPC"), VariantType.String)
            ' Only non-empty codes that compare below the first economic mastro are processed, so
            ' economic accounts never reach MC_BILANCIO here.
            If Conv(CodicePC, VariantType.String) <> "" And Conv(CodicePC, VariantType.String) < GetGBL_PRIMOMASTROECO() Then
                ' A failure anywhere in this account's calculation is logged and counted in
                ' Chiusura_REGSALTATE, and the loop goes on with the next account.
                Try
                    Dim IMPDARE As Double = Conv(rs.FieldValue("IMPDARE"), VariantType.Double)
                    Dim IMPAVERE As Double = Conv(rs.FieldValue("IMPAVERE"), VariantType.Double)

                    ' Once an account has any cost-centre row, it weighs 0 unless a row exists for
                    ' this DALRIVIK. Accounts with no rows weigh PERCDEF. For example, PC_PERC 25 turns
                    ' a debit of 1000 into 250.
                    If DALRIVIK <> "" Then
                        Dim Perc As Single = PERCDEF
                        Dim sSql_PerDALRIVIK As String = "SELECT * FROM PC_CONTIXCDC WHERE PC_COD = " & CSQL(CodicePC, ConvSQL.Text_)
                        Dim rs2 As New DBReader(Nothing, Nothing, sSql_PerDALRIVIK)
                        If rs2.Read Then
                            Perc = 0
                            sSql_PerDALRIVIK = "SELECT * FROM PC_CONTIXCDC WHERE PC_COD = " & CSQL(CodicePC, ConvSQL.Text_) & _
                                                      " AND PC_CDL = " & CSQL(DALRIVIK, ConvSQL.Text_)
                            ' The first reader is closed before the variable is pointed at the
                            ' narrower query, so it is not left open.
                            rs2.Close()
                            rs2 = New DBReader(Nothing, Nothing, sSql_PerDALRIVIK)
                            If rs2.Read Then
                                ' PC_PERC is stored as a percentage, so it is divided by 100 to
                                ' get a multiplier.
                                Perc = Conv(rs2.FieldValue("PC_PERC") / 100, VariantType.Single)
                            End If
                        End If
                        rs2.Close()
                        rs2 = Nothing
                        IMPDARE = Arrotonda(IMPDARE * Perc, GBL_ARROTONDAMENTO_EURO)
                        IMPAVERE = Arrotonda(IMPAVERE * Perc, GBL_ARROTONDAMENTO_EURO)
                    End If

                    ' Nets the two sides into one. For example, debit 1000 and credit 400 become
                    ' debit 600 and credit 0. Equal sides become 0 and 0, and the account is then
                    ' skipped.
                    If IMPDARE > IMPAVERE Then
                        IMPDARE = IMPDARE - IMPAVERE
                        IMPAVERE = 0
                    Else
                        IMPAVERE = IMPAVERE - IMPDARE
                        IMPDARE = 0
                    End If

                    IMPDARE = Arrotonda(IMPDARE, GBL_ARROTONDAMENTO_EURO)
                    IMPAVERE = Arrotonda(IMPAVERE, GBL_ARROTONDAMENTO_EURO)

                    ' Accounts that net to zero write nothing to MC_BILANCIO.
                    If IMPDARE <> 0 Or IMPAVERE <> 0 Then
                        Dim CodiceCEEPrimaRaggruppamento As String = ""
                        Dim Conto As New Conti(CodicePC)
                        ' The side holding the balance decides which code is used: CODCEE_D for a
                        ' debit balance, CODCEE_A otherwise.
                        If IMPDARE > IMPAVERE Then
                            CodiceCEEPrimaRaggruppamento = Conv(Conto.CODCEE_D, VariantType.String)
                        Else
                            CodiceCEEPrimaRaggruppamento = Conv(Conto.CODCEE_A, VariantType.String)
                        End If

                        ' Terzo livello 4 cifre 
                        If Conv(CodiceCEEPrimaRaggruppamento, VariantType.String) = "" Then
                            ' The parent account is read for the same side's code, and only when
                            ' the account itself has none. A code found here also skips the
                            ' two-character lookup.
                            Dim Conto3Liv As New Conti(Strings.Left(CodicePC, 4))
                            If IMPDARE > IMPAVERE Then
                                CodiceCEEPrimaRaggruppamento = Conv(Conto3Liv.CODCEE_D, VariantType.String)
                            Else
                                CodiceCEEPrimaRaggruppamento = Conv(Conto3Liv.CODCEE_A, VariantType.String)
                            End If
                        End If

                        ' Secondo livello 2 cifre 
                        If Conv(CodiceCEEPrimaRaggruppamento, VariantType.String) = "" Then
                            Dim Conto2Liv As New Conti(Strings.Left(CodicePC, 2))
                            If IMPDARE > IMPAVERE Then
                                CodiceCEEPrimaRaggruppamento = Conv(Conto2Liv.CODCEE_D, VariantType.String)
                            Else
                                CodiceCEEPrimaRaggruppamento = Conv(Conto2Liv.CODCEE_A, VariantType.String)
                            End If
                        End If

                        If Conv(CodiceCEEPrimaRaggruppamento, VariantType.String) = "" Then

                            ' The profit-and-loss, opening and closing accounts may lack a CEE
                            ' code without producing a message.
                            Select Case CodicePC
                                Case GBL_CONTOPROFPERD
                                Case GBL_CONTOBILAPERT
                                Case GBL_CONTOBILCHIUS
                                Case Else
                                    ' Because rows arrive ordered by code, consecutive accounts of
                                    ' one mastro that lack a code add a single line. For example,
                                    ' two accounts both starting with "01" produce one message for
                                    ' "01".
                                    If Mastro <> Left(CodicePC, 2) Then
                                        strErrore = strErrore & Traduci( _
                                          "- Manca Conto CEE su almeno un conto del mastro : ", _
                                                      GlobalLanguage.ENGLISH) & _
                                                     Left(CodicePC, 2) & vbCrLf
                                        Mastro = Left(CodicePC, 2)
                                    End If
                            End Select
                        Else
                            ' A code that is missing from PianoCEE, or that is a mastro, only adds
                            ' a message. The balance is still written below with that code.
                            Dim PianoC As New PianoCEE(CodiceCEEPrimaRaggruppamento)
                            If PianoC.Exist Then
                                If PianoC.IsMastro Then
                                    strErrore = strErrore & _
                                              Traduci( _
                                              "- Conto CEE non valido (conto mastro) su ", _
                                                          GlobalLanguage.ENGLISH) & _
                                                          Conv(CodicePC, VariantType.String) & vbCrLf
                                End If
                            Else
                                strErrore = strErrore & _
                                          Traduci( _
                                          "- Conto CEE non valido su ", _
                                                      GlobalLanguage.ENGLISH) & _
                                                      Conv(CodicePC, VariantType.String) & vbCrLf
                            End If
                        End If
                        Dim strChiaveDaLeggerePC As String = Conv(CodicePC, VariantType.String)
                        Dim PrimeQuattoreCifre As String = Left(strChiaveDaLeggerePC, 4)
                        Dim PrimeDueCifre As String = Left(strChiaveDaLeggerePC, 2)
                        ' When the account's first four characters match the first four of any
                        ' Cons_MMCC entry, the row key becomes that prefix. All such accounts then
                        ' add into one MC_BILANCIO row.
                        For i = 1 To imax
                            If Left(CodicePC, 4) = Left(Cons_MMCC(i), 4) Then
                                strChiaveDaLeggerePC = Left(CodicePC, 4)
                                Exit For
                            End If
                        Next i

                        ' A failed read or write for this key is logged and counted in
                        ' Chiusura_REGSALTATE without stopping the loop.
                        Try
                            Dim sSql_Bi As String = "SELECT * FROM MC_BILANCIO" & _
                                                                " WHERE BI_CODPC = " & CSQL(strChiaveDaLeggerePC, ConvSQL.Text_)
                            Dim rsBi As New DBReader(Nothing, Nothing, sSql_Bi)
                            ' The first account reaching a key inserts the row, and its CEE code
                            ' is the one stored for that key.
                            If Not rsBi.Read Then
                                Dim sqlBI As String = "INSERT INTO MC_BILANCIO (BI_CODPC, " & _
                                                            " BI_CODCEE, BI_IMPDARE, BI_IMPAVERE) VALUES ("
                                sqlBI = sqlBI & CSQL(strChiaveDaLeggerePC, ConvSQL.Text_) & ", "
                                sqlBI = sqlBI & CSQL(CodiceCEEPrimaRaggruppamento, ConvSQL.Text_) & ", "
                                sqlBI = sqlBI & CSQL(IMPDARE, ConvSQL.DOUBLE_CV) & ", "
                                sqlBI = sqlBI & CSQL(IMPAVERE, ConvSQL.DOUBLE_CV) & ") "
                                ExecuteSQL(sqlBI,
                                              Nothing,
                                              "Fallita Insert Codice Piano dei conti " & CodicePC)
                            Else
                                ' Later accounts under the same key add to the stored amounts and
                                ' leave BI_CODCEE unchanged. Because netting happens per account,
                                ' a merged row can hold both sides. For example, debit 600 plus
                                ' another account's credit 200 gives debit 600 and credit 200.
                                IMPDARE = Conv(rsBi.FieldValue("BI_IMPDARE"), VariantType.Double) + IMPDARE
                                IMPAVERE = Conv(rsBi.FieldValue("BI_IMPAVERE"), VariantType.Double) + IMPAVERE
                                Dim sqlBI As String = ""
                                sqlBI = "UPDATE MC_BILANCIO SET" & _
                                                      " BI_IMPDARE = " & CSQL(IMPDARE, ConvSQL.DOUBLE_CV) & "," & _
                                                      " BI_IMPAVERE = " & CSQL(IMPAVERE, ConvSQL.DOUBLE_CV)
                                sqlBI = sqlBI & " WHERE BI_CODPC = " & CSQL(strChiaveDaLeggerePC, ConvSQL.Text_)
                                ExecuteSQL(sqlBI,
                                              Nothing,
                                              "Fallita Update Codice Piano dei conti " & CodicePC & _
                                                    ". Verificare se esistono i campi BI_CODPC_MMCC e BI_CODPC_MM sulla tabella MC_BILANCIO.")
                            End If
                            rsBi.Close()
                            rsBi = Nothing

                        Catch ex As Exception
                            ErroreImprevisto(ErrInt.DbInsertFailed, "Fallita scrittura del Codice " & CodicePC)
                            Chiusura_REGSALTATE = Chiusura_REGSALTATE + 1
                        End Try

                    End If
                Catch ex As Exception
                    ErroreImprevisto(ErrInt.DbInsertFailed, "Fallito calcolo del Codice " & CodicePC)
                    Chiusura_REGSALTATE = Chiusura_REGSALTATE + 1
                End Try

            End If
        Loop
        rs.Close()
        rs = Nothing

    End Sub

    ''' <summary>
    ''' Replaces the MC_BILANCIO_CEE rows for Anno with a copy of every MC_BILANCIO row except the
    ''' three special closing accounts. Any failure is logged and rethrown to the caller.
    ''' </summary>
    Private Sub EstraiBilancioCEE(ByVal Anno As Integer)

        Try

            ' Clearing the year first means running again for the same Anno does not duplicate
            ' rows.
            Dim sqlBilCEE = "DELETE FROM MC_BILANCIO_CEE" & _
                            " WHERE BI_ANNO = " & CSQL(Anno, ConvSQL.Integer_)
            Dim RigheCancellate As Integer = ExecuteSQL(sqlBilCEE)

            Dim sSql_Bi As String = "SELECT * FROM MC_BILANCIO"

            Dim rsBi As New DBReader
            rsBi.Open("", Nothing, sSql_Bi)

            Dim Contatore_T_Riconvertito As Integer = 0
            Do While rsBi.Read
                ' The profit-and-loss, opening and closing accounts are left out of the CEE
                ' balance.
                Select Case CStr(Conv(rsBi.FieldValue("BI_CODPC"), VariantType.String))
                    Case GBL_CONTOPROFPERD

                    Case GBL_CONTOBILAPERT

                    Case GBL_CONTOBILCHIUS

                    Case Else
                        Dim sqlBI As String = "INSERT INTO MC_BILANCIO_CEE (BI_ANNO, BI_CODPC, " & _
                                                    " BI_CODCEE, BI_IMPDARE, BI_IMPAVERE) VALUES ("
                        sqlBI = sqlBI & CSQL(Anno, ConvSQL.Integer_) & ", "
                        sqlBI = sqlBI & CSQL(rsBi.FieldValue("BI_CODPC"), ConvSQL.Text_) & ", "
                        sqlBI = sqlBI & CSQL(rsBi.FieldValue("BI_CODCEE"), ConvSQL.Text_) & ", "
                        sqlBI = sqlBI & CSQL(rsBi.FieldValue("BI_IMPDARE"), ConvSQL.DOUBLE_CV) & ", "
                        sqlBI = sqlBI & CSQL(rsBi.FieldValue("BI_IMPAVERE"), ConvSQL.DOUBLE_CV) & ") "
                        ExecuteSQL(sqlBI,
                                      Nothing,
                                      "Fallita Bilancio CEE del conto " & Conv(rsBi.FieldValue("BI_CODPC"), VariantType.String))


                End Select
            Loop
            rsBi.Close()
            rsBi = Nothing

        Catch ex As Exception
            ' The error is recorded here and then rethrown, so callers still see the failure.
            ErroreGestito("", _
                          "Estrazione Bilancio CEE", _
                          ErrInt.DbInsertFailed, _
                          "Estrazione Bilancio CEE fallita.")
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Recomputes the four class-level totals from scratch by reading every MC_BILANCIO row.
    ''' </summary>
    Private Sub GetDatiBilancio()
        ' The totals are reset so a repeated call does not add onto earlier results.
        Bilancio_AVERE_PATR = 0
        Bilancio_DARE_PATR = 0
        Bilancio_AVERE_ECO = 0
        Bilancio_DARE_ECO = 0
        Dim strSql = "SELECT * FROM MC_BILANCIO" & _
                       " ORDER BY BI_CODPC"
        Dim rsBi2 As New DBReader
        rsBi2.Open("", Nothing, strSql)
        Dim kk As Integer = 0
        Do While rsBi2.Read
            ' Windows message pumping is done only outside web projects.
            If Not IsWebProject() Then Global.System.Windows.Forms.Application.DoEvents()
            ' Rows are split at the first economic mastro, the same threshold used during
            ' extraction. Rows written by EstrazioneBilancio_MovimAnnoPrec therefore all land in
            ' the patrimonial totals, because both an account and its four-character prefix
            ' compare below that threshold.
            If Conv(rsBi2.FieldValue("BI_CODPC"), VariantType.String) < GetGBL_PRIMOMASTROECO() Then
                Bilancio_DARE_PATR = Bilancio_DARE_PATR + Conv(rsBi2.FieldValue("BI_IMPDARE"), VariantType.Double)
                Bilancio_AVERE_PATR = Bilancio_AVERE_PATR + Conv(rsBi2.FieldValue("BI_IMPAVERE"), VariantType.Double)
            Else
                Bilancio_DARE_ECO = Bilancio_DARE_ECO + Conv(rsBi2.FieldValue("BI_IMPDARE"), VariantType.Double)
                Bilancio_AVERE_ECO = Bilancio_AVERE_ECO + Conv(rsBi2.FieldValue("BI_IMPAVERE"), VariantType.Double)
            End If
        Loop
        rsBi2.Close()
        rsBi2 = Nothing

    End Sub


End Class
