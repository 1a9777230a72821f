' A WPF dialog records a supplier purchase invoice from a supplier, a payment term, a document
' number, series and date, and one or more VAT lines. Each line holds a counter-account, a taxable
' amount, a VAT percentage and a VAT amount. InserAliq adds lines to EleIVA, and LabelLista lists
' them. Typing a gross total lets CalcolaIva derive the taxable amount and the VAT. On save,
' btnOk_Click validates the input, turns each line into an invoice row and calls InserisciFattura.
' The accounting movement number it gets is kept in NumMovCont, and DialogResult is True only when
' that number is nonzero.
Imports ClsB_Base
Imports LormeTo
Imports GarroNor

Class SupplierInvoiceWindow

    ''' <summary>
    ''' Set by btnOk_Click. It is zero whenever no invoice was recorded, and that zero also drives
    ''' DialogResult False.
    ''' </summary>
    Public NumMovCont As Long = 0
    ''' <summary>
    ''' Holds GEA_ALIQUOTA items. Only InserAliq adds to it, and the Loaded handler clears it. Each
    ''' item becomes one invoice row on save.
    ''' </summary>
    Public EleIVA As New Collection

    Private Sub CONT02FF_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me)
        UC_MenuBarPopup.SetControl(False, True)
        ' The menu bar's save and exit actions run the same handlers as the dialog buttons.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ALRINO.SetLinkTables(LinkTableForn, GEA_SetLinkTable.Anag, "Fornitore")

        ' Choosing a supplier runs AnagChanged, which presets payment and exemption from the
        ' supplier record.
        AddHandler LinkTableForn.CodChanged, AddressOf AnagChanged

        ALRINO.SetLinkTables(LinkTableCodPC, GEA_SetLinkTable.Contropartita)
        LinkTableCodPC.TxtCod.Text = Gea.GetGBL_CONTRACQ

        DateTimeDataDoc.DateValue = [Global].Conv(Now.Date, VariantType.Date)

        Gea.SetComboBox_Esenzione(ComboEsenz)
        Gea.SetComboBox_Pagamento(ComboPagam)

        [Global].ClearCollection(EleIVA)

        LinkTableForn.Focus()
    End Sub


    Private Sub btnCancel_Click()

        Me.DialogResult = False

    End Sub
    Private Sub btnOk_Click()

        [Global].Wait(0.1)

        ' With no pending lines, the fields currently typed are added as a line. If InserAliq
        ' rejected them, the count stays zero and saving stops.
        If EleIVA.Count = 0 Then
            BtnSelez_Up_Click(Me, Nothing)
        End If
        If EleIVA.Count = 0 Then
            Exit Sub
        End If

        Dim CodFornit As String = [Global].Conv(LinkTableForn.TxtCod.Text, VariantType.String)
        Dim oAnag As Anag = Gea.GetAnag(CodFornit)
        Dim DescrPag As String = Form.GetComboBox_Value(ComboPagam, True)
        Dim ValID As String = oAnag.VALUTA_F
        Dim DataDoc As Date = [Global].Conv(DateTimeDataDoc.DateValue, VariantType.Date)

        Dim NumDoc As New GEA_Numero_Esterno
        NumDoc.Serie = [Global].Conv(TxtSerieDoc.Text, VariantType.String)
        NumDoc.Numero = [Global].Conv(TxtNumDoc.Text, VariantType.Integer)
        ' Falls back to a second conversion when the first gives zero.
        If NumDoc.Numero = 0 Then
            NumDoc.Numero = [Global].ConvertStringToObject(TxtNumDoc.Text, "System.Integer")
        End If
        NumDoc.Ext = [Global].Conv(TxtTipoExt.Text, VariantType.String)
        NumDoc.Data = [Global].Conv(DateTimeDataDoc.DateValue, VariantType.Date)
        NumDoc.Anno = [Global].Conv(DateTimeDataDoc.DateValue.Year, VariantType.Integer)

        ' Checks run in this order: supplier, payment, number, then the user's confirmation. No
        ' line is turned into a row before all pass.
        If CodFornit = "" Then
            [Global].Messaggio("Fornitore Obbligatorio")
            Exit Sub
        End If
        If DescrPag = "" Then
            [Global].Messaggio("Pagamento Obbligatorio")
            Exit Sub
        End If

        If NumDoc.Numero = 0 Then
            [Global].Messaggio("Numero Documento Obbligatorio")
            Exit Sub
        End If

        If GlobalF35.Wpf_MessageBox("Inserire Fattura ?", Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.No Then
            Exit Sub
        End If


        ' The VAT amounts of all lines are summed here and passed to InserisciFattura separately
        ' from the rows.
        Dim TotImpos As Single = 0
        Dim ColAliq As New ArrayList
        ColAliq.Clear()
        For Each oMy As Object In EleIVA
            Dim oAliq As GEA_ALIQUOTA = oMy
            ' Each row has quantity 1 and price equal to the line's taxable amount, so the row
            ' value is the taxable amount itself.
            Dim x As New FattureFornitore_Riga

            x.Prodotto.Contropartita = [Global].Conv(oAliq.Controp, VariantType.String)
            x.Prodotto.Qta.Qta = 1
            x.Prodotto.Pre.Prezzo = [Global].Conv(oAliq.Impon, VariantType.Double)
            x.Prodotto.Iva.PercIVA = [Global].Conv(oAliq.IVA.PercIVA, VariantType.Single)
            x.Prodotto.Iva.PercINDED = [Global].Conv(oAliq.IVA.PercINDED, VariantType.Single)
            x.Prodotto.Iva.Esenz = [Global].Conv(oAliq.IVA.Esenz, VariantType.String)

            TotImpos = TotImpos + [Global].Conv(oAliq.Impos, VariantType.Single)

            ColAliq.Add(x)

        Next

        Dim FattForn As New FatturaFornitore

        ' A return of 0 is handled as success; any other value leaves NumMovCont at zero.
        If FattForn.InserisciFattura(CodFornit, DescrPag, ValID, DataDoc, NumDoc, 0, 0, ColAliq, TotImpos, False, False, Gea.GetGBL_GESTIONE_IVAXCASSA, False, 0) = 0 Then

            NumMovCont = FattForn.RifMovCont

            'Para Note
            Try
                ' Skipped for the "paid" payment term. Otherwise the description gets "-Scad."
                ' followed by each due date and a semicolon. Errors here are swallowed, so the
                ' invoice stays recorded and the dialog still closes with True.
                If DescrPag <> Gea.GetGBL_PAGAM_PAGATO Then

                    Dim DescriScad As String = "-Scad."
                    For Each oMy As Object In FattForn.CollScadenze
                        Dim x As Scadenze = oMy
                        DescriScad = DescriScad + [Global].Conv(x.DataScad, VariantType.String) + ";"
                    Next
                    Dim xx As New MovimentoContabilita(NumMovCont)
                    xx.Descri = xx.Descri + DescriScad
                    xx.Salva(True)

                End If
            Catch ex As Exception
            End Try

        Else
            NumMovCont = 0
        End If

        If NumMovCont = 0 Then
            Me.DialogResult = False
        Else
            'Con lo SHOW e CHIUDI
            Me.DialogResult = True

        End If

    End Sub

    Private Sub TxtTotale_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles TxtTotale.TextChanged
        CalcolaIva()
    End Sub

    Private Sub TxtIva_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles TxtIva.TextChanged
        CalcolaIva()
    End Sub
    ''' <summary>
    ''' Runs on every edit of TxtTotale or TxtIva, and exceptions from partial input are ignored.
    ''' With a total of 122 and 22%, the taxable amount is 122 / 122 * 100 = 100, and the VAT is 100
    ''' * 22 / 100 plus the offset, rounded. If the total is zero or empty, the taxable amount
    ''' already typed is kept and only the VAT is recomputed.
    ''' </summary>
    Public Sub CalcolaIva()

        Try
            Dim TotaleIvato As Double = [Global].Conv(TxtTotale.Text, VariantType.Double)

            Dim _TOTimp As Double = [Global].Conv(TxtImpon.Text, VariantType.Double)

            Dim _perciva As Single = [Global].Conv(TxtIva.Text, VariantType.Single)
            Dim _TOTIvc As Double = [Global].Conv(TxtImpos.Text, VariantType.Double)

            Dim _decimalieuro As Single = Gea.GBL_ARROTONDAMENTO_EURO

            If TotaleIvato > 0 Then

                _TOTimp = [Global].Arrotonda(TotaleIvato / (100 + _perciva) * 100, _decimalieuro)

                TxtImpon.Text = _TOTimp

            End If

            ' The offset is added before rounding. With two decimals, 22.001 becomes 22.0059 and
            ' rounds to 22.01, so small remainders raise the VAT. The mathematical-rounding
            ' setting removes the offset.
            Dim deltaarrotindivampi As Single = 0.0049
            If Gea.GBL_IVAVEND_ARROTONDAMENTO_MATEMATICO = True Then
                deltaarrotindivampi = 0
            End If

            _TOTIvc = [Global].Arrotonda(_TOTimp * _perciva / 100 + deltaarrotindivampi, _decimalieuro)

            TxtImpos.Text = _TOTIvc

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Also called by btnOk_Click with a null event. The label and fields change only if InserAliq
    ''' added a line, which is detected by comparing the count.
    ''' </summary>
    Private Sub BtnSelez_Up_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        Dim nPrima As Integer = EleIVA.Count
        Me.InserAliq()
        If EleIVA.Count = nPrima Then
            Exit Sub
        End If

        ' The label is rebuilt from every line, not just the new one.
        Me.LabelLista.Text = ""
        For Each oMy As Object In EleIVA

            Dim oAliq As GEA_ALIQUOTA = oMy
            Me.LabelLista.Text = Me.LabelLista.Text + [Global].Traduci("Conto") + " " + [Global].Conv(oAliq.Controp, VariantType.String) + " - "
            Me.LabelLista.Text = Me.LabelLista.Text + [Global].Traduci("Impon.") + " " + String.Format("{0:n2}", oAliq.Impon) + " - "
            Me.LabelLista.Text = Me.LabelLista.Text + [Global].Traduci("IVA") + " " + String.Format("{0:n2}", oAliq.Impos)

            Me.LabelLista.Text = Me.LabelLista.Text + " (" + [Global].Conv(oAliq.IVA.PercIVA, VariantType.String) + "%) " + vbCrLf


        Next

        ' Clears the inputs so the next line starts empty. The empty TxtTotale and TxtIva also
        ' trigger CalcolaIva.
        TxtTotale.Text = ""
        TxtImpon.Text = ""
        TxtIva.Text = ""
        TxtImpos.Text = ""
        ComboEsenz.Text = ""


    End Sub

    ''' <summary>
    ''' Needs a nonzero taxable amount, plus either VAT percentage text or an exemption. Otherwise
    ''' it shows a message and adds nothing, and callers notice the unchanged count.
    ''' </summary>
    Public Sub InserAliq()

        Dim _TOTimp As Double = [Global].Conv(TxtImpon.Text, VariantType.Double)
        If _TOTimp = 0 Then
            [Global].Messaggio("Inserire l'importo Imponibile")
            Exit Sub
        End If

        Dim _perciva As Single = [Global].Conv(TxtIva.Text, VariantType.Single)
        If [Global].Conv(TxtIva.Text, VariantType.String) = "" And [Global].Conv(Form.GetComboBox_Value(ComboEsenz, True), VariantType.String) = "" Then
            [Global].Messaggio("Inserire % IVA o Esenzione")
            Exit Sub
        End If


        Dim _TOTIvc As Double = [Global].Conv(TxtImpos.Text, VariantType.Double)

        Dim oAliq As New GEA_ALIQUOTA

        ' The counter-account is taken from the current link field, so each line can carry a
        ' different account.
        oAliq.Controp = [Global].Conv(LinkTableCodPC.TxtCod.Text, VariantType.String)
        oAliq.Impon = _TOTimp
        oAliq.IVA.PercIVA = _perciva
        oAliq.IVA.PercINDED = 0
        oAliq.IVA.Esenz = Form.GetComboBox_Value(ComboEsenz, True)
        Try
            oAliq.IVA.Esenz_Desc = [Global].Conv(ComboEsenz.SelectedValue, VariantType.String)
        Catch ex As Exception
        End Try
        oAliq.IVA.Omaggio = False
        oAliq.Impos = _TOTIvc

        ' With zero VAT percentage and no exemption, a zero VAT amount gets the gift exemption.
        ' Otherwise the percentage is derived from the amounts: 22 / 100 * 100 = 22.0, to one
        ' decimal.
        If _perciva = 0 And oAliq.IVA.Esenz = "" Then
            If _TOTIvc = 0 Then
                oAliq.IVA.Esenz = Gea.GetGBL_ESENZ_OMAGGI
            Else
                'Devo calcolare l'IVA se non c'è ?
                _perciva = [Global].Arrotonda(_TOTIvc / _TOTimp * 100, 1)
                oAliq.IVA.PercIVA = _perciva
            End If
        End If


        EleIVA.Add(oAliq)

    End Sub

    ''' <summary>
    ''' An existing exemption copies its VAT percentage into TxtIva, and the TextChanged handler
    ''' then recomputes the VAT.
    ''' </summary>
    Private Sub ComboEsenz_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboEsenz.SelectionChanged

        Dim CodCli As String = Form.GetComboBox_Value(ComboEsenz, True)
        Dim Escenz As Esenzione = Gea.GetEsenz(CodCli)
        If Escenz.Exist = True Then
            TxtIva.Text = [Global].Conv(Escenz.PercIVA, VariantType.String)
        End If

    End Sub

    ''' <summary>
    ''' Presets the payment and exemption combos from the supplier's supplier-side fields.
    ''' </summary>
    Public Sub AnagChanged(ByVal Cod As String, ByVal DR As System.Data.DataRow)

        Dim CodFornit As String = [Global].Conv(Cod, VariantType.String)
        Dim oAnag As Anag = Gea.GetAnag(Cod)
        Form.SetComboBox_Value(ComboPagam, oAnag.Pagam_F)
        Form.SetComboBox_Value(ComboEsenz, oAnag.Esenz_F)

    End Sub


End Class
