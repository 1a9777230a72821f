' Import and document-derivation commands of the invoice window, all working on the shared ClsObj
' invoice object and the window's KeyID. Most commands follow one order: check preconditions, ask
' for confirmation, call FSave(False) and continue only when it returns True, re-read
' ClsObj.Numero if it was 0 before saving, do the work, then assign KeyID and call
' CaricaControlli. The XLSX import instead adds rows straight to ClsObj.FattureCliente_Righe and
' ends by refreshing the list view and the totals. The DDT and offsetting-invoice imports open a
' SelectDocument_WPF picker and apply the chosen documents through a separate FatturaClienti
' instance loaded by number, which they save themselves.
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports IxleTro
Imports LormeTo
Imports GarroNor

Partial Public Class InvoiceWindow
    Inherits Window

    Sub ImportaRigheDaXLSPersonalizzato()

        Dim s As String

        ' The import is refused unless the upper-cased company name contains the fixed string;
        ' every check before the Try exits before the wait cursor is set, so none of them needs to
        ' restore it.
        If InStr(UCase(COMPANY_NAME), "RENRITIA") <= 0 Then
            Messaggio("Operazione non consentita", "", True, False, False)
            Exit Sub
        End If

        ' The billing customer code is required here, and it is written into ClsObj.CliForFat for
        ' every imported row so the price list lookup uses it.
        s = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
        If s = "" Then
            Messaggio("Inserire il cliente prima di procedere", "", True, False, False)
            Exit Sub
        End If

        Dim Path As String = GlobForm.OpenDialog(APPLICATION_PATH & "\ordine.XLSX", "File da importare", GlobalFileType.All)
        If Path = "" Then Exit Sub
        If IO.IOExist(Path) = False Then
            Messaggio("File non trovato", "", True, False, False)
            Exit Sub
        End If

        If UCase(IO.IOFileProperty_Extension(Path)) <> "XLSX" Then
            Messaggio("File non valido per questa operazione", "", True, False, False)
            Exit Sub
        End If

        Try

            Dim Lot As String = ""
            ' An empty lot is allowed; the lot is written onto each row only when something was
            ' entered.
            Lot = GlobalF35.Wpf_InputBox("Inserire il lotto di produzione", "", "", False)

            Me.Cursor = Cursors.Wait

            Dim NumColli As Single = 0
            Dim TotCasse As Integer = 0

            Dim PathTemp As String = Path
            Dim XLS As New MsOffice_OOXML(PathTemp, False)

            Dim r As Integer = 0
            Dim RigheNonImportate As String = ""
            Do

                Try

                    r += 1

                    Dim Art As String = Conv(XLS.Excel_GetCellValue(r, 1, "", VariantType.Empty), VariantType.String, "")

                    ' A blank article ends the scan only after row 10, so blank or header rows
                    ' among the first ten are skipped and the loop goes on; for example a blank
                    ' row 5 continues, a blank row 11 stops.
                    If Art = "" And r > 10 Then Exit Do

                    Dim Qta As Integer = Conv(XLS.Excel_GetCellValue(r, 3, "", VariantType.Empty), VariantType.Integer, "")
                    Dim QtaKG As Double = Arrotonda(Conv(XLS.Excel_GetCellValue(r, 4, "", VariantType.Empty), VariantType.Double, ""))

                    ' Row 3 is also a summary row: its column 3 becomes the package count and its
                    ' column 4, converted to Integer, becomes the crate count; it is still
                    ' imported as a line too when it has an article and a positive quantity.
                    If r = 3 Then
                        NumColli = Qta
                        TotCasse = QtaKG
                    End If

                    If Art <> "" And Qta > 0 Then

                        ' k is the one-based position after the last existing row, passed to the
                        ' Add call below as the index of the new row.
                        Dim k As Integer = ClsObj.FattureCliente_Righe.Count + 1

                        ' The current row is reset to defaults before filling, so no values carry
                        ' over from the previous imported row.
                        ClsObj.FattureCliente_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.FattureCliente_Riga_Current)

                        ClsObj.FattureCliente_Riga_Current.Prodotto.Art = Art

                        Dim ArtCls As New Maga(Art, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                        ClsObj.FattureCliente_Riga_Current.Prodotto.DescrArt = ArtCls.Descri
                        ClsObj.FattureCliente_Riga_Current.Prodotto.Qta.UnMis = ArtCls.UnMis1
                        ClsObj.FattureCliente_Riga_Current.Prodotto.Iva.PercIVA = ArtCls.IVA
                        If Qta > 0 Then
                            ClsObj.FattureCliente_Riga_Current.Prodotto.Note = "n." & Qta & " colli"
                        End If

                        ' Column 4 holds the quantity; when it is zero the column 3 count is used
                        ' instead, e.g. Qta 5 and QtaKG 0 gives quantity 5, while QtaKG 12.5 gives
                        ' 12.5.
                        If QtaKG = 0 Then QtaKG = Qta
                        ClsObj.FattureCliente_Riga_Current.Prodotto.Qta.Qta = QtaKG
                        ClsObj.FattureCliente_Riga_Current.Prodotto.Qta.Qta_TC = QtaKG

                        ClsObj.CliForFat = Conv(s, VariantType.String, "")
                        ClsObj.Valuta = Gea.GetGBL_EURO

                        ' The price list is read after customer and currency are set on ClsObj,
                        ' with the quantity passed as Single.
                        Dim Lis As GEA_Prezzi = ClsObj.LeggiListinoCompleto(Conv(Art, VariantType.String, ""), "", Conv(QtaKG, VariantType.Single, ""), Nothing)
                        ClsObj.FattureCliente_Riga_Current.Prodotto.Pre = Lis

                        If Lot <> "" Then ClsObj.FattureCliente_Riga_Current.Prodotto.Lotto = Lot

                        ' The collection returned by the Add call replaces FattureCliente_Righe,
                        ' so k and later counts see the new row.
                        ClsObj.FattureCliente_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Add, k, ClsObj.FattureCliente_Righe, ClsObj.FattureCliente_Riga_Current)

                    End If

                Catch ex As Exception
                    ' A failing row is recorded as its number plus the exception message and the
                    ' loop moves on to the next row rather than aborting the import.
                    RigheNonImportate &= " " & Conv(r, VariantType.String, "") & " (" & ex.Message & ")"
                End Try

            Loop

            ' Failed rows are reported together in one message after the whole sheet has been
            ' read.
            If RigheNonImportate <> "" Then Messaggio("Righe non importate:" & RigheNonImportate, "", True, False, False)

            ' The package count is always written to the document and the shipping box, even when
            ' row 3 gave 0; the goods description is set only for a positive crate count.
            ClsObj.NColli = Conv(NumColli, VariantType.Single, "")
            UC_Documenti_DatiSped1.TxtColli.Text = Conv(ClsObj.NColli, VariantType.String, "")

            If TotCasse > 0 Then
                ClsObj.AspettoBeni = "n." & Conv(TotCasse, VariantType.String, "") & " casse"
                UC_Documenti_DatiSped1.TxtAspetto.Text = Conv(ClsObj.AspettoBeni, VariantType.String, "")
            End If

            XLS.Close(False)

        Catch ex As Exception
            Messaggio(ex.Message, "", True, False, False)
        End Try

        ' Refresh, totals and cursor reset run whether the import succeeded or the outer Catch
        ' reported an error.
        ClsObj.RefreshListView_Righe(True, True, False)

        ValorizzaTotaliFattura()

        Me.Cursor = Nothing

    End Sub

    Sub DuplicaDocumento()

        Dim s As String = ""

        s &= Traduci("Questo comando crea una copia del documento corrente. Procedere alla duplicazione ?", GlobalLanguage.Current, True, True, False) & vbCrLf

        ' The dialog defaults to the second button, so pressing Enter declines.
        If GlobalF35.Wpf_MessageBox(s, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then

            If FSave(False) = True Then
                ' KeyID takes the value returned by CreaNuovoDocumento(False, False) before
                ' CaricaControlli is called; CreaNotaDiCredito makes the same call with True as
                ' second argument.
                KeyID = ClsObj.CreaNuovoDocumento(False, False)
                CaricaControlli()
            End If

        End If

    End Sub

    Sub RicaricaPrezzo(sender As Object, e As EventArgs)

        ' The number is read before saving; when it was 0 it is read again after FSave succeeds,
        ' and that number is assigned to KeyID.
        Dim Num As Long = ClsObj.Numero

        Dim PercRicarca As Single = Conv(GlobalF35.Wpf_InputBox("Inserire la percentuale di ricarica", "Ricarica Prezzi", "", False), VariantType.Single, "")
        ' A zero percentage ends the command before anything is saved or the cursor changes.
        If PercRicarca = 0 Then Exit Sub

        Me.Cursor = Cursors.Wait

        If FSave(False) = True Then
            If Num = 0 Then Num = ClsObj.Numero
            ' Prices are recharged only after a successful FSave, and the document is saved again
            ' right after so the new prices are stored before the window is reloaded.
            ClsObj.RicaricaPrezzi(PercRicarca, False)
            ClsObj.Salva(True, Nothing, Nothing, 0, True, 0, True)
            KeyID = CStr(Num)
            CaricaControlli()
        End If

        ' The cursor is restored whether or not FSave succeeded.
        Me.Cursor = Nothing

    End Sub

    Sub CreaNotaDiCredito(sender As Object, e As EventArgs)

        Dim s As String = ""

        s &= Traduci("Questo comando crea la nota di credito per la fattura visualizzata", GlobalLanguage.Current, True, True, False) & vbCrLf
        s &= Traduci("Si vuole procedere ?", GlobalLanguage.Current, True, True, False) & vbCrLf

        If GlobalF35.Wpf_MessageBox(s, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then

            If FSave(False) = True Then
                Me.Cursor = Cursors.Wait
                KeyID = ClsObj.CreaNuovoDocumento(False, True)
                CaricaControlli()
                Me.Cursor = Nothing
            End If

        End If

    End Sub

    Sub InserRighe(sender As Object, e As EventArgs)

        ' Unlike the XLSX import, which checks the billing customer, this checks the destination
        ' customer code.
        If UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod.Text = "" Then
            GlobalF35.Wpf_MessageBox("Indicare il Cliente", "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Exit Sub
        End If

        Dim Kid As Long = ClsObj.Numero

        If FSave(False) = False Then Exit Sub
        If Kid = 0 Then Kid = ClsObj.Numero

        ' The window is dimmed while the modal line entry dialog is open and restored once
        ' ShowDialog returns, however it was closed.
        Opacity = 0.5
        Dim FrmRighe As New DocumentLineEntryWindow
        FrmRighe.Owner = Me
        FrmRighe.TipoDoc = GEA_TipoDocumento.FatturaClienti
        FrmRighe.Numero = Kid
        FrmRighe.CliFor = ClsObj.CliForFat
        FrmRighe.Valuta = ClsObj.Valuta
        FrmRighe.ShowDialog()
        Opacity = 1

        ' The window is reloaded on the saved number after the dialog closes, whatever happened
        ' inside it.
        KeyID = CStr(Kid)
        CaricaControlli()

    End Sub
    ''' <summary>
    ''' The three wrappers select the mode: (False, False) full import, (True, False) reference
    ''' only, (True, True) reference with articles merged into one row each.
    ''' </summary>
    Sub ImportaDDT1()
        ImportaDDT(False, False)
    End Sub
    Sub ImportaDDT2()
        ImportaDDT(True, False)
    End Sub
    Sub ImportaDDT3()
        ImportaDDT(True, True)
    End Sub
    Sub ImportaDDT(SoloRiferimento As Boolean, RiferECompattazione As Boolean)
        ' The premium check and the document date check run before any customer check or prompt.
        If GeaPRM.IsPremiumVersion(False, True, "FATT01.ImportaDDT") = False Then Exit Sub
        If GeaPRM.IsValidDateDoc(Conv(ClsObj.Num_Es.Data, VariantType.Date, "")) = False Then Exit Sub

        If UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod.Text = "" Then
            Messaggio("Indicare il Cliente se si vuole utilizzare questa funzione", "", True, False, False)
            Exit Sub
        End If

        Dim s As String = ""

        ' Only the message text depends on the flags here; with SoloRiferimento False the
        ' compaction flag does not change the text.
        If SoloRiferimento = True Then
            If RiferECompattazione = True Then
                s &= Traduci("Saranno importati i riferimenti ai DDT selezionati inserendo ogni articoli su una sola riga con il totale delle quantità presente nei diversi DDT", GlobalLanguage.Current, True, True, False) & vbCrLf
            Else
                s &= Traduci("Sarà inserito il riferimento a DDT senza importare l'elenco degli articoli", GlobalLanguage.Current, True, True, False) & vbCrLf
            End If
        Else
            s &= Traduci("Per creare la fatturazione di più DDT si consiglia di usare la funzione 'Genera Fatture'", GlobalLanguage.Current, True, True, False) & vbCrLf
            s &= Traduci("Saranno importati solo i DDT selezionati", GlobalLanguage.Current, True, True, False) & vbCrLf
        End If

        s &= Traduci("Considererà fatturati i DDT selezionati anche se non si procederà all'inoltro della fattura", GlobalLanguage.Current, True, True, False) & vbCrLf & vbCrLf

        s &= Traduci("Si vogliono importare i DDT ?", GlobalLanguage.Current, True, True, False) & vbCrLf

        ' Any answer other than Yes cancels before saving.
        If GlobalF35.Wpf_MessageBox(s, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False) <> Forms.DialogResult.Yes Then Exit Sub

        Dim Kid As Long = ClsObj.Numero

        If FSave(False) = True Then
            If Kid = 0 Then Kid = ClsObj.Numero
            KeyID = Kid

            Me.Cursor = Cursors.Wait

            Opacity = 0.5

            Dim SearchDDT As New SelectDocument_WPF
            SearchDDT.TipoDocumento = GEA_TipoDocumento.DDTClienti
            SearchDDT.TipoDocumentoModalita = "FATTURA"
            SearchDDT.InputCodCli = ClsObj.CliForDest
            ' The picker lists customer DDTs in "FATTURA" mode for the destination customer; a
            ' cancelled dialog or an empty selection skips straight to restoring the window.
            If SearchDDT.ShowDialog = True Then

                If SearchDDT.OutputSelected.Count > 0 Then

                    ' The DDTs are added through this separate instance loaded by the saved
                    ' number, and its Salva stores them, not ClsObj.
                    Dim FatturaCle As New FatturaClienti(Kid, True, Nothing, Nothing, False, Nothing, Nothing, Nothing)

                    Dim VectIndexDetailSel As New Collection
                    ClearCollection(VectIndexDetailSel)

                    'Scorre sui records selezionati
                    For Each IndexMaster As Integer In SearchDDT.OutputSelected

                        Dim DDTcle As New DDTClienti(IndexMaster, True, Nothing, Nothing, Nothing, Nothing)
                        If DDTcle.Exist = True Then

                            Dim TxtLog As String = "DDT n." & Conv(DDTcle.Num_Es.Numero, VariantType.String, "") & " del " & Conv(DDTcle.Num_Es.Data, VariantType.String, "") & " : "
                            Dim DDTAggiunto As Boolean = False

                            ' A DDT dated after the invoice, or with a payment code different from
                            ' the invoice's, is reported and skipped, and the loop continues with
                            ' the next selected DDT.
                            If DDTcle.Num_Es.Data > Conv(ClsObj.Num_Es.Data, VariantType.Date, "") Then
                                Messaggio(TxtLog & "La data del DDT non può essere maggiore della data della fattura", False, True, False, False)
                            ElseIf DDTcle.Pagam <> Conv(ClsObj.Pagam, VariantType.String, "") Then
                                Messaggio(TxtLog & "Il pagamento del DDT è diverso da quello della fattura", False, True, False, False)
                            Else
                                FatturaCle.AggiungiDDT(DDTcle, SoloRiferimento)
                                DDTAggiunto = True
                            End If

                            ' For compaction, the lines of each added DDT are
                            ' collected.
                            If RiferECompattazione = True AndAlso DDTAggiunto = True Then
                                For Each DDTriga As DDTCliente_Riga In DDTcle.DDTCliente_Righe
                                    VectIndexDetailSel.Add(DDTriga)
                                Next
                            End If

                        End If

                    Next

                    ' Compaction gets every collected line in one call after the loop; if no DDT
                    ' was accepted the collection is empty.
                    If RiferECompattazione = True Then
                        FatturaCle.CompattazioneArticoli(VectIndexDetailSel)
                    End If

                    FatturaCle.SetRiferimentoOrdineAcquisto()

                    FatturaCle.Salva(True, Nothing, Nothing, 0, True, 0, True)

                End If

            End If

            ' Opacity and cursor are restored whether the picker was confirmed or cancelled.
            Opacity = 1
            Me.Cursor = Nothing

            KeyID = Kid
            CaricaControlli()
        End If

        ' The under-stock check runs even when FSave failed and nothing was imported.
        VerificaSottoScorta()

    End Sub

    Sub ImportaFattureDaCompensare()

        If GeaPRM.IsPremiumVersion(False, True, "FATT01.ImportaFattDaComp") = False Then Exit Sub
        If GeaPRM.IsValidDateDoc(Conv(ClsObj.Num_Es.Data, VariantType.Date, "")) = False Then Exit Sub

        If UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod.Text = "" Then
            Messaggio("Inserire il cliente/fornitore", "", True, False, False)
            Exit Sub
        End If

        ' The currency is read from the combo on screen, not from ClsObj, and must equal the euro
        ' code.
        Dim CodDiv As String = Conv(Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True), VariantType.String, "")
        If CodDiv <> Gea.GetGBL_EURO Then
            Messaggio("Funzione non disponibile : il documento deve essere in EURO", "", True, False, False)
            Exit Sub
        End If

        ' The document must be marked printed and have no advance or offset amount yet; otherwise
        ' the command stops before the prompt.
        If CheckBoxStampata.IsChecked = False Then
            Messaggio("Funzione non disponibile : il documento deve essere prima stampato", "", True, False, False)
            Exit Sub
        End If

        If Conv(UC_Documenti_DatiFatt1.TxtAnticipoPagato.Text, VariantType.Long, "") > 0 Then
            Messaggio("Anticipo/Compensazione già assegnata : prima di procedere occorre azzerare il valore della cella 'Anticipo Pagato o Compensazione'", "", True, False, False)
            Exit Sub
        End If

        Dim s As String = ""

        s &= Traduci("Importa le fatture di segno opposto con pagamento 'A COMPENSAZIONE' e genera movimento contabile di giroconto tra il conto cliente e quello fornitore", GlobalLanguage.Current, True, True, False) & vbCrLf & vbCrLf
        s &= Traduci("Si vogliono importare le fatture da compensare ?", GlobalLanguage.Current, True, True, False) & vbCrLf

        If GlobalF35.Wpf_MessageBox(s, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False) <> Forms.DialogResult.Yes Then Exit Sub

        Dim Kid As Long = ClsObj.Numero
        If FSave(False) = False Then Exit Sub
        If Kid = 0 Then Kid = ClsObj.Numero
        KeyID = Kid

        Me.Cursor = Cursors.Wait
        Opacity = 0.5

        Dim SearchDDT As New SelectDocument_WPF
        SearchDDT.TipoDocumento = GEA_TipoDocumento.FatturaClienti
        SearchDDT.TipoDocumentoModalita = "DACOMPENSARE"
        SearchDDT.InputCodCli = ClsObj.CliForDest
        ' The picker gets the current invoice total as the maximum amount, in "DACOMPENSARE" mode
        ' for the destination customer.
        SearchDDT.InputImportoMax = ClsObj.GetTotFat
        If SearchDDT.ShowDialog = True Then

            If SearchDDT.OutputSelected.Count > 0 Then

                Dim FatturaCle As New FatturaClienti(Kid, True, Nothing, Nothing, False, Nothing, Nothing, Nothing)

                Dim s2 As String = "Compensazione Fatture:" & vbCrLf
                Dim TotComp As Double = 0

                For Each IndexMaster As Integer In SearchDDT.OutputSelected

                    ' Each selected index is loaded as a FatturaFornitore; indexes whose invoice
                    ' does not exist are skipped and add nothing to the total.
                    Dim FatturaF As New FatturaFornitore(IndexMaster, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)

                    If FatturaF.Exist = True Then

                        s2 &= Gea.ConvertiNumDocToDesc(FatturaF.Num_Es) & "-" & Conv(FatturaF.AnticipoPagato, VariantType.String, "") & " " & Conv(FatturaF.Valuta, VariantType.String, "") & vbCrLf
                        ' The offset total is the sum of the selected invoices' AnticipoPagato,
                        ' e.g. 100 and 50 give 150, and the summary text ends with "Totale : 150".
                        TotComp += Conv(FatturaF.AnticipoPagato, VariantType.Double, "")

                        ' Each supplier invoice gets a payment note naming this invoice's number
                        ' and is saved inside the loop, one by one.
                        FatturaF.PagamConv = "Compensata con Fatt.N." & Gea.ConvertiNumDocToDesc(FatturaCle.Num_Es)

                        FatturaF.Salva(True, Nothing, Nothing, 0, False)

                    End If

                Next

                ' The total becomes this invoice's advance paid and the accumulated summary its
                ' payment note; the invoice is saved before the account transfer for the same
                ' total is generated.
                FatturaCle.AnticipoPagato = TotComp

                s2 &= "Totale : " & Conv(TotComp, VariantType.String, "")

                FatturaCle.PagamConv = s2

                FatturaCle.Salva(True, Nothing, Nothing, 0, True, 0, True)

                FatturaCle.GirocontoCliForPerCompensazioni(TotComp)

            End If

        End If

        ' The window is restored and reloaded on the saved number whether the picker was confirmed
        ' or cancelled.
        Opacity = 1
        Me.Cursor = Nothing

        KeyID = Kid
        CaricaControlli()

    End Sub

    Sub ImportaPreventivi()
        fImportaOrdini(True)
    End Sub

    Sub ImportaOrdini()
        fImportaOrdini()
    End Sub

    ''' <summary>
    ''' Preventivi switches the picker from customer orders to customer quotes; both go through
    ''' ClsObj.ImportaOrdini, and no customer code is required before the picker opens.
    ''' </summary>
    Sub fImportaOrdini(Optional Preventivi As Boolean = False)

        If GeaPRM.IsPremiumVersion(False, True, "FATT01.fImportaOrdini") = False Then Exit Sub
        If GeaPRM.IsValidDateDoc(Conv(ClsObj.Num_Es.Data, VariantType.Date, "")) = False Then Exit Sub

        Dim Kid As Long = ClsObj.Numero
        If FSave(False) = False Then Exit Sub
        If Kid = 0 Then Kid = ClsObj.Numero
        KeyID = Kid

        'Modifica Visualizzazione
        Opacity = 0.5

        Dim SearchDDT As New SelectDocument_WPF
        SearchDDT.TipoDocumento = GEA_TipoDocumento.OrdineClienti
        If Preventivi = True Then
            SearchDDT.TipoDocumento = GEA_TipoDocumento.PreventivoClienti
        End If
        SearchDDT.InputCodCli = ClsObj.CliForDest
        If SearchDDT.ShowDialog = True Then

            ' The wait cursor is set only after the picker is confirmed, and it is reset before
            ' the window is restored.
            Me.Cursor = Cursors.Wait

            ClsObj.ImportaOrdini(SearchDDT.OutputSelected)

            ' Warnings collected by ClsObj.ImportaOrdini are shown as one message only when the
            ' text is not empty.
            If ClsObj.ImportazioneOrdini_Warning <> "" Then Messaggio(ClsObj.ImportazioneOrdini_Warning, "", True, False, False)

            Me.Cursor = Nothing

        End If

        'Modifica Visualizzazione
        Opacity = 1

        KeyID = Kid
        CaricaControlli()

        VerificaSottoScorta()

    End Sub

End Class
