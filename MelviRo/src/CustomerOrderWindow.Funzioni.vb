' Gives the customer order window its menu commands: resetting delivered quantities, duplicating
' the document, generating transport documents and invoices, setting lots, exploding bills of
' materials, totals, labels, signatures and technical sheets. Almost every command works on the
' document through ClsObj, and most begin with a Yes/No confirmation whose default button is No.
' Commands that change or derive data call FSave(False) first and stop if saving fails. After they
' change data, they refresh the row list through EvModificaVisuaColonne or reload the window
' through KeyID and CaricaControlli. The article commands share the wMA_* fields, which
' EvArt_Valorizza must fill before they are used.
Imports System.Windows.Input
Imports ClsB_Base
Imports GarroNor
Imports ClsB_Base.Form
Imports ClsB_Base.Date
Imports LormeTo


Partial Public Class CustomerOrderWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' The order document that every command reads and changes; it is dereferenced without a
    ''' Nothing check, so it must be loaded before any handler runs.
    ''' </summary>
    Private ClsObj As OrdineClienti

    ''' <summary>
    ''' Writes zero into QtaCons on every row after confirmation, then redraws the rows; nothing is
    ''' saved here, so the change persists only when the document is later saved.
    ''' </summary>
    Public Sub ModRighe_AzzeraQtaCons()

        Dim tmp As String = ""

        tmp &= Traduci("Saranno azzerate le quantità consegnate su tutte le righe", GlobalLanguage.NTROLL, True, True, False) & vbNewLine
        tmp &= Traduci("Operazione da eseguire SOLO dopo avere annullato il documento di consegna merce", GlobalLanguage.NTROLL, True, True, False) & vbNewLine
        tmp &= Traduci("Si vuole procedere ?", GlobalLanguage.NTROLL, True, True, False) & vbNewLine

        If Wpf_MessageBox(tmp, Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then

            ' The change goes to all rows, not only the selected ones.
            ClsObj.Righe_ModificaValoreSuTutteLeRighe("QtaCons", 0)

            EvModificaVisuaColonne(Me, Nothing)

        End If
    End Sub


    ''' <summary>
    ''' Duplicates the document without asking for a new type.
    ''' </summary>
    Public Sub DuplicaDocumento1()
        DuplicaDocumento(False)
    End Sub

    ''' <summary>
    ''' Duplicates the document after asking the user to pick the new document type.
    ''' </summary>
    Public Sub DuplicaDocumento2()
        DuplicaDocumento(True)
    End Sub

    ''' <summary>
    ''' The order of steps matters: pick an optional type, confirm, save the current document,
    ''' create the copy, then point KeyID at the copy so that CaricaControlli shows it.
    ''' </summary>
    Public Sub DuplicaDocumento(ByVal chiedereTipo As Boolean)
        Dim NuovoTipo As String = ""

        If chiedereTipo Then
            Dim tmp1 As String = LoadSearchForm("TA_TIPOORDINE", "TA_COD", "TA_DESCRI", "", "", "Tipo Nuovo Documento", "", Me, Nothing, Nothing, Nothing, Nothing, Nothing)
            If tmp1 <> "" Then
                NuovoTipo = Conv(tmp1, VariantType.String, "")
            Else
                ' Cancelling the type lookup abandons the whole duplication before the
                ' confirmation appears.
                Exit Sub
            End If
        End If

        Dim tmp As String = ""

        tmp &= Traduci("Questo comando crea una copia del documento corrente. Procedere alla duplicazione ?", GlobalLanguage.NTROLL, True, True, False) & vbNewLine

        If Wpf_MessageBox(tmp, Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then
            ' Nothing is copied unless the current document saved successfully, so the copy always
            ' starts from persisted data.
            If FSave(False) Then
                KeyID = ClsObj.CreaNuovoDocumento(NuovoTipo)
                CaricaControlli()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Generates a transport document from this order, opens it, then reloads the order itself.
    ''' </summary>
    Public Sub CreaDDT(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ClsTipo As TipoOrdine = Gea.GetTipoOrd(GetComboBox_Value(Me.ComboTipoOrdine, True))
        ''Il tipo documento nn può essere passivo
        If ClsTipo.PASSIVI Then
            Messaggio("Funzione non disponibile per questo tipo di documento", "", True, False, False)
            Return
        End If

        Dim tmp As String = ""

        tmp &= Traduci("Sarà creato il Documento di Trasporto dal presente documento", GlobalLanguage.NTROLL, True, True, False) & vbNewLine
        tmp &= Traduci("Si vuole procedere ?", GlobalLanguage.NTROLL, True, True, False) & vbNewLine

        If Wpf_MessageBox(tmp, Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then
            Dim tmpKeyID As Long = ClsObj.Numero
            If FSave(False) Then

                If tmpKeyID = 0 Then
                    tmpKeyID = ClsObj.Numero
                End If

                Me.Cursor = Cursors.Wait

                Dim NewNum As Long = ClsObj.GeneraDDTDaOrdine()
                ' A non-positive result means no transport document was produced, so no form is
                ' opened.
                If NewNum > 0 Then
                    ALRINO.FormGestioneDDTCliente(NewNum)
                End If

                ' Reloads the order rather than the new document, so the window keeps showing the
                ' source order with any changes the generation made.
                KeyID = tmpKeyID
                CaricaControlli()
                Me.Cursor = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like CreaDDT, but generates an invoice and opens the invoice form.
    ''' </summary>
    Public Sub CreaFattura(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim ClsTipo As TipoOrdine = Gea.GetTipoOrd(GetComboBox_Value(Me.ComboTipoOrdine, True))
        ''Il tipo documento nn può essere passivo
        If ClsTipo.PASSIVI Then
            Messaggio("Funzione non disponibile per questo tipo di documento", "", True, False, False)
            Return
        End If

        Dim tmp As String = ""

        tmp &= Traduci("Sarà creata la fattura dal presente documento", GlobalLanguage.NTROLL, True, True, False) & vbNewLine
        tmp &= Traduci("Si vuole procedere ?", GlobalLanguage.NTROLL, True, True, False) & vbNewLine

        If Wpf_MessageBox(tmp, Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then
            Dim tmpKeyID As Long = ClsObj.Numero
            If FSave(False) Then

                If tmpKeyID = 0 Then
                    tmpKeyID = ClsObj.Numero
                End If

                Me.Cursor = Cursors.Wait
                Dim NewNum As Long = ClsObj.GeneraFattureDaOrdine()

                If NewNum > 0 Then
                    ALRINO.FormGestioneFattureCliente(NewNum)
                End If

                KeyID = tmpKeyID
                CaricaControlli()
                Me.Cursor = Nothing
            End If
        End If
    End Sub

    Public Sub MostraPianoProduzione(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' A number of 0 means the document has not been numbered yet, and the production plan is
        ' looked up by number.
        If Conv(ClsObj.Numero, VariantType.Long, "") = 0 Then
            Messaggio("Prima di procedere occorre stampare il documento", "", True, False, False)
            Exit Sub
        End If
        ALRINO.FormLavorazioneOrdineInPianoProduzione(ClsObj.Numero)

    End Sub

    ''' <summary>
    ''' IsCliente chooses between the customer and supplier lists of transport documents linked to
    ''' this document number.
    ''' </summary>
    Public Sub MostraMerceConsegnataDDT(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If IsCliente Then
            ALRINO.FormElencoDDTClienti(ClsObj.Numero)
        Else
            ALRINO.FormElencoDDTFornitore(ClsObj.Numero)
        End If
    End Sub

    ''' <summary>
    ''' IsCliente chooses between the customer and supplier invoice lists for this document number.
    ''' </summary>
    Public Sub MostraMerceConsegnataFatture(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If IsCliente Then
            ALRINO.FormElencoFattureClienti(ClsObj.Numero)
        Else
            ALRINO.FormElencoFatturaFornitore(ClsObj.Numero)
        End If
    End Sub


#Region " Gestione Lotto "

    ''' <summary>
    ''' The three lot handlers differ only in the code passed to evGestioneLotti: "PUL", "MAN" or
    ''' "STD".
    ''' </summary>
    Public Sub EvEliminaLotti(ByVal sender As System.Object, ByVal e As System.EventArgs)
        evGestioneLotti("PUL")
    End Sub

    Public Sub EvInserisciLotti(ByVal sender As System.Object, ByVal e As System.EventArgs)
        evGestioneLotti("MAN")
    End Sub

    Public Sub EvInserisciLottiProgr(ByVal sender As System.Object, ByVal e As System.EventArgs)
        evGestioneLotti("STD")
    End Sub

    ''' <summary>
    ''' Asks for a lot value according to TipoVal and writes it into the Lotto field of every row. A
    ''' result of "?" means no value was chosen, and the rows are left untouched.
    ''' </summary>
    Public Sub evGestioneLotti(ByVal TipoVal As String)

        Dim NewLotto As String = ALRINO.InserisciLottoSuRigheDocumento(TipoVal)
        If NewLotto <> "?" Then
            ClsObj.Righe_ModificaValoreSuTutteLeRighe("Lotto", Conv(NewLotto, VariantType.String, ""))
            EvModificaVisuaColonne(Me, Nothing)
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Raises the access flag before redrawing, and other commands call this routine after changing
    ''' rows in bulk.
    ''' </summary>
    Public Sub EvModificaVisuaColonne(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ClsObj.LoadListView_RowManagement_Accesso_Avvenuto = True
        ClsObj.RefreshListView_Righe(True, True, False)

    End Sub

    ''' <summary>
    ''' Collects article codes from the selected rows, saves, replaces those articles with their
    ''' first-level bill of materials components, saves again and reloads.
    ''' </summary>
    Public Sub EvArtEsplodiDistintaBase()

        Try

            Dim TmpListArticoli As New ArrayList
            TmpListArticoli.Clear()
            ' With no selection the command stops before any confirmation is shown.
            If UC_ListWiewRighe.ListView1.SelectedItems.Count < 1 Then
                Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )", "", True, False, False)
                Exit Sub
            End If

            ' A failure while reading rows is swallowed, so the list keeps only the codes read
            ' before the error.
            Try
                Dim mvProdotto As System.Data.DataRowView = UC_ListWiewRighe.ListView1.SelectedItem
                For Each mvProdotto In UC_ListWiewRighe.ListView1.SelectedItems.Cast(Of Object)().ToList()
                    ' DoEvents keeps the window responsive during long selections.
                    DoEvents()
                    Dim TmpCodArt As String = Conv(mvProdotto("DO_ART"), VariantType.String, "")
                    TmpListArticoli.Add(TmpCodArt)
                Next
            Catch ex As Exception
            End Try

            Dim tmp As String = ""
            tmp &= Traduci("Questo comando sostituisce gli articoli delle righe selezionate con i componenti di livello 1 della sua distinta base (se presente). Saranno sostituiti anche articoli non selezionati con lo stesso codice di altre righe selezionate", GlobalLanguage.NTROLL, True, True, False) & vbNewLine
            tmp &= Traduci("Si vuole procedere ?", GlobalLanguage.NTROLL, True, True, False) & vbNewLine

            If Wpf_MessageBox(tmp, Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then
                Me.Cursor = Cursors.Wait
                ' Same number capture as in CreaDDT, so that a new document is reloaded by the
                ' number FSave gave it.
                Dim newNum As Long = ClsObj.Numero
                If FSave(False) Then
                    If newNum = 0 Then
                        newNum = ClsObj.Numero
                    End If
                    ' The explosion works on codes, not row positions, so rows with a matching
                    ' code are replaced even if they were not selected, as the confirmation text
                    ' warns.
                    ClsObj.EsplodiDistintaBase(TmpListArticoli)
                    ' The second save persists the exploded rows before the reload, and its result
                    ' is not checked.
                    FSave(False)
                    KeyID = newNum
                    CaricaControlli()
                End If
            End If


        Catch ex As Exception
        End Try

        ' Sits outside the outer Try, so the wait cursor is cleared even when an exception was
        ' swallowed.
        Me.Cursor = Nothing

    End Sub

    ''' <summary>
    ''' Builds an on-screen total through the VAT calculation without changing the order.
    ''' </summary>
    Public Sub EvTotaleOrdine(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim CodCli As String = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")

        ' The extra charges are the collection, packing, assembly and transport expense fields,
        ' each converted from its text box and added up.
        Dim TotDaPagare As Single = 0
        TotDaPagare += Conv(UC_Documenti_DatiFatt1.TxtSpIncasso.Text, VariantType.Double, "")
        TotDaPagare += Conv(UC_Documenti_DatiFatt1.TxtSpImb.Text, VariantType.Double, "")
        TotDaPagare += Conv(UC_Documenti_DatiFatt1.TxtSpMontaggio.Text, VariantType.Double, "")
        TotDaPagare += Conv(UC_Documenti_DatiFatt1.TxtSpTrasp.Text, VariantType.Double, "")

        Dim ColRighe As New Collection
        ClearCollection(ColRighe)
        ' Each order row is turned into an invoice row whose amount is recomputed from price and
        ' quantity with 0 as the third argument, and whose free-goods flag is forced off.
        For Each ClsRigaOrd As LormeTo.OrdiniCliente_Riga In ClsObj.OrdiniCliente_Righe

            Dim ClsRighe As New LormeTo.FattureCliente_Riga
            ClsRighe.SetDefault()
            ClsRighe.Prodotto = ClsRigaOrd.Prodotto
            ClsRighe.Prodotto.Importo = Gea.CalcolaImporto(ClsRigaOrd.Prodotto.Pre, ClsRigaOrd.Prodotto.Qta.Qta, 0)
            ClsRighe.Prodotto.Iva.Omaggio = False
            ColRighe.Add(ClsRighe)

        Next


        ' Uses the invoicing customer code, the exemption combo and the VAT percentage field; the
        ' returned text is shown as is.
        Dim tmp As String = Gea.CalcolaIva(True, CodCli, TotDaPagare, ColRighe, "",
            GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Esenz, True), Nothing, True,
            Conv(UC_Documenti_DatiFatt1.TxtPercIVA.Text, VariantType.Single, ""))

        Wpf_MessageBox(tmp, "", Windows.Forms.MessageBoxButtons.OK, Windows.MessageBoxImage.None, Windows.MessageBoxResult.None, False, False)

    End Sub

    ''' <summary>
    ''' The rows are redrawn only when the conversion reports True.
    ''' </summary>
    Sub ConvertiTC_Cod1044()

        If ClsObj.ConvertiTC_Cod1044(False) Then
            ClsObj.RefreshListView_Righe(True, True, False)
        End If

    End Sub

#Region "Stampa Etichette"

    Public Sub NewStampaEtic(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StampaEtichette()
    End Sub


    ''' <summary>
    ''' Saves first, then queues one label per row (all rows if none are selected, otherwise only
    ''' the selected ones), stamped with today's date, and prints them.
    ''' </summary>
    Public Sub StampaEtichette(Optional ByVal TipoSta As Int32 = 0)

        ' Grid events are disabled only during the save and are turned back on whether or not the
        ' save succeeds.
        DataGridEvent_Enabled = False
        If Not FSave(False) Then DataGridEvent_Enabled = True : Exit Sub
        DataGridEvent_Enabled = True

        Dim ClsEticPacchi As New EtichettePacchi(False, "", True)
        ClsEticPacchi.CodCli = ClsObj.CliForDest
        ClsEticPacchi.CodCli_DatiAnag = ClsObj.DatiAnagSped
        ClsEticPacchi.NumDoc_Es = ClsObj.Num_Es
        ClsEticPacchi.DataDoc = ClsObj.Num_Es.Data

        Me.Cursor = Cursors.Wait
        If UC_ListWiewRighe.ListView1.SelectedItems.Count = 0 Then
            For Each ClsRigaOrd As LormeTo.OrdiniCliente_Riga In ClsObj.OrdiniCliente_Righe
                ClsEticPacchi.AddRiga(ClsRigaOrd.Prodotto, ClsRigaOrd.Prodotto.Lotto, ClsObj.Numero, Now.Date)
            Next
        Else
            Try
                Dim CurrRitga As Integer = -1
                For Each mvProdotto As System.Data.DataRowView In UC_ListWiewRighe.ListView1.SelectedItems
                    DoEvents()
                    CurrRitga += 1

                    ' The list position is zero-based and is increased by one before indexing
                    ' OrdiniCliente_Righe; for example, the third row in the list (index 2) reads
                    ' element 3.
                    Dim num As Integer = UC_ListWiewRighe.ListView1.Items.IndexOf(UC_ListWiewRighe.ListView1.SelectedItems(CurrRitga))
                    num += 1
                    Dim ClsRigaOrd As LormeTo.OrdiniCliente_Riga = ClsObj.OrdiniCliente_Righe(num)
                    ClsEticPacchi.AddRiga(ClsRigaOrd.Prodotto, ClsRigaOrd.Prodotto.Lotto, ClsObj.Numero, Now.Date)
                Next
            Catch ex As Exception
                Me.Cursor = Nothing
                Messaggio("L'operazione non può essere eseguita solo sulle righe visualizzate. Togliendo la selezione delle righe sarà possibile eseguire l'operazione richiesta su tutte le righe.", "", True, False, False)
                Exit Sub
            End Try
        End If
        Me.Cursor = Nothing

        ClsEticPacchi.StampaEtichette("")

    End Sub

#End Region


    ''' <summary>
    ''' Saves, fills a modal list window with price-list checks for the rows, and leaves the wait
    ''' cursor on until that window closes.
    ''' </summary>
    Public Sub EvArtGetListiniArt(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not FSave(False) Then
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait
        Dim LUVS As New ClsB_BaseUC_Gruppi.ListViewWindow("Verifica Prezzi")
        ClsObj.UCWPF_SLV_VerificaPrezziListini(LUVS.ListWiew1, Nothing)
        LUVS.ShowDialog()

        Me.Cursor = Nothing
    End Sub


    ''' <summary>
    ''' Requires an invoicing customer code and a successful save, then shows availability for that
    ''' customer or supplier, as chosen by IsCliente.
    ''' </summary>
    Public Sub EvArtGetListaGiacCliFor(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim CodCli As String = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
        If CodCli = "" Then
            Messaggio("Inserire il cliente prima di procedere", "", True, False, False)
            Exit Sub
        End If

        If Not FSave(False) Then
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait
        Dim LUVS As New ClsB_BaseUC_Gruppi.ListViewWindow("")
        ClsObj.UCWPF_SLV_VerificaDisponibilitaXCliFor(IsCliente, CodCli, LUVS.ListWiew1, Nothing)
        LUVS.ShowDialog()

        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Loads code, description and quantity of the single selected row into the shared wMA_*
    ''' fields. It returns False, after showing a message, when no row is selected or the code is
    ''' empty.
    ''' </summary>
    Public Function EvArt_Valorizza() As Boolean
        If Me.UC_ListWiewRighe.ListView1.SelectedIndex >= 0 Then
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
            Return False
        End If

        'Controllo Articolo
        wMA_CodArt = ""
        wMA_DescrArt = ""
        ' Defaults that stay in place if reading the row fails: if DO_ART reads but DO_QTA throws,
        ' the quantity stays 1 while the code is set.
        wMA_Qta = 1
        Try
            Dim mvProdotto As System.Data.DataRowView = Me.UC_ListWiewRighe.ListView1.SelectedItem
            wMA_CodArt = Conv(mvProdotto("DO_ART"), VariantType.String, "")
            wMA_DescrArt = Conv(mvProdotto("DO_DESCRART"), VariantType.String, "")
            wMA_Qta = Conv(mvProdotto("DO_QTA"), VariantType.String, "")
        Catch ex As Exception
        End Try


        If wMA_CodArt = "" Then
            Messaggio(Traduci("Operazione non consentita", GlobalLanguage.NTROLL, True, True, False) & vbNewLine & Traduci("Codice Articolo mancante", GlobalLanguage.NTROLL, True, True, False), "", True, False, False)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The article commands below first call EvArt_Valorizza and then use the wMA_* values it
    ''' stored.
    ''' </summary>
    Public Sub EvArtGetGiacenzaValore(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If EvArt_Valorizza() = False Then Exit Sub

        Gea.CalcolaGiacenzaValore(wMA_CodArt, wMA_Qta, True)
    End Sub

    Public Sub EvArtInsDistintaBase(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If EvArt_Valorizza() = False Then Exit Sub

        ' The window is dimmed while the modal editor is open and restored after it closes.
        Me.Opacity = 0.5
        Dim DBDB As New BomComponentWindow
        DBDB.CodArt = wMA_CodArt
        DBDB.DescArt = wMA_DescrArt
        DBDB.QtaPezzi = wMA_Qta
        DBDB.ShowDialog()
        Me.Opacity = 1

    End Sub

    Public Sub EvArtInsCicloLavorazione(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If EvArt_Valorizza() = False Then Exit Sub


        Me.Opacity = 0.5
        Dim DBDB As New ProcessCycleWindow
        DBDB.CodArt = wMA_CodArt
        DBDB.DescArt = wMA_DescrArt
        DBDB.QtaPezzi = wMA_Qta
        DBDB.ShowDialog()
        Me.Opacity = 1

    End Sub

    ''' <summary>
    ''' Holds the bytes of the last accepted signature, or Nothing if the signature dialog was
    ''' cancelled.
    ''' </summary>
    Private FirmaDestinatario() As Byte
    Public Sub Firma_Destinatario(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FirmaDestinatario = FirmaDocumento("Firma Per Accettazione")
    End Sub

    Public Function FirmaDocumento(ByVal Intestazione As String) As Byte()
        Dim ClsSign As New Wpf_Signature(Intestazione, 20000)
        ClsSign.Topmost = True
        ' ShowDialog returns a nullable Boolean, and only an explicit True returns the signature;
        ' False or Nothing returns Nothing.
        Dim Result As Boolean? = ClsSign.ShowDialog()
        If Result = True Then
            Return ClsSign.GetSign
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Prints the technical sheet file of each selected row's article, or of every row when nothing
    ''' is selected, on the default printer.
    ''' </summary>
    Public Sub SchedeTecniche_Stampa(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim SelectedItemCollection As IList = Nothing
        If UC_ListWiewRighe.ListView1.SelectedItems.Count > 0 Then
            SelectedItemCollection = UC_ListWiewRighe.ListView1.SelectedItems
        Else
            SelectedItemCollection = UC_ListWiewRighe.ListView1.Items
        End If


        Dim tmp As String = Traduci("Sarà stampata la scheda tecnica contenente un articolo presente a magazzino (su stampante predefinita) ", GlobalLanguage.NTROLL, True, True, False) & vbNewLine
        tmp &= Traduci("Si vuole procedere ?", GlobalLanguage.NTROLL, True, True, False) & vbNewLine

        If Wpf_MessageBox(tmp, Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then

            Me.Cursor = Cursors.Wait

            Dim Msg As String = ""
            Dim SelectedItem As System.Data.DataRowView
            Dim CntErr As Integer = 0
            For Each SelectedItem In SelectedItemCollection

                DoEvents()

                Try
                    Dim DO_ART As String = Conv(SelectedItem("DO_ART"), VariantType.String, "")
                    Dim ClsMA As New Maga(DO_ART, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    Dim NomeFileScheda As String = ClsMA.GetNomeFile_SchedaTecnica()
                    ' Articles without an existing sheet file are skipped silently, and a failure
                    ' on one row does not stop the others.
                    If ClsB_Base.IO.IOExist(NomeFileScheda) Then
                        StampaDocumenti_SuStampantePredefinita(NomeFileScheda)
                    End If
                Catch ex As Exception
                End Try

            Next
            Me.Cursor = Nothing

        End If
    End Sub

    ''' <summary>
    ''' The three handlers differ only in the code they pass to StampaTutteLeScheda: "A", "L" or
    ''' "AL".
    ''' </summary>
    Public Sub EvStaTutteLeSchedaAssemblaggio(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StampaTutteLeScheda("A")
    End Sub

    Public Sub EvStaTutteLeSchedaLavorazione(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StampaTutteLeScheda("L")
    End Sub

    Public Sub EvStaTutteLeSchedaLavorazioneAssemblaggio(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StampaTutteLeScheda("AL")
    End Sub

End Class
