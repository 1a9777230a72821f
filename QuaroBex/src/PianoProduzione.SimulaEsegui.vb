Imports ClsB_Base.[Global]
Imports LormeTo

Partial Public Class PianoProduzione
    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' For each customer-order row, this explodes the item into component needs or direct purchase
    ''' needs, writes an assembly row and one row per work cycle, and schedules each row back from
    ''' the due date. It then computes purchase proposals once. TipoMagazDaAnalizzarePerApprov is
    ''' passed to every availability check. bIgnoraImpegnato is used only by the final purchase
    ''' step.
    ''' </summary>
    Public Sub Simula_Esegui(ByVal TipoMagazDaAnalizzarePerApprov As String,
                             ByVal bIgnoraImpegnato As Boolean)

        ' Simula_AggiungiComponente appends semi-finished components to this same list. Each one
        ' carries the parent's due date and order reference, and its GGProd is the parent's days
        ' plus its own.
        For Each o As PianiProduzione_Simula_RigaOrdCli In PianiProduzione_Simula_RigheOrdCli

            Dim Mag As New Maga(CStr(Conv(o.Art, VariantType.String)), True)
            ' ggProdTot keeps the item's own production days, even when ggProd is overridden
            ' below. The cycle scheduling offset depends on it.
            Dim ggProd As Integer = CInt(Conv(Mag.GG_PRODUZIONE, VariantType.Integer))
            Dim ggProdTot As Integer = ggProd
            Dim ggProdCicli As Integer = 0
            If Mag.HasCiclo Then
                For Each C As Maga_CicliLavorazione In Mag.CicliLavoraziones
                    ggProdCicli = ggProdCicli + Conv(C.ggProdCiclo, VariantType.Integer)
                Next
            End If
            ' A positive GGProd on the row replaces the item's days. Rows queued for explosion
            ' carry summed lead days here, so their whole schedule moves earlier.
            If o.GGProd > 0 Then
                ggProd = o.GGProd
            End If

            ' A blank level-0 line separates each order row in the diagnostic log.
            Simula_Esegui_ScriviDiagnostico("", 0)
            Dim s As String = "ID Ord." + Conv(o.RifOrd, VariantType.String)
            s = s + ", Cod.Art." + Conv(o.Art, VariantType.String)
            s = s + " " + Conv(Mag.Descri, VariantType.String)
            s = s + ", Qta:" + Conv(o.QtaDaProdurre.Qta, VariantType.String)
            s = s + ", Qta già in Lav:" + Conv(o.QtaGiaInLav.Qta, VariantType.String)
            Simula_Esegui_ScriviDiagnostico(s, 0)

            ' The size/colour bill is checked before the plain bill. An item with both is exploded
            ' only cell by cell here.
            If Mag.HasDistintaBase_TC Then
                Dim TG_Tg As New TaglieColori("T", Mag.TC_Taglie)
                Dim TG_Col As New TaglieColori("C", Mag.TC_Colori)
                Dim MaxC As Integer = TG_Col.TaglieColori_Righe.Count
                Dim MaxT As Integer = TG_Tg.TaglieColori_Righe.Count
                Dim riga As Integer = 0
                Dim colonna As Integer = 0
                ' Rows run over colours and columns over sizes. The same riga and colonna index
                ' both the quantity grid and the Distinta_TC lookup.
                For riga = 1 To MaxC
                    For colonna = 1 To MaxT
                        Dim Q As Single = CSng(Conv(CampoMemoRigaColonna(o.QtaDaProdurre.Qta_TC, riga, colonna), VariantType.Single))
                        ' Grid cells with zero quantity produce no component need.
                        If Q <> 0 Then
                            Dim D_TC As New Distinta_TC(CStr(Conv(o.Art, VariantType.String)), "", colonna, riga)
                            For Each DB As Distinta_TC_DistintaBase In D_TC.DistintaBases
                                If DB.ScaricareComponente Then

                                    Dim CodComp As String = CStr(Conv(DB.CodFiglio, VariantType.String))
                                    Dim VarComp As String = CStr(Conv(DB.VarFiglio, VariantType.String))
                                    Dim Qta_Nec As GEA_Quantita
                                    ' The per-unit bill quantity is scaled by the cell quantity.
                                    ' For example, 2 per unit with a cell of 3 gives a need of 6.
                                    Qta_Nec.Qta = CSng(Arrotonda(DB.Qta * Q))
                                    Qta_Nec.Qta_TC = Gea.GEAQTA_Moltiplica(DB.Qta_TC, Q)
                                    ' The parent's unit is set here, but Simula_AggiungiComponente
                                    ' replaces the need's unit with the component's UnMis1. The
                                    ' in-work quantity keeps the parent's unit.
                                    Qta_Nec.UnMis = o.QtaDaProdurre.UnMis
                                    Dim Qta_Lav As Single = CSng(Conv(CampoMemoRigaColonna(o.QtaGiaInLav.Qta_TC, riga, colonna), VariantType.Single))
                                    Dim Qta_LavGE As GEA_Quantita
                                    Qta_LavGE.Qta = CSng(Arrotonda(DB.Qta * Qta_Lav))
                                    Qta_LavGE.Qta_TC = Gea.GEAQTA_Moltiplica(DB.Qta_TC, Qta_Lav)
                                    Qta_LavGE.UnMis = o.QtaDaProdurre.UnMis

                                    Simula_AggiungiComponente(CodComp, VarComp, Qta_Nec, Qta_LavGE, o.DataScad, o.RifOrd, ggProd, TipoMagazDaAnalizzarePerApprov)
                                End If
                            Next
                        End If
                    Next
                Next
            ElseIf Mag.HasDistintaBase Then
                Dim MagDB As Maga_DistintaBase
                Dim MagDBs As Collection = Mag.DistintaBases
                ' Accessory components from the order row are merged into the plain bill before
                ' the loop, so they are checked like any other component.
                MagDBs = AggiungiComponentiAccessoriAdElenco(MagDBs, o.ComponentiAccessori)
                For Each MagDB In MagDBs
                    If MagDB.ScaricareComponente Then
                        Dim CodComp As String = CStr(Conv(MagDB.CodFiglio, VariantType.String))
                        Dim QtaComp As Single = CSng(Conv(MagDB.Qta, VariantType.Single))
                        ' The component variant is passed empty on this path. Producing 10 with
                        ' 0.5 per unit gives a need of 5, and the in-work quantity is scaled the
                        ' same way.
                        Dim QtaComp_BRINEBEX As GEA_Quantita = Gea.GEAQTA_Moltiplica(o.QtaDaProdurre, QtaComp)
                        Dim QtaLav_BRINEBEX As GEA_Quantita = Gea.GEAQTA_Moltiplica(o.QtaGiaInLav, QtaComp)
                        Simula_AggiungiComponente(CodComp, "", QtaComp_BRINEBEX, QtaLav_BRINEBEX, o.DataScad, o.RifOrd, ggProd, TipoMagazDaAnalizzarePerApprov)
                    End If
                Next

            ElseIf Mag.HasCiclo And Conv(Mag.Cicli_Deriv_Cod, VariantType.String) <> "" Then
                Dim NecDeriv As New GEA_Quantita
                NecDeriv.Qta = CSng(Conv(Mag.Cicli_Deriv_Qta, VariantType.Single))
                NecDeriv.Qta_TC = CStr(Conv(Mag.Cicli_Deriv_Qta, VariantType.String))
                Simula_AddQtaNecessaria(CStr(Conv(Mag.Cicli_Deriv_Cod, VariantType.String)),
                                        CStr(Conv(Mag.Cicli_Deriv_Var, VariantType.String)),
                                        NecDeriv)
            Else
                ' An item with no bill and no derived code is itself added to the purchase need
                ' for its full quantity to produce.
                Simula_AddQtaNecessaria(CStr(Conv(o.Art, VariantType.String)), CStr(Conv(o.Var, VariantType.String)), o.QtaDaProdurre)
            End If


            ' Only the plain bill test applies here, so an item with only a size/colour bill gets
            ' no assembly row.
            If Mag.HasDistintaBase Then
                '-------------------------------------
                'NOTA PER RIGA IN RIPASSO: scrivo una riga Piano Produzione (almeno)
                '-------------------------------------
                Dim RP As New PianiProduzione_Riga

                RP.CAUSALE_LAVORAZIONE = "A"
                RP.TIPO_LAVORAZIONE = ""
                RP.Art = CStr(Conv(o.Art, VariantType.String))
                RP.Art_Desc = CStr(Conv(Mag.Descri, VariantType.String))
                RP.Var = CStr(Conv(o.Var, VariantType.String))
                RP.QtaPP = o.QtaDaProdurre
                RP.QtaPP_GiaInLavorazione = o.QtaGiaInLav
                ' The order total is the quantity still to produce plus the quantity already in
                ' work.
                RP.QtaPP_TotaleOrdine = Gea.GEAQTA_Somma(o.QtaDaProdurre, o.QtaGiaInLav)
                RP.RifOrd = CLng(Conv(o.RifOrd, VariantType.Long))
                RP.LottoOrdine = CStr(Conv(o.LottoOrdine, VariantType.String))
                RP.DataConsegnaOrdine = CDate(Conv(o.DataConsegnaOrdine, VariantType.Date))
                RP.ComponentiAccessori = CStr(Conv(o.ComponentiAccessori, VariantType.String))

                RP.DALRIVIK = CStr(Conv(Mag.PPROD_DALRIVIK, VariantType.String))
                RP.Terzista = CStr(Conv(Mag.PPROD_Terzista, VariantType.String))
                RP.Priorita = ""
                RP.Data_Pianificazione = Now.Date
                Dim DtPr As Date = Now.Date
                DtPr = o.DataScad
                Try
                    ' Each production day steps back at least one calendar day. Days that
                    ' IsFestivo flags, and Saturdays, are stepped over. For example, a due date of
                    ' Thursday with 2 days gives Tuesday, if neither day is a holiday. With 0 days
                    ' the date stays at DataScad. Any exception stops the stepping and keeps the
                    ' date reached so far.
                    For IterGGProd As Integer = 1 To CInt(Conv(ggProd, VariantType.Integer))
                        Dim bExit As Boolean = False
                        While bExit = False
                            DtPr = DtPr.AddDays(-1)
                            If IsFestivo(DtPr) = False Then
                                If DtPr.DayOfWeek <> DayOfWeek.Saturday Then
                                    bExit = True
                                End If
                            End If
                        End While
                    Next
                Catch ex As Exception

                End Try

                RP.Data_Produzione = DtPr
                RP.OrdineTerzista = False
                RP.DDTTerzista = False
                RP.Eseguito = False
                RP.AggiornareQtaPronta = True
                ' With work cycles, the last cycle row updates the ready quantity instead of this
                ' assembly row.
                If Mag.HasCiclo Then
                    RP.AggiornareQtaPronta = False
                End If
                RP.RifMovMag = 0
                Simula_CaricaRiga_ScriviQta(RP)
                PianiProduzione_Righe.Add(RP)
            End If

            If Mag.HasCiclo Then
                ' The offset starts at the item's days minus the summed cycle days. Take 10 days
                ' with cycles of 3 and 4: the offset is 3. The first cycle gets 10 − 3 = 7 days
                ' before the due date, and the offset rises to 6. The second cycle gets 10 − 6 = 4
                ' days.
                Dim IterggProdCiclo As Integer = Conv(ggProdTot, VariantType.Integer) - Conv(ggProdCicli, VariantType.Integer)
                '-------------------------------------
                'NOTA PER RIGA IN RIPASSO: scrivo almeno N righe cicli lav. per N cicli lav (standard) 
                '-------------------------------------
                Dim LastVar As String = ""
                Dim IterCiclo As Integer = 0
                For Each C As Maga_CicliLavorazione In Mag.CicliLavoraziones
                    IterCiclo = IterCiclo + 1


                    Dim Art As String = o.Art
                    ' From the second cycle on, the variant is the previous cycle's Variante,
                    ' because LastVar is set only after each row is added.
                    Dim Var As String = LastVar
                    Dim Qta As GEA_Quantita = o.QtaDaProdurre
                    ' The first cycle starts from the raw variant when the item has a bill.
                    ' Otherwise it starts from the derived item's variant.
                    If IterCiclo = 1 Then
                        If Mag.HasDistintaBase Then
                            Art = o.Art
                            Var = Gea.GBL_VARIANTE_GREZZO
                        Else
                            Art = Mag.Cicli_Deriv_Cod
                            Var = Mag.Cicli_Deriv_Var
                            Qta.Qta = Mag.Cicli_Deriv_Qta
                            Qta.Qta_TC = Mag.Cicli_Deriv_Qta
                            Dim M As New MagaRead(Art, "*")
                            Qta.UnMis = M.UnMis1
                        End If
                    End If

                    Dim RP As New PianiProduzione_Riga

                    ' Each cycle row takes its work type, work centre and subcontractor from its
                    ' own cycle.
                    RP.CAUSALE_LAVORAZIONE = "C"
                    RP.TIPO_LAVORAZIONE = CStr(Conv(C.Variante, VariantType.String))
                    RP.Art = CStr(Conv(o.Art, VariantType.String))
                    RP.Art_Desc = CStr(Conv(Mag.Descri, VariantType.String))
                    RP.Var = CStr(Conv(Var, VariantType.String))
                    RP.QtaPP = o.QtaDaProdurre
                    RP.QtaPP_GiaInLavorazione = o.QtaGiaInLav
                    RP.QtaPP_TotaleOrdine = Gea.GEAQTA_Somma(o.QtaDaProdurre, o.QtaGiaInLav)
                    RP.RifOrd = CLng(Conv(o.RifOrd, VariantType.Long))
                    RP.LottoOrdine = CStr(Conv(o.LottoOrdine, VariantType.String))
                    RP.DataConsegnaOrdine = CDate(Conv(o.DataConsegnaOrdine, VariantType.Date))
                    RP.ComponentiAccessori = ""

                    RP.DALRIVIK = CStr(Conv(C.CDL, VariantType.String))
                    RP.Terzista = CStr(Conv(C.PPROD_Terzista, VariantType.String))
                    RP.Priorita = ""
                    RP.Data_Pianificazione = Now.Date
                    Dim GG_Ciclo As Integer = ggProd
                    ' When no cycle declares days, every cycle row uses the whole ggProd and
                    ' shares one production date.
                    If Conv(ggProdCicli, VariantType.Integer) > 0 Then
                        GG_Ciclo = ggProd - IterggProdCiclo
                        IterggProdCiclo = IterggProdCiclo + Conv(C.ggProdCiclo, VariantType.Integer)
                    End If


                    Dim DtPr As Date = Now.Date
                    DtPr = o.DataScad
                    Try
                        For IterGGProd As Integer = 1 To CInt(Conv(GG_Ciclo, VariantType.Integer))
                            Dim bExit As Boolean = False
                            While bExit = False
                                DtPr = DtPr.AddDays(-1)
                                If IsFestivo(DtPr) = False Then
                                    If DtPr.DayOfWeek <> DayOfWeek.Saturday Then
                                        bExit = True
                                    End If
                                End If
                            End While
                        Next
                    Catch ex As Exception

                    End Try

                    RP.Data_Produzione = DtPr
                    RP.OrdineTerzista = False
                    RP.DDTTerzista = False
                    RP.Eseguito = False
                    RP.AggiornareQtaPronta = False
                    ' Only the row for the last cycle in the list updates the ready quantity.
                    If IterCiclo = Mag.CicliLavoraziones.Count Then
                        RP.AggiornareQtaPronta = True
                    End If
                    RP.RifMovMag = 0
                    Simula_CaricaRiga_ScriviQta(RP)
                    PianiProduzione_Righe.Add(RP)

                    LastVar = CStr(Conv(C.Variante, VariantType.String))
                Next
            End If

        Next
        ' Purchase quantities are computed once, after every order row and every queued
        ' semi-finished row has been processed. By then, needs for the same item and variant are
        ' already merged.
        Simula_CalcolaQtaDaOrdinare(TipoMagazDaAnalizzarePerApprov, bIgnoraImpegnato)

    End Sub

    ''' <summary>
    ''' Receives each production row by reference just before it is added to PianiProduzione_Righe.
    ''' The body is empty, so rows are added as built.
    ''' </summary>
    Public Sub Simula_CaricaRiga_ScriviQta(ByRef PPR As PianiProduzione_Riga)
        '--------------------------------
        'NOTA PER RIGA IN RIPASSO: Non deve fare nulla
        '--------------------------------

    End Sub


End Class
