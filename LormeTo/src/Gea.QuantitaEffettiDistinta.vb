' Helpers for quantities that carry a per-size/colour grid alongside a plain total, plus two
' routines that use them: one posts an accounting entry for a payment and one expands a document
' line into its bill-of-materials components. The grid is text, with rows split by newlines and
' cells split by tabs. It is read cell by cell through CampoMemoRigaColonna and NRigheCampoMemo,
' with GetGBL_TAGLIECOLORI_MAXTAGLIE setting the column count. GEAQTA_GetQtaFromTC sums a grid
' into one total, and GEAQTA_SetQta uses that total to decide whether a grid matches the plain
' quantity. Documenti_EsplodiDistintaBase chains GEAQTA_Moltiplica and GEAQTA_SetQta to scale each
' component's quantity and grid by the parent's.
Imports DorroVo
Imports ClsB_Base
Imports ClsB_Base.[Global]

Imports ClsB_Base.Tabelle

#If DEBUG Then
Imports ClsB_Base.Reflection
#End If

Partial Public Module Gea

#Region "Variabili Generali"


#End Region


#Region "Variabili Costanti"


#End Region

#Region "Quantita'"

    '********************************************************************************
    '* Operazione su 2 QT con segno.
    '* Segno: + - * / 
    '********************************************************************************
    Public Function GEAQTA_Operazione(ByVal Segno As String, ByVal QT1 As String, ByVal QT2 As String) As String
        Dim ris As String = ""


        Try
            ' The output has as many rows as the longer of the two grids. If QT1 has 2 rows and
            ' QT2 has 3, the loop runs 3 times and the missing cells of QT1 are read for the third
            ' row.
            Dim Max_Riga As Integer = 0
            If Max_Riga < NRigheCampoMemo(QT1) Then Max_Riga = NRigheCampoMemo(QT1)
            If Max_Riga < NRigheCampoMemo(QT2) Then Max_Riga = NRigheCampoMemo(QT2)

            Dim Max_Tagl As Integer = GetGBL_TAGLIECOLORI_MAXTAGLIE()

            ' Every row gets exactly Max_Tagl cells, each ending in a tab, even where both inputs
            ' are empty. So the result can have more columns than either input.
            For Riga As Integer = 1 To Max_Riga
                For Col As Integer = 1 To Max_Tagl
                    Dim sQt1 As String = CStr(Conv(CampoMemoRigaColonna(QT1, Riga, Col), VariantType.String))
                    Dim sQt2 As String = CStr(Conv(CampoMemoRigaColonna(QT2, Riga, Col), VariantType.String))
                    Dim Err As Boolean = False
                    Dim Q1 As Decimal = CDec(Conv(sQt1, VariantType.Decimal))

                    ' An unrecognised sign leaves Q1 as read from QT1, so the cell is copied
                    ' through. "SOLOPOSITIVI" ignores QT2 entirely and clamps negative cells to
                    ' zero.
                    Select Case Segno

                        Case "+"
                            Q1 = Arrotonda(Q1 + CDec(Conv(sQt2, VariantType.Decimal)))
                        Case "-"
                            Q1 = Arrotonda(Q1 - CDec(Conv(sQt2, VariantType.Decimal)))
                        Case "*"
                            Q1 = Arrotonda(Q1 * CDec(Conv(QT2, VariantType.Decimal)))
                        Case "SOLOPOSITIVI"
                            If Q1 < 0 Then Q1 = 0
                    End Select

                    ris += Conv(Q1, VariantType.String) + vbTab

                Next
                ris += vbNewLine
            Next


        Catch ex As Exception
            ' Any failure discards the partial grid and returns an empty string, which callers
            ' such as GEAQTA_Moltiplica treat as a signal to fall back to the plain total.
            ris = ""
        End Try

        GEAQTA_Operazione = ris

    End Function


    'Moltiplica quantita'
    Public Function GEAQTA_Moltiplica(ByVal QT1 As GEA_Quantita, ByVal QtaMolt As Single) As GEA_Quantita
        ' The plain total and the grid are scaled separately. If grid scaling yields an empty
        ' string, the grid is replaced by the scaled total written as a single value.
        Dim ris As GEA_Quantita = QT1

        Try
            ris.UnMis = QT1.UnMis
            ris.Qta = QT1.Qta * QtaMolt
            ris.Qta_TC = GEAQTA_Operazione("*", QT1.Qta_TC, QtaMolt)
            ' For example, Qta 4 with QtaMolt 2.5 gives Qta 10. On the fallback path Qta_TC
            ' becomes "10", a one-cell grid.
            If ris.Qta_TC = "" Then ris.Qta_TC = CStr(QT1.Qta * QtaMolt)

        Catch ex As Exception

        End Try

        GEAQTA_Moltiplica = ris

    End Function


    'Esplode le qt' del T/C per singola taglia
    Public Function GEAQTA_GetQtaXTaglieFromTC(ByVal QT1 As GEA_Quantita) As Single()
        ' The array has MaxTaglie+1 slots, indexed 0 to MaxTaglie. Index 0 is zeroed but never
        ' filled, so size column N lands at Ris(N).
        Dim Ris(GetGBL_TAGLIECOLORI_MAXTAGLIE()) As Single

        Try
            Dim Max_R As Integer = NRigheCampoMemo(QT1.Qta_TC)
            Dim RTC As Integer = 0
            Dim MaxCTC As Integer = GetGBL_TAGLIECOLORI_MAXTAGLIE()
            Dim CTC As Integer = 0

            For CTC = 0 To GetGBL_TAGLIECOLORI_MAXTAGLIE()
                Ris(CTC) = 0
            Next

            ' Each size column is summed down all rows. For example, rows with cells 1,2 and 3,4
            ' give Ris(1)=4 and Ris(2)=6. A failure part-way returns whatever sums were reached.
            For RTC = 1 To Max_R
                For CTC = 1 To MaxCTC
                    Dim Qta As Double = 0
                    Qta = CDbl(Conv(CampoMemoRigaColonna(QT1.Qta_TC, RTC, CTC), VariantType.Double))
                    Ris(CTC) = CSng(Ris(CTC) + Qta)
                Next
            Next


        Catch ex As Exception
        End Try

        GEAQTA_GetQtaXTaglieFromTC = Ris

    End Function


    'Trasforma gli elementi TC riga/colonna in una quantita unica (es. del singolo articolo di magazzino All'interno di un kit)
    Public Function GEAQTA_GetQtaFromTC(ByVal QT1 As String) As Single
        ' Wraps the raw grid string in a defaulted quantity so the overload below can do the
        ' summing.
        Dim Qta As New GEA_Quantita
        Qta.SetDefault()
        Qta.Qta_TC = QT1
        GEAQTA_GetQtaFromTC = GEAQTA_GetQtaFromTC(Qta)
    End Function

    Public Function GEAQTA_GetQtaFromTC(ByVal QT1 As GEA_Quantita) As Single
        Dim ris As Double = 0

        Try
            Dim Max_R As Integer = NRigheCampoMemo(QT1.Qta_TC)
            Dim RTC As Integer = 0
            Dim MaxCTC As Integer = GetGBL_TAGLIECOLORI_MAXTAGLIE()
            Dim CTC As Integer = 0


            ' Adds every cell of every row into one total. For example, rows with cells 1,2 and
            ' 3,4 give 10. On failure, the sum reached so far is returned, converted to Single.
            For RTC = 1 To Max_R
                For CTC = 1 To MaxCTC
                    Dim Qta As Double = 0
                    Qta = CDbl(Conv(CampoMemoRigaColonna(QT1.Qta_TC, RTC, CTC), VariantType.Double))
                    ris += Qta
                Next
            Next

        Catch ex As Exception
        End Try

        GEAQTA_GetQtaFromTC = CSng(ris)

    End Function


    'Restituisce la qt' minore tra Qcapo e Qcollo
    Public Function GEAQTA_GetMinoreTC(ByVal Q1 As String, ByVal Q2 As String) As String
        Dim ris As String = ""

        Try
            Dim Max_R As Integer = NRigheCampoMemo(Q1)
            Dim RTC As Integer = 0
            Dim MaxCTC As Integer = GetGBL_TAGLIECOLORI_MAXTAGLIE()
            Dim CTC As Integer = 0

            ' Only Q1's row count drives the loop, so rows that exist only in Q2 are not compared.
            For RTC = 1 To Max_R
                For CTC = 1 To MaxCTC
                    Dim iQ1 As String = CStr(Conv(CampoMemoRigaColonna(Q1, RTC, CTC), VariantType.String))
                    Dim iQ2 As String = CStr(Conv(CampoMemoRigaColonna(Q2, RTC, CTC), VariantType.String))

                    ' The first column where both grids are empty ends that row's scan. Later
                    ' cells in the row are skipped, and the row still gets its newline.
                    If iQ1 = "" And iQ2 = "" Then
                        Exit For
                    Else
                        Dim QTfin As Double = 0
                        Dim TmpQ1 As Double = CDbl(Conv(iQ1, VariantType.Double))
                        Dim TmpQ2 As Double = CDbl(Conv(iQ2, VariantType.Double))

                        ' On a tie, Q2's value is taken; the result is the same number either way.
                        If TmpQ1 < TmpQ2 Then
                            QTfin = TmpQ1
                        Else
                            QTfin = TmpQ2
                        End If

                        ris += Conv(QTfin, VariantType.String) + vbTab
                    End If

                Next
                ris += vbNewLine
            Next

        Catch ex As Exception
            ' If anything fails, the first grid is returned unchanged rather than a partial
            ' result.
            ris = Q1
        End Try

        GEAQTA_GetMinoreTC = ris

    End Function

    '********************************************************************************
    'Set di una Qta (Gestiance anche Taglie/colori)
    '********************************************************************************
    Public Function GEAQTA_SetQta(ByVal QT1 As GEA_Quantita, Optional ByVal Value As Single = 0, Optional ByVal Value_TC As String = "") As GEA_Quantita
        Dim ris As GEA_Quantita = QT1

        ' The grid starts as the plain total written as a single value. It is replaced only when a
        ' non-empty Value_TC passes the checks below.
        ris.Qta = Value
        ris.Qta_TC = CStr(Value)

        If Value_TC <> "" Then
            ' A grid whose cells sum exactly to Value is kept as is.
            If GEAQTA_GetQtaFromTC(Value_TC) = Value Then
                ris.Qta_TC = Value_TC
            Else        'Caso in cui non vengono passate le Qta' T/C anche se abilitate
                ' When the sum differs and sizes/colours are enabled, a whole-number sum wins over
                ' Value. For example, Value 5 with a grid summing to 6 yields Qta 6 and that grid.
                ' A sum of 5.5 raises a warning and leaves Qta 5 with grid "5".
                If GetGBL_TAGLIECOLORI Then
                    Dim xx As Single = GEAQTA_GetQtaFromTC(Value_TC)
                    If xx = Int(xx) Then         'Mi aspetto solo numeri interi
                        ris.Qta = xx
                        ris.Qta_TC = Value_TC
                    Else
                        Dim numerr As New Errore
                        numerr.UnExpectedError(ErrInt.WARNING, "Dettaglio Taglie/Colori diverso dalla Quantità totale")
                    End If
                End If
            End If
        End If

        GEAQTA_SetQta = ris

    End Function

    '********************************************************************************
    'Restituisce le qta del T/C per un articolo (di solito della distinta base)
    'non vengono gestite le QT1-3 standard ma solo TC
    '********************************************************************************
    Public Function GEAQTA_GetQta1044(ByVal CodArt As String, ByVal QTAIn1 As GEA_Quantita, Optional ByVal QTAIn2 As GEA_Quantita = Nothing, Optional ByVal QTAIn3 As GEA_Quantita = Nothing) As String
        Dim ris As String = ""


        Try
            'Funziona solo con generazione codice 1044 e T/C
            If GetGBL_TAGLIECOLORI And GetGBL_TAGLIECOLORI_COD1044() Then

                ' Only article codes of up to 10 characters are handled, because the code occupies
                ' a fixed 10-character slot in the composed key.
                If Len(CodArt) <= 10 Then
                    Dim MagIn As New MagaRead(CodArt)

                    'Carico e provo una distinta base come esempio in modo da generare tutte le righe
                    If Conv(MagIn.TC_Taglie, VariantType.String) <> "" Or Conv(MagIn.TC_Colori, VariantType.String) <> "" Then
                        Dim TaglieColori1 As New TaglieColori("T", MagIn.TC_Taglie)
                        Dim TaglieColori2 As New TaglieColori("C", MagIn.TC_Colori)

                        ' An empty size or colour table still counts as one pass, so an article
                        ' with only colours loops over colours once per its single implicit size.
                        Dim Max_R As Integer = TaglieColori1.TaglieColori_Righe.Count
                        If Max_R = 0 Then Max_R = 1

                        Dim Max_C As Integer = TaglieColori2.TaglieColori_Righe.Count
                        If Max_C = 0 Then Max_C = 1

                        Dim iR As Integer
                        Dim iC As Integer
                        For iR = 1 To Max_R
                            For iC = 1 To Max_C
                                Dim T1 As String = ""
                                Dim C1 As String = ""
                                Dim Cod As String
                                Dim Qta1 As Single
                                Dim Qta2 As Single
                                Dim Qta3 As Single

                                ' A missing or unreadable description leaves T1 or C1 empty.
                                ' Padding then turns it into four filler characters, so the key
                                ' keeps its length.
                                Try
                                    T1 = Mid(TaglieColori1.TaglieColori_Righe(iR).Descri, 1, 4)
                                Catch ex As Exception
                                End Try
                                Try
                                    C1 = Mid(TaglieColori2.TaglieColori_Righe(iC).Descri, 1, 4)
                                Catch ex As Exception
                                End Try

                                T1 = ConvSSFixedLength(T1, 4)
                                C1 = ConvSSFixedLength(C1, 4)

                                ' The key is 10 characters of article, 4 of size and 4 of colour,
                                ' for 18 in total. It is padded again to 18 when written.
                                Cod = ConvSSFixedLength(CodArt, 10) + T1 + C1
                                Qta1 = 0
                                Qta2 = 0
                                Qta3 = 0

                                ' Grids are read with the colour index as row and the size index
                                ' as column. A grid is consulted only when its plain total is
                                ' positive; otherwise that column stays 0.
                                If Conv(QTAIn1.Qta, VariantType.Single) > 0 Then Qta1 = CSng(Conv(CampoMemoRigaColonna(QTAIn1.Qta_TC, iC, iR), VariantType.Single))
                                If Conv(QTAIn2.Qta, VariantType.Single) > 0 Then Qta2 = CSng(Conv(CampoMemoRigaColonna(QTAIn2.Qta_TC, iC, iR), VariantType.Single))
                                If Conv(QTAIn3.Qta, VariantType.Single) > 0 Then Qta3 = CSng(Conv(CampoMemoRigaColonna(QTAIn3.Qta_TC, iC, iR), VariantType.Single))

                                ' A line is emitted only for combinations with at least one
                                ' non-zero quantity. Each line has the form key;qty1;qty2;qty3 and
                                ' ends with a newline.
                                If Qta1 <> 0 Or Qta2 <> 0 Or Qta3 <> 0 Then
                                    ris += ConvSSFixedLength(Cod, 18) + ";" + Conv(Qta1, VariantType.String) + ";" + Conv(Qta2, VariantType.String) + ";" + Conv(Qta3, VariantType.String) + vbNewLine
                                End If

                            Next
                        Next
                    End If
                End If

            End If


        Catch ex As Exception
        End Try

        GEAQTA_GetQta1044 = ris

    End Function



    '********************************************************************************
    '* Gestisce la corretta gestione delle qta vs QT_TC.
    '********************************************************************************
    Public Sub GEAQTA_WEB_VerifyControls(ByRef TxtQTA As System.Web.UI.WebControls.TextBox, ByRef TxtQTA_TC As System.Web.UI.WebControls.TextBox)
        ' The grid is summed through a different helper than the ones in this module.
        Dim Qta As Single = CSng(Conv(TxtQTA.Text, VariantType.Single))
        Dim Qta_TC As String = CStr(Conv(TxtQTA_TC.Text, VariantType.String))
        Dim QtaCalcTC As Single = ClsB_Base.Reflection.GEAQTA_ClsB_Base_GetQtaFromTC(Qta_TC)
        ' When the typed total differs from the grid's sum, the grid box is overwritten with the
        ' plain total. The total therefore wins over a mismatched grid.
        If Qta <> QtaCalcTC Then
            TxtQTA_TC.Text = CStr(Qta)
        End If
    End Sub

