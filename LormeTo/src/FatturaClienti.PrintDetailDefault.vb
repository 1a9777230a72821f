' Prepares the printed layout of a customer invoice and appends payment slips to it, as overrides
' of Documenti print hooks. The detail-column routine registers every row field with ordinal 0,
' then gives visible columns rising ordinals in one of three layouts chosen by the print name. A
' label hook renames two totals when the document is a credit note. The attachment hook resolves
' the payment method code, caching it in ModalitaPagamento_SDI, and prints one MAV or postal slip
' per installment in CollScadenze.
Imports ClsB_Base.Global
Imports ClsB_Base.MyMath
Imports ClsB_Base.DbClass_Module

Partial Public Class FatturaClienti
    Inherits Documenti

#Region "Print"

    ''' <summary>
    ''' Every field in this first block gets 0 as its first numeric argument; the later calls for
    ''' the visible columns repeat some of these names (PESOUNIT, PESOTOT, IMPORTOIVA,
    ''' IMPORTOCONIVA) with a nonzero ordinal.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_Detail_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)
        Me.SetPrintFieldValue("DETAIL.RIFORDINE", 0, 0, 0, 0, 0, 1, 9, "Rif.Ordine", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.PESOUNIT", 0, 0, 0, 0, 0, 1, 9, "PesoUn.gr.", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.PESOTOT", 0, 0, 0, 0, 0, 1, 10, "PesoTot.gr.", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.PREZZOSCONTATO", 0, 0, 0, 0, 0, 1, 9, "Prz.Scon.", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.PREZZOSCONTATOCONIVA", 0, 0, 0, 0, 0, 1, 9, "Prez.+IVA", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.IMPORTOCONIVA", 0, 0, 0, 0, 0, 1, 9, "Impo.+IVA", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.IMPORTOIVA", 0, 0, 0, 0, 0, 1, 9, "TotaleIVA", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.PESOLORDO", 0, 0, 0, 0, 0, 1, 7, "LordoKg", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.PESOTARA", 0, 0, 0, 0, 0, 1, 7, "Tara Kg", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.PESONETTO", 0, 0, 0, 0, 0, 1, 7, "Peso Kg", IsTableDetail:=True)

        ' Code, description, variant, unit and quantity take ordinals 1 to 4 in every layout, with
        ' Var. kept at 0.
        Me.SetPrintFieldValue("DETAIL.DF_ART", 1, 0, 0, 0, 0, 1, 18, "Cod.Articolo", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.DF_DESCRART", 2, 0, 0, 0, 0, 1, 30, "Descrizione", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.DF_VAR", 0, 0, 0, 0, 0, 1, 4, "Var.", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.DF_UNMIS", 3, 0, 0, 0, 0, 1, 3, "U.M", IsTableDetail:=True)
        Me.SetPrintFieldValue("DETAIL.DF_QTA", 4, 0, 0, 0, 0, 1, 6, "Quant.", IsTableDetail:=True)
        ' RICFISC_DETAIL continues at 5 to 7 with amount, VAT and amount plus VAT, and
        ' CONAI_DETAIL adds weights and CONAI charges at 5 to 8. Any other name gets the
        ' eleven-column price layout, which ends with Es. at ordinal 11.
        If NameOfPrint = "RICFISC_DETAIL" Then
            Me.SetPrintFieldValue("DETAIL.IMPORTO", 5, 0, 0, 0, 0, 1, 9, "Importo", IsTableDetail:=True)
            Me.SetPrintFieldValue("DETAIL.IMPORTOIVA", 6, 0, 0, 0, 0, 1, 9, "TotaleIVA", IsTableDetail:=True)
            Me.SetPrintFieldValue("DETAIL.IMPORTOCONIVA", 7, 0, 0, 0, 0, 1, 9, "Impo.+IVA", IsTableDetail:=True)
        Else
            If NameOfPrint = "CONAI_DETAIL" Then
                Me.SetPrintFieldValue("DETAIL.PESOUNIT", 5, 0, 0, 0, 0, 1, 9, "PesoUn.gr.", IsTableDetail:=True)
                Me.SetPrintFieldValue("DETAIL.PESOTOT", 6, 0, 0, 0, 0, 1, 10, "PesoTot.gr.", IsTableDetail:=True)
                Me.SetPrintFieldValue("DETAIL.IMPCONAIUNIT", 7, 0, 0, 0, 0, 1, 11, "CONAI Unit.", IsTableDetail:=True)
                Me.SetPrintFieldValue("DETAIL.DF_IMPCONAI", 8, 0, 0, 0, 0, 1, 11, "CONAI Tot.", IsTableDetail:=True)
            Else
                Me.SetPrintFieldValue("DETAIL.DF_PREZZO", 5, 0, 0, 0, 0, 1, 9, "Prezzo", IsTableDetail:=True)
                Me.SetPrintFieldValue("DETAIL.DF_SC1", 6, 0, 0, 0, 0, 1, 6, "Sconti", IsTableDetail:=True)
                ' The second and third discounts print beside Sconti in narrow columns with an
                ' empty header and False in a trailing optional argument, so the three discounts
                ' sit under one heading.
                Me.SetPrintFieldValue("DETAIL.DF_SC2", 7, 0, 0, 0, 0, 1, 3, "", , , , , , False, IsTableDetail:=True)
                Me.SetPrintFieldValue("DETAIL.DF_SC3", 8, 0, 0, 0, 0, 1, 3, "", , , , , , False, IsTableDetail:=True)
                Me.SetPrintFieldValue("DETAIL.IMPORTO", 9, 0, 0, 0, 0, 1, 9, "Importo", IsTableDetail:=True)
                Me.SetPrintFieldValue("DETAIL.DF_PERCIVA", 10, 0, 0, 0, 0, 1, 5, "IVA", IsTableDetail:=True)
                Me.SetPrintFieldValue("DETAIL.DF_ESENZ", 11, 0, 0, 0, 0, 1, 3, "Es.", IsTableDetail:=True)

                Dim Pos As Integer
                Pos = 11
                If NameOfPrint = "FATTACC_DETAIL" Then
                    If GetGBL_LOTTI() Then
                    End If
                End If
            End If
        End If
    End Sub

    Protected Overrides Function Print_StampaCampo_ModificaPrintField(ByVal PrintField As ClsB_Base.DbClass_Module_Struct) As ClsB_Base.DbClass_Module_Struct
        ' Only the two collection totals are relabelled, using Traduci with the document's Lingua;
        ' every other field comes back unchanged.
        If IsNotaDiCredito(TipoDocumento) Then
            If PrintField.FieldName = "COLL.TOTDAPAGARE" Then PrintField.DescFieldName = Traduci("Tot.Accreditato", Lingua)
            If PrintField.FieldName = "COLL.TOTFAT" Then PrintField.DescFieldName = Traduci("Tot.Nota Credito", Lingua)
        End If
        Return PrintField
    End Function

    ''' <summary>
    ''' Builds a key of "RR", the date from ConvD_AAMMGG, Tipo, Num and TipoBolExt concatenated with
    ''' no separators.
    ''' </summary>
    Private Function GetStrDDT(ByVal RDDT As GEA_RiferimentoDDT) As String
        Dim D As Date
        D = Conv(RDDT.Data, VariantType.Date)

        ' A reference with Num 0 is dated one day later, so one dated the 5th yields the date of
        ' the 6th in the key.
        If RDDT.Num = 0 Then
            D = D.AddDays(1)
        End If

        Dim StrDDT As String
        StrDDT = "RR"
        StrDDT += ConvD_AAMMGG(D)
        StrDDT += Conv(RDDT.Tipo, VariantType.String)
        StrDDT += Conv(RDDT.Num, VariantType.String)
        StrDDT += Conv(RDDT.TipoBolExt, VariantType.String)

        Return StrDDT
    End Function

    Protected Overrides Sub Print_Allegati(ByVal Printer As Object)
        ' An empty method code is filled from the payment terms in Pagam and stored in
        ' ModalitaPagamento_SDI, so later calls reuse it.
        If ModalitaPagamento_SDI = "" Then
            Dim Pag As Pagamento = GetPagam(Pagam)
            ModalitaPagamento_SDI = Pag.FPA_Modalita
        End If

        Dim First As Boolean = True

        If ModalitaPagamento_SDI = "MP13" Or ModalitaPagamento_SDI = "MP18" Then
            'MAV/Bollettino Postale

            Dim Anag As Anag
            Anag = GetAnag(CliForFat)

            Dim Causale_n As String
            ' Every slip shares this causale, built from the series and number joined with no
            ' separator, then " del " and the document date.
            Causale_n = "FT  n." + Conv(Num_Es.Serie, VariantType.String) + Conv(Num_Es.Numero, VariantType.String) + " del " + Conv(Num_Es.Data, VariantType.String)

            Dim i As Integer
            i = 0

            ' i counts installments from 1, so the nth installment takes its notice code from row
            ' n, column 1, of the ";"-separated CodiciMAV memo.
            For Each Sc As Scadenze In CollScadenze
                i += 1

                Dim Importo As Double
                Importo = Conv(Sc.ImpRata, VariantType.Double)

                Dim DataScad As Date
                DataScad = Conv(Sc.DataScad, VariantType.Date)

                If ModalitaPagamento_SDI = "MP13" Then
                    Dim CodiceAvviso As String
                    CodiceAvviso = Conv(CampoMemoRigaColonna(Me.CodiciMAV, 1, i, ";"), VariantType.String)

                    'Stampa il bollettino del MAV
                    GEA.StampaBollettinoMAV(Printer, Importo, DataScad, Causale_n, CodiceAvviso, Anag.DatiAnag, , , , True)
                End If

                ' MP18 prints a postal slip, which takes no notice code, so the memo is read only
                ' for MP13.
                If ModalitaPagamento_SDI = "MP18" Then
                    'Stampa il bollettino postale
                    GEA.StampaBollettinoPostale(Printer, Importo, Causale_n, Anag.DatiAnag, DataScad, , , True)
                End If
            Next
        End If
    End Sub

#End Region

End Class
