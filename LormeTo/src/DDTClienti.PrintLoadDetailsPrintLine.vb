' Turns each row of a customer delivery note into fixed-width print lines and appends them to
' Print_DetailLine, with header notes printed before and after the rows. It first collects the
' detail fields in column order. Then, for every row, it binds each field to the row's values,
' works out the field's text (description, stock, weights, order reference, VAT and so on) and
' pads it into a slot array indexed by column position. The slots are joined into one main line,
' followed by extra lines carrying the wrapped remainder of the description and serial-number
' fields. The order-reference cache and the flag that controls the VAT columns are shared across
' fields and rows, so they depend on the order in which fields and rows are processed.
Imports System.ServiceModel

Imports System.Windows
Imports System.Windows.Controls


Imports ClsB_Base

Partial Public Class DDTClienti
    Inherits Documenti

    ''' <summary>
    ''' Overrides the base detail loader. When CMD is not passed, it builds its own module from the
    ''' type name and NameOfPrint plus "_DETAIL". The last two parameters are not read here.
    ''' </summary>
    Protected Overrides Sub Print_LoadDetailsPrintLine(Optional ByVal NameOfPrint As String = "Base", Optional ByVal CMD As DbClass_Module = Nothing, Optional ByVal NOT_USED As String = "", Optional ByVal NOT_USED2 As Collection = Nothing)
        ' Holds the detail fields that will be printed, in ascending column order, with at most
        ' one field per column. Both the main line and the continuation lines are built from this
        ' list.
        Dim LogPrint As New Collection
        Dim Riga As Integer = 0
        Dim cDETAIL As DbClass_Module_Struct
        Dim DDTCliente_Riga As DDTCliente_Riga
        Dim i As Integer
        Dim ExitLoop As Boolean

        Riga = 1

        Dim AnagDest As Anag


        ' Scans columns 1, 2, 3 and so on. For each column, the first field whose POSX_IN matches
        ' is taken. For example, fields at 1, 3 and 5 give the list [1, 3, 5]; the scan stops at
        ' column 6. A field past column 100 is never picked up.
        Do
            'TROVO SE C'Ã¨ IL CAMPO DA PORTARE A QUESTA RIGA
            ExitLoop = False
            Dim MaxRiga As Integer = 0
            ' Errors from a single field are swallowed, so a broken field is skipped and does not
            ' stop the scan.
            For Each cDETAIL In Me.PrintListField_Detail
                Try
                    If cDETAIL.POSX_IN = Riga Then
                        LogPrint.Add(cDETAIL)
                        ExitLoop = True
                        Exit For
                    End If
                    If cDETAIL.POSX_IN > MaxRiga Then MaxRiga = cDETAIL.POSX_IN
                Catch ex As Exception

                End Try
            Next
            ' Stops only when no field matched this column and the column is beyond every position
            ' seen. Gaps between used columns are stepped over, not treated as the end.
            If Riga > MaxRiga Then
                If Not ExitLoop Then Exit Do
            End If

            Riga += 1
        Loop Until Riga > 100


        'APRO UN NUOVO CICLO PER RIGA


        AnagDest = Gea.GetAnag(CliForDest)

        ' i is reused later as the index when joining the slot arrays.
        i = 0
        'Prendo informazioni dettaglio
        If CMD Is Nothing Then
            CMD = New DbClass_Module(Me.GetType.ToString, NameOfPrint & "_DETAIL")
        End If

        ' Points the shared detail table at this document's row table before any field values are
        ' captured.
        CurrentTableDatails = Me.Table_Details_Righe

        ' Caches the last order number and its printed reference across rows, so consecutive rows
        ' from the same order do not reload it. Starting at 0 means a row with order number 0
        ' prints an empty reference without any order being loaded.
        Dim actual_NumOrd As Long = 0
        Dim actual_RifOrd As String = ""

        ' Print_DetailLine is the output of this method. Clearing it first keeps a repeated print
        ' from appending to an earlier run.
        ClearCollection(Print_DetailLine)

        'PRIMA SERIE NOTE RIGA
        Print_LoadDetailsPrintLine_NoteTestata("PRIMA")


        'MI PREPARO GEST CLIENTI FORNITORE - CLIENTI FATTURATI
        Dim ColCliForFat_RiferimentiArt As New Collection
        ' Maps article code to the invoiced customer's own code for that article. It is filled
        ' only when code association is enabled, and read later by the description field.
        ClearCollection(ColCliForFat_RiferimentiArt)

        If Gea.GetGBL_ASSOCIA_CODICI_CLIFOR Then
            ' Gathers the article codes of all rows, skipping empty codes, so the customer codes
            ' can be fetched in a single request.
            Dim LstCodiciArt As New ArrayList


            '1.SETTO LA STRINGA
            LstCodiciArt.Clear()

            '2.PRELEVO I CODICI
            For Each DDTCliente_Riga In Me.DDTCliente_Righe
                Dim sKeyArt As String = CStr(Conv(DDTCliente_Riga.Prodotto.Art, VariantType.String))
                If Not sKeyArt = "" Then
                    LstCodiciArt.Add(sKeyArt)
                End If
            Next

            '3.PRELEVO I RIFERIMENTI
            ColCliForFat_RiferimentiArt = Gea.GetLista_CodiceCliFor(Me.CliForFat, LstCodiciArt)

        End If

        ' Each pass produces one main line plus zero or more continuation lines for one
        ' delivery-note row.
        For Each DDTCliente_Riga In Me.DDTCliente_Righe
            'CLEARO LA COLLECTION DI RIGA
            ClearCollection(Me.PrintCollectionValue_Detail)
            ' Clears and reloads the per-row value collection. Field formatting and the exemption
            ' lookup further down read their values from it.
            Me.TrattaDettagliListaCampi(DBClass.TipoTrattaCampi.CampiDettDocCli, DDTCliente_Riga)
            ' The wrapped description and serial-number texts, together with their column
            ' positions, are kept outside the field loop. The continuation lines are rebuilt from
            ' them after the main line.
            Dim DescrArt As String = ""
            Dim DescrArt_LenMax As Integer = 0
            Dim DescrArt_Spazi As String = ""
            Dim Matr As String = ""
            Dim Matr_LenMax As Integer = 0
            Dim Matr_Spazi As String = ""

            'LINEE CAMPI
            Dim R(200) As String

            ' An exception here abandons the remaining fields of this row. The row is still
            ' printed using whatever slots were already filled.
            Try
                '----------------------------------------------------
                '1. ESPLOSIONE DEI CAMPI
                '----------------------------------------------------

                Dim ISSET_SetLastYRow_POS_Merce As Boolean = True

                ' Fields are handled in ascending column order. This order matters for the VAT
                ' flag set by the article, unit and quantity fields.
                For Each cDETAIL In LogPrint
                    'carico a video quel valore
                    cDETAIL = CMD.CaptureValue(cDETAIL)     'CARICO I VALORI DEL CAMPO LEGANDOLI AI VALORI DEL DOCUMENTO ATTUALE.

                    'LOGICA PER LA COSTRUZIONE DELLE RIGHE DI STAMPA con spostamento automatico e analisi delle linee campo.

                    If cDETAIL.POSX_IN > 0 Then
                        ' A field with no length defaults to 10 characters, both for wrapping and
                        ' for padding.
                        If cDETAIL.Length = 0 Then
                            cDETAIL.Length = 10
                        End If
                        Dim valstr As String = ""
                        Select Case cDETAIL.FieldName
                            ' Builds the full description text, one part per line: product
                            ' description, then row notes, then lot and expiry date for one
                            ' specific company name, then the customer's own code, then the
                            ' size/colour grid. It then wraps the text to the field length and
                            ' prints only its first line here.
                            Case "DETAIL.DB_DESCRART"
                                DescrArt = "" 'LO RICALCOLO SEMPRE
                                DescrArt += DDTCliente_Riga.Prodotto.DescrArt
                                '------------------------------------
                                'EDIT NOTE SUL DESCRART
                                If Conv(DDTCliente_Riga.Prodotto.Note, VariantType.String) <> "" Then
                                    ' Row notes are appended only when note printing is not turned
                                    ' off for this document.
                                    If Conv(NonStampareNoteRighe, VariantType.Boolean) = False Then
                                        DescrArt = DescrArt & vbNewLine & Conv(DDTCliente_Riga.Prodotto.Note, VariantType.String)
                                    End If
                                End If
                                '-----------------------------------
                                'DITTA SPECIFICA ---> LOTTO E DATA SCADENZA
                                If InStr(UCase(GetCOMPANY_NAME()), "ALIMENTARI ESEMPIO") > 0 Then
                                    ' Adds a line break first only when there is already text, so
                                    ' the lot does not start with an empty line.
                                    If Not DescrArt = "" Then
                                        DescrArt = DescrArt & ControlChars.CrLf
                                    End If
                                    DescrArt = DescrArt & "Lotto:" & Conv(DDTCliente_Riga.Prodotto.Lotto, VariantType.String) & ControlChars.CrLf & "Dt.Scad.:" & Conv(DDTCliente_Riga.DataScadenza, VariantType.String)
                                End If
                                '-----------------------------------
                                'RIFERIMENTI ART ARTICOLI FORNITORI
                                If Gea.GetGBL_ASSOCIA_CODICI_CLIFOR Then
                                    ' Looking up an article missing from the collection throws.
                                    ' The catch then leaves the description without a customer
                                    ' code.
                                    Try
                                        Dim sKeyArt As String = CStr(Conv(DDTCliente_Riga.Prodotto.Art, VariantType.String))
                                        If Not Conv(ColCliForFat_RiferimentiArt.Item(sKeyArt), VariantType.String) = "" Then
                                            DescrArt = DescrArt & ControlChars.CrLf & Traduci("Vs.Cod.", GlobalLanguage.Italiano) & ":" & Conv(ColCliForFat_RiferimentiArt.Item(sKeyArt), VariantType.String)
                                        End If
                                    Catch ex As Exception

                                    End Try
                                End If
                                '-----------------------------------

                                '-----------------------------------
                                'TAGLIE E COLORE
                                If Gea.GetGBL_TAGLIECOLORI() And Gea.GetGBL_TAGLIECOLORI_STAMPASUDDT() Then
                                    'SE è ABILITATO LA GESTIONE DELLE TAGLIE E COLORI ---> SE SPUNTA LA STMPA SUL DDT
                                    Dim M As New Maga(DDTCliente_Riga.Prodotto.Art)
                                    ' The grid is built from the row's size/colour quantity and is
                                    ' added only when it is not empty.
                                    Dim Griglia As String = M.GetGriglia_TC(Conv(DDTCliente_Riga.Prodotto.Qta.Qta_TC, VariantType.String))
                                    If Not Griglia = "" Then
                                        DescrArt = DescrArt & ControlChars.CrLf & Griglia
                                    End If
                                End If
                                '-----------------------------------
                                DescrArt_LenMax = cDETAIL.POSX_IN
                                ''-- da convertire in simbolo multilinea
                                DescrArt = ConvSMultilineMaxChr(DescrArt, cDETAIL.Length)
                                'Precarico il vecchio valore precaricato.


                                valstr = RigaCampoMemo(DescrArt, 1)
                            ' Available stock after this row is the stock from the day after the
                            ' warehouse change date up to today, for the row's variant and
                            ' warehouse, minus the row quantity. For example, a stock of 10 with a
                            ' quantity of 12 gives -2, which prints "NON DISP". A stock of 10 with
                            ' a quantity of 4 prints 6 with two decimals.
                            Case "DETAIL.QTAGIAC"
                                'Giacenza della riga--------------------------------------------
                                If Not Conv(DDTCliente_Riga.Prodotto.Art, VariantType.String) = "" Then
                                    Dim oMaga As Maga
                                    oMaga = New Maga(DDTCliente_Riga.Prodotto.Art)
                                    Dim retGiac As Single()
                                    '23/02/2012 --- BUG SULLE GIACENZE
                                    '26/06/2013 --- LA DATA DEVE ESSERE SEMPRE LA DATA DI OGGI IN GEA
                                    retGiac = oMaga.GetGiacenza(GetGBL_DATACH_MAGAZ.Date.AddDays(1), Now.Date, DDTCliente_Riga.Prodotto.Var, Me.Magaz)
                                    Dim GiacArt As Single

                                    ' Only the first element of the returned array is used as the
                                    ' stock figure.
                                    GiacArt = retGiac(0) - DDTCliente_Riga.Prodotto.Qta.Qta

                                    If GiacArt < 0 Then
                                        valstr = "NON DISP"
                                    Else
                                        valstr = ConvNSFormat(GiacArt, 2, cDETAIL.Length, True, cDETAIL.ViewZero)
                                    End If
                                Else
                                    valstr = ""
                                End If
                                '---------------------------------------------------------------
                            Case "DETAIL.UBICAZIONE"
                                ' The location comes from the article's warehouse record.
                                Dim ubic As MagaRead = GetMagaRead(DDTCliente_Riga.Prodotto.Art)
                                valstr = Conv(ubic.Ubicazione, VariantType.String)

                            ' Load equals quantity times unit weight, divided by 1000, rounded to
                            ' 0.001 and printed with three decimals. Gross uses PESOUNIT plus
                            ' Tara, tare uses Tara alone, and net uses PESOUNIT alone. For
                            ' example, a quantity of 5 with PESOUNIT 250 and Tara 20 gives a gross
                            ' of 5 × 270 / 1000 = 1.35.
                            Case "DETAIL.PESOLORDO", "DETAIL.PESOTARA", "DETAIL.PESONETTO"
                                '------------------------------------------------------
                                '23/02/2012 --- PREPARO IL CALCOLO DEL CARICO
                                'CARICO --> PESO × QUANTITA'
                                'RESTITUISCE IL VALORE ESPRESSO DIVISO PER 1000 = KG
                                Dim plPesoUnit As Single = 0
                                Dim maRead As MagaRead
                                maRead = GetMagaRead(DDTCliente_Riga.Prodotto.Art)
                                Select Case cDETAIL.FieldName
                                    Case "DETAIL.PESOLORDO"
                                        plPesoUnit = Conv(maRead.PESOUNIT, VariantType.Single) + Conv(maRead.Tara, VariantType.Single)
                                    Case "DETAIL.PESOTARA"
                                        plPesoUnit = Conv(maRead.Tara, VariantType.Single)
                                    Case "DETAIL.PESONETTO"
                                        plPesoUnit = Conv(maRead.PESOUNIT, VariantType.Single)
                                End Select
                                Dim rCarico As Single
                                rCarico = Conv(DDTCliente_Riga.Prodotto.Qta.Qta, VariantType.Single) * Conv(plPesoUnit, VariantType.Single) / 1000
                                Dim Difetto As Single = 0.001
                                rCarico = Arrotonda(rCarico, Difetto)
                                valstr = ConvNSFormat(rCarico, 3, cDETAIL.Length, True, cDETAIL.ViewZero)
                                '-----------------------------------------------------
                            Case "DETAIL.RIFORDINE"

                                ' Reuses the cached text when this row's order number equals the
                                ' last one resolved.
                                If Conv(DDTCliente_Riga.NumOrd, VariantType.Long) = Conv(actual_NumOrd, VariantType.Long) Then
                                    valstr = actual_RifOrd
                                Else
                                    valstr = ""
                                    ' The reference is the order number, if it is not zero,
                                    ' followed by the customer's reference in brackets, if there
                                    ' is one. For example, order 45 with reference ABC gives "45
                                    ' (ABC)", and order 0 with reference X gives " (X)". The
                                    ' result becomes the new cache entry.
                                    Dim Ord As OrdineClienti
                                    Ord = New OrdineClienti(Conv(DDTCliente_Riga.NumOrd, VariantType.Long))
                                    If Conv(Ord.Num_Es.Numero, VariantType.Long) <> 0 Then
                                        valstr = Conv(Ord.Num_Es.Numero, VariantType.String)
                                    End If
                                    If Conv(Ord.VsRif, VariantType.String) <> "" Then
                                        valstr = valstr & " (" & Conv(Ord.VsRif, VariantType.String) & ")"
                                    End If
                                    actual_NumOrd = Conv(DDTCliente_Riga.NumOrd, VariantType.Long)
                                    actual_RifOrd = Conv(valstr, VariantType.String)
                                End If
                            ' Serial numbers are wrapped exactly like the description. Their first
                            ' line goes here and the rest go to the continuation lines.
                            Case "DETAIL.DB_MATR"
                                'QUI BISOGNA FARE LO STESSO
                                Matr = "" 'LO RICALCOLO SEMPRE
                                Matr = Conv(DDTCliente_Riga.Prodotto.Matr, VariantType.String)
                                Matr_LenMax = cDETAIL.POSX_IN
                                ''-- da convertire in simbolo multilinea
                                Matr = ConvSMultilineMaxChr(Matr, cDETAIL.Length)
                                'Precarico il vecchio valore precaricato.
                                valstr = RigaCampoMemo(Matr, 1)

                            ' Default formatting comes from Print_PreparaCampo. Quantity is redone
                            ' with the quantity decimals. The discounted price is computed from
                            ' the row price, rounded to the euro rounding step and shown with two
                            ' decimals.
                            Case Else
                                valstr = Me.Print_PreparaCampo(cDETAIL, 0, True)
                                Select Case cDETAIL.FieldName
                                    Case "DETAIL.DB_QTA"
                                        valstr = Me.Print_PreparaCampo(cDETAIL, 0, True, GetGBL_DECIMALI_QTA)
                                    Case "DETAIL.PREZZOSCONTATO"
                                        Dim Difetto As Single = GBL_ARROTONDAMENTO_EURO
                                        Dim valore As Double = 0
                                        If cDETAIL.FieldName = "DETAIL.PREZZOSCONTATO" Then
                                            valore = Arrotonda(CalcolaImporto(DDTCliente_Riga.Prodotto.Pre, 1, 0), Difetto)
                                        End If
                                        valstr = ConvNSFormat(valore, 2, cDETAIL.Length, True, cDETAIL.ViewZero)
                                End Select
                                ' The destination customer's PRBOLLA flag decides whether prices
                                ' appear on the note. When it is off, every price, discount, VAT,
                                ' exemption and amount column is blanked.
                                If Not AnagDest.PRBOLLA Then
                                    Select Case cDETAIL.FieldName
                                        Case "DETAIL.DB_PREZZO", "DETAIL.DB_SC1", "DETAIL.DB_SC2", "DETAIL.DB_SC3", "DETAIL.DB_PERCIVA", "DETAIL.DB_ESENZ", "DETAIL.DB_IMPORTORIGA", "DETAIL.DB_IMPORTORIGAINEURO", "DETAIL.PREZZOSCONTATO"
                                            'Non devono esserci visibili
                                            valstr = ""
                                    End Select
                                Else
                                    Select Case cDETAIL.FieldName
                                        Case "DETAIL.DB_PREZZO"
                                            ' With prices shown, price and row amounts are
                                            ' reformatted using the configured price decimals.
                                            valstr = Me.Print_PreparaCampo(cDETAIL, 0, True, GetGBL_DECIMALI_PREZZI)
                                        Case "DETAIL.DB_IMPORTORIGA"
                                            valstr = Me.Print_PreparaCampo(cDETAIL, 0, True, GetGBL_DECIMALI_PREZZI)
                                        Case "DETAIL.DB_IMPORTORIGAINEURO"
                                            valstr = Me.Print_PreparaCampo(cDETAIL, 0, True, GetGBL_DECIMALI_PREZZI)
                                    End Select

                                    ' The flag starts as true for each row and becomes false once
                                    ' the article code, unit or quantity prints a non-empty value.
                                    ' Because fields run in column order, VAT and exemption can
                                    ' print only if one of those fields sits in an earlier column.
                                    Select Case cDETAIL.FieldName
                                        Case "DETAIL.DB_ART"
                                            If Not Conv(valstr, VariantType.String) = "" Then
                                                ISSET_SetLastYRow_POS_Merce = False
                                            End If
                                        Case "DETAIL.DB_UNMIS"
                                            If Not Conv(valstr, VariantType.String) = "" Then
                                                ISSET_SetLastYRow_POS_Merce = False
                                            End If
                                        Case "DETAIL.DB_QTA"
                                            If Not Conv(valstr, VariantType.String) = "" Then
                                                ISSET_SetLastYRow_POS_Merce = False
                                            End If


                                        ' An empty VAT rate falls back to the document's rate, or
                                        ' to the default rate when the document's rate is 0. It is
                                        ' formatted one character shorter to leave room for "%".
                                        ' Removing ",00" turns "22,00%" into "22%" but leaves
                                        ' "10,50%" unchanged.
                                        Case "DETAIL.DB_PERCIVA"
                                            If ISSET_SetLastYRow_POS_Merce Then
                                                valstr = ""
                                            Else
                                                If Conv(valstr, VariantType.String) = "" Then

                                                    If Not Me.Iva.PercIVA = 0 Then
                                                        valstr = ConvNSFormat(Me.Iva.PercIVA, 2, cDETAIL.Length - 1, True, cDETAIL.ViewZero) & "%"
                                                        valstr = valstr.Replace(",00", "")

                                                    Else
                                                        valstr = ConvNSFormat(GetGBL_IVAORD, 2, cDETAIL.Length - 1, True, cDETAIL.ViewZero) & "%"
                                                        valstr = valstr.Replace(",00", "")
                                                    End If
                                                End If
                                                '28/11/2012
                                                'Se è esente iva o è un articolo esente si stampa esente
                                                Try
                                                    ' The VAT rate is blanked if the row already has an
                                                    ' exemption value or the document has an exemption
                                                    ' code. If the row has no exemption key, the lookup
                                                    ' throws and the rate stays.
                                                    Dim ValorePrecaricatoEsenzione As String = Me.PrintCollectionValue_Detail.Item("DETAIL.DB_ESENZ")

                                                    If Conv(ValorePrecaricatoEsenzione, VariantType.String) <> "" Or Conv(Me.Iva.Esenz, VariantType.String) <> "" Then
                                                        valstr = ""
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                                '---
                                            End If
                                        ' An empty exemption field falls back to the document's
                                        ' exemption code, but only when the goods flag allows VAT
                                        ' columns to print.
                                        Case "DETAIL.DB_ESENZ"
                                            If ISSET_SetLastYRow_POS_Merce Then
                                                valstr = ""
                                            Else
                                                If Conv(valstr, VariantType.String) = "" And Conv(Me.Iva.Esenz, VariantType.String) <> "" Then
                                                    valstr = Conv(Me.Iva.Esenz, VariantType.String)
                                                End If
                                            End If
                                    End Select
                                End If
                        End Select

                        'SOSTITUIAMO IL PREZZO - PER TUTTI GLI UTENTI CHE NON DEVONO VEDERE TALI PREZZI
                        If Not Gea.VisualizzaPrezziVendita Or sStampaSenzaPrezzi Then
                            ' Users who may not see sale prices, or prints requested without
                            ' prices, get asterisks in the price, discount and amount columns.
                            ' This runs after the PRBOLLA blanking, so the asterisks replace those
                            ' blanks. The VAT and exemption columns are not masked here.
                            Select Case cDETAIL.FieldName
                                Case "DETAIL.DB_PREZZO", "DETAIL.DB_SC1", "DETAIL.DB_SC2", "DETAIL.DB_SC3" _
                                     , "DETAIL.DB_IMPORTORIGA", "DETAIL.DB_IMPORTORIGAINEURO", "DETAIL.PREZZOSCONTATO"
                                    'Non devono esserci visibili
                                    valstr = "******************"
                            End Select
                        End If

                        'CAMPO VALORIZZATO
                        R(cDETAIL.POSX_IN) = ConvSSFixedLength(valstr, cDETAIL.Length)
                    End If
                Next
            Catch ex As Exception

            End Try
            Dim RetVal As String = ""
            'RIPRENDO I VALORI DI DESCRIZIONE ARTICOLO
            If DescrArt_Spazi = "" Then
                ' Sums the width of each filled column left of the description, plus one separator
                ' space each. For example, columns of width 5 and 8 before the description give 15
                ' spaces. With no description field the upper bound is -1, so the result stays
                ' empty.
                Dim i_1 As Integer = (DescrArt_LenMax - 1)
                For i = 1 To i_1
                    If Not R(i) Is Nothing Then
                        RetVal = RetVal & ConvSSFixedLength("", Len(R(i))) & " "
                    End If
                Next
                DescrArt_Spazi = RetVal
            End If

            'RIPRENDO I VALORI DI DESCRIZIONE MATRICOLE
            RetVal = ""
            If Matr_Spazi = "" Then
                ' Same padding computation for the serial-number column.
                Dim i_1 As Integer = (Matr_LenMax - 1)
                For i = 1 To i_1
                    If Not R(i) Is Nothing Then
                        RetVal = RetVal & ConvSSFixedLength("", Len(R(i))) & " "
                    End If
                Next
                Matr_Spazi = RetVal
            End If

            RetVal = ""
            'RIGA PRINCIPALE
            RetVal = ""
            ' Joins the filled slots left to right, each followed by one space. Slot 0 is never
            ' filled because only positive positions are stored.
            For i = 1 To UBound(R)
                If Not R(i) Is Nothing Then
                    RetVal = RetVal & R(i) & " "
                End If
            Next
            Print_DetailLine.Add(RetVal)

            ' The main slot array is released. Continuation lines use a fresh array for each line.
            R = Nothing
            'RICM. RIGA FISSA

            Dim len_DescrArt As Integer = NRigheCampoMemo(DescrArt)
            ' Extra lines are needed for whichever of description and serial numbers wrapped to
            ' more lines. For example, a 3-line description with a 1-line serial gives two
            ' continuation lines, and the serial column is blank on both.
            Dim len_Matr As Integer = NRigheCampoMemo(Matr)
            If len_Matr > len_DescrArt Then len_DescrArt = len_Matr
            For RigheRimaste As Integer = 2 To len_DescrArt
                Dim tmpRIGHE_DescrArt As String = Conv(RigaCampoMemo(DescrArt, RigheRimaste), VariantType.String)
                Dim tmpRIGHE_Matr As String = Conv(RigaCampoMemo(Matr, RigheRimaste), VariantType.String)
                Dim RR(200) As String
                'RIPRENDO CAMPI RIMANENTI CHE SONO: DESCR MATR
                For Each cDETAIL In LogPrint
                    'carico a video quel valore
                    cDETAIL = CMD.CaptureValue(cDETAIL)     'CARICO I VALORI DEL CAMPO LEGANDOLI AI VALORI DEL DOCUMENTO ATTUALE.

                    ' Every printed field still fills its slot, with blanks for all but the
                    ' description and serial columns. This keeps the continuation text aligned
                    ' under its own column.
                    If cDETAIL.POSX_IN > 0 Then
                        'Trovare le descrizioni rimaste attaccate
                        If cDETAIL.Length = 0 Then cDETAIL.Length = 10
                        Dim valstr As String = ""
                        Select Case cDETAIL.FieldName
                            Case "DETAIL.DB_DESCRART"
                                valstr = tmpRIGHE_DescrArt
                            Case "DETAIL.DB_MATR"
                                valstr = tmpRIGHE_Matr
                        End Select
                        ' Padding the blank values to each field's length reproduces the main
                        ' line's column widths.
                        RR(cDETAIL.POSX_IN) = ConvSSFixedLength(valstr, cDETAIL.Length)
                    End If
                Next
                RetVal = ""
                For i = 1 To UBound(RR)
                    If Not RR(i) Is Nothing Then
                        RetVal = RetVal & RR(i) & " "
                    End If
                Next
                ' Each continuation line is added right after its row's main line, so the output
                ' keeps the rows in order.
                Print_DetailLine.Add(RetVal)
            Next
        Next

        'DOPO SERIE NOTE RIGA
        Print_LoadDetailsPrintLine_NoteTestata("DOPO")

    End Sub

End Class
