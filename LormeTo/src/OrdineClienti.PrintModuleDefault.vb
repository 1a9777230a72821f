' Sets the default print layout for customer orders and adds rows to the order. Two overrides fill
' in header, footer and detail print fields: each field is a string key plus a fixed list of
' arguments passed to SetPrintFieldValue, and some choices depend on whether a logo file exists,
' on IsCliente and on the Gea global flags for lots and car workshops. AggiungiRigaOrdine appends
' one row built from an article's master data. EsplodiDistintaBase rebuilds OrdiniCliente_Righe,
' replacing selected rows with the components returned for them, and then sets the list-view
' reload flag.
Imports ClsB_Base

Partial Public Class OrdineClienti

    Inherits Documenti

    ''' <summary>
    ''' Header and footer defaults: every field key is the prefix "Table." for columns of the
    ''' document's own table, "COLL.", "VAR." or "CONST." for other sources, or another table name
    ''' such as TA_PAGAM or MA_AUTOMOBILI. The later GBL_AUTOFFICINE blocks call SetPrintFieldValue
    ''' again for keys already set above.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)

        ' A print named "LABEL" returns at once, so none of the defaults below are set for it.
        Select Case NameOfPrint

            Case "LABEL"

                Exit Sub

        End Select

        Dim Temp As String, sNameOfPrint As String

        ' The logo file is looked up under the application path. When it exists, the logo is
        ' placed as an image whose key embeds the logo name, and the sender block gets all-zero
        ' values. When it does not exist, the company name is printed at font size 16 and the
        ' sender block is given its own position values instead.
        If ClsB_Base.IO.IOExist(ClsB_Base.IO.IO_GetFileName_AppPath(GetCOMPANY_LOGO())) Then

            sNameOfPrint = "CONST." & GetCOMPANY_LOGO()
            SetPrintFieldValue(sNameOfPrint, 1, 1, 0, 0, 0, 1, 0, "Logo", DbClass_Module_Struct_Type.Image, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

            sNameOfPrint = "COLL.ANAG_MITTENTE"
            SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 10, 80, "Mittente", , True, "Arial", 8, False, False, False, "Arial", 8, False, True, "", "", 1)

        Else

            sNameOfPrint = "VAR.COMPANY"
            SetPrintFieldValue(sNameOfPrint, 1, 1, 10, 2, 0, 1, 0, "Mittente", , True, "Arial", 16, False, False, False, "Arial", 8, False, True, "", "", 1)

            sNameOfPrint = "COLL.ANAG_MITTENTE"
            SetPrintFieldValue(sNameOfPrint, 1, 1.6, 10, 5, 0, 10, 80, "Mittente", , True, "Arial", 8, False, False, False, "Arial", 8, False, True, "", "", 1)

        End If

        ' The heading for the goods-destination block is "Dest.Merce" when IsCliente() is true and
        ' "Dest./Mitt.Merce" otherwise.
        Temp = "Dest.Merce"

        If Not IsCliente() Then Temp = "Dest./Mitt.Merce"

        sNameOfPrint = "COLL.ANAG_DESTMERCE"
        SetPrintFieldValue(sNameOfPrint, 1, 5, 9.5, 8.5, 0, 10, 80, Temp, , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.ANAG_INTFATTURA"
        SetPrintFieldValue(sNameOfPrint, 11, 5, 19.5, 8.5, 0, 10, 80, "Spett.le", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        ' With the car-workshop flag on, COLL.ANAG_DESTMERCE is set again with the heading
        ' "Spett.le". COLL.ANAG_INTFATTURA is set again with zeros for the four values that follow
        ' the key.
        If Gea.GetGBL_AUTOFFICINE() Then

            sNameOfPrint = "COLL.ANAG_DESTMERCE"
            SetPrintFieldValue(sNameOfPrint, 1, 5, 9.5, 8.5, 0, 10, 80, "Spett.le", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

            sNameOfPrint = "COLL.ANAG_INTFATTURA"
            SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 10, 80, "Spett.le", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        End If

        ' This and the other contact and registry fields below pass zeros for the four values
        ' after the key, while the fields printed in the header grid get explicit values.
        sNameOfPrint = "COLL.ANAG_TEL"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 20, "Telefono", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.ANAG_FAX"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 20, "Fax", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.ANAG_EMAIL"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 50, "Indirizzo e-mail", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.ANAG_PEC"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 50, "PEC invio fatture", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.ANAG_SDI"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 8, "Cod.SDI invio fatture", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.TIPODOCUMENTO"
        SetPrintFieldValue(sNameOfPrint, 1, 9, 4.8, 9.8, 0, 1, 16, "Tipo Documento", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_NUMERO_ES"
        SetPrintFieldValue(sNameOfPrint, 5, 9, 6.8, 9.8, 0, 1, 7, "Num.Doc.", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_DATAORD"
        SetPrintFieldValue(sNameOfPrint, 7, 9, 9.8, 9.8, 0, 1, 0, "Data Doc.", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_CLIFAT"
        SetPrintFieldValue(sNameOfPrint, 10, 9, 11.3, 9.8, 0, 1, 0, "Cod.C", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.ANAG_PARTITAIVA"
        SetPrintFieldValue(sNameOfPrint, 11.5, 9, 14.3, 9.8, 0, 1, 0, "Partita IVA", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.ANAG_CODFISCALE"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 0, "Codice Fiscale", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_VSRIF"
        SetPrintFieldValue(sNameOfPrint, 14.5, 9, 18.3, 9.8, 0, 1, 20, "Vs.Riferimento", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        ' VAR.PAGE ends the header row at 19.5, the same right-hand value used by the invoicing
        ' block, the bank field and the totals.
        sNameOfPrint = "VAR.PAGE"
        SetPrintFieldValue(sNameOfPrint, 18.5, 9, 19.5, 9.8, 0, 1, 0, "Pag.", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_PAGAM"
        SetPrintFieldValue(sNameOfPrint, 1, 10, 6.8, 10.8, 0, 1, 0, "Cod.", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "TA_PAGAM.TA_DESCRI"
        SetPrintFieldValue(sNameOfPrint, 2, 10, 6.8, 10.8, 0, 1, 22, "Pagamento", , True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_BANCAAPP"
        SetPrintFieldValue(sNameOfPrint, 7, 10, 19.5, 10.8, 0, 1, 40, "Banca", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.ANAG_AGENTE"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 0, "Agente", , True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.ANAG_SUBAGENTE"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 0, "SubAgente", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.ANAG_VETTORE"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 0, "Vettore", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        ' DETAILSPACE is the detail-rows area ("RIGHE"). In the workshop branch it is set again
        ' starting at 12 instead of 11, because the vehicle fields take values 11 to 11.8.
        sNameOfPrint = "COLL.DETAILSPACE"
        SetPrintFieldValue(sNameOfPrint, 1, 11, 19.5, 23.8, 0, 100, 0, "RIGHE", , False, "", 8, True, True, True, "", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.TOTORD_IMPONLORDO"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 16, "Impon.Lordo", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.TOTORD_PIUSPESE"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 16, "Impon. + Spese", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_DATACONS"
        SetPrintFieldValue(sNameOfPrint, 1, 24, 6.8, 24.8, 0, 1, 22, "Data Prevista Consegna", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_SPIMB"
        SetPrintFieldValue(sNameOfPrint, 7, 24, 8.8, 24.8, 0, 1, 11, "S.Imballo", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_SPTRASP"
        SetPrintFieldValue(sNameOfPrint, 9, 24, 10.8, 24.8, 0, 1, 11, "S.Trasporto", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_SPMONTAGGIO"
        SetPrintFieldValue(sNameOfPrint, 11, 24, 12.8, 24.8, 0, 1, 11, "S.Montaggio", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_SPINCASSO"
        SetPrintFieldValue(sNameOfPrint, 13, 24, 14.8, 24.8, 0, 1, 11, "Sp.Incasso", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = Table & ".TO_NOTE"
        SetPrintFieldValue(sNameOfPrint, 1, 25, 14.8, 26.8, 0, 4, 45, "Note", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.TOTORD_IMPON"
        SetPrintFieldValue(sNameOfPrint, 15, 24, 19.5, 24.8, 0, 1, 16, "Totale Impon.", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.TOTORD_IVA"
        SetPrintFieldValue(sNameOfPrint, 15, 25, 19.5, 25.8, 0, 1, 16, "Totale IVA", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        ' The currency key uses the index suffix "(1)" on TO_VALUTA. It shares the 18–19.5 span of
        ' the COLL.TOTORD line.
        sNameOfPrint = Table & ".TO_VALUTA(1)"
        SetPrintFieldValue(sNameOfPrint, 18, 26, 19.5, 26.8, 0, 1, 4, ".", , True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.TOTORD"
        SetPrintFieldValue(sNameOfPrint, 15, 26, 19.5, 26.8, 0, 1, 16, "Totale Documento", , True, "Arial", 0, True, True, True, "Arial", 8, False, True, "", "", 1)

        ' The text constant and the signature image both start at 15, 27. The image extends to
        ' 28.8 instead of 27.8.
        sNameOfPrint = "CONST.(1)"
        SetPrintFieldValue(sNameOfPrint, 15, 27, 19.5, 27.8, 0, 1, 0, "Per Accettazione", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        sNameOfPrint = "COLL.FIRMA_DESTINATARIO"
        SetPrintFieldValue(sNameOfPrint, 15, 27, 19.5, 28.8, 0, 1, 0, "Per Accettazione (Immagine)", DbClass_Module_Struct_Type.Image, True, "Arial", 18, True, True, False, "Arial", 8, False, True, "", "", 1)


        ' Vehicle data for the workshop layout: plate and kilometres come from the order table,
        ' while make, model and chassis come from MA_AUTOMOBILI.
        If Gea.GetGBL_AUTOFFICINE() Then

            sNameOfPrint = Table & ".TO_CLERK_TARGA"
            SetPrintFieldValue(sNameOfPrint, 1, 11, 3.8, 11.8, 0, 1, 0, "Targa", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

            sNameOfPrint = "MA_AUTOMOBILI.MA_MARCA"
            SetPrintFieldValue(sNameOfPrint, 4, 11, 9.8, 11.8, 0, 1, 30, "Marca", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

            sNameOfPrint = "MA_AUTOMOBILI.MA_MODELLO"
            SetPrintFieldValue(sNameOfPrint, 10, 11, 16.8, 11.8, 0, 1, 30, "Modello", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

            sNameOfPrint = Table & ".TO_CLERK_KM"
            SetPrintFieldValue(sNameOfPrint, 17, 11, 19.5, 11.8, 0, 1, 6, "KM", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

            sNameOfPrint = "MA_AUTOMOBILI.MA_TELAIO"
            SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 30, "Telaio", , True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

            sNameOfPrint = "COLL.DETAILSPACE"
            SetPrintFieldValue(sNameOfPrint, 1, 12, 19.5, 23.8, 0, 100, 0, "RIGHE", , False, "", 8, True, True, True, "", 8, False, True, "", "", 1)

        End If

        ' General conditions go in the lowest block, 28 to 29.5, with a font size of 6 and 5 in
        ' the argument where most fields pass 1.
        sNameOfPrint = "COLL.CONDIZIONI_GENERALI"
        SetPrintFieldValue(sNameOfPrint, 1, 28, 19, 29.5, 0, 5, 0, "Condizioni Generali", , True, "Arial", 6, False, False, True, "Arial", 8, False, True, "", "", 1)

    End Sub

    ''' <summary>
    ''' Detail-row defaults: the second argument gives the column order. Article code, description,
    ''' unit and quantity take 1 to 4. The price and discount columns are numbered from NumCol. The
    ''' optional lot and VAT columns are appended after them.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_Detail_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)

        Dim sNameOfPrint As String

        Dim NumCol As Integer
        Dim ColPos_Pre As Integer
        Dim ColPos_Sc1 As Integer
        Dim ColPos_Sc2 As Integer
        Dim ColPos_Sc3 As Integer
        Dim ColPos_Imp As Integer
        Dim DontUseNumCol As Boolean

        ' Discounted price, the three weights and the variant are set with 0 as their column
        ' argument, unlike the numbered columns below.
        sNameOfPrint = "DETAIL.PREZZOSCONTATO"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 9, "Prz.Scon.", , True, "Arial", 0, True, True, False, "Arial", 8, True, False, "", "", 1)

        sNameOfPrint = "DETAIL.PESOLORDO"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 7, "LordoKg", , True, "Arial", 0, True, True, False, "Arial", 8, True, False, "", "", 1)

        sNameOfPrint = "DETAIL.PESOTARA"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 7, "Tara Kg", , True, "Arial", 0, True, True, False, "Arial", 8, True, False, "", "", 1)

        sNameOfPrint = "DETAIL.PESONETTO"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 7, "Peso Kg", , True, "Arial", 0, True, True, False, "Arial", 8, True, False, "", "", 1)

        sNameOfPrint = "DETAIL.DO_ART"
        SetPrintFieldValue(sNameOfPrint, 1, 0, 0, 0, 0, 1, 18, "Cod.Articolo", , True, "Arial", 0, True, True, False, "Arial", 8, True, True, "", "", 1)

        sNameOfPrint = "DETAIL.DO_DESCRART"
        SetPrintFieldValue(sNameOfPrint, 2, 0, 0, 0, 0, 1, 32, "Descrizione", , True, "Arial", 0, True, True, False, "Arial", 8, True, True, "", "", 1)

        sNameOfPrint = "DETAIL.DO_VAR"
        SetPrintFieldValue(sNameOfPrint, 0, 0, 0, 0, 0, 1, 4, "Var.", , True, "Arial", 0, True, True, False, "Arial", 8, True, True, "", "", 1)

        sNameOfPrint = "DETAIL.DO_UNMIS"
        SetPrintFieldValue(sNameOfPrint, 3, 0, 0, 0, 0, 1, 3, "U.M", , True, "Arial", 0, True, True, False, "Arial", 8, True, True, "", "", 1)

        sNameOfPrint = "DETAIL.DO_QTA"
        SetPrintFieldValue(sNameOfPrint, 4, 0, 0, 0, 0, 1, 6, "Quant.", , True, "Arial", 0, True, True, False, "Arial", 8, True, False, "", "", 1)

        ' Fissi ogni volta
        NumCol = 4
        ColPos_Pre = NumCol + 1
        ColPos_Sc1 = NumCol + 2
        ColPos_Sc2 = NumCol + 3
        ColPos_Sc3 = NumCol + 4
        ColPos_Imp = NumCol + 5
        DontUseNumCol = False
        NumCol = NumCol + 5

        sNameOfPrint = "DETAIL.DO_PREZZO"
        SetPrintFieldValue(sNameOfPrint, ColPos_Pre, 0, 0, 0, 0, 1, 9, "Prezzo", , True, "Arial", 0, True, True, False, "Arial", 8, True, False, "", "", 1)

        sNameOfPrint = "DETAIL.DO_SC1"
        SetPrintFieldValue(sNameOfPrint, ColPos_Sc1, 0, 0, 0, 0, 1, 6, "Sconti", , True, "Arial", 0, True, True, False, "Arial", 8, True, False, "", "", 1)

        ' The second and third discounts have an empty heading and a width of 3, so only DO_SC1
        ' carries the "Sconti" label.
        sNameOfPrint = "DETAIL.DO_SC2"
        SetPrintFieldValue(sNameOfPrint, ColPos_Sc2, 0, 0, 0, 0, 1, 3, "", , True, "Arial", 0, True, False, False, "Arial", 8, True, False, "", "", 1)

        sNameOfPrint = "DETAIL.DO_SC3"
        SetPrintFieldValue(sNameOfPrint, ColPos_Sc3, 0, 0, 0, 0, 1, 3, "", , True, "Arial", 0, True, False, False, "Arial", 8, True, False, "", "", 1)

        sNameOfPrint = "DETAIL.IMPORTO"
        SetPrintFieldValue(sNameOfPrint, ColPos_Imp, 0, 0, 0, 0, 1, 9, "Importo", , True, "Arial", 0, True, True, False, "Arial", 8, True, False, "", "", 1)

        ' Each enabled option advances NumCol before it is used. With both the lots and workshop
        ' flags on, the lot column gets 10 and the VAT column 11. With only the workshop flag on,
        ' the VAT column gets 10.
        If Gea.GetGBL_LOTTI() Then

            NumCol = NumCol + 1
            sNameOfPrint = "DETAIL.DO_LOTTO1"
            SetPrintFieldValue(sNameOfPrint, NumCol, 0, 0, 0, 0, 1, 8, "Lotto", , True, "Arial", 0, True, True, False, "Arial", 8, True, False, "", "", 1)

        End If

        If Gea.GetGBL_AUTOFFICINE() Then

            NumCol = NumCol + 1
            sNameOfPrint = "DETAIL.DO_PERCIVA"
            SetPrintFieldValue(sNameOfPrint, NumCol, 0, 0, 0, 0, 1, 5, "IVA", , True, "Arial", 0, True, True, False, "Arial", 8, True, False, "", "", 1)

        End If

    End Sub

    ''' <summary>
    ''' Appends one row for the article iCodArt and returns 0 when it succeeds. Any exception raised
    ''' while the row is built or added is caught and reported as 212, and in that case no row is
    ''' added.
    ''' </summary>
    Function AggiungiRigaOrdine(ByVal iCodArt As String, ByVal iVar As String, ByVal iQta As GEA_Quantita, Optional ByVal bIsPassivo As Boolean = True) As Long

        Try

            ' The article is loaded through Maga so that its description, unit of measure, prices
            ' and counter-accounts can be copied into the row.
            Dim MA As Maga = New Maga(iCodArt, False, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)
            Dim RD As OrdiniCliente_Riga
            ' Assigning Nothing resets RD before SetDefault fills in its defaults, so no values
            ' are left over.
            RD = Nothing
            RD.SetDefault()
            RD.Prodotto.Art = iCodArt
            RD.Prodotto.DescrArt = MA.Descri
            RD.Prodotto.Var = iVar
            RD.Prodotto.Qta = iQta

            ' The caller's quantity may carry no unit. An empty unit falls back to the article's
            ' first unit, UnMis1, while a unit that was passed in is kept.
            If RD.Prodotto.Qta.UnMis = "" Then RD.Prodotto.Qta.UnMis = MA.UnMis1

            ' bIsPassivo defaults to True. True takes the purchase price and purchase
            ' counter-account, False takes the sale price and sale counter-account.
            If bIsPassivo Then

                RD.Prodotto.Pre = MA.PrezzoAcquisto
                RD.Prodotto.Contropartita = MA.ContrAcq

            Else

                RD.Prodotto.Pre = MA.PrezzoVendita
                RD.Prodotto.Contropartita = MA.ContrVen

            End If

            OrdiniCliente_Righe.Add(RD)

        Catch ex As Exception

            Return 212

        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Rebuilds the row list in its original order. A row is replaced by its components only when
    ''' its quantity is above zero, its article code matches an entry in CodiciDaEsplodere, and the
    ''' explosion returns at least one component. Every other row is copied unchanged.
    ''' </summary>
    Sub EsplodiDistintaBase(ByVal CodiciDaEsplodere As ArrayList)

        Try

            ' The new list is built in OTemp and assigned to OrdiniCliente_Righe only at the end.
            ' If an exception is thrown partway, it is swallowed and the original rows stay as
            ' they were.
            Dim OTemp As Collection = New Collection
            ClearCollection(OTemp)

            Dim Found As Boolean

            For Each OriginalRD As OrdiniCliente_Riga In OrdiniCliente_Righe

                Found = False

                ' Rows with zero or negative quantity are never checked against the code list, so
                ' they are always kept as they are.
                If OriginalRD.Prodotto.Qta.Qta > 0 Then

                    For Each CodiceDaEsplodere As String In CodiciDaEsplodere

                        ' Both sides are converted to strings with an empty default before
                        ' comparing. The first match ends the search, so a code listed twice
                        ' behaves the same as a code listed once.
                        If Conv(CodiceDaEsplodere, VariantType.String, "") = Conv(OriginalRD.Prodotto.Art, VariantType.String, "") Then

                            Found = True
                            Exit For

                        End If

                    Next

                End If

                If Not Found Then

                    OTemp.Add(OriginalRD)
                    Continue For

                End If


                ' An empty component collection leaves the original row in place rather than
                ' dropping it.
                Dim OComp As Collection = Gea.Documenti_EsplodiDistintaBase(OriginalRD.Prodotto, IsCliente())

                If OComp.Count < 1 Then

                    OTemp.Add(OriginalRD)
                    Continue For

                End If

                ' Example: one row for article A whose explosion returns two components becomes
                ' two rows in the same position. Row A itself is not kept.
                For Each RD As Documenti_Riga In OComp

                    Dim RDS As OrdiniCliente_Riga = Nothing
                    RDS.SetDefault()

                    RDS.Prodotto = RD

                    ' The component's price is taken from LeggiListinoCompleto for the component's
                    ' article, variant and quantity, replacing whatever price the component
                    ' carried.
                    RDS.Prodotto.Pre = LeggiListinoCompleto(RD.Art, RD.Var, RD.Qta.Qta, Nothing)

                    ' The planned and actual delivery dates and the planned production date are
                    ' copied from the exploded row to each of its components.
                    RDS.DataPCons = OriginalRD.DataPCons
                    RDS.DataRCons = OriginalRD.DataRCons
                    RDS.DataPProd = OriginalRD.DataPProd

                    OTemp.Add(RDS)

                Next

            Next

            OrdiniCliente_Righe = OTemp
            ' The reload flag is set only after the new list has been assigned, which happens only
            ' when no exception occurred.
            LoadListView_RowManagement_Accesso_Avvenuto = True

        Catch ex As Exception

        End Try

    End Sub

End Class
