' Builds the text lines of a customer invoice body, one detail row at a time, into
' Print_DetailLine. Print_LoadDetailsPrintLine first puts the detail field layout in order by
' column position. It then groups the invoice rows by their delivery-note or receipt reference,
' sorts the group keys as strings and, for each group, may add a reference header before the
' group's rows. Each row's fields become fixed-width columns joined by single spaces, and a long
' description or serial number carries on in extra lines under the same column. Header notes are
' added before (PRIMA) and after (DOPO) all rows.
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports ClsB_Base
Imports ClsB_BaseUC
Imports System.Math
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Web.HttpUtility
Partial Public Class FatturaClienti
    Inherits Documenti
#Region "Print"
    ''' <summary>
    ''' NameOfPrint selects the detail layout when CMD is not passed. The last two parameters are
    ''' not read here. The output goes into Print_DetailLine, which is cleared first, so each call
    ''' rebuilds the whole body.
    ''' </summary>
    Protected Overrides Sub Print_LoadDetailsPrintLine(Optional ByVal NameOfPrint As String = "Base", Optional ByVal CMD As DbClass_Module = Nothing, Optional ByVal NOT_USED As String = "", Optional ByVal NOT_USED2 As Collection = Nothing)
        ' DV gets the detail field definitions in column order. Only the first field found at each
        ' POSX_IN is kept, so two fields sharing a position never both print.
        Dim DV As New Collection
        Dim Index As Integer = 0
        Dim RPT As DbClass_Module_Struct
        Dim Y As Integer
        ' Scans positions 1 to 100 and stops at the first position past the highest one in use.
        ' For example, with fields at 1, 2 and 5, positions 3 and 4 are empty but still below 5,
        ' so the scan goes on. Position 5 is taken, and position 6 ends the loop.
        For Index = 1 To 100
            Dim MaxPosx As Integer = 0
            Dim TROVATO As Boolean = False
            ' A field that errors while being compared is skipped by the empty Catch.
            For Each RPT In PrintListField_Detail
                Try
                    If RPT.POSX_IN = Index Then
                        DV.Add(RPT)
                        TROVATO = True
                        Exit For
                    Else
                        ' MaxPosx only covers the fields scanned before a match, but when nothing
                        ' matches it covers every field. That is the case the stop test below
                        ' relies on.
                        If RPT.POSX_IN > MaxPosx Then MaxPosx = RPT.POSX_IN
                    End If
                Catch ex As Exception
                End Try
            Next

            ' The scan stops only when the position is both unused and beyond every field's
            ' position. Gaps in the middle of the layout do not end it.
            If Index > MaxPosx Then
                If TROVATO = False Then
                    Exit For
                End If
            End If
        Next

        ' By default the print command uses this class's type name and a layout named after the
        ' print plus "_DETAIL", for example "Base_DETAIL".
        If CMD Is Nothing Then
            CMD = New DbClass_Module(Me.GetType.ToString, NameOfPrint & "_DETAIL")
        End If
        CurrentTableDatails = Table_Details_Righe
        Dim LISTA_DDT_ORD As New ArrayList
        Dim LISTA_OBJ As New Collection

        ' An empty reference (no type, number 0) is seeded first, so rows without a delivery-note
        ' reference still have a group to fall into.
        Dim OBJ As GEA_RiferimentoDDT
        OBJ.Tipo = ""
        OBJ.Num = 0
        OBJ.TipoBolExt = ""
        ' LISTA_OBJ is keyed by the reference string, and LISTA_DDT_ORD holds the same keys for
        ' sorting. Both are filled in the same order so they stay in step.
        LISTA_OBJ.Add(OBJ, GetStrDDT(OBJ))
        LISTA_DDT_ORD.Add(GetStrDDT(OBJ))
        Dim RIGA As FattureCliente_Riga

        ' A repeated reference makes Collection.Add throw on the duplicate key, before the key
        ' reaches the sort list. Each reference therefore appears once in both lists, and the
        ' empty Catch absorbs the duplicates.
        For Each RIGA In FattureCliente_Righe
            Try
                ' Rows with RifRicFisc = 1 get a "ZZ" type prefix. Their key then differs from an
                ' ordinary delivery note with the same type and number, and the header code below
                ' recognises them by that prefix.
                If RIGA.RifRicFisc = 1 Then RIGA.RifBol.Tipo = "ZZ" & RIGA.RifBol.Tipo
                OBJ = RIGA.RifBol
                LISTA_OBJ.Add(OBJ, GetStrDDT(OBJ))
                LISTA_DDT_ORD.Add(GetStrDDT(OBJ))
            Catch ex As Exception
            End Try
        Next
        ' Groups are printed in the string order of their keys as built by GetStrDDT, not in the
        ' order the rows appear on the invoice.
        LISTA_DDT_ORD.Sort()

        ' Print_DetailLine is cleared so the notes, headers and rows added below start from an
        ' empty list.
        ClearCollection(Print_DetailLine)

        Print_LoadDetailsPrintLine_NoteTestata("PRIMA")

        ' Maps article codes to the customer's own codes. The description column reads it by
        ' article code, and an article with no entry makes that lookup throw, which is swallowed
        ' there.
        Dim ARTICOLICLIFOR As New Collection
        ClearCollection(ARTICOLICLIFOR)
        ' Only non-empty article codes are sent, in one batch for all rows, so the lookup runs
        ' once per print rather than once per row.
        If GetGBL_ASSOCIA_CODICI_CLIFOR() Then
            Dim LISTACARTS As New ArrayList
            LISTACARTS.Clear()
            For Each RIGA In FattureCliente_Righe
                Dim ARTCOD As String = Conv(RIGA.Prodotto.Art, VariantType.String)
                If ARTCOD <> "" Then LISTACARTS.Add(ARTCOD)
            Next
            ARTICOLICLIFOR = GetLista_CodiceCliFor(CliForFat, LISTACARTS)
        End If

        ' Outer loop is over sorted keys, and the inner loop finds the stored reference with that
        ' key. This gives the ordered groups without sorting the reference structures themselves.
        For Each X As String In LISTA_DDT_ORD
            For Each OBJ In LISTA_OBJ
                If X = GetStrDDT(OBJ) Then
                    ' printDDT controls the one reference header per group. It is cleared once the
                    ' header is written, so later rows of the same group do not repeat it.
                    Dim printDDT As Boolean = True
                    ' A group without a number (including the seeded empty one) gets a header only
                    ' when its type is the services type, which prints as "Rif.Intervento".
                    If OBJ.Num = 0 Then
                        printDDT = False
                        If Conv(OBJ.Tipo, VariantType.String) = GetGBL_TIPODDT_PRESTAZIONI() Then printDDT = True
                    End If
                    ' The global setting switches off every reference header, whatever the group.
                    If GetGBL_FATTURE_STAMPA_RIGARIFDDT() = False Then printDDT = False
                    ' All invoice rows are scanned for each group, and only rows whose reference
                    ' key equals the group key are printed here.
                    For Each RIGA In FattureCliente_Righe
                        ' Applies the same ZZ prefix as the grouping loop before this row's key is
                        ' compared with the group key.
                        If RIGA.RifRicFisc = 1 Then RIGA.RifBol.Tipo = "ZZ" & RIGA.RifBol.Tipo
                        If GetStrDDT(RIGA.RifBol) = GetStrDDT(OBJ) Then
                            ' Per-row values are cleared first so a field missing on this row
                            ' cannot show the previous row's value.
                            ClearCollection(PrintCollectionValue_Detail)
                            'DICHIARAZIONI VALORI
                            TrattaDettagliListaCampi(DBClass.TipoTrattaCampi.Stampa, RIGA, "")

                            ' Description and serial number are kept in full, not only their first
                            ' line, because the continuation lines below print their remaining
                            ' lines.
                            Dim RIGA_DESCRIZIONE As String = ""
                            Dim RIGA_POSX_DESCRIZIONE As Integer = 0
                            Dim RIGA_SPAZI_DESCRIZIONE As String = ""
                            Dim RIGA_MATRICOLA As String = ""
                            Dim RIGA_POSX_MATRICOLA As Integer = 0
                            Dim RIGA_SPAZI_MATRICOLA As String = ""
                            ' Column texts are indexed by POSX_IN. Index 0 is never filled because
                            ' only positive positions are stored.
                            Dim RIGA_CAMPO(200) As String
                            Dim RIGA_STRINGA As String

                            ' An error outside the per-field handler, such as in CaptureValue,
                            ' drops the remaining fields of this row. The columns already built
                            ' still print.
                            Try
                                ' TUTTO_OK is set and cleared by the fields in column order. The
                                ' VAT rate and exemption columns blank themselves when it is True,
                                ' so they only see fields placed to their left.
                                Dim TUTTO_OK As Boolean = True
                                ' CaptureValue returns the field definition with its current
                                ' value. The copy is what gets formatted, and DV itself keeps the
                                ' layout.
                                For Each RPT In DV
                                    'DESCRIZIONE ESTESA AUTOMATICA
                                    RPT = CMD.CaptureValue(RPT)
                                    'prendo il dato in memoria se c'è tipo una descrizione che viene dichiarata prima della stampa
                                    If RPT.POSX_IN > 0 Then
                                        ' A field with no length is printed 10 characters wide.
                                        If RPT.Length = 0 Then RPT.Length = 10

                                        Dim CampoStampato As String = ""

                                        ' A failure while formatting one field leaves
                                        ' CampoStampato as it was at that point. The column is
                                        ' still written below, so the row keeps its layout.
                                        Try
                                        Select Case RPT.FieldName
                                            ' The description is the article text plus optional
                                            ' lines: a free-goods marker, the row notes, the
                                            ' customer's own code and the size/colour grid. The
                                            ' text is then wrapped to the column width, and only
                                            ' its first line goes in this row.
                                            Case "DETAIL.DF_DESCRART"
                                                RIGA_DESCRIZIONE = ""
                                                RIGA_DESCRIZIONE = RIGA_DESCRIZIONE & RIGA.Prodotto.DescrArt
                                                If RIGA.Prodotto.Iva.Omaggio = True Then
                                                    RIGA_DESCRIZIONE &= " *" & Traduci("OMAGGIO", GlobalLanguage.Italiano) & "*"
                                                End If
                                                ' Row notes go on a new line and are left out when
                                                ' NonStampareNoteRighe is set.
                                                If Conv(RIGA.Prodotto.Note, VariantType.String) <> "" Then
                                                    If Conv(NonStampareNoteRighe, VariantType.Boolean) = False Then
                                                        RIGA_DESCRIZIONE = RIGA_DESCRIZIONE & vbCrLf & Conv(RIGA.Prodotto.Note, VariantType.String)
                                                    End If
                                                End If
                                                'CODICE CLIFOR
                                                If GetGBL_ASSOCIA_CODICI_CLIFOR() = True Then
                                                    Try
                                                        Dim Art As String = Conv(RIGA.Prodotto.Art, VariantType.String)
                                                        ' The customer's article code is added as "Vs.Cod.:"
                                                        ' followed by the code, only when the customer code
                                                        ' map has a non-empty entry for this article.
                                                        If Conv(ARTICOLICLIFOR(Art), VariantType.String) <> "" Then RIGA_DESCRIZIONE = RIGA_DESCRIZIONE & vbCrLf &
                                                                Traduci("Vs.Cod.", GlobalLanguage.Italiano) & ":" & Conv(ARTICOLICLIFOR(Art), VariantType.String)
                                                    Catch ex As Exception
                                                    End Try
                                                End If
                                                'COLORI TAGLIE
                                                If GetGBL_TAGLIECOLORI() And GetGBL_TAGLIECOLORI_STAMPASUFATTURE() Then
                                                    ' The size/colour grid is printed only when both the
                                                    ' size/colour feature and its invoice printing are
                                                    ' enabled, and only when it comes back non-empty.
                                                    Dim MA As New Maga(RIGA.Prodotto.Art)
                                                    Dim STR_TC As String = MA.GetGriglia_TC(Conv(RIGA.Prodotto.Qta.Qta_TC, VariantType.String))
                                                    If STR_TC <> "" Then RIGA_DESCRIZIONE = RIGA_DESCRIZIONE & vbCrLf & STR_TC
                                                End If
                                                ' The description column's position is saved to work
                                                ' out the indent for reference headers and to place
                                                ' continuation lines.
                                                RIGA_POSX_DESCRIZIONE = RPT.POSX_IN
                                                ' Wrapping to RPT.Length makes every part of the
                                                ' description fit the column. NRigheCampoMemo and
                                                ' RigaCampoMemo later read it line by line.
                                                RIGA_DESCRIZIONE = ConvSMultilineMaxChr(RIGA_DESCRIZIONE, RPT.Length, True)
                                                CampoStampato = RigaCampoMemo(RIGA_DESCRIZIONE, 1)


                                            ' On credit notes the row amount is printed with its
                                            ' sign flipped.
                                            Case "DETAIL.IMPORTO"
                                                Dim imp As Double = RIGA.Prodotto.Importo
                                                ' For example, a credit-note row of 50.00 prints as
                                                ' -50.00.
                                                If IsNotaDiCredito(TipoDocumento) Then imp = imp * -1
                                                CampoStampato = ConvNSFormat(imp, 2, RPT.Length, True, RPT.ViewZero, False)
                                            ' Row weights come from the article's unit weight and
                                            ' tare, times the quantity, divided by 1000. They are
                                            ' printed to three decimals.
                                            Case "DETAIL.PESOLORDO", "DETAIL.PESOTARA", "DETAIL.PESONETTO"
                                                Dim PL As Single = 0
                                                Dim MR As MagaRead = GetMagaRead(RIGA.Prodotto.Art)
                                                Select Case RPT.FieldName
                                                    Case "DETAIL.PESOLORDO"
                                                        ' Gross weight is unit weight plus tare. For
                                                        ' example, unit weight 250 and tare 10 with quantity
                                                        ' 20 gives 20 × 260 / 1000 = 5.2, printed with three
                                                        ' decimals.
                                                        PL = Conv(MR.PESOUNIT, VariantType.Single) + Conv(MR.Tara, VariantType.Single)
                                                    Case "DETAIL.PESOTARA"
                                                        PL = Conv(MR.Tara, VariantType.Single)
                                                    Case "DETAIL.PESONETTO"
                                                        PL = Conv(MR.PESOUNIT, VariantType.Single)
                                                End Select
                                                ' Quantity and weight are both converted to Single
                                                ' before multiplying.
                                                Dim RIGA_PL As Single = Conv(RIGA.Prodotto.Qta.Qta, VariantType.Single) * Conv(PL, VariantType.Single) / 1000
                                                ' Rounded to 0.001 to match the three printed
                                                ' decimals.
                                                RIGA_PL = Arrotonda(RIGA_PL, 0.001, False)
                                                CampoStampato = ConvNSFormat(RIGA_PL, 3, RPT.Length, True, RPT.ViewZero, False)

                                            ' The discounted unit price is CalcolaImporto on the
                                            ' price with quantity 1, rounded to the euro rounding
                                            ' step.
                                            Case "DETAIL.PREZZOSCONTATO"
                                                Dim GBL_ARROTONDAMENTO_EURO = Gea.GBL_ARROTONDAMENTO_EURO

                                                'CALCOLO IMPORTO DI RIGA
                                                Dim RigaImporto As Double = 0

                                                If RPT.FieldName = "DETAIL.PREZZOSCONTATO" Then RigaImporto = Arrotonda(Gea.CalcolaImporto(RIGA.Prodotto.Pre, 1, 0), GBL_ARROTONDAMENTO_EURO, False)
                                                CampoStampato = ConvNSFormat(RigaImporto, 2, RPT.Length, True, RPT.ViewZero, False)

                                            ' All three fields start from the same net amount and
                                            ' VAT. They differ only in which value is printed.
                                            ' Rows with a zero amount print empty.
                                            Case "DETAIL.IMPORTOCONIVA", "DETAIL.IMPORTOIVA", "DETAIL.PREZZOSCONTATOCONIVA"
                                                If Conv(RIGA.Prodotto.Importo, VariantType.Double) <> 0 Then
                                                    ' The VAT rate is chosen in order: the row's own
                                                    ' rate if non-zero, otherwise the document rate if
                                                    ' non-zero, otherwise the ordinary rate.
                                                    Dim RigaIva As Single = GetGBL_IVAORD()
                                                    If Iva.PercIVA <> 0 Then RigaIva = Iva.PercIVA
                                                    If RIGA.Prodotto.Iva.PercIVA <> 0 Then RigaIva = RIGA.Prodotto.Iva.PercIVA
                                                    ' The row's exemption code overrides the document's
                                                    ' when the row has one.
                                                    Dim RigaEsenz As String = Conv(Iva.Esenz, VariantType.String)
                                                    If Conv(RIGA.Prodotto.Iva.Esenz, VariantType.String) <> "" Then RigaEsenz = Conv(RIGA.Prodotto.Iva.Esenz, VariantType.String)

                                                    Dim GBL_ARROTONDAMENTO_EURO = Gea.GBL_ARROTONDAMENTO_EURO
                                                    ' The net amount is the discounted line total for
                                                    ' the row quantity. PREZZOSCONTATOCONIVA replaces it
                                                    ' with the amount for one unit.
                                                    Dim ImportoNoIva As Double = Arrotonda(Gea.CalcolaImporto(RIGA.Prodotto.Pre, RIGA.Prodotto.Qta.Qta, 0), GBL_ARROTONDAMENTO_EURO, False)

                                                    If RPT.FieldName = "DETAIL.PREZZOSCONTATOCONIVA" Then ImportoNoIva = Arrotonda(Gea.CalcolaImporto(RIGA.Prodotto.Pre, 1, 0), GBL_ARROTONDAMENTO_EURO, False)

                                                    ' ScontoAgg is an extra percentage discount taken
                                                    ' off the net amount. For example, 100.00 with
                                                    ' ScontoAgg 10 gives 90.00.
                                                    If ScontoAgg > 0 Then ImportoNoIva = Arrotonda(ImportoNoIva - ((ImportoNoIva * ScontoAgg) / 100), GBL_ARROTONDAMENTO_EURO, False)
                                                    ' Continuing the example, 90.00 at 22% gives VAT
                                                    ' 19.80 and a total of 109.80. VAT is rounded before
                                                    ' it is added.
                                                    Dim ImportoIva As Double = Arrotonda(ImportoNoIva * RigaIva / 100, GBL_ARROTONDAMENTO_EURO, False)
                                                    ' Any exemption code sets VAT to zero, so the
                                                    ' with-VAT fields equal the net amount and
                                                    ' IMPORTOIVA prints zero (or blank, depending on
                                                    ' ViewZero).
                                                    If (Conv(RigaEsenz, VariantType.String) <> "") = True Then ImportoIva = 0
                                                    Dim ImportoConIva As Double = ImportoNoIva + ImportoIva

                                                    If RPT.FieldName = "DETAIL.IMPORTOCONIVA" Then ImportoConIva = ImportoNoIva + ImportoIva
                                                    If RPT.FieldName = "DETAIL.PREZZOSCONTATOCONIVA" Then ImportoConIva = ImportoNoIva + ImportoIva
                                                    ' IMPORTOIVA reuses ImportoConIva to carry the VAT
                                                    ' alone, so one format call serves all three fields.
                                                    If RPT.FieldName = "DETAIL.IMPORTOIVA" Then ImportoConIva = ImportoIva

                                                    CampoStampato = ConvNSFormat(ImportoConIva, 2, RPT.Length, True, RPT.ViewZero, False)
                                                Else
                                                    CampoStampato = ""
                                                End If

                                            ' Unit weight needs an article code. Rows without one,
                                            ' such as text-only rows, print blank.
                                            Case "DETAIL.PESOUNIT"
                                                If Conv(RIGA.Prodotto.Art, VariantType.String) <> "" Then
                                                    Dim M As New MagaRead(RIGA.Prodotto.Art)
                                                    CampoStampato = ConvNSFormat(M.PESOUNIT, 2, RPT.Length, True, RPT.ViewZero, False)
                                                Else
                                                    CampoStampato = ""
                                                End If
                                            ' Total weight here is unit weight times quantity,
                                            ' printed with two decimals.
                                            Case "DETAIL.PESOTOT"
                                                If Conv(RIGA.Prodotto.Art, VariantType.String) <> "" Then
                                                    Dim M As New MagaRead(RIGA.Prodotto.Art)
                                                    CampoStampato = ConvNSFormat(M.PESOUNIT * RIGA.Prodotto.Qta.Qta, 2, RPT.Length, True, RPT.ViewZero, False)
                                                Else
                                                    CampoStampato = ""
                                                End If
                                            ' The zero-quantity check keeps the division below
                                            ' from running on rows with no quantity.
                                            Case "DETAIL.IMPCONAIUNIT"
                                                If Conv(RIGA.Prodotto.Art, VariantType.String) <> "" AndAlso Conv(RIGA.Prodotto.Qta.Qta, VariantType.Double) <> 0 Then
                                                    ' The per-unit packaging contribution is the row's
                                                    ' ImpConai divided by its quantity, rounded to 0.01.
                                                    ' For example, 3.00 over 4 units prints 0.75.
                                                    Dim IMPCONAIUNIT As Double = Arrotonda(RIGA.Prodotto.ImpConai / RIGA.Prodotto.Qta.Qta, 0.01, False)
                                                    CampoStampato = ConvNSFormat(IMPCONAIUNIT, 2, RPT.Length, True, RPT.ViewZero, False)
                                                Else
                                                    CampoStampato = ""
                                                End If

                                            ' The order reference is the order number if non-zero,
                                            ' followed by the customer's own reference in brackets
                                            ' when present, for example "125 (PO-7)". It is blank
                                            ' when there is neither.
                                            Case "DETAIL.RIFORDINE"
                                                CampoStampato = ""
                                                Dim ORD As New OrdineClienti(Conv(RIGA.NumOrd, VariantType.Long))
                                                If Conv(ORD.Num_Es.Numero, VariantType.Long) <> 0 Then CampoStampato = Conv(ORD.Num_Es.Numero, VariantType.String)
                                                If Conv(ORD.VsRif, VariantType.String) <> "" Then CampoStampato = CampoStampato & " (" & Conv(ORD.VsRif, VariantType.String) & ")"

                                            ' The serial number is wrapped like the description,
                                            ' and its position is kept for continuation lines and
                                            ' indents.
                                            Case "DETAIL.DF_MATR"
                                                RIGA_MATRICOLA = Conv(RIGA.Prodotto.Matr, VariantType.String)
                                                RIGA_POSX_MATRICOLA = RPT.POSX_IN
                                                RIGA_MATRICOLA = ConvSMultilineMaxChr(RIGA_MATRICOLA, RPT.Length, True)
                                                CampoStampato = RigaCampoMemo(RIGA_MATRICOLA, 1)

                                            ' Any other field goes through the base formatting
                                            ' with two decimals. Quantity is formatted again using
                                            ' the configured quantity decimals.
                                            Case Else
                                                CampoStampato = MyBase.Print_PreparaCampo(RPT, 0, True, 2)
                                                If RPT.FieldName = "DETAIL.DF_QTA" Then
                                                    CampoStampato = MyBase.Print_PreparaCampo(RPT, 0, True, GetGBL_DECIMALI_QTA)
                                                End If

                                                ' The checks below run in column order and set the
                                                ' TUTTO_OK flag, which decides whether the VAT rate
                                                ' and exemption columns print.
                                                Select Case RPT.FieldName
                                                    Case "DETAIL.DF_ART", "DETAIL.DF_UNMIS", "DETAIL.DF_QTA"
                                                        ' Printing an article, unit or quantity clears
                                                        ' TUTTO_OK, marking the row as a goods row.
                                                        If Conv(CampoStampato, VariantType.String) <> "" Then TUTTO_OK = False
                                                    Case "DETAIL.DF_PREZZO"
                                                        CampoStampato = MyBase.Print_PreparaCampo(RPT, 0, True, GetGBL_DECIMALI_PREZZI)
                                                        ' An empty price sets TUTTO_OK again, so a row with
                                                        ' quantity but no price also hides its VAT columns.
                                                        ' The price is reformatted with the configured price
                                                        ' decimals.
                                                        If Conv(CampoStampato, VariantType.String) = "" Then TUTTO_OK = True
                                                    Case "DETAIL.DF_PERCIVA"
                                                        ' Rows still flagged TUTTO_OK, such as pure text
                                                        ' rows, print nothing in the VAT rate column.
                                                        If TUTTO_OK = True Then
                                                            CampoStampato = ""
                                                        Else
                                                            ' A rate above the ordinary rate is shown as the
                                                            ' ordinary rate plus the excess, joined with "+".
                                                            If Conv(CampoStampato, VariantType.Single) > GetGBL_IVAORD() Then
                                                                CampoStampato = GetGBL_IVAORD() & "+" & Arrotonda(Conv(CampoStampato, VariantType.Single) - GetGBL_IVAORD())
                                                            End If

                                                            'ESENZIONI PERSONALIZZATE
                                                            Dim CampoStampatoBASE As String = CampoStampato
                                                            ' With no row rate, the document rate is used if
                                                            ' set, otherwise the ordinary rate, in the same
                                                            ' split form when above the ordinary rate.
                                                            If Conv(CampoStampato, VariantType.String) = "" Then
                                                                If Iva.PercIVA <> 0 Then
                                                                    If Iva.PercIVA > GetGBL_IVAORD() Then
                                                                        CampoStampato = GetGBL_IVAORD() & "+" & Arrotonda(Conv(Iva.PercIVA, VariantType.Single) - GetGBL_IVAORD())
                                                                    Else
                                                                        ' The number uses one character less than the column
                                                                        ' so the "%" still fits. Removing ",00" turns, for
                                                                        ' example, "22,00%" into "22%".
                                                                        CampoStampato = ConvNSFormat(Iva.PercIVA, 2, RPT.Length - 1, True, RPT.ViewZero, False) & "%"
                                                                        ' Only a ",00" ending is removed, so a rate such as
                                                                        ' 5,50 keeps its decimals.
                                                                        CampoStampato = CampoStampato.Replace(",00", "")
                                                                    End If
                                                                Else
                                                                    CampoStampato = ConvNSFormat(GetGBL_IVAORD(), 2, RPT.Length - 1, True, RPT.ViewZero, False) & "%"
                                                                    CampoStampato = CampoStampato.Replace(",00", "")
                                                                End If
                                                            End If

                                                            ' A missing DETAIL.DF_ESENZ value makes the lookup
                                                            ' throw. The Catch then keeps the fallback rate
                                                            ' computed above.
                                                            Try
                                                                Dim StrInst As String = PrintCollectionValue_Detail("DETAIL.DF_ESENZ")
                                                                ' When the row or the document has an exemption, the
                                                                ' column goes back to the value it had before the
                                                                ' fallback, which is empty if the row had no rate.
                                                                If Conv(StrInst, VariantType.String) <> "" Or Conv(Iva.Esenz, VariantType.String) <> "" Then CampoStampato = CampoStampatoBASE
                                                            Catch ex As Exception
                                                            End Try
                                                        End If
                                                    ' Like the VAT rate, the exemption column is blank
                                                    ' on rows flagged TUTTO_OK.
                                                    Case "DETAIL.DF_ESENZ"
                                                        If TUTTO_OK = True Then
                                                            CampoStampato = ""
                                                        Else
                                                            ' A row with no exemption of its own shows the
                                                            ' document's exemption.
                                                            If Conv(CampoStampato, VariantType.String) = "" And Conv(Iva.Esenz, VariantType.String) <> "" Then
                                                                CampoStampato = Conv(Iva.Esenz, VariantType.String)
                                                            End If
                                                        End If
                                                    ' The delivery-note number and date are blanked on
                                                    ' rows that have neither a delivery-note number nor
                                                    ' an external type.
                                                    Case "DETAIL.DF_NUMBOL", "DETAIL.DF_DATABOL"
                                                        ' Both conditions must hold, so a row with only an
                                                        ' external type still shows these columns.
                                                        If Conv(RIGA.RifBol.Num, VariantType.Integer) = 0 And Conv(RIGA.RifBol.TipoBolExt, VariantType.String) = "" Then
                                                            CampoStampato = ""
                                                        End If

                                                End Select
                                        End Select
                                        Catch ex As Exception
                                        End Try

                                        ' Every column is stored at its fixed width, so joining
                                        ' the columns keeps all rows aligned.
                                        RIGA_CAMPO(RPT.POSX_IN) = ConvSSFixedLength(CampoStampato, RPT.Length)
                                    End If
                                Next
                            Catch ex As Exception
                            End Try

                            'SPAZI DI RIENTRO FINO ALLA COLONNA DELLA DESCRIZIONE
                            RIGA_STRINGA = ""
                            ' The indent is one blank block per filled column left of the
                            ' description, each as wide as that column plus one separator space.
                            ' This matches how the row is joined further down. With no description
                            ' column the indent is empty.
                            If RIGA_SPAZI_DESCRIZIONE = "" Then
                                For Y = 1 To RIGA_POSX_DESCRIZIONE - 1
                                    ' Only positions that hold a column add width, so unused
                                    ' positions in the layout do not shift the indent.
                                    If Not RIGA_CAMPO(Y) Is Nothing Then RIGA_STRINGA = RIGA_STRINGA & ConvSSFixedLength("", Len(RIGA_CAMPO(Y)), False) & " "
                                Next
                                RIGA_SPAZI_DESCRIZIONE = RIGA_STRINGA
                            End If

                            'SPAZI DI RIENTRO FINO ALLA COLONNA DELLA MATRICOLA
                            RIGA_STRINGA = ""
                            ' Same indent calculation for the serial-number column.
                            If RIGA_SPAZI_MATRICOLA = "" Then
                                For Y = 1 To RIGA_POSX_MATRICOLA - 1
                                    If Not RIGA_CAMPO(Y) Is Nothing Then RIGA_STRINGA = RIGA_STRINGA & ConvSSFixedLength("", Len(RIGA_CAMPO(Y)), False) & " "
                                Next
                                RIGA_SPAZI_MATRICOLA = RIGA_STRINGA
                            End If

                            'PRENDE LA STRINGA DI RITORNO DEL RIFERIMENTO DDT
                            RIGA_STRINGA = ""
                            ' A row whose description already starts with "Rif.DDT N." is itself a
                            ' reference line, so no extra header is printed for it.
                            If Mid(RIGA.Prodotto.DescrArt, 1, 10) = "Rif.DDT N." Then printDDT = False
                            ' The header is a blank line followed by the reference text, indented
                            ' to the description column.
                            If printDDT = True Then
                                'STAMPA RIFERIMENTO DDT ESTERNO
                                Dim ToAdd As Boolean = False
                                ' The blank line separates the new group from the rows above it.
                                Print_DetailLine.Add("")
                                RIGA_STRINGA = RIGA_SPAZI_DESCRIZIONE
                                If Conv(OBJ.Tipo, VariantType.String) = GetGBL_TIPODDT_PRESTAZIONI() Then
                                    RIGA_STRINGA = RIGA_STRINGA & "Rif.Intervento "
                                    If OBJ.Num > 0 Then RIGA_STRINGA = RIGA_STRINGA & "N. " & Conv(OBJ.Num, VariantType.String)
                                Else
                                    ' Receipt groups print "Rif.Ric.Fisc.N." with their type and
                                    ' number. Replace removes every "ZZ" from the type, not only
                                    ' the leading prefix.
                                    If Mid(OBJ.Tipo, 1, 2) = "ZZ" Then
                                        ' The number is copied out to print it the same way as the
                                        ' type.
                                        Dim Tipo As String = OBJ.Tipo.Replace("ZZ", "") : Dim Num As Long = OBJ.Num
                                        RIGA_STRINGA = RIGA_STRINGA & "Rif.Ric.Fisc.N. " & Conv(Tipo, VariantType.String) & " " : RIGA_STRINGA = RIGA_STRINGA & Conv(Num, VariantType.String)
                                    Else
                                        ' An ordinary delivery note prints, for example, "Rif.DDT
                                        ' N. A 45" followed by " del " and its date.
                                        RIGA_STRINGA = RIGA_STRINGA & "Rif.DDT N. " & Conv(OBJ.Tipo, VariantType.String) & " " : RIGA_STRINGA = RIGA_STRINGA & Conv(OBJ.Num, VariantType.String)
                                        ' Only ordinary delivery notes, when the invoice groups
                                        ' them for a lead company, get the extra lines below.
                                        ' Services and receipt headers never do.
                                        If Conv(RAGGRBOLLE, VariantType.Integer) = GEA_TipoRaggruppamentoDDT.FatturaAdAziendaCapofila Then ToAdd = True
                                    End If
                                End If
                                ' The date and the optional external type are added for every kind
                                ' of header, services included.
                                RIGA_STRINGA = RIGA_STRINGA & " del " & ConvDS(OBJ.Data)
                                If Conv(OBJ.TipoBolExt, VariantType.String) <> "" Then RIGA_STRINGA = RIGA_STRINGA & " " & Conv(OBJ.TipoBolExt, VariantType.String)
                                Print_DetailLine.Add(RIGA_STRINGA)

                                ' The delivery note is looked up by series, number, year of its
                                ' date and external type. The extra lines print only if it is
                                ' found, which means a key greater than zero.
                                If ToAdd = True Then
                                    Dim rifDDTObj As GEA_Numero_Esterno
                                    ' The numbering key is built from the same reference fields as
                                    ' the header line.
                                    rifDDTObj.Serie = Conv(OBJ.Tipo, VariantType.String)
                                    rifDDTObj.Numero = Conv(OBJ.Num, VariantType.Long)
                                    rifDDTObj.Anno = Year(Conv(OBJ.Data, VariantType.Date))
                                    rifDDTObj.Ext = Conv(OBJ.TipoBolExt, VariantType.String)

                                    Dim x_DDT As New DDTClienti
                                    ' GetPK gives the note's key, and a value of zero or less
                                    ' means no matching delivery note.
                                    Dim rifDDT_PK = x_DDT.GetPK(rifDDTObj)
                                    If rifDDT_PK > 0 Then
                                        x_DDT = New DDTClienti(rifDDT_PK, False, Nothing, Me)
                                        ' "Per conto di" with the delivery note's customer name is
                                        ' added only when that customer differs from the invoice
                                        ' customer, ignoring case.
                                        If UCase(x_DDT.CliForFat) <> UCase(CliForFat) Then
                                            Dim Anag As AnagRead = Gea.GetAnagRead(x_DDT.CliForFat)
                                            Print_DetailLine.Add(RIGA_SPAZI_DESCRIZIONE & Traduci("Per conto di", GlobalLanguage.Italiano) & " " & Conv(Anag.DatiAnag.RagSoc, VariantType.String))
                                        End If
                                        ' The shipping destination name of the delivery note is
                                        ' always added once the note is found.
                                        Print_DetailLine.Add(RIGA_SPAZI_DESCRIZIONE & Traduci("Destinazione", GlobalLanguage.Italiano) & " " & Conv(x_DDT.DatiAnagSped.RagSoc, VariantType.String))
                                    End If
                                End If

                                ' Cleared so later rows of the same group are printed without
                                ' repeating the header.
                                printDDT = False
                            End If

                            RIGA_STRINGA = ""
                            ' Columns are joined in position order, each followed by one space.
                            ' Empty positions are skipped.
                            For Y = 1 To UBound(RIGA_CAMPO)
                                If Not RIGA_CAMPO(Y) Is Nothing Then RIGA_STRINGA = RIGA_STRINGA & RIGA_CAMPO(Y) & " "
                            Next
                            Print_DetailLine.Add(RIGA_STRINGA)

                            ' Erase releases the array, which is declared again for the next row.
                            Erase RIGA_CAMPO

                            ' The number of extra lines is set by whichever of the description and
                            ' serial number wraps to more lines.
                            Dim NRIGHE_DESCRIZIONE As Integer = NRigheCampoMemo(RIGA_DESCRIZIONE)
                            Dim NRIGHE_MATRICOLA As Integer = NRigheCampoMemo(RIGA_MATRICOLA)
                            If NRIGHE_MATRICOLA > NRIGHE_DESCRIZIONE Then NRIGHE_DESCRIZIONE = NRIGHE_MATRICOLA


                            For I As Integer = 2 To NRIGHE_DESCRIZIONE
                                Dim RIGA_DESCRIZIONE2 As String = Conv(RigaCampoMemo(RIGA_DESCRIZIONE, I), VariantType.String)
                                Dim RIGA_MATRICOLA2 As String = Conv(RigaCampoMemo(RIGA_MATRICOLA, I), VariantType.String)


                                ' Each continuation line builds its own column array, so no value
                                ' from the main row carries over.
                                Dim RIGA_CAMPO2(200) As String
                                For Each RPT In DV
                                    'DESCRIZIONE ESTESA AUTOMATICA
                                    RPT = CMD.CaptureValue(RPT)

                                    If RPT.POSX_IN > 0 Then
                                        ' The same 10-character default width as the main row
                                        ' keeps the continuation columns aligned with it.
                                        If RPT.Length = 0 Then RPT.Length = 10

                                        Dim CampoStampato As String = ""

                                        ' Only the description and serial columns get text. Every
                                        ' other column is written as blanks of its own width.
                                        If RPT.FieldName = "DETAIL.DF_DESCRART" Then
                                            CampoStampato = RIGA_DESCRIZIONE2
                                        ElseIf RPT.FieldName = "DETAIL.DF_MATR" Then
                                            CampoStampato = RIGA_MATRICOLA2
                                        End If

                                        ' Columns with empty text are still padded to their width,
                                        ' so the description stays under its header column.
                                        RIGA_CAMPO2(RPT.POSX_IN) = ConvSSFixedLength(CampoStampato, RPT.Length)
                                    End If
                                Next

                                RIGA_STRINGA = ""
                                ' Joined with the same one-space separator as the main row.
                                For Y = 1 To UBound(RIGA_CAMPO2)
                                    If Not RIGA_CAMPO2(Y) Is Nothing Then RIGA_STRINGA = RIGA_STRINGA & RIGA_CAMPO2(Y) & " "
                                Next
                                ' Every continuation line is added, even when both texts have run
                                ' out on that line.
                                Print_DetailLine.Add(RIGA_STRINGA)

                            Next

                        End If
                    Next
                End If
            Next
        Next
        ' Closing header notes come after all groups and rows.
        Print_LoadDetailsPrintLine_NoteTestata("DOPO")
    End Sub
#End Region

End Class
