' Builds the default print layout for customer delivery notes as a list of field definitions, each
' registered through a call to the inherited SetPrintFieldValue. The header method first loads the
' common fields. It then picks a header, a body band and a footer from NameOfPrint: a picking
' list, an intervention report, or any other value for a standard note. It always ends with the
' totals. The detail method does the same for the row columns, numbering them in sequence so that
' an optional lot column follows the last one used. Both overrides receive the module CM but only
' pass it to the common loaders.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class DDTClienti
    Inherits Documenti

#Region "Stampa"

#Region "Preparazione documento Fisico/Virtuale"

    ''' <summary>
    ''' Each call registers one field under the key held in Fld. The key prefix is "CONST.", "VAR.",
    ''' "COLL.", a lookup table such as TA_PAGAM, or Table for the document's own columns. Many
    ''' fields pass 0 for all four leading numbers, while the placed ones pass values such as 1, 9,
    ''' 3.8, 9.8.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)

        ' The shared fields are registered before the print-specific ones, so the defaults below
        ' are added on top of them.
        Print_LoadModuleCollection_Common(CM)

        Dim Fld As String
        ' The logo path is resolved against the application folder. When the file exists, the logo
        ' is placed at 1, 1 and the sender block gets all-zero leading numbers. Without the logo,
        ' the company name takes 1, 1 and the sender block moves to 1, 1.6 beneath it.
        If ClsB_Base.IO.IOExist(ClsB_Base.IO.IO_GetFileName_AppPath(ClsB_Base.[Global].GetCOMPANY_LOGO)) = True Then
            Fld = "CONST." & ClsB_Base.[Global].GetCOMPANY_LOGO
            ' After the label, the logo passes 1, and so do the signature images further down.
            ' Text fields pass 0 or omit that argument.
            SetPrintFieldValue(Fld, 1, 1, 0, 0, 0, 1, 0, "Logo", 1)

            Fld = "COLL.ANAG_MITTENTE"
            SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 10, 80, "Mittente", 0, True, "Arial", 8, False, False, False)
        Else
            Fld = "VAR.COMPANY"
            SetPrintFieldValue(Fld, 1, 1, 10, 2, 0, 1, 0, "Mittente", 0, True, "Arial", 16, False, False, False)

            Fld = "COLL.ANAG_MITTENTE"
            SetPrintFieldValue(Fld, 1, 1.6, 10, 5, 0, 10, 80, "Mittente", 0, True, "Arial", 8, False, False, False)
        End If

        ' "LISTAPRELIEVO" gets only the document type in its header. Every other value,
        ' "INTERVENTI" included, gets the address, contact, title and payment blocks.
        If NameOfPrint = "LISTAPRELIEVO" Then
            Fld = "COLL.TIPODOCUMENTO"
            SetPrintFieldValue(Fld, 1, 5, 4.8, 5.8, 0, 1, 16, "Tipo Documento")
        Else
            Dim LabelDest_Mer As String = "Dest.Merce"
            ' Only the label changes for interventions; the destination field and its position
            ' stay the same.
            If NameOfPrint = "INTERVENTI" Then
                LabelDest_Mer = "Intervento Presso"
            End If

            Fld = "COLL.ANAG_DESTMERCE"
            SetPrintFieldValue(Fld, 1, 5, 9.5, 8.5, 0, 10, 80, LabelDest_Mer)
            Fld = "COLL.ANAG_INTFATTURA"
            SetPrintFieldValue(Fld, 11, 5, 19.5, 8.5, 0, 10, 80, "Spett.le")
            Fld = "COLL.ANAG_TEL"
            SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 20, "Telefono")
            Fld = "COLL.ANAG_FAX"
            SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 20, "Fax")
            Fld = "COLL.ANAG_EMAIL"
            SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 50, "Indirizzo e-mail")
            Fld = "COLL.ANAG_PEC"
            SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 50, "PEC invio fatture")
            Fld = "COLL.ANAG_SDI"
            SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 8, "Cod.SDI invio fatture")

            'TITOLI STATICI
            Fld = "COLL.TIPODOCUMENTO"
            ' The fields on this title row share 9 as the second number and 9.8 as the fourth. The
            ' next row shares 10 and 10.8, so rows are told apart by those values.
            SetPrintFieldValue(Fld, 1, 9, 3.8, 9.8, 0, 1, 16, "Tipo Documento")
            Fld = Table & ".TB_TIPO_ES(1)"
            ' Type, number and extension share the end values 6.8 and 9.8 and start at 4, 4.3 and
            ' 5.6. Only the first carries the "Num.Doc." label, so the three read as one cell.
            SetPrintFieldValue(Fld, 4, 9, 6.8, 9.8, 0, 1, 0, "Num.Doc.")
            Fld = Table & ".TB_NUMERO_ES(1)"
            SetPrintFieldValue(Fld, 4.3, 9, 6.8, 9.8, 0, 1, 0, "", 0, True, "Arial", 0, False)
            Fld = Table & ".TB_TIPOEXT_ES(1)"
            SetPrintFieldValue(Fld, 5.6, 9, 6.8, 9.8, 0, 1, 0, "", 0, True, "Arial", 0, False)
            Fld = Table & ".TB_DATABOL_ES"
            SetPrintFieldValue(Fld, 7, 9, 9.8, 9.8, 0, 1, 0, "Data Doc.")
            Fld = Table & ".TB_CLIFAT"
            SetPrintFieldValue(Fld, 10, 9, 11.3, 9.8, 0, 1, 0, "Cod.C")
            Fld = "COLL.ANAG_PARTITAIVA"
            SetPrintFieldValue(Fld, 11.5, 9, 14.3, 9.8, 0, 1, 0, "Partita IVA")
            Fld = "COLL.ANAG_CODFISCALE"
            SetPrintFieldValue(Fld, 14.5, 9, 18.3, 9.8, 0, 1, 0, "Codice Fiscale")
            Fld = "VAR.PAGE"
            SetPrintFieldValue(Fld, 18.5, 9, 19.5, 9.8, 0, 1, 0, "Pag.")

            'TITOLI STATICI
            Fld = Table & ".TB_PAGAM"
            SetPrintFieldValue(Fld, 1, 10, 6.8, 10.8, 0, 1, 0, "Cod.")
            Fld = "TA_PAGAM.TA_DESCRI"
            ' The payment description shares the end values of the code at 1, 10. It has no label
            ' of its own and starts at 2, next to the code.
            SetPrintFieldValue(Fld, 2, 10, 6.8, 10.8, 0, 1, 22, "Pagamento", 0, True, "Arial", 0, False)

            Fld = Table & ".TB_BANCAAPP"
            SetPrintFieldValue(Fld, 7, 10, 19.5, 10.8, 0, 1, 60, "Banca")
            Fld = "COLL.ANAG_AGENTE"
            SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 0, "Agente", 0, True, "Arial", 0, False)
            Fld = "COLL.ANAG_SUBAGENTE"
            SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 0, "SubAgente")

        End If

        ' A second three-way split chooses the body band and footer. The detail band
        ' "COLL.DETAILSPACE" spans 13 to 24.8 for interventions, 6 to 26.8 for picking lists, and
        ' 11 to 21.8 otherwise. The footer rows start just after its end value.
        If NameOfPrint = "INTERVENTI" Then
            Fld = "TA_CAUSALE.TA_DESCRI"
            SetPrintFieldValue(Fld, 1, 11, 9.8, 11.8, 0, 1, 40, "Causale")

            Fld = Table & ".TB_VSRIF"
            SetPrintFieldValue(Fld, 10, 11, 19.5, 11.8, 0, 1, 50, "Difetto Segnalato")

            Fld = Table & ".TB_DIPENDENTE"
            SetPrintFieldValue(Fld, 1, 12, 9.8, 12.8, 0, 1, 20, "Tecnico")

            Fld = Table & ".TB_INIZIOTRASP"
            SetPrintFieldValue(Fld, 10, 12, 13.8, 12.8, 0, 1, 20, "Data/Ora Intervento")

            ' The same "CONST.(n)" keys are reused with different labels in each branch. Only one
            ' branch runs per call, so each key is registered once per print.
            Fld = "CONST.(3)"
            SetPrintFieldValue(Fld, 14, 12, 17.8, 12.8, 0, 1, 0, "Data/Ora Fine Intervento")
            Fld = "CONST.(4)"
            SetPrintFieldValue(Fld, 18, 12, 19.5, 12.8, 0, 1, 0, "Ore Lav.")

            Fld = "COLL.DETAILSPACE"
            SetPrintFieldValue(Fld, 1, 13, 19.5, 24.8, 0, 100, 0, "RIGHE", 0, False, "", 8, True, True, True, "", 8)

            Fld = Table & ".TB_NOTE"
            SetPrintFieldValue(Fld, 1, 25, 12.8, 26.8, 0, 4, 60, "Note / Difetto Riscontrato")

            Fld = "CONST.(1)"
            SetPrintFieldValue(Fld, 13, 25, 15.8, 26.8, 0, 1, 0, "Firma Tecnico")

            Fld = "COLL.FIRMA_CONDUCENTE"
            ' The signature image starts at the same 13, 25 as the "Firma Tecnico" label. It ends
            ' lower, at 27.3 instead of 26.8, so the image overlaps the label's cell.
            SetPrintFieldValue(Fld, 13, 25, 15.8, 27.3, 0, 1, 0, "Firma Tecnico (Immagine)", 1, True, "Arial", 18)

            Fld = "CONST.(2)"
            SetPrintFieldValue(Fld, 16, 25, 19.5, 26.8, 0, 1, 0, "Firma Cliente")

            Fld = "COLL.FIRMA_DESTINATARIO"
            SetPrintFieldValue(Fld, 16, 25, 19.5, 27.3, 0, 1, 0, "Firma Cliente (Immagine)", 1, True, "Arial", 18)

            Fld = "COLL.CONDIZIONI_GENERALI"
            ' Interventions and standard notes both end with the general conditions at 1, 28 to
            ' 19, 29.5 in a 6-point font. Picking lists do not include them.
            SetPrintFieldValue(Fld, 1, 28, 19, 29.5, 0, 5, 0, "Condizioni Generali", 0, True, "Arial", 6, False, False, True)
        ElseIf NameOfPrint = "LISTAPRELIEVO" Then
            ' The picking list skips every footer field, so its detail band runs from 6 down to
            ' 26.8.
            Fld = "COLL.DETAILSPACE"
            SetPrintFieldValue(Fld, 1, 6, 19.5, 26.8, 0, 100, 0, "RIGHE", 0, False, "", 8, True, True, True, "", 8)
        Else
            Fld = "COLL.DETAILSPACE"
            SetPrintFieldValue(Fld, 1, 11, 19.5, 21.8, 0, 100, 0, "RIGHE", 0, False, "", 8, True, True, True, "", 8)

            Fld = Table & ".TB_TRASP_COMMITTENTE"
            SetPrintFieldValue(Fld, 1, 22, 3.8, 22.8, 0, 1, 12, "Committente")
            Fld = Table & ".TB_TRASP_CARICATORE"
            SetPrintFieldValue(Fld, 4, 22, 6.8, 22.8, 0, 1, 12, "Caricatore")
            Fld = Table & ".TB_TRASP_PROPR_MERCE"
            SetPrintFieldValue(Fld, 7, 22, 9.8, 22.8, 0, 1, 12, "Propr.Merce")
            Fld = Table & ".TB_TRASP_LUOGODATA_COMPILAZIONE"
            SetPrintFieldValue(Fld, 10, 22, 16.8, 22.8, 0, 1, 60, "Luogo Data Compilazione")
            Fld = "CONST.(3)"
            ' In this branch "CONST.(3)" labels the compiler's signature. In the intervention
            ' branch the same key holds the end date and time.
            SetPrintFieldValue(Fld, 17, 22, 19.5, 22.8, 0, 1, 0, "Firma Compilatore")
            Fld = "COLL.FIRMA_COMPILATORE"
            SetPrintFieldValue(Fld, 17, 22, 19.5, 23.8, 0, 1, 0, "Firma Compilatore (Immagine)", 1, True, "Arial", 18)

            Fld = "TA_CAUSALE.TA_DESCRI"
            SetPrintFieldValue(Fld, 1, 23, 3.8, 23.8, 0, 1, 11, "Causale")
            Fld = Table & ".TB_PORTO"
            SetPrintFieldValue(Fld, 4, 23, 6.3, 23.8, 0, 1, 9, "Porto")
            Fld = Table & ".TB_RESA"
            SetPrintFieldValue(Fld, 6.5, 23, 8.8, 23.8, 0, 1, 9, "Resa")

            Fld = "COLL.ANAG_VETTORE"
            SetPrintFieldValue(Fld, 9, 23, 16.8, 24.8, 0, 4, 40, "Vettore")
            Fld = "CONST.(1)"
            SetPrintFieldValue(Fld, 17, 23, 19.5, 24.8, 0, 1, 0, "Firma Conducente")
            Fld = "COLL.FIRMA_CONDUCENTE"
            ' The driver's signature image is registered with exactly the label's numbers, 17, 23,
            ' 19.5, 24.8, unlike the intervention signatures, which extend lower.
            SetPrintFieldValue(Fld, 17, 23, 19.5, 24.8, 0, 1, 0, "Firma Conducente (Immagine)", 1, True, "Arial", 18)

            Fld = Table & ".TB_MEZZO"
            SetPrintFieldValue(Fld, 1, 24, 3.8, 24.8, 0, 1, 20, "Trasporto a cura del")
            Fld = Table & ".TB_INIZIOTRASP"
            SetPrintFieldValue(Fld, 4, 24, 8.8, 24.8, 0, 1, 20, "Ora Inizio Trasporto")

            Fld = Table & ".TB_NOTE"
            SetPrintFieldValue(Fld, 1, 25, 8.8, 26.8, 0, 4, 35, "Note")

            Fld = Table & ".TB_ASPETTO"
            SetPrintFieldValue(Fld, 9, 25, 14.8, 25.8, 0, 1, 26, "Aspetto Esteriore dei Beni")
            Fld = Table & ".TB_NCOLLI"
            SetPrintFieldValue(Fld, 15, 25, 16.8, 25.8, 0, 1, 7, "Colli")

            Fld = Table & ".TB_VIA"
            SetPrintFieldValue(Fld, 9, 26, 14.8, 26.8, 0, 1, 26, "Mezzo di Spedizione")
            Fld = Table & ".TB_PESO"
            SetPrintFieldValue(Fld, 15, 26, 16.8, 26.8, 0, 1, 7, "Peso Kg")

            Fld = "CONST.(2)"
            SetPrintFieldValue(Fld, 17, 25, 19.5, 26.8, 0, 1, 0, "Firma Destinatario")
            Fld = "COLL.FIRMA_DESTINATARIO"
            SetPrintFieldValue(Fld, 17, 25, 19.5, 26.8, 0, 1, 0, "Firma Destinatario (Immagine)", 1, True, "Arial", 18)

            Fld = "CONST.(4)"
            ' This constant carries a fixed legal reference as its label. It sits on a thin strip
            ' from 27.5 to 27.9, just above the general conditions.
            SetPrintFieldValue(Fld, 1, 27.5, 19.5, 27.9, 0, 1, 0, "DOCUMENTO VALIDO AI SENSI DEL D.M. 30-6-2009 n. 554 Pubblicato in G.U. N° 153 del 4-7-2009 ", 0, True, "Arial", 6, False, True, True, "Arial", 6)
            Fld = "COLL.CONDIZIONI_GENERALI"
            SetPrintFieldValue(Fld, 1, 28, 19, 29.5, 0, 5, 0, "Condizioni Generali", 0, True, "Arial", 6, False, False, True)

        End If

        ' The totals are registered for every print type, after whichever branch ran. All five
        ' pass zeros for the leading numbers.
        Fld = "COLL.TOTDDT_IMPON"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 16, "Tot.Imponibile")
        Fld = "COLL.TOTDDT_IVA"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 16, "Tot.IVA")
        Fld = "COLL.TOTDDT_IMPON_PIU_IVA"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 16, "Totale DDT")
        Fld = "COLL.TOTDDT_DAPAGARE"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 16, "Da Pagare")
        Fld = "COLL.TOTDDT_TOTMERCE"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 11, "Tot.Corpo")

    End Sub

    ''' <summary>
    ''' Row columns are numbered by the first argument in a fixed sequence: article 1, description
    ''' 2, unit 3, quantity 4, then the print-specific columns. Fields passed 0 there, such as the
    ''' discounted price and the weights, are registered without a sequence number.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_Detail_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)

        Print_LoadModuleCollection_Detail_Common(CM)

        'definizione della riga di dettaglio alfanumerica senza calcoli
        Dim Fld As String
        ' NDefDetailRow tracks the last sequence number used, so that optional columns can be
        ' appended after it. It starts at 10 and is set again in both branches.
        Dim NDefDetailRow As Integer = 10

        ' Effettua l'impostazione per la parte dell'IVA e dello sconto

        Fld = "DETAIL.PREZZOSCONTATO"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 9, "Prz.Scon.", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)
        Fld = "DETAIL.PESOLORDO"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 7, "LordoKg", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)
        Fld = "DETAIL.PESOTARA"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 7, "Tara Kg", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)
        Fld = "DETAIL.PESONETTO"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 7, "Peso Kg", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)

        Fld = "DETAIL.DB_ART"
        SetPrintFieldValue(Fld, 1, 0, 0, 0, 0, 1, 18, "Cod.Articolo", 0, True, "Arial", 0, True, True, False, "Arial", 8, True)
        Fld = "DETAIL.DB_DESCRART"
        SetPrintFieldValue(Fld, 2, 0, 0, 0, 0, 1, 32, "Descrizione", 0, True, "Arial", 0, True, True, False, "Arial", 8, True)
        Fld = "DETAIL.DB_VAR"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 4, "Var.", 0, True, "Arial", 0, True, True, False, "Arial", 8, True)
        Fld = "DETAIL.DB_UNMIS"
        SetPrintFieldValue(Fld, 3, 0, 0, 0, 0, 1, 3, "U.M", 0, True, "Arial", 0, True, True, False, "Arial", 8, True)
        Fld = "DETAIL.DB_QTA"
        SetPrintFieldValue(Fld, 4, 0, 0, 0, 0, 1, 6, "Quant.", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)

        ' The detail comparison uses "LISTAPRELIEVO_DETAIL", not the header's "LISTAPRELIEVO".
        ' Stock and location take numbers 5 and 6, so the count drops to 6.
        If NameOfPrint = "LISTAPRELIEVO_DETAIL" Then
            Fld = "DETAIL.QTAGIAC"
            SetPrintFieldValue(Fld, 5, 0, 0, 0, 0, 1, 8, "Q.Giac.", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)
            Fld = "DETAIL.UBICAZIONE"
            SetPrintFieldValue(Fld, 6, 0, 0, 0, 0, 1, 10, "Ubicazione", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)
            NDefDetailRow = 6
        Else
            Fld = "DETAIL.DB_PREZZO"
            SetPrintFieldValue(Fld, 5, 0, 0, 0, 0, 1, 9, "Prezzo", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)
            Fld = "DETAIL.DB_SC1"
            SetPrintFieldValue(Fld, 6, 0, 0, 0, 0, 1, 6, "Sconti", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)
            Fld = "DETAIL.DB_SC2"
            ' The second and third discounts pass no label and pass False where the other columns
            ' pass True after the font size. Only the first discount carries the "Sconti" heading.
            SetPrintFieldValue(Fld, 7, 0, 0, 0, 0, 1, 3, , 0, True, "Arial", 0, True, False, False, "Arial", 8, True, False)
            Fld = "DETAIL.DB_SC3"
            SetPrintFieldValue(Fld, 8, 0, 0, 0, 0, 1, 3, , 0, True, "Arial", 0, True, False, False, "Arial", 8, True, False)
            Fld = "DETAIL.DB_PERCIVA"
            SetPrintFieldValue(Fld, 9, 0, 0, 0, 0, 1, 5, "IVA", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)
            Fld = "DETAIL.DB_ESENZ"
            SetPrintFieldValue(Fld, 10, 0, 0, 0, 0, 1, 3, "Es.", 0, True, "Arial", 0, True, True, False, "Arial", 8, True)

            ' Price, three discounts, VAT and exemption take numbers 5 to 10, so the last used
            ' number is 10.
            NDefDetailRow = 10
        End If

        Dim DeltaNCol As Integer = NDefDetailRow
        ' When the lot flag is set, the lot column takes the next number: 10 + 1 = 11 on standard
        ' notes, or 6 + 1 = 7 on picking lists. Without the flag no number is consumed.
        If Gea.GetGBL_LOTTI Then
            DeltaNCol += 1
            Fld = "DETAIL.DB_LOTTO1"
            SetPrintFieldValue(Fld, DeltaNCol, 0, 0, 0, 0, 1, 8, "Lotto", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)
        End If

        ' The order reference passes 0 as its sequence number, so it is registered whether or not
        ' the lot column was added.
        Fld = "DETAIL.RIFORDINE"
        SetPrintFieldValue(Fld, 0, 0, 0, 0, 0, 1, 9, "Rif.Ordine", 0, True, "Arial", 0, True, True, False, "Arial", 8, True, False)

    End Sub

#End Region

#End Region

End Class