#End Region

#Region "Effetti (Pagamento)"

    '********************************************************************************
    'Crea la movimentazione contabile relativa al pagamento/incasso di un effetto
    '********************************************************************************
    Public Function Contabilita_CreaMovC_Pagamento(CliFor As String, wDataEffPag As DateTime, Tot_Importo As Double, Optional iDescriPagam As String = "", Optional iContoCorrente As String = "", Optional wDett_NumDocRif As GEA_Numero_Esterno = Nothing, Optional bPassivo As Boolean = False) As Long
        Dim ris As Long = 0

        Try
            Dim Spese As Double = 0
            ' The counter-account defaults to the cash account. It switches to the bank master
            ' prefix plus the account code only when that current account exists.
            Dim Controp As String = GetGBL_CONTOCASSA
            If iContoCorrente <> "" Then
                Dim ConCorr As ContoCorrente = GetContoCorrente(iContoCorrente)
                If ConCorr.Exist Then Controp = GetGBL_MASTROBANCHE() + iContoCorrente
            End If

            Dim ContoCF As String = ""
            Dim Anag_CliFor As Anag = GetAnag(CliFor)
            ' The customer or supplier account is picked from the same flag that chooses the
            ' posting sides and the causal code. A payment uses the supplier account, and a
            ' receipt uses the customer account.
            If bPassivo Then
                ContoCF = Anag_CliFor.ContoFornitore
            Else
                ContoCF = Anag_CliFor.ContoCliente
            End If

            Dim Mov As MovimentoContabilita = Nothing
            Dim MovRiga As New MovimentiContabilita_Riga

            ' A new entry number is drawn from the "MC" progressive. The entry is built on that
            ' number, which is also the value returned on the normal path.
            ris = LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True)
            Mov = New MovimentoContabilita(ris)

            Mov.Causale = GetGBL_CAUSCONT_INCASSO()
            If bPassivo Then Mov.Causale = GetGBL_CAUSCONT_PAGAMENTO()
            Mov.DataComp = wDataEffPag
            Mov.DataReg = wDataEffPag
            Mov.NumDoc.Data = wDataEffPag
            Mov.NumProt.Data = wDataEffPag
            Mov.Descri = iDescriPagam

            ClearCollection(Mov.MovimentiContabilita_Righe)

            ' First row: the customer/supplier account. A receipt is credited (avere), and a
            ' payment is debited (dare).
            MovRiga.SetDefault()
            MovRiga.CodPC = ContoCF
            MovRiga.Controp = Controp
            If bPassivo Then
                MovRiga.ImpDare = Tot_Importo
            Else
                MovRiga.ImpAvere = Tot_Importo
            End If
            ' The external document reference is copied only when its number is non-zero. Failures
            ' here, such as no reference being passed, are absorbed so the entry is still built
            ' without it.
            Try
                'riferimento esterno
                If wDett_NumDocRif.Numero <> 0 Then
                    MovRiga.NumDoc.Serie = CStr(Conv(wDett_NumDocRif.Serie, VariantType.String))
                    MovRiga.NumDoc.Numero = CInt(Conv(wDett_NumDocRif.Numero, VariantType.Long))
                    MovRiga.NumDoc.Data = CDate(Conv(wDett_NumDocRif.Data, VariantType.Date))
                    If MovRiga.NumDoc.Numero = 0 Then
                        MovRiga.NumDoc.Data = #1/1/2000#
                    End If
                End If
            Catch ex As Exception
            End Try

            Mov.MovimentiContabilita_Righe.Add(MovRiga)

            'riga spese commissioni bancarie
            If Spese > 0 Then
                MovRiga.SetDefault()
                MovRiga.CodPC = GBL_CONTOSPESECOMMISSIONIBANCA
                MovRiga.Controp = CONST_DIVERSI
                MovRiga.ImpDare = Spese
                Mov.MovimentiContabilita_Righe.Add(MovRiga)
                Mov.Salva()
            End If

            'Riga contropartita
            MovRiga.SetDefault()
            MovRiga.CodPC = Controp
            MovRiga.Controp = ContoCF

            If Spese > 0 Then         'se presenti commissioni
                MovRiga.Controp = CONST_DIVERSI
            End If

            ' With no fees, a receipt debits and a payment credits the full Tot_Importo. For
            ' example, an incoming 100 gives avere 100 on the customer row and dare 100 on the
            ' bank row.
            If bPassivo Then
                MovRiga.ImpAvere = Tot_Importo + Spese
            Else
                MovRiga.ImpDare = Tot_Importo - Spese
            End If

            Mov.MovimentiContabilita_Righe.Add(MovRiga)

            If Mov.Salva(True, Nothing, Nothing, 0, True) > 0 Then ris = 0

        Catch ex As Exception
            ' Any failure is logged as a managed internal error and the function returns 0, so
            ' callers can treat 0 as no entry created.
            Dim ClsE As New Errore
            ClsE.ManagedInternalError("", "Effetti_Pagamento", 1, "Fallita generazione pagamento effetti")
            ris = 0
        End Try

        Contabilita_CreaMovC_Pagamento = ris

    End Function

