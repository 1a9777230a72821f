' Builds two accounting report grids from the movement lines in MC_DMOV within a registration date
' range. The first method reads the code list from AN_DALRIVIK and adds a debit and a credit
' column for each code. It then streams the movements in account order, accumulates per-code
' totals and passes each finished account to the row-writer method, which needs arrays sized to
' the same code count. The third method totals debit and credit per customer or supplier account
' and, for each account with movement, runs a second query for VAT taxable and VAT totals before
' adding a row with registry data. Errors on a single row are caught in both loops, and the loop
' continues.
#Region "Options"

Option Strict Off
Option Explicit On

#End Region

#Region "Imports"

Imports ClsB_Base
Imports ClsB_Base.Azien
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports LormeTo
Imports LormeTo.Gea

#End Region

Partial Public Class Contab_StampeElenchi
	Inherits ClsB_Base.DBClass
#Region "Dichiarazioni Variabili"

#End Region
    ''' <summary>
    ''' Loads the codes, builds the columns, then reads the movements, flushing totals whenever the
    ''' account changes and once more after the last row. Window is late bound and is read only for
    ''' ProcessNumber, which detects that the run has been superseded.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub ElencoPrimaNotaPerDALRIVIK_Wpf(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView,
                                            ByVal DaDataReg As Date, ByVal ADataReg As Date,
                                            Optional ByVal Window As System.Object = Nothing)
        Dim i As Integer
        i = 0
        ' DALRIVIK is 1-based and slot 0 stays unused, so DALRIVIK(k) matches the columns DALRIVIK_Dk and DALRIVIK_Ak
        ' and the total arrays.
        Dim DALRIVIK() As String = Nothing

        Dim rsDALRIVIK As New ClsB_Base.DBReader

        ' Each AN_COD value becomes one pair of columns, in the order the reader returns the rows.
        rsDALRIVIK.Open(,, "SELECT * FROM AN_DALRIVIK")

        While rsDALRIVIK.Read()
            i = i + 1
            Dim ss As String = Conv(rsDALRIVIK.FieldValue("AN_COD"))

            ' The array grows by one slot for each row, so after the loop its upper bound equals
            ' i, the code count.
            ReDim Preserve DALRIVIK(i)

            DALRIVIK(i) = ss
        End While
        rsDALRIVIK.Close()
        rsDALRIVIK = Nothing

        ' With no codes the grid gets no columns and no rows.
        If i = 0 Then
            Messaggio("Tabella DALRIVIK non valorizzata",, True)
            Exit Sub
        End If

        Dim nProcessId As Integer = 0
        ' This is a late-bound read; a missing member or any failure leaves nProcessId at 0 and is
        ' ignored.
        Try
            If Not Window Is Nothing Then
                nProcessId = Window.ProcessNumber
            End If
        Catch ex As Exception
        End Try

        UC_ListWiew.SetControl(,,,,,, 24)

        UC_ListWiew.AddColumn("CODPC", 90, "Conto", GetType(String), True)
        UC_ListWiew.AddColumn("DESCRPC", 220, "Descrizione", GetType(String), True)
        ' Column names use the index k rather than the code, so DALRIVIK_D1 belongs to the first
        ' code read, while the header shows the code itself.
        For k = 1 To i
            UC_ListWiew.AddColumn("DALRIVIK_D" & k, 90, "DALRIVIK " & DALRIVIK(k) & " (D)", GetType(Double), True, , , , "{0:n2}", True)
            UC_ListWiew.AddColumn("DALRIVIK_A" & k, 90, "DALRIVIK " & DALRIVIK(k) & " (A)", GetType(Double), True, , , , "{0:n2}", True)
        Next

        Try
            Dim sQrySel As String = ""
            sQrySel += "select * from MC_DMOV "
            sQrySel += " LEFT JOIN PC_CONTIXCDC ON MC_DMOV.DM_CODPC = PC_CONTIXCDC.PC_COD "
            ' A line qualifies when it carries a DALRIVIK split in DM_DALRIVIK_IMPO or its account
            ' has a PC_CDL value; the left join can return one row per matching PC_CONTIXCDC row,
            ' so a single line may appear several times.
            sQrySel += " where (DM_DALRIVIK_IMPO <> " & CSQL(Conv(""), ConvSQL.Stringa)
            sQrySel += " OR PC_CONTIXCDC.PC_CDL <> " & CSQL(Conv(""), ConvSQL.Stringa) & ")"
            sQrySel += " AND (DM_DATAREG BETWEEN " & CSQL(DaDataReg, ConvSQL.Data)
            sQrySel += " AND " & CSQL(ADataReg, ConvSQL.Data) & ")"
            ' Account order is required because totals are flushed on each account change.
            ' Unordered rows would split one account over several grid rows. Ordering by number
            ' and progressive keeps the joined copies of one line adjacent for the duplicate check
            ' below.
            sQrySel += " ORDER BY DM_CODPC, DM_DATAREG, DM_NUMERO, DM_PROGR "

            Dim sContoPrec As String = ""

            ' Sized to i so valid indices are 1 to i, matching the DALRIVIK columns; index 0 is never
            ' summed.
            Dim depostoxDALRIVIK_D(i) As Double
            Dim depostoxDALRIVIK_A(i) As Double

            For k = 1 To i
                depostoxDALRIVIK_D(k) = 0
                depostoxDALRIVIK_A(k) = 0
            Next

            ' These hold the number and progressive of the last line handled in the split branch,
            ' so each movement line is counted once.
            Dim nNumeroMovPrec As Long = 0
            Dim nProgrPrec As Integer = 0

            Dim nProgr As Integer = 0


            Dim rsCDCxMov As New ClsB_Base.DBReader(, , sQrySel)

            While rsCDCxMov.Read
                ' Lets the window react while rows are read; the check that follows compares its
                ' current ProcessNumber with the one captured at the start and abandons the run if
                ' they differ.
                ClsB_Base.Form.DoEvents()
                Try
                    If Not Window Is Nothing Then
                        If nProcessId <> Window.ProcessNumber Then
                            ' Leaving here skips the final flush, so the account being accumulated
                            ' gets no row.
                            rsCDCxMov.Close()
                            Exit Sub
                        End If
                    End If
                Catch ex As Exception
                End Try

                Dim ssConto As String = Conv(rsCDCxMov.FieldValue("DM_CODPC"))

                ' The first change finds sContoPrec empty, and
                ' ElencoPrimaNotaPerDALRIVIK_Wpf_AggiungiRiga writes nothing for an empty code.
                If ssConto <> sContoPrec Then
                    ElencoPrimaNotaPerDALRIVIK_Wpf_AggiungiRiga(UC_ListWiew, sContoPrec, depostoxDALRIVIK_D, depostoxDALRIVIK_A)
                    sContoPrec = ssConto

                    For k = 1 To i
                        depostoxDALRIVIK_D(k) = 0
                        depostoxDALRIVIK_A(k) = 0
                    Next
                End If

                Try
                    Dim nImpxDare As Double = Conv(rsCDCxMov.FieldValue("DM_IMPDARE"), VariantType.Double)
                    Dim nImpxAvere As Double = Conv(rsCDCxMov.FieldValue("DM_IMPAVERE"), VariantType.Double)

                    Dim sCodDALRIVIK As String = " "
                    ' Lines with a split are spread over every code through
                    ' CalcolaImportoMovContxDALRIVIK; all other lines go entirely to the single
                    ' code named by PC_CDL.
                    If Conv(rsCDCxMov.FieldValue("DM_DALRIVIK_IMPO"), VariantType.String) <> "" Then
                        ' True means the line is processed; it becomes False only when DM_NUMERO
                        ' and DM_PROGR equal those of the previous split line, meaning another
                        ' joined copy of the same line, which is then skipped.
                        Dim nGiaInsertato = True
                        If nNumeroMovPrec = Conv(rsCDCxMov.FieldValue("DM_NUMERO"), VariantType.Long) _
                            And nProgrPrec = Conv(rsCDCxMov.FieldValue("DM_PROGR"), VariantType.Integer) Then
                            nGiaInsertato = False
                        End If

                        nNumeroMovPrec = Conv(rsCDCxMov.FieldValue("DM_NUMERO"), VariantType.Long)
                        nProgrPrec = Conv(rsCDCxMov.FieldValue("DM_PROGR"), VariantType.Integer)

                        If nGiaInsertato Then
                            ' Only the net amount is split, together with its side: dare 100 and
                            ' avere 30 give D 70, dare 30 and avere 100 give A 70, and equal
                            ' amounts give D 0.
                            Dim sTipoImp As String = "D"
                            Dim nImporto As Double = nImpxDare - nImpxAvere
                            If nImpxDare < nImpxAvere Then
                                sTipoImp = "A"
                                nImporto = nImpxAvere - nImpxDare
                            End If

                            For k = 1 To i
                                Dim b As String = DALRIVIK(k)

                                ' PC_PERC is a percentage, so 25 becomes 0.25 after rounding to
                                ' 0.01; it is recomputed for each code even though it depends only
                                ' on the row.
                                Dim nPerc As Single = Arrotonda(Conv(rsCDCxMov.FieldValue("PC_PERC"), VariantType.Single) / 100, 0.01)
                                Dim nImpDALRIVIK As Double = CalcolaImportoMovContxDALRIVIK(sTipoImp, nImporto, Conv(rsCDCxMov.FieldValue("DM_DALRIVIK_IMPO"), VariantType.String), DaDataReg, ADataReg, b, nPerc)

                                ' The net side receives the code's amount and the other side is
                                ' zeroed; overwriting the row's dare and avere is harmless because
                                ' sTipoImp already fixes the side for every code.
                                If sTipoImp = "D" Then
                                    nImpxDare = nImpDALRIVIK
                                    nImpxAvere = 0
                                Else
                                    nImpxAvere = nImpDALRIVIK
                                    nImpxDare = 0
                                End If

                                depostoxDALRIVIK_D(k) += nImpxDare
                                depostoxDALRIVIK_A(k) += nImpxAvere
                            Next
                        End If
                    Else
                        ' Without a split, both sides are scaled by PC_PERC and rounded to
                        ' GBL_ARROTONDAMENTO_EURO: dare 200 with PC_PERC 25 adds 50 to the debit
                        ' column of the code equal to PC_CDL, and a PC_CDL matching no code adds
                        ' nothing.
                        Dim nCDL As String = Conv(rsCDCxMov.FieldValue("PC_CDL"), VariantType.String)
                        Dim nPerc As Single = Conv(rsCDCxMov.FieldValue("PC_PERC"), VariantType.Single)
                        nImpxDare = Arrotonda(nImpxDare * nPerc / 100, GBL_ARROTONDAMENTO_EURO)
                        nImpxAvere = Arrotonda(nImpxAvere * nPerc / 100, GBL_ARROTONDAMENTO_EURO)
                        sCodDALRIVIK = "*"

                        For k = 1 To i
                            If Conv(DALRIVIK(k), VariantType.String) = Conv(nCDL, VariantType.String) Then
                                depostoxDALRIVIK_D(k) += nImpxDare
                                depostoxDALRIVIK_A(k) += nImpxAvere
                            End If
                        Next
                    End If

                Catch ex As Exception

                End Try
            End While

            rsCDCxMov.Close()
            rsCDCxMov = Nothing

            ' Final flush for the last account read; if no rows were read, sContoPrec is still
            ' empty and nothing is written.
            ElencoPrimaNotaPerDALRIVIK_Wpf_AggiungiRiga(UC_ListWiew, sContoPrec, depostoxDALRIVIK_D, depostoxDALRIVIK_A)
        Catch ex As Exception
        End Try

        ' Reached even after an error swallowed above, but not after either early exit.
        Dim loggg As New Log("Caricata ListView Stato Avanzamento Ordine. Oggetto " & Me.GetType.ToString())
    End Sub

    ''' <summary>
    ''' Writes one grid row for the account: its code, the description read through Conti, and each
    ''' code's debit and credit totals rounded by Arrotonda. It iterates from 1 to the upper bound
    ''' of the debit array, so both arrays need that bound and the grid must already hold columns
    ''' DALRIVIK_D1 to DALRIVIK_Dn and DALRIVIK_A1 to DALRIVIK_An.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub ElencoPrimaNotaPerDALRIVIK_Wpf_AggiungiRiga(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView,
                                                      ByVal CodPC As String, ByVal TotxDALRIVIK_D() As Double, ByVal TotxDALRIVIK_A() As Double)
        If CodPC = "" Then Exit Sub

        Dim Riga As DataRow = UC_ListWiew.table.NewRow
        With Riga
            .Item("CODPC") = Conv(CodPC, VariantType.String)

            Dim conto As New Conti(CodPC, Nothing, False, Nothing, Nothing)
            .Item("DESCRPC") = Conv(conto.Descr, VariantType.String)

            Dim i As Integer = 0
            For i = 1 To UBound(TotxDALRIVIK_D)
                Riga("DALRIVIK_D" & i) = Arrotonda(Conv(TotxDALRIVIK_D(i), VariantType.Double))
                Riga("DALRIVIK_A" & i) = Arrotonda(Conv(TotxDALRIVIK_A(i), VariantType.Double))
            Next
        End With
        UC_ListWiew.table.Rows.Add(Riga)
    End Sub

    ''' <summary>
    ''' Fills one row per customer or supplier account with movement in the date range: debit,
    ''' credit and balance, registry name, VAT number and tax code, and the taxable and VAT totals
    ''' from that party's invoices. When ListView1 is Nothing, no columns or rows are added to it.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub UCWPF_SLV_DatiContabiliCliFor(ByVal ListView1 As ClsB_BaseUC.UCWPF_SuperListView,
        ByRef DT As System.Data.DataTable,
        ByVal DaDataReg As Date, ByVal ADataReg As Date,
        ByVal bClienti As Boolean, ByVal bFornitori As Boolean)

        Dim sQrySel As String = ""

        sQrySel += "SELECT DM_CODPC, SUM(DM_IMPDARE) AS TOTDARE , SUM(DM_IMPAVERE) AS TOTAVERE FROM MC_DMOV"
        sQrySel += " where ("
        If bClienti Then
            ' Each party group is a range on the account code, running from the master code up to
            ' the master followed by "zzzzz", so that codes starting with the master fall inside
            ' in text order.
            sQrySel += " (DM_CODPC >= " & CSQL(Conv(GBL_MASTROCLIENTE), ConvSQL.Stringa) & ""
            sQrySel += " AND DM_CODPC <= " & CSQL(Conv(GBL_MASTROCLIENTE & "zzzzz"), ConvSQL.Stringa) & ") "
        Else
            ' (0=1) keeps the OR between the two groups valid when a group is turned off; with
            ' both flags False the query matches nothing.
            sQrySel += " (0=1) "
        End If
        sQrySel += " or "
        If bFornitori Then
            sQrySel += " (DM_CODPC >= " & CSQL(Conv(GBL_MASTROFORNITORE), ConvSQL.Stringa) & ""
            sQrySel += " AND DM_CODPC <= " & CSQL(Conv(GBL_MASTROFORNITORE & "zzzzz"), ConvSQL.Stringa) & ") "
        Else
            sQrySel += " (0=1) "
        End If
        sQrySel += " )"

        sQrySel += " AND (DM_DATAREG BETWEEN " & CSQL(DaDataReg, ConvSQL.Data)
        sQrySel += " AND " & CSQL(ADataReg, ConvSQL.Data) & ")"


        ' Gives one result row per account, with its debit and credit sums over the date range.
        sQrySel += " GROUP BY DM_CODPC "
        sQrySel += " ORDER BY DM_CODPC "

#Region "CREA COLONNE LISTVIEW DA DB"

        If Not ListView1 Is Nothing Then
            ListView1.SetControl(,,,,,, 24)

            ListView1.AddColumn("Cod", 90, "Conto", GetType(String), True)
            ListView1.AddColumn("Descri", 160, "Rag.Sociale", GetType(String), True)
            ListView1.AddColumn("PIVA", 110, "Partita IVA", GetType(String), True)
            ListView1.AddColumn("CFIS", 130, "Codice Fiscale", GetType(String), True)

            ListView1.AddColumn("TotDare", 90, "Dare", GetType(Double), True, , , , "{0:n2}", True)
            ListView1.AddColumn("TotAvere", 90, "Avere", GetType(Double), True, , , , "{0:n2}", True)
            ListView1.AddColumn("Saldo", 90, "Saldo", GetType(Double), True, , , , "{0:n2}", True)
            ListView1.AddColumn("TotImpon", 90, "Imponibile", GetType(Double), True, , , , "{0:n2}", True)
            ListView1.AddColumn("TotIVA", 90, "IVA", GetType(Double), True, , , , "{0:n2}", True)
        End If
#End Region


        If Not DT Is Nothing Then
        End If

#Region "CICLO TABELLA IVA"
        Try
            ' APERTURA RECORDSET 
            Dim rsCP1 As New ClsB_Base.DBReader(,, sQrySel)
            While rsCP1.Read

                Try
                    Dim sCodPC As String = Conv(rsCP1.FieldValue("DM_CODPC"), VariantType.String)
                    ' The first four characters are taken as the master and the rest as the party
                    ' code, so "00011234" gives master "0001" and code "1234"; any prefix other
                    ' than the supplier master counts as a customer.
                    Dim sCodCliFor As String = Conv(Mid(sCodPC, 5), VariantType.String)
                    Dim sFatture As String
                    If Mid(sCodPC, 1, 4) = Conv(GBL_MASTROFORNITORE, VariantType.String) Then
                        sFatture = "F"
                    Else
                        sFatture = "C"
                    End If

                    Dim nTotDare As Double = Conv(rsCP1.FieldValue("TOTDARE"), VariantType.Double)
                    Dim nTotAvere As Double = Conv(rsCP1.FieldValue("TOTAVERE"), VariantType.Double)
                    ' Debit minus credit, so dare 500 and avere 200 give a balance of 300.
                    Dim nSaldo As Double = nTotDare - nTotAvere

                    Dim nTotIvaI As Double = 0
                    Dim nTotImpon As Double = 0

#Region "LETTURA TOTALI IVA"
                    ' Accounts whose debit and credit totals are both zero get no VAT query and no
                    ' row.
                    If Not nTotDare = 0 Or Not nTotAvere = 0 Then

                        Dim sQryFROM As String = "MC_DMOV"
                        sQryFROM = DBCreaJoin(sQryFROM, "MC_TMOV", "MC_DMOV.DM_NUMERO = MC_TMOV.TM_NUMERO")
                        sQryFROM = "FROM " & sQryFROM

                        ' Reassigning sQrySel does not change the text the outer reader was opened
                        ' with, because strings are immutable. This query sums taxable and VAT on
                        ' the sales VAT account for customers or the purchase VAT account for
                        ' suppliers, over headers whose TM_FA_CLIFOR equals the party code, within
                        ' the same dates.
                        sQrySel = "SELECT SUM(DM_FA_IMPON) as TOTIMPON , SUM(DM_FA_IVA) as TOTIVA " & sQryFROM
                        sQrySel += " where TM_FA_CLIFOR = " & CSQL(Conv(sCodCliFor, VariantType.String), ConvSQL.Stringa) & ""
                        If (sFatture = "C") Then
                            sQrySel += " and DM_CODPC = " & CSQL(Conv(GBL_CONTOIVAVEND), ConvSQL.Stringa) & ""
                        Else
                            sQrySel += " and DM_CODPC = " & CSQL(Conv(GBL_CONTOIVAACQ), ConvSQL.Stringa) & ""
                        End If
                        sQrySel += " AND (DM_DATAREG BETWEEN " & CSQL(DaDataReg, ConvSQL.Data)
                        sQrySel += " AND " & CSQL(ADataReg, ConvSQL.Data) & ")"

                        Dim rsAppoIvaC As New ClsB_Base.DBReader(,, sQrySel)


                        ' The loop adds whatever rows the aggregate returns to the totals, which
                        ' start at zero.
                        While rsAppoIvaC.Read

                            nTotImpon += Conv(rsAppoIvaC.FieldValue("TOTIMPON"), VariantType.Double)

                            nTotIvaI += Conv(rsAppoIvaC.FieldValue("TOTIVA"), VariantType.Double)

                        End While

                        rsAppoIvaC.Close()
                        rsAppoIvaC = Nothing
#End Region

#Region "SE TOTALE IVA NON PRESENTE UNQUATE NON AGGIUNGE VOCE A TABELLA"
                        ' The row is added whenever debit or credit is non-zero, whatever the VAT
                        ' totals are.
                        If Not ListView1 Is Nothing Then
                            Dim Riga As System.Data.DataRow
                            ' Registry data is looked up by the party code, without the master
                            ' prefix.
                            Dim AnaR As LormeTo.AnagRead = GetAnagRead(sCodCliFor)

                            Riga = ListView1.table.NewRow()

                            Riga.Item("Cod") = Conv(sCodPC, VariantType.String)

                            Riga.Item("Descri") = Conv(AnaR.DatiAnag.RagSoc, VariantType.String)

                            Riga.Item("PIVA") = Conv(AnaR.PartitaIva, VariantType.String)

                            Riga.Item("CFIS") = Conv(AnaR.CodFiscale, VariantType.String)

                            Riga.Item("TotDare") = Conv(nTotDare, VariantType.Double)

                            Riga.Item("TotAvere") = Conv(nTotAvere, VariantType.Double)

                            Riga.Item("Saldo") = Conv(nSaldo, VariantType.Double)

                            Riga.Item("TotImpon") = Conv(nTotImpon, VariantType.Double)

                            Riga.Item("TotIVA") = Conv(nTotIvaI, VariantType.Double)

                            ListView1.table.Rows.Add(Riga)

                        End If
                        If Not DT Is Nothing Then
                            Dim Riga As DataRow = DT.NewRow()
                            DT.Rows.Add(Riga)
                        End If
                    End If
                Catch ex As Exception
                End Try
#End Region
            End While
            rsCP1.Close()

            rsCP1 = Nothing
#End Region

        Catch ex As Exception

        End Try

        ' Reached after the loop even when its errors were swallowed.
        Dim loggg As New Log("Caricata Distinta Base. Oggetto " & Me.GetType.ToString())
    End Sub

End Class
