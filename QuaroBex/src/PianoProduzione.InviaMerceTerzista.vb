' Turns one production-plan row into a document for the subcontractor named on that row: a
' transport document (DDT) carrying the material to be worked, or a supplier order for the
' processing. Both public functions check that the row at the given position still has the
' caller's causale, processing type and article. They reject rows already handled, an unknown
' subcontractor or an unknown article. Otherwise they save the new document, flag the row and save
' the plan, returning 0 or a negative code on rejection and the new document number on success.
' The simulation helpers reset and fill the simulation collections and build an indented
' diagnostic text.
Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC
Partial Public Class PianoProduzione
    Inherits DBClass

    '' OPEN SALIENTI DAL PIANO PRODUZIONE ''
    Public Function Esegui_InviaMerceTerzista(iNRiga As Integer, iCausale As String, iTipo As String, iCodArt As String) As Integer
        ' The index is used on a Collection, so it counts from 1, the same way the flagging loop
        ' further down counts rows.
        Dim xRiga As PianiProduzione_Riga = PianiProduzione_Righe.Item(iNRiga)

        ' Any mismatch returns 0 before anything is created, so a call aimed at a different row
        ' has no effect.
        If Conv(iCausale, VariantType.String) <> Conv(xRiga.CAUSALE_LAVORAZIONE, VariantType.String) Then Return 0
        If Conv(iTipo, VariantType.String) <> Conv(xRiga.TIPO_LAVORAZIONE, VariantType.String) Then Return 0
        If Conv(iCodArt, VariantType.String) <> Conv(xRiga.Art, VariantType.String) Then Return 0

        If xRiga.DDTTerzista Then Return -1 'Gia evaso
        Dim CodTerzista As String = Conv(xRiga.Terzista, VariantType.String)
        Dim CFTerzista As Anag = Gea.GetAnagFromList(CodTerzista)
        ' -2 means no record was found for the subcontractor code stored on the row.
        If CFTerzista.Exist = False Then Return -2

        Dim xCodMag As String = Conv(xRiga.Art, VariantType.String)
        Dim xMag As New Maga(xCodMag, True)
        If xMag.Exist = False Then Return -3
        ' Causale "A" ships bill-of-materials components, so an article without a bill returns -4
        ' before a document is started.
        If xRiga.CAUSALE_LAVORAZIONE = "A" And xMag.HasDistintaBase = False Then Return -4
        ' Both the invoicing party and the destination are the subcontractor, and each code
        ' assignment is paired with its Cambio call.
        Dim xNewDDT As New DDTClienti
        xNewDDT.Causale = Gea.GetGBL_CAUSALI_LAVORAZIONE
        xNewDDT.CliForFat = CodTerzista
        xNewDDT.CambioCliForFat(CodTerzista)
        xNewDDT.CliForDest = CodTerzista
        xNewDDT.CambioCliForDest(CodTerzista)
        xNewDDT.Progetto = Conv(Progetto, VariantType.String)

        If xRiga.CAUSALE_LAVORAZIONE = "A" Then
            If xMag.HasDistintaBase_TC = True Then
                Dim xDB As Distinta_TC
                Dim xTaglie As New TaglieColori("T", xMag.TC_Taglie)
                Dim xColori As New TaglieColori("C", xMag.TC_Colori)
                ' Colours drive the outer loop and sizes the inner one, so the quantity memo is
                ' read as row = colour, column = size; with 2 colours and 3 sizes, six cells are
                ' checked.
                Dim nRcol As Integer = xColori.TaglieColori_Righe.Count
                Dim nRtag As Integer = xTaglie.TaglieColori_Righe.Count
                Dim cR As Integer = 0
                Dim cC As Integer = 0
                Dim TotR As Integer = nRcol
                For cR = 1 To TotR
                    Dim TotC As Integer = nRtag
                    For cC = 1 To TotC
                        Dim QtaTC As Single = CampoMemoRigaColonna(xRiga.QtaPP.Qta_TC, cR, cC)
                        If QtaTC <> 0 Then
                            ' Only cells with a non-zero quantity expand a bill, built for that
                            ' size column and colour row; a cell of 5 turns a component of
                            ' quantity 2 into 10.
                            xDB = New Distinta_TC(xCodMag, "", cC, cR)
                            For Each xE As Distinta_TC_DistintaBase In xDB.DistintaBases
                                Dim xNewRigaDoc As New Documenti_Riga
                                xNewRigaDoc.SetDefault()
                                xNewRigaDoc.Art = xE.CodFiglio
                                xNewRigaDoc.DescrArt = xE.CodFiglio_Desc
                                xNewRigaDoc.Var = xE.VarFiglio
                                Dim xMagComp As New MagaRead(xE.CodFiglio)
                                ' The warehouse description and first unit replace the values
                                ' taken from the bill entry.
                                xNewRigaDoc.DescrArt = xMagComp.Descri
                                xNewRigaDoc.Qta.UnMis = xMagComp.UnMis1
                                ' The total is component quantity times cell quantity, and the
                                ' size/colour breakdown is scaled by the same cell quantity.
                                xNewRigaDoc.Qta = Gea.GEAQTA_SetQta(xNewRigaDoc.Qta, xE.Qta * QtaTC, Gea.GEAQTA_Moltiplica(xE.Qta_TC, QtaTC))
                                xNewDDT.AggiungiRigaDaProdotto(xNewRigaDoc)
                            Next
                        End If
                    Next
                Next
            Else
                ' The plain bill is extended with the accessory components written on the plan row
                ' before the rows are built.
                Dim xEleComp As Collection = xMag.DistintaBases
                'Aggiungo all'elenco i componenti aggiuntivi
                xEleComp = AggiungiComponentiAccessoriAdElenco(xEleComp, xRiga.ComponentiAccessori)
                For Each XCom As Maga_DistintaBase In xEleComp
                    Dim xNewRigaDoc As New Documenti_Riga
                    xNewRigaDoc.SetDefault()
                    xNewRigaDoc.Art = XCom.CodFiglio
                    xNewRigaDoc.DescrArt = XCom.Descri
                    xNewRigaDoc.Var = ""
                    Dim xMagComp As New MagaRead(XCom.CodFiglio)
                    xNewRigaDoc.DescrArt = xMagComp.Descri
                    xNewRigaDoc.Qta.UnMis = xMagComp.UnMis1
                    ' Each component is scaled by the row's planned quantity, e.g. 2 per piece for
                    ' 10 pieces gives 20, with the breakdown multiplied likewise.
                    xNewRigaDoc.Qta = Gea.GEAQTA_SetQta(xNewRigaDoc.Qta, XCom.Qta * xRiga.QtaPP.Qta, Gea.GEAQTA_Moltiplica(xRiga.QtaPP, XCom.Qta).Qta_TC)
                    xNewDDT.AggiungiRigaDaProdotto(xNewRigaDoc)
                Next
            End If
        End If

        ' Causale "C" ships a single row: the row's own variant of the article, or else the
        ' article derived from its work cycles.
        If xRiga.CAUSALE_LAVORAZIONE = "C" Then
            Dim xNewRigaDoc As New Documenti_Riga
            xNewRigaDoc.SetDefault()
            Dim QtaPer1Pezzo As Single = 1
            Dim UMRole As String = xMag.UnMis1
            If Conv(xRiga.Var, VariantType.String) = "" Then
                xNewRigaDoc.Art = Conv(xMag.Cicli_Deriv_Cod, VariantType.String)
                xNewRigaDoc.Var = Conv(xMag.Cicli_Deriv_Var, VariantType.String)
                Dim TipoLav As String = ""
                ' The last cycle in the collection supplies the variant; when the row's processing
                ' type equals it, the derived variant is cleared.
                If xMag.CicliLavoraziones.Count > 0 Then TipoLav = Conv(xMag.CicliLavoraziones(xMag.CicliLavoraziones.Count).Variante, VariantType.String)
                If xMag.CicliLavoraziones.Count > 0 AndAlso Conv(xRiga.TIPO_LAVORAZIONE, VariantType.String) = Conv(TipoLav, VariantType.String) Then xNewRigaDoc.Var = ""

                If Conv(xNewRigaDoc.Art, VariantType.String) <> "" Then
                    Dim xMagComp As New MagaRead(xMag.Cicli_Deriv_Cod)
                    xNewRigaDoc.DescrArt = xMagComp.Descri
                    UMRole = xMagComp.UnMis1
                End If

                QtaPer1Pezzo = xMag.Cicli_Deriv_Qta
                ' A derived quantity of zero is treated as one per piece.
                If QtaPer1Pezzo = 0 Then QtaPer1Pezzo = 1
                ' Without a derived code, the article itself is sent in the raw-material variant
                ' at one per piece.
                If Conv(xNewRigaDoc.Art, VariantType.String) = "" Then
                    xNewRigaDoc.Art = xCodMag
                    xNewRigaDoc.DescrArt = xMag.Descri
                    xNewRigaDoc.Var = Gea.GBL_VARIANTE_GREZZO
                    QtaPer1Pezzo = 1
                End If
            Else
                ' With a row variant, the article goes out in that variant and the factor stays 1.
                xNewRigaDoc.Art = xCodMag
                xNewRigaDoc.DescrArt = xMag.Descri
                xNewRigaDoc.Var = Conv(xRiga.Var, VariantType.String)
            End If

            ' Example: 0.5 derived per piece and 40 planned gives 20, and the breakdown is scaled
            ' by 0.5.
            xNewRigaDoc.Qta = Gea.GEAQTA_SetQta(xNewRigaDoc.Qta, QtaPer1Pezzo * xRiga.QtaPP.Qta, Gea.GEAQTA_Moltiplica(xRiga.QtaPP, QtaPer1Pezzo).Qta_TC)
            ' The unit is set after the quantity so it is the derived article's unit when one was
            ' found.
            xNewRigaDoc.Qta.UnMis = UMRole
            xNewDDT.AggiungiRigaDaProdotto(xNewRigaDoc)
        End If

        ' The DDT is saved before the plan row is flagged.
        xNewDDT.Salva(True, , , , True)

        Dim COLLigCR As New Collection
        ClearCollection(COLLigCR)
        Dim cRiga As Integer = 0
        ' The rows are copied into a new collection in their original order, with the flag set
        ' only at position iNRiga, and that collection replaces the plan rows before the plan is
        ' saved.
        For Each figLiv As PianiProduzione_Riga In PianiProduzione_Righe
            cRiga += 1
            If cRiga = iNRiga Then
                figLiv.DDTTerzista = True
            End If
            COLLigCR.Add(figLiv)
        Next
        PianiProduzione_Righe = COLLigCR
        Salva(True, , , , True)

        ' On success the result is the new DDT's number.
        Return xNewDDT.Numero
    End Function

    ''' <summary>
    ''' Same checks and return codes as the DDT path, except there is no -4 check; the result is a
    ''' supplier order with the processing causale.
    ''' </summary>
    Public Function Esegui_CreaOrdiniLavorazione(iNRiga As Integer, iCausale As String, iTipo As String, iCodArt As String) As Integer
        Dim xRiga As PianiProduzione_Riga = PianiProduzione_Righe.Item(iNRiga)

        If Conv(iCausale, VariantType.String) <> Conv(xRiga.CAUSALE_LAVORAZIONE, VariantType.String) Then Return 0
        If Conv(iTipo, VariantType.String) <> Conv(xRiga.TIPO_LAVORAZIONE, VariantType.String) Then Return 0
        If Conv(iCodArt, VariantType.String) <> Conv(xRiga.Art, VariantType.String) Then Return 0

        If xRiga.OrdineTerzista Then Return -1 'Gia evaso
        Dim CodTerzista As String = Conv(xRiga.Terzista, VariantType.String)
        Dim CFTerzista As Anag = Gea.GetAnagFromList(CodTerzista)
        If CFTerzista.Exist = False Then Return -2

        Dim xCodMag As String = Conv(xRiga.Art, VariantType.String)
        Dim xMag As New Maga(xCodMag)
        If xMag.Exist = False Then Return -3

        Dim xNewOrdClie As New OrdineClienti
        xNewOrdClie.TipoDocumento = Gea.GetGBL_TIPOORDINE_ORDFOR
        xNewOrdClie.Causale = Gea.GetGBL_CAUSALI_LAVORAZIONE
        xNewOrdClie.CliForFat = CodTerzista
        xNewOrdClie.CambioCliForFat(CodTerzista)
        xNewOrdClie.CliForDest = CodTerzista
        xNewOrdClie.CambioCliForDest(CodTerzista)
        xNewOrdClie.Progetto = Conv(Progetto, VariantType.String)
        Dim xVSRif As String = ""
        ' The customer reference comes from the linked customer order only when the reference is
        ' positive and that order exists; otherwise it is empty.
        If Conv(xRiga.RifOrd, VariantType.Long) > 0 Then
            Dim xOC As OrdineClienti = New OrdineClienti(Conv(xRiga.RifOrd, VariantType.Long))
            If xOC.Exist Then
                xVSRif = Conv(xOC.VsRif, VariantType.String)
            End If
        End If
        xNewOrdClie.VsRif = Conv(xVSRif, VariantType.String)

        Dim xNewRigaDoc As New Documenti_Riga
        xNewRigaDoc.SetDefault()
        ' The order gets one row: the article with the row's processing type and its planned
        ' quantities.
        xNewOrdClie.AggiungiRigaOrdine(xRiga.Art, xRiga.TIPO_LAVORAZIONE, xRiga.QtaPP)
        xNewOrdClie.Salva(True, , , , True)

        Dim COLLigCR As New Collection
        ClearCollection(COLLigCR)
        Dim cRiga As Integer = 0
        For Each figLiv As PianiProduzione_Riga In PianiProduzione_Righe
            cRiga += 1
            If cRiga = iNRiga Then
                figLiv.OrdineTerzista = True
            End If
            COLLigCR.Add(figLiv)
        Next
        PianiProduzione_Righe = COLLigCR
        Salva(True, , , , True)

        ' On success the result is the new order's number.
        Return xNewOrdClie.Numero
    End Function

    '' OPEN ENTRATI NEL PIANO PRODUZIONE ''
    Public Sub Simula_SetUp()
        ' Empties the simulation inputs, the items to order, the plan rows and the
        ' component-change text, so a simulation starts from nothing.
        ClearCollection(PianiProduzione_Simula_RigheOrdCli)
        ClearCollection(PianiProduzione_Simula_RigheDaOrdinare)
        ClearCollection(PianiProduzione_Righe)
        Simula_CambioComponenti = ""
    End Sub

    Public Sub Simula_AggiungiArtDaProdurre(RigaOrdCli As PianiProduzione_Simula_RigaOrdCli)
        ' Rows are appended as given, with no duplicate check.
        PianiProduzione_Simula_RigheOrdCli.Add(RigaOrdCli)
    End Sub

    Private Function AggiungiComponentiAccessoriAdElenco(EleComp As Collection, ComponentiAggiuntivi As String) As Collection
        ' An exception ends the parsing, and the list is returned with whatever was added up to
        ' that point.
        Try
            ' Each memo line holds "code;quantity"; a line "ABC;2" adds component ABC with
            ' quantity 2, and lines with an empty code are skipped.
            Dim NRC As Integer = NRigheCampoMemo(ComponentiAggiuntivi)
            Dim cRiga As Integer = 0
            For cRiga = 1 To NRC
                Dim xCodMaga As String = Conv(CampoMemoRigaColonna(ComponentiAggiuntivi, cRiga, 1, ";"), VariantType.String)
                If Conv(xCodMaga, VariantType.String) <> "" Then
                    Dim xQta As Single = Conv(CampoMemoRigaColonna(ComponentiAggiuntivi, cRiga, 2, ";"), VariantType.Single)
                    Dim xMagR As New MagaRead(xCodMaga)
                    Dim xDescrMaga As String = xMagR.Descri

                    Dim NewBOM As Maga_DistintaBase
                    ' The description comes from the warehouse record, while position and note are
                    ' left empty.
                    NewBOM.CodFiglio = xCodMaga
                    NewBOM.Descri = xDescrMaga
                    NewBOM.Qta = xQta
                    NewBOM.PosDis = ""
                    NewBOM.Note = ""
                    EleComp.Add(NewBOM)
                End If
            Next

        Catch ex As Exception

        End Try
        Return EleComp
    End Function

    Private Sub Simula_Esegui_ScriviDiagnostico(Descrizione As String, livello As Integer)
        ' Each entry is prefixed by livello*3 characters built from an empty string and ends with
        ' a line break, so deeper levels appear indented.
        Simula_Diagnostico = Simula_Diagnostico & ConvSSFixedLength("", livello * 3) & Descrizione & vbCrLf
    End Sub

End Class
