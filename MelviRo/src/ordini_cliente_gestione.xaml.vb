' Handles three actions of an order-entry window whose lines are customer order lines, and all of
' them read the same header and line controls. ScontiChanged recalculates commissions from the
' total discount when bracketed commissions are enabled. ScriviListino writes the current price
' and commission percentages back to the sales or purchase price list. StampaListaPrelievo saves
' the document and then prints a pick list of the quantities still outstanding.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo
Imports ClsB_Base.B
Imports System.Windows

Partial Public Class CustomerOrderWindow
    Inherits System.Windows.Window

    Public Sub ScontiChanged(ByVal ScontoTot As Single)

        If Gea.GetGBL_PROVVIGIONI = True Then
            If Gea.GBL_PROVVIGIONI_SCAGLIONI Then
                ' A total above 100 is replaced by compounding the three discount boxes, with each
                ' later discount applied to what remains. For example, 10, 10 and 10 give 10, then
                ' 10+9=19, then 19+8.1=27.1.
                If ScontoTot > 100 Then
                    Dim Sc1 As Single = Conv(UC_Prezzo.TxtSc1.Text, VariantType.Single, "")
                    Dim Sc2 As Single = (100 - Sc1) / 100 * Conv(UC_Prezzo.TxtSc2.Text, VariantType.Single, "")
                    Sc1 += Sc2
                    Dim Sc3 As Single = (100 - Sc1) / 100 * Conv(UC_Prezzo.TxtSc3.Text, VariantType.Single, "")
                    Sc1 += Sc3
                    ScontoTot = Sc1
                End If
                Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
                Dim ParamTesta As String = ""
                ' The temporary document only carries the customer, currency, agent and date that
                ' LeggiProvvigioni needs, and ParamTesta is passed as an empty string.
                Dim TmpDoc As New Documenti
                TmpDoc.CliForFat = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
                TmpDoc.Valuta = GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True)
                TmpDoc.Agente = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String, "")
                TmpDoc.Num_Es.Data = Conv(UC_NumDoc.DateDataDoc.DateValue, VariantType.Date, "")
                Dim Agente As String = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String, "")
                Dim SubAgente As String = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_SubAgente, True), VariantType.String, "")
                Dim Pag As String = GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Pagam, True)
                TmpDoc.LeggiProvvigioni(TxtPercProvvAg.Text, TxtPercProvvSub.Text, CodArt, ParamTesta, ScontoTot, Agente, SubAgente, Pag)
            End If
        End If


    End Sub

    Public Sub ScriviListino()

        Dim Chiave As New Listino_Chiave
        ' IsCliente chooses between the sales and purchase list, so the same window can update
        ' either one.
        If Me.IsCliente Then
            Chiave.Tipo = GEA_TipoListino.Vendite
        Else
            Chiave.Tipo = GEA_TipoListino.Acquisti
        End If
        Chiave.CliFor = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
        Chiave.Valuta = GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True)
        Chiave.CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        ' The key never carries a variant here.
        Chiave.Var = ""

        Dim Listino As New GEA_Prezzi
        ' The three Output bindings link the price panel and both commission boxes to Listino
        ' before AggiornaListino receives it.
        BindControl(GlobalIOMode.Output, Listino, UC_Prezzo.Prezzo, 0, "UC", "")
        BindControl(GlobalIOMode.Output, Listino.ProvvAg, TxtPercProvvAg, 0, "", "")
        BindControl(GlobalIOMode.Output, Listino.ProvvSub, TxtPercProvvSub, 0, "", "")
        Gea.AggiornaListino(Chiave, Listino, True)


    End Sub

    Public Sub StampaListaPrelievo(sender As Object, e As EventArgs)

        ' The pick list is printed only when the save succeeds.
        If FSave(False) Then

            Dim ArtColl As New Collection
            ClearCollection(ArtColl)
            For Each r As OrdiniCliente_Riga In ClsObj.OrdiniCliente_Righe
                With r
                    ' On lines with a delivered quantity, that quantity is subtracted and the
                    ' container quantity is zeroed, so the list shows only what is left to pick.
                    If .QtaCons.Qta > 0 Then
                        .Prodotto.Qta = Gea.GEAQTA_Sottrae(.Prodotto.Qta, .QtaCons)
                        .Prodotto.QtaContenitore1 = 0
                    End If
                    ArtColl.Add(.Prodotto)
                End With
            Next
            ' The series and number are joined with no separator between them.
            Dim Tit As String = "Lista di Prelievo Ordine n." + Conv(CType(ClsObj, Documenti).Num_Es.Serie, VariantType.String, "") + Conv(CType(ClsObj, Documenti).Num_Es.Numero, VariantType.String, "") + " del " + Conv(CType(ClsObj, Documenti).Num_Es.Data, VariantType.String, "")
            CType(ClsObj, Documenti).StampaListaPrelievo(Tit, ArtColl, False, "", True)

        End If

    End Sub

#Region " File generated in this Part"

#End Region

End Class
