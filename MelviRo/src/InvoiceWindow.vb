' Code-behind for an invoice window that keeps the on-screen fields and the ClsObj invoice object
' in step while the user edits, prints, signs or deletes a document. Changes to customer, payment
' or document type flow into ClsObj and then back into dependent panels, combos and bank fields.
' Totals are recomputed through ValorizzaTotaliFattura, which is gated by
' ValorizzaTotaliFattura_Enabled, while payment-driven updates only run when PagamChanged_Enabled
' is set. Final printing saves first with FSave, and MAV codes depend on the instalment collection
' built from the payment terms.
Imports ClsB_Base.Global
Imports ClsB_Base.Form
Imports ClsB_Base

Imports LormeTo.Gea
Imports LormeTo
Imports GarroNor

Imports ClsB_BaseUC

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class InvoiceWindow
    Inherits System.Windows.Window



    ''' <summary>
    ''' Builds the archive file path from the DOCUMENTI archive folder plus a file name that ClsObj
    ''' derives from the business name shown in the customer panel.
    ''' </summary>
    Public Function GetPDFName() As String
        Dim FName As String
        FName = ClsB_Base.Global.GetPath_Archivio("DOCUMENTI") & "\" & ClsObj.GetGEDNomeFile(Conv(UC_Documenti_CliFor1.UC_DatiAnag1.TxtRagSoc.Text, VariantType.String, ""))

        Return FName
    End Function


    ''' <summary>
    ''' Returns True after a print and False when the user declines or saving fails, since Risposta
    ''' is only set on those successful paths.
    ''' </summary>
    Public Function FPrint() As Boolean
        Dim Risposta As Boolean

        ' When the form lacks write permission, the document is only printed, with Stampa's second
        ' argument True, and is never saved or confirmed.
        If IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) = False Then
            Me.Cursor = Cursors.Wait
            ClsObj.Stampa(GetModuloStampa(), True, False)
            Me.Cursor = Nothing

            Risposta = True
            Return Risposta
        End If

        Dim gMsg As String
        Dim Ris As System.Windows.Forms.DialogResult
        gMsg = ""
        ' The confirmation text warns that printing creates the due-date schedule, the accounting
        ' entry and the warehouse movement.
        gMsg = gMsg & Traduci("La stampa del documento genererà scadenzario, movimento contabile e movimento di magazzino", GlobalLanguage.Italiano, True, True, False) & vbCrLf
        gMsg = gMsg & Traduci("Si vuole stampare ?", GlobalLanguage.Italiano, True, True, False) & vbCrLf

        Ris = ClsB_Base.GlobalF35.Wpf_MessageBox(gMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(256, MessageBoxResult), False, False)

        If Ris <> System.Windows.Forms.DialogResult.Yes Then
            Exit Function
        End If


        Dim WNumFatt As Long
        ' The number is captured before saving because a new document has number 0 until FSave
        ' assigns one, which is then read back below.
        WNumFatt = ClsObj.Numero

        ' The window and grid events are disabled for the save and print, and both are re-enabled
        ' on the failure path.
        Me.IsEnabled = False
        DataGridEvent_Enabled = False

        If FSave(False) Then
            If WNumFatt = 0 Then
                WNumFatt = ClsObj.Numero
            End If

            Me.Cursor = Cursors.Wait
            ClsObj.Stampa(GetModuloStampa(), False, False)
            Me.Cursor = Nothing
            ' The number fields are filled from ClsObj only when they still show 0, so a document
            ' that already had a number keeps what is displayed.
            If Conv(UC_NumDoc.TxtNumero.Text, VariantType.Integer, "") = 0 Then
                UC_NumDoc.TxtSerie.Text = Conv(ClsObj.Num_Es.Serie, VariantType.String, "")
                UC_NumDoc.TxtNumero.Text = Conv(ClsObj.Num_Es.Numero, VariantType.String, "")
                UC_NumDoc.TxtExt.Text = Conv(ClsObj.Num_Es.Ext, VariantType.String, "")
            End If
            CheckBoxStampata.IsChecked = True

            SuperRadioButtonStato.SelectedIndex = ClsObj.StatoFattura
            TxtCodiciMAV.Text = ClsObj.CodiciMAV

            ' KeyID takes the saved number so that CaricaControlli reloads the window from the
            ' stored record.
            Me.KeyID = WNumFatt

            CaricaControlli()
            Me.IsEnabled = True
            Risposta = True
        Else
            DataGridEvent_Enabled = True
            Me.IsEnabled = True
        End If

        Return Risposta
    End Function

    ''' <summary>
    ''' Returns the selected print layout text, or an empty string if reading the combo throws.
    ''' </summary>
    Private Function GetModuloStampa() As String
        Dim Risposta As String = ""

        Try
            Risposta = Conv(ComboModuloStampa.Text, VariantType.String, "")
        Catch ex As Exception

        End Try

        Return Risposta
    End Function

    Public Sub EliminaRecord()
        Dim ris As Integer

        AssociaControlliKey(GlobalIOMode.OP_CHECK)

        ' ClsObj is rebuilt from KeyID so that the deletion acts on the stored record rather than
        ' on unsaved edits in the window.
        ClsObj = New FatturaClienti(KeyID, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        ris = ClsObj.Elimina(KeyID, False, True, Nothing)

        ' A positive result from Elimina shows the object's errors and leaves the window open,
        ' while zero or less closes it with DialogResult True.
        If ris > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If

    End Sub

    Public Sub CodCliForFattChanged(ByVal Cod As String)

        ' Codes shorter than the configured minimum are ignored while the minimum is positive, so
        ' with a minimum of 3 the code "AB" changes nothing.
        If (LormeTo.Gea.GBL_MINCAR_ANAG > 0 And Cod.Length < LormeTo.Gea.GBL_MINCAR_ANAG) Then
            Exit Sub
        End If

        Dim WCliFor As LormeTo.AnagRead
        Dim WCF As LormeTo.Anag

        WCliFor = GetAnagRead(Cod)
        If Not WCliFor.Exist Then
            Exit Sub
        End If

        WCF = GetAnag(Cod)
        If WCF.Exist Then
            ' Notes come from the customer's foreign-invoice note when it is set, and from the
            ' global invoice note otherwise.
            If WCF.NOTEFATTURAESTERO <> "" Then
                TxtNote.Text = WCF.NOTEFATTURAESTERO
            Else
                TxtNote.Text = LormeTo.Gea.GBL_NOTEFATTURE
            End If

            UC_Documenti_DatiSped1.TxtPercConai.Text = Conv(WCF.PercConai, VariantType.String, "")

            CheckBoxSplitPayment.IsChecked = Conv(WCF.SplitPayment, VariantType.Boolean, "")

            CheckBoxIVAxCassa.IsChecked = WCF.HasIVAxCassa

        End If

    End Sub

    Private Sub ComboTipoFattura_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboTipoFattura.SelectionChanged
        Dim TipoFattura As String = ""
        Dim W_TF As LormeTo.TipoFatture
        Dim Scars As String
        Dim Nr As Integer
        Dim Ct As Integer

        Try
            ' If nothing is selected the exception is swallowed and TipoFattura stays empty, which
            ' is still passed to CambioTipoDocumento below.
            TipoFattura = (Conv(ComboTipoFattura.SelectedValue.Value, VariantType.String, ""))
            ' Only the first character of the type is compared, ignoring case, with the
            ' self-invoice prefix.
            If UCase(Mid(TipoFattura, 1, 1)) = UCase(GetGBL_TIPOFATTURA_PREFISSOAUTOFATTURA()) Then
                LabelTipoFattura.Text = "* AUTOFATTURA *"
            Else
                LabelTipoFattura.Text = "Tipo Documento"
            End If
        Catch ex As Exception

        End Try

        ClsObj.CambioTipoDocumento(TipoFattura)
        ' The shipping panel is hidden rather than collapsed, so it keeps its layout space.
        If ClsObj.MagazzinoDaMovimentare Then
            PanelDatiSped.Visibility = Windows.Visibility.Visible
        Else
            PanelDatiSped.Visibility = Windows.Visibility.Hidden
        End If

        UC_NumDoc.TxtSerie.Text = ClsObj.Num_Es.Serie

        If TipoFattura = GBL_TIPOFATTURA_RICEVUTAFISCALE_SEGUEFATTURA Then
            CheckBoxFatturata.Visibility = Windows.Visibility.Visible
        Else
            CheckBoxFatturata.Visibility = Windows.Visibility.Hidden
        End If


        ' The layout list always starts with a blank entry, followed by one entry per line of the
        ' type's ModuliAlternativi memo field.
        ComboModuloStampa.Items.Clear()

        ComboModuloStampa.Items.Add("")

        W_TF = GetTipoFat(TipoFattura)

        Scars = W_TF.ModuliAlternativi
        Nr = NRigheCampoMemo(Scars)
        For Ct = 1 To Nr
            Dim WSt As String
            WSt = Conv(RigaCampoMemo(Scars, Ct), VariantType.String, "")
            ComboModuloStampa.Items.Add(Conv(WSt, VariantType.String, ""))
        Next


    End Sub

    Private Sub TxtSpBolli_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TxtSpBolli.TextChanged
        ValorizzaTotaliFattura()
    End Sub
    Public Sub DatiFatt_SpeseChanged()
        ValorizzaTotaliFattura()
    End Sub

    Public Sub DatiFatt_PagamChanged()

        Dim R As Global_ContiCorrente
        Dim WPagam As Pagamento
        Dim iScad As Collection
        Dim Sc As Scadenze


        ' All payment-driven updates are skipped while PagamChanged_Enabled is False.
        If PagamChanged_Enabled Then
            R = CaricaBancaAppoggio(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Pagam, True), GetComboBox_Value(Me.ComboContoCorrente, True), True)

            ' When the bank record has no IBAN, it is derived from its ABI, CAB and account fields
            ' before being shown.
            If R.IBAN = "" Then
                R.GetIban_FromAbiCabCC()
            End If

            UC_Documenti_DatiFatt1.TxtBancaAppoggio.Text = Conv(R.Banca, VariantType.String, "")
            UC_Documenti_DatiFatt1.TxtBIC.Text = Conv(R.BIC, VariantType.String, "")
            UC_Documenti_DatiFatt1.TxtIBAN.Text = Conv(R.IBAN, VariantType.String, "")

            WPagam = GetPagam(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Pagam, True))

            ' Discount and collection charges overwrite the fields only when the payment defines a
            ' positive value, so a zero leaves whatever the user typed.
            If WPagam.ScontoCassa > 0 Then
                UC_Documenti_DatiFatt1.TxtScontoAgg.Text = Conv(WPagam.ScontoCassa, VariantType.String, "")
            End If

            If WPagam.SpIncasso > 0 Then
                UC_Documenti_DatiFatt1.TxtSpIncasso.Text = Conv(WPagam.SpIncasso, VariantType.String, "")
            End If

            iScad = New Collection
            ClearCollection(iScad)
            iScad = WPagam.CalcolaScadenze(10, Conv(UC_NumDoc.DateDataDoc.DateValue, VariantType.Date, ""), "", "", False)

            ' Each due date overwrites the previous one, so the field ends with the last date the
            ' collection yields.
            For Each Sc In iScad
                DateTimeDataLiqProvv.DateValue = Conv(Sc.DataScad, VariantType.Date, "")
            Next

            VisuaPanelCodiceMAV()
        End If

    End Sub

    Public Sub VisuaPanelCodiceMAV()
        Dim Payment As Pagamento
        Dim Modalita As String

        Payment = GetPagam(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Pagam, True))
        Modalita = Payment.Modalita

        ' The MAV panel is visible only for payment mode "MV".
        Select Case Modalita
            Case "MV"
                PanelCodiceMAV.Visibility = Windows.Visibility.Visible
            Case Else
                PanelCodiceMAV.Visibility = Windows.Visibility.Hidden
        End Select

    End Sub

    Private Sub BtnInsCodiceMAV_Click(sender As Object, e As RoutedEventArgs) Handles BtnInsCodiceMAV.Click
        DoEvents()
        ' Existing codes block a new assignment, because replacing them would require sending a
        ' new slip to the customer.
        If Conv(TxtCodiciMAV.Text, VariantType.String, "") <> "" Then
            Messaggio("Rimuovere il codice MAV attuale prima di assegnarne uno nuovo" & vbCrLf & "Se si riassegna il Codice MAV occorre inviare il nuovo Bollettino al cliente", "", True, False, False)
        Else
            AssegnaCodiciMav()
        End If
    End Sub

    Public Sub AssegnaCodiciMav()
        Dim Genera As Boolean = False
        Dim CodIn As String = Conv(TxtCodiciMAV.Text, VariantType.String, "")
        Dim CodOut As String = ""
        Dim Ris As Boolean
        Dim Ks As Integer
        Dim Sc As Scadenze
        Dim Cc As ContoCorrente
        Dim CodConto As String
        Dim IBAN As String
        Dim WScad As String

        ' Totals are recomputed first so that the instalment amounts reflect the current document.
        ValorizzaTotaliFattura()

        ' For "as agreed" payments the instalments are rebuilt from the typed due-date text and
        ' the amount to pay.
        If IsPagamentoComeConvenuto(UCase(ClsObj.Pagam)) Then
            WScad = UC_Documenti_DatiFatt1.TxtScadenze.Text
            ClsObj.CollScadenze = GeneraCollectionScadenze(ClsObj.Pagam, WScad, ClsObj.GetTotDaPagare, ClsObj.Num_Es.Data, ClsObj.CliForFat)
        End If

        CodConto = GetComboBox_Value(ComboContoCorrente, True)
        Cc = GetContoCorrente(CodConto)
        IBAN = Cc.CC.IBAN
        ' An IBAN whose length is not 27 characters stops the assignment before any code is
        ' generated.
        If Len(IBAN) <> 27 Then
            Messaggio("Selezionare Conto Corrente di accredito / IBAN non corretto", "", True, False, False)
            Exit Sub
        End If

        Ris = True
        Try
            Ks = 0
            ' CodIn is a semicolon-separated list: the Ks-th column of its first line is reused
            ' for the Ks-th instalment, and only missing codes for non-zero amounts are generated.
            For Each Sc In ClsObj.CollScadenze
                Dim iCod As String
                Ks += 1
                iCod = Conv(CampoMemoRigaColonna(CodIn, 1, Ks, ";"), VariantType.String, "")
                If iCod = "" Then
                    If Sc.ImpRata <> 0 Then
                        Dim MV As DistintaCBI = New DistintaCBI("MV")
                        iCod = MV.GeneraCodiceMav(IBAN, Sc.ImpRata, Sc.DataScad)
                        Genera = True
                    End If
                End If

                CodOut = CodOut & iCod & ";"
            Next

            ' The trailing semicolon is trimmed only when something was generated. With two
            ' instalments of 100 and 0 and no prior codes, CodOut becomes "X;;", which is trimmed
            ' to "X;".
            If Genera Then
                CodOut = Mid(CodOut, 1, Len(CodOut) - 1)
            End If

        Catch ex As Exception
            Dim PR As String = "SS"
            Genera = False
        End Try

        If Genera Then
            TxtCodiciMAV.Text = CodOut
            Messaggio("I codici MAV sono stati assegnati" & vbCrLf & "Da questo momento non è più possibile modificare l'importo del documento" & vbCrLf & "Se per qualsiasi ragione l'importo o il numero delle scadenze dovessero variare si devono assegnare nuovi codici MAV", "", True, False, False)
        End If
    End Sub

    Public Sub DatiFatt_CodCliforFatChanged(ByVal NewCod As String)
        If (LormeTo.Gea.GBL_MINCAR_ANAG > 0 And NewCod.Length < LormeTo.Gea.GBL_MINCAR_ANAG) Then
            Exit Sub
        End If

        ' The customer is pushed into ClsObj before its bank account is copied into the combo, and
        ' the payment data are then recalculated.
        ClsObj.CambioCliForFat(NewCod, True)
        Dim Cf As Anag
        Cf = GetAnag(NewCod)
        If Not Cf.EOF Then
            If PagamChanged_Enabled Then
                SetComboBox_Value(ComboContoCorrente, Conv(Cf.ContoCorrente, VariantType.String, ""))
            End If
        End If

        DatiFatt_PagamChanged()
    End Sub

    ''' <summary>
    ''' Passes the typed appearance, package count and weight to ClsObj, lets SetAspettoBeniFattura
    ''' recompute them from the rows, and writes the results back.
    ''' </summary>
    Public Sub CalcolaAspettoColliPeso()

        ClsObj.AspettoBeni = Conv(UC_Documenti_DatiSped1.TxtAspetto.Text, VariantType.String, "")
        ClsObj.NColli = Conv(UC_Documenti_DatiSped1.TxtColli.Text, VariantType.Single, "")
        ClsObj.Peso = Conv(UC_Documenti_DatiSped1.TxtPeso.Text, VariantType.Single, "")

        ClsObj.SetAspettoBeniFattura(ClsObj.FattureCliente_Righe)

        UC_Documenti_DatiSped1.TxtAspetto.Text = Conv(ClsObj.AspettoBeni, VariantType.String, "")
        UC_Documenti_DatiSped1.TxtColli.Text = Conv(ClsObj.NColli, VariantType.String, "")
        UC_Documenti_DatiSped1.TxtPeso.Text = Conv(ClsObj.Peso, VariantType.String, "")
    End Sub

    Public Sub VerificaSottoScorta()
        Dim M As Maga
        Dim iQ As Collection
        Dim FR As FattureCliente_Riga
        Dim Art As String
        Dim Var As String
        Dim Uni As String
        Dim TQ As GEA_Quantita
        Dim UMis As String

        ' Row quantities are summed per article and variant, then each total is checked against
        ' stock in the warehouse chosen in LinkTable_Magaz.
        Try
            iQ = New Collection
            ClearCollection(iQ)

            If GetGBL_SOTTOSCORTA() Then
                For Each FR In ClsObj.FattureCliente_Righe
                    Art = Conv(FR.Prodotto.Art, VariantType.String, "")
                    Var = Conv(FR.Prodotto.Var, VariantType.String, "")

                    If Art <> "" Then
                        ' The key is the article padded to 18 characters followed by the variant
                        ' padded to 4, which the second loop splits again with Mid at positions 1
                        ' and 19.
                        Uni = ConvSSFixedLength(FR.Prodotto.Art, 18, False) & ConvSSFixedLength(FR.Prodotto.Var, 4, False)
                        TQ = New GEA_Quantita
                        TQ = GEAQTA_SetQta(TQ, 0, "")
                        TQ.UnMis = Uni
                        Try
                            ' If the key is already present, the running total is taken out and
                            ' re-added after summing. Otherwise Item throws and TQ stays the fresh
                            ' zero quantity.
                            TQ = iQ.Item(Uni)
                            iQ.Remove(Uni)
                        Catch ex As Exception

                        End Try
                        ' The row quantity's UnMis is set to the same key before summing, so the
                        ' sum keeps that key in its UnMis.
                        FR.Prodotto.Qta.UnMis = Uni

                        TQ = GEAQTA_Somma(TQ, FR.Prodotto.Qta)

                        iQ.Add(TQ, Uni)
                    End If
                Next

                For Each TQ In iQ
                    UMis = Conv(Mid(TQ.UnMis, 1, 18), VariantType.String, "")
                    Uni = Conv(Mid(TQ.UnMis, 19, 4), VariantType.String, "")
                    M = New Maga(UMis, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    M.IsSottoScorta(TQ.Qta, TQ.Qta_TC, Uni, LinkTable_Magaz.TxtCod.Text, True, True)
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub


    Public Sub ValorizzaTotaliFattura()

        Try
            If ValorizzaTotaliFattura_Enabled Then
                LabelEstr_SetText(UC_MenuBar.LabelEstr, "Elaborazione in corso", True)
                Me.Cursor = Cursors.Wait

                AssociaControlli(GlobalIOMode.OP_CHECK, False, True)

                ' Grid events are suspended during Valorizza and then restored to their earlier
                ' value rather than forced on.
                Dim PPP As Boolean = Me.DataGridEvent_Enabled
                Me.DataGridEvent_Enabled = False

                ClsObj.Valorizza(True)
                Me.DataGridEvent_Enabled = PPP

                ' The taxable label includes exempt amounts, so a taxable total of 100 and an
                ' exempt total of 20 display as 120.00 in the current culture's n2 format.
                LabelTotImpon.Text = String.Format("{0:n2}", ClsObj.GetTotImpon + ClsObj.GetTotEsenz)
                LabelTotImpos.Text = String.Format("{0:n2}", ClsObj.GetTotImpos)
                LabelTotFat.Text = String.Format("{0:n2}", ClsObj.GetTotFat)

                TxtRitCassaProf.Text = String.Format("{0:n2}", ClsObj.RitCassaProf)
                TxtRitAcc.Text = String.Format("{0:n2}", ClsObj.RitAcc)

                LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
                Me.Cursor = Nothing

            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Sub Firma_Compilatore(sender As Object, e As EventArgs)
        ' Each signature handler stores the captured bytes, or Nothing when the dialog is
        ' cancelled.
        FirmaCompilatore = FirmaDocumento("Firma Compilatore")
    End Sub
    Public Sub Firma_Conducente(sender As Object, e As EventArgs)
        FirmaConducente = FirmaDocumento("Firma Conducente")
    End Sub
    Public Sub Firma_Destinatario(sender As Object, e As EventArgs)
        FirmaDestinatario = FirmaDocumento("Firma Destinatario")
    End Sub

    Public Function FirmaDocumento(Intestazione As String) As Byte()
        Dim Firma As Wpf_Signature
        Firma = New Wpf_Signature(Intestazione, 20000)
        Firma.Topmost = True
        Dim Risp As Boolean
        Dim Risposta() As Byte

        ' A dialog closed without a result counts as False, so Nothing is returned.
        Risp = Firma.ShowDialog().GetValueOrDefault()

        If Risp Then
            Risposta = Firma.GetSign
            Return Risposta
        Else
            Return Nothing
        End If
    End Function


    Public Sub StampaDiProva()

        ' A numbered document prints directly, while an unnumbered one is saved first. Both paths
        ' print with the same arguments used when write permission is missing, and only after a
        ' print type is chosen.
        If ClsObj.Num_Es.Numero <> 0 Then
            If ClsObj.Print_WPF_SelectPrintType Then
                Me.Cursor = Cursors.Wait
                ClsObj.Stampa(GetModuloStampa(), True, False)
                Me.Cursor = Nothing
            End If
        Else
            If FSave(False) Then
                If ClsObj.Print_WPF_SelectPrintType Then
                    Me.Cursor = Cursors.Wait
                    ClsObj.Stampa(GetModuloStampa(), True, False)
                    Me.Cursor = Nothing
                End If
            End If
        End If

    End Sub


End Class