#End Region

#Region "Documenti"

    ''' <summary>
    ''' Returns the component document lines for a parent line, choosing among three cases. A
    ''' size/colour bill is expanded per grid cell, a plain bill is scaled by the parent quantity,
    ''' and an article without a bill comes back as the parent line alone.
    ''' </summary>
    Public Function Documenti_EsplodiDistintaBase(ByVal ArtPadre As Documenti_Riga, Optional IsCliente As Boolean = True) As Collection
        Dim ris As New Collection
        ClearCollection(ris)

        Dim MagPadre As New Maga(CStr(Conv(ArtPadre.Art, VariantType.String)), True)
        If MagPadre.HasDistintaBase_TC() Then 'Casistiva sviluppata per fornitore
            ' A parent quantity of zero or less returns an empty collection in both bill cases,
            ' not the parent line.
            If ArtPadre.Qta.Qta > 0 Then
                'Calcolo le QT1 per riga/colonna
                Dim wArt As MagaRead = GetMagaRead(ArtPadre.Art)
                Dim TC_Taglie As New TaglieColori("T", wArt.TC_Taglie)
                Dim TC_Colori As New TaglieColori("C", wArt.TC_Colori)
                ' Colours map to grid rows and sizes to grid columns, the same orientation used
                ' when reading quantity grids elsewhere in this module.
                Dim nR As Integer = TC_Colori.TaglieColori_Righe.Count
                Dim nC As Integer = TC_Taglie.TaglieColori_Righe.Count
                Dim ContR As Integer = 0
                Dim ContC As Integer = 0
                For ContR = 1 To nR
                    For ContC = 1 To nC
                        Dim Q1 As Single = CSng(CampoMemoRigaColonna(ArtPadre.Qta.Qta_TC, ContR, ContC))
                        ' Each non-zero cell loads the bill for that size/colour pair. Every
                        ' component is then scaled by the cell's quantity. For example, 3 pieces
                        ' in a cell with a component quantity of 2 give 6.
                        If Q1 <> 0 Then
                            Dim DistT_C As New Distinta_TC(ArtPadre.Art, "", ContC, ContR)
                            For Each DistB As Distinta_TC_DistintaBase In DistT_C.DistintaBases
                                Dim RMatt As New Documenti_Riga
                                RMatt.SetDefault()
                                Dim Mformula As New MagaRead(CStr(Conv(DistB.CodFiglio, VariantType.String)))
                                RMatt.Art = CStr(Conv(DistB.CodFiglio, VariantType.String))
                                RMatt.DescrArt = CStr(Conv(Mformula.Descri, VariantType.String))
                                RMatt.Var = ""
                                RMatt.Qta = GEAQTA_SetQta(RMatt.Qta, DistB.Qta * Q1, GEAQTA_Moltiplica(DistB.Qta_TC, Q1))
                                RMatt.Qta.UnMis = CStr(Conv(Mformula.UnMis1, VariantType.String))
                                ' The sales counter-account is used for customers and the purchase
                                ' counter-account otherwise, in both bill cases.
                                If IsCliente Then
                                    RMatt.Contropartita = CStr(Conv(Mformula.ContrVen, VariantType.String))
                                Else
                                    RMatt.Contropartita = CStr(Conv(Mformula.ContrAcq, VariantType.String))
                                End If
                                ris.Add(RMatt)
                            Next
                        End If
                    Next
                Next
            End If
        ElseIf MagPadre.HasDistintaBase Then
            If ArtPadre.Qta.Qta > 0 Then
                For Each DistB As Maga_DistintaBase In MagPadre.DistintaBases
                    Dim RMatt As New Documenti_Riga
                    RMatt.SetDefault()
                    Dim Mformula As New MagaRead(CStr(Conv(DistB.CodFiglio, VariantType.String)))
                    RMatt.Art = CStr(Conv(DistB.CodFiglio, VariantType.String))
                    RMatt.DescrArt = CStr(Conv(Mformula.Descri, VariantType.String))
                    RMatt.Var = ""
                    ' The component total is the child quantity times the parent total. The grid
                    ' is the parent's grid scaled by the child quantity. For example, a parent of
                    ' 4 and a child quantity of 0.5 give 2, and each parent cell is halved.
                    RMatt.Qta = GEAQTA_SetQta(RMatt.Qta, DistB.Qta * ArtPadre.Qta.Qta, GEAQTA_Moltiplica(ArtPadre.Qta, DistB.Qta).Qta_TC)
                    RMatt.Qta.UnMis = CStr(Conv(Mformula.UnMis1, VariantType.String))
                    If IsCliente Then
                        RMatt.Contropartita = CStr(Conv(Mformula.ContrVen, VariantType.String))
                    Else
                        RMatt.Contropartita = CStr(Conv(Mformula.ContrAcq, VariantType.String))
                    End If
                    ris.Add(RMatt)
                Next
            End If
        Else
            ' With no bill of materials, the original parent line is returned as the only element.
            ris.Add(ArtPadre)
        End If


        Documenti_EsplodiDistintaBase = ris

    End Function

#End Region


End Module
