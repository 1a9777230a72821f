' Computes how much of one article and variant must be purchased to cover a needed quantity, and
' returns that figure together with the data behind it in a PianiProduzione_Simula_RigaDaOrdinare.
' It reads the article record and finds the earliest expected delivery among open supplier orders.
' It then gathers stock, committed and on-order quantities for the chosen warehouse scope: the
' main warehouse, all warehouses when the code is empty, or the main warehouse plus any other
' given code. The shortfall is then worked out either with GEA quantity arithmetic or as a single
' number adjusted by minimum stock and minimum purchase quantity.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports System.Data.SqlClient
Imports System.Linq

Imports GarroNor

Partial Public Class PianoProduzione
    Inherits DBClass



    ''' <summary>
    ''' Passing True for bIgnoraImpegnato leaves committed stock at zero, so none of it reduces
    ''' availability.
    ''' </summary>
    Public Function Simula_CalcolaQtaDaOrdinare_VerificaDispo(
                       ByVal wCodArt As String,
                       ByVal wVar As String,
                       ByVal wQTANecessaria As GEA_Quantita, _
                       ByVal TipoMagazDaAnalizzarePerApprov As String, _
                       ByVal bIgnoraImpegnato As Boolean) As PianiProduzione_Simula_RigaDaOrdinare


        Dim wValor As New PianiProduzione_Simula_RigaDaOrdinare
        wValor.Art = wCodArt
        wValor.Var = wVar
        wvalor.QtaNecessaria = wQTANecessaria

        Dim wArtAnag As New Maga(CStr(Conv(wvalor.Art, VariantType.String, "")), False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        wValor.DescArt = CStr(Conv(wArtAnag.Descri, VariantType.String, ""))
        wValor.CodForn = CStr(Conv(wArtAnag.Forn, VariantType.String, ""))

        ' This placeholder date remains in the result when no open supplier order line matches.
        wValor.DataProxConsegna = #1/1/1900#

        Dim selT As String = ""
        Dim wTAB_TESTATE As String = "OR_TESTATA"
        Dim wTAB_DETTAGLI As String = "OR_DETTAGLIO"
        selT = selT & "SELECT DO_NUMERO, DO_PROGR, DO_DATAPCONS, TO_DATACONS "
        selT = selT & " FROM " & wTAB_DETTAGLI
        selT = selT & " INNER JOIN " & wTAB_TESTATE & " ON " & wTAB_TESTATE & ".TO_NUMERO = " & wTAB_DETTAGLI & ".DO_NUMERO "
        ' Only lines not yet fully received count, and only on supplier orders that are not in the
        ' evaded state.
        selT = selT & " WHERE DO_QTA > DO_QTACONS "
        selT = selT & " AND TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDFOR(), ConvSQL.Stringa, False)
        selT = selT & " AND TO_STATO <> " & CSQL(Gea.GBL_STATOORDINE_EVASO, ConvSQL.Stringa, False)
        selT = selT & " AND DO_ART = " & CSQL(Conv(wvalor.Art, VariantType.String, ""), ConvSQL.Stringa, False)
        selT = selT & " AND DO_VAR = " & CSQL(Conv(wvalor.Var, VariantType.String, ""), ConvSQL.Stringa, False)
        ' Sorting by line delivery date makes the single row read below the earliest delivery.
        selT = selT & " ORDER BY DO_DATAPCONS "
        Dim dbT As New DBReader(DBC_Command, DBC_CN, selT, False, Nothing, True)
        If dbT.Read Then
            wValor.DataProxConsegna = CDate(dbT.FieldValue("DO_DATAPCONS"))
            ' A line date earlier than 2000 is treated as unset, and the order header's delivery
            ' date is used in its place.
            If wvalor.DataProxConsegna < #1/1/2000# Then
                wvalor.DataProxConsegna = CDate(dbT.FieldValue("TO_DATACONS"))
            End If
        End If
        dbT.Close()
        dbT = Nothing

        Dim wValor1 As GEA_Quantita
        wValor1 = Nothing


    
            ' Stock is counted from the day after the warehouse closing date through 12/31/2100.
            ' Only the first element of the returned list is used.
            If TipoMagazDaAnalizzarePerApprov = Gea.GetGBL_MAGAZ() Then
                'Solo il magaz sotto forte
            wValor1 = wArtAnag.GetGiacenza_GEAQTA(Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, Conv(wvalor.Var, VariantType.String, ""), Gea.GetGBL_MAGAZ)(0)

        ElseIf TipoMagazDaAnalizzarePerApprov = "" Then
                'Tutti i magaz indifferenziati
            wValor1 = wArtAnag.GetGiacenza_GEAQTA(Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, Conv(wvalor.Var, VariantType.String, ""), "")(0)
            Else
                'Magaz sotto forte + magaz cliente
            Dim codiceMag As String = wArtAnag.Codice

            ' For any other code, stock is the main warehouse's stock plus the stock of the given
            ' warehouse.
            wValor1 = wArtAnag.GetGiacenza_GEAQTA(Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, Conv(wvalor.Var, VariantType.String, ""), Gea.GetGBL_MAGAZ)(0)


            Dim wValor2Appo As GEA_Quantita = wArtAnag.GetGiacenza_GEAQTA(Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, Conv(wvalor.Var, VariantType.String, ""), TipoMagazDaAnalizzarePerApprov)(0)
            wValor1 = Gea.GEAQTA_Somma(wValor1, wValor2Appo)

        End If

        Dim wImpeg As New GEA_Quantita

        ' Committed starts at zero so that, when it is ignored or when no branch below replaces
        ' it, nothing is subtracted.
        wImpeg = Gea.GEAQTA_SetQta(wImpeg, 0, "")
            If bIgnoraImpegnato = False Then
            If TipoMagazDaAnalizzarePerApprov = Gea.GetGBL_MAGAZ() Then
                'Solo il magaz sotto forte
                wImpeg = wArtAnag.GetImpegnato_GEAQTA(Conv(wvalor.Var, VariantType.String, ""), Gea.GetGBL_MAGAZ, #12/31/2100#)

            ElseIf TipoMagazDaAnalizzarePerApprov = "" Then
                'Tutti i magaz indifferenziati
                wImpeg = wArtAnag.GetImpegnato_GEAQTA(Conv(wvalor.Var, VariantType.String, ""), "", #12/31/2100#)
            Else
                'Magaz sotto forte + magaz cliente    
                wImpeg = wArtAnag.GetImpegnato_GEAQTA(Conv(wvalor.Var, VariantType.String, ""), Gea.GetGBL_MAGAZ, #12/31/2100#)
                Dim wImpegAppo As GEA_Quantita = wArtAnag.GetImpegnato_GEAQTA(Conv(wvalor.Var, VariantType.String, ""), TipoMagazDaAnalizzarePerApprov, #12/31/2100#)
                wImpeg = Gea.GEAQTA_Somma(wImpeg, wImpegAppo)
            End If

        End If

        ' On-order quantity is taken from the main warehouse, or from all warehouses when an
        ' empty warehouse code is passed.
        Dim wOrdin As GEA_Quantita = wArtAnag.GetOrdinato_GEAQTA(Conv(wvalor.Var, VariantType.String, ""), Gea.GetGBL_MAGAZ, #12/31/2100#)
        ' Unlike stock and committed, a non-empty code other than the main warehouse adds no
        ' on-order quantity of its own.
        Select Case TipoMagazDaAnalizzarePerApprov
            Case "" 'tutti
                wOrdin = wArtAnag.GetOrdinato_GEAQTA(Conv(wvalor.Var, VariantType.String, ""), "", #12/31/2100#)
        End Select


        wValor.QtaGiac = wValor1
            wvalor.QtaImpegn = wImpeg
        wvalor.QtaInOrd = wOrdin

            ' The purchase quantity defaults to zero, expressed in the article's first unit. It
            ' stays zero in the numeric branch when availability already covers the need.
            wvalor.QtaDaAcq.Qta = 0
            wvalor.QtaDaAcq.Qta_TC = "0"
            wvalor.QtaDaAcq.UnMis = wArtAnag.UnMis1

        If Gea.GetGBL_TAGLIECOLORI = True Then

                ' Availability is stock minus committed plus on order. The shortfall against the
                ' need is then clipped to non-negative values.
                Dim wGiacenzaExImpegnOrdin As GEA_Quantita = wValor1
            wGiacenzaExImpegnOrdin = Gea.GEAQTA_Sottrae(wGiacenzaExImpegnOrdin, wImpeg)
            wGiacenzaExImpegnOrdin = Gea.GEAQTA_Somma(wGiacenzaExImpegnOrdin, wOrdin)


                wValor.QtaDaAcq = Gea.GEAQTA_Sottrae(wValor.QtaNecessaria, wGiacenzaExImpegnOrdin) 'ATTENZIONE: QtaGiac puo essere anche negativa per ragioni CDL bloccante
            wValor.QtaDaAcq = Gea.GEAQTA_SoloValoriPositivi(wValor.QtaDaAcq)
            Else

            ' Example: stock 10, committed 4 and on order 2 give 8. With GIACMIN 3, a need of 7
            ' exceeds 8-3=5, so the purchase is 7+3-8=2. A QTAMIN_ACQUISTO of 5 then raises it to
            ' 5.
            Dim wGiacQta As Single = wValor1.Qta - wImpeg.Qta + wOrdin.Qta

            If wValor.QtaNecessaria.Qta > (wGiacQta - Conv(wArtAnag.GIACMIN.Qta, VariantType.Single, "")) Then


                wvalor.QtaDaAcq.Qta = CSng(wValor.QtaNecessaria.Qta + (Conv(wArtAnag.GIACMIN.Qta, VariantType.Single, "") - wGiacQta))

                If wValor.QtaDaAcq.Qta < Conv(wArtAnag.QTAMIN_ACQUISTO, VariantType.Single, "") Then wValor.QtaDaAcq.Qta = CSng(Conv(wArtAnag.QTAMIN_ACQUISTO, VariantType.Single, ""))
                ' The text form is refreshed only when a purchase is needed, and it mirrors the
                ' final number after the minimum purchase quantity has been applied.
                wValor.QtaDaAcq.Qta_TC = CStr(Conv(wvalor.QtaDaAcq.Qta, VariantType.String, ""))
            End If
        End If


        Return wValor
    End Function


End Class
