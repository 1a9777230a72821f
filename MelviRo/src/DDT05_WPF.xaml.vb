' Edits one service contract record in a WPF dialog, identified by the key held in KeyList. On
' load, AssociaControlliKey and AssociaControlli copy the key and then the record fields into the
' controls. Saving runs the same two methods in update mode, key first, so the record is rebuilt
' from KeyList and filled from the controls before Salva. The invoice and expiry-notice commands
' save first through FSave, while the billing-date and article changes write directly and close
' the dialog with DialogResult True on success. A company-name check switches the layout, and the
' invoicing to a pro-forma with separate commission rows.
Imports System.Windows

Public Class ServiceInvoiceWindow

    ''' <summary>
    ''' Key of the record being edited, shared by every method; each one builds a fresh
    ''' LormeTo.Assistenza from it, and CreaFattura and CambiaCodiceArticolo overwrite its fields so
    ''' the window keeps pointing at the changed record.
    ''' </summary>
    Private KeyList As LormeTo.Assistenza_Chiave
    ''' <summary>
    ''' True when the window opens to insert a new record; it keeps the key panel editable, makes
    ''' key fields read back from the controls on save, and enables the overwrite warning in
    ''' AssociaControlli.
    ''' </summary>
    Private IsInsert As Boolean
    Private ClsObj As LormeTo.Assistenza

    ''' <summary>
    ''' Builds the window for one key, wires the menu-bar save, exit and delete events to this
    ''' window's handlers, and sets up lookups, combos and panels before the Loaded event fills the
    ''' controls.
    ''' </summary>
    Sub New(ByVal iKeyList As LormeTo.Assistenza_Chiave, ByVal iIsInsert As Boolean)

        ' Inizializzazione Oggetti
        ' Necessaria  per la visualizzazione degli oggetti nella finestra
        InitializeComponent()

        KeyList = iKeyList
        IsInsert = iIsInsert

        ClsB_Base.GlobalF35.SetWindow(Me, "Gestione Assistenza", True, True)
        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)
        ' A throwaway Assistenza built with no key is passed to the menu bar here; the real record
        ' is linked later by SetClsLink in AssociaControlli.
        UC_MenuBar.SetControl(IsInsert, New LormeTo.Assistenza(Nothing, Nothing), False, Nothing, False, True, False, False)
        ' The save, exit and delete events of both menu bars share one set of handlers, so the OK
        ' path is always btnOk_Click.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        UC_MenuBarPopup.SetControl(False, False, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        CreaBarraMenu()

        GarroNor.ALRINO.SetLinkTables(LinkTableCliFor, LormeTo.GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        GarroNor.ALRINO.SetLinkTables(LinkTableCodArt, LormeTo.GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo o Tipo Assistenza", "", True, True, False)
        LinkTableCodArt.TxtDesc.Background = Media.Brushes.White
        ' Matches the length 35 passed to BindControl for the description in AssociaControlliKey.
        LinkTableCodArt.TxtDesc.MaxLength = 35

        LormeTo.Gea.SetComboBox_Variante(ComboVariante)
        ' The variant and commission panels are hidden rather than collapsed, so the layout keeps
        ' their space.
        If LormeTo.Gea.GBL_VARIANTI = False Then
            PanelVariante.Visibility = Visibility.Hidden
        End If
        LormeTo.Gea.SetComboBox_Esenzione(ComboEsenz)
        If LormeTo.Gea.GBL_PROVVIGIONI = False Then
            PanelProvvigioni.Visibility = Visibility.Hidden
        End If

        ' Dopo aver inizializzato la combo di variante
        If UCase(Mid(ClsB_Base.Global.GetCOMPANY_NAME, 1, 15)) = "VERDI GIANLUIGI" Then
            ' provvigioni da fatturare con separate voci di fattura
            PanelProvvigioni.Visibility = Visibility.Visible
            ' The commission panel is relabelled here, but its fields still bind to ProvvAg,
            ' ImpProvvAg, ProvvSub and ImpProvvSub in AssociaControlli.
            LabelProvvAg.Text = "Rete   / Multi"
            LabelProvvSub.Text = "DBServ / Contab._Prod."
            ' Moves 100 units of width from the notes box to the serial number box, so the total
            ' row width stays the same.
            TextNote.Width = TextNote.Width - 100
            TextMatr.Width = TextMatr.Width + 100
        End If

        ' When editing, the key cannot be changed from the screen; AssociaControlliKey also skips
        ' reading it back in update mode.
        If IsInsert = False Then PanelKey.IsEnabled = False
        DataUltMod.IsEnabled = False

        ' Permesso Modifica Anagrafica (non di config)
        If ClsB_Base.Form.IsFormPermit(Name, "", ClsB_Base.FormPermit_Verify.Scrittura) = True Then
        Else
            ' Without write permission the popup OK button is hidden; CreaBarraMenu checks the
            ' same permission before adding the functions menu.
            UC_MenuBarPopup.BtnOK.Visibility = Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Fills the key controls before the record fields, since AssociaControlli loads its record
    ''' from KeyList.
    ''' </summary>
    Private Sub LIST01_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Visualizza)
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.Visualizza)
    End Sub

    Sub CodCliforChanged(ByVal Cod As String, ByVal DR As DataRow)
        ' cambiato il codice cliente

    End Sub

    ''' <summary>
    ''' Adds the functions menu only for users with write permission; the billing-date and article
    ''' entries point at parameterless methods, the others at event-style handlers.
    ''' </summary>
    Sub CreaBarraMenu()
        ' Menu delle funzioni
        If ClsB_Base.Form.IsFormPermit(Name, "", ClsB_Base.FormPermit_Verify.Scrittura) = True Then
            Dim mnuf As Controls.MenuItem
            mnuf = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None)
            mnuf.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Verifica e Invio Avviso di Scadenza", AddressOf AvvisoScadenza, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
            mnuf.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Invio Email Avviso di Scadenza", AddressOf AvvisoScadenzaHTML, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
            mnuf.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Fattura il Servizio", AddressOf CreaFattura, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
            mnuf.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Cambio Data Fatturazione", AddressOf CambiaDataFatturazione, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
            mnuf.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Cambio Codice Articolo / Descrizione", AddressOf CambiaCodiceArticolo, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
            UC_MenuBar.AddMenu(mnuf)
        End If
    End Sub

    ''' <summary>
    ''' Asks for a new billing date, starting from the one shown, and writes it straight to the
    ''' stored record without saving the other fields on screen.
    ''' </summary>
    Sub CambiaDataFatturazione()
        Dim Value As String
        Dim InDate As Date
        Dim Cls As LormeTo.Assistenza

        ' Cambio Data
        Value = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire la nuova data", "", ClsB_Base.Global.Conv(DataFatturazione.DateValue, VariantType.String, ""), False)
        ' An empty answer, as from a cancelled input box, leaves everything unchanged.
        If Value = "" Then
            ' non si fa nulla
        Else
            InDate = ClsB_Base.Global.Conv(Value, VariantType.Date, "")
            ' Dates before the year 2000 are rejected, so a value that does not convert to a real
            ' recent date is refused here.
            If InDate.Year < 2000 Then
                ClsB_Base.Global.Messaggio("Inserire una data valida", "", True, False, False)
            Else
                ' Modifica                
                Cls = New LormeTo.Assistenza(KeyList, Nothing)
                ' A zero result means the change was stored; the dialog then closes with True so
                ' the caller can refresh.
                If Cls.CambioDataFatturazione(InDate) = 0 Then
                    ' aggiornato correttamente
                    DialogResult = True
                Else
                    ClsB_Base.Global.Messaggio("Modifica non consentita. Potrebbe essere già presente una registrazione con gli stessi valori", "", True, False, False)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Asks for either an article code or a free description and rewrites the record's article; a
    ''' code found in the warehouse also brings its description.
    ''' </summary>
    Sub CambiaCodiceArticolo()
        Dim NewCodice As String = ""
        Dim NewDescri As String
        Dim Cls As LormeTo.MagaRead
        Dim Cls2 As LormeTo.Assistenza

        NewDescri = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire il Codice Articolo o la Descrizione", "", "", False)
        Cls = New LormeTo.MagaRead(NewDescri, "*", ClsB_Base.Global.GlobalLanguage.Italiano)
        ' If the text is an existing code, e.g. a code whose article has a description, NewCodice
        ' becomes that code and NewDescri the article's description; otherwise NewCodice stays
        ' empty and the text is kept as the description.
        If Cls.Exist = True Then
            ' Inserire il Codice Articolo e non la descizione
            NewCodice = NewDescri
            NewDescri = Cls.Descri
        End If

        If NewDescri = "" Then
            ' non si fa nulla
        Else

            ' Modifica                
            Cls2 = New LormeTo.Assistenza(KeyList, Nothing)
            ' CambioCodiceArticolo works on the record loaded from the old key, so KeyList still
            ' holds the old code at this point.
            If Cls2.CambioCodiceArticolo(NewCodice, NewDescri) = 0 Then

                ' aggiornato correttamente
                If UCase(Mid(ClsB_Base.Global.GetCOMPANY_NAME, 1, 15)) = "VERDI GIANLUIGI" Then
                    ' For the matching company, the key is moved to the new code and description
                    ' and the record reloaded under it, then saved again if found.
                    KeyList.CodArt = NewCodice
                    KeyList.Descri = NewDescri
                    Cls2 = New LormeTo.Assistenza(KeyList, Nothing)
                    If Cls2.Exist Then Cls2.Salva(True, Nothing, Nothing, "", False)
                End If

                DialogResult = True
            Else
                ClsB_Base.Global.Messaggio("Modifica non consentita. Potrebbe essere già presente una registrazione con gli stessi valori", "", True, False, False)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Menu handler for the plain expiry notice; unlike the HTML one it asks no confirmation.
    ''' </summary>
    Sub AvvisoScadenza(ByVal sender As System.Object, ByVal e As System.EventArgs)

        InviaAvvisoScadenza(False)

    End Sub
    Sub AvvisoScadenzaHTML(ByVal sender As System.Object, ByVal e As System.EventArgs)

        InviaAvvisoScadenza(True)

    End Sub
    ''' <summary>
    ''' Saves the current screen without asking, then sends the expiry notice for the saved record;
    ''' a failed or refused save sends nothing.
    ''' </summary>
    Sub InviaAvvisoScadenza(ByVal isHTML As Boolean)
        Dim Messaggio As String
        Dim Cls As LormeTo.Assistenza

        ' Only the HTML email asks for confirmation, with No as the default button.
        If isHTML = True Then
            ' Chiede la conferma
            Messaggio = "Si vuole inviare la notifica di scadenza del servizio ?"
            If ClsB_Base.GlobalF35.Wpf_MessageBox(Messaggio, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then
            Else
                Exit Sub
            End If
        End If

        ' Salva se inserimento o modifica
        If FSave(False) Then

            ' Reloads the record from KeyList after the save so the notice uses the stored values.
            Cls = New LormeTo.Assistenza(KeyList, Nothing)
            Cls.InviaAvvisoScadenza(isHTML, True, False)

        End If

    End Sub

    ''' <summary>
    ''' Saves the record, builds and stores a customer invoice from it, then moves the contract's
    ''' billing date forward by its months and opens the new invoice.
    ''' </summary>
    Sub CreaFattura(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Messaggio As String

        ' Chiede la conferma
        Messaggio = "Si vuole creare la fattura ?"
        If ClsB_Base.GlobalF35.Wpf_MessageBox(Messaggio, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then
        Else
            Exit Sub
        End If

        Dim MsgErroreFatturazione As String = "Non è stata fatturata l'assistenza"

        ' Salva se inserimento o modifica
        If FSave(False) Then

            Dim Cls As New LormeTo.Assistenza(KeyList, Nothing)
            Dim NumFattura As Integer = 0

            ' crea fattura con il prodotto di servizio assistenza
            Dim OFat As New LormeTo.FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
            OFat.TipoDocumento = LormeTo.Gea.GBL_TIPOFATTURA_FATTURA
            OFat.Num_Es.Data = Cls.GetChiave.DataFatturazione
            OFat.DataReg = Cls.GetChiave.DataFatturazione
            OFat.DataComp = Cls.GetChiave.DataFatturazione
            OFat.CliForFat = Cls.GetChiave.CliFor
            OFat.CambioCliForFat(Cls.GetChiave.CliFor, False)
            OFat.CliForDest = Cls.GetChiave.CliFor
            OFat.CambioCliForDest(Cls.GetChiave.CliFor)

            ' For the matching company the document becomes a pro-forma dated today, and the rows
            ' are built here instead of by CreaRigaFatturazione.
            If UCase(Mid(ClsB_Base.Global.GetCOMPANY_NAME, 1, 15)) = "VERDI GIANLUIGI" Then
                OFat.TipoDocumento = LormeTo.Gea.GBL_TIPOFATTURA_FATTURAPROFORMA
                OFat.Num_Es.Data = Now.Date
                OFat.DataReg = Now.Date
                OFat.DataComp = Now.Date

                Dim DataFatturazione As Date = Cls.GetChiave.DataFatturazione
                Dim OPRod As New LormeTo.Maga(Cls.GetChiave.CodArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                ' riga relativa al servizio
                Dim ORiga As LormeTo.Documenti_Riga = Nothing
                ORiga.SetDefault()
                ORiga.Art = Cls.GetChiave.CodArt
                ORiga.DescrArt = Cls.GetChiave.Descri
                ' Any "aaaa" in the description is replaced by the billing year, so a text with
                ' "aaaa" becomes one with that year.
                ORiga.DescrArt = ORiga.DescrArt.Replace("aaaa", Year(DataFatturazione))
                ORiga.Qta.Qta = Cls.Qta.Qta
                ORiga.Pre.Prezzo = Cls.Pre.Prezzo
                ORiga.Iva = Cls.Iva
                ' The ProvvAg value is added to the unit price, e.g. price 100 and ProvvAg 20 give
                ' a row at 120, noted as a network configuration.
                If Cls.Pre.ProvvAg > 0 Then
                    ORiga.Pre.Prezzo = ORiga.Pre.Prezzo + Cls.Pre.ProvvAg
                    ORiga.Note = "Configurazione Rete/Cloud"
                End If
                ' A failed row only shows the error message; the invoice is still saved below.
                If OFat.AggiungiRigaDaProdotto(ORiga) > 0 Then ClsB_Base.Global.Messaggio(MsgErroreFatturazione, "", True, False, False)

                ' Adds a second row at quantity 1 using article ASSANNC, priced at the ImpProvvSub
                ' amount.
                If Cls.Pre.ImpProvvSub > 0 Then
                    ' riga relativa alle provvigioni subagenzia che si fattura 1 volta all'anno
                    Dim OPRod2 As New LormeTo.Maga("ASSANNC", False, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    ' riga relativa al servizio
                    Dim ORiga2 As LormeTo.Documenti_Riga = Nothing
                    ORiga2.SetDefault()
                    ORiga2.Art = OPRod2.Codice
                    ORiga2.DescrArt = OPRod2.Descri
                    ORiga2.DescrArt = ORiga2.DescrArt.Replace("aaaa", Year(DataFatturazione))
                    ORiga2.Qta.Qta = 1
                    ORiga2.Pre.Prezzo = Cls.Pre.ImpProvvSub

                    If OFat.AggiungiRigaDaProdotto(ORiga2) > 0 Then ClsB_Base.Global.Messaggio(MsgErroreFatturazione, "", True, False, False)
                End If

                ' Adds another row at quantity 1 using article ASSANNMLT, priced at the ImpProvvAg
                ' amount.
                If Cls.Pre.ImpProvvAg > 0 Then
                    ' riga relativa alle provvigioni rete che si fattura 1 volta all'anno (max 10 a fine contratto/anno)
                    Dim OPRod2 As New LormeTo.Maga("ASSANNMLT", False, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    ' riga relativa al servizio
                    Dim ORiga2 As LormeTo.Documenti_Riga = Nothing
                    ORiga2.SetDefault()
                    ORiga2.Art = OPRod2.Codice
                    ORiga2.DescrArt = OPRod2.Descri
                    ORiga2.DescrArt = ORiga2.DescrArt.Replace("aaaa", Year(DataFatturazione))
                    ORiga2.Qta.Qta = 1
                    ORiga2.Pre.Prezzo = Cls.Pre.ImpProvvAg

                    If OFat.AggiungiRigaDaProdotto(ORiga2) > 0 Then ClsB_Base.Global.Messaggio(MsgErroreFatturazione, "", True, False, False)
                End If

                ' dopo la fattura
                If Cls.QtaAScalare < 9 Then
                    ' diminui la quantità a scalare per non farla più fatturare con provvigione agente
                    Cls.QtaAScalare = 0
                    Cls.Salva(True, Nothing, Nothing, "", False)
                End If

            Else
                Dim ORiga As LormeTo.Documenti_Riga
                ' For the other companies the record builds its own invoice row.
                ORiga = Cls.CreaRigaFatturazione()
                If OFat.AggiungiRigaDaProdotto(ORiga) > 0 Then ClsB_Base.Global.Messaggio(MsgErroreFatturazione, "", True, False, False)
            End If

            Dim Err As Integer
            ' A save error shows a message but does not stop the rest; only a nonzero invoice
            ' number below moves the contract on.
            Err = OFat.Salva(True, Nothing, Nothing, 0, True, -1, True)
            If Err > 0 Then
                ClsB_Base.Global.Messaggio(MsgErroreFatturazione, "", True, False, False)
            End If


            NumFattura = OFat.Numero

            ' Invoice number zero is taken as no invoice stored, and the contract dates are left
            ' as they are.
            If NumFattura <> 0 Then

                Dim NewDataFatturazione As DateTime
                Dim NewDataFineServizio As DateTime


                NewDataFatturazione = Cls.GetChiave.DataFatturazione
                ' AddMonths keeps the day of the month when it exists, else uses the month's last
                ' day, so a date on the 31st plus one month can land on the 28th, 29th or 30th.
                NewDataFatturazione = NewDataFatturazione.AddMonths(Cls.Mesi)

                NewDataFineServizio = Cls.DataInizioServizio
                ' The new service end is counted from the service start, not from the old billing
                ' date.
                NewDataFineServizio = NewDataFineServizio.AddMonths(Cls.Mesi)

                Err = Cls.AggiornaData(NewDataFatturazione, NewDataFineServizio)
                ' On failure the key keeps the old billing date, so the window goes on showing the
                ' record that actually exists.
                If Err > 0 Then
                    ' non può cambiare data se la registrazione esiste già
                    ClsB_Base.Global.Messaggio("Il canone di assistenza non è stato marcato come fatturato", "", True, False, False)
                    NewDataFatturazione = KeyList.DataFatturazione
                End If

                ' Visualizza le variazioni
                KeyList.DataFatturazione = NewDataFatturazione

                ' Reloading from the updated key shows the record as stored after AggiornaData,
                ' before the final silent save.
                AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Visualizza)
                AssociaControlli(ClsB_Base.Global.GlobalIOMode.Visualizza)

                ' Salva con il nuovo numero di fatturazione
                FSave(False)

                ' Apre la finestra della fattura con il numero validato
                GarroNor.ALRINO.FormGestioneFattureCliente(NumFattura)

            End If

        End If


    End Sub

    ''' <summary>
    ''' Saves key and fields without closing the window, returning True only when AssociaControlli
    ''' completes; the window is disabled meanwhile and its previous enabled state restored
    ''' afterwards.
    ''' </summary>
    Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim OldEn As Boolean

        ' Salva se inserimento o modifica
        OldEn = IsEnabled()
        IsEnabled = False
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Aggiorna)
        ' The function result is set here; a refused confirmation or a failed save leaves it
        ' False.
        FSave = AssociaControlli(ClsB_Base.Global.GlobalIOMode.Aggiorna, ChiediConferma)
        IsEnabled = OldEn
    End Function

    ''' <summary>
    ''' Makes the key panel editable again, which the constructor disables when not inserting.
    ''' </summary>
    Sub ModKey()
        PanelKey.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Moves the key fields between KeyList and the controls; in update mode they are read back
    ''' only when inserting, so an existing record keeps its key.
    ''' </summary>
    Sub AssociaControlliKey(ByVal Direction As ClsB_Base.Global.GlobalIOMode)
        Dim ClsKey As LormeTo.Assistenza


        ' Codice e chiave
        If Direction = ClsB_Base.Global.GlobalIOMode.Visualizza Or IsInsert = True Then
            ' Ricava la chiave al volo in caso debba ancora inserire il record
            Dim R As New LormeTo.Assistenza()
            R.SetDefaultListaChiavi()

            ' The last argument names the database field each control maps to, here the customer
            ' code.
            ClsB_Base.Global.BindControl(Direction, KeyList.CliFor, LinkTableCliFor, 5, "", "AS_CLIFOR")
            ClsB_Base.Global.BindControl(Direction, KeyList.DataFatturazione, DataFatturazione, 0, "", "AS_DATAINIZIO")

            ClsB_Base.Global.BindControl(Direction, KeyList.CodArt, LinkTableCodArt.TxtCod, 18, "", "AS_CODART")
            ClsB_Base.Global.BindControl(Direction, KeyList.Descri, LinkTableCodArt.TxtDesc, 35, "", "AS_DESCRART")
            ClsB_Base.Global.BindControl(Direction, KeyList.Var, ComboVariante, 4, "", "AS_VAR")

        End If

        ' The object built here from the key is not used further in this method.
        ClsKey = New LormeTo.Assistenza(KeyList, Nothing)

    End Sub

    ''' <summary>
    ''' Loads the record from KeyList, then moves its fields between record and controls in the
    ''' given direction; in update mode it confirms, saves, and returns False if the save is refused
    ''' or fails.
    ''' </summary>
    Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim ClsHead As LormeTo.Assistenza
        Dim MsgConfirm As String
        Dim Err As Integer


        ' The record is rebuilt from KeyList, so AssociaControlliKey must run first in update mode
        ' or a new key from the screen is ignored.
        ClsHead = New LormeTo.Assistenza(KeyList, Nothing)

        ' Controlli prima di salvare
        If Direction = ClsB_Base.Global.GlobalIOMode.Aggiorna Then

            Dim Ris As Forms.DialogResult

            If ChiediConferma = True Then
                MsgConfirm = ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?")
                If IsInsert = True Then
                    ' When inserting over a key that already exists, the usual question becomes an
                    ' overwrite warning.
                    If ClsHead.Exist = True Then
                        MsgConfirm = ""
                        MsgConfirm = MsgConfirm & ClsB_Base.Global.Traduci("Attenzione !!") & " " & ClsB_Base.Global.Traduci("Esiste già una registrazione con lo stesso codice o chiave") & vbNewLine
                        MsgConfirm = MsgConfirm & ClsB_Base.Global.Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                Ris = ClsB_Base.GlobalF35.Wpf_MessageBox(MsgConfirm, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False)
                If Ris = Forms.DialogResult.Yes Then
                    ' ok vai avanti a salvare
                Else
                    ' Leaves without binding or saving; the result stays False, which FSave and
                    ' btnOk_Click treat as not saved.
                    Exit Function
                End If

            End If

        End If

        ClsB_Base.Global.BindControl(Direction, ClsHead.DataInizioServizio, DataInizioPeriodo, 0, "", "AS_DATA_PRIMO_GG_PERIODO")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Mesi, TextMesi, 0, "", "AS_MESI")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Qta.Qta, TextQta, 0, "", "AS_QTA")
        ClsB_Base.Global.BindControl(Direction, ClsHead.QtaAScalare, TextQtaAScalare, 0, "", "AS_QTAMAX_ASCALARE")
        ClsB_Base.Global.BindControl(Direction, ClsHead.ServizioSospeso, CheckBoxServizioSospeso, 0, "", "AS_SERVIZIO_SOSPESO")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Pre.Prezzo, TextPrezzo, 0, "", "AS_PREZZO")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Pre.Sc1, TextSc1, 0, "", "AS_SC1")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Pre.Sc2, TextSc2, 0, "", "AS_SC2")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Pre.Sc3, TextSc3, 0, "", "AS_SC3")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Pre.ProvvAg, TxtPercProvvAg, 0, "", "AS_PROVVAG")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Pre.ImpProvvAg, TxtImpProvvAg, 0, "", "AS_IMPPROVVAG")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Pre.ProvvSub, TxtPercProvvSub, 0, "", "AS_PROVVSUB")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Pre.ImpProvvSub, TxtImpProvvSub, 0, "", "AS_IMPPROVVSUB")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Iva.Esenz, ComboEsenz, 3, "", "AS_ESENZ")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Iva.PercIVA, TextPercIVA, 0, "", "AS_PERCIVA")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Note, TextNote, 0, "", "AS_NOTE")
        ClsB_Base.Global.BindControl(Direction, ClsHead.Matr, TextMatr, 0, "", "AS_MATR")

        ' Shows the first line of the serial number label text returned by the record.
        LabelMatr.Text = ClsB_Base.Global.RigaCampoMemo(ClsHead.GetLabelMatr(), 1)

        If Direction = ClsB_Base.Global.GlobalIOMode.Visualizza Then
            ' Particolare da associare solo se lettura
            ClsB_Base.Global.BindControl(Direction, ClsHead.DataUltMod, DataUltMod, 0, "", "")
        End If

        If Direction = ClsB_Base.Global.GlobalIOMode.Aggiorna Then
            ' The menu bar's flag decides whether Salva skips its validation checks; a positive
            ' error code means nothing was stored.
            Err = ClsHead.Salva(UC_MenuBar.SaltaControlliValidazione)
            If Err > 0 Then
                AssociaControlli = False
                Exit Function
            End If
        End If

        ' The menu bar gets the loaded or saved record, replacing the empty one passed in the
        ' constructor.
        UC_MenuBar.SetClsLink(ClsHead)
        AssociaControlli = True

    End Function

    ''' <summary>
    ''' Deletes the record for the key on screen; on error it shows the record's error and leaves
    ''' the window open, otherwise it closes with True.
    ''' </summary>
    Public Sub EliminaRecord()
        Dim ClsHead As LormeTo.Assistenza
        Dim Err As Integer

        ' Il controllo FSave con la modalità aggiornamento
        ' associa la chiave 
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Aggiorna)
        ClsHead = New LormeTo.Assistenza(KeyList, Nothing)
        Err = ClsHead.Elimina(Nothing)
        If Err > 0 Then
            ClsHead.WPF_VisuaErrore()
            Exit Sub
        End If

        DialogResult = True
    End Sub

    ''' <summary>
    ''' Closes without saving; the caller sees DialogResult False.
    ''' </summary>
    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub

    ''' <summary>
    ''' Saves with confirmation and closes with True only if the save succeeds, so a refused or
    ''' failed save keeps the window open.
    ''' </summary>
    Private Sub btnOk_Click()

        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Aggiorna)
        If AssociaControlli(ClsB_Base.Global.GlobalIOMode.Aggiorna) = False Then Exit Sub
        DialogResult = True
    End Sub


End Class
