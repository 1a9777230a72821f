' Builds the print layout for a record and turns its values into printable text. Field descriptors
' live in two keyed collections: PrintListField for header fields and PrintListField_Detail for
' detail rows. Print_FindInsertModuleCollection fetches a descriptor or creates a default one, and
' SetPrintFieldValue and the load routines change it and write it back by removing and re-adding
' it under the same key. Print_LoadModuleCollection also appends each field name to
' PrintListField_FieldNameOrderByPriority, which Print_LoadModuleCollection_DefaultValue_DBClass
' walks to place every field that still has no position. At print time, Print_PreparaCampo
' resolves a field name to a value and formats it by its runtime type.
Partial Public Class DBClass

    Protected Function Print_PreparaCampo(ByVal PrintField As DbClass_Module_Struct, Optional ByVal Pagina As Integer = 0, Optional ByVal ISDETAIL As Boolean = False, Optional ByVal DecimaliVisualizzati As Integer = 2) As String
        Dim NomeC As String
        Dim Valore
        Dim tmp As String
        Try
            NomeC = PrintField.FieldName
            'nel caso punti servizio fa rif a alle var 1.2.3.percivar solo x iva
            If Mid(NomeC, Len(NomeC) - 2, 1) = "(" And Mid(NomeC, Len(NomeC), 1) = ")" Then
                NomeC = Mid(NomeC, 1, Len(NomeC) - 3)
            End If
            Valore = ""

            ' The text after "CONST." is printed literally. A field described as LOGO prints it
            ' only when the text matches COMPANY_LOGO, ignoring case.
            If Left(NomeC, 6) = "CONST." Then
                Valore = Mid(NomeC, 7)
                If UCase(PrintField.DescFieldName) = "LOGO" And UCase(Valore) <> UCase(COMPANY_LOGO) Then
                    Valore = ""
                End If
            ElseIf Left(NomeC, 16) = "COLL.DETAILSPACE" Then
                Valore = ""
            ElseIf Left(NomeC, 8) = "VAR.PAGE" Then
                Valore = Pagina
                If NomeC = "" Then
                    NomeC = "Pag."
                End If
            ElseIf Left(NomeC, 8) = "VAR.DATE" Then
                Valore = Now

            ElseIf Left(NomeC, 11) = "VAR.COMPANY" Then
                Valore = COMPANY_NAME

            ElseIf Left(NomeC, 5) = "COLL." Then
                Try
                    If ISDETAIL Then
                        Valore = PrintCollectionValue_Detail.Item(Mid(NomeC, 6))
                    Else
                        Valore = PrintCollectionValue.Item(Mid(NomeC, 6))
                    End If
                Catch ex As Exception
                    Valore = "?" & NomeC & " non esiste"
                End Try


            Else
                ' Any other name is used whole as the key into the same value collections.
                Try

                    If ISDETAIL Then
                        Valore = PrintCollectionValue_Detail.Item(NomeC)
                    Else
                        Valore = PrintCollectionValue.Item(NomeC)
                    End If
                Catch ex As Exception
                    Valore = "?" & NomeC & " non esiste"
                End Try


            End If
            ' The raw value is kept in Print_PreparaCampo_Valore before formatting, and the
            ' function's result is the formatted text.
            Print_PreparaCampo_Valore = Valore
            tmp = ""
            ' Formatting is chosen by the runtime type name of the value found above.
            Select Case Valore.GetType.ToString()
                Case "System.Long", "System.Integer", "System.Int16", "System.Int32", "System.Int64"
                    Dim FormattaISMILE As Boolean = False
                    If PrintField.Length <= 6 Then
                        FormattaISMILE = False
                    End If

                    ' Integer values are formatted with no decimals in a width of
                    ' PrintField.Length. ViewZero is passed through to ConvNSFormat.
                    tmp = ConvNSFormat(Valore, 0, PrintField.Length, FormattaISMILE, PrintField.ViewZero, False, False)

                Case "System.Single", "System.Double", "System.Decimal", "System.Currency"
                    ' Non-integer numbers use DecimaliVisualizzati decimals, which is 2 unless the
                    ' caller passes another count.
                    tmp = ConvNSFormat(Valore, DecimaliVisualizzati, PrintField.Length, True, PrintField.ViewZero, False, False)
                    Try
                        Dim IsPercent As Boolean = False
                        Dim Ultimi4 As String
                        Dim Ultimi8 As String
                        ' Names ending in _SC1, _SC2, _SC3 or _PERCIVA are printed as percentages.
                        Ultimi4 = Right(UCase(NomeC), 4)
                        If Ultimi4 = "_SC1" Or Ultimi4 = "_SC2" Or Ultimi4 = "_SC3" Then
                            IsPercent = True
                        End If
                        Ultimi8 = Right(UCase(NomeC), 8)
                        If Ultimi8 = "_PERCIVA" Then
                            IsPercent = True
                        End If

                        If IsPercent Then
                            ' A zero percentage keeps the plain format above. A nonzero one is
                            ' reformatted one character narrower to make room for "%". Fields with
                            ' Length 0 are left unchanged.
                            If Conv(Valore, VariantType.Single, "") <> 0 Then
                                If PrintField.Length > 0 Then
                                    tmp = ConvNSFormat(Valore, DecimaliVisualizzati, PrintField.Length - 1, True, PrintField.ViewZero, False, False) & "%"
                                    ' A ",00" decimal part is dropped, so a formatted "22,00%"
                                    ' prints as "22%".
                                    tmp = tmp.Replace(",00", "")
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Case "System.Boolean"
                    ' Booleans print as SI or NO.
                    If Valore Then
                        tmp = "SI"
                    Else
                        tmp = "NO"
                    End If
                Case "System.DateTime"
                    'è una data
                    Dim tmpDATA As Date
                    tmpDATA = Conv(Valore, VariantType.Date, "")
                    ' A date in 1901 or earlier counts as no date. Such a value prints only when
                    ' it carries a nonzero hour or minute.
                    If tmpDATA.Date.Year > 1901 Then
                        'è una data effettiva
                        If InStr(NomeC, "INIZIOTRASP") > 0 And tmpDATA.Hour = 0 And tmpDATA.Minute = 0 Then
                            tmp = ""
                        Else
                            tmp = Conv(Valore, VariantType.String, "")
                            If Valore.GetType.IsEnum() Then
                                'è enum
                                tmp = Valore.ToString
                            End If
                        End If
                    Else
                        tmp = ""
                        If tmpDATA.Hour > 0 Or tmpDATA.Minute > 0 Then
                            tmp = Conv(Valore, VariantType.String, "")
                        End If
                    End If
                Case Else
                    'altro
                    tmp = Conv(Valore, VariantType.String, "")
                    If Valore.GetType.IsEnum() Then
                        'è enum
                        tmp = Valore.ToString
                    End If
            End Select
            Print_PreparaCampo = tmp

        Catch ex As Exception
            ' Any error is logged through Errore with the field name and gives an empty string, so
            ' one bad field does not stop the rest of the document.
            Dim ErrObj As New Errore
            ErrObj.UnExpectedError(ErrInt.Generic, "Stampa documento : Non stampato il campo " & NomeC, Nothing, True, False)
            Print_PreparaCampo = ""
        End Try



    End Function

    ''' <summary>
    ''' This overridable hook returns the descriptor unchanged by default.
    ''' </summary>
    Protected Overridable Function Print_StampaCampo_ModificaPrintField(ByVal PrintField As DbClass_Module_Struct) As DbClass_Module_Struct
        Return PrintField
    End Function

    ''' <summary>
    ''' Raises the line height to a minimum that depends on the font size. Later thresholds win, so
    ''' font 18 with height 0.3 gives 0.5. A spacing strictly between 1 and 4 then multiplies the
    ''' height, so 0.5 × 1.5 is 0.75, passed through Arrotonda. Any other spacing leaves the height
    ''' as it is.
    ''' </summary>
    Function Print_AltezzaInterlinea(ByVal wHAttuale As Single, ByVal wFontSize As Single, Optional ByVal wInterlinea As Single = 1) As Single
        Dim tmp As Single
        tmp = wHAttuale
        If wFontSize >= 12 And wHAttuale < 0.4 Then
            tmp = 0.4
        End If
        If wFontSize >= 16 And wHAttuale < 0.5 Then
            tmp = 0.5
        End If
        If wFontSize >= 20 And wHAttuale < 0.6 Then
            tmp = 0.6
        End If
        If wFontSize >= 28 And wHAttuale < 0.7 Then
            tmp = 0.7
        End If
        If wInterlinea > 1 And wInterlinea < 4 Then
            tmp = Arrotonda((tmp * wInterlinea))
        End If
        Print_AltezzaInterlinea = tmp
    End Function

    ''' <summary>
    ''' Errors during the search are swallowed and the code falls through to inserting a new entry.
    ''' </summary>
    Protected Function Print_FindInsertModuleCollection(ByVal FIELDNAME As String, Optional ByVal IsTableDetail As Boolean = False) As DbClass_Module_Struct
        Dim CM As DbClass_Module_Struct
        Dim tmp As DbClass_Module_Struct
        Try
            If IsTableDetail = True Then

                For Each tmp In PrintListField_Detail
                    If tmp.FieldName = FIELDNAME Then
                        ' The entry is returned by key, which relies on each key being the same as
                        ' the descriptor's FieldName.
                        Print_FindInsertModuleCollection = PrintListField_Detail.Item(FIELDNAME)
                        Exit Function
                    End If
                Next
            Else
                For Each tmp In PrintListField
                    If tmp.FieldName = FIELDNAME Then
                        Print_FindInsertModuleCollection = PrintListField.Item(FIELDNAME)
                        Exit Function
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Try


            ' A new field starts as bold Arial text with no position, Length 0, one line and an
            ' 8-point Arial header.
            With CM
                .FieldName = FIELDNAME
                .DescFieldName = ""
                .Type = DbClass_Module_Struct_Type.Text
                .Page = 0
                .POSX_IN = 0
                .POSY_IN = 0
                .POSX_END = 0
                .POSY_END = 0
                .Length = 0
                .Lines = 1
                .Interlinea = 1
                .PrintLine = True
                .Bold = True
                .FontName = "Arial"
                .FontSize = 0
                .PrintHeader = True
                .Header_Bold = False
                .Header_FontName = "Arial"
                .Header_FontSize = 8
                .Header_Color = ""
                .Color = ""
                .ViewZero = True


                If IsTableDetail = True Then
                    PrintListField_Detail.Add(CM, FIELDNAME)

                    Print_FindInsertModuleCollection = PrintListField_Detail.Item(FIELDNAME)

                Else

                    PrintListField.Add(CM, FIELDNAME)

                    Print_FindInsertModuleCollection = PrintListField.Item(FIELDNAME)

                End If

            End With
        Catch ex As Exception
            ' If the insert fails, the caller receives Nothing.
            Print_FindInsertModuleCollection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Registers a header field only when a description is given. It sets the description and
    ''' maximum length, then appends the name to the priority array, whose index 0 the layout loop
    ''' never reads. If the array is not yet dimensioned, UBound fails and the handler skips the
    ''' field silently.
    ''' </summary>
    Private Sub Print_LoadModuleCollection(ByVal FIELDNAME As String, Optional ByVal Description As String = "", Optional ByVal MaxLen As Integer = 32000)
        Dim tmp As DbClass_Module_Struct
        Dim tmpstring As String

        Try


            If Description <> "" Then

                tmp = Print_FindInsertModuleCollection(FIELDNAME)

                tmp.DescFieldName = Description
                tmp.Length = MaxLen

                PrintListField.Remove(FIELDNAME)

                PrintListField.Add(tmp, FIELDNAME)
                Dim NuovoIndice As Integer = UBound(PrintListField_FieldNameOrderByPriority) + 1

                ReDim Preserve PrintListField_FieldNameOrderByPriority(NuovoIndice)
                PrintListField_FieldNameOrderByPriority(NuovoIndice) = FIELDNAME

            End If
        Catch ex As Exception
            tmpstring = ""
        End Try
    End Sub
    ''' <summary>
    ''' Same as the header version, but it does not touch the priority array, so detail fields are
    ''' never auto-placed by the layout routine.
    ''' </summary>
    Private Sub Print_LoadModuleCollection_Detail(ByVal FIELDNAME As String, Optional ByVal Description As String = "", Optional ByVal MaxLen As Integer = 32000)
        Dim tmpstring As String
        Try
            Dim tmp As DbClass_Module_Struct

            If Description <> "" Then


                tmp = Print_FindInsertModuleCollection(FIELDNAME, True)
                tmp.DescFieldName = Description
                tmp.Length = MaxLen

                PrintListField_Detail.Remove(FIELDNAME)
                PrintListField_Detail.Add(tmp, FIELDNAME)

            End If
        Catch ex As Exception
            tmpstring = ""
        End Try
    End Sub
    ''' <summary>
    ''' By default, runs the automatic layout starting on page 1 at row 1.
    ''' </summary>
    Protected Overridable Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)
        Print_LoadModuleCollection_DefaultValue_DBClass(CM, NameOfPrint, 1, 1)
    End Sub

    Protected Overridable Sub Print_LoadModuleCollection_Detail_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)
    End Sub

    ''' <summary>
    ''' Fields every print but labels carries: date, company and page, placed where they have no
    ''' position yet.
    ''' </summary>
    Protected Sub Print_LoadModuleCollection_Common(ByVal CM As DbClass_Module)
        Dim PrintField As DbClass_Module_Struct
            ' Each of the three fields keeps its position if any coordinate is already set.
            ' Otherwise date, company and page go on one band from y 26.5 to 27.5, at x 1–5, 4–18
            ' and 18.5–19.5.
            PrintField = Print_FindInsertModuleCollection("VAR.DATE")
            If PrintField.POSX_IN > 0 Or PrintField.POSY_IN > 0 Or PrintField.POSX_END > 0 Or PrintField.POSY_END > 0 Then
            Else
                SetPrintFieldValue("VAR.DATE", 1, 26.5, 5, 27.5, 0, 1, 10, "Data", DbClass_Module_Struct_Type.Text, True, "Arial", 10, False, False)
            End If

            PrintField = Print_FindInsertModuleCollection("VAR.COMPANY")
            If PrintField.POSX_IN > 0 Or PrintField.POSY_IN > 0 Or PrintField.POSX_END > 0 Or PrintField.POSY_END > 0 Then
            Else
                SetPrintFieldValue("VAR.COMPANY", 4, 26.5, 18, 27.5, 0, 1, 50, "Azienda", DbClass_Module_Struct_Type.Text, True, "Arial", 10, False, False)
            End If

            PrintField = Print_FindInsertModuleCollection("VAR.PAGE")
            If PrintField.POSX_IN > 0 Or PrintField.POSY_IN > 0 Or PrintField.POSX_END > 0 Or PrintField.POSY_END > 0 Then
            Else
                SetPrintFieldValue("VAR.PAGE", 18.5, 26.5, 19.5, 27.5, 0, 1, 3, "Pag.", DbClass_Module_Struct_Type.Text, True, "Arial", 10, False)
            End If

    End Sub

    ''' <summary>
    ''' Detail fields every print carries: none by default, as Print_LoadModuleCollection_Detail_DefaultValue.
    ''' </summary>
    Protected Sub Print_LoadModuleCollection_Detail_Common(ByVal CM As DbClass_Module)
    End Sub

    ''' <summary>
    ''' Places header fields that have no coordinates, in priority order, left to right in rows 1
    ''' unit apart and 0.8 high. When CM reports FoundSettings, no field is placed automatically.
    ''' Print names starting with LABEL skip the date, company and page fields.
    ''' </summary>
    Protected Sub Print_LoadModuleCollection_DefaultValue_DBClass(ByVal CM As DbClass_Module, ByVal NameOfPrint As String, Optional ByVal Pagina As Integer = 1, Optional ByVal PY As Single = 1)
        Dim PrintField As DbClass_Module_Struct


        Dim PrinfFieldFound As Boolean = True
        If CM.FoundSettings Then
            PrinfFieldFound = False
        End If

        'intestazione
        If Mid(NameOfPrint, 1, 5) <> "LABEL" Then
            Print_LoadModuleCollection_Common(CM)
        End If
        Dim Ix As Integer
        Dim POSX_IN_1 As Single
        POSX_IN_1 = 1


        If PrinfFieldFound Then

            For Ix = 1 To UBound(PrintListField_FieldNameOrderByPriority)

                ' There is no handler here, so a name in the array that is missing from
                ' PrintListField raises to the caller.
                PrintField = PrintListField.Item(PrintListField_FieldNameOrderByPriority(Ix))
                If PrintField.POSX_IN > 0 Or PrintField.POSY_IN > 0 Or PrintField.POSX_END > 0 Or PrintField.POSY_END > 0 Then
                Else
                    Dim PX_LEN As Integer
                    Dim PX_LINES As Integer
                    Dim POSX_END_1 As Integer

                    PX_LEN = PrintField.Length
                    ' A length below 1 or above 100 is laid out as 100 characters.
                    If PrintField.Length < 1 Or PrintField.Length > 100 Then
                        PX_LEN = 100
                    End If
                    PX_LINES = 1
                    ' The end position is assigned to an Integer, so the sum is rounded to a whole
                    ' unit.
                    POSX_END_1 = POSX_IN_1 + (PX_LEN * Print_WidthStandardFont) + 0.6
                    ' A field that would pass x 15 is stretched to x 20, and its length is
                    ' recomputed to fit from its start. The next field then begins a new row.
                    If POSX_END_1 > 15 Then
                        POSX_END_1 = 20 'trova la massima area disponibile
                        PX_LEN = Int((POSX_END_1 - POSX_IN_1) / Print_WidthStandardFont) - 1
                    End If

                    SetPrintFieldValue(PrintField.FieldName, POSX_IN_1, PY, POSX_END_1, PY + 0.8, Pagina, PX_LINES, PX_LEN)
                    If POSX_END_1 > 15 Then
                        PY = PY + 1
                        POSX_IN_1 = 1
                    Else
                        POSX_IN_1 = POSX_END_1 + 0.2
                    End If
                    ' After row 25 the layout moves to the next page and starts again at row 1, x
                    ' 1.
                    If PY > 25 Then
                        Pagina = Pagina + 1
                        PY = 1
                        POSX_IN_1 = 1
                    End If

                End If

            Next
        End If

    End Sub
    Protected Sub SetPrintFieldValue_Line(ByVal NProg As Integer, ByVal PY As Single, ByVal POSX_IN As Single, ByVal POSX_END As Single)
        ' Draws a line as a free field named after 900 plus NProg, so NProg 5 gives
        ' "COLL.LIBERO_905". Its start and end Y are equal, so the box has no height.
        Dim stmp As String = ConvNSConZero((900 + NProg), 3)
        Dim CAMPOLIBERO As String = "COLL.LIBERO_" & stmp

        SetPrintFieldValue(CAMPOLIBERO, POSX_IN, PY, POSX_END, PY)
    End Sub
    ''' <summary>
    ''' Overwrites every setting of the field, so any optional argument left out resets that setting
    ''' to its default, for example Bold back to True. Length, description and colours are replaced
    ''' only when given. The description is first translated with Traduci.
    ''' </summary>
    Protected Sub SetPrintFieldValue(ByRef FieldName As String, ByVal POSX_IN As Single, ByVal POSY_IN As Single, ByVal POSX_END As Single, ByVal POSY_END As Single, Optional ByVal Page As Integer = 0, Optional ByVal Lines As Integer = 1, Optional ByVal Length As Integer = 0, Optional ByVal DescFieldName As String = "", Optional ByVal Type As DbClass_Module_Struct_Type = DbClass_Module_Struct_Type.Text, Optional ByVal Bold As Boolean = True, Optional ByVal FontName As String = "Arial", Optional ByVal FontSize As Integer = 0, Optional ByVal PrintLines As Boolean = True, Optional ByVal PrintHeader As Boolean = True, Optional ByVal Header_Bold As Boolean = False, Optional ByVal Header_FontName As String = "Arial", Optional ByVal Header_FontSize As Integer = 8, Optional ByVal IsTableDetail As Boolean = False, Optional ByVal ViewZero As Boolean = True, Optional ByVal Header_Color As String = "", Optional ByVal Color As String = "", Optional ByVal Interlinea As Single = 1)
        Dim PF As DbClass_Module_Struct

        PF = Print_FindInsertModuleCollection(FieldName, IsTableDetail)
        PF.POSX_IN = Conv(POSX_IN, VariantType.Single, "")
        PF.POSY_IN = Conv(POSY_IN, VariantType.Single, "")
        PF.POSX_END = POSX_END
        PF.POSY_END = POSY_END

        PF.Page = Page
        PF.Lines = Lines
        PF.Interlinea = Interlinea
        If Length > 0 Then
            PF.Length = Length
        End If

        If DescFieldName <> "" Then
            PF.DescFieldName = Traduci(DescFieldName, GlobalLanguage.Unknown, True, True, False)
        End If

        PF.Type = Type
        PF.Bold = Bold
        PF.FontName = FontName
        PF.FontSize = FontSize
        PF.Header_FontSize = Header_FontSize
        PF.PrintLine = PrintLines
        PF.PrintHeader = PrintHeader
        PF.Header_Bold = Header_Bold
        PF.Header_FontName = Header_FontName
        PF.Header_FontSize = Header_FontSize
        If Header_Color <> "" Then
            PF.Header_Color = Header_Color
        End If
        If Color <> "" Then
            PF.Color = Color
        End If
        PF.ViewZero = ViewZero
        ' The entry is written back by Remove then Add, which also moves it to the end of the
        ' collection's enumeration order.
        If IsTableDetail = True Then
            PrintListField_Detail.Remove(FieldName)
            PrintListField_Detail.Add(PF, FieldName)
        Else
            PrintListField.Remove(FieldName)
            PrintListField.Add(PF, FieldName)
        End If
    End Sub
End Class
