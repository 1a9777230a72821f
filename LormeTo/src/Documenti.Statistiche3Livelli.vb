' Builds a three-level statistics report that compares each row's quantities and values for a date
' range (P1) against the same range one year earlier (P2). The main routine first reorders the
' incoming rows by Cod1, Cod2 and Cod3. It then walks them with two running accumulators, writing
' each detail row followed by subtotals whenever Cod1+Cod2 or Cod1 changes. The CSV lines go
' either to a text file or, when the file name is "STAMPA", to the printer, where each line is
' reformatted into fixed-width columns.
Imports ClsB_Base

Partial Public Class Documenti
    Inherits ClsB_Base.DBClass

#Region "Statistiche 3 Livelli"
    ''' <summary>
    ''' Returns False only if an error escapes the inner handlers. The row list it builds has a
    ''' fixed shape that the print routine depends on: index 0 is the header, index 1 is the period
    ''' line, index 2 is blank, and the data rows start at index 3.
    ''' </summary>
    Protected Function Statistiche_3Livelli_CreaFile(NomeFile As String, DaData As Date, AData As Date, GroupBy As String, GroupByPlus As String, cRigheCompattate As Collection) As Boolean
        Try
            Dim wRiga As New Documenti_Statistiche_3Liv
            Dim ListaRighe As ArrayList
            Dim wRigaCSV As String
            '
            Dim k_ART As Documenti_Statistiche_3Liv
            Dim k_CA As Documenti_Statistiche_3Liv
            '
            Dim k As String
            'ORDINE COLLECTION x chiave k
            Try
                ' Sort step. If any of it throws, for example because two rows produce the same
                ' key and Add rejects the duplicate, cRigheCompattate is not replaced and the rows
                ' keep their original order.
                k = ""
                Dim KeyOrdered As New Collection
                ClearCollection(KeyOrdered)
                For Each wRiga In cRigheCompattate
                    ' Each code goes through ConvSSFixedLength with length 20 before
                    ' concatenation, so a string sort on the combined key orders the rows by Cod1,
                    ' then Cod2, then Cod3.
                    k = ConvSSFixedLength(wRiga.Cod1, 20, False) & _
                        ConvSSFixedLength(wRiga.Cod2, 20, False) & _
                        ConvSSFixedLength(wRiga.Cod3, 20, False)
                    KeyOrdered.Add(k, k)
                Next
                Collection_SortXString(KeyOrdered)
                '
                Dim NewColl As New Collection
                ClearCollection(NewColl)
                For Each k In KeyOrdered
                    ' The lookup works only if the incoming collection was keyed with exactly this
                    ' same composite string.
                    wRiga = cRigheCompattate.Item(k)
                    NewColl.Add(wRiga, k)
                Next
                cRigheCompattate = NewColl
            Catch ex As Exception
                Dim mErr As String
                mErr = ""
            End Try
            '
            ListaRighe = New ArrayList
            '
            wRigaCSV = ""
            wRigaCSV = wRigaCSV & GroupBy & ";"
            ' With "CA" the client/supplier columns come before the article columns in the header;
            ' any other value puts the article columns first.
            Select Case GroupByPlus
                Case "CA"
                    wRigaCSV = wRigaCSV & Traduci("Cod.") & ";"
                    wRigaCSV = wRigaCSV & Traduci("Cliente/Forn.") & ";"
                    wRigaCSV = wRigaCSV & Traduci("Cod.Articolo") & ";"
                    wRigaCSV = wRigaCSV & Traduci("Articolo") & ";"
                Case Else
                    wRigaCSV = wRigaCSV & Traduci("Cod.Articolo") & ";"
                    wRigaCSV = wRigaCSV & Traduci("Articolo") & ";"
                    wRigaCSV = wRigaCSV & Traduci("Cod.") & ";"
                    wRigaCSV = wRigaCSV & Traduci("Cliente/Forn.") & ";"
            End Select
            wRigaCSV = wRigaCSV & Traduci("Qta P1") & ";"
            wRigaCSV = wRigaCSV & Traduci("Valore P1") & ";"
            wRigaCSV = wRigaCSV & Traduci("Qta P2") & ";"
            wRigaCSV = wRigaCSV & Traduci("Valore P2") & ";"
            wRigaCSV = wRigaCSV & Traduci("Scost.Qta") & ";"
            ' The empty cells after Scost.Qta and Scost.Valore sit over the percentage fields, so
            ' the header has the same 13 columns as each generated row.
            wRigaCSV = wRigaCSV & ";"
            wRigaCSV = wRigaCSV & Traduci("Scost.Valore") & ";"
            wRigaCSV = wRigaCSV & ";"
            ListaRighe.Add(wRigaCSV)
            '
            wRigaCSV = ""
            ' The five leading empty cells push the period labels over the quantity/value columns.
            ' P2 is the P1 range shifted back one year.
            wRigaCSV = wRigaCSV + ";;;;;" + "P1=" + Conv(DaData, VariantType.String) + "-" + Conv(AData, VariantType.String) + ";;"
            wRigaCSV = wRigaCSV + "P2=" + Conv(DaData.AddYears(-1), VariantType.String) + "-" + Conv(AData.AddYears(-1), VariantType.String) + ";;"
            ListaRighe.Add(wRigaCSV)
            ListaRighe.Add("")

            ' Both accumulators start with Cod1 = "?" as a sentinel, so the first row does not
            ' emit an empty subtotal.
            k_ART = New Documenti_Statistiche_3Liv
            k_ART.SetDefault()
            k_ART.Cod1 = "?"
            '
            k_CA = New Documenti_Statistiche_3Liv
            k_CA.SetDefault()
            k_CA.Cod1 = "?"

            For Each wRiga In cRigheCompattate
                Try

                    ' Control break. The inner level (Cod1+Cod2) is closed before the outer level
                    ' (Cod1), so its subtotal is printed first. A change of Cod1 always also
                    ' triggers this level.
                    If Conv(wRiga.Cod1, VariantType.String) <> Conv(k_CA.Cod1, VariantType.String) _
                            Or Conv(wRiga.Cod2, VariantType.String) <> Conv(k_CA.Cod2, VariantType.String) Then
                        If k_CA.Cod1 <> "?" Then
                            wRigaCSV = Statistiche_3Livelli_CreaFile_GeneraRiga(k_CA, "2")
                            ListaRighe.Add(wRigaCSV)
                            ListaRighe.Add("")
                        End If
                        k_CA.SetDefault()
                        k_CA.Cod1 = Conv(wRiga.Cod1, VariantType.String)
                        k_CA.Cod2 = Conv(wRiga.Cod2, VariantType.String)
                        k_CA.Desc2 = Conv(wRiga.Desc2, VariantType.String)
                    End If

                    If Conv(wRiga.Cod1, VariantType.String) <> Conv(k_ART.Cod1, VariantType.String) Then
                        If k_ART.Cod1 <> "?" Then
                            wRigaCSV = Statistiche_3Livelli_CreaFile_GeneraRiga(k_ART, "1")
                            ListaRighe.Add(wRigaCSV)
                            ListaRighe.Add("")
                        End If
                        k_ART.SetDefault()
                        k_ART.Cod1 = Conv(wRiga.Cod1, VariantType.String)
                    End If

                    wRigaCSV = Statistiche_3Livelli_CreaFile_GeneraRiga(wRiga, "99")
                    ListaRighe.Add(wRigaCSV)

                    ' Each detail row is added to both levels only after its own line has been
                    ' written, so every subtotal covers exactly the rows printed above it.
                    k_ART.QtaAA = k_ART.QtaAA + Conv(wRiga.QtaAA, VariantType.Double)
                    k_ART.ImpoAA = k_ART.ImpoAA + Conv(wRiga.ImpoAA, VariantType.Double)
                    k_ART.QtaAP = k_ART.QtaAP + Conv(wRiga.QtaAP, VariantType.Double)
                    k_ART.ImpoAP = k_ART.ImpoAP + Conv(wRiga.ImpoAP, VariantType.Double)
                    k_CA.QtaAA = k_CA.QtaAA + Conv(wRiga.QtaAA, VariantType.Double)
                    k_CA.ImpoAA = k_CA.ImpoAA + Conv(wRiga.ImpoAA, VariantType.Double)
                    k_CA.QtaAP = k_CA.QtaAP + Conv(wRiga.QtaAP, VariantType.Double)
                    k_CA.ImpoAP = k_CA.ImpoAP + Conv(wRiga.ImpoAP, VariantType.Double)

                Catch ex As Exception
                    ' A row that throws is skipped, and the loop continues with the next row.
                    Dim errY As String = ""
                End Try
            Next
            ' Closes the last open groups. With no input rows both accumulators still hold "?", so
            ' GeneraRiga returns "" and only blank lines are added.
            wRigaCSV = Statistiche_3Livelli_CreaFile_GeneraRiga(k_CA, "2")
            ListaRighe.Add(wRigaCSV)
            ListaRighe.Add("")

            wRigaCSV = Statistiche_3Livelli_CreaFile_GeneraRiga(k_ART, "1")
            ListaRighe.Add(wRigaCSV)
            ListaRighe.Add("")
            '
            If NomeFile = "STAMPA" Then
                Statistiche_3Livelli_CreaFile_Stampa(ListaRighe, GroupByPlus)
            Else
                IOWriteTextFile(NomeFile, ListaRighe, False)
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds one 13-field CSV line. Type "1" or "2" turns the row into a subtotal by overwriting
    ''' Cod3 and Desc3 on the object passed in. Any other type, such as "99", writes the row as it
    ''' is.
    ''' </summary>
    Private Function Statistiche_3Livelli_CreaFile_GeneraRiga(wRigaStat As Documenti_Statistiche_3Liv, sTipoTotale As String) As String
        'se =1 totale di art se=2 di cli/forn
        Dim k As String = ""
        If Conv(wRigaStat.Cod1, VariantType.String) = "?" Then Return k
        '
        If sTipoTotale = "1" Then
            wRigaStat.Cod3 = "TOTALI"
            wRigaStat.Desc3 = "============"
        End If
        If sTipoTotale = "2" Then
            wRigaStat.Cod3 = "TOTALI"
            wRigaStat.Desc3 = "------------"
        End If
        '
        Try
            k = k + Conv(wRigaStat.Cod1, VariantType.String) + ";"
            k = k + Conv(wRigaStat.Cod2, VariantType.String) + ";"
            k = k + Conv(wRigaStat.Desc2, VariantType.String) + ";"
            k = k + Conv(wRigaStat.Cod3, VariantType.String) + ";"
            k = k + Conv(wRigaStat.Desc3, VariantType.String) + ";"

            k = k & ConvNSFormat(wRigaStat.QtaAA) & ";"
            k = k & ConvNSFormat(wRigaStat.ImpoAA) & ";"
            k = k & ConvNSFormat(wRigaStat.QtaAP) & ";"
            k = k & ConvNSFormat(wRigaStat.ImpoAP) & ";"
            '
            Dim DiffQ As Double = Conv(wRigaStat.QtaAA, VariantType.Double) - Conv(wRigaStat.QtaAP, VariantType.Double)
            Dim DiffV As Double = Conv(wRigaStat.ImpoAA, VariantType.Double) - Conv(wRigaStat.ImpoAP, VariantType.Double)
            Dim PercQ As Double = 0
            Dim PercV As Single = 0
            Try
                If Conv(wRigaStat.QtaAP, VariantType.Double) <> 0 Then
                    PercQ = Arrotonda((Conv(DiffQ, VariantType.Double) / Conv(wRigaStat.QtaAP, VariantType.Double)) * 100, 0.02)
                End If
                If Conv(wRigaStat.ImpoAP, VariantType.Double) <> 0 Then
                    PercV = Arrotonda((Conv(DiffV, VariantType.Double) / Conv(wRigaStat.ImpoAP, VariantType.Double)) * 100, 0.02)
                End If
            Catch ex As Exception
            End Try
            k = k & ConvNSFormat(DiffQ) & ";"
            k = k & ConvNSFormat(PercQ) & "%;"
            k = k & ConvNSFormat(DiffV) & ";"
            k = k & ConvNSFormat(PercV) & "%;"

        Catch ex As Exception
        End Try
        Return k
    End Function

    ''' <summary>
    ''' If no printer object is obtained, nothing is printed. The final print call runs even when
    ''' row building fails partway.
    ''' </summary>
    Sub Statistiche_3Livelli_CreaFile_Stampa(AL As ArrayList, GroupByPlus As String, Optional PDF As Boolean = False)
        '
        Dim PPR_o = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Printer, PDF)
        If PPR_o Is Nothing Then Exit Sub
        PPR_o.PDoc.DocumentName = "Statistiche 3 Livelli"
        '
        Try
            Dim wRiga As String
            Dim i As Integer
            '
            wRiga = Statistiche_3Livelli_CreaFile_CreaRigaStampa(AL(0), GroupByPlus)
            PPR_o.AddRow(wRiga, ClsB_Base.Printer.TypeOfRow.Bold)

            ' The period line is printed as it is, with the separators replaced by spaces, rather
            ' than split into columns.
            wRiga = AL(1)
            wRiga = wRiga.Replace(";", " ")
            PPR_o.AddRow(wRiga, ClsB_Base.Printer.TypeOfRow.Bold)

            ' Starts at 3 to skip the blank line at index 2. Later blank lines in the list become
            ' empty printed rows.
            For i = 3 To AL.Count - 1
                wRiga = Statistiche_3Livelli_CreaFile_CreaRigaStampa(AL(i), GroupByPlus)
                PPR_o.AddRow(wRiga)
            Next
        Catch ex As Exception
            ErroreGestito(NomePagina, "Stampa Registro Bio", , "Errore durante stampa")
        End Try
        '
        Stampa_DbClassEseguiStampa(PPR_o, PDF)
    End Sub

    ''' <summary>
    ''' Converts one CSV line into a fixed-width print line. An empty input gives an empty result.
    ''' </summary>
    Public Function Statistiche_3Livelli_CreaFile_CreaRigaStampa(RigaCSV As String, GroupByPlus As String) As String
        '
        Dim mRigaStampa As String = ""
        Try
            If RigaCSV = "" Then Return mRigaStampa
            '
            Dim vInt(13) As String
            For i = 1 To 13
                vInt(i) = CampoMemoRigaColonna(RigaCSV, 1, i, ";")
            Next
            '
            Dim s(13) As Integer
            s(1) = 20
            s(2) = 6
            s(3) = 15
            s(4) = 14
            s(5) = 15
            ' "AC" swaps the widths of fields 2 and 4 to suit the other column order. The total
            ' width is 130 characters in either layout.
            If GroupByPlus = "AC" Then
                s(2) = 14
                s(3) = 15
                s(4) = 6
                s(5) = 15
            End If
            s(6) = 7
            s(7) = 13
            s(8) = 7
            s(9) = 13
            s(10) = 7
            ' A width of 0 drops the field. These are the two percentage fields, so the printout
            ' shows only the absolute differences.
            s(11) = 0
            s(12) = 13
            s(13) = 0
            '
            mRigaStampa = ""
            Dim c As String
            For i = 1 To 13
                If s(i) > 0 Then
                    c = vInt(i)
                    ' Field 3 is first cut to one character less than its width and then padded
                    ' back to full width, which leaves at least one space before field 4.
                    If i = 3 Then
                        c = ConvSSFixedLength(c, s(i) - 1, False)
                    End If
                    ' Fields 6 to 13 are the numeric ones, and they are right-aligned within their
                    ' widths.
                    If i > 5 Then
                        c = StringAlignToDX(c, s(i))
                    End If
                    mRigaStampa = mRigaStampa & ConvSSFixedLength(c, s(i), False)
                End If
            Next
        Catch ex As Exception
        End Try
        Return mRigaStampa
    End Function
#End Region

End Class
