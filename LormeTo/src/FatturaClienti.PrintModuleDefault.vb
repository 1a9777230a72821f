' Builds the default print layout for customer invoices by overriding the base Documenti hook and
' registering one field at a time through SetPrintFieldValue. Each registration pairs an
' expression string with a label, a field type, four leading position numbers and font settings.
' Prefixes name the source: CONST., COLL., VAR., the inherited Table name, or another table such
' as MA_AUTOMOBILI or TA_PAGAM. Three entries are registered for every print. After that,
' NameOfPrint picks either a compact layout for the fiscal names or a general layout with FATTACC,
' PROFORMA and CONAI variants. Inside those layouts, the Gea flags for AUTOFFICINE and IMBALLI add
' or swap vehicle and packaging fields.
Imports ClsB_Base
Imports ClsB_BaseUC

Partial Public Class FatturaClienti
    Inherits Documenti

#Region " Print "

#Region " Module  "

    ''' <summary>
    ''' Returns nothing: the whole effect is the sequence of SetPrintFieldValue calls, made in the
    ''' order written. NameOfPrint is compared only against the literal names RICFISC, FATTFISC,
    ''' FATTACC, PROFORMA and CONAI. Any other value, including an empty string, gets the general
    ''' layout of the Case Else branch. Because CONAI leaves through Exit Sub partway down that
    ''' branch, the position of a new call decides whether CONAI prints receive it.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)
        ' A single variable is reused for every field; it only carries the expression string into
        ' the next SetPrintFieldValue call and keeps no value between fields.
        Dim PrintField_Expression As String

        ' vuoto
        PrintField_Expression = "CONST.(0)"
        ' Registered before the Select, so the CONST.(0) entry labelled "X" exists for every print
        ' name. Its four position numbers are all 0, like those of the agent entries that follow.
        SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 0, "X", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, True, True, "Arial", 10, False, True, "", "", 1)

        ' Agente
        PrintField_Expression = "COLL.ANAG_AGENTE"
        ' The agent and sub-agent entries share the same zero position numbers and argument
        ' pattern. They differ from the entry above in a few flags and in using size 8 where it
        ' uses 10.
        SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 0, "Agente", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        ' subAgente
        PrintField_Expression = "COLL.ANAG_SUBAGENTE"
        SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 0, "SubAgente", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

        ' Plain string matching on the print name; a name that is spelled differently from these
        ' literals falls through to Case Else.
        Select Case NameOfPrint
            ' Compact layout for the two fiscal names. Address blocks sit between 0.2 and 3.5, the
            ' header row between 4 and 4.8, and the detail area from 5. Totals fill rows 11 to
            ' 13.8, notes sit at 13.8 to 14.8, and general conditions at 28 to 29.5.
            Case "RICFISC", "FATTFISC"

                ' The legal-seat and invoice-addressee blocks pass 10 and 80 where single fields
                ' pass 1 and a small number. They sit side by side, at 1 to 9.5 and 11 to 19.5,
                ' over the same 0.2 to 3.5 range.
                PrintField_Expression = "COLL.ANAG_SEDELEGALE"
                SetPrintFieldValue(PrintField_Expression, 1, 0.2F, 9.5F, 3.5F, 0, 10, 80, "Sede Legale", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.ANAG_INTFATTURA"
                SetPrintFieldValue(PrintField_Expression, 11, 0.2F, 19.5F, 3.5F, 0, 10, 80, "Spett.le", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                ' Table is the inherited table name, so these columns resolve against the
                ' invoice's own table. The number and extension entries that follow start at 5.4,
                ' inside the 5 to 7.8 span of this entry. They carry empty labels, so "Num.Doc."
                ' is the only label among the three.
                PrintField_Expression = Table & ".TF_TIPO_ES(1)"
                SetPrintFieldValue(PrintField_Expression, 5, 4, 7.8F, 4.8F, 0, 1, 0, "Num.Doc.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_NUMERO_ES(1)"
                SetPrintFieldValue(PrintField_Expression, 5.4F, 4, 6.8F, 4.8F, 0, 1, 0, "", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_TIPOEXT_ES(1)"
                SetPrintFieldValue(PrintField_Expression, 5.4F, 4.3F, 7.8F, 5.1F, 0, 1, 0, "", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)

                ' The header row continues left to right at 8, 10.5, 12, 14.5 and 18.5. Each entry
                ' ends a little before the next one starts, for example 10.3 before 10.5.
                PrintField_Expression = Table & ".TF_DATAFAT_ES"
                SetPrintFieldValue(PrintField_Expression, 8, 4, 10.3F, 4.8F, 0, 1, 0, "Data Doc.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_CLIFAT"
                SetPrintFieldValue(PrintField_Expression, 10.5F, 4, 11.8F, 4.8F, 0, 1, 0, "Cod.C", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.ANAG_PARTITAIVA"
                SetPrintFieldValue(PrintField_Expression, 12, 4, 14.3F, 4.8F, 0, 1, 0, "Partita IVA", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.ANAG_CODFISCALE"
                SetPrintFieldValue(PrintField_Expression, 14.5F, 4, 18.3F, 4.8F, 0, 1, 0, "Codice Fiscale", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                ' VAR.PAGE fills the last header slot, 18.5 to 19.5, on the same 4 to 4.8 row as
                ' the other header fields.
                PrintField_Expression = "VAR.PAGE"
                SetPrintFieldValue(PrintField_Expression, 18.5F, 4, 19.5F, 4.8F, 0, 1, 0, "Pag.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                ' Unlike the other fields, the detail area passes False and an empty first font
                ' name, and 100 where most pass 1. Its span of 5 to 10.8 ends just before the
                ' totals row that starts at 11.
                PrintField_Expression = "COLL.DETAILSPACE"
                SetPrintFieldValue(PrintField_Expression, 1, 5, 19.5F, 10.8F, 0, 100, 0, "RIGHE", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, False, "", 8, False, False, True, "", 8, False, True, "", "", 1)

                ' With the AUTOFFICINE flag set, a vehicle row takes 5 to 5.8. COLL.DETAILSPACE is
                ' then registered a second time with the same expression but starting at 6. How
                ' SetPrintFieldValue handles the repeated expression decides which span takes
                ' effect.
                If Gea.GetGBL_AUTOFFICINE() Then
                    PrintField_Expression = Table & ".TF_CLERK_TARGA"
                    SetPrintFieldValue(PrintField_Expression, 1, 5, 3.8F, 5.8F, 0, 1, 0, "Targa", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                    ' The make and model come from MA_AUTOMOBILI columns rather than from Table.
                    ' The plate and kilometre values on the same row are read from the invoice
                    ' table.
                    PrintField_Expression = "MA_AUTOMOBILI.MA_MARCA"
                    SetPrintFieldValue(PrintField_Expression, 4, 5, 9.8F, 5.8F, 0, 1, 30, "Marca", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "MA_AUTOMOBILI.MA_MODELLO"
                    SetPrintFieldValue(PrintField_Expression, 10, 5, 16.8F, 5.8F, 0, 1, 30, "Modello", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_CLERK_KM"
                    SetPrintFieldValue(PrintField_Expression, 17, 5, 19.5F, 5.8F, 0, 1, 6, "KM", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                    ' The chassis entry gets all-zero position numbers, unlike the other four
                    ' vehicle fields, which share the 5 to 5.8 row.
                    PrintField_Expression = "MA_AUTOMOBILI.MA_TELAIO"
                    SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 30, "Telaio", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "COLL.DETAILSPACE"
                    SetPrintFieldValue(PrintField_Expression, 1, 6, 19.5F, 10.8F, 0, 100, 0, "RIGHE", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, False, "", 8, False, False, True, "", 8, False, True, "", "", 1)
                End If

                ' The first totals row, 11 to 11.8, places its entries at 1, 3, 6, 8, 10, 12, 14
                ' and 17. The VAT list below it spans 8 to 13.8 on the horizontal axis and 12 to
                ' 13.8 vertically.
                PrintField_Expression = Table & ".TF_SCONTOAGG"
                SetPrintFieldValue(PrintField_Expression, 1, 11, 2.8F, 11.8F, 0, 1, 7, "%Sc.Agg.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.TOTMERCE"
                SetPrintFieldValue(PrintField_Expression, 3, 11, 5.8F, 11.8F, 0, 1, 11, "Tot.Corpo", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_SPTRASP"
                SetPrintFieldValue(PrintField_Expression, 6, 11, 7.8F, 11.8F, 0, 1, 9, "Sp.Trasp.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_SPIMB"
                SetPrintFieldValue(PrintField_Expression, 8, 11, 9.8F, 11.8F, 0, 1, 9, "S.Imballo", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_SPINCASSO"
                SetPrintFieldValue(PrintField_Expression, 10, 11, 11.8F, 11.8F, 0, 1, 9, "S.Incasso", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_SPMONTAGGIO"
                SetPrintFieldValue(PrintField_Expression, 12, 11, 13.8F, 11.8F, 0, 1, 9, "Sp.Mont.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                ' The label's runs of spaces line up the column headings. This fiscal variant
                ' passes empty font names, while the general layout passes Courier New for the
                ' same expression.
                PrintField_Expression = "COLL.ELENCOIVA"
                SetPrintFieldValue(PrintField_Expression, 8, 12, 13.8F, 13.8F, 0, 4, 0, "   Imponibile %IVA       Imposta", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "", 8, False, False, False, "", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.TOTIMPON"
                SetPrintFieldValue(PrintField_Expression, 14, 11, 16.8F, 11.8F, 0, 1, 11, "Tot.Impon.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.TOTIMPOS"
                SetPrintFieldValue(PrintField_Expression, 17, 11, 19.5F, 11.8F, 0, 1, 10, "Tot.IVA", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.TOTESENZ"
                SetPrintFieldValue(PrintField_Expression, 14, 12, 16.8F, 12.8F, 0, 1, 11, "Tot.Esente", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                ' The paid amount sits at 3 to 5.8 on row 13. That is the same horizontal slot
                ' used by the goods total two rows above.
                PrintField_Expression = Table & ".TF_PAGATO"
                SetPrintFieldValue(PrintField_Expression, 3, 13, 5.8F, 13.8F, 0, 1, 11, "Corr.Pagato", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                ' TF_VALUTA(1) is placed at 17.5 on row 13, inside the 14 to 19.5 span of the
                ' invoice total registered next. The "(1)" suffix makes this expression distinct
                ' from TF_VALUTA(2) in the general layout.
                PrintField_Expression = Table & ".TF_VALUTA(1)"
                SetPrintFieldValue(PrintField_Expression, 17.5F, 13, 19.5F, 13.8F, 0, 1, 4, "", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.TOTFAT"
                SetPrintFieldValue(PrintField_Expression, 14, 13, 19.5F, 13.8F, 0, 1, 16, "Totale Fattura", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, True, "Arial", 8, False, True, "", "", 1)

                ' The notes entry passes 3 where single fields pass 1 and spans 13.8 to 14.8. The
                ' general layout places the same column elsewhere.
                PrintField_Expression = Table & ".TF_NOTE"
                SetPrintFieldValue(PrintField_Expression, 8, 13.8F, 20, 14.8F, 0, 3, 0, "Note", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 8, False, False, False, "Arial", 8, False, True, "", "", 1)

                ' The general conditions use the same numbers, 1, 28, 19 and 29.5, in both
                ' branches of the Select.
                PrintField_Expression = "COLL.CONDIZIONI_GENERALI"
                SetPrintFieldValue(PrintField_Expression, 1, 28, 19, 29.5F, 0, 5, 0, "Condizioni Generali", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 6, False, False, True, "Arial", 8, False, True, "", "", 1)

            ' Everything not matched above lands here, including FATTACC, PROFORMA and CONAI. In
            ' order it builds the sender area, the addressee blocks, header row 9, the payment row
            ' at 10, a detail area whose span depends on the print name and flags, the footer
            ' totals at 24 to 27.8, and the general conditions.
            Case Else

                ' GetCOMPANY_LOGO() is resolved against the application path and tested for
                ' existence. Removing or renaming that file silently switches the header from the
                ' logo image to the company name in text.
                If (ClsB_Base.IO.IOExist(ClsB_Base.IO.IO_GetFileName_AppPath(ClsB_Base.[Global].GetCOMPANY_LOGO()))) Then
                    ' The logo's name is appended to "CONST." and registered as PrintFieldImage.
                    ' That makes this one of the few image entries in the method.
                    PrintField_Expression = "CONST." & ClsB_Base.[Global].GetCOMPANY_LOGO()
                    SetPrintFieldValue(PrintField_Expression, 1, 1, 0, 0, 0, 1, 0, "Logo", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldImage, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    ' When a logo is used, the sender block gets all-zero position numbers. The
                    ' text-header branch below instead places it at 1, 1.6, 10 and 5, right under
                    ' the company name.
                    PrintField_Expression = "COLL.ANAG_MITTENTE"
                    SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 10, 80, "Mittente", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 8, False, False, False, "Arial", 8, False, True, "", "", 1)
                Else
                    ' VAR.COMPANY passes 16 where most text entries pass 0 or 8 in that position.
                    ' It spans 1 to 2 vertically, ending just before the sender block starts at
                    ' 1.6.
                    PrintField_Expression = "VAR.COMPANY"
                    SetPrintFieldValue(PrintField_Expression, 1, 1, 10, 2, 0, 1, 0, "Mittente", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 16, False, False, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "COLL.ANAG_MITTENTE"
                    SetPrintFieldValue(PrintField_Expression, 1, 1.6F, 10, 5, 0, 10, 80, "Mittente", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 8, False, False, False, "Arial", 8, False, True, "", "", 1)
                End If

                ' FATTACC fills the two address slots, 1 to 9.5 and 11 to 19.5 from 5 to 8.5, with
                ' the goods destination and COLL.ANAG_INTFATTURAFATTACC. It uses neither the legal
                ' seat nor the plain invoice addressee.
                If NameOfPrint = "FATTACC" Then
                    PrintField_Expression = "COLL.ANAG_DESTMERCE"
                    SetPrintFieldValue(PrintField_Expression, 1, 5, 9.5F, 8.5F, 0, 10, 80, "Dest.Merce", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "COLL.ANAG_INTFATTURAFATTACC"
                    SetPrintFieldValue(PrintField_Expression, 11, 5, 19.5F, 8.5F, 0, 10, 80, "Spett.le", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                Else
                    PrintField_Expression = "COLL.ANAG_SEDELEGALE"
                    SetPrintFieldValue(PrintField_Expression, 1, 5, 9.5F, 8.5F, 0, 10, 80, "Sede Legale", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "COLL.ANAG_INTFATTURA"
                    SetPrintFieldValue(PrintField_Expression, 11, 5, 19.5F, 8.5F, 0, 10, 80, "Spett.le", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    ' This strip spans 8.5 to 8.9, starting exactly where the left address block
                    ' ends. It is registered only for names other than FATTACC.
                    PrintField_Expression = "COLL.ANAG_DESTMERCE_SOLORAGSOCSEDIVERSA"
                    SetPrintFieldValue(PrintField_Expression, 1, 8.5F, 9.5F, 8.9F, 0, 1, 40, "", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1)
                End If

                ' For PROFORMA the document type stretches to 7.8 and none of the three number
                ' entries are registered. For other names it stops at 4.8, leaving 5 to 7.8 for
                ' type, number and extension. Those three are placed like the fiscal header, now
                ' on row 9.
                If NameOfPrint = "PROFORMA" Then
                    PrintField_Expression = "COLL.TIPODOCUMENTO"
                    SetPrintFieldValue(PrintField_Expression, 1, 9, 7.8F, 9.8F, 0, 1, 16, "Tipo Documento", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                Else
                    PrintField_Expression = "COLL.TIPODOCUMENTO"
                    SetPrintFieldValue(PrintField_Expression, 1, 9, 4.8F, 9.8F, 0, 1, 16, "Tipo Documento", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_TIPO_ES(1)"
                    SetPrintFieldValue(PrintField_Expression, 5, 9, 7.8F, 9.8F, 0, 1, 0, "Num.Doc.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_NUMERO_ES(1)"
                    SetPrintFieldValue(PrintField_Expression, 5.4F, 9, 6.8F, 9.8F, 0, 1, 0, "", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_TIPOEXT_ES(1)"
                    SetPrintFieldValue(PrintField_Expression, 5.4F, 9.3F, 7.8F, 10.1F, 0, 1, 0, "", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)
                End If

                ' From here the row-9 header continues for every Case Else name, with date at 8,
                ' customer code at 10.5 and VAT number at 12.
                PrintField_Expression = Table & ".TF_DATAFAT_ES"
                SetPrintFieldValue(PrintField_Expression, 8, 9, 10.3F, 9.8F, 0, 1, 0, "Data Doc.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_CLIFAT"
                SetPrintFieldValue(PrintField_Expression, 10.5F, 9, 11.8F, 9.8F, 0, 1, 0, "Cod.C", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.ANAG_PARTITAIVA"
                SetPrintFieldValue(PrintField_Expression, 12, 9, 14.3F, 9.8F, 0, 1, 0, "Partita IVA", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                ' Telephone, fax, e-mail, PEC and SDI code all get zero position numbers. They are
                ' registered for every Case Else name, and none of them has a place in the default
                ' rows.
                PrintField_Expression = "COLL.ANAG_TEL"
                SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 20, "Telefono", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.ANAG_FAX"
                SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 20, "Fax", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.ANAG_EMAIL"
                SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 50, "Indirizzo e-mail", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.ANAG_PEC"
                SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 50, "PEC invio fatture", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.ANAG_SDI"
                SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 8, "Cod.SDI invio fatture", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                ' For CONAI the tax code drops to zero position numbers, and TF_PERCCONAI takes
                ' its 14.5 to 18.3 slot on row 9. No payment or bank entries are registered, and
                ' the row at 10 is left to the detail area registered further down.
                If NameOfPrint = "CONAI" Then
                    PrintField_Expression = "COLL.ANAG_CODFISCALE"
                    SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 0, "Codice Fiscale", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_PERCCONAI"
                    SetPrintFieldValue(PrintField_Expression, 14.5F, 9, 18.3F, 9.8F, 0, 1, 0, "% CONAI", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "VAR.PAGE"
                    SetPrintFieldValue(PrintField_Expression, 18.5F, 9, 19.5F, 9.8F, 0, 1, 0, "Pag.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                Else
                    PrintField_Expression = "COLL.ANAG_CODFISCALE"
                    SetPrintFieldValue(PrintField_Expression, 14.5F, 9, 18.3F, 9.8F, 0, 1, 0, "Codice Fiscale", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "VAR.PAGE"
                    SetPrintFieldValue(PrintField_Expression, 18.5F, 9, 19.5F, 9.8F, 0, 1, 0, "Pag.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    ' The payment code spans 1 to 6.8 while its description from TA_PAGAM starts
                    ' at 2 within the same span. The bank entry then takes 7 to 19.5 on the same
                    ' 10 to 10.8 row.
                    PrintField_Expression = Table & ".TF_PAGAM"
                    SetPrintFieldValue(PrintField_Expression, 1, 10, 6.8F, 10.8F, 0, 1, 0, "Cod.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "TA_PAGAM.TA_DESCRI"
                    SetPrintFieldValue(PrintField_Expression, 2, 10, 6.8F, 10.8F, 0, 1, 22, "Pagamento", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_BANCAAPP"
                    SetPrintFieldValue(PrintField_Expression, 7, 10, 19.5F, 10.8F, 0, 1, 60, "Banca", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                End If

                ' FATTACC adds a transport block from 20 to 23.8 and confines the detail area to
                ' 11 to 19.8, just above it. The AUTOFFICINE vehicle row is not registered for
                ' FATTACC, whatever the flag.
                If NameOfPrint = "FATTACC" Then
                    PrintField_Expression = "COLL.CAUSALE"
                    SetPrintFieldValue(PrintField_Expression, 1, 20, 3.8F, 20.8F, 0, 1, 20, "Causale", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_PORTO"
                    SetPrintFieldValue(PrintField_Expression, 4, 20, 6.3F, 20.8F, 0, 1, 10, "Porto", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_RESA"
                    SetPrintFieldValue(PrintField_Expression, 6.5F, 20, 8.8F, 20.8F, 0, 1, 10, "Resa", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "COLL.ANAG_VETTORE"
                    SetPrintFieldValue(PrintField_Expression, 9, 20, 16.8F, 21.8F, 0, 4, 40, "Vettore", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    ' CONST.(1) and the driver-signature image share the exact numbers 17, 20,
                    ' 19.5 and 21.8. The text entry and the PrintFieldImage entry therefore occupy
                    ' one area.
                    PrintField_Expression = "CONST.(1)"
                    SetPrintFieldValue(PrintField_Expression, 17, 20, 19.5F, 21.8F, 0, 1, 0, "Firma Conducente", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "COLL.FIRMA_CONDUCENTE"
                    SetPrintFieldValue(PrintField_Expression, 17, 20, 19.5F, 21.8F, 0, 1, 0, "Firma Conducente (Immagine)", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldImage, True, "Arial", 18, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_MEZZO"
                    SetPrintFieldValue(PrintField_Expression, 1, 21, 3.8F, 21.8F, 0, 1, 20, "Trasporto a cura del", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_INIZIOTRASP"
                    SetPrintFieldValue(PrintField_Expression, 4, 21, 8.8F, 21.8F, 0, 1, 20, "Ora Inizio Trasporto", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    ' In FATTACC the notes take 1 to 9.8 from 22 to 23.8, beside the
                    ' goods-appearance and parcel fields. Other names place notes at 8, 27.8, 20
                    ' and 29.3 instead.
                    PrintField_Expression = Table & ".TF_NOTE"
                    SetPrintFieldValue(PrintField_Expression, 1, 22, 9.8F, 23.8F, 0, 4, 35, "Note", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_ASPETTO"
                    SetPrintFieldValue(PrintField_Expression, 10, 22, 14.8F, 22.8F, 0, 1, 26, "Aspetto Esteriore dei Beni", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_NCOLLI"
                    SetPrintFieldValue(PrintField_Expression, 15, 22, 16.8F, 22.8F, 0, 1, 7, "Colli", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_VIA"
                    SetPrintFieldValue(PrintField_Expression, 10, 23, 14.8F, 23.8F, 0, 1, 26, "Mezzo di Spedizione", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = Table & ".TF_PESO"
                    SetPrintFieldValue(PrintField_Expression, 15, 23, 16.8F, 23.8F, 0, 1, 7, "Peso Kg", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    ' The recipient signature repeats the driver-signature pairing, this time as
                    ' CONST.(2) and an image, both at 17, 22, 19.5 and 23.8, directly below the
                    ' driver's.
                    PrintField_Expression = "CONST.(2)"
                    SetPrintFieldValue(PrintField_Expression, 17, 22, 19.5F, 23.8F, 0, 1, 0, "Firma Destinatario", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                    PrintField_Expression = "COLL.FIRMA_DESTINATARIO"
                    SetPrintFieldValue(PrintField_Expression, 17, 22, 19.5F, 23.8F, 0, 1, 0, "Firma Destinatario (Immagine)", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldImage, True, "Arial", 18, True, True, False, "Arial", 8, False, True, "", "", 1)

                    ' Registered after the transport fields. For FATTACC this is the only detail
                    ' area, from 11 to 19.8, so rows 9.8 to 11 stay clear between header and
                    ' detail.
                    PrintField_Expression = "COLL.DETAILSPACE"
                    SetPrintFieldValue(PrintField_Expression, 1, 11, 19.5F, 19.8F, 0, 100, 0, "RIGHE", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, False, "", 8, True, True, True, "", 8, False, True, "", "", 1)
                Else
                    ' CONAI ends here, with a detail area from 10 to 26.8 and an Exit Sub. It
                    ' therefore never gets the notes, the footer totals, the due dates, the VAT
                    ' list, the amounts due or the general conditions registered below. A field
                    ' added after this block for all names will not reach CONAI.
                    If NameOfPrint = "CONAI" Then
                        PrintField_Expression = "COLL.DETAILSPACE"
                        SetPrintFieldValue(PrintField_Expression, 1, 10, 19.5F, 26.8F, 0, 100, 0, "RIGHE", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, False, "", 8, True, True, True, "", 8, False, True, "", "", 1)
                        Exit Sub
                    End If

                    ' Outside FATTACC and CONAI, the AUTOFFICINE flag puts the vehicle row at 11
                    ' to 11.8 and moves the detail start from 11 to 12. In both cases the detail
                    ' area ends at 23.8, just above the footer at 24.
                    If Gea.GetGBL_AUTOFFICINE() Then
                        PrintField_Expression = Table & ".TF_CLERK_TARGA"
                        SetPrintFieldValue(PrintField_Expression, 1, 11, 3.8F, 11.8F, 0, 1, 0, "Targa", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                        PrintField_Expression = "MA_AUTOMOBILI.MA_MARCA"
                        SetPrintFieldValue(PrintField_Expression, 4, 11, 9.8F, 11.8F, 0, 1, 30, "Marca", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                        PrintField_Expression = "MA_AUTOMOBILI.MA_MODELLO"
                        SetPrintFieldValue(PrintField_Expression, 10, 11, 16.8F, 11.8F, 0, 1, 30, "Modello", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                        PrintField_Expression = Table & ".TF_CLERK_KM"
                        SetPrintFieldValue(PrintField_Expression, 17, 11, 19.5F, 11.8F, 0, 1, 6, "KM", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                        PrintField_Expression = "MA_AUTOMOBILI.MA_TELAIO"
                        SetPrintFieldValue(PrintField_Expression, 0, 0, 0, 0, 0, 1, 30, "Telaio", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                        PrintField_Expression = "COLL.DETAILSPACE"
                        SetPrintFieldValue(PrintField_Expression, 1, 12, 19.5F, 23.8F, 0, 100, 0, "RIGHE", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, False, "", 8, True, True, True, "", 8, False, True, "", "", 1)
                    Else
                        PrintField_Expression = "COLL.DETAILSPACE"
                        SetPrintFieldValue(PrintField_Expression, 1, 11, 19.5F, 23.8F, 0, 100, 0, "RIGHE", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, False, "", 8, True, True, True, "", 8, False, True, "", "", 1)
                    End If

                    ' The notes for these names sit at 8 to 20 from 27.8 to 29.3, near the bottom
                    ' rows used by the general conditions.
                    PrintField_Expression = Table & ".TF_NOTE"
                    SetPrintFieldValue(PrintField_Expression, 8, 27.8F, 20, 29.3F, 0, 5, 0, "Note", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 8, False, False, False, "Arial", 8, False, True, "", "", 1)
                End If

                ' The footer below is registered for every Case Else name except CONAI, which has
                ' already left the method. It starts at 24, after the end of FATTACC's transport
                ' block at 23.8 and after the other detail areas.
                PrintField_Expression = Table & ".TF_SCONTOAGG"
                SetPrintFieldValue(PrintField_Expression, 1, 24, 2.3F, 24.8F, 0, 1, 7, "%Sc.Agg.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                ' With the IMBALLI flag the CONAI contribution takes the 2.5 to 4.5 slot on row
                ' 24. Without it the goods total takes the same slot, so only one of the two is
                ' registered.
                If Gea.GetGBL_IMBALLI() Then
                    PrintField_Expression = Table & ".TF_IMPCONAI"
                    SetPrintFieldValue(PrintField_Expression, 2.5F, 24, 4.5F, 24.8F, 0, 1, 11, "Contrib.CONAI", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                Else
                    PrintField_Expression = "COLL.TOTMERCE"
                    SetPrintFieldValue(PrintField_Expression, 2.5F, 24, 4.5F, 24.8F, 0, 1, 11, "Tot.Corpo", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                End If

                ' The stamp-duty entry comes from a COLL. expression, while the packing,
                ' transport, assembly and collection charges that follow are invoice-table
                ' columns. All of them share the 24 to 24.8 row.
                PrintField_Expression = "COLL.SPBOLLI"
                SetPrintFieldValue(PrintField_Expression, 4.7F, 24, 5.8F, 24.8F, 0, 1, 5, "Bolli", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_SPIMB"
                SetPrintFieldValue(PrintField_Expression, 6, 24, 7.8F, 24.8F, 0, 1, 11, "S.Imballo", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_SPTRASP"
                SetPrintFieldValue(PrintField_Expression, 8, 24, 9.8F, 24.8F, 0, 1, 11, "S.Trasporto", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_SPMONTAGGIO"
                SetPrintFieldValue(PrintField_Expression, 10, 24, 11.8F, 24.8F, 0, 1, 11, "S.Montaggio", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_SPINCASSO"
                SetPrintFieldValue(PrintField_Expression, 12, 24, 13.8F, 24.8F, 0, 1, 11, "Sp.Incasso", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                ' The due-date list and the VAT list use Courier New for both fonts. With a
                ' fixed-width font, the space-padded VAT heading lines up with its columns. They
                ' share rows 25 to 26.8 at 1 to 7.8 and 8 to 13.8.
                PrintField_Expression = "COLL.ELENCOSCADENZE"
                SetPrintFieldValue(PrintField_Expression, 1, 25, 7.8F, 26.8F, 0, 4, 0, "Scadenze", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Courier New", 8, True, True, False, "Courier New", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.ELENCOIVA"
                SetPrintFieldValue(PrintField_Expression, 8, 25, 13.8F, 26.8F, 0, 4, 0, "   Imponibile %IVA       Imposta", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Courier New", 8, True, True, False, "Courier New", 8, False, True, "", "", 1)

                ' Taxable and tax totals sit on row 24, and the exempt and gift totals on row 25.
                ' Both rows use the 14 to 16.8 and 17 to 19.5 slots.
                PrintField_Expression = "COLL.TOTIMPON"
                SetPrintFieldValue(PrintField_Expression, 14, 24, 16.8F, 24.8F, 0, 1, 11, "Tot.Impon.", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.TOTIMPOS"
                SetPrintFieldValue(PrintField_Expression, 17, 24, 19.5F, 24.8F, 0, 1, 10, "Tot.IVA", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.TOTESENZ"
                SetPrintFieldValue(PrintField_Expression, 14, 25, 16.8F, 25.8F, 0, 1, 11, "Tot.Esente", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.TOTOMAGGI"
                SetPrintFieldValue(PrintField_Expression, 17, 25, 19.5F, 25.8F, 0, 1, 10, "Tot.Omaggi", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                ' TF_VALUTA(1) and TF_VALUTA(2) are distinct expressions for the same column,
                ' placed at 17.5 on rows 26 and 27. Each one falls inside the 14 to 19.5 span of
                ' the total on its row.
                PrintField_Expression = Table & ".TF_VALUTA(1)"
                SetPrintFieldValue(PrintField_Expression, 17.5F, 26, 19.5F, 26.8F, 0, 1, 4, "", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.TOTFAT"
                SetPrintFieldValue(PrintField_Expression, 14, 26, 19.5F, 26.8F, 0, 1, 16, "Totale Fattura", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, True, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_PAGATO"
                SetPrintFieldValue(PrintField_Expression, 8, 27, 9.8F, 27.8F, 0, 1, 11, "Imp.Pagato", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                ' Paid amount, withholding and other deductions step across row 27 at 8, 10 and
                ' 12. The amount due fills 14 to 19.5 on that row.
                PrintField_Expression = Table & ".TF_RITACC"
                SetPrintFieldValue(PrintField_Expression, 10, 27, 11.8F, 27.8F, 0, 1, 11, "Rit.Acconto", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_RITENASARCO"
                SetPrintFieldValue(PrintField_Expression, 12, 27, 13.8F, 27.8F, 0, 1, 11, "Altre Ritenute", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = Table & ".TF_VALUTA(2)"
                SetPrintFieldValue(PrintField_Expression, 17.5F, 27, 19.5F, 27.8F, 0, 1, 4, "", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)

                PrintField_Expression = "COLL.TOTDAPAGARE"
                SetPrintFieldValue(PrintField_Expression, 14, 27, 19.5F, 27.8F, 0, 1, 16, "Totale Da Pagare", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 0, True, True, True, "Arial", 8, False, True, "", "", 1)

                ' Registered last, with the same numbers as in the fiscal branch. For CONAI it is
                ' never reached, because of the earlier Exit Sub.
                PrintField_Expression = "COLL.CONDIZIONI_GENERALI"
                SetPrintFieldValue(PrintField_Expression, 1, 28, 19, 29.5F, 0, 5, 0, "Condizioni Generali", ClsB_Base.DbClass_Module_Struct_Type.PrintFieldText, True, "Arial", 6, False, False, True, "Arial", 8, False, True, "", "", 1)

        End Select

    End Sub

#End Region

#End Region

End Class
