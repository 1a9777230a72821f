' Carries out one production plan row. It checks the row against the requested causal, type and
' article, then builds and saves a warehouse movement that loads what was produced and unloads
' what was used. Causal "A" unloads bill-of-materials components, per size/colour cell when the
' article has a size/colour bill; causal "C" loads the processed variant and unloads its source
' material. The plan's rows are then rebuilt and saved, and for causal "A" with lots enabled a lot
' with a unique code is linked to the movement.
Imports System.Math
Imports LormeTo
Imports ClsB_Base
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports GarroNor


Partial Public Class PianoProduzione
	Inherits DBClass


    ''' <summary>
    ''' Returns the saved movement number on success. The early checks return 0 when causal, type or
    ''' article differ from the row, -1 when the row is already executed, -3 when the article does
    ''' not exist and -4 for causal "A" without a bill of materials. iNRiga is the 1-based position
    ''' used both to read the row and to find it again when the collection is rebuilt.
    ''' </summary>
    Public Function Esegui_Produzione(ByVal iNRiga As Integer, ByVal iCausale As String, ByVal iTipo As String, ByVal iCodArt As String, ByVal QtaLav As GEA_Quantita, ByVal Lotto As String) As Integer
        Dim Riga As PianiProduzione_Riga = PianiProduzione_Righe(iNRiga)

        ' A zero quantity means the whole planned quantity is worked, so the partial-quantity
        ' split further down never happens.
        If Conv(QtaLav.Qta, VariantType.Single) = 0 Then QtaLav = Riga.QtaPP

        If Conv(iCausale, VariantType.String) <> Conv(Riga.CAUSALE_LAVORAZIONE, VariantType.String) Then Return 0
        If Conv(iTipo, VariantType.String) <> Conv(Riga.TIPO_LAVORAZIONE, VariantType.String) Then Return 0
        If Conv(iCodArt, VariantType.String) <> Conv(Riga.Art, VariantType.String) Then Return 0
        If Riga.Eseguito Then Return -1

        Dim CodArt As String = Conv(Riga.Art, VariantType.String)

        Dim Mag2 As New Maga(CodArt, True)
        If Not Mag2.Exist Then Return -3

        If Riga.CAUSALE_LAVORAZIONE = "A" And Not Mag2.HasDistintaBase Then Return -4

        ' Goods move within one warehouse: the plan's MagazProv, or the subcontractor's code when
        ' the row names one whose registry record exists. The same code is set as source and
        ' destination on the header and on the rows.
        Dim MagC As String = Conv(MagazProv, VariantType.String)
        If Conv(Riga.Terzista, VariantType.String) <> "" Then
            Dim Ana2 = Gea.GetAnagRead(Conv(Riga.Terzista, VariantType.String))
            If Ana2.Exist Then MagC = Conv(Riga.Terzista, VariantType.String)
        End If
        ' CREA NUOVO MOVIMENTO MAGAZZINO

        Dim Mag As New MovimentoMagazzino(, , )
        Mag.DataMov = Conv(Now.Date, VariantType.Date)
        Mag.Causale = Gea.GetGBL_CAUSALI_LAVORAZIONE
        Mag.MagazProv = MagC
        Mag.MagazDest = MagC
        Mag.NumDoc.Numero = Numero
        Mag.NumDoc.Ext = "Piano Produzione"
        Mag.Progetto = Conv(Progetto, VariantType.String)
        ClearCollection(Mag.MovimentiMagazzino_Righe)

        ' Assembly: the first row loads the finished article with the worked quantity and the lot,
        ' in the raw variant when the article has a cycle.
        If Riga.CAUSALE_LAVORAZIONE = "A" Then
            'COMPONENTI DI DISTINTA BASE
            Dim RigaM As MovimentiMagazzino_Riga
            ' The same RigaM variable is reused for the component rows below; each component
            ' rewrites only the fields it assigns, so other fields keep what SetDefault and
            ' earlier assignments left.
            With RigaM
                .SetDefault()
                .Art = CodArt
                .Var = ""
                If Mag2.HasCiclo Then .Var = Gea.GBL_VARIANTE_GREZZO
                .Magaz = MagC
                .MagazCon = MagC
                .QtaCar = Gea.GEAQTA_SetQta(.QtaCar, QtaLav.Qta, QtaLav.Qta_TC)
                .QtaScar = Gea.GEAQTA_SetQta(.QtaScar, 0, "")
                .NumPP = W_Numero
                .Lotto = Lotto
                Mag.MovimentiMagazzino_Righe.Add(RigaM)
            End With

            'GESTIONE MULTI TG/clr
            If Mag2.HasDistintaBase_TC Then
                ' Size/colour bill: QtaLav.Qta_TC is read as a grid with colours as first index
                ' and sizes as second, both from 1, and each non-zero cell loads the bill for that
                ' size and colour.
                Dim Taglie As New TaglieColori("T", Mag2.TC_Taglie)
                Dim Colori As New TaglieColori("C", Mag2.TC_Colori)
                Dim n1 As Integer = Colori.TaglieColori_Righe.Count 'nClr
                Dim n2 As Integer = Taglie.TaglieColori_Righe.Count 'nTg
                Dim i1 As Integer = 0 'Indice per colori 
                Dim i2 As Integer = 0 'Indice per Tg.
                For i1 = 1 To n1
                    For i2 = 1 To n2
                        Dim qta_ As Single = CampoMemoRigaColonna(QtaLav.Qta_TC, i1, i2)
                        If qta_ <> 0 Then
                            Dim DistBase As Distinta_TC = New Distinta_TC(CodArt, String.Empty, i2, i1)
                            For Each DBR As Distinta_TC_DistintaBase In DistBase.DistintaBases
                                If DBR.ScaricareComponente Then
                                    RigaM.Art = DBR.CodFiglio
                                    RigaM.Var = DBR.VarFiglio
                                    RigaM.Magaz = MagC
                                    RigaM.MagazCon = MagC
                                    RigaM.QtaCar = Gea.GEAQTA_SetQta(RigaM.QtaCar, 0, "")
                                    ' The unload is the component quantity times the cell
                                    ' quantity, e.g. 2 per piece with 5 pieces in the cell gives
                                    ' 10; the size/colour detail scales the component's Qta_TC by
                                    ' the same cell quantity.
                                    RigaM.QtaScar = Gea.GEAQTA_SetQta(RigaM.QtaScar, DBR.Qta * qta_, Gea.GEAQTA_Moltiplica(DBR.Qta_TC, qta_))
                                    RigaM.NumPP = W_Numero
                                    RigaM.Lotto = ""
                                    Mag.MovimentiMagazzino_Righe.Add(RigaM)
                                End If
                            Next
                        End If
                    Next
                Next
            Else
                Dim MagBases As Collection = Mag2.DistintaBases
                ' Plain bill: the row's accessory components are added to the article's own
                ' components before unloading.
                MagBases = AggiungiComponentiAccessoriAdElenco(MagBases, Riga.ComponentiAccessori)
                'COMPONENTI DI DISTINTA BASE
                For Each DBR As Maga_DistintaBase In MagBases
                    If DBR.ScaricareComponente Then
                        RigaM.Art = Conv(DBR.CodFiglio, VariantType.String)
                        RigaM.Var = ""
                        RigaM.Magaz = MagC
                        RigaM.MagazCon = MagC
                        RigaM.QtaCar = Gea.GEAQTA_SetQta(RigaM.QtaCar, 0, "")
                        ' E.g. 0.5 per piece with 40 worked gives 20 unloaded; the size/colour
                        ' detail is QtaLav scaled by the component quantity.
                        RigaM.QtaScar = Gea.GEAQTA_SetQta(RigaM.QtaScar, DBR.Qta * QtaLav.Qta, Gea.GEAQTA_Moltiplica(QtaLav, DBR.Qta).Qta_TC)
                        RigaM.NumPP = W_Numero
                        RigaM.Lotto = ""
                        Mag.MovimentiMagazzino_Righe.Add(RigaM)
                    End If
                Next
            End If
        End If

        ' Processing: one row loads the article in the processed variant and a second row unloads
        ' the material it came from.
        If Riga.CAUSALE_LAVORAZIONE = "C" Then
            Dim RigaM As MovimentiMagazzino_Riga
            With RigaM
                .SetDefault()
                .Art = CodArt
                .Var = Riga.TIPO_LAVORAZIONE

                ' The cycle collection is 1-based, so Count indexes its last step. When the row's
                ' type equals that step's variant, the load is booked with an empty variant. An
                ' empty cycle list would make this index fail.
                Dim Var_LavCiclo As String = Conv(Mag2.CicliLavoraziones(Mag2.CicliLavoraziones.Count).Variante, VariantType.String)
                If Conv(Riga.TIPO_LAVORAZIONE, VariantType.String) = Conv(Var_LavCiclo, VariantType.String) Then .Var = ""

                .Magaz = MagC
                .MagazCon = MagC
                .QtaCar = Gea.GEAQTA_SetQta(.QtaCar, QtaLav.Qta, QtaLav.Qta_TC)
                .QtaScar = Gea.GEAQTA_SetQta(.QtaScar, 0, "")
                .NumPP = W_Numero
                .Lotto = Lotto
                Mag.MovimentiMagazzino_Righe.Add(RigaM)

                Dim QtaDalCiclo As Single = 1
                Dim UnMis1 As String
                UnMis1 = Mag2.UnMis1
                ' With no variant on the row, the unloaded material is the cycle's derived article
                ' and variant, scaled by its derived quantity (zero counts as 1). With no derived
                ' article, the same article's raw variant is unloaded one to one.
                If Conv(Riga.Var, VariantType.String) = "" Then
                    .Art = Conv(Mag2.Cicli_Deriv_Cod, VariantType.String)
                    .Var = Conv(Mag2.Cicli_Deriv_Var, VariantType.String)
                    If Conv(.Art, VariantType.String) = "" Then
                        Dim MagCF As New MagaRead(Mag2.Cicli_Deriv_Cod, "*")
                        .DescrArt = MagCF.Descri
                        UnMis1 = MagCF.UnMis1
                    End If
                    QtaDalCiclo = Mag2.Cicli_Deriv_Qta
                    If QtaDalCiclo = 0 Then QtaDalCiclo = 1

                    If Conv(.Art, VariantType.String) = "" Then
                        .Art = CodArt
                        .DescrArt = Mag2.Descri
                        .Var = Gea.GBL_VARIANTE_GREZZO
                        QtaDalCiclo = 1
                    End If
                Else
                    ' A variant on the row means the article itself is unloaded in that variant,
                    ' one to one.
                    .Art = CodArt
                    .DescrArt = Mag2.Descri
                    .Var = Conv(Riga.Var, VariantType.String)
                End If

                .QtaCar = Gea.GEAQTA_SetQta(.QtaCar, 0, "")
                ' E.g. derived quantity 2 with 15 worked gives 30 unloaded; this row also carries
                ' Lotto and keeps MagC from the load row.
                .QtaScar = Gea.GEAQTA_SetQta(.QtaScar, QtaDalCiclo * QtaLav.Qta, Gea.GEAQTA_Moltiplica(QtaLav, QtaDalCiclo).Qta_TC)
                .NumPP = W_Numero
                .Lotto = Lotto
                Mag.MovimentiMagazzino_Righe.Add(RigaM)
            End With
        End If


        ' The movement is saved first so that its number can be stored on the executed row and on
        ' the lot.
        Mag.Salva()
        Dim NMovMag As Long = Mag.Numero


        'Gestione quantità da lavorare. Se on c'è tutto lasciamo la differenza sulla corrente pianificazione. 
        ' Aggiungiamo una ulteriore riga con il residuo.

        Dim nR As Integer
        ' The plan rows are copied in their original order into a new collection, so the executed
        ' row can be changed and a residual row added.
        Dim PianiProduzione_Righe_1 As New Collection
        ClearCollection(PianiProduzione_Righe_1)

        nR = 0
        Dim RigaN As PianiProduzione_Riga
        Dim CambiatoQtaPP As Boolean = False
        For Each RigaO As PianiProduzione_Riga In PianiProduzione_Righe

            nR += 1
            If nR = iNRiga Then
                ' Partial work, e.g. 100 planned and 30 worked: RigaN gets 70 as planned quantity
                ' and 30 more already in progress, while the executed row keeps 30.
                If QtaLav.Qta < Riga.QtaPP.Qta Then
                    RigaN = RigaO
                    RigaN.QtaPP = Gea.GEAQTA_Sottrae(RigaO.QtaPP, QtaLav)
                    RigaN.QtaPP_GiaInLavorazione = Gea.GEAQTA_Somma(RigaN.QtaPP_GiaInLavorazione, QtaLav)
                    CambiatoQtaPP = True
                    RigaO.QtaPP = QtaLav
                End If
                ' The executed row records the movement, the operator and the date and is flagged,
                ' so a later call on it returns -1.
                RigaO.RifMovMag = NMovMag
                RigaO.OperatoreAddettoProduzione = GetSiglaOperatore()
                RigaO.Data_Produzione = Now.Date
                RigaO.Eseguito = True
            End If

            Simula_CaricaRiga_ScriviQta(RigaO)
            PianiProduzione_Righe_1.Add(RigaO)

        Next

        ' The residual row is appended after all existing rows, not next to the executed one.
        If CambiatoQtaPP Then
            Simula_CaricaRiga_ScriviQta(RigaN)
            PianiProduzione_Righe_1.Add(RigaN)
        End If

        ' setta in classe collection
        PianiProduzione_Righe = PianiProduzione_Righe_1
        Salva(True, , , , True)


        'AGGIUNTA INSERIMENTO LOTTO PRODUZIONE
        If Riga.CAUSALE_LAVORAZIONE = "A" And Gea.GetGBL_LOTTI And Lotto <> "" Then
            Dim MagazLotto As String = MagC
            If Gea.GetGBL_LOTTI_SempreGBL_MAGAZ Then MagazLotto = Gea.GetGBL_MAGAZ

            Dim Lotto_ = Lotto
            ' While the code already exists for this warehouse and article, a dash and
            ' ConvNSConZero(nL_, 3) of a rising counter are appended to the original code. Lotto
            ' is ByVal, so the caller's value is unchanged, and the movement rows keep the code
            ' that was passed in.
            Dim nL_ As Integer = 0
            Dim Lotto_1 As New LormeTo.LottiProduzione(MagazLotto, CodArt, "", Lotto)
            While Lotto_1.Exist
                nL_ += 1
                Lotto = Lotto_ & "-" & ConvNSConZero(nL_, 3)
                Lotto_1 = New LormeTo.LottiProduzione(MagazLotto, CodArt, "", Lotto)
            End While
            ' The final lot code is published through Gea for the caller.
            Gea.Produzione_CreaAssemblaggio_LottoGen = Lotto
            Lotto_1.RifMovMag = NMovMag
            Lotto_1.QtaProd = QtaLav
            Lotto_1.MagazProd = MagC
            Lotto_1.DataProd = Now.Date
            ' The lot's component breakdown is generated from the worked quantity before the lot
            ' is saved.
            Lotto_1.GeneraDistintaBaseLotti(QtaLav, #1/1/1900#)
            Lotto_1.Salva()
        End If


        ' This is the same movement number that was stored on the plan row and on the lot.
        Return Mag.Numero
    End Function

End Class
