''' <summary>
''' Reads a fixed-column layout file and uses it to extract field values from a multi-line text
''' buffer. CaricaCombo lists the provenance codes found in the layout for a prefix. Carica turns
''' the matching detail lines into a field array and also sets the RIGHETEST and RIGHEDETT counts.
''' Leggi then fills each field's VALORE from the buffer, one buffer line at a time. The array from
''' Carica starts at index 1, and Leggi relies on this by looping from 1 to UBound.
''' </summary>
Public Class ConfAcq
    '******************************
    '*   LETTURA SUL LAYOUT STANDARD
    '*****************************
    Public RIGHETEST As Integer = 0
    ''' <summary>
    ''' Header and detail line counts. Carica sets them from the N.RIGHE lines, and they keep their
    ''' last value when a later call finds no such line.
    ''' </summary>
    Public RIGHEDETT As Integer = 0
    ''' <summary>
    ''' Adds the 8-character code at columns 4-11 of each layout line whose first two characters
    ''' equal PREFISSO. A code is skipped only when it equals the one just added, so repeats that
    ''' are not next to each other are added again.
    ''' </summary>
    Public Sub CaricaCombo(ByVal PREFISSO As String, ByVal nomeFile As String, ByVal COMBO As Object)
        Dim ProvUic As String = ""
        COMBO.Items.Clear()

        ' Any exception is swallowed, so the combo may end up empty or only partly filled.
        Try
            ' A missing file leaves the combo empty, because it was cleared above.
            If IOExist(nomeFile) = False Then
                Exit Sub
            End If

            Dim riga As String
            Dim LineeLayout() As String = Nothing
            LineeLayout = IOReadTextFile(nomeFile, False)
            For Each riga In LineeLayout
                If Mid(riga, 1, 2) = PREFISSO Then
                    If ProvUic <> Mid(riga, 4, 8) Then
                        COMBO.Items.Add(Mid(riga, 4, 8))
                        ProvUic = Mid(riga, 4, 8)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only lines with both the given prefix (columns 1-2) and provenance (columns 4-11) are read.
    ''' Column 14 marks a line as header (T) or detail (D).
    ''' </summary>
    Function Carica(ByVal PREFISSO As String, ByVal PROVENIENZA As String, ByVal nomeFile As String) As GBL_ConfAcq()
        ' Element 0 is never filled. Entries are added from index 1, so a layout with no detail
        ' fields returns a one-element array.
        Dim WT_ConfAcq(0) As GBL_ConfAcq
        Dim i As Integer = 0
        Dim RIGA As String = ""
        Dim LineeLayout() As String

        LineeLayout = IOReadTextFile(nomeFile, False)
        For Each RIGA In LineeLayout

            If Conv(Mid(RIGA, 1, 2), VariantType.String, "") = Conv(PREFISSO, VariantType.String, "") And Conv(Mid(RIGA, 4, 8), VariantType.String, "") = Conv(PROVENIENZA, VariantType.String, "") Then
                '*********************************
                ' LETTURA DEL LAYOUT TESTATA
                '*********************************
                If Mid(RIGA, 14, 1) = "T" Then
                    If Mid(RIGA, 31, 20) = "N.RIGHE" Then
                        RIGHETEST = Conv(Mid(RIGA, 16, 2), VariantType.Integer, "")
                    End If
                End If

                If Mid(RIGA, 14, 1) = "D" Then
                    If Mid(RIGA, 31, 20) = "N.RIGHE" Then
                        RIGHEDETT = Conv(Mid(RIGA, 16, 2), VariantType.Integer, "")
                    Else

                        ' Field columns: 16-17 buffer line, 19-23 start position, 25-30 length,
                        ' 31-50 name, 51 marker. The marker "=" makes the text from column 52 a
                        ' fixed value, and "*" makes it a special function.
                        i = i + 1
                        ReDim Preserve WT_ConfAcq(i)
                        WT_ConfAcq(i).NOMECAMPO = Mid(RIGA, 31, 20)
                        WT_ConfAcq(i).Linea = Conv(Mid(RIGA, 16, 2), VariantType.Integer, "")
                        WT_ConfAcq(i).DaPos = Conv(Mid(RIGA, 19, 5), VariantType.Integer, "")
                        WT_ConfAcq(i).NCar = Conv(Mid(RIGA, 25, 6), VariantType.Integer, "")
                        If Mid(RIGA, 51, 1) = "=" Then
                            WT_ConfAcq(i).ValoreFisso = Mid(RIGA, 52)
                        Else
                            WT_ConfAcq(i).ValoreFisso = Nothing
                        End If

                        If Mid(RIGA, 51, 1) = "*" Then
                            WT_ConfAcq(i).FunzSpeciali = Mid(RIGA, 52)
                        Else
                            WT_ConfAcq(i).FunzSpeciali = ""
                        End If
                        WT_ConfAcq(i).VALORE = Nothing

                    End If
                End If

            End If

        Next
        Return WT_ConfAcq
    End Function
    ''' <summary>
    ''' Fields run in array order within each buffer line. The special function is applied after the
    ''' raw value is set, so it transforms the value just read.
    ''' </summary>
    Public Sub Leggi(ByVal sBuffer As String, ByVal NRIGHE As Integer, ByRef WT_ConfAcq() As GBL_ConfAcq)

        Dim Ci As Integer
        Dim Ck As Integer

        For Ci = 1 To NRIGHE
            Dim sStringa As String = RigaCampoMemo(sBuffer, Ci)

            For Ck = 1 To UBound(WT_ConfAcq)
                If WT_ConfAcq(Ck).Linea = Ci Then
                    ' When DaPos is 0, the field takes its fixed value instead of a slice of the
                    ' line.
                    If WT_ConfAcq(Ck).DaPos <> 0 Then
                        WT_ConfAcq(Ck).VALORE = Mid(sStringa, WT_ConfAcq(Ck).DaPos, WT_ConfAcq(Ck).NCar)
                    Else
                        If IsNothing(WT_ConfAcq(Ck).ValoreFisso) = False Then
                            WT_ConfAcq(Ck).VALORE = WT_ConfAcq(Ck).ValoreFisso
                        Else
                            WT_ConfAcq(Ck).VALORE = Nothing
                        End If
                    End If
                End If
                If WT_ConfAcq(Ck).Linea = Ci AndAlso WT_ConfAcq(Ck).FunzSpeciali <> "" Then
                    ' The first four characters select the function, and its argument starts at
                    ' the sixth character. For example, with "NDIV 100" a value of "1250" becomes
                    ' 1250 / 100 = 12.5, stored back as a string.
                    Select Case Left(WT_ConfAcq(Ck).FunzSpeciali, 4)
                        Case "PREF"
                            WT_ConfAcq(Ck).VALORE = Conv(Mid(WT_ConfAcq(Ck).FunzSpeciali, 6), VariantType.String, "") + Conv(WT_ConfAcq(Ck).VALORE, VariantType.String, "")
                        Case "SUFF"
                            WT_ConfAcq(Ck).VALORE = Conv(WT_ConfAcq(Ck).VALORE, VariantType.String, "") + Conv(Mid(WT_ConfAcq(Ck).FunzSpeciali, 6), VariantType.String, "")
                        Case "NDIV"
                            WT_ConfAcq(Ck).VALORE = Conv(Conv(WT_ConfAcq(Ck).VALORE, VariantType.Double, "") / Conv(Mid(WT_ConfAcq(Ck).FunzSpeciali, 6), VariantType.Double, ""), VariantType.String, "")
                        Case "DATA"

                            ' Any DATA format not listed below leaves VALORE unchanged.
                            Select Case Mid(Conv(WT_ConfAcq(Ck).FunzSpeciali, VariantType.String, ""), 6)
                                Case "AAAAMMGG"
                                    WT_ConfAcq(Ck).VALORE = Conv(ConvAAAAMMGG_D(Conv(WT_ConfAcq(Ck).VALORE, VariantType.String, "")), VariantType.String, "")
                                Case "AAMMGG"
                                    WT_ConfAcq(Ck).VALORE = Conv(ConvAAMMGG_D(Conv(WT_ConfAcq(Ck).VALORE, VariantType.String, "")), VariantType.String, "")
                                Case "GGMMAAAA"
                                    WT_ConfAcq(Ck).VALORE = Conv(ConvGGMMAAAA_D(Conv(WT_ConfAcq(Ck).VALORE, VariantType.String, "")), VariantType.String, "")
                                Case "GGMMAA"
                                    WT_ConfAcq(Ck).VALORE = Conv(ConvGGMMAA_D(Conv(WT_ConfAcq(Ck).VALORE, VariantType.String, "")), VariantType.String, "")
                            End Select
                    End Select
                End If
            Next

        Next
    End Sub

End Class
