' Connects the article row of the DDT document window to the sales price list and to agent
' commissions. Reading builds a lookup from the customer, currency, agent and document date on the
' form, shows the price and commission rates, then recalculates commissions from the cascaded
' discounts. A change of quantity triggers a new read only when tiered price lists are enabled.
' Writing goes the other way, storing the on-screen price and rates under a sales price-list key.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports LormeTo
Imports GarroNor

Partial Public Class DdtDocumentWindow
    Inherits System.Windows.Window

#Region "Controls"

#End Region

#Region "Procedure"

    Public Sub LeggiListino()
        ' The lookup object carries only the header values set below, so the price depends on
        ' customer, currency, agent, document date, article and quantity.
        Dim objBox As New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        objBox.CliForFat = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
        objBox.Valuta = Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True)
        objBox.Agente = Conv(Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String, "")
        objBox.Num_Es.Data = Conv(UC_NumDoc.DateDataDoc.DateValue, VariantType.Date, "")
        Dim obj As GEA_Prezzi
        obj = objBox.LeggiListinoCompleto(Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, ""), "", Conv(UC_Qta.QuantityInput.Text, VariantType.Single, ""), Nothing)
        ' A zero price leaves the price and commission controls unchanged, but wPrezzoLetto is
        ' still set to zero below.
        If obj.Prezzo <> 0 Then
            BindControl(GlobalIOMode.Read, obj, UC_Prezzo.Prezzo, 0, "UC", "")
            BindControl(GlobalIOMode.Read, obj.ProvvAg, TxtPercProvvAg, 0, "", "")
            BindControl(GlobalIOMode.Read, obj.ProvvSub, TxtPercProvvSub, 0, "", "")

            ' Called with the default argument, so the total discount is rebuilt from the three
            ' discount boxes before commissions are read.
            ScontiChanged()
        End If
        wPrezzoLetto = obj.Prezzo
    End Sub

    Public Sub QtaDocChanged(V As Double, V_TC As String)
        ' The arguments are ignored; the quantity is read again from UC_Qta inside LeggiListino,
        ' because a new quantity can fall into a different price tier.
        If Gea.GetGBL_LISTINI_SCAGLIONI() = True Then
            LeggiListino()
        End If
    End Sub
    Public Sub ScontiChanged(Optional ByVal ScontoTot As Single = 9999)
        If Gea.GetGBL_PROVVIGIONI() = True Then
            If Gea.GBL_PROVVIGIONI_SCAGLIONI = True Then
                ' Any value above 100 means no total was given and it must be derived. Discounts
                ' compound: with 10, 10, 10 the second takes 10% of the remaining 90 (9, total 19)
                ' and the third 10% of 81 (8.1), giving 27.1.
                If ScontoTot > 100 Then
                    Dim S1 As Single = Conv(UC_Prezzo.TxtSc1.Text, VariantType.Single, "")
                    Dim S2 As Single = (100 - S1) / 100 * Conv(UC_Prezzo.TxtSc2.Text, VariantType.Single, "")
                    S1 = S1 + S2
                    Dim S3 As Single = (100 - S1) / 100 * Conv(UC_Prezzo.TxtSc3.Text, VariantType.Single, "")
                    S1 = S1 + S3
                    ScontoTot = S1
                End If
                Dim Cod As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
                ' The variant is always empty here, both for commission lookup and for the
                ' price-list key in ScriviListino.
                Dim Var As String = ""


                Dim objDoc As New Documenti
                objDoc.CliForFat = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
                objDoc.Valuta = Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True)
                objDoc.Agente = Conv(Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String, "")
                objDoc.Num_Es.Data = Conv(UC_NumDoc.DateDataDoc.DateValue, VariantType.Date, "")

                Dim Agente As String = Conv(Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String, "")
                Dim SubAgente As String = Conv(Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_SubAgente, True), VariantType.String, "")
                Dim Pagam As String = Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Pagam, True)
                objDoc.LeggiProvvigioni(TxtPercProvvAg.Text, TxtPercProvvSub.Text, Cod, Var, ScontoTot, Agente, SubAgente, Pagam)

            End If
        End If
    End Sub
    Public Sub ScriviListino()
        Dim objChiave As New Listino_Chiave
        objChiave.Tipo = LormeTo.GEA_TipoListino.Vendite
        objChiave.CliFor = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
        objChiave.Valuta = Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True)
        objChiave.CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        objChiave.Var = ""

        Dim obj As New GEA_Prezzi
        BindControl(GlobalIOMode.Write, obj, UC_Prezzo.Prezzo, 0, "UC", "")
        BindControl(GlobalIOMode.Write, obj.ProvvAg, TxtPercProvvAg, 0, "", "")
        BindControl(GlobalIOMode.Write, obj.ProvvSub, TxtPercProvvSub, 0, "", "")

        ' The key is always a sales price list, built from the same customer, currency and article
        ' fields that LeggiListino reads.
        Gea.AggiornaListino(objChiave, obj, True)
    End Sub

    Public Sub MagazChanged(Cod As String, DR As DataRow)
    End Sub

    Public Sub InserisciCalendario()
        ' The handler does not use its event arguments, so passing Nothing is enough.
        BtnExpCalendar_Click(Me, Nothing)
    End Sub
    Private Sub BtnExpCalendar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnExpCalendar.Click
        ' The document must save first; if saving fails the calendar export is skipped.
        If Me.FSave(False) = False Then Exit Sub
        Me.Cursor = Cursors.Wait
        ClsObj.InserisciSuCalendario()
        Me.Cursor = Nothing
    End Sub

#End Region

End Class
