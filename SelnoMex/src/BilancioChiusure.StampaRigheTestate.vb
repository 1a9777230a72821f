' Builds a printed balance report in two layouts, using the printer object's AddRow and
' AddAfterPage calls. In the standard layout each formatted row goes straight to the printer, and
' a header routine opens every page. In the opposed-sections layout, rows are first buffered into
' four lists chosen by StaBil_TIPOSTA (A, P, C, R). EstraiBilancio_Stampa_SezioniContrapposte
' later prints those lists side by side, followed by totals, the balancing figure and the profit
' or loss. StaBil_Pag counts pages and StaBil_RIGA counts rows on the current page; both header
' routines reset the row count, and the side-by-side print sees only rows buffered before it runs.
Imports System.Data.SqlClient

Partial Public Class BilancioChiusure
    Inherits ClsB_Base.DBClass

#Region "Sezioni Contrapposte Chiusure"


    ''' <summary>
    ''' Rows whose first character is empty, a space or a dash are skipped in the opposed layout.
    ''' Otherwise the length of the code in the first nine characters picks which 15-character
    ''' amount column is kept. Over four characters takes column 42 (Valore), three or four takes
    ''' column 58 (Totale), and two or fewer takes column 74 (Totale Mastro). These offsets match
    ''' the header widths: 9+1+30+1 puts Valore at 42, then each 15-wide column plus a space adds
    ''' 16.
    ''' </summary>
    Private Sub EstraiBilancio_Stampa_RigaStandard(ByRef Printer As Object, ByVal RIGA As String, ByVal bSezioniContrapposte As Boolean)

        If bSezioniContrapposte = True Then
            Select Case Mid(RIGA, 1, 1)
                Case "", " ", "-"
                    Exit Sub
            End Select
            'Carica le arraylist per permettere la stampa in sezioni contrapposte..
            Dim bAggRigaVuota As Boolean
            Dim X As String
            Dim sConto As String
            bAggRigaVuota = False
            X = ClsB_Base.Global.Conv(Mid(RIGA, 1, 9), VariantType.String)
            X = Mid(RIGA, 1, 40)
            sConto = ClsB_Base.Global.Conv(Mid(RIGA, 1, 9), VariantType.String)
            ' Example: a nine-character code such as "010203045" keeps the 35-character indented
            ' description plus Mid(RIGA, 42, 15), giving a 2+35+15 = 52-character line.
            If Len(sConto) > 4 Then

                'Conto catena mastro
                X = "  " & ClsB_Base.Global.ConvSSFixedLength(X, 35) & Mid(RIGA, 42, 15)

            Else

                ' Here the description is padded to 49 with no indent, so its amount lands at the
                ' same position (49) where the indented rows' amounts start (2+35+15 ends at 52,
                ' amounts begin at 38).
                If Len(sConto) > 2 Then

                    'Conto catena mastro
                    X = "  " & ClsB_Base.Global.ConvSSFixedLength(X, 35) & Mid(RIGA, 58, 15)

                Else

                    'Conto mastro
                    X = ClsB_Base.Global.ConvSSFixedLength(X, 49) & Mid(RIGA, 74, 15)
                    ' A blank line is queued after each mastro row to separate groups in the
                    ' side-by-side print.
                    bAggRigaVuota = True

                End If

            End If

            ' Any StaBil_TIPOSTA value other than A, P, C or R buffers nothing, and no blank line
            ' is added either.
            Select Case StaBil_TIPOSTA
                Case "A"
                    StaBil_AL_Attivita.Add(X)
                Case "P"
                    StaBil_AL_Passivita.Add(X)
                Case "C"
                    StaBil_AL_Costi.Add(X)
                Case "R"
                    StaBil_AL_Ricavi.Add(X)
            End Select
            If bAggRigaVuota = True Then
                Select Case StaBil_TIPOSTA
                    Case "A"
                        StaBil_AL_Attivita.Add("")
                    Case "P"
                        StaBil_AL_Passivita.Add("")
                    Case "C"
                        StaBil_AL_Costi.Add("")
                    Case "R"
                        StaBil_AL_Ricavi.Add("")
                End Select
            End If
        Else

            ' In the standard layout the row is printed unchanged; only the row counter moves
            ' here, so page breaks depend on StaBil_RIGA being checked elsewhere.
            Printer.AddRow(RIGA)
            StaBil_RIGA = StaBil_RIGA + 1

        End If


    End Sub

    ''' <summary>
    ''' Every page after the first gets a page break before the header, because the counter is
    ''' tested before it is incremented.
    ''' </summary>
    Private Sub EstraiBilancio_Stampa_TestataStandard(ByRef Printer As Object, Optional ByVal DALRIVIK As String = "")

        If StaBil_Pag > 0 Then
            Printer.AddAfterPage()
        End If
        StaBil_Pag = StaBil_Pag + 1

        Dim RR1 As String
        Dim RR2 As String
        Dim RR3 As String
        Dim RR4 As String
        Dim RR5 As String

        Dim X As String

        X = ""
        ' When a DALRIVIK code is given, its description, cut to 15 characters, is appended to the
        ' company line.
        If DALRIVIK <> "" Then
            Dim GB_DALRIVIK As LormeTo.DALRIVIK
            GB_DALRIVIK = Gea.GetDALRIVIK(DALRIVIK)
            X = " - DalriVik : " & DALRIVIK & " " & Mid(ClsB_Base.Global.Conv(GB_DALRIVIK.Descri, VariantType.String), 1, 15)
        End If

        RR1 = ClsB_Base.Global.Traduci("Azienda") + " : " + " " + ClsB_Base.Global.GetCOMPANY_NAME() + X + " - " + ClsB_Base.Global.Traduci("Data") + " : " + ClsB_Base.Global.Conv(Now.Date) + " - " + ClsB_Base.Global.Traduci("Pag.") + CStr(StaBil_Pag)
        RR2 = ClsB_Base.Global.Traduci("SITUAZIONE DI BILANCIO") + "     " + ClsB_Base.Global.Conv(StaBil_DaData, VariantType.String) + "-" + ClsB_Base.Global.Conv(StaBil_AData, VariantType.String)

        RR3 = ""
        ' The section title follows StaBil_TIPOSTA; any other value leaves an empty title row.
        Select Case StaBil_TIPOSTA
            Case "A"
                RR3 = ClsB_Base.Global.Traduci("Stato Patrimoniale - Attività")
            Case "P"
                RR3 = ClsB_Base.Global.Traduci("Stato Patrimoniale - Passività")
            Case "C"
                RR3 = ClsB_Base.Global.Traduci("Conto Economico - Costi")
            Case "R"
                RR3 = ClsB_Base.Global.Traduci("Conto Economico - Ricavi")
        End Select

        RR4 = ""
        ' Widths 9, 30 and three right-aligned 15s, each followed by a space, give the column
        ' starts that EstraiBilancio_Stampa_RigaStandard slices with Mid.
        RR4 = RR4 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Cod.Conto"), 9) & " "
        RR4 = RR4 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Descrizione Conto"), 30) & " "
        RR4 = RR4 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Valore"), 15, True) & " "
        RR4 = RR4 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Totale"), 15, True) & " "
        RR4 = RR4 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Totale Mastro"), 15, True) & " "

        ' The 100-character dashed rule is made by padding an empty string and turning its spaces
        ' into dashes.
        RR5 = ClsB_Base.Global.ConvSSFixedLength("", 100)
        RR5 = RR5.Replace(" ", "-")

        Printer.AddRow(RR1)
        Printer.AddRow("")
        Printer.AddRow(RR2)
        Printer.AddRow("")
        Printer.AddRow(RR3)
        Printer.AddRow(RR5)
        Printer.AddRow(RR4)
        Printer.AddRow(RR5)

        ' Eight rows were just written, so the row counter starts at 8 on the new page.
        StaBil_RIGA = 8

    End Sub

    ''' <summary>
    ''' Two passes are made: the first pairs Attività with Passività, the second pairs Costi with
    ''' Ricavi. Each pass begins on a new page through its own header.
    ''' </summary>
    Private Sub EstraiBilancio_Stampa_SezioniContrapposte(ByRef Printer As Object, Optional ByVal DALRIVIK As String = "")
        Dim RR5 As String
        Dim sLeft1 As String
        Dim sLeft2 As String
        Dim bDataFind As Boolean
        Dim l As Integer
        Dim dTot As Double

        ' The rule is 132 wide: a 65-character left column, plus the two-character "| " separator,
        ' plus a 65-character right column.
        RR5 = ClsB_Base.Global.ConvSSFixedLength("", 132)
        RR5 = RR5.Replace(" ", "-")

        sLeft1 = ""
        sLeft2 = ""
        For I As Integer = 1 To 2

            Dim sTipoSezione As String
            sTipoSezione = "AP"
            If I = 2 Then sTipoSezione = "CR"

            EstraiBilancio_Stampa_TestataSezioniContrapposte(Printer, sTipoSezione, DALRIVIK)

            l = -1
            ' Index l walks both lists together; an index past the end of a list throws, and the
            ' exception stands for "no more rows on this side".
            Do
                l = l + 1

                bDataFind = False
                sLeft1 = ""
                sLeft2 = ""
                Select Case sTipoSezione
                    Case "AP"
                        Try
                            sLeft1 = ClsB_Base.Global.ConvSSFixedLength(StaBil_AL_Attivita(l), 65)
                            bDataFind = True
                        Catch ex As Exception
                            ' A missing left row is padded to 65 so the separator stays in column
                            ' 66; a missing right row is simply left empty.
                            sLeft1 = ClsB_Base.Global.ConvSSFixedLength("", 65)
                        End Try
                        Try
                            sLeft2 = ClsB_Base.Global.ConvSSFixedLength(StaBil_AL_Passivita(l), 65)
                            bDataFind = True
                        Catch ex As Exception
                        End Try
                    Case Else
                        Try
                            sLeft1 = ClsB_Base.Global.ConvSSFixedLength(StaBil_AL_Costi(l), 65)
                            bDataFind = True
                        Catch ex As Exception
                            sLeft1 = ClsB_Base.Global.ConvSSFixedLength("", 65)
                        End Try
                        Try
                            sLeft2 = ClsB_Base.Global.ConvSSFixedLength(StaBil_AL_Ricavi(l), 65)
                            bDataFind = True
                        Catch ex As Exception
                        End Try
                End Select

                ' The loop ends only when neither list had a row at index l, so the longer list
                ' decides the number of rows.
                If bDataFind = False Then
                    Exit Do
                End If
                ' The header resets the count to 5, so rows are printed while the counter is 5 to
                ' 90, which is 86 data rows per page before a new header.
                If StaBil_RIGA > 90 Then
                    EstraiBilancio_Stampa_TestataSezioniContrapposte(Printer, sTipoSezione, DALRIVIK)
                End If

                Printer.AddRow(sLeft1 & "| " & sLeft2)
                StaBil_RIGA = StaBil_RIGA + 1

            Loop


            ' The totals block below is not added to StaBil_RIGA and does not check for a page
            ' break.
            Printer.AddRow(RR5)

            If sTipoSezione = "AP" Then

                ' A 49-character label plus a 15-character right-aligned amount plus a space makes
                ' 65, so each total lines up under the mastro amounts.
                sLeft1 = ClsB_Base.Global.ConvSSFixedLength("Totale Attività", 49)
                sLeft1 = sLeft1 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.ConvNSFormat(StaBil_Totali_ATT, 2, 0, True, True, False, False), 15, True) & " "

                sLeft2 = ClsB_Base.Global.ConvSSFixedLength("Totale Passività", 49)
                sLeft2 = sLeft2 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.ConvNSFormat(StaBil_Totali_PASS, 2, 0, True, True, False, False), 15, True) & " "

            Else

                sLeft1 = ClsB_Base.Global.ConvSSFixedLength("Totale Costi", 49)
                sLeft1 = sLeft1 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.ConvNSFormat(StaBil_Totali_COSTI, 2, 0, True, True, False, False), 15, True) & " "

                sLeft2 = ClsB_Base.Global.ConvSSFixedLength("Totale Ricavi", 49)
                sLeft2 = sLeft2 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.ConvNSFormat(StaBil_Totali_RICAVI, 2, 0, True, True, False, False), 15, True) & " "

            End If

            Printer.AddRow(sLeft1 & "| " & sLeft2)
            Printer.AddRow(RR5)

            sLeft1 = ClsB_Base.Global.ConvSSFixedLength("", 65)



            ' Both passes print this balancing figure and the profit or loss line from all four
            ' totals. Example: 1000 assets and 1200 liabilities give -200, which is shown as 200.
            dTot = StaBil_Totali_ATT - StaBil_Totali_PASS
            If dTot < 0 Then dTot = dTot * -1
            sLeft2 = ClsB_Base.Global.ConvSSFixedLength("Totale a Pareggio", 49)
            sLeft2 = sLeft2 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.ConvNSFormat(dTot, 2, 0, True, True, False, False), 15, True) & " "

            Printer.AddRow(sLeft1 & "| " & sLeft2)

            dTot = StaBil_Totali_COSTI - StaBil_Totali_RICAVI
            Dim UtilePerdita As String

            UtilePerdita = "Perdita d'esercizio"
            ' Example: costs 800 and revenues 1000 give -200, shown as "Utile d'esercizio" 200.
            ' Costs above revenues keep "Perdita d'esercizio", and a zero difference is also
            ' labelled Perdita with a zero amount.
            If dTot < 0 Then
                UtilePerdita = "Utile d'esercizio"
                dTot = dTot * -1
            End If
            sLeft2 = ClsB_Base.Global.ConvSSFixedLength(UtilePerdita, 49)
            sLeft2 = sLeft2 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.ConvNSFormat(dTot, 2, 0, True, True, False, False), 15, True) & " "

            Printer.AddRow(sLeft1 & "| " & sLeft2)
            Printer.AddRow(RR5)

        Next

    End Sub

    ''' <summary>
    ''' The section header follows the same page-break and page-count rule as the standard header.
    ''' sTipoTestata "AP" or "CR" adds the section name to the title and sets the two 65-wide column
    ''' captions. Any other value leaves both unchanged.
    ''' </summary>
    Private Sub EstraiBilancio_Stampa_TestataSezioniContrapposte(ByRef Printer As Object, ByVal sTipoTestata As String, Optional ByVal DALRIVIK As String = "")

        If StaBil_Pag > 0 Then
            Printer.AddAfterPage()
        End If
        StaBil_Pag = StaBil_Pag + 1

        Dim RR1 As String
        Dim RR2 As String
        Dim RR3 As String
        Dim RR4 As String

        Dim X As String

        X = ""
        If DALRIVIK <> "" Then
            Dim GB_DALRIVIK As LormeTo.DALRIVIK
            GB_DALRIVIK = Gea.GetDALRIVIK(DALRIVIK)
            X = " - DalriVik : " & DALRIVIK & " " & Mid(ClsB_Base.Global.Conv(GB_DALRIVIK.Descri, VariantType.String), 1, 15)
        End If

        RR1 = ClsB_Base.Global.Traduci("Azienda") + " : " + " " + ClsB_Base.Global.GetCOMPANY_NAME() + X + " - " + ClsB_Base.Global.Traduci("Data") + " : " + ClsB_Base.Global.Conv(Now.Date) + " - " + ClsB_Base.Global.Traduci("Pag.") + CStr(StaBil_Pag)
        RR2 = ClsB_Base.Global.Traduci("SITUAZIONE DI BILANCIO") + " " + ClsB_Base.Global.Conv(StaBil_DaData, VariantType.String) + "-" + ClsB_Base.Global.Conv(StaBil_AData, VariantType.String) + " - "

        RR3 = ""
        Select Case sTipoTestata
            Case "AP"
                RR2 = RR2 & ClsB_Base.Global.Traduci("Stato Patrimoniale")
                RR3 = RR3 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Attività"), 65) & "| "
                RR3 = RR3 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Passività"), 65)
            Case "CR"
                RR2 = RR2 & ClsB_Base.Global.Traduci("Conto Economico")
                RR3 = RR3 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Costi"), 65) & "| "
                RR3 = RR3 & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Ricavi"), 65)
        End Select

        RR4 = ClsB_Base.Global.ConvSSFixedLength("", 132)
        RR4 = RR4.Replace(" ", "-")

        Printer.AddRow(RR1)
        Printer.AddRow(RR2)
        Printer.AddRow(RR4)
        Printer.AddRow(RR3)
        Printer.AddRow(RR4)

        ' Five header rows were written, so the count restarts at 5 and the 90-row check in the
        ' caller measures from here.
        StaBil_RIGA = 5

    End Sub

#End Region

End Class
