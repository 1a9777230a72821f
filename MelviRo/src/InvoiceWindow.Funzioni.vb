' Adds document-level commands to the invoice window, all working on the document object ClsObj
' and the row list UC_ListWiewRighe. Several commands (order import, professional fund rows,
' advance movement, assembly, bill-of-materials explosion) share one sequence: guard checks, a
' Yes/No confirmation, FSave(False), the operation on ClsObj, then KeyID set to the saved document
' number and CaricaControlli to reload the form. The row tools (stock value, bill of materials,
' process cycle) depend on EvArt_Valorizza, which fills the shared fields _articleCode,
' wMA_DescrArt and _articleQuantity from the selected row before any window is opened.
' DataGridEvent_Enabled is switched off around some saves and switched back on afterwards.
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports LormeTo
Imports GarroNor

Partial Public Class InvoiceWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Merges the rows of open customer orders into this document, then reloads it. Either GeaPRM
    ''' check returning False ends the command silently, before any question is asked.
    ''' </summary>
    Public Sub ImportaOrdiniCompleti()
        If GeaPRM.IsPremiumVersion(False, True, "FATT01.ImportaOrdiniCompleti") = False Then Exit Sub
        If GeaPRM.IsValidDateDoc(Conv(ClsObj.Num_Es.Data, VariantType.Date, "")) = False Then Exit Sub

        Dim Msg As String
        Msg = ""
        Msg &= Traduci("Attenzione !!", GlobalLanguage.Auto, True, True, False) & " " & Traduci("Questa funzione è pensata per creare prevalentemente una riga per ogni ordine importato.", GlobalLanguage.Auto, True, True, False) & vbNewLine
        Msg &= vbNewLine
        Msg &= Traduci("Importa tutte le righe presenti in un ordine cliente ancora da evadere ACCORPANDOLE con lo scopo di incorporare i costi di tutti i componenti riportati nell'ordine facenti parte di un unico prodotto", GlobalLanguage.Auto, True, True, False) & vbNewLine
        Msg &= Traduci("Se non diversamente specificato tutte le righe presenti in un blocco saranno accorpate acquisendo codice e descrizione della prima riga e sommando tutti i prezzi delle righe del blocco", GlobalLanguage.Auto, True, True, False) & vbNewLine
        Msg &= Traduci("Sono previste funzioni di accorpamento delle righe come indicato sulle schede articolo", GlobalLanguage.Auto, True, True, False) & vbNewLine
        Msg &= Traduci("Al termine dell'operazione l'ordine risulterà evaso", GlobalLanguage.Auto, True, True, False) & vbNewLine
        Msg &= vbNewLine
        Msg &= Traduci("Si vuole procedere ?", GlobalLanguage.Auto, True, True, False) & vbNewLine
        ' Button2 is the default button, so pressing Enter answers No and nothing is saved or
        ' imported.
        If Wpf_MessageBox(Msg, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then
            ' The number is read before saving because a new document has Numero 0; in that case
            ' the number present after FSave is used, so the reload in CaricaControlli targets the
            ' saved document.
            Dim oldNum As Long = ClsObj.Numero
            If FSave(False) Then
                If oldNum = 0 Then oldNum = ClsObj.Numero
                KeyID = oldNum
                Me.Cursor = Cursors.Wait

                ClsObj.ImportaOrdiniClientiCompleti()
                ' The import reports problems through ImportazioneOrdini_Warning instead of
                ' failing, so the message appears only when that text is not empty.
                If ClsObj.ImportazioneOrdini_Warning <> "" Then
                    Messaggio(ClsObj.ImportazioneOrdini_Warning, "", True, False, False)
                End If
                ' KeyID is assigned again after the import so that CaricaControlli reloads this
                ' same document whatever the import did to it.
                KeyID = oldNum
                CaricaControlli()
                Me.Cursor = Nothing
                ' VerificaSottoScorta runs after the reload and the cursor reset, so it works on
                ' the refreshed data.
                VerificaSottoScorta()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts the professional fund contribution and withholding rows, following the same save,
    ''' import and reload sequence as ImportaOrdiniCompleti. It stops first if the fund description
    ''' setting is empty.
    ''' </summary>
    Public Sub ImportaCassaProf()
        If GeaPRM.IsPremiumVersion(False, True, "FATT01.ImportaCassaProf") = False Then Exit Sub
        If GeaPRM.IsValidDateDoc(Conv(ClsObj.Num_Es.Data, VariantType.Date, "")) = False Then Exit Sub
        If Gea.GetGBL_CASSAPROF_DESCRI() = "" Then
            Messaggio("Inserire la Cassa nelle Impostazioni", "", True, False, False)
            Exit Sub
        End If
        Dim Msg As String
        Msg = ""
        Msg &= Traduci("Saranno inserite le righe dei contributi e delle ritenute delle Casse Professionali", GlobalLanguage.Auto, True, True, False) & vbNewLine
        Msg &= vbNewLine
        Msg &= Traduci("Si vuole procedere ?", GlobalLanguage.Auto, True, True, False) & vbNewLine
        If Wpf_MessageBox(Msg, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then
            Dim oldNum As Long = ClsObj.Numero
            If FSave(False) Then
                If oldNum = 0 Then oldNum = ClsObj.Numero
                KeyID = oldNum
                Me.Cursor = Cursors.Wait

                ClsObj.ImportaRigheCasseProf()
                KeyID = oldNum
                CaricaControlli()
                Me.Cursor = Nothing
                VerificaSottoScorta()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates an accounting payment movement for the advance typed in the billing data, then opens
    ''' it. The document must already have a number, and a zero amount stops the command.
    ''' </summary>
    Public Sub CreaMovcAnticipo(sender As Object, e As System.EventArgs)
        If ClsObj.Num_Es.Numero = 0 Then
            Messaggio("Prima di procedere occorre stampare il documento", "", True, False, False)
            Exit Sub
        End If

        Dim Importo As Double = Conv(UC_Documenti_DatiFatt1.TxtAnticipoPagato.Text, VariantType.Double, "")
        If Conv(Importo, VariantType.Double, "") = 0 Then
            Messaggio("Inserire l'importo pagato", "", True, False, False)
            Exit Sub
        End If

        Dim Divisa As String = Conv(ClsB_Base.Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True), VariantType.String, "")
        ' An amount in a currency other than the one returned by GetGBL_EURO is divided by that
        ' currency's exchange rate and rounded. Example: 110 with Cambio 1.1 gives 100.
        If Divisa <> Gea.GetGBL_EURO() Then
            Dim h As Valuta = Gea.GetValuta(Divisa)
            Importo = Arrotonda(Importo / h.Cambio, Gea.GBL_ARROTONDAMENTO_EURO, False)
        End If

        Dim Msg As String = ""
        Msg = ""
        Msg &= Traduci("Sarà creato un movimento contabile di anticipo", GlobalLanguage.Auto, True, True, False) & vbNewLine
        Msg &= Traduci("Si vuole procedere ?", GlobalLanguage.Auto, True, True, False) & vbNewLine
        ' Unlike the import commands, this question passes MessageBoxResult.None as the default
        ' button.
        If Wpf_MessageBox(Msg, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False) = Forms.DialogResult.Yes Then
            Dim OldNum As Long = ClsObj.Numero
            If FSave(False) Then
                If OldNum = 0 Then OldNum = ClsObj.Numero

                ' Serie and Numero are joined with no separator, so Serie "A" and number 15 give
                ' "A15" in the description.
                Dim Causale As String = "Anticipo su Fattura n." + Conv(ClsObj.Num_Es.Serie, VariantType.String, "") + Conv(ClsObj.Num_Es.Numero, VariantType.String, "") + " del " + Conv(ClsObj.Num_Es.Data, VariantType.String, "")
                Dim NewID As Long = Gea.Contabilita_CreaMovC_Pagamento(ClsObj.CliForFat,
                                                                       ClsObj.Num_Es.Data,
                                                                       Importo,
                                                                       Causale,
                                                                       ClsObj.ContoCorrente,
                                                                       DirectCast(ClsObj, Documenti).Num_Es,
                                                                       False)
                ' A returned ID of 0 is treated as "no movement created"; any other value is
                ' opened in the movement form.
                If NewID = 0 Then
                    Messaggio("Il movimento non è stato generato", "", True, False, False)
                Else
                    ALRINO.FormGestioneMovCont(NewID)
                End If

                ' The document is reloaded even when no movement was created. VerificaSottoScorta
                ' is not called here.
                KeyID = OldNum
                CaricaControlli()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates a first-level assembly warehouse movement for the document's articles that have a
    ''' bill of materials, then opens it. A returned ID of 0 is reported as "no article has a bill
    ''' of materials".
    ''' </summary>
    Public Sub Assemblaggio(sender As Object, e As System.EventArgs)
        If ClsObj.Num_Es.Numero = 0 Then
            Messaggio("Prima di procedere occorre stampare il documento", "", True, False, False)
            Exit Sub
        End If

        Dim Msg As String = ""
        Msg &= Traduci("Sarà creato un movimento di Assemblaggio al Primo Livello di tutti gli articoli compresi nel documento che hanno distinta base.", GlobalLanguage.Auto, True, True, False) & vbNewLine
        Msg &= Traduci("Si vuole procedere ?", GlobalLanguage.Auto, True, True, False) & vbNewLine
        If Wpf_MessageBox(Msg, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False) = Forms.DialogResult.Yes Then
            Dim OldNum As Long = ClsObj.Numero
            If FSave(False) Then
                If OldNum = 0 Then OldNum = ClsObj.Numero

                Dim NewID As Long = ClsObj.CreaAssemblaggioLivello1()
                If NewID = 0 Then
                    Messaggio("Nessun Articolo possiede Distinta Base", "", True, False, False)
                Else
                    ALRINO.FormGestioneMovMag(NewID)
                End If

                KeyID = OldNum
                CaricaControlli()
            End If
        End If

    End Sub

    ''' <summary>
    ''' EvEliminaLotti, EvInserisciLotti and EvInserisciLottiProgr differ only in the mode code they
    ''' pass to evGestioneLotti.
    ''' </summary>
    Public Sub EvEliminaLotti(sender As Object, e As System.EventArgs)
        evGestioneLotti("PUL")
    End Sub
    Public Sub EvInserisciLotti(sender As Object, e As System.EventArgs)
        evGestioneLotti("MAN")
    End Sub
    Public Sub EvInserisciLottiProgr(sender As Object, e As System.EventArgs)
        evGestioneLotti("STD")
    End Sub

    ''' <summary>
    ''' The lot value chosen through ALRINO is written to the Lotto field of every row. The returned
    ''' "?" cancels the command without any change.
    ''' </summary>
    Public Sub evGestioneLotti(TipoVal As String)
        Dim Valore As String = ALRINO.InserisciLottoSuRigheDocumento(TipoVal)

        If Valore = "?" Then Exit Sub
        ClsObj.Righe_ModificaValoreSuTutteLeRighe("Lotto", Conv(Valore, VariantType.String, ""))
        ' The column refresh runs so the new lot values show in the row list.
        EvModificaVisuaColonne(Me, Nothing)
    End Sub

    Public Sub EvModificaVisuaColonne(sender As Object, e As System.EventArgs)
        ' The flag is set before the refresh so RefreshListView_Righe runs with it already true.
        DirectCast(ClsObj, DBClass).LoadListView_RowManagement_Accesso_Avvenuto = True
        ClsObj.RefreshListView_Righe(True, True, False)
    End Sub

    ''' <summary>
    ''' Creates a GS1 SSCC packaging record for this document and opens it in the transport form.
    ''' Three guards must pass first: the company prefix setting must not be "0", the document must
    ''' be printed, and no SSCC may exist yet.
    ''' </summary>
    Private Sub GestImballi()
        If Gea.GetGBL_EAN_CIFRAESTENSIONE() = "0" Then
            Messaggio("Perfisso Azienda x Cod. GS1 SSCC non valorizzato", "", True, False, False)
            Exit Sub
        End If
        If ClsObj.DocumentoStampato = False Then
            Messaggio("Prima di procedere occorre stampare il documento", "", True, False, False)
            Exit Sub
        End If
        If Conv(ClsObj.CodSSCC, VariantType.String, "") <> "" Then
            Messaggio("Cod. GS1 SSCC già generato", "", True, False, False)
            Exit Sub
        End If

        Try

            ' Grid events stay off during the save. The catch block turns them back on too, so an
            ' exception cannot leave them disabled.
            DataGridEvent_Enabled = False
            If FSave(False) Then
                Dim s As New ImballoSSCC("", False, Nothing, Nothing, "", Nothing)
                s.CaricaDatiDocumentoPadre("F", Conv(TxtCod.Text, VariantType.String, ""))

                ' Salva returning 0 is treated as success. The new SSCC is copied into the
                ' shipping field and the document is saved a second time after that field is
                ' filled.
                If s.Salva(True, Nothing, Nothing, "", True) = 0 Then
                    UC_Documenti_DatiSped1.TxtCodSSCC.Text = Conv(s.SSCC, VariantType.String, "")
                    FSave(False)

                    ALRINO.FormGestioneTrasportoVendita(s.SSCC)
                End If
            End If
            DataGridEvent_Enabled = True

        Catch ex As Exception
            DataGridEvent_Enabled = True
            Messaggio(ex.Message, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads article code, description and quantity of the selected row into the shared fields used
    ''' by EvArtGetGiacenzaValore, EvArtInsDistintaBase and EvArtInsCicloLavorazione. The fields are
    ''' reset first, and read errors are swallowed, so a failed read leaves an empty code. An empty
    ''' code then shows a message and returns False.
    ''' </summary>
    Public Function EvArt_Valorizza() As Boolean
        If UC_ListWiewRighe.ListView1.SelectedIndex < 0 Then
            Wpf_MessageBox("Selezionare la riga da gestire", "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Return False
        End If
        _articleCode = ""
        wMA_DescrArt = ""
        _articleQuantity = 1
        Try
            Dim MyRow As System.Data.DataRowView = DirectCast(UC_ListWiewRighe.ListView1.SelectedItem, System.Data.DataRowView)

            _articleCode = Conv(MyRow.Item("DF_ART"), VariantType.String, "")
            wMA_DescrArt = Conv(MyRow.Item("DF_DESCRART"), VariantType.String, "")
            _articleQuantity = Conv(MyRow.Item("DF_QTA"), VariantType.String, "")
        Catch ex As Exception
        End Try
        If _articleCode = "" Then
            Messaggio(Traduci("Operazione non consentita", GlobalLanguage.Auto, True, True, False) + vbNewLine + Traduci("Codice Articolo mancante", GlobalLanguage.Auto, True, True, False), "", True, False, False)
            Return False
        End If
        Return True
    End Function
    Public Sub EvArtGetGiacenzaValore(sender As Object, e As System.EventArgs)
        If EvArt_Valorizza() = False Then Exit Sub
        Gea.CalcolaGiacenzaValore(_articleCode, _articleQuantity, True)
    End Sub
    Public Sub EvArtInsDistintaBase(sender As Object, e As System.EventArgs)
        If EvArt_Valorizza() = False Then Exit Sub

        ' The window is dimmed while the modal bill-of-materials dialog is open. Opacity returns
        ' to 1 only after ShowDialog returns.
        Me.Opacity = 0.5

        Dim w As New BomComponentWindow
        w.CodArt = _articleCode
        w.DescArt = wMA_DescrArt
        w.QtaPezzi = _articleQuantity
        w.ShowDialog()

        Me.Opacity = 1
    End Sub
    Public Sub EvArtInsCicloLavorazione(sender As Object, e As System.EventArgs)
        If EvArt_Valorizza() = False Then Exit Sub

        ' Same dimming pattern as EvArtInsDistintaBase, around the modal process cycle dialog.
        Me.Opacity = 0.5

        Dim w As New ProcessCycleWindow
        w.CodArt = _articleCode
        w.DescArt = wMA_DescrArt
        w.QtaPezzi = _articleQuantity
        w.ShowDialog()

        Me.Opacity = 1
    End Sub

    Public Sub NewStampaEtic(sender As Object, e As System.EventArgs)
        StampaEtichette()
    End Sub

    ''' <summary>
    ''' Prints parcel labels for the document's rows. A failed save restores grid events and stops
    ''' before the label object is built.
    ''' </summary>
    Public Sub StampaEtichette()
        DataGridEvent_Enabled = False
        If FSave(False) = False Then
            DataGridEvent_Enabled = True
            Exit Sub
        End If
        DataGridEvent_Enabled = True

        Dim EtiPacchi As New EtichettePacchi(False, "", True)
        EtiPacchi.CodCli = ClsObj.CliForDest
        EtiPacchi.CodCli_DatiAnag = ClsObj.DatiAnagSped
        EtiPacchi.NumDoc_Es = ClsObj.Num_Es
        EtiPacchi.DataDoc = ClsObj.Num_Es.Data
        Me.Cursor = Cursors.Wait

        ' With no selection every row is added, and 0 is passed as the third argument. With a
        ' selection only the selected rows are added, and the document number is passed instead.
        If UC_ListWiewRighe.ListView1.SelectedItems.Count = 0 Then
            For Each r As FattureCliente_Riga In ClsObj.FattureCliente_Righe
                EtiPacchi.AddRiga(r.Prodotto, r.Prodotto.Lotto, 0, Now.Date)
            Next
        Else
            Try
                Dim Cont As Integer = -1
                For Each it As System.Data.DataRowView In UC_ListWiewRighe.ListView1.SelectedItems
                    ClsB_Base.Form.DoEvents()
                    Cont += 1
                    ' Each selected item is mapped to its position in the list, and 1 is added
                    ' before indexing FattureCliente_Righe. Example: the first list item (index 0)
                    ' maps to row 1.
                    Dim n As Integer = UC_ListWiewRighe.ListView1.Items.IndexOf(UC_ListWiewRighe.ListView1.SelectedItems.Item(Cont))
                    n += 1
                    Dim r As FattureCliente_Riga = ClsObj.FattureCliente_Righe(n)
                    EtiPacchi.AddRiga(r.Prodotto, r.Prodotto.Lotto, ClsObj.Numero, Now.Date)
                Next
            Catch ex As Exception
                Me.Cursor = Nothing
                Messaggio("L'operazione non può essere eseguita solo sulle righe visualizzate. Togliendo la selezione delle righe sarà possibile eseguire l'operazione richiesta su tutte le righe.", "", True, False, False)
                Exit Sub
            End Try

        End If

        Me.Cursor = Nothing
        EtiPacchi.StampaEtichette("")
    End Sub

    ''' <summary>
    ''' Replaces the selected rows' articles with their first-level bill-of-materials components.
    ''' Only the article codes are collected, so duplicates are kept and other rows with the same
    ''' code are affected too.
    ''' </summary>
    Public Sub EvArtEsplodiDistintaBase()
        Try

            Dim MyArr As New Collections.ArrayList
            MyArr.Clear()

            If UC_ListWiewRighe.ListView1.SelectedItems.Count < 1 Then
                Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )", "", True, False, False)
                Exit Sub
            Else
                ' Errors while reading selected rows are swallowed, so MyArr may hold only the
                ' codes read before the failure.
                Try
                    Dim MyRow As System.Data.DataRowView = DirectCast(UC_ListWiewRighe.ListView1.SelectedItem, System.Data.DataRowView)

                    For Each it As System.Data.DataRowView In UC_ListWiewRighe.ListView1.SelectedItems.Cast(Of Object)().ToList()
                        MyRow = it
                        ClsB_Base.Form.DoEvents()

                        Dim wMA_CodArt As String = Conv(MyRow.Item("DF_ART"), VariantType.String, "")
                        MyArr.Add(wMA_CodArt)
                    Next

                Catch ex As Exception
                End Try
            End If

            Dim Msg As String = ""
            Msg &= Traduci("Questo comando sostituisce gli articoli delle righe selezionate con i componenti di livello 1 della sua distinta base (se presente). Saranno sostituiti anche articoli non selezionati con lo stesso codice di altre righe selezionate", GlobalLanguage.Auto, True, True, False) & vbNewLine
            Msg &= Traduci("Si vuole procedere ?", GlobalLanguage.Auto, True, True, False) & vbNewLine
            If Wpf_MessageBox(Msg, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then

                Me.Cursor = Cursors.Wait

                Dim oldNum As Long = ClsObj.Numero
                If FSave(False) = True Then
                    If oldNum = 0 Then oldNum = ClsObj.Numero
                    ' The document is saved before and after the explosion, then reloaded under
                    ' its saved number. Any exception in the whole sequence is shown as a message.
                    ClsObj.EsplodiDistintaBase(MyArr)
                    FSave(False)
                    KeyID = oldNum
                    CaricaControlli()
                End If
            End If

        Catch ex As Exception
            Messaggio(ex.Message, "", True, False, False)
        End Try

        ' The cursor is reset after both the normal path and the catch path. Only the early exit
        ' for an empty selection skips it, and that exit happens before the wait cursor is set.
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Opens the vehicle form for the typed plate, or asks for a plate when the box is empty.
    ''' </summary>
    Private Sub BtnGoTarga_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnGoTarga.Click
        If Conv(TxtTarga.Text, VariantType.String, "") <> "" Then
            ALRINO.FormGestioneAuto(Conv(TxtTarga.Text, VariantType.String, ""))
        Else
            Messaggio("Inserire la targa", "", True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Joins the two address lines, a comma and the town, then passes the result to the map call
    ''' with zero coordinates. Example: "Via Roma 1", "" and "Milano" give "Via Roma 1 , Milano".
    ''' </summary>
    Public Sub MostraMappa(sender As Object, e As System.EventArgs)
        Dim tmp As String = ""
        tmp = Conv(UC_Documenti_CliFor1.UC_DatiAnag1.TxtIndi.Text, VariantType.String, "") + " " + Conv(UC_Documenti_CliFor1.UC_DatiAnag1.TxtIndi2.Text, VariantType.String, "")

        If Conv(tmp, VariantType.String, "") <> "" Then tmp &= ", "

        tmp = tmp + Conv(UC_Documenti_CliFor1.UC_DatiAnag1.TxtCom.Text, VariantType.String, "")

        ClsB_Base.Reflection.BingMaps_MostraMappa_Coordinate(tmp, 0, 0)
    End Sub

    ''' <summary>
    ''' On every text change the plate is looked up. When a matching vehicle exists, its customer
    ''' code is written to both the invoice and delivery customer fields.
    ''' </summary>
    Private Sub TxtTarga_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles TxtTarga.TextChanged
        If Conv(TxtTarga.Text, VariantType.String, "") <> "" Then
            Dim s As New Automobili(Conv(TxtTarga.Text, VariantType.String, ""))
            If DirectCast(s, DBClass).Exist = True Then
                UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text = s.CodCli
                UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod.Text = s.CodCli
            End If
        End If
    End Sub

    ''' <summary>
    ''' A change of bank account runs the same update as a change in payment data.
    ''' </summary>
    Private Sub ComboContoCorrente_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ComboContoCorrente.SelectionChanged
        DatiFatt_PagamChanged()
    End Sub

    Private Sub BtnGoMovMag_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoMovMag.Click
        GestioneMovMag(Me, Nothing)
    End Sub

    Private Sub BtnGoMovCont_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoMovCont.Click
        GestioneMovCont(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Showing the quick-entry panel also gives the first grid row a height of 45. Hiding it sets
    ''' that height to 0, so the hidden panel takes no space.
    ''' </summary>
    Public Sub ListView_AllowInsRigheVeloci(Abilita As Boolean)
        If Abilita = True Then
            PanelInsRighe.Visibility = Windows.Visibility.Visible
            GridRighe.RowDefinitions(0).Height = New GridLength(45)
        Else
            PanelInsRighe.Visibility = Windows.Visibility.Hidden
            GridRighe.RowDefinitions(0).Height = New GridLength(0)
        End If
    End Sub

    ''' <summary>
    ''' Quick row insertion reuses the insert button handler, so both entry points behave the same.
    ''' </summary>
    Public Sub InsRigaVeloce()
        BtnInsertRow_Click(Me, Nothing)
    End Sub


End Class
