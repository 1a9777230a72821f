' Builds and saves warehouse movements for assembly and processing. Component rows are unloaded
' according to the product's bill of materials, either plain or per size/colour cell, and the
' finished product is loaded in the same movement. Documenti_CreaAssemblaggio does this for a
' collection of document lines. Produzione_CreaAssemblaggio handles a single product: it can route
' everything through a subcontractor's warehouse with a second return movement, adds accessories
' listed on the linked client order, and may register a production lot. Produzione_CreaLavorazione
' turns one variant of a product into another. Produzione_CreaAssemblaggio then passes the
' quantities to the referenced client and supplier orders through
' Produzione_CreaAssemblaggio_ModificaOrdine, which finds each order via
' Produzione_CreaAssemblaggio_GetIDOrd.
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports System.Collections.ObjectModel
Imports System.Data.Common
Imports ClsB_Base.Global
Imports LormeTo.GERES_Base
Imports LormeTo.GEAEDI_Base
Imports DorroVo.Sistema


Partial Public Module Gea

#Region "DOCUMENTI"

    ''' <summary>
    ''' Creates one assembly movement for all lines of iProdotti, using the lavorazione causale and
    ''' iMagaz as both source and destination. A line adds nothing if its article has no bill of
    ''' materials or its quantity is zero or negative. Returns the saved movement's Numero, or 0
    ''' without saving when no line qualified.
    ''' </summary>
    Public Function Documenti_CreaAssemblaggio(iClsFather As DBClass, iDataMov As Date, iMagaz As String, iNote As String, iProgetto As String, iProdotti As Collection) As Long
        ' Set as soon as any line produces rows; it guards the save at the end, so a movement with
        ' no rows is never stored.
        Dim lSalvato As Boolean = False
        Dim lClsMovMag As New MovimentoMagazzino(0, True, Nothing, iClsFather)

        lClsMovMag.DataMov = ClsB_Base.Conv(iDataMov, VariantType.Date)
        lClsMovMag.Causale = GetGBL_CAUSALI_LAVORAZIONE()
        lClsMovMag.MagazProv = iMagaz
        lClsMovMag.MagazDest = iMagaz
        lClsMovMag.Note = iNote
        lClsMovMag.Progetto = iProgetto
        ' Starts the row list empty so that only the rows built below are saved.
        ClearCollection(lClsMovMag.MovimentiMagazzino_Righe)

        For Each lCls_DocRiga As Documenti_Riga In iProdotti

            Dim lClsMaga As New Maga(ClsB_Base.Conv(lCls_DocRiga.Art, VariantType.String), True)
            ' The size/colour bill of materials takes priority; the plain bill is checked only
            ' when the article has no size/colour bill.
            If lClsMaga.HasDistintaBase_TC Then
                If lCls_DocRiga.Qta.Qta > 0 Then
                    lSalvato = True
                    Dim wMovRig As New MovimentiMagazzino_Riga
                    Dim lClsMagaSing As New Maga(lCls_DocRiga.Art, False)
                    ' The size and colour tables give the grid dimensions over which the line's
                    ' Qta_TC is scanned.
                    Dim lTaglie As New TaglieColori("T", lClsMagaSing.TC_Taglie)
                    Dim lColori As New TaglieColori("C", lClsMagaSing.TC_Colori)

                    Dim wNumRigheColori As Integer = lColori.TaglieColori_Righe.Count
                    Dim wNumRigheTaglie As Integer = lTaglie.TaglieColori_Righe.Count

                    Dim CriC As Integer = 0
                    Dim CriT As Integer = 0

                    Dim wQtaTot As Single
                    ' Qta_TC is read with the colour as row and the size as column, and only
                    ' non-zero cells pull components. Example: 4 pieces in colour 2, size 3 with a
                    ' component quantity of 1.5 unload 6, and the component's own Qta_TC is
                    ' multiplied by 4.
                    For CriC = 1 To wNumRigheColori
                        For CriT = 1 To wNumRigheTaglie
                            wQtaTot = CampoMemoRigaColonna(lCls_DocRiga.Qta.Qta_TC, CriC, CriT)
                            If wQtaTot <> 0 Then
                                ' Loads the component list for this one cell; the constructor
                                ' takes the size index before the colour index, the opposite order
                                ' to the grid read above.
                                Dim lClsDist As New Distinta_TC(lCls_DocRiga.Art, "", CriT, CriC)
                                For Each lDistTCBas As Distinta_TC_DistintaBase In lClsDist.DistintaBases
                                    ' Components without the ScaricareComponente flag are not
                                    ' unloaded.
                                    If lDistTCBas.ScaricareComponente Then
                                        wMovRig.Art = lDistTCBas.CodFiglio
                                        wMovRig.Var = lDistTCBas.VarFiglio
                                        wMovRig.Magaz = iMagaz
                                        wMovRig.MagazCon = iMagaz
                                        ' Component rows only unload stock, so the load quantity
                                        ' is set to zero.
                                        wMovRig.QtaCar = GEAQTA_SetQta(wMovRig.QtaCar, 0, "")
                                        wMovRig.QtaScar = GEAQTA_SetQta(wMovRig.QtaScar, lDistTCBas.Qta * wQtaTot, GEAQTA_Moltiplica(lDistTCBas.Qta_TC, wQtaTot))
                                        lClsMovMag.MovimentiMagazzino_Righe.Add(wMovRig)
                                    End If
                                Next
                            End If
                        Next
                    Next
                    ' After the components, the same row object is set to describe the finished
                    ' product. It is loaded with the full line quantity, including its size/colour
                    ' detail, and carries the line's serial numbers.
                    wMovRig.Art = lCls_DocRiga.Art
                    wMovRig.Var = lCls_DocRiga.Var
                    wMovRig.Magaz = iMagaz
                    wMovRig.MagazCon = iMagaz

                    wMovRig.QtaScar = GEAQTA_SetQta(wMovRig.QtaScar, 0, "")
                    wMovRig.QtaCar = lCls_DocRiga.Qta
                    wMovRig.Matricole = lCls_DocRiga.Matr
                    lClsMovMag.MovimentiMagazzino_Righe.Add(wMovRig)
                End If
            Else
                ' Plain bill of materials: each component is unloaded at its per-unit quantity
                ' times the line total, with no variant. Example: a line quantity of 10 and a
                ' component quantity of 2 unload 20.
                If lClsMaga.HasDistintaBase Then
                    If lCls_DocRiga.Qta.Qta > 0 Then
                        lSalvato = True
                        Dim wMovRig As New MovimentiMagazzino_Riga
                        Dim aClsDist As Maga_DistintaBase
                        For Each aClsDist In lClsMaga.DistintaBases
                            If aClsDist.ScaricareComponente Then
                                wMovRig.Art = aClsDist.CodFiglio
                                wMovRig.Var = ""
                                wMovRig.Magaz = iMagaz
                                wMovRig.MagazCon = iMagaz
                                wMovRig.QtaCar = GEAQTA_SetQta(wMovRig.QtaCar, 0)
                                ' GEAQTA_Moltiplica scales the line quantity by the component
                                ' factor, so the size/colour split of the unload follows the
                                ' assembled product.
                                wMovRig.QtaScar = GEAQTA_SetQta(wMovRig.QtaScar, aClsDist.Qta * lCls_DocRiga.Qta.Qta, GEAQTA_Moltiplica(lCls_DocRiga.Qta, aClsDist.Qta).Qta_TC)
                                lClsMovMag.MovimentiMagazzino_Righe.Add(wMovRig)
                            End If
                        Next
                        wMovRig.Art = lCls_DocRiga.Art
                        wMovRig.Var = lCls_DocRiga.Var
                        wMovRig.Magaz = iMagaz
                        wMovRig.MagazCon = iMagaz

                        wMovRig.QtaScar = GEAQTA_SetQta(wMovRig.QtaScar, 0)
                        wMovRig.QtaCar = lCls_DocRiga.Qta
                        wMovRig.Matricole = lCls_DocRiga.Matr
                        lClsMovMag.MovimentiMagazzino_Righe.Add(wMovRig)
                    End If
                End If
            End If
        Next

        If lSalvato Then
            ' Numero is read only after this save.
            lClsMovMag.Salva(True)
            Return lClsMovMag.Numero
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Builds the movement that produces QtaProd of CodProd, with TipoEstr selecting the mode.
    ''' CONST_OPZ_ASS unloads the bill of materials; CONST_OPZ_ASS_TERZISTA does the same inside the
    ''' Terzista warehouse and then books the return to Magaz; any other value loads only the
    ''' product and any order accessories. Returns the Numero of the first movement, or 0 without
    ''' saving when an assembly is requested for a product with no bill of materials. Exceptions are
    ''' rethrown unchanged, and NOT_USED is never read.
    ''' </summary>
    Public Function Produzione_CreaAssemblaggio(TipoEstr As String, DataMov As Date, Magaz As String, iCausale As String, CodProd As String, QtaProd As GEA_Quantita, Terzista As String, iProgetto As String, RifOrdCli As Long, StatoOrdCli As String, RifOrdFor As Long, StatoOrdFor As String, Lotto As String, NOT_USED As String) As Long
        Dim PRODUZIONE_CreaAssemblaggio_ID As Long = 0
        Try
            Dim lPronto As Boolean = True

            Dim ClsMovMag As New MovimentoMagazzino

            Dim lClsMaga As New Maga(CodProd, True)

            'HEADER
            ClsMovMag.DataMov = ClsB_Base.Conv(DataMov, VariantType.Date)
            ClsMovMag.Causale = iCausale
            ClsMovMag.MagazProv = Magaz
            ClsMovMag.MagazDest = Magaz
            ' For a subcontractor assembly, the whole first movement stays inside the Terzista
            ' warehouse.
            If TipoEstr = CONST_OPZ_ASS_TERZISTA Then
                ClsMovMag.MagazProv = Terzista
                ClsMovMag.MagazDest = Terzista
            End If
            ClsMovMag.Progetto = iProgetto
            ' The note records the product description and code, prefixed with AS:.
            ClsMovMag.Note = "AS:" & lClsMaga.Descri & " (" & CodProd & ")"
            ClearCollection(ClsMovMag.MovimentiMagazzino_Righe)

            Dim ClsMovMagRig As New MovimentiMagazzino_Riga

            ClsMovMagRig.Art = CodProd
            ClsMovMagRig.Var = ""

            ' A product with a production cycle is loaded in the GBL_VARIANTE_GREZZO variant
            ' instead of with an empty variant.
            If lClsMaga.HasCiclo Then
                ClsMovMagRig.Var = GBL_VARIANTE_GREZZO
            End If

            ' lPronto is True only when the variant is empty; it later decides whether the orders'
            ' produced quantity or launched quantity grows.
            If ClsB_Base.Conv(ClsMovMagRig.Var, VariantType.String) = "" Then
                lPronto = True
            Else
                lPronto = False
            End If

            ClsMovMagRig.Magaz = Magaz

            ClsMovMagRig.MagazCon = Magaz
            If TipoEstr = CONST_OPZ_ASS_TERZISTA Then
                ClsMovMagRig.Magaz = Terzista
                ClsMovMagRig.MagazCon = Terzista
            End If

            ' The product row loads the full QtaProd, including its size/colour split, and carries
            ' the lot code passed in.
            ClsMovMagRig.QtaCar = GEAQTA_SetQta(ClsMovMagRig.QtaCar, QtaProd.Qta, QtaProd.Qta_TC)
            ClsMovMagRig.QtaScar = GEAQTA_SetQta(ClsMovMagRig.QtaScar, 0, "")

            ClsMovMagRig.Lotto = Lotto

            ClsMovMag.MovimentiMagazzino_Righe.Add(ClsMovMagRig)

            If TipoEstr = CONST_OPZ_ASS Or TipoEstr = CONST_OPZ_ASS_TERZISTA Then

                ' Even a size/colour product needs the main bill of materials. Exit Function
                ' leaves before any save with the result still 0, and the message adds this hint
                ' when size/colour handling is enabled.
                If lClsMaga.DistintaBases.Count = 0 Then
                    Dim MsgTag As String = Traduci("Il prodotto indicato non è stato trovato o non possiede distinta base")
                    If GetGBL_TAGLIECOLORI() Then
                        MsgTag &= vbNewLine & Traduci("Inserire la distinta base principale anche se si tratta di una distinta per Taglie/Colori")
                    End If
                    Messaggio(MsgTag)
                    Exit Function
                End If

                ' Uses the same per-cell scan as Documenti_CreaAssemblaggio: colour as row and
                ' size as column of QtaProd.Qta_TC, with each non-zero cell multiplying that
                ' cell's component quantities.
                If lClsMaga.HasDistintaBase_TC Then
                    Dim aClsTaglie As New TaglieColori("T", lClsMaga.TC_Taglie)
                    Dim aClsColori As New TaglieColori("C", lClsMaga.TC_Colori)

                    Dim wNumRigheColori As Integer = aClsColori.TaglieColori_Righe.Count
                    Dim wNumRigheTaglie As Integer = aClsTaglie.TaglieColori_Righe.Count

                    Dim CriC As Integer = 0
                    Dim CriT As Integer = 0

                    Dim wQtaTot As Single
                    For CriC = 1 To wNumRigheColori
                        For CriT = 1 To wNumRigheTaglie
                            wQtaTot = CampoMemoRigaColonna(QtaProd.Qta_TC, CriC, CriT)
                            If wQtaTot <> 0 Then
                                Dim lClsDist As New Distinta_TC(CodProd, "", CriT, CriC)
                                For Each lDistTCBas As Distinta_TC_DistintaBase In lClsDist.DistintaBases
                                    If lDistTCBas.ScaricareComponente Then
                                        ClsMovMagRig.Art = lDistTCBas.CodFiglio
                                        ClsMovMagRig.Var = lDistTCBas.VarFiglio
                                        ClsMovMagRig.Magaz = Magaz
                                        ClsMovMagRig.MagazCon = Magaz
                                        If TipoEstr = CONST_OPZ_ASS_TERZISTA Then
                                            ClsMovMagRig.Magaz = Terzista
                                            ClsMovMagRig.MagazCon = Terzista
                                        End If
                                        ClsMovMagRig.QtaCar = GEAQTA_SetQta(ClsMovMagRig.QtaCar, 0, "")
                                        ClsMovMagRig.QtaScar = GEAQTA_SetQta(ClsMovMagRig.QtaScar, lDistTCBas.Qta * wQtaTot, GEAQTA_Moltiplica(lDistTCBas.Qta_TC, wQtaTot))
                                        ' Component rows carry no lot; only the product row does.
                                        ClsMovMagRig.Lotto = ""
                                        ClsMovMag.MovimentiMagazzino_Righe.Add(ClsMovMagRig)
                                    End If
                                Next
                            End If
                        Next
                    Next
                Else
                    For Each aClsDist As Maga_DistintaBase In lClsMaga.DistintaBases
                        If aClsDist.ScaricareComponente Then
                            ClsMovMagRig.Art = aClsDist.CodFiglio
                            ClsMovMagRig.Var = ""
                            ClsMovMagRig.Magaz = Magaz
                            ClsMovMagRig.MagazCon = Magaz
                            If TipoEstr = CONST_OPZ_ASS_TERZISTA Then
                                ClsMovMagRig.Magaz = Terzista
                                ClsMovMagRig.MagazCon = Terzista
                            End If
                            ClsMovMagRig.QtaCar = GEAQTA_SetQta(ClsMovMagRig.QtaCar, 0)
                            ' Example: QtaProd 3 and a component quantity of 4 unload 12 of that
                            ' component.
                            ClsMovMagRig.QtaScar = GEAQTA_SetQta(ClsMovMagRig.QtaScar, aClsDist.Qta * QtaProd.Qta, GEAQTA_Moltiplica(QtaProd, aClsDist.Qta).Qta_TC)
                            ClsMovMagRig.Lotto = ""
                            ClsMovMag.MovimentiMagazzino_Righe.Add(ClsMovMagRig)
                        End If
                    Next
                End If

            End If


            ' When a client order is referenced, the accessories listed on its rows for this
            ' product are unloaded as well.
            If RifOrdCli > 0 Then
                Dim lClsOrd As New OrdineClienti
                Dim IDOrd As Long = Produzione_CreaAssemblaggio_GetIDOrd(RifOrdCli, True)
                lClsOrd = New OrdineClienti(IDOrd, True)
                If lClsOrd.Exist Then
                    Dim coll As New Collection
                    For Each lOrdRig As OrdiniCliente_Riga In lClsOrd.OrdiniCliente_Righe
                        If UCase(ClsB_Base.Conv(lOrdRig.Prodotto.Art, VariantType.String)) = UCase(ClsB_Base.Conv(CodProd, VariantType.String)) Then
                            ' Articoli_Accessori holds one accessory per line in the form
                            ' article;quantity. Each order row matching CodProd contributes its
                            ' own list. Example: a line ART9;2 with QtaProd 5 unloads 10 of ART9.
                            Dim contAccessori As Integer = ClsB_Base.NRigheCampoMemo(lOrdRig.Prodotto.Articoli_Accessori)
                            Dim k As Integer = 0
                            For k = 1 To contAccessori
                                Dim iArt As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(lOrdRig.Prodotto.Articoli_Accessori, k, 1, ";"), VariantType.String)
                                Dim iQta As Single = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(lOrdRig.Prodotto.Articoli_Accessori, k, 2, ";"), VariantType.Single)
                                ClsMovMagRig.Art = iArt
                                ClsMovMagRig.Var = ""
                                ClsMovMagRig.Magaz = Magaz
                                ClsMovMagRig.MagazCon = Magaz
                                If TipoEstr = CONST_OPZ_ASS_TERZISTA Then
                                    ClsMovMagRig.Magaz = Terzista
                                    ClsMovMagRig.MagazCon = Terzista
                                End If
                                ClsMovMagRig.QtaCar = GEAQTA_SetQta(ClsMovMagRig.QtaCar, 0)
                                ClsMovMagRig.QtaScar = GEAQTA_SetQta(ClsMovMagRig.QtaScar, iQta * QtaProd.Qta, GEAQTA_Moltiplica(QtaProd, iQta).Qta_TC)
                                ClsMovMagRig.Lotto = ""
                                ClsMovMag.MovimentiMagazzino_Righe.Add(ClsMovMagRig)
                            Next
                        End If
                    Next
                End If
            End If

            ' Numero is read after this save; it is the value returned to the caller and linked to
            ' the lot below.
            Dim lret As Integer = ClsMovMag.Salva(True)

            PRODUZIONE_CreaAssemblaggio_ID = ClsMovMag.Numero

            ' Second movement, for the subcontractor case only: the product leaves Terzista and is
            ' loaded into Magaz, as a pair of rows in which each warehouse is the other's
            ' counterpart.
            If TipoEstr = CONST_OPZ_ASS_TERZISTA Then
                ClsMovMag = New MovimentoMagazzino
                ClsMovMag.DataMov = ClsB_Base.Conv(DataMov, VariantType.Date)
                ClsMovMag.Causale = iCausale
                ClsMovMag.MagazProv = Terzista
                ClsMovMag.MagazDest = Magaz
                ClsMovMag.Progetto = iProgetto
                ClearCollection(ClsMovMag.MovimentiMagazzino_Righe)

                'CARICO RIENTRO TERZISTA
                ClsMovMagRig.Art = CodProd
                ClsMovMagRig.Var = ""
                If lClsMaga.HasCiclo Then
                    ClsMovMagRig.Var = GBL_VARIANTE_GREZZO
                End If
                ClsMovMagRig.Magaz = Terzista
                ClsMovMagRig.MagazCon = Magaz
                ' The resulting row has a load of 0 and an unload of QtaProd at Terzista.
                ClsMovMagRig.QtaCar = GEAQTA_SetQta(ClsMovMagRig.QtaScar, 0)
                ClsMovMagRig.QtaScar = GEAQTA_SetQta(ClsMovMagRig.QtaCar, QtaProd.Qta, QtaProd.Qta_TC)
                ClsMovMagRig.Lotto = Lotto
                ClsMovMag.MovimentiMagazzino_Righe.Add(ClsMovMagRig)

                ClsMovMagRig.Art = CodProd
                ClsMovMagRig.Var = ""
                If lClsMaga.HasCiclo Then
                    ClsMovMagRig.Var = GBL_VARIANTE_GREZZO
                End If
                ClsMovMagRig.Magaz = Magaz
                ClsMovMagRig.MagazCon = Terzista
                ' The matching row loads QtaProd into Magaz, with Terzista as counterpart.
                ClsMovMagRig.QtaCar = GEAQTA_SetQta(ClsMovMagRig.QtaCar, QtaProd.Qta, QtaProd.Qta_TC)
                ClsMovMagRig.QtaScar = GEAQTA_SetQta(ClsMovMagRig.QtaScar, 0)
                ClsMovMagRig.Lotto = Lotto
                ClsMovMag.MovimentiMagazzino_Righe.Add(ClsMovMagRig)

                ClsMovMag.Salva(True)
            End If

            ' Orders are updated only after the movements are saved; a reference of 0 skips the
            ' update.
            Produzione_CreaAssemblaggio_ModificaOrdine(RifOrdCli, ClsB_Base.Conv(StatoOrdCli, VariantType.String), True, TipoEstr, CodProd, QtaProd.Qta, QtaProd.Qta_TC, lPronto)

            Produzione_CreaAssemblaggio_ModificaOrdine(RifOrdFor, ClsB_Base.Conv(StatoOrdFor, VariantType.String), False, TipoEstr, CodProd, QtaProd.Qta, QtaProd.Qta_TC, lPronto)

            If TipoEstr = CONST_OPZ_ASS Or TipoEstr = CONST_OPZ_ASS_TERZISTA Then
                'ASSEMBLAGGI - LOTTI
                If GetGBL_LOTTI() And Lotto <> "" Then
                    Dim lMag As String = Magaz
                    If GetGBL_LOTTI_SempreGBL_MAGAZ() Then
                        lMag = GetGBL_MAGAZ()
                    End If
                    Dim lClsLotti As New LottiProduzione(lMag, CodProd, "", Lotto)
                    Dim wLOT As String = Lotto
                    Dim nLOT As Integer = 0
                    ' Finds a free lot code by appending a counter to the original code. If L7
                    ' exists, L7 followed by a hyphen and ConvNSConZero(1, 3) is tried next, then
                    ' counter 2, and so on. Each attempt builds on the original code, never on the
                    ' previous attempt.
                    Do While lClsLotti.Exist
                        nLOT = nLOT + 1
                        Lotto = wLOT & "-" & ConvNSConZero(nLOT, 3)
                        lClsLotti = New LottiProduzione(lMag, CodProd, "", Lotto)
                    Loop
                    ' The lot code actually used is stored in
                    ' Produzione_CreaAssemblaggio_LottoGen.
                    Produzione_CreaAssemblaggio_LottoGen = Lotto
                    ' The lot is tied to the first movement's number, and Magaz is recorded as
                    ' production warehouse even when lMag differs. GeneraDistintaBaseLotti is
                    ' called before Salva.
                    lClsLotti.RifMovMag = PRODUZIONE_CreaAssemblaggio_ID
                    lClsLotti.QtaProd = QtaProd
                    lClsLotti.MagazProd = Magaz
                    lClsLotti.DataProd = ClsB_Base.Conv(DataMov, VariantType.Date)
                    lClsLotti.GeneraDistintaBaseLotti(QtaProd)
                    lClsLotti.Salva(True)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
        ' Exceptions are passed on to the caller.
        Produzione_CreaAssemblaggio = PRODUZIONE_CreaAssemblaggio_ID
    End Function
    ''' <summary>
    ''' Resolves an external order number to an internal ID. It tries the order type's series with
    ''' the current year, then each of the three previous years, and returns the first positive key
    ''' found, so the most recent year wins. IsCliente picks the client or the supplier order type.
    ''' Example: RifOrd 120, not found this year but found last year, returns last year's key.
    ''' </summary>
    Private Function Produzione_CreaAssemblaggio_GetIDOrd(RifOrd As String, IsCliente As Boolean) As Long
        Dim lClsOrdiniCliente As New OrdineClienti
        ' Default used when no year matches: the reference itself, converted to Long.
        Dim IDOrd As Long = RifOrd
        Dim i As Integer
        For i = Now.Year To Now.Year - 3 Step -1
            Dim tOrd As String = GBL_TIPOORDINE_ORDINE
            If Not IsCliente Then
                tOrd = GBL_TIPOORDINE_ORDFOR
            End If

            Dim NumEst As New GEA_Numero_Esterno
            Dim tipoOrd As TipoOrdine = GetTipoOrd(tOrd)
            NumEst.Serie = ClsB_Base.Conv(tipoOrd.Serie, VariantType.String)
            NumEst.Numero = ClsB_Base.Conv(RifOrd, VariantType.Long)
            NumEst.Anno = ClsB_Base.Conv(i, VariantType.Integer)
            Dim RetID As Long = lClsOrdiniCliente.GetPK(NumEst)
            If RetID > 0 Then
                IDOrd = ClsB_Base.Conv(RetID, VariantType.String)
                Exit For
            End If
        Next
        Return IDOrd
    End Function
    ''' <summary>
    ''' Adds the produced quantity to every row of the referenced order whose article matches
    ''' CodProd, ignoring case; each matching row receives the full quantity. A finished product
    ''' (IsPronto) adds to QtaPro; otherwise the assembly modes add to QtaLan and other modes change
    ''' nothing. A non-empty StatoOrd replaces the order status before the save, and a RifOrd of 0
    ''' or less does nothing.
    ''' </summary>
    Private Sub Produzione_CreaAssemblaggio_ModificaOrdine(RifOrd As String, StatoOrd As String, IsCliente As Boolean, TipoLav As String, CodProd As String, Qta As Single, Qta_TC As String, IsPronto As Boolean)
        If RifOrd > 0 Then
            Dim lClsOrditmp As New OrdineClienti
            Dim IDOrd As Long = Produzione_CreaAssemblaggio_GetIDOrd(RifOrd, IsCliente)
            lClsOrditmp = New OrdineClienti(IDOrd, True)
            If lClsOrditmp.Exist Then
                Dim coll As New Collection
                For Each lOrdRig As OrdiniCliente_Riga In lClsOrditmp.OrdiniCliente_Righe
                    If UCase(ClsB_Base.Conv(lOrdRig.Prodotto.Art, VariantType.String)) = UCase(ClsB_Base.Conv(CodProd, VariantType.String)) Then
                        If IsPronto Then
                            Dim Curqta As New GEA_Quantita
                            Curqta = GEAQTA_SetQta(Curqta, Qta, Qta_TC)
                            lOrdRig.QtaPro = GEAQTA_Somma(lOrdRig.QtaPro, Curqta)
                        Else
                            If TipoLav = CONST_OPZ_ASS Or TipoLav = CONST_OPZ_ASS_TERZISTA Then
                                Dim Curqta As New GEA_Quantita
                                Curqta = GEAQTA_SetQta(Curqta, Qta, Qta_TC)
                                lOrdRig.QtaLan = GEAQTA_Somma(lOrdRig.QtaLan, Curqta)
                            End If
                        End If
                    End If
                    ' Every row, changed or not, is collected so the full set can be written back
                    ' as the order's rows.
                    coll.Add(lOrdRig)
                Next
                lClsOrditmp.OrdiniCliente_Righe = coll
                If StatoOrd <> "" Then
                    lClsOrditmp.Stato = StatoOrd
                End If
                lClsOrditmp.Salva(True, Nothing, Nothing, 0, True)
            End If
        End If
    End Sub

#End Region


#Region "PRODUZIONE x LOTTI"

    'RITORNA NUMERO DI ID DOCUMENTO DI LAV
    Public Function Produzione_CreaLavorazione(DataMov As Date, Magaz As String, Causale As String, CodProd As String, QtaProd As GEA_Quantita, DaVar As String, AVar As String, Progetto As String, RifOrdCli As Long, StatoOrdCli As String, RifOrdFor As Long, StatoOrdFor As String, Optional wLotto As String = "") As Integer
        ' Books one processing movement in Magaz. It loads QtaProd of CodProd in variant AVar,
        ' unloads the source material, saves, and passes the quantities to the orders. The result
        ' is Numero narrowed with CInt, which raises OverflowException for values outside the
        ' Integer range.
        Dim PRODUZIONE_CreaLavorazione_ID As Long = 0
        Try
            Dim lPronto As Boolean = True

            Dim ClsMovMag As New MovimentoMagazzino

            'HEADER
            ClsMovMag.DataMov = ClsB_Base.Conv(DataMov, VariantType.Date)
            ClsMovMag.Causale = Causale
            ClsMovMag.MagazProv = Magaz
            ClsMovMag.MagazDest = Magaz
            ClsMovMag.Progetto = Progetto
            ClearCollection(ClsMovMag.MovimentiMagazzino_Righe)

            Dim lClsMaga As New Maga(CodProd, True)

            Dim ClsMovMagRig As New MovimentiMagazzino_Riga
            ClsMovMagRig.Art = CodProd
            ClsMovMagRig.Var = AVar

            ' As in Produzione_CreaAssemblaggio, an empty target variant marks the result as
            ' finished.
            If ClsB_Base.Conv(ClsMovMagRig.Var, VariantType.String) = "" Then
                lPronto = True
            Else
                lPronto = False
            End If

            ClsMovMagRig.Magaz = Magaz
            ClsMovMagRig.MagazCon = Magaz
            ClsMovMagRig.QtaCar = GEAQTA_SetQta(ClsMovMagRig.QtaCar, QtaProd.Qta, QtaProd.Qta_TC)
            ClsMovMagRig.QtaScar = GEAQTA_SetQta(ClsMovMagRig.QtaScar, 0)
            ClsMovMagRig.Lotto = wLotto
            ClsMovMag.MovimentiMagazzino_Righe.Add(ClsMovMagRig)

            Dim lExistMaga As Boolean = True

            ' With no source variant, the source is the product's derived-cycle article, and a
            ' zero ratio counts as 1. With no derived article, the product itself is unloaded in
            ' the GBL_VARIANTE_GREZZO variant at ratio 1. Example: a ratio of 0.5 with QtaProd 10
            ' unloads 5.
            If DaVar = "" Then
                ClsMovMagRig.Art = lClsMaga.Cicli_Deriv_Cod
                ClsMovMagRig.Var = lClsMaga.Cicli_Deriv_Var

                Dim lQtaDaScaricare As Single = lClsMaga.Cicli_Deriv_Qta

                If lQtaDaScaricare = 0 Then
                    lQtaDaScaricare = 1
                End If

                If ClsB_Base.Conv(ClsMovMagRig.Art, VariantType.String) = "" Then
                    ClsMovMagRig.Art = CodProd
                    ClsMovMagRig.Var = GBL_VARIANTE_GREZZO
                    lQtaDaScaricare = 1
                End If

                ClsMovMagRig.QtaScar = GEAQTA_SetQta(ClsMovMagRig.QtaScar, lQtaDaScaricare * QtaProd.Qta, GEAQTA_Moltiplica(QtaProd, lQtaDaScaricare).Qta_TC)
            Else
                ' With a source variant, the same product moves from DaVar to AVar one for one,
                ' size/colour split included.
                ClsMovMagRig.Art = CodProd
                ClsMovMagRig.Var = DaVar
                ClsMovMagRig.QtaScar = GEAQTA_SetQta(ClsMovMagRig.QtaScar, QtaProd.Qta, QtaProd.Qta_TC)
            End If

            ' The unload row is added only when it has an article, and it carries the same lot
            ' code as the load row.
            If ClsB_Base.Conv(ClsMovMagRig.Art, VariantType.String) <> "" Then
                ClsMovMagRig.Magaz = Magaz
                ClsMovMagRig.MagazCon = Magaz
                ClsMovMagRig.QtaCar = GEAQTA_SetQta(ClsMovMagRig.QtaCar, 0)
                ClsMovMagRig.Lotto = wLotto
                ClsMovMag.MovimentiMagazzino_Righe.Add(ClsMovMagRig)
            End If

            ' Numero is read after this save and becomes the function result.
            Dim wRitSAve As Integer = ClsMovMag.Salva(True)

            PRODUZIONE_CreaLavorazione_ID = ClsMovMag.Numero

            ' The order updates receive an empty TipoLav.
            Produzione_CreaLavorazione_ModificaOrdine(RifOrdCli, ClsB_Base.Conv(StatoOrdCli, VariantType.String), True, "", CodProd, QtaProd.Qta, QtaProd.Qta_TC, lPronto)

            Produzione_CreaLavorazione_ModificaOrdine(RifOrdFor, ClsB_Base.Conv(StatoOrdFor, VariantType.String), False, "", CodProd, QtaProd.Qta, QtaProd.Qta_TC, lPronto)

        Catch ex As Exception
            Throw
        End Try
        Return CInt(PRODUZIONE_CreaLavorazione_ID)
    End Function

#End Region


End Module
