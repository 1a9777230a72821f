' Holds the invoice window's commands for producing outputs from the current document and running
' its electronic-invoice workflow: a DOCX built from a template, the CONAI print, links to the
' related stock, accounting and payment forms, cancelling the printed state, and creating, sending
' and checking the e-invoice XML. Most commands first save through FSave and then hand the work to
' ClsObj, the document object behind the window. After any change of state they copy
' ClsObj.StatoFattura into SuperRadioButtonStato so the screen matches the object. Create, send
' and verify all build the XML path the same way, from Gea.GetPath_EFATTURE plus
' ClsObj.GetNomeFileFatturaPA, so the send and verify steps find the file that the create step
' wrote.
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor
Imports IxleTro
Imports ClsB_BaseUC_Gruppi

Partial Public Class InvoiceWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Chooses a DOCX template and asks the user to confirm. It then saves and has ClsObj fill the
    ''' template, but only for a document that already has a number.
    ''' </summary>
    Public Sub GeneraDocWord()
        Dim FileName As String
        Dim Messaggio As String

        ' The template name comes from the invoice-type combo: a combo value X gives
        ' APPLICATION_PATH\FATTURA_X.DOCX.
        FileName = [Global].APPLICATION_PATH + "\FATTURA_" + GetComboBox_Value(ComboTipoFattura, True) + ".DOCX"
        Messaggio = ""
        ' If no type-specific template exists, its path is kept in Messaggio so the confirmation
        ' can tell the user it may be created. The path then falls back to the generic
        ' FATTURA.DOCX.
        If IO.IOExist(FileName) = False Then
            Messaggio = [Global].Traduci("E' anche possibile definire un modello per ogni tipo documento configurando il file", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
            Messaggio += FileName
            FileName = [Global].APPLICATION_PATH + "\FATTURA.DOCX"
        End If

        ' The second check tests the fallback. If neither file exists, the command stops and shows
        ' the last path it tried.
        If IO.IOExist(FileName) = False Then
            Call [Global].Messaggio([Global].Traduci("Operazione non consentita", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf + [Global].Traduci("File non trovato", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf + FileName, "", True, False, False)
        Else
            Dim Testo As String
            Dim Risultato As System.Windows.Forms.DialogResult
            Testo = ""
            Testo += [Global].Traduci("Sta per essere generato un documento in formato Microsoft Word", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
            Testo += Messaggio + vbCrLf
            Testo += [Global].Traduci("Si vuole procedere ?", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
            Risultato = GlobalF35.Wpf_MessageBox(Testo, "", Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False)
            If Risultato = Forms.DialogResult.Yes Then
                ' Grid events stay off while saving and generating, and they are turned back on
                ' after the save attempt whether or not FSave succeeded.
                DataGridEvent_Enabled = False
                If FSave(False) = True Then
                    Dim SS As String
                    Try
                        ' A number of zero means the document has not been numbered yet, and the
                        ' user is told to print it first.
                        If ClsObj.Num_Es.Numero = 0 Then
                            Call [Global].Messaggio("Prima di procedere occorre stampare il documento", "", True, False, False)
                        Else
                            ' The wait cursor is cleared on both the success path and the Catch
                            ' path, so a failed generation does not leave the window looking busy.
                            Me.Cursor = Cursors.Wait
                            ClsObj.GeneraFileDoc(FileName)
                            Me.Cursor = Nothing
                        End If
                    Catch ex As Exception
                        SS = "SS"
                        Me.Cursor = Nothing
                        Call [Global].Messaggio(ex.Message, "", True, False, False)
                    End Try
                End If
                DataGridEvent_Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Saves with FSave(True) and prints the CONAI layout, but only after the user has chosen a
    ''' print type.
    ''' </summary>
    Public Sub StampaConai()
        If FSave(True) = True Then
            If ClsObj.Print_WPF_SelectPrintType() = True Then
                Me.Cursor = Cursors.Wait
                ClsObj.Stampa("CONAI", True, False)
                Me.Cursor = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' A RifMovMag of zero means no stock movement is linked yet, so the user is told it will
    ''' appear after saving or printing. Otherwise the linked movement opens.
    ''' </summary>
    Public Sub GestioneMovMag(ByVal sender As Object, ByVal e As System.EventArgs)
        If ClsObj.RifMovMag = 0 Then
            Call Messaggio("Il movimento sarà creato, se dovuto, solo dopo il salvataggio/la stampa", "", True, False, False)
        Else
            Call ALRINO.FormGestioneMovMag(ClsObj.RifMovMag)
        End If
    End Sub
    ''' <summary>
    ''' Opens the payment schedule for the customer/supplier code shown in the link control, using
    ''' the window's KeyID.
    ''' </summary>
    Public Sub GestioneScadenzario(ByVal sender As Object, ByVal e As System.EventArgs)
        Call ALRINO.FormGestionePagamentiDaFatture(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, False, KeyID)
    End Sub
    ''' <summary>
    ''' Works like GestioneMovMag, but for the linked accounting movement in RifMovCont.
    ''' </summary>
    Public Sub GestioneMovCont(ByVal sender As Object, ByVal e As System.EventArgs)
        If ClsObj.RifMovCont = 0 Then
            Call Messaggio("Il movimento sarà creato, se dovuto, solo dopo il salvataggio/la stampa", "", True, False, False)
        Else
            Call ALRINO.FormGestioneMovCont(ClsObj.RifMovCont)
        End If
    End Sub

    ''' <summary>
    ''' Cancels the printed state after a confirmation that warns the schedule and the accounting
    ''' and stock movements will be removed.
    ''' </summary>
    Public Sub AnnullaStampa()
        Dim Testo As String
        Dim Risultato As System.Windows.Forms.DialogResult
        Testo = ""
        Testo += [Global].Traduci("L'annullamento della stampa del documento comporta la cancellazione dello scadenzario, dei movimenti contabili e dei movimenti di magazzino", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
        Testo += [Global].Traduci("Si vuole procedere ?", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
        Risultato = GlobalF35.Wpf_MessageBox(Testo, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False)
        If Risultato = Forms.DialogResult.Yes Then
            ' The flag is cleared before FSave so the save stores the unprinted state. The
            ' checkbox and the status radio change only if the save succeeds.
            ClsObj.DocumentoStampato = False
            If FSave(False) = True Then
                Me.CheckBoxStampata.IsChecked = False
                Me.SuperRadioButtonStato.SelectedIndex = ClsObj.StatoFattura
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates the e-invoice XML. It makes sure the document is saved and numbered, asks for
    ''' confirmation of the target path, writes the file through ClsObj and reloads the window.
    ''' FSalva records whether one more save is still needed before the XML is written.
    ''' </summary>
    Public Sub CreaFatturaPA()
        Dim FSalva As Boolean
        Dim Risultato As System.Windows.Forms.DialogResult
        Dim Testo As String


        Dim NumFattura As Long
        Dim FileXmlDaCreare As String


        FSalva = True
        ' When the number typed in UC_NumDoc differs from ClsObj's number, the document is saved
        ' first. For example, an object number of 0 with 15 typed means FSalva becomes False after
        ' a successful save. If the save fails, FSalva stays True and the save is tried again
        ' before writing.
        If [Global].Conv(ClsObj.Num_Es.Numero, VariantType.Long, "") <> [Global].Conv(UC_NumDoc.TxtNumero.Text, VariantType.Long, "") Then
            If FSave(False) = True Then
                FSalva = False
            End If
        End If

        ' If the document is still unnumbered, the user must agree to numbering, and No ends the
        ' whole command. On agreement the document is marked printed and stored with Salva.
        If ClsObj.Num_Es.Numero = 0 Then
            Testo = ""
            Testo += [Global].Traduci("Sta per essere assegnato il numero al documento", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
            Testo += [Global].Traduci("Si vuole procedere ?", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
            Risultato = GlobalF35.Wpf_MessageBox(Testo, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False)
            If Risultato = Forms.DialogResult.No Then Exit Sub
            If FSave(False) = True Then
                ClsObj.DocumentoStampato = True
                ClsObj.Salva(True, Nothing, Nothing, 0, False, 0, True)
                FSalva = False
            End If
        End If

        ' The number is captured here so the window can be reloaded by KeyID once the XML has been
        ' written.
        NumFattura = ClsObj.Numero

        ' GetNomeFileFatturaPA gets True here but False in the send and verify commands.
        FileXmlDaCreare = Gea.GetPath_EFATTURE + "\" + Conv(ClsObj.GetNomeFileFatturaPA(True), VariantType.String, "")

        Testo = ""
        Testo += [Global].Traduci("Sarà creato il file", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
        Testo += vbCrLf
        Testo += FileXmlDaCreare + vbCrLf
        Testo += vbCrLf
        Testo += [Global].Traduci("Si vuole procedere ?", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
        Risultato = GlobalF35.Wpf_MessageBox(Testo, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False)
        ' Answering No empties the path, so the block below is skipped and no file is written.
        If Risultato = Forms.DialogResult.No Then FileXmlDaCreare = ""
        If FileXmlDaCreare <> "" Then

            Call LabelEstr_SetText(UC_MenuBar.LabelEstr, "Elaborazione in corso", True)
            Me.Cursor = Cursors.Wait
            If FSalva = True Then
                FSave(False)
            End If
            Dim Firma As Boolean
            Firma = True
            ' This check only shows a warning; the XML is created whatever it finds.
            CreaFatturaPA_VerificaDatiMancanti()
            ClsObj.CreaFatturaPA(FileXmlDaCreare, False, Nothing)

            ' Reloading the controls from the saved number makes the window show any changes made
            ' while the XML was produced.
            KeyID = CStr(NumFattura)
            CaricaControlli()

            Call LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
            Me.Cursor = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Skipped for self-invoices. Otherwise it reads the billing customer's record and warns about
    ''' missing delivery data.
    ''' </summary>
    Public Sub CreaFatturaPA_VerificaDatiMancanti()
        If ClsObj.IsAutoFattura = False Then
            Dim RsAnag As LormeTo.AnagRead
            RsAnag = LormeTo.Gea.GetAnagRead(ClsObj.CliForFat)
            ' Applies only when a VAT number is present and the tax code is shorter than 16
            ' characters. For example, a VAT number with an 11-character tax code is checked,
            ' while a 16-character tax code skips the check.
            If Conv(RsAnag.PartitaIva, VariantType.String, "") <> "" And Len(Conv(RsAnag.CodFiscale, VariantType.String, "")) < 16 Then
                ' The warning appears only when the destination code equals the constant compared
                ' here and the invoice email is empty.
                If RsAnag.CodDestinatarioFatturaPA = "0000000" And Conv(RsAnag.EmailFattCli, VariantType.String, "") = "" Then
                    Call Messaggio("Sulla scheda anagrafica del cliente manca Codice destinatario/PEC per invio Fattura", "", True, False, False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends the existing XML by email to the address configured for e-invoice delivery. If no
    ''' address is set, it only shows an explanation of how to set one.
    ''' </summary>
    Public Sub InviaFatturaPA()
        Dim Testo As String

        Dim FileXmlDaInviare As String


        If Gea.GetGBL_EFATT_INVIOSDI_PEC = "" Then
            Testo = [Global].Traduci("Inserire nelle impostazioni l'indirizzo email del destinatario", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
            Testo += vbCrLf

            Testo += "Il file XML di fattura elettronica generato può essere inviato direttamente all'Agenzia delle Entrate oppure al proprio provider che lo tratterà per l'inoltro" + vbCrLf
            Testo += "Usare questa funzione solo in alternativa all'importazione del file su 'Fatture e Corrispettivi' o altre piattaforme dedicate" + vbCrLf
            Testo += "Per inviarlo direttamente all'Agenzia delle Entrate occorre inserire l'indirizzo PEC fornito oppure 'sdi01@pec.fatturapa.it' valido solo per il primo invio" + vbCrLf
            Testo += "L'AdE accetta messaggi solo se il mittente usa un indirizzo PEC attivo, in caso contrario il messaggio viene ignorato" + vbCrLf
            Testo += "Per inviarlo al proprio provider si deve richiedere a questo le modalità e l'indirizzo email a cui devono essere inviati i files"

            Call [Global].Messaggio(Testo, "", True, False, False)
        Else
            ' A configured address that fails ControllaEmail stops the send and is shown back to
            ' the user.
            If ControllaEmail(Gea.GetGBL_EFATT_INVIOSDI_PEC) = False Then
                Call Messaggio(Traduci("Indirizzo EMail non corretto (non deve contenere spazi)", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf + Gea.GetGBL_EFATT_INVIOSDI_PEC, "", True, False, False)
            Else

                ' One particular configured address triggers a warning that it can be used only
                ' once, but the send still goes ahead.
                If Gea.GetGBL_EFATT_INVIOSDI_PEC = "sdi01@pec.fatturapa.it" Then
                    Call Messaggio(Gea.GetGBL_EFATT_INVIOSDI_PEC + " può essere utilizzato una sola volta pena lo scarto dell'invio" + vbCrLf + "Verificare sulla propria casella di posta elettronica se è stato comunicato un indirizzo alternativo", "", True, False, False)
                End If

                ' The file must already exist in the e-invoice folder, normally written earlier by
                ' CreaFatturaPA.
                FileXmlDaInviare = Gea.GetPath_EFATTURE + "\" + Conv(ClsObj.GetNomeFileFatturaPA(False), VariantType.String, "")
                If IO.IOExist(FileXmlDaInviare) = True Then
                    ' Opens the XML with its associated program so the user can inspect it. The
                    ' confirmation text below expects the user to have seen it.
                    Call ExecuteWinCmd(FileXmlDaInviare, "", False, True)

                    Dim Risultato As System.Windows.Forms.DialogResult

                    Testo = ""
                    Testo += [Global].Traduci("Sta per essere inviato", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                    Testo += FileXmlDaInviare + vbCrLf
                    Testo += vbCrLf
                    Testo += [Global].Traduci("Continuare solo dopo avere verificato il contenuto del flusso che dovrebbe essere stato visualizzato", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                    Testo += [Global].Traduci("Se non è stato mostrato alcun file o se non si è certi del contenuto interrompere subito questa operazione", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                    Testo += vbCrLf
                    Testo += [Global].Traduci("Procedendo all'inoltro il file potrà essere acquisito come documento definitivo tuttavia il semplice invio non garantisce l'acquisizione del documento da parte del sistema", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                    Testo += [Global].Traduci("Sarà necessario verificare in seguito la propria casella di posta per esaminare la risposta di accettazione/rifiuto", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                    Testo += [Global].Traduci("Consultare https://www.agenziaentrate.gov.it per maggiori dettagli", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                    Testo += vbCrLf
                    Testo += [Global].Traduci("Si vuole procedere ?", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                    Risultato = GlobalF35.Wpf_MessageBox(Testo, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False)
                    If Risultato = Windows.Forms.DialogResult.Yes Then
                        ' Sends from the company email username with the XML attached. The status
                        ' then moves to InviataSDI and the radio is synced.
                        Call InvioEMail(GetCOMPANY_EMAIL_USERNAME, Gea.GetGBL_EFATT_INVIOSDI_PEC, "Invio file " + Conv(ClsObj.GetNomeFileFatturaPA(False), VariantType.String, ""), "Fatturazione Elettronica", "", "", "", FileXmlDaInviare, False, False, False, False, "", False, System.Net.Mail.MailPriority.Normal, 0, False, False, Nothing, "")

                        ClsObj.CambiaStatoFattura(GEA_StatoFatturaClienti.InviataSDI, "")
                        SuperRadioButtonStato.SelectedIndex = ClsObj.StatoFattura
                    End If
                Else
                    Call Messaggio(Traduci("File non trovato", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf + Conv(FileXmlDaInviare, VariantType.String, ""), "", True, False, False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends the XML through the web-service route, passing the intermediary code, user and
    ''' password from settings. Only the exact return "OK" counts as success.
    ''' </summary>
    Public Sub InviaFatturaPA_SDI()
        Dim FileXmlDaInviare As String
        Dim Testo As String
        Dim Ritorno As String


        FileXmlDaInviare = Gea.GetPath_EFATTURE + "\" + Conv(ClsObj.GetNomeFileFatturaPA(False), VariantType.String, "")
        If IO.IOExist(FileXmlDaInviare) = True Then


            Ritorno = ClsB_Base.Reflection.EFatturaToSDI_InviaFileXML(FileXmlDaInviare, LormeTo.Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_CODICE, LormeTo.Gea.GetGBL_EFATT_INVIOSDI_USER, LormeTo.Gea.GetGBL_EFATT_INVIOSDI_PWD)


            ' On success the status becomes InviataSDI and the radio is updated before the
            ' confirmation message is shown.
            If Ritorno = "OK" Then
                ClsObj.CambiaStatoFattura(GEA_StatoFatturaClienti.InviataSDI, "")
                SuperRadioButtonStato.SelectedIndex = ClsObj.StatoFattura
                Call [Global].Messaggio("Operazione eseguita correttamente", "", True, False, False)
            Else
                Testo = ""
                Testo += [Global].Traduci("Operazione non consentita", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                ' Any other return string is passed through translation and shown, together with
                ' guidance on enabling the web-service link.
                Testo += [Global].Traduci(Ritorno, [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                Testo += vbCrLf
                Testo += [Global].Traduci("Verificare se il proprio provider dispone di integrazione tramite Web Service o API e nel caso richiedere le proprie credenziali", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                Testo += [Global].Traduci("Quindi richiedere al servizio di Assistenza di AlriNo di attivare la comunicazione diretta tramite Web Service", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                Testo += vbCrLf
                Call [Global].Messaggio(Testo, "", True, False, False)
            End If
        Else
            Call Messaggio(Traduci("File non trovato", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf + Conv(FileXmlDaInviare, VariantType.String, ""), "", True, False, False)
        End If
    End Sub
    ''' <summary>
    ''' Asks the web service for the outcome of the file sent for this document and maps the reply
    ''' onto the invoice status.
    ''' </summary>
    Public Sub VerificaFatturaPA_SDI()
        Dim FileXmlDaInviare As String
        Dim Testo As String
        Dim Ritorno As String


        FileXmlDaInviare = Gea.GetPath_EFATTURE + "\" + Conv(ClsObj.GetNomeFileFatturaPA(False), VariantType.String, "")
        If IO.IOExist(FileXmlDaInviare) = True Then

            Ritorno = ClsB_Base.Reflection.EFatturaToSDI_VerificaEsito(FileXmlDaInviare, LormeTo.Gea.GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_CODICE, LormeTo.Gea.GetGBL_EFATT_INVIOSDI_USER, LormeTo.Gea.GetGBL_EFATT_INVIOSDI_PWD)
            ' "SCA" sets RifiutataSDI and "OK" sets AccettataSDI.
            If Ritorno = "SCA" Then
                ClsObj.CambiaStatoFattura(GEA_StatoFatturaClienti.RifiutataSDI, "")
                SuperRadioButtonStato.SelectedIndex = ClsObj.StatoFattura
            ElseIf Ritorno = "OK" Then
                ClsObj.CambiaStatoFattura(GEA_StatoFatturaClienti.AccettataSDI, "")
                SuperRadioButtonStato.SelectedIndex = ClsObj.StatoFattura
            ElseIf Ritorno = "OK_MC" Then
                ClsObj.CambiaStatoFattura(GEA_StatoFatturaClienti.AccettataSDI, "MC")
                SuperRadioButtonStato.SelectedIndex = ClsObj.StatoFattura
                Call [Global].Messaggio("Il documento è stato accettato ma non è stato consegnato al destinatario", "", True, False, False)
            Else
                Testo = ""
                Testo += [Global].Traduci("Operazione non consentita", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                Testo += [Global].Traduci(Ritorno, [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                Testo += vbCrLf
                Testo += [Global].Traduci("Verificare se il proprio provider dispone di integrazione tramite Web Service o API e nel caso richiedere le proprie credenziali", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                Testo += [Global].Traduci("Quindi richiedere al servizio di Assistenza di AlriNo di attivare la comunicazione diretta tramite Web Service", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf
                Testo += vbCrLf
                Call [Global].Messaggio(Testo, "", True, False, False)
            End If
        Else
            ' The check is keyed on the local file, so without the XML file no outcome can be
            ' requested.
            Call Messaggio(Traduci("File non trovato", [Global].GlobalLanguage.ENGLISH, True, True, False) + vbCrLf + Conv(FileXmlDaInviare, VariantType.String, ""), "", True, False, False)
        End If

    End Sub

End Class
