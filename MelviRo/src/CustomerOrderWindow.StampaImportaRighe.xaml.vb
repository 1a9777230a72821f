' Prints, deletes, exports and imports rows, and bulk-edits the rows of an order window, always
' through the shared ClsObj order object. Most actions first call FSave(False) and go on only if
' it returns True, so the order is stored and numbered before printing, DOCX generation or CSV
' transfer. The CSV actions load the saved order again as a separate OrdineClienti, work on it and
' save it, then reload the window by setting KeyID and calling CaricaControlli. Choosing an order
' type sets IsCliente, which drives labels, the default causale, the PDF name and the bank account
' lookup, and is passed to the three document user controls. The XLSX import and the bulk row
' edits change ClsObj's rows in memory and then refresh the list view.
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports ClsB_Base.[Global]
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Form
Imports ClsB_Base.IO
Imports ClsB_Base.GlobalF35
Imports GarroNor
Imports IxleTro

Partial Public Class CustomerOrderWindow
    Inherits System.Windows.Window

#Region " Dichiarazioni "

#End Region

    ''' <summary>
    ''' Builds the archive path from the "DOCUMENTI" folder plus the file name GetGEDNomeFile gives
    ''' for the business name. When IsCliente is False the business name is dropped before that
    ''' call.
    ''' </summary>
    Public Function GetPDFName() As String
        Dim Nome As String

        Nome = Conv(UC_Documenti_CliFor1.UC_DatiAnag1.TxtRagSoc.Text, VariantType.String)
        If IsCliente = False Then Nome = ""

        '*** Definisco il nome del file PDF
        GetPDFName = GetPath_Archivio("DOCUMENTI") & "\" & ClsObj.GetGEDNomeFile(Nome)

    End Function

    ''' <summary>
    ''' Saves first and then asks for the print type. It calls Stampa with True as its second
    ''' argument, where FPrint passes False.
    ''' </summary>
    Public Function StampaSenzaPrezzi() As Boolean

        If FSave(False) = True Then

            If ClsObj.Print_WPF_SelectPrintType() = True Then

                Me.Cursor = Cursors.Wait
                ClsObj.Stampa(GetModuloStampa, True)
                Me.Cursor = Nothing

            End If

        End If

    End Function

    Public Function FPrint() As Boolean
        Dim NewNum As Long, KeyToLoad As Long, Refresh As Boolean

        Refresh = True

        'Verifico che i dati scritti siano congruenti
        NewNum = ClsObj.Numero

        ' The window and the grid events are turned off while saving and printing. If the save
        ' fails, both are turned back on so the window stays usable.
        Me.IsEnabled = False
        Me.DataGridEvent_Enabled = False

        If Me.FSave(False) = True Then

            If NewNum = 0 Then
                NewNum = ClsObj.Numero
            End If

            Me.Cursor = Cursors.Wait

            'Invio Stampa
            ClsObj.Stampa(GetModuloStampa, False)

            Me.Cursor = Nothing

            ' Setting KeyID to the saved number and then calling CaricaControlli reloads every
            ' control from that record after printing.
            Me.KeyID = CStr(NewNum)

            Me.CaricaControlli()

            Me.IsEnabled = True

            FPrint = True

        Else
            Me.DataGridEvent_Enabled = True
            Me.IsEnabled = True

        End If

    End Function

    ''' <summary>
    ''' Returns the alternative print module chosen in the combo. If reading the text throws, it
    ''' returns an empty string, the same value as the blank first entry added by
    ''' ComboTipoOrdine_SelectionChanged.
    ''' </summary>
    Private Function GetModuloStampa() As String
        GetModuloStampa = ""
        Try
            GetModuloStampa = Conv(ComboModuloStampa.Text, VariantType.String)
        Catch ex As Exception

        End Try
    End Function

    Public Sub EliminaRecord()
        Dim Msg As String, Key As String, Ris As Integer

        ' ClsObj is rebuilt from KeyID before Elimina runs, so the delete works on the stored
        ' record and not on unsaved edits in the window.
        AssociaControlliKey(2)

        ClsObj = New OrdineClienti(Me.KeyID, False)

        '____MESSAGGIO DI CONFERMA
        Ris = ClsObj.Elimina(Me.KeyID)

        ' A positive result is treated as failure and shows the object's error. Otherwise the
        ' dialog closes with DialogResult True.
        If Ris > 0 Then
            Me.ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If

    End Sub

    Private Sub ComboTipoOrdine_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboTipoOrdine.SelectionChanged
        Dim TMov As String, Key As String, rs As DBReader, Causale As String

        TMov = ""
        ' SelectedValue can be Nothing while the combo is being filled. The exception is swallowed
        ' and TMov stays empty.
        Try
            TMov = Conv(ComboTipoOrdine.SelectedValue.Value, VariantType.String)
        Catch ex As Exception
        End Try

        ClsObj.TipoDocumento = TMov

        '*** Setta la Causale Predefinita
        rs = New DBReader

        ' Reads the settings for the chosen order type. Its code is formatted for SQL by CSQL with
        ' ConvSQL.K. If no row matches, IsCliente keeps its previous value and the print module
        ' list is not rebuilt, because the clearing happens inside the loop.
        rs.Open("", Nothing, "SELECT * FROM TA_TIPOORDINE WHERE TA_COD = " & CSQL(TMov, ConvSQL.K))
        Do While rs.Read
            '*** Setta Cliente/Fornitore
            If Conv(rs.FieldValue("TA_PASSIVI"), VariantType.Boolean) Then
                Me.IsCliente = False

                SetComboBox_Value(Me.ComboCausale, Gea.GBL_CAUSALI_ACQUISTO)

                Me.UC_Documenti_CliFor1.LinkTableCliForFatt.LabelDesc.Text = Traduci("Mittente Fattura")
                Me.UC_Documenti_CliFor1.LinkTableCliForDest.LabelDesc.Text = Traduci("Mittente Merce")
                Me.UC_Documenti_DatiFatt1.LabelBanca.Text = Traduci("Banca Fornitore")
            Else
                Me.IsCliente = True

                SetComboBox_Value(Me.ComboCausale, Gea.GBL_CAUSALI_VENDITA)

                Me.UC_Documenti_CliFor1.LinkTableCliForFatt.LabelDesc.Text = Traduci("Destinatario Fattura")
                Me.UC_Documenti_CliFor1.LinkTableCliForDest.LabelDesc.Text = Traduci("Destinatario Merce")
                Me.UC_Documenti_DatiFatt1.LabelBanca.Text = Traduci("Banca d'appoggio")
            End If

            ' A causale stored on the order type overrides the global default set just above, but
            ' only when it is not empty.
            If Conv(rs.FieldValue("TA_CAUSALE"), VariantType.String) <> "" Then
                SetComboBox_Value(Me.ComboCausale, Conv(rs.FieldValue("TA_CAUSALE"), VariantType.String))
            End If

            '*** Carica i Moduli Stampa Alternativi
            Me.ComboModuloStampa.Items.Clear()
            ' The blank first entry lets the user keep the standard print module, because
            ' GetModuloStampa then returns an empty string.
            Me.ComboModuloStampa.Items.Add("")
            With Me
                Dim modMem As String, modRighe As Integer, ct As Integer
                Dim modulo As String
                ' TA_MODULI_ALTERNATIVI is a memo with one module per line, read by 1-based line
                ' number. For example, a memo with two lines gives the items "", first module,
                ' second module.
                modMem = Conv(rs.FieldValue("TA_MODULI_ALTERNATIVI"), VariantType.String)
                modRighe = NRigheCampoMemo(modMem)
                For ct = 1 To modRighe
                    modulo = Conv(RigaCampoMemo(modMem, ct), VariantType.String)
                    .ComboModuloStampa.Items.Add(Conv(modulo, VariantType.String))
                Next
            End With

        Loop
        rs.Close()
        rs = Nothing

        ' The side is passed to the user controls after the loop, so they match the value the last
        ' row read has set.
        Me.UC_Documenti_CliFor1.IsCliente = Me.IsCliente
        Me.UC_Documenti_DatiFatt1.IsCliente = Me.IsCliente
        Me.UC_Documenti_DatiSped1.IsCliente = Me.IsCliente

    End Sub

    '*****************************************************************
    '* Gestisce il cambio del codice spedizione
    '******************************************************************
    Public Sub CodSped_Changed(NewCode As String)

        If Me.IsCliente = False Then

        Else

        End If


    End Sub

    Public Sub DatiFatt_PagamChanged()
        Dim obj As Anag
        Dim contoCorrent As String
        Dim ObjBancaAp As Global_ContiCorrente
        Dim ObjPagam As Pagamento

        ' PagamChanged_Enabled lets other code turn off this recalculation.
        If Me.PagamChanged_Enabled = True Then

            obj = Gea.GetAnag(Me.UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text)

            ' Customer orders use the anagraphic's ContoCorrente and supplier orders use
            ' ContoCorrente_F to look up the bank.
            contoCorrent = obj.ContoCorrente
            If Me.IsCliente = False Then contoCorrent = obj.ContoCorrente_F

            ObjBancaAp = Gea.CaricaBancaAppoggio(Me.UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Pagam), contoCorrent, Me.IsCliente)
            Me.UC_Documenti_DatiFatt1.TxtBancaAppoggio.Text = Conv(ObjBancaAp.Banca, VariantType.String)


            ObjPagam = Gea.GetPagam(GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Pagam))
            ' The cash discount and the collection costs are copied only when they are positive. A
            ' payment with 0 leaves the values already typed in the fields.
            If ObjPagam.ScontoCassa > 0 Then
                Me.UC_Documenti_DatiFatt1.TxtScontoAgg.Text = Conv(ObjPagam.ScontoCassa, VariantType.String)
            End If
            If ObjPagam.SpIncasso > 0 Then
                Me.UC_Documenti_DatiFatt1.TxtSpIncasso.Text = Conv(ObjPagam.SpIncasso, VariantType.String)
            End If

        End If

    End Sub

    '*****************************************************************
    '* Gestisce il cambio del codice Cliente/Fornitore della fattura
    '******************************************************************
    Public Sub DatiFatt_CodCliforFatChanged(NewCod As String)
        Dim obj As Anag

        ' Returns without changes when a minimum length is set and the code is shorter. For
        ' example, with a minimum of 3, the code "AB" is ignored.
        If Gea.GBL_MINCAR_ANAG > 0 And NewCod.Length < Gea.GBL_MINCAR_ANAG Then Exit Sub

        ' After CambioCliForFat changes the party, DatiFatt_PagamChanged runs to update the bank
        ' and the payment-based fields.
        ClsObj.CambioCliForFat(NewCod, True)

        DatiFatt_PagamChanged()

    End Sub

    Public Sub GeneraDocWord()
        Dim FilePath As String, Msg As String, NoStampa As Boolean, MsgNoStampa As String
        Dim rs As DBReader

        ' Looks first for a template named after the order type. For example, type "OC" gives
        ' ORDINE_OC.DOCX in APPLICATION_PATH.
        FilePath = APPLICATION_PATH & "\ORDINE" & "_" & GetComboBox_Value(Me.ComboTipoOrdine, True) & ".DOCX"
        MsgNoStampa = ""

        ' Falls back to the generic ORDINE.DOCX and adds a hint about per-type templates to the
        ' confirmation message.
        If IOExist(FilePath) = False Then
            MsgNoStampa = Traduci("E' anche possibile definire un modello per ogni tipo documento configurando il file") & vbCrLf & FilePath
            FilePath = APPLICATION_PATH & "\ORDINE.DOCX"
        End If

        If IOExist(FilePath) = False Then
            Messaggio(Traduci("Operazione non consentita") & vbCrLf & Traduci("File non trovato") & vbCrLf & FilePath)

            Exit Sub

        End If

        Msg = ""

        Msg = Msg & Traduci("Sta per essere generato un documento in formato Microsoft Word") & vbCrLf
        Msg = Msg & MsgNoStampa & vbCrLf

        Msg = Msg & Traduci("Si vuole procedere ?") & vbCrLf

        ' Only a Yes answer goes on to save and generate the document.
        If Wpf_MessageBox(Msg, "", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = System.Windows.Forms.DialogResult.Yes Then

            Me.DataGridEvent_Enabled = False

            If Me.FSave(False) Then

                Try
                    ' Generation needs a document number, so an order whose Num_Es.Numero is still
                    ' 0 only gets a message.
                    If ClsObj.Num_Es.Numero = 0 Then
                        Messaggio("Prima di procedere occorre stampare il documento")
                    Else

                        Me.Cursor = Cursors.Wait
                        ClsObj.GeneraFileDoc(FilePath)
                        Me.Cursor = Nothing

                    End If
                Catch ex As Exception
                    Dim errore As String = "SS"
                    Me.Cursor = Nothing
                    Messaggio(ex.Message)
                End Try

            End If

            ' Grid events are turned back on whether or not the save succeeded.
            Me.DataGridEvent_Enabled = True

        End If

    End Sub

    Public Sub EsportaRighe_SuCSV(sender As System.Object, e As System.EventArgs)
        Dim File As String, NewNum As Long, KeyToLoad As Long, Refresh As Boolean

        NewNum = ClsObj.Numero

        If Me.FSave(False) = True Then

            If NewNum = 0 Then
                NewNum = ClsObj.Numero
            End If

            ' An empty result means the dialog was cancelled.
            File = GlobForm.SaveDialog("RIGHEORD.CSV", "Esporta Righe Ordine", GlobalFileType.TypeCSV)

            If File <> "" Then

                Me.Cursor = Cursors.Wait
                ' DoEvents lets the wait cursor show before the export starts.
                Form.DoEvents()

                Dim Cod As String
                Cod = Me.TxtCod.Text

                Dim ObjMaga As OrdineClienti
                ' The export works on a fresh OrdineClienti loaded by number, which is saved again
                ' afterwards. The window is then reloaded from that record.
                ObjMaga = New OrdineClienti(NewNum, True)
                ObjMaga.EsportaRighe_SuCSV(File)
                ObjMaga.Salva(True)

                Me.Cursor = Nothing

                Me.KeyID = CStr(NewNum)

                Me.CaricaControlli()

            End If

        End If

    End Sub

    Public Sub ImportaRighe_DaCSV(sender As System.Object, e As System.EventArgs)
        Dim File As String, NewNum As Long, KeyToLoad As Long, Refresh As Boolean
        Dim Msg As String

        NewNum = ClsObj.Numero

        If Me.FSave(False) = True Then

            If NewNum = 0 Then
                NewNum = ClsObj.Numero
            End If

            Msg = ""
            ' The message tells the user the expected layout: a header row, ';' separators, and
            ' rows without an article code or quantity ignored. It is shown before the file is
            ' chosen.
            Msg = Msg & Traduci("Verranno importate le righe ordine da file CSV ma saranno ignorate le righe che non contengono valori nelle colonne 1 e 3 (Cod.Articolo e Quantità). ")
            Msg = Msg & Traduci("Il file CSV selezionato deve avere una riga di intestazione che sarà ignorata. Le colonne devono avere come separatore ';' e devono contenere") & " : " & vbCrLf
            Msg = Msg & vbCrLf
            Msg = Msg & Traduci("- Colonna 1 (A) : Codice Articolo ") & vbCrLf
            Msg = Msg & Traduci("- Colonna 2 (B) : Descrizione Articolo ") & vbCrLf
            Msg = Msg & Traduci("- Colonna 3 (C) : Quantità ") & vbCrLf
            Msg = Msg & Traduci("- Colonna 4 (D) : Prezzo") & vbCrLf
            Msg = Msg & Traduci("- Colonna 5,6,7 (E,F,G) : Sconti (Sc. 1-2-3)") & vbCrLf
            Msg = Msg & Traduci("- Colonna 8 (H) : Lotto") & vbCrLf
            Msg = Msg & Traduci("- Colonna 9 (I) : Data Consegna") & vbCrLf
            Msg = Msg & Traduci("- Colonna 10,11,12,13 : Qta Consegnata, Non Usata, Qta In Produzione, Qta Pronta") & vbCrLf
            Msg = Msg & Traduci("- Colonna 14 : Variante") & vbCrLf
            Msg = Msg & Traduci("- Colonna 15 : Perc.IVA") & vbCrLf
            Msg = Msg & Traduci("- Colonna 16 : Cod.Esenzione") & vbCrLf
            Msg = Msg & Traduci("- Colonna 17,18,19 : Non Usate") & vbCrLf
            Msg = Msg & Traduci("- Colonna 20 : Note") & vbCrLf
            Msg = Msg & Traduci("- Colonne 21-30 : Campi Jolly") & vbCrLf
            Msg = Msg & vbCrLf
            Msg = Msg & vbCrLf

            Messaggio(Msg)

            ' The dialog starts in APPLICATION_DBPATH, while the export dialog only suggests a
            ' file name.
            File = GlobForm.OpenDialog(APPLICATION_DBPATH & "\RIGHEORD.CSV", "Importa Righe Ordine", GlobalFileType.TypeCSV)

            If File <> "" Then

                Me.Cursor = Cursors.Wait
                Form.DoEvents()

                Dim Cod As String
                Cod = Me.TxtCod.Text

                Dim ObjMaga As OrdineClienti
                ObjMaga = New OrdineClienti(NewNum, True)
                ' The imported rows go into a freshly loaded copy of the order, which is saved
                ' with extra arguments. Reloading by KeyID then shows the result in the window.
                ObjMaga.ImportaRighe_DaCSV(File)
                ObjMaga.Salva(True, Nothing, Nothing, 0, True)

                Me.Cursor = Nothing

                Me.KeyID = CStr(NewNum)

                Me.CaricaControlli()

            End If

        End If

    End Sub

    Public Sub ImportaRigheDaXLSPersonalizzato()
        Dim FileXLS As String, CodEmCliFor As String
        Dim ObjXLS As MsOffice_OOXML
        Dim CT As Integer, ArtDesc As String, QtaColli As Integer, Qta As Double

        ' Available only when COMPANY_NAME contains a fixed marker, compared in upper case.
        If InStr(UCase(COMPANY_NAME), "RENRITIA") <= 0 Then
            Messaggio("Operazione non consentita")
            Exit Sub
        End If

        ' The invoice party must be set, because each row's price is read from the price list for
        ' that party.
        CodEmCliFor = Conv(Me.UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String)

        If CodEmCliFor = "" Then
            Messaggio("Inserire il cliente prima di procedere")
            Exit Sub
        End If

        FileXLS = GlobForm.OpenDialog(APPLICATION_PATH & "\ordine.XLSX", "File da importare", GlobalFileType.TypeXLS)
        If FileXLS = "" Then Exit Sub

        If IOExist(FileXLS) = False Then
            Messaggio("File non trovato")
            Exit Sub
        End If

        ' The extension check ignores case, so only XLSX files are accepted.
        If UCase(IOFileProperty_Extension(FileXLS)) <> "XLSX" Then
            Messaggio("File non valido per questa operazione")
            Exit Sub
        End If

        ' Any error ends the import with a message. Rows added before the error stay in the
        ' list and are still shown by the refresh below.
        Try

            Me.Cursor = Cursors.Wait

            ObjXLS = New MsOffice_OOXML(FileXLS, False)

            ' Scans the worksheet from row 1: column 1 is the article code, column 3 the number of
            ' packages and column 4 the quantity.
            Do
                CT = CT + 1
                ArtDesc = Conv(ObjXLS.Excel_GetCellValue(CT, 1), VariantType.String)

                ' A blank article code stops the scan only after row 10. For example, a blank row
                ' 4 is skipped by the check below, while a blank row 11 ends the import.
                If ArtDesc = "" And CT > 10 Then
                    '*** Uscita in caso di "  ====="
                    Exit Do
                End If

                QtaColli = Conv(ObjXLS.Excel_GetCellValue(CT, 3), VariantType.Integer)
                Qta = Conv(ObjXLS.Excel_GetCellValue(CT, 4), VariantType.Double)

                Qta = Conv(Arrotonda(Qta), VariantType.Double)

                ' Rows without an article or with packages of 0 or less are skipped after reading.
                If ArtDesc = "" Or QtaColli <= 0 Then
                    Continue Do '*** dovrebbe essere lo Skip alla linea 
                End If

                Dim NextLine As Integer


                ' The new row is appended after the rows already in the order.
                NextLine = ClsObj.OrdiniCliente_Righe.Count + 1

                ' The current row is reset to defaults before each article is filled in, so no
                ' values carry over from the previous row.
                ClsObj.OrdiniCliente_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.OrdiniCliente_Riga_Current)

                ClsObj.OrdiniCliente_Riga_Current.Prodotto.Art = ArtDesc

                Dim OMaga As Maga
                ' The article record gives the description, the first unit of measure and the VAT
                ' rate.
                OMaga = New Maga(ArtDesc)

                ClsObj.OrdiniCliente_Riga_Current.Prodotto.DescrArt = OMaga.Descri
                ClsObj.OrdiniCliente_Riga_Current.Prodotto.Qta.UnMis = OMaga.UnMis1
                ClsObj.OrdiniCliente_Riga_Current.Prodotto.Iva.PercIVA = OMaga.IVA

                If QtaColli > 0 Then
                    ClsObj.OrdiniCliente_Riga_Current.Prodotto.Note = "n." & QtaColli & " colli"
                End If

                ' When the quantity column is 0 or empty, the package count becomes the quantity.
                ' For example, 5 packages and a blank quantity give quantity 5 with the note "n.5
                ' colli".
                If Qta = 0 Then
                    Qta = QtaColli
                End If
                ClsObj.OrdiniCliente_Riga_Current.Prodotto.Qta.Qta = Qta
                ClsObj.OrdiniCliente_Riga_Current.Prodotto.Qta.Qta_TC = Qta

                ' The party and the euro currency are set on the order before the price lookup,
                ' because LeggiListinoCompleto reads them from ClsObj.
                ClsObj.CliForFat = Conv(CodEmCliFor, VariantType.String)
                ClsObj.Valuta = Gea.GetGBL_EURO()

                Dim ObjPrezzi As GEA_Prezzi
                ObjPrezzi = ClsObj.LeggiListinoCompleto(Conv(ArtDesc, VariantType.String), "", Conv(Qta, VariantType.Single), Nothing)

                ClsObj.OrdiniCliente_Riga_Current.Prodotto.Pre = ObjPrezzi

                ' Adds the filled row at NextLine and replaces the row list with the returned one.
                ClsObj.OrdiniCliente_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.NewWithBlankLine, NextLine, ClsObj.OrdiniCliente_Righe, ClsObj.OrdiniCliente_Riga_Current)

            Loop

            ObjXLS.Close()
        Catch ex As Exception
            If ObjXLS IsNot Nothing Then ObjXLS.Close()
            Messaggio(ex.Message)
        End Try

        ' The refresh runs after success and after an error alike.
        ClsObj.RefreshListView_Righe(True, True)
        Me.Cursor = Nothing

    End Sub

    Public Sub ModRighe_QtaPronta()
        Dim Msg As String
        Dim Ris As Integer

        ' Blocked when the sizes and colors setting is on.
        If Gea.GetGBL_TAGLIECOLORI() = True Then
            Messaggio(Traduci("Operazione non consentita") & vbCrLf & "su taglie e Colori")
            Exit Sub
        End If

        Msg = ""
        Msg = Msg & Traduci("Questo comando determina la quantità pronta disponibile per tutte le righe ricoprendo i valori presenti ora.") & vbCrLf
        Msg = Msg & Traduci("Saranno ignorate le righe evase (anche parzialmente) e quelle già inviate in produzione (anche parzialmente).") & vbCrLf
        Msg = Msg & vbCrLf

        Msg = Msg & Traduci("Il calcolo verifica la quantità giacente a magazzino da cui detrae la quantità pronta, ma non ancora consegnata, riportata su altri ordini inevasi.") & vbCrLf
        Msg = Msg & vbCrLf

        Msg = Msg & Traduci("Si vuole procedere ?") & vbCrLf
        Ris = Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question)
        If Ris <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        ' The status label shows progress during the calculation and is cleared afterwards.
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "Elaborazione in corso")
        Me.Cursor = Cursors.Wait

        ' CalcolaQtaPronta changes the rows in ClsObj, so the list view is refreshed from them
        ' right after.
        ClsObj.CalcolaQtaPronta()

        ClsObj.RefreshListView_Righe(True, True)
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
        Me.Cursor = Nothing

    End Sub


    Public Sub ModRighe_DataCons()
        Dim Msg As String
        Dim Ris As Integer

        Msg = ""
        Msg = Msg & Traduci("Verrà sostituita la data di Prevista Consegna di tutte le righe con quella di testata") & vbCrLf
        Msg = Msg & Traduci("Si vuole procedere ?") & vbCrLf
        Ris = Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question)
        If Ris <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        ' Copies the header's expected delivery date from the shipping control into the DataPCons
        ' field of every row, then refreshes the shown columns.
        ClsObj.Righe_ModificaValoreSuTutteLeRighe("DataPCons", Conv(UC_Documenti_DatiSped1.DateTimePicker_DatiSped.DateValue, VariantType.Date))

        EvModificaVisuaColonne(Me, Nothing)

    End Sub

    Public Sub ModRighe_DataRCons()
        Dim Msg As String
        Dim Ris As Integer

        Msg = ""
        Msg = Msg & Traduci("Verrà sostituita la data di Richiesta Consegna di tutte le righe con quella di testata") & vbCrLf
        Msg = Msg & Traduci("Si vuole procedere ?") & vbCrLf
        Ris = Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question)
        If Ris <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        ' Same as ModRighe_DataCons, but it writes the header's requested delivery date into the
        ' DataRCons field of every row.
        ClsObj.Righe_ModificaValoreSuTutteLeRighe("DataRCons", Conv(Me.UC_DataRCons.DateValue, VariantType.Date))

        EvModificaVisuaColonne(Me, Nothing)

    End Sub


End Class
