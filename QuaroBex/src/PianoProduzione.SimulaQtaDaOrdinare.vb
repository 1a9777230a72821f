' Simulates purchase needs for a production plan. Simula_AggiungiComponente checks one component's
' stock against the quantity to produce. A shortfall either becomes a new row in
' PianiProduzione_Simula_RigheOrdCli, to be exploded as a semi-finished item, or is added up per
' article and variant in PianiProduzione_Simula_RigheDaOrdinare through Simula_AddQtaNecessaria.
' Simula_CalcolaQtaDaOrdinare must run after those calls: it re-checks each accumulated row, tries
' substitute codes, replaces the collection with only the rows still to buy, and copies the
' substitution log into Note. Every decision is also written as a diagnostic line whose second
' argument sets its level.
Imports LormeTo
Imports ClsB_Base.[Global]

Partial Public Class PianoProduzione
    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' Decides whether one component needs purchasing, exploding or nothing, by comparing QtaDaProd
    ''' with stock minus commitments minus minimum stock.
    ''' </summary>
    Private Sub Simula_AggiungiComponente(CodComponente As String, VarComponente As String, ByVal QtaDaProd As LormeTo.GEA_Quantita, ByVal QtaGiaInLav As LormeTo.GEA_Quantita, DataScad As Date, RifOrd As Long, GGProdPadre As Integer, TipoMagazDaAnalizzarePerApprov As String)
        Dim oMAGA As New Maga(Conv(CodComponente, VariantType.String, ""), True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        ' The unit is set before QtaDaProd is stored in either collection, so stored rows carry
        ' the article's first unit of measure.
        QtaDaProd.UnMis = Conv(oMAGA.UnMis1, VariantType.String, "")
        Dim GGProd As Integer = Conv(oMAGA.GG_PRODUZIONE, VariantType.Integer, "")

        Dim mGiacenza As GEA_Quantita = New GEA_Quantita
        ' Stock is counted from the day after Gea.GetGBL_DATACH_MAGAZ up to a far-future date. A
        ' value equal to Gea.GetGBL_MAGAZ reads only that warehouse, an empty string reads the ""
        ' warehouse, and any other code adds the Gea.GetGBL_MAGAZ stock to the stock of the named
        ' code.
        Select Case TipoMagazDaAnalizzarePerApprov
            Case Gea.GetGBL_MAGAZ  'SOLO MAGAZZINO DI REPARTO
                mGiacenza = oMAGA.GetGiacenza_GEAQTA(Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, Conv(VarComponente, VariantType.String, ""), Gea.GetGBL_MAGAZ)(0)
            Case "" 'MAGAZZINO PRODUZIONE
                mGiacenza = oMAGA.GetGiacenza_GEAQTA(Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, Conv(VarComponente, VariantType.String, ""), "")(0)
            Case Else '(TOTALI PRODUZIONE E REPARTO)
                Dim mCodice As String
                mCodice = oMAGA.Codice
                mGiacenza = oMAGA.GetGiacenza_GEAQTA(Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, Conv(VarComponente, VariantType.String, ""), Gea.GetGBL_MAGAZ)(0)
                Dim oGiacProd As GEA_Quantita = oMAGA.GetGiacenza_GEAQTA(Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, Conv(VarComponente, VariantType.String, ""), TipoMagazDaAnalizzarePerApprov)(0)
                mGiacenza = Gea.GEAQTA_Somma(mGiacenza, oGiacProd)
        End Select


        Dim mImpegnato As GEA_Quantita = New GEA_Quantita
        mImpegnato = Gea.GEAQTA_SetQta(mImpegnato, 0!, "")
        ' Commitments use the same three-way warehouse choice as the stock above, so both figures
        ' cover the same warehouses.
        Select Case TipoMagazDaAnalizzarePerApprov
            Case Gea.GetGBL_MAGAZ  'SOLO MAGAZZINO DI REPARTO
                mImpegnato = oMAGA.GetImpegnato_GEAQTA(Conv(VarComponente, VariantType.String, ""), Gea.GetGBL_MAGAZ, #12/31/2100#)
            Case "" 'MAGAZZINO PRODUZIONE
                mImpegnato = oMAGA.GetImpegnato_GEAQTA(Conv(VarComponente, VariantType.String, ""), "", #12/31/2100#)
            Case Else '(TOTALI PRODUZIONE E REPARTO)
                mImpegnato = oMAGA.GetImpegnato_GEAQTA(Conv(VarComponente, VariantType.String, ""), Gea.GetGBL_MAGAZ, #12/31/2100#)
                Dim oImpProd As GEA_Quantita = oMAGA.GetImpegnato_GEAQTA(Conv(VarComponente, VariantType.String, ""), TipoMagazDaAnalizzarePerApprov, #12/31/2100#)
                mImpegnato = Gea.GEAQTA_Somma(mImpegnato, oImpProd)
        End Select

        Dim mDISPONIBILE As GEA_Quantita = Gea.GEAQTA_Sottrae(mGiacenza, mImpegnato)
        Dim mStr As String
        mStr = "Cod.Art." + Conv(CodComponente, VariantType.String, "")
        mStr = mStr + "/" + Conv(VarComponente, VariantType.String, "")
        mStr = mStr + ", Qta per Prod.:" + Conv(QtaDaProd.Qta, VariantType.String, "")
        mStr = mStr + ", Giacenza:" + Conv(mGiacenza.Qta, VariantType.String, "")
        mStr = mStr + ", Impegnato:" + Conv(mImpegnato.Qta, VariantType.String, "")
        mStr = mStr + ", Giac.Min:" + Conv(oMAGA.GIACMIN.Qta, VariantType.String, "")
        Simula_Esegui_ScriviDiagnostico(mStr, 1)
        ' Example: to produce 10, stock 12, committed 5, minimum 2 gives 10 > 12-5-2 = 5, so the
        ' component is short. With to produce 5 it is not (5 > 5 is false).
        If Conv(QtaDaProd.Qta, VariantType.Single, "") > Conv(mDISPONIBILE.Qta, VariantType.Single, "") - Conv(oMAGA.GIACMIN.Qta, VariantType.Single, "") Then
            ' Exploding needs a bill of materials of either kind plus the PPROD_ESPLODERE flag.
            ' Otherwise the whole QtaDaProd, not just the shortfall, is queued for purchase.
            If (oMAGA.HasDistintaBase() Or oMAGA.HasDistintaBase_TC) And oMAGA.PPROD_ESPLODERE Then
                ' provvisoriamente se il prodotto ha la distinta base, lo inserisco tra quelli da esplodere
                Simula_Esegui_ScriviDiagnostico("-Esplode Distinta Base Semilavorato", 1)
                Dim oRigOrdCli As PianiProduzione_Simula_RigaOrdCli
                oRigOrdCli.Art = Conv(CodComponente, VariantType.String, "")
                oRigOrdCli.Var = Conv(VarComponente, VariantType.String, "")
                oRigOrdCli.RifOrd = RifOrd
                oRigOrdCli.LottoOrdine = ""
                oRigOrdCli.DataConsegnaOrdine = #1/1/2000#
                oRigOrdCli.ComponentiAccessori = ""
                oRigOrdCli.QtaDaProdurre = QtaDaProd
                oRigOrdCli.QtaGiaInLav = QtaGiaInLav
                oRigOrdCli.DataScad = DataScad
                ' Lead time adds up down the tree. With a parent at 3 days and this item at 2, the
                ' new row carries 5.
                oRigOrdCli.GGProd = Conv(GGProdPadre, VariantType.Integer, "") + Conv(GGProd, VariantType.Integer, "")
                PianiProduzione_Simula_RigheOrdCli.Add(oRigOrdCli)
            Else
                Simula_Esegui_ScriviDiagnostico("-Da Ordinare", 1)
                Simula_AddQtaNecessaria(Conv(CodComponente, VariantType.String, ""), Conv(VarComponente, VariantType.String, ""), QtaDaProd)
            End If
        Else
            Simula_Esegui_ScriviDiagnostico("-Disponibilità OK", 1)
        End If
    End Sub


    ''' <summary>
    ''' Adds QtaOrd to the pending purchase row for Art/Var, creating the row on first use.
    ''' </summary>
    Private Sub Simula_AddQtaNecessaria(Art As String, Var As String, QtaOrd As GEA_Quantita)
        Dim mChiave As String
        ' The key pads the article to 18 and the variant to 4 characters, so each article/variant
        ' pair maps to one entry.
        mChiave = ConvSSFixedLength(Art, 18, False) + ConvSSFixedLength(Var, 4, False)

        If Conv(mChiave, VariantType.String, "") = "" Then Exit Sub

        Dim oRigaDeOrd As PianiProduzione_Simula_RigaDaOrdinare = Nothing

        oRigaDeOrd.Art = Conv(Art, VariantType.String, "")
        oRigaDeOrd.Var = Conv(Var, VariantType.String, "")
        oRigaDeOrd.QtaNecessaria = QtaOrd

        Try
            ' Indexing a VB Collection by a missing key throws. The empty Catch then keeps the
            ' freshly built row holding just QtaOrd.
            oRigaDeOrd = PianiProduzione_Simula_RigheDaOrdinare(mChiave)

            ' An existing row is summed, then removed and re-added, because the collection's item
            ' is not updated in place. Example: 5 stored plus 3 gives one row of 8, now at the end
            ' of the collection.
            oRigaDeOrd.QtaNecessaria = Gea.GEAQTA_Somma(oRigaDeOrd.QtaNecessaria, QtaOrd)
            PianiProduzione_Simula_RigheDaOrdinare.Remove(mChiave)
        Catch ex As Exception
        End Try

        PianiProduzione_Simula_RigheDaOrdinare.Add(oRigaDeOrd, mChiave)

    End Sub


    ''' <summary>
    ''' Turns the accumulated needs into purchase proposals and records any component swaps.
    ''' </summary>
    Sub Simula_CalcolaQtaDaOrdinare(ByVal TipoMagazDaAnalizzarePerApprov As String, ByVal bIgnoraImpegnato As Boolean)
        Simula_Esegui_ScriviDiagnostico("", 0)
        Simula_Esegui_ScriviDiagnostico("PROPOSTE D'ACQUISTO", 0)
        Dim mPianiProduzione_Simula_RigheDaOrdinare_TEMP As New Collection

        ClearCollection(mPianiProduzione_Simula_RigheDaOrdinare_TEMP)
        Dim oRigaN As PianiProduzione_Simula_RigaDaOrdinare

        For Each oRigaN In PianiProduzione_Simula_RigheDaOrdinare
            ' The row is rebuilt by Simula_CalcolaQtaDaOrdinare_VerificaDispo, which fills the
            ' stock, committed, on-order and to-buy figures shown in the diagnostics.
            oRigaN = Simula_CalcolaQtaDaOrdinare_VerificaDispo(Conv(oRigaN.Art, VariantType.String, ""), Conv(oRigaN.Var, VariantType.String, ""), oRigaN.QtaNecessaria, TipoMagazDaAnalizzarePerApprov, bIgnoraImpegnato)
            Dim mGiacMin As Single = 0
            Dim mCodSost As String = ""
            ' Substitutes are tried only when something must be bought. The minimum stock is read
            ' here too, so the diagnostic shows 0 for rows that need nothing.
            If oRigaN.QtaDaAcq.Qta > 0 Then
                Try
                    ' provo con il cliSost
                    Dim oMAGA As Maga = New Maga(Conv(oRigaN.Art, VariantType.String, ""), True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    mGiacMin = oMAGA.GIACMIN.Qta
                    If Conv(oMAGA.LISTA_CodiciSostituzione, VariantType.String, "") <> "" Then
                        ' The substitution codes are a memo field holding one code per line. They
                        ' are tried in order, and the first one that covers the need wins.
                        Dim mNR As Integer = NRigheCampoMemo(Conv(oMAGA.LISTA_CodiciSostituzione, VariantType.String, ""))
                        For i = 1 To mNR
                            Dim mCliSost As String = Conv(RigaCampoMemo(Conv(oMAGA.LISTA_CodiciSostituzione, VariantType.String, ""), i), VariantType.String, "")
                            ' A substitute is checked against the full needed quantity, with the
                            ' original row's variant.
                            Dim oRigaSost As PianiProduzione_Simula_RigaDaOrdinare = Simula_CalcolaQtaDaOrdinare_VerificaDispo(Conv(mCliSost, VariantType.String, ""), Conv(oRigaN.Var, VariantType.String, ""), oRigaN.QtaNecessaria, TipoMagazDaAnalizzarePerApprov, bIgnoraImpegnato)
                            If oRigaSost.QtaDaAcq.Qta = 0 Then
                                ' Each swap appends a line "<CH>;qty to buy;original
                                ' article;substitute" to Simula_CambioComponenti, which this
                                ' method never clears.
                                Simula_CambioComponenti = Simula_CambioComponenti + "<CH>;" + Conv(oRigaN.QtaDaAcq.Qta, VariantType.String, "") + ";" + Conv(oRigaN.Art, VariantType.String, "") + ";" + Conv(oRigaSost.Art, VariantType.String, "") + vbCrLf
                                ' The to-buy quantity loses the whole need and the need becomes
                                ' zero. Example: to buy 4, need 10 gives -6, so the row is dropped
                                ' below. Any exception leaves the row as it was.
                                oRigaN.QtaDaAcq = Gea.GEAQTA_Sottrae(oRigaN.QtaDaAcq, oRigaN.QtaNecessaria)
                                oRigaN.QtaNecessaria = Gea.GEAQTA_Sottrae(oRigaN.QtaNecessaria, oRigaN.QtaNecessaria)
                                mCodSost = oRigaSost.Art
                                Exit For
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try
            End If
            ' Only rows still short are kept, but every row, kept or not, gets the two diagnostic
            ' lines.
            If oRigaN.QtaDaAcq.Qta > 0 Then
                mPianiProduzione_Simula_RigheDaOrdinare_TEMP.Add(oRigaN)
            End If
            Dim mStr As String = ""

            mStr = mStr + "Art." + Conv(oRigaN.Art, VariantType.String, "")
            mStr = mStr + " " + Conv(oRigaN.DescArt, VariantType.String, "")
            mStr = mStr + ", Fornit.Abit." + Conv(oRigaN.CodForn, VariantType.String, "")
            mStr = mStr + ", Qta x Prod.(A):" + Conv(oRigaN.QtaNecessaria.Qta, VariantType.String, "")
            mStr = mStr + ", Giacenza(B):" + Conv(oRigaN.QtaGiac.Qta, VariantType.String, "")
            mStr = mStr + ", Impegnato(C):" + Conv(oRigaN.QtaImpegn.Qta, VariantType.String, "")
            mStr = mStr + ", In Ord.Forn.(D):" + Conv(oRigaN.QtaInOrd.Qta, VariantType.String, "")
            mStr = mStr + ", Giac.Min.(E):" + Conv(mGiacMin, VariantType.String, "")

            Simula_Esegui_ScriviDiagnostico(mStr, 1)

            mStr = ""
            mStr = mStr + "Qta Da Acquistare :" + Conv(oRigaN.QtaDaAcq.Qta, VariantType.String, "")
            ' The formula is a label for the log only. The figure itself comes from
            ' Simula_CalcolaQtaDaOrdinare_VerificaDispo.
            mStr = mStr + " (=B+D-A-C-E)"
            If mCodSost <> "" Then
                mStr = mStr + ", usato cod.sost." + Conv(mCodSost, VariantType.String, "")
            End If
            Simula_Esegui_ScriviDiagnostico(mStr, 2)

        Next
        ' The original collection is replaced, so calling this again re-checks only the rows that
        ' were still to buy.
        PianiProduzione_Simula_RigheDaOrdinare = mPianiProduzione_Simula_RigheDaOrdinare_TEMP

        ' Note receives the whole swap log built up so far, including lines from earlier runs.
        Note = Simula_CambioComponenti

    End Sub


End Class
