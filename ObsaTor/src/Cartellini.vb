' Runs batch operations over employee attendance records. OperazioniMultipleSuCartellini first
' counts the CA_ANAG rows that match a caller-supplied filter. It then visits each row and,
' according to the TIPO code, recalculates the monthly card, inserts an absence on each day of a
' range, or adds card or daily-register output to one shared printer object. That printer is
' obtained before the loop and printed once after it. SalvaTurniPianificati deletes one employee's
' CA_CARTEL rows over a date span and rebuilds them day by day from packed shift codes, caching
' shift definitions by name.
Imports Microsoft.VisualBasic.ControlChars
Imports ClsB_Base.Global
Imports ClsB_Base.Funzioni
Imports ClsB_Base.Costanti
Imports ClsB_Base
Module Cartellini
    ''' <summary>
    ''' WHEREOPTION is concatenated directly after the table name, so it must be empty or a complete
    ''' WHERE clause. DataOp supplies the month for cards, the register day, and the first day for
    ''' IA. DataFine, CodAssenza and MinutiAssenza are read only by IA.
    ''' </summary>
    Public Sub OperazioniMultipleSuCartellini(Optional WHEREOPTION As String = "", Optional DataOp As Date = #1/1/2000#, Optional TIPO As String = "", Optional ProgressBar1 As Object = Nothing, Optional DataFine As Date = #1/1/2000#, Optional CodAssenza As String = "", Optional MinutiAssenza As Integer = 0)
        Dim Gdb As ClsB_Base.DBReader
        Dim TotAnagrafiche As Integer = 0
        Try
            ' The count only feeds the progress percentage. Any failure here is swallowed and
            ' leaves the total at 0.
            Gdb = New ClsB_Base.DBReader(, , "SELECT count(*) as TOTANAG FROM CA_ANAG " & WHEREOPTION)
            If Gdb.Read Then
                TotAnagrafiche = Conv(Gdb.FieldValue("TOTANAG"), VariantType.String, "")
            End If
            Gdb.Close()
            Gdb = Nothing
        Catch ex As Exception
        End Try

        Dim oPrinter As Object = Nothing
        Dim DbC As New DBClass()
        ' Printing codes need a printer before any row is processed. If none is returned, the
        ' routine exits without touching data or the progress bar.
        Select Case TIPO
            Case "SC", "SP", "SL", "SR", "SP+R"
                oPrinter = DbC.Stampa_DbClassSetPrinter(Printer.TypePrint.Graphic, False, "", True, "ASK", "", False)
                If oPrinter Is Nothing Then Exit Sub
        End Select

        ProgressBar_SetValue(ProgressBar1, 2, True)

        Try
            Dim cntAnagr As Integer = 0
            Dim CountPagina As Integer = 0
            Gdb = New ClsB_Base.DBReader()
            Gdb.Open(, , "SELECT * FROM CA_ANAG " & WHEREOPTION)
            Do While Gdb.Read()
                cntAnagr += 1
                Dim CodCcp As String = Conv(Gdb.FieldValue("AN_COD"), VariantType.String, "")
                Dim DescCcp As String = Conv(Gdb.FieldValue("AN_COGNOME"), VariantType.String, "") + Conv(Gdb.FieldValue("AN_NOME"), VariantType.String, "")
                ' A month object is built for every employee, even for IA and SR, which do not use
                ' it.
                Dim Cart As PresenzeMese = New PresenzeMese(CodCcp, Year(DataOp), Month(DataOp))
                Select Case TIPO
                    Case "CC"
                        Cart.CalcolaCartellino()
                    Case "IA"
                        Dim i As Integer = 0
                        ' Covers DataOp through DataFine inclusive, capped at 366 days. For
                        ' example, 1 to 3 March gives offsets 0, 1 and 2, then exits at offset 3.
                        ' A DataFine earlier than DataOp inserts nothing.
                        For i = 0 To 365
                            Dim tmpDate As Date = DataOp.AddDays(i).Date
                            If tmpDate.Date > DataFine.Date Then
                                Exit For
                            Else
                                Dim TG As PresenzeGiornata = New PresenzeGiornata(CodCcp, tmpDate)
                                TG.InserisciAssenza(CodAssenza, MinutiAssenza)
                            End If
                        Next
                    Case "SC"
                        Cart.SetPrinterOffice(oPrinter)
                        Cart.StampaCartellino()
                    Case "SL"
                        Cart.SetPrinterOffice(oPrinter)
                        Cart.StampaCartellino(, True)
                    Case "SP"
                        Cart.SetPrinterOffice(oPrinter)
                        Cart.StampaCartellino(True)
                        'Stampa per pianificazioni: oltre ai turni anche gli eventuali permessi giornalieri
                    Case "SP+R"
                        Cart.SetPrinterOffice(oPrinter)
                        Cart.StampaCartellino(True, , , True)
                    Case "SR"
                        ' Only employees in service on DataOp get a register row, so CountPagina
                        ' counts printed rows, not employees.
                        Dim Gio As PresenzeGiornata = New PresenzeGiornata(CodCcp, DataOp)
                        If Gio.IsInServizio Then
                            ' A register page holds 46 rows; a new page starts and the counter
                            ' restarts so the header is written again at row 1.
                            If CountPagina >= 46 Then
                                oPrinter.AddAfterPage()
                                CountPagina = 0
                            End If
                            CountPagina += 1
                            If CountPagina = 1 Then
                                oPrinter.AddText(GetCOMPANY_NAME + " - " + Traduci("Stampa Registro Presenze Giornaliero") + " - " + ConvDS(DataOp), 1, 1, , , "Arial", 10)
                                oPrinter.AddText(ConvSSFixedLength(Traduci("Codice"), 8) + ConvSSFixedLength(Traduci("Collaboratore"), 31) + "  T.Lav. T.Ass. " + ConvSSFixedLength(Traduci("Descrizione"), 35), 1, 2.5)
                                oPrinter.AddLine(1, 3, 20, 3)
                            End If
                            ' Rows are spaced 0.5 apart below the header rule at 3. Row 1 lands at
                            ' 3.5 and row 46 at 26, just above the bottom rule at 27.
                            Dim CurrY As Single = 3 + (CountPagina * 0.5)
                            Dim PresenzeRegistro As String = Gio.GetPresenzePerRegistro()
                            oPrinter.AddText(ConvSSFixedLength(CodCcp, 8, ) + ConvSSFixedLength(DescCcp, 31, ) + ConvSSFixedLength(PresenzeRegistro, 51, ), 1, CurrY)
                            ' The bottom rule is redrawn for every row at the same position.
                            oPrinter.AddLine(1, 27, 20, 27)
                        End If
                    Case Else

                End Select
                Try
                    ' For example, the 3rd of 12 employees gives Int(25) = 25. Any failure here,
                    ' including one caused by a zero total, is swallowed so the loop continues.
                    Dim Percentuale As Single = Int(cntAnagr / TotAnagrafiche * 100)
                    ProgressBar_SetValue(ProgressBar1, Percentuale, True)
                Catch ex As Exception
                End Try
            Loop
            Gdb.Close()
            Gdb = Nothing
        Catch ex As Exception
            ' After a failure the routine does not exit, so whatever was queued on the printer is
            ' still printed below.
            If Gdb IsNot Nothing Then Gdb.Close()
            Gdb = Nothing
            Dim oErr As New Errore()
            oErr.ManagedInternalError(, "Cartellini.OperazioniMultiple", 1, Traduci("Operazione fallita"))
        End Try

        Select Case TIPO
            Case "SC", "SP", "SL", "SR", "SP+R"
                ' All employees' output queued during the loop is printed as one job.
                DbC.Stampa_DbClassEseguiStampa(oPrinter, False, True, False, True)
        End Select
        ' Resets the bar after the run, whatever the outcome.
        ProgressBar_SetValue(ProgressBar1, 0)
    End Sub

    ''' <summary>
    ''' EleTurni is indexed by day offset from DaData and must hold at least one entry per day of
    ''' the span. Each entry packs up to three 3-character shift codes at positions 1, 5 and 9. For
    ''' example, "M01;P02" yields "M01", "P02" and "".
    ''' </summary>
    Public Sub SalvaTurniPianificati(CodDip As String, DaData As Date, AData As Date, EleTurni() As String, ForzaOrarioTurno As Boolean)

        Dim m_DateDif As Long = Date_DiffGiorni(
           Conv(DaData, VariantType.Date, ""),
           Conv(AData, VariantType.Date, ""))


        'pulizia del periodo
        Dim SQL As String = ""
        ' Clearing the whole span first means days with no codes end up with no rows. The delete
        ' is not undone if a later save fails.
        SQL = "DELETE FROM CA_CARTEL "
        SQL += " WHERE CA_CODDIP = " & DBFunct.CSQL(CodDip, ConvSQL.Stringa)
        SQL += " AND ( CA_DATA BETWEEN " & DBFunct.CSQL(DaData, ConvSQL.DataOrario)
        SQL += " AND " & DBFunct.CSQL(AData, ConvSQL.DataOrario) & " ) "
        DBFunct.ExecuteSQL(SQL, , , , , , , (m_DateDif + 1) * 3)

        ' Shift definitions are cached by name, so each one is loaded at most once per call.
        Dim Ts As New Collection
        ClearCollection(Ts)

        ' The offset runs from 0 to m_DateDif inclusive, covering both end dates.
        For Cnt As Integer = 0 To CInt(m_DateDif)
            Dim Tmp_Data As Date = DaData.AddDays(Cnt)
            Dim EleTur(3) As String
            EleTur(1) = Mid(Conv(EleTurni(Cnt), VariantType.String, ""), 1, 3)
            EleTur(2) = Mid(Conv(EleTurni(Cnt), VariantType.String, ""), 5, 3)
            EleTur(3) = Mid(Conv(EleTurni(Cnt), VariantType.String, ""), 9, 3)
            Dim FoundDataToSave As Boolean = False
            Dim Gg As New PresenzeGiornata(CodDip, Tmp_Data)
            For Cnt2 As Integer = 1 To 3
                If Conv(EleTur(Cnt2), VariantType.String, "") <> "" Then
                    Dim NomeTurno As String = Conv(EleTur(Cnt2), VariantType.String, "")
                    Dim GPresenze As New PresenzeGiornata_Cartellino
                    With GPresenze
                        .TurnoForz = NomeTurno
                        ' If the shift cannot be loaded, the row is still saved with only the
                        ' forced shift name.
                        If ForzaOrarioTurno Then
                            Try
                                Dim aTurni As LormeTo.Turni
                                If Ts.Contains(NomeTurno) Then
                                    aTurni = CType(Ts(NomeTurno), LormeTo.Turni)
                                Else
                                    aTurni = New LormeTo.Turni(NomeTurno)
                                    Ts.Add(aTurni, NomeTurno)
                                End If
                                .Ent = aTurni.Ent
                                .Ent_S = aTurni.Ent_S
                                .Usc = aTurni.Usc
                                .Usc_S = aTurni.Usc_S
                            Catch ex As Exception
                            End Try
                        End If
                    End With
                    Gg.Cartellino_Righe.Add(GPresenze)
                    FoundDataToSave = True
                End If
            Next
            ' A day is saved only when at least one of its three codes is non-empty.
            If FoundDataToSave Then
                Gg.SaveCartellino()
            End If
        Next
    End Sub

End Module
