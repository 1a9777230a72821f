' Partial class of the delivery-note (DDT) window that handles printing, deletion and the field
' updates tied to customer, payment and reason code. Most output actions first call FSave, then
' pass a print module name to ClsObj.Stampa. That module is either a fixed name or the text of
' ComboModuloStampa, whose items ComboCausale_SelectionChanged refills. Around each save,
' DataGridEvent_Enabled is switched off, and the wait cursor is shown while ClsObj prints. ClsObj
' and KeyID are shared with the rest of the window and must describe the current document before
' any of these methods run.
Partial Public Class DdtDocumentWindow
    Inherits System.Windows.Window

    Public Function GetPDFName() As String
        ' The path is the archive folder for "DOCUMENTI" joined with a file name that ClsObj
        ' derives from the business name currently typed in the customer panel, so it changes if
        ' that text is edited.
        Dim PDFName As String = ClsB_Base.Global.GetPath_Archivio("DOCUMENTI") & "\" & ClsObj.GetGEDNomeFile(ClsB_Base.Global.Conv(UC_Documenti_CliFor1.UC_DatiAnag1.TxtRagSoc.Text, VariantType.String, ""))

        Return PDFName

    End Function

    ''' <summary>
    ''' Returns True only when a print was issued. If the user answers No or FSave fails, the
    ''' function keeps its default value of False. When the permission check returns False, the
    ''' document is printed at once with True as the second argument to Stampa. Otherwise the user
    ''' must confirm, then the document is saved and printed with False, and finally reloaded.
    ''' </summary>
    Public Function FPrint() As Boolean

        '----------------------------------------------------------------
        'STAMPA DDT
        '----------------------------------------------------------------


        If ClsB_Base.Form.IsFormPermit((Name), "", ClsB_Base.FormPermit_Verify.Scrittura) = False Then

            Me.Cursor = System.Windows.Input.Cursors.Wait

            ' A form of type "I" always prints with the fixed "INTERVENTI" module and ignores the
            ' combo.
            If TIPO_FORM = "I" Then
                ClsObj.Stampa("INTERVENTI", True)
            Else
                ClsObj.Stampa(Me.GetModuloStampa, True)
            End If


            Me.Cursor = Nothing

            FPrint = True

        Else


            Dim Txt As String = ""
            Txt = Txt & ClsB_Base.Global.Traduci("La stampa del documento genererà movimento di magazzino") & vbCrLf
            Txt = Txt & ClsB_Base.Global.Traduci("Si vuole stampare ?") & vbCrLf
            If ClsB_Base.GlobalF35.Wpf_MessageBox(Txt, Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.Yes Then


                Dim NumTemp As Long
                NumTemp = ClsObj.Numero

                Me.IsEnabled = False

                DataGridEvent_Enabled = False

                If FSave(False) Then
                    If NumTemp = 0 Then NumTemp = ClsObj.Numero

                    Me.Cursor = System.Windows.Input.Cursors.Wait

                    If TIPO_FORM = "I" Then
                        ClsObj.Stampa("INTERVENTI", False)
                    Else
                        ClsObj.Stampa(Me.GetModuloStampa, False)
                    End If

                    Me.Cursor = Nothing

                    ' Setting KeyID before CaricaControlli makes the reload read the record just
                    ' saved and printed. For example, a new document numbered 57 by the save is
                    ' reloaded with KeyID 57.
                    KeyID = CLng(CStr(NumTemp))

                    CaricaControlli()

                    Me.IsEnabled = True


                    FPrint = True

                Else
                    DataGridEvent_Enabled = True
                    Me.IsEnabled = True
                End If
            End If


        End If

    End Function


    ''' <summary>
    ''' Any failure reading or converting the combo text yields an empty string rather than an
    ''' exception, so callers always get a module name, possibly blank.
    ''' </summary>
    Private Function GetModuloStampa() As String
        GetModuloStampa = ""
        Try
            GetModuloStampa = ClsB_Base.Global.Conv(ComboModuloStampa.Text, VariantType.String, "")
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' A fresh DDTClienti is built from KeyID so the deletion works on the stored record rather
    ''' than on unsaved edits in the window.
    ''' </summary>
    Public Sub EliminaRecord()

        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.AsKey)

        ClsObj = New LormeTo.DDTClienti(KeyID, False, Nothing, Nothing, Nothing, Nothing)

        Dim Ris As Integer = ClsObj.Elimina(KeyID, Nothing, True, Nothing)

        ' A positive result from Elimina is treated as an error and shown through ClsObj. Zero or
        ' less sets DialogResult to True, which closes the window when it was opened as a dialog.
        If Ris > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If

    End Sub


    Public Sub CodCliForFattChanged(ByVal Cod As String)
        ' When a minimum code length is configured, shorter codes are ignored so lookups do not
        ' run on partial input. With a minimum of 4, typing "AB" exits here.
        If LormeTo.Gea.GBL_MINCAR_ANAG > 0 And Cod.Length < LormeTo.Gea.GBL_MINCAR_ANAG Then Exit Sub
        Dim ReadAnag As LormeTo.AnagRead = LormeTo.Gea.GetAnagRead(Cod)
        If ReadAnag.Exist = False Then Exit Sub

        Dim RAnag As LormeTo.Anag = LormeTo.Gea.GetAnag(Cod)
        If RAnag.EOF = False Then
            ' Only the CONAI percentage is taken from the customer record; the other shipping
            ' fields are left untouched.
            Me.UC_Documenti_DatiSped1.TxtPercConai.Text = ClsB_Base.Global.Conv(RAnag.PercConai, VariantType.String, "")
        End If

    End Sub


    Private Sub ComboCausale_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboCausale.SelectionChanged

        Dim CCausale As String = ""
        ' When nothing is selected, SelectedValue is Nothing and the exception leaves CCausale
        ' empty.
        Try
            CCausale = ClsB_Base.Global.Conv(Me.ComboCausale.SelectedValue.Value, VariantType.String, "")
        Catch ex As Exception
        End Try

        Try

            ' Forms of type "I" take the series from a global setting and leave the module combo
            ' untouched. Other forms take the series from the reason code and rebuild the combo.
            If Me.TIPO_FORM = "I" Then
                Me.UC_NumDoc.TxtSerie.Text = LormeTo.Gea.GBL_TIPODDT_PRESTAZIONI
            Else

                Dim RCausale As LormeTo.CausaleMagazzino = LormeTo.Gea.GetCausaleMagazzino(CCausale)
                If RCausale.Exist = True Then
                    Me.UC_NumDoc.TxtSerie.Text = ClsB_Base.Global.Conv(RCausale.SERIE, VariantType.String, "")
                End If

                ' The leading blank item lets the user choose no alternative module. For example,
                ' a reason whose alternative-modules memo holds two lines gives three items: the
                ' blank one and one per line.
                Me.ComboModuloStampa.Items.Clear()
                Me.ComboModuloStampa.Items.Add("")

                Dim ModuliAlt As String = ClsB_Base.Global.Conv(RCausale.ModuliAlternativi, VariantType.String, "")

                Dim NRighe As Integer = ClsB_Base.Global.NRigheCampoMemo(ModuliAlt)
                Dim IRiga As Integer
                For IRiga = 1 To NRighe
                    Dim Modulo As String = ClsB_Base.Global.Conv(ClsB_Base.Global.RigaCampoMemo(ModuliAlt, IRiga), VariantType.String, "")
                    Me.ComboModuloStampa.Items.Add(ClsB_Base.Global.Conv(Modulo, VariantType.String, ""))
                Next

            End If


        Catch ex As Exception
        End Try


    End Sub

    Public Sub DatiFatt_PagamChanged()
        ' PagamChanged_Enabled lets other code suppress this recalculation while it fills the
        ' payment combo itself.
        If PagamChanged_Enabled Then
            Dim RAnag As LormeTo.Anag = LormeTo.Gea.GetAnag(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text)

            Dim cc As String = RAnag.ContoCorrente
            ' The bank is worked out from the invoice customer code, the selected payment and the
            ' customer's current account, then shown by name only.
            Dim CCApp As ClsB_Base.Global.Global_ContiCorrente = LormeTo.Gea.CaricaBancaAppoggio(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, ClsB_Base.Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Pagam, True), cc, True)
            UC_Documenti_DatiFatt1.TxtBancaAppoggio.Text = ClsB_Base.Global.Conv(CCApp.Banca, VariantType.String, "")

            Dim RPag As LormeTo.Pagamento = LormeTo.Gea.GetPagam(ClsB_Base.Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Pagam, True))
            ' The cash discount and collection charge are copied only when the payment defines a
            ' positive value, so a payment with zero keeps whatever the fields already hold.
            If RPag.ScontoCassa > 0 Then
                UC_Documenti_DatiFatt1.TxtScontoAgg.Text = ClsB_Base.Global.Conv(RPag.ScontoCassa, VariantType.String, "")
            End If
            If RPag.SpIncasso > 0 Then
                UC_Documenti_DatiFatt1.TxtSpIncasso.Text = ClsB_Base.Global.Conv(RPag.SpIncasso, VariantType.String, "")
            End If


        End If
    End Sub

    Public Sub DatiFatt_CodCliforFatChanged(NewCod As String)

        If LormeTo.Gea.GBL_MINCAR_ANAG > 0 And NewCod.Length < LormeTo.Gea.GBL_MINCAR_ANAG Then Exit Sub

        ' The new invoice customer is applied to ClsObj first, so the payment recalculation that
        ' follows reads the updated data.
        ClsObj.CambioCliForFat(NewCod, True)

        DatiFatt_PagamChanged()

    End Sub


    Public Sub CalcolaAspettoColliPeso()
        ' The three shipping fields are pushed into ClsObj, SetAspettoBeniDDT recalculates them
        ' from the document rows, and the results are written back. Values the user typed can
        ' therefore be replaced.
        ClsObj.AspettoBeni = ClsB_Base.Global.Conv(UC_Documenti_DatiSped1.TxtAspetto.Text, VariantType.String, "")
        ClsObj.NColli = ClsB_Base.Global.Conv(UC_Documenti_DatiSped1.TxtColli.Text, VariantType.Single, "")
        ClsObj.Peso = ClsB_Base.Global.Conv(UC_Documenti_DatiSped1.TxtPeso.Text, VariantType.Single, "")

        ClsObj.SetAspettoBeniDDT(Me.ClsObj.DDTCliente_Righe)

        UC_Documenti_DatiSped1.TxtAspetto.Text = ClsB_Base.Global.Conv(ClsObj.AspettoBeni, VariantType.String, "")
        UC_Documenti_DatiSped1.TxtColli.Text = ClsB_Base.Global.Conv(ClsObj.NColli, VariantType.String, "")
        UC_Documenti_DatiSped1.TxtPeso.Text = ClsB_Base.Global.Conv(ClsObj.Peso, VariantType.String, "")


    End Sub

    ''' <summary>
    ''' Sums quantities per article and variant across all rows, then asks each article whether that
    ''' total takes it below minimum stock in the warehouse shown in LinkTable_Magaz. The check runs
    ''' only when the global under-stock option is on, and any error is silently ignored.
    ''' </summary>
    Public Sub VerificaSottoScorta()

        Try

            Dim List As New Collection

            ClsB_Base.Global.ClearCollection(List)
            If LormeTo.Gea.GetGBL_SOTTOSCORTA() = True Then
                Dim RDDTRig As LormeTo.DDTCliente_Riga
                For Each RDDTRig In ClsObj.DDTCliente_Righe
                    Dim Art As String = ClsB_Base.Global.Conv(RDDTRig.Prodotto.Art, VariantType.String, "")
                    Dim Var As String = ClsB_Base.Global.Conv(RDDTRig.Prodotto.Var, VariantType.String, "")
                    If Art <> "" Then
                        Dim CodUnMis As String = ClsB_Base.Global.ConvSSFixedLength(RDDTRig.Prodotto.Art, 18, False) & ClsB_Base.Global.ConvSSFixedLength(RDDTRig.Prodotto.Var, 4, False)
                        Dim RQta As New LormeTo.GEA_Quantita
                        RQta = LormeTo.Gea.GEAQTA_SetQta(RQta, 0, "")
                        RQta.UnMis = CodUnMis
                        Try
                            ' If the key is not yet in the Collection, Item throws and the running
                            ' total stays at the zeroed quantity. If it is found, the old entry is
                            ' removed so that the summed one can be added under the same key.
                            RQta = List.Item(CodUnMis)
                            List.Remove(CodUnMis)
                        Catch ex As Exception
                        End Try
                        ' The row's own quantity gets the key as its unit before summing, which
                        ' changes the row in ClsObj.
                        RDDTRig.Prodotto.Qta.UnMis = CodUnMis
                        RQta = LormeTo.Gea.GEAQTA_Somma(RQta, RDDTRig.Prodotto.Qta)
                        List.Add(RQta, CodUnMis)
                    End If

                Next

                Dim ArtRead As LormeTo.Maga
                Dim RQtaPezzi As LormeTo.GEA_Quantita

                For Each RQtaPezzi In List
                    Dim Art As String = ClsB_Base.Global.Conv(Mid(RQtaPezzi.UnMis, 1, 18), VariantType.String, "")
                    Dim Var As String = ClsB_Base.Global.Conv(Mid(RQtaPezzi.UnMis, 19, 4), VariantType.String, "")
                    ArtRead = New LormeTo.Maga(Art, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    ArtRead.IsSottoScorta(RQtaPezzi.Qta, RQtaPezzi.Qta_TC, Var, Me.LinkTable_Magaz.TxtCod.Text, True, True)
                Next

            End If


        Catch ex As Exception
        End Try


    End Sub

    Public Sub StampaDiProva()
        ' A document that already has a number prints directly. An unnumbered one is saved first.
        ' In both cases the user can cancel at the print-type choice.
        If ClsObj.Num_Es.Numero <> 0 Then
            If ClsObj.Print_WPF_SelectPrintType() = False Then Exit Sub
            Me.Cursor = System.Windows.Input.Cursors.Wait
            ClsObj.Stampa(Me.GetModuloStampa, True)
            Me.Cursor = Nothing
        Else
            If FSave(False) = True Then
                If ClsObj.Print_WPF_SelectPrintType() = False Then Exit Sub
                Me.Cursor = System.Windows.Input.Cursors.Wait
                ClsObj.Stampa(Me.GetModuloStampa, True)
                Me.Cursor = Nothing
            End If
        End If

    End Sub

    Public Sub StampaListaPrelievo(sender As System.Object, e As EventArgs)


        Dim RRiga As LormeTo.DDTCliente_Riga

        If Not (FSave(False)) Then Exit Sub

        Dim List As New Collection

        ClsB_Base.Global.ClearCollection(List)

        For Each RRiga In ClsObj.DDTCliente_Righe
            List.Add(RRiga.Prodotto)
        Next

        ' Series and number are joined with no separator, followed by " del " and the document
        ' date.
        Dim Causale As String = "Lista di Prelievo DDT n." + ClsB_Base.Global.Conv(ClsObj.Num_Es.Serie, VariantType.String, "") + ClsB_Base.Global.Conv(ClsObj.Num_Es.Numero, VariantType.String, "") + " del " + ClsB_Base.Global.Conv(ClsObj.Num_Es.Data, VariantType.String, "")
        ClsObj.StampaListaPrelievo(Causale, List, False, "", True)

    End Sub

    Public Sub StampaListaPrelievoPersonalizzata(sender As System.Object, e As EventArgs)

        If Not (FSave(True)) Then Exit Sub

        If ClsObj.Print_WPF_SelectPrintType() = False Then Exit Sub

        Me.Cursor = System.Windows.Input.Cursors.Wait
        ClsObj.Stampa("LISTAPRELIEVO", True)
        Me.Cursor = Nothing

    End Sub


    Public Sub NewStampaEtic(sender As System.Object, e As EventArgs)

        StampaEtichette(0)


    End Sub



    Public Sub StampaEtichette(Optional ByVal TipoSta As Integer = 0)

        ' Grid events stay off only for the save and are switched back on whether or not it
        ' succeeds.
        DataGridEvent_Enabled = False

        If Not (FSave(False)) Then
            DataGridEvent_Enabled = True
            Exit Sub
        End If

        DataGridEvent_Enabled = True

        '---------------------------------------------------------------------------
        ' STAMPA ETICHETTE NUOVA METODOLOGIA

        Dim Etic As New LormeTo.EtichettePacchi(False, "", True)

        Etic.CodCli = ClsObj.CliForDest
        Etic.CodCli_DatiAnag = ClsObj.DatiAnagSped
        Etic.NumDoc_Es = ClsObj.Num_Es
        Etic.DataDoc = ClsObj.Num_Es.Data

        Me.Cursor = System.Windows.Input.Cursors.Wait

        ' With no rows selected, a label is added for every row using its order number and expiry
        ' date. Selected rows instead use the document number and today's date.
        If Me.UC_ListWiewRighe.ListView1.SelectedItems.Count = 0 Then
            Dim RRig As LormeTo.DDTCliente_Riga
            For Each RRig In ClsObj.DDTCliente_Righe
                Etic.AddRiga(RRig.Prodotto, RRig.Prodotto.Lotto, RRig.NumOrd, RRig.DataScadenza)
            Next

        Else

            Try

                Dim RR As System.Data.DataRowView
                Dim Y As Integer = -1

                For Each RR In Me.UC_ListWiewRighe.ListView1.SelectedItems
                    ClsB_Base.Form.DoEvents()
                    Y = Y + 1


                    ' The selected item's position in the list view is turned into a row number by
                    ' adding 1, so the first displayed row maps to item 1 of DDTCliente_Righe.
                    Dim SelRig As Integer = Me.UC_ListWiewRighe.ListView1.Items.IndexOf(UC_ListWiewRighe.ListView1.SelectedItems(Y))
                    SelRig = SelRig + 1
                    Dim RRiga As LormeTo.DDTCliente_Riga = ClsObj.DDTCliente_Righe.Item(SelRig)
                    Etic.AddRiga(RRiga.Prodotto, RRiga.Prodotto.Lotto, ClsObj.Numero, Now.Date)

                Next

            Catch ex As Exception

                Me.Cursor = Nothing
                ClsB_Base.Global.Messaggio("L'operazione non può essere eseguita solo sulle righe visualizzate. Togliendo la selezione delle righe sarà possibile eseguire l'operazione richiesta su tutte le righe.", "", True, False, False)
                Exit Sub

            End Try


        End If

        Me.Cursor = Nothing

        Etic.StampaEtichette("")


    End Sub

    Public Sub GeneraDocWord()
        ' The Word template must exist as DDT.DOCX in the application folder; otherwise the user
        ' is told and nothing is saved.
        Dim FileDOC As String = ClsB_Base.Global.APPLICATION_PATH & "\DDT.DOCX"

        If ClsB_Base.IO.IOExist(FileDOC) = False Then
            ClsB_Base.Global.Messaggio(ClsB_Base.Global.Traduci("Operazione non consentita") & vbCrLf & ClsB_Base.Global.Traduci("File non trovato") & vbCrLf & FileDOC, "", True, False, False)
            Exit Sub
        End If

        Dim Txt As String = ""
        Txt = Txt & ClsB_Base.Global.Traduci("Sta per essere generato un documento in formato Microsoft Word") & vbCrLf
        Txt = Txt & vbCrLf
        Txt = Txt & ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf
        If ClsB_Base.GlobalF35.Wpf_MessageBox(Txt, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        DataGridEvent_Enabled = False

        If FSave(False) Then

            Try

                ' A saved document that still has number 0 cannot be exported; the user is asked
                ' to print it first.
                If ClsObj.Num_Es.Numero = 0 Then
                    ClsB_Base.Global.Messaggio("Prima di procedere occorre stampare il documento", "", True, False, False)
                Else
                    Me.Cursor = System.Windows.Input.Cursors.Wait
                    ClsObj.GeneraFileDoc(FileDOC)
                    Me.Cursor = Nothing
                End If

            Catch ex As Exception
                Dim Err As String = "SS"
                Me.Cursor = Nothing
                ClsB_Base.Global.Messaggio(ex.Message, "", True, False, False)
            End Try

        End If

        ' Grid events are switched back on here even when the user declined or the save failed.
        DataGridEvent_Enabled = True

    End Sub


    Public Sub StampaConai()

        ClsObj.Stampa("CONAI", True)

    End Sub


    Public Sub GestioneMovMag(sender As System.Object, e As EventArgs)

        ' A movement reference of 0 means no stock movement exists yet, so nothing is opened.
        If ClsObj.RifMovMag = 0 Then
            ClsB_Base.Global.Messaggio("Il movimento sarà creato, se dovuto, solo dopo il salvataggio/la stampa", "", True, False, False)
            Exit Sub
        End If
        GarroNor.ALRINO.FormGestioneMovMag(ClsObj.RifMovMag)

    End Sub


End Class
