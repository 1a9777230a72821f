' Turns the rows of a customer or supplier order into fixed-width text lines for printing.
' Print_LoadDetailsPrintLine first sorts the configured detail fields by column position. Then,
' for each order row, it formats every field to its column width, joins the columns into one line
' in Print_DetailLine, and appends extra lines for a wrapped description. Print_DetailLine,
' Print_Image and Print_Image_Text are cleared at the start and filled as the rows are read, with
' the two image lists kept index-aligned. Print_LoadDetailsPrintLine_NoteTestata is called with
' "PRIMA" before the rows and with "DOPO" after them.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Environment
Imports System.Windows.Forms
Imports System.Math
Imports System.Web.HttpContext
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.FileData

Partial Public Class OrdineClienti : Inherits Documenti

    ''' <summary>
    ''' The result goes into the class collections and nothing is returned. NameOfPrint only matters
    ''' when CMD is Nothing, where it names the new module; the two NOT_USED parameters are not read
    ''' in this body.
    ''' </summary>
    Protected Overrides Sub Print_LoadDetailsPrintLine(Optional ByVal NameOfPrint As String = "Base", Optional ByVal CMD As DBClass_Module = Nothing, Optional ByVal NOT_USED As String = "", Optional ByVal NOT_USED2 As Collection = Nothing)
        ' RecEnd_Data receives the detail fields in ascending POSX_IN order, at most one per
        ' position, so columns are later processed left to right.
        Dim RecEnd_Data As New Collection
        Dim RecEnd_IsUsed As Boolean
        Dim RecEnd_Mod As DBClass_Module_Struct
        Dim RecEnd_Index As Integer = 0
        Dim RecEnd_FieldCountMAX As Integer
        '
        Dim DisplayString As String
        '
        Dim r As DBClass_Module_Struct
        '
        Dim Riga As OrdiniCliente_Riga
        '
        Dim Righe_Prodotti_CodCliFor As Collection
        '
        Dim Immagini_Prodotti_Add As Collection
        '
        RecEnd_Index = 1
        ' Scans positions 1, 2, 3 and so on, taking the first field found at each. An empty
        ' position is skipped while the index has not passed the highest POSX_IN seen; the loop
        ' ends at the first empty position beyond it, or after 100. Example: fields at 1, 3 and 5
        ' give index 1 (taken), 2 (empty, max 5, go on), 3, 4, 5, then 6 is empty and above 5, so
        ' the order is 1, 3, 5.
        Do
            RecEnd_IsUsed = False
            RecEnd_FieldCountMAX = 0
            For Each RecEnd_Mod In PrintListField_Detail
                Try
                    If RecEnd_Mod.POSX_IN = RecEnd_Index Then
                        RecEnd_Data.Add(RecEnd_Mod)
                        RecEnd_IsUsed = True
                        ' Exit For means a second field with the same POSX_IN is never added.
                        Exit For
                    Else
                        ' The maximum is only complete on passes with no match, and those are the
                        ' only passes where it is tested to end the loop.
                        If RecEnd_Mod.POSX_IN > RecEnd_FieldCountMAX Then RecEnd_FieldCountMAX = RecEnd_Mod.POSX_IN
                    End If
                Catch ex As Exception
                End Try
            Next
            If RecEnd_Index > RecEnd_FieldCountMAX Then
                If RecEnd_IsUsed = False Then Exit Do
            End If
            RecEnd_Index = RecEnd_Index + 1
            If RecEnd_Index > 100 Then Exit Do
        Loop
        '
        If CMD Is Nothing Then
            ' The fallback module is named from the runtime type of this object plus the print
            ' name and "_DETAIL".
            CMD = New DBClass_Module(Me.GetType.ToString, NameOfPrint & "_DETAIL")
        End If
        '
        CurrentTableDatails = Table_Details_Righe
        '
        ClearCollection(Print_DetailLine)
        '
        Call Print_LoadDetailsPrintLine_NoteTestata("PRIMA")
        '
        Righe_Prodotti_CodCliFor = New Collection
        ClearCollection(Righe_Prodotti_CodCliFor)
        '
        If Gea.GetGBL_ASSOCIA_CODICI_CLIFOR = True Then
            Dim l As New ArrayList
            l.Clear()
            For Each Riga In OrdiniCliente_Righe
                Dim xArt As String
                xArt = Conv(Riga.Prodotto.Art, VariantType.String, "")
                If xArt <> "" Then l.Add(xArt)
            Next
            Righe_Prodotti_CodCliFor = Gea.GetLista_CodiceCliFor(CliForFat, l)
        End If
        '
        Immagini_Prodotti_Add = New Collection
        ' Holds the article codes whose image was already handled, so each article's image is
        ' attached once per document.
        ClearCollection(Immagini_Prodotti_Add)
        '
        ClearCollection(Print_Image)
        ClearCollection(Print_Image_Text)

        ' Each row yields one main line plus one line per extra description line.
        ' PrintCollectionValue_Detail is cleared before TrattaDettagliListaCampi runs for the row
        ' and is read below for DETAIL.DO_ESENZ.
        For Each Riga In OrdiniCliente_Righe
            '
            ClearCollection(PrintCollectionValue_Detail)
            '
            Call TrattaDettagliListaCampi(DBClass.TipoTrattaCampi.Text, Riga)
            '
            DisplayString = ""
            '
            Dim RigaOUT As String
            ' RigaPOSX keeps the column of the description field, or 0 if the row has none.
            ' RigaOUT_Arr holds each column's fixed-width text by position, and index 0 is never
            ' used.
            Dim RigaPOSX As Integer = 0
            Dim RigaPOSX1 As String = ""
            Dim RigaOUT_Arr(200) As String
            Dim vColumns_Max As Integer
            '
            Dim Treat_Codice As Boolean = True
            '
            Try
                ' An exception in any field ends this loop for the row, and the line is then built
                ' from the columns already filled.
                For Each r In RecEnd_Data
                    '
                    r = CMD.CaptureValue(r)
                    '
                    If r.POSX_IN > 0 Then
                        '
                        If r.Length = 0 Then r.Length = 10
                        '
                        RigaOUT = ""
                        '
                        If r.FieldName = "DETAIL.DO_DESCRART" Then
                            ' The description is the article text, then the notes, the associated
                            ' code and the GetGriglia_TC grid, each added on its own line when
                            ' present.
                            DisplayString = ""
                            DisplayString = DisplayString & Riga.Prodotto.DescrArt
                            '
                            If Conv(Riga.Prodotto.Note, VariantType.String, "") <> "" Then
                                If Conv(NonStampareNoteRighe, VariantType.Boolean, "") = False Then DisplayString = DisplayString + vbCrLf + Conv(Riga.Prodotto.Note, VariantType.String, "")
                            End If
                            '
                            If Gea.GetGBL_ASSOCIA_CODICI_CLIFOR = True Then
                                Try
                                    Dim xArt As String
                                    xArt = Conv(Riga.Prodotto.Art, VariantType.String, "")
                                    ' Collection.Item raises when the article code is not a key.
                                    ' The Try swallows that, so rows without an associated code
                                    ' simply lack the "Vs.Cod." line.
                                    If Conv(Righe_Prodotti_CodCliFor.Item(xArt), VariantType.String, "") <> "" Then DisplayString = DisplayString + vbCrLf + Traduci("Vs.Cod.", ClsB_Base.Global.GlobalLanguage.Italian, True, True) + ":" + Conv(Righe_Prodotti_CodCliFor.Item(xArt), VariantType.String, "")
                                Catch ex As Exception
                                End Try
                            End If
                            '
                            If Gea.GetGBL_TAGLIECOLORI = True And Gea.GetGBL_TAGLIECOLORI_STAMPASUORDINI = True Then
                                Dim xxxMaga As New Maga(Riga.Prodotto.Art)
                                Dim GrigliaTC As String
                                GrigliaTC = xxxMaga.GetGriglia_TC(Conv(Riga.Prodotto.Qta.Qta_TC, VariantType.String, ""))
                                If GrigliaTC <> "" Then DisplayString = DisplayString & vbCrLf & GrigliaTC
                            End If
                            '
                            RigaPOSX = r.POSX_IN
                            '
                            DisplayString = ConvSMultilineMaxChr(DisplayString, r.Length, True)
                            ' The text is wrapped to r.Length characters per line. Only the first
                            ' line goes into the column; the rest are printed after the main line.
                            RigaOUT = RigaCampoMemo(DisplayString, 1)
                            '
                        ElseIf r.FieldName = "DETAIL.IMPORTO" Then
                            '
                            RigaOUT = ConvNSFormat(Riga.Prodotto.Importo, 2, r.Length, True, r.ViewZero)
                            '
                        ElseIf r.FieldName = "DETAIL.PESOLORDO" Or r.FieldName = "DETAIL.PESOTARA" Or r.FieldName = "DETAIL.PESONETTO" Then
                            ' Unit weight comes from the article record, and gross weight is
                            ' PESOUNIT plus Tara. The total is quantity times unit weight divided
                            ' by 1000, rounded to 0.001 and shown with 3 decimals. Example:
                            ' quantity 5, PESOUNIT 200 and Tara 20 give 5 × 220 / 1000 = 1.100
                            ' gross.
                            Dim PesoUnit, PesoC As Single
                            PesoUnit = 0
                            Dim t As MagaRead = Gea.GetMagaRead(Riga.Prodotto.Art)
                            Select Case r.FieldName
                                Case "DETAIL.PESOLORDO"
                                    PesoUnit = Conv(t.PESOUNIT, VariantType.Single, "") + Conv(t.Tara, VariantType.Single, "")
                                Case "DETAIL.PESOTARA"
                                    PesoUnit = Conv(t.Tara, VariantType.Single, "")
                                Case "DETAIL.PESONETTO"
                                    PesoUnit = Conv(t.PESOUNIT, VariantType.Single, "")
                            End Select
                            PesoC = (Conv(Riga.Prodotto.Qta.Qta, VariantType.Single, "") * Conv(PesoUnit, VariantType.Single, "")) / 1000
                            PesoC = Arrotonda(PesoC, 0.001)
                            RigaOUT = ConvNSFormat(PesoC, 3, r.Length, True, r.ViewZero)
                            '
                        Else
                            ' The discounted price is Gea.CalcolaImporto applied to the row price
                            ' with arguments 1 and 0, rounded to GBL_ARROTONDAMENTO_EURO and shown
                            ' with 2 decimals.
                            If r.FieldName = "DETAIL.PREZZOSCONTATO" Then
                                Dim arrotondamento As Single = Gea.GBL_ARROTONDAMENTO_EURO
                                Dim PrezzoScontato As Double = 0
                                If r.FieldName = "DETAIL.PREZZOSCONTATO" Then
                                    PrezzoScontato = Arrotonda(Gea.CalcolaImporto(Riga.Prodotto.Pre, 1, 0), arrotondamento)
                                End If
                                RigaOUT = ConvNSFormat(PrezzoScontato, 2, r.Length, True, r.ViewZero)
                            Else
                                ' Generic fields go through Print_PreparaCampo; quantity and price
                                ' are prepared again with their configured decimal counts.
                                RigaOUT = Print_PreparaCampo(r, 0, True)
                                '
                                If r.FieldName = "DETAIL.DO_QTA" Then
                                    RigaOUT = Print_PreparaCampo(r, 0, True, Gea.GetGBL_DECIMALI_QTA)
                                ElseIf r.FieldName = "DETAIL.DO_PREZZO" Then
                                    RigaOUT = Print_PreparaCampo(r, 0, True, Gea.GetGBL_DECIMALI_PREZZI)
                                End If
                                '
                                If Conv(Riga.Prodotto.Qta.Qta, VariantType.Single, "") = 0 Then
                                    ' On zero-quantity rows, fields whose description starts with
                                    ' "DATA", in any letter case, are blanked.
                                    If UCase(Mid(r.DescFieldName, 1, 4)) = "DATA" Then RigaOUT = ""
                                End If
                            End If
                        End If
                        '
                        If (IsCliente() = True And Gea.VisualizzaPrezziVendita = False) Or
                            (IsCliente() = False And Gea.VisualizzaPrezziAcquisto = False) Or
                            (sStampaSenzaPrezzi = True) Then
                            ' Prices are hidden when this order side may not show prices or when
                            ' printing without prices is requested. Price, discount and amount
                            ' columns are then overwritten with asterisks, and the VAT and
                            ' exemption handling below is skipped.
                            Select Case r.FieldName
                                Case "DETAIL.DO_PREZZO", "DETAIL.DO_SC1", "DETAIL.DO_SC2", "DETAIL.DO_SC3", "DETAIL.IMPORTO", "DETAIL.PREZZOSCONTATO", "DETAIL.DO_IMPORTORIGA", "DETAIL.DO_IMPORTORIGAINEURO"
                                    RigaOUT = "******************"
                                Case Else
                            End Select
                        Else
                            ' Price and row amount columns are prepared again with the price
                            ' decimal count.
                            If r.FieldName = "DETAIL.DO_PREZZO" Then
                                RigaOUT = Print_PreparaCampo(r, 0, True, Gea.GetGBL_DECIMALI_PREZZI)
                            ElseIf r.FieldName = "DETAIL.DO_IMPORTORIGA" Then
                                RigaOUT = Print_PreparaCampo(r, 0, True, Gea.GetGBL_DECIMALI_PREZZI)
                            ElseIf r.FieldName = "DETAIL.DO_IMPORTORIGAINEURO" Then
                                RigaOUT = Print_PreparaCampo(r, 0, True, Gea.GetGBL_DECIMALI_PREZZI)
                            End If
                            '
                            Select Case r.FieldName
                                Case "DETAIL.DO_ART"
                                    If Conv(RigaOUT, VariantType.String, "") <> "" Then
                                        Treat_Codice = False
                                    End If
                                Case "DETAIL.DO_UNMIS"
                                    If Conv(RigaOUT, VariantType.String, "") <> "" Then
                                        Treat_Codice = False
                                    End If
                                Case "DETAIL.DO_QTA"
                                    If Conv(RigaOUT, VariantType.String, "") <> "" Then
                                        Treat_Codice = False
                                    End If
                                Case "DETAIL.DO_PERCIVA"
                                    If Treat_Codice = True Then
                                        RigaOUT = ""
                                    Else
                                        If Conv(RigaOUT, VariantType.String, "") = "" Then
                                            ' An empty VAT column falls back to the VAT code's
                                            ' percent, or to GBL_IVAORD when that percent is 0.
                                            ' One character is kept for "%" and ",00" is removed,
                                            ' so a value formatted as 22,00 prints as 22%.
                                            If Iva.PercIVA <> 0 Then
                                                RigaOUT = ConvNSFormat(Iva.PercIVA, 2, r.Length - 1, True, r.ViewZero) & "%"
                                                RigaOUT = RigaOUT.Replace(",00", "")
                                            Else
                                                RigaOUT = ConvNSFormat(Gea.GetGBL_IVAORD, 2, r.Length - 1, True, r.ViewZero) & "%"
                                                RigaOUT = RigaOUT.Replace(",00", "")
                                            End If
                                        End If
                                        ' A non-empty exemption, found either in the row's value
                                        ' collection or on Iva, blanks the percent; any error
                                        ' while reading it is ignored.
                                        Try
                                            Dim EsenzOK As String
                                            EsenzOK = PrintCollectionValue_Detail("DETAIL.DO_ESENZ")
                                            If Conv(EsenzOK, VariantType.String, "") <> "" Or Conv(Iva.Esenz, VariantType.String, "") <> "" Then
                                                RigaOUT = ""
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Case "DETAIL.DO_ESENZ"
                                    If Treat_Codice = True Then
                                        RigaOUT = ""
                                    Else
                                        ' The exemption falls back to Iva.Esenz when the field
                                        ' itself is empty.
                                        If Conv(RigaOUT, VariantType.String, "") = "" And Conv(Iva.Esenz, VariantType.String, "") <> "" Then
                                            RigaOUT = Conv(Iva.Esenz, VariantType.String, "")
                                        End If
                                    End If
                            End Select
                        End If
                        '
                        RigaOUT_Arr(r.POSX_IN) = ConvSSFixedLength(RigaOUT, r.Length)
                        '
                    End If
                Next
            Catch ex As Exception
            End Try
            '
            Dim RigaPrecedente As String
            '
            RigaPrecedente = ""
            '
            If RigaPOSX1 = "" Then
                ' Builds the indent for continuation lines: spaces matching the width of each
                ' filled column before the description, plus one separator space for each.
                ' Example: columns of widths 10 and 5 before the description give 17 spaces. With
                ' no description, RigaPOSX is 0 and the loop does not run.
                vColumns_Max = RigaPOSX - 1
                For i = 1 To vColumns_Max
                    If Not RigaOUT_Arr(i) Is Nothing Then
                        RigaPrecedente = RigaPrecedente & ConvSSFixedLength("", Len(RigaOUT_Arr(i))) & " "
                    End If
                Next
                '
                RigaPOSX1 = RigaPrecedente
            End If
            '
            RigaOUT = ""
            RigaOUT = ""
            vColumns_Max = UBound(RigaOUT_Arr)
            ' Columns are joined in position order, each followed by one space, and unfilled
            ' positions are left out.
            For i = 1 To vColumns_Max
                If Not RigaOUT_Arr(i) Is Nothing Then
                    RigaOUT = RigaOUT & RigaOUT_Arr(i) & " "
                End If
            Next
            '
            Print_DetailLine.Add(RigaOUT)
            '
            Dim RigaMax As Integer
            RigaMax = NRigheCampoMemo(DisplayString)
            For RigaN = 2 To RigaMax
                RigaOUT = RigaPOSX1 & RigaCampoMemo(DisplayString, RigaN)
                Print_DetailLine.Add(RigaOUT)
            Next
            '
            Dim ImgDaStampare As Boolean = False
            '
            If IsCliente() Then
                ' Whether images are attached depends on the customer-order or supplier-order
                ' setting.
                If Gea.GetGBL_ORDCLI_STAMPA_ALLEGATO_IMMAGINI = True Then
                    ImgDaStampare = True
                End If
            Else
                If Gea.GetGBL_ORDFOR_STAMPA_ALLEGATO_IMMAGINI = True Then
                    ImgDaStampare = True
                End If
            End If
            '
            If ImgDaStampare Then
                ' Rows without an article code, or whose article was already handled, add nothing.
                If Immagini_Prodotti_Add.Contains(Riga.Prodotto.Art) Or Conv(Riga.Prodotto.Art, VariantType.String, "") = "" Then
                    'Gia' considerato!
                Else
                    ' The code is recorded before the image is loaded, so an article with no image
                    ' is not tried again.
                    Immagini_Prodotti_Add.Add(Riga.Prodotto.Art, Riga.Prodotto.Art)
                    '
                    Dim ArtImg As New Maga(Riga.Prodotto.Art)
                    Dim Encoding_ImageTo_String As Byte()
                    Encoding_ImageTo_String = ArtImg.GetNomeFile_Immagini_ToByteArray
                    If Not Encoding_ImageTo_String Is Nothing Then
                        Dim ArtDesc As String
                        ArtDesc = Riga.Prodotto.DescrArt
                        ArtDesc = ArtDesc & " (" & Riga.Prodotto.Art & ")"
                        ' Text and image are added together, and only when bytes exist, which
                        ' keeps both lists index-aligned.
                        Print_Image_Text.Add(ArtDesc)
                        Print_Image.Add(Encoding_ImageTo_String)
                    End If
                End If
            End If
            '
        Next
        '
        Call Print_LoadDetailsPrintLine_NoteTestata("DOPO")
        '
    End Sub

End Class
