' Moves one customer invoice's data between the window's controls and an invoice object held in
' ClsObj, in the direction given by the mode argument. In read-properties mode it builds a new
' invoice object from KeyID, presets profile defaults when KeyID is 0, fills every control and
' then shows totals and read-only audit fields. In read-form mode it can ask for confirmation,
' copies each control back into the object through the same list of BindControl calls, and saves
' the invoice together with its rows and signatures. ClsObj, KeyID and the row count stored at
' load are shared between the two modes. Since the object is only built in the read-properties
' branch, that call has to come before a read-form call.
Imports ClsB_Base.Global
Imports LormeTo.Gea
Imports System.Windows.Markup

Partial Public Class InvoiceWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Returns True when the binding, and in read-form mode the save, completed; returns False when
    ''' saving fails, when the user declines, or whenever SaltaScritturaRecord is set, in either
    ''' direction.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True, Optional ByVal SaltaScritturaRecord As Boolean = False) As Boolean

        If Direction = ClsB_Base.Global.GlobalIOMode.IOLeggiProprieta Then
            ' Replaces ClsObj with a fresh instance loaded for KeyID and tied to the rows list
            ' view, so anything held in memory by the previous object is no longer referenced.
            ClsObj = New LormeTo.FatturaClienti(KeyID, True, Nothing, Nothing, False, Nothing, Nothing, UC_ListWiewRighe)
            ' The row count at load is kept so the save branch can tell whether rows were added or
            ' removed, e.g. 5 rows loaded and 6 at save.
            AssociaControlli_Read_NRighe = ClsObj.FattureCliente_Righe.Count
            ' KeyID 0 means a new invoice, so profile defaults are applied only here and never
            ' overwrite a stored record.
            If KeyID = 0 Then
                ' When the profile is limited to one reference customer, that code becomes both
                ' the billing and the destination customer.
                If LormeTo.Gea.Profili_GestisciSoloClienteDiRiferimento <> "" Then
                    Dim Cod_Cliente_Default As String = LormeTo.Gea.Profili_GestisciSoloClienteDiRiferimento
                    ClsObj.CliForFat = Cod_Cliente_Default
                    ' Each customer code is assigned and then passed to its matching Cambio
                    ' method, billing first and destination second; keep each pair in this order.
                    ClsObj.CambioCliForFat(Cod_Cliente_Default, False)
                    ClsObj.CliForDest = Cod_Cliente_Default
                    ClsObj.CambioCliForDest(Cod_Cliente_Default)
                End If
                If LormeTo.Gea.Profili_ProgettoDiRiferimento <> "" Then
                    ' The profile project may be a ';'-separated list: a single code such as "P1"
                    ' is set and the combo is locked, while "P1;P2" leaves the project free to
                    ' choose.
                    If InStr(LormeTo.Gea.Profili_ProgettoDiRiferimento, ";") = 0 Then
                        ClsObj.Progetto = LormeTo.Gea.Profili_ProgettoDiRiferimento
                        UC_Documenti_DatiFatt1.Combo_Progetto.IsEnabled = False
                    End If
                End If
            End If
        End If

        ' Write-back mode: controls are read into ClsObj and the object is saved further down.
        If Direction = ClsB_Base.Global.GlobalIOMode.IOLeggiForm Then
            ' Forcing KeyID to 0 on insert makes the save create a new record rather than update
            ' the one last loaded.
            If IsInsert Then
                KeyID = 0
            End If
            If ChiediConferma Then
                ' No is the default button; leaving through Exit Function without assigning a
                ' result returns False, and nothing is bound or saved.
                If ClsB_Base.GlobalF35.Wpf_MessageBox(ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False), Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then Exit Function
            End If
        End If

        '***********************
        'DATI GENERALI
        '***********************
        '-Num_Es
        BindControl(Direction, ClsObj.TipoDocumento, ComboTipoFattura, 2, "", "TF_TIPO")
        ' Each BindControl call works in whichever direction is passed; the last argument is a
        ' descriptive text, sometimes a field code such as TF_TIPO_ES and sometimes a full
        ' sentence.
        BindControl(Direction, ClsObj.Num_Es.Serie, UC_NumDoc.TxtSerie, 1, "", "TF_TIPO_ES")
        BindControl(Direction, ClsObj.Num_Es.Numero, UC_NumDoc.TxtNumero, 0, "", "TF_NUMERO_ES")
        ' Uses And rather than AndAlso, so both sides are evaluated, but the tooltip is only set
        ' when loading a document whose number is still 0.
        If Direction = ClsB_Base.Global.GlobalIOMode.IOLeggiProprieta And ClsObj.Num_Es.Numero = 0 Then
            UC_NumDoc.TxtNumero.ToolTip = ClsB_Base.Global.Traduci("Lasciando '0' il numero progressivo sarà assegnato in automatico al momento della stampa del documento (Consigliato)", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False)
        End If
        BindControl(Direction, ClsObj.Num_Es.Ext, UC_NumDoc.TxtExt, 50, "", "TF_TIPOEXT_ES")
        BindControl(Direction, ClsObj.Num_Es.Data, UC_NumDoc.DateDataDoc, 0, "", "TF_DATAFAT_ES")
        BindControl(Direction, ClsObj.DataReg, DateTimeDataReg, 0, "", "Data Registrazione")
        BindControl(Direction, ClsObj.DataComp, DateTimeDataComp, 0, "", "Data Competenza")
        BindControl(Direction, ClsObj.DataLiqIVA, DateTimeDataLiqIVA, 0, "", "Data Liquidazione IVA")
        '-Cliente
        BindControl(Direction, ClsObj.CliForFat, UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod, 5, "", "TF_CLIFAT")
        ' The destination customer is bound separately from the billing customer, so the two can
        ' differ.
        BindControl(Direction, ClsObj.CliForDest, UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod, 5, "", "TF_CLISPED")
        BindControl(Direction, ClsObj.CodSedeOp, UC_Documenti_CliFor1.TextCodSedeOp, 3, "", "TF_CODSEDEOP")

        ' These shipping address fields belong to DatiAnagSped and are shown in the address
        ' control inside the customer panel.
        BindControl(Direction, ClsObj.DatiAnagSped.RagSoc, UC_Documenti_CliFor1.UC_DatiAnag1.TxtRagSoc, 30, "", "TF_RAGSOC")
        BindControl(Direction, ClsObj.DatiAnagSped.RagSoc2, UC_Documenti_CliFor1.UC_DatiAnag1.TxtRagSoc2, 30, "", "TF_RAGSOC2")
        BindControl(Direction, ClsObj.DatiAnagSped.Indi, UC_Documenti_CliFor1.UC_DatiAnag1.TxtIndi, 30, "", "TF_INDI")
        BindControl(Direction, ClsObj.DatiAnagSped.Indi2, UC_Documenti_CliFor1.UC_DatiAnag1.TxtIndi2, 30, "", "TF_INDI2")
        BindControl(Direction, ClsObj.DatiAnagSped.Zip, UC_Documenti_CliFor1.UC_DatiAnag1.TxtCAP, 10, "", "TF_ZIP")
        BindControl(Direction, ClsObj.DatiAnagSped.Com, UC_Documenti_CliFor1.UC_DatiAnag1.TxtCom, 30, "", "TF_COM")
        BindControl(Direction, ClsObj.DatiAnagSped.Prov, UC_Documenti_CliFor1.UC_DatiAnag1.TxtProv, 2, "", "TF_PROV")
        BindControl(Direction, ClsObj.DatiAnagSped.Naz, UC_Documenti_CliFor1.UC_DatiAnag1.ComboNaz, 30, "", "TF_NAZ")
        'Vs Riferimento
        BindControl(Direction, ClsObj.VsRif, TxtVsRif, 50, "", "TF_VSRIF")
        BindControl(Direction, ClsObj.ModuloStampaAlternativa, ComboModuloStampa, 20, "", "TF_MODULO_STAMPA")
        '-Tipo Fattura
        BindControl(Direction, ClsObj.StatoFattura, SuperRadioButtonStato, 0, "", "TF_TIPOFAT")
        BindControl(Direction, ClsObj.RitAcc, TxtRitAcc, 0, "", "TF_RITACC")
        BindControl(Direction, ClsObj.RitCassaProf, TxtRitCassaProf, 0, "", "TF_RITENASARCO")
        ' After binding, the panel is disabled and the text reset to "0" in both directions: on
        ' load the box shows 0 whatever was stored, and on save the value bound is the one read
        ' before this reset.
        PanelRitCassaProf.IsEnabled = False
        TxtRitCassaProf.Text = "0"

        BindControl(Direction, ClsObj.IVAxCassa, CheckBoxIVAxCassa, 0, "", "TF_IVAXCASSA")
        BindControl(Direction, ClsObj.SplitPayment, CheckBoxSplitPayment, 0, "", "TF_IVAINSOSPENSIONE")
        BindControl(Direction, ClsObj.FattServizi, CheckBoxFattServizi, 0, "", "TF_FATT_DI_SERVIZI")
        BindControl(Direction, ClsObj.FatturaDiNoleggio, CheckBoxFattNoleggio, 0, "", "TF_FATT_DI_NOLEGGIO")
        BindControl(Direction, ClsObj.FatturaDiTurismo, CheckBoxFattTurismo, 0, "", "TF_FATT_DI_TURISMO")
        BindControl(Direction, ClsObj.IncludiSempreInSpesometro, CheckBoxSpesometroAggiungi, 0, "", "TF_SPESOMETRO_INCLUDI_SEMPRE")
        BindControl(Direction, ClsObj.TogliSempreDaSpesometro, CheckBoxSpesometroTogli, 0, "", "TF_SPESOMETRO_TOGLI_SEMPRE")

        '-Pagamento e Banca
        BindControl(Direction, ClsObj.Pagam, UC_Documenti_DatiFatt1.Combo_Pagam, 3, "", "TF_PAGAM")
        BindControl(Direction, ClsObj.PagamConv, UC_Documenti_DatiFatt1.TxtPagamConv, 250, "", "TF_PAGAMCONV")
        ' The due-dates text reuses the TF_PAGAMCONV description of the field above.
        BindControl(Direction, ClsObj.Documenti_Scadenze_RigheSuTesto, UC_Documenti_DatiFatt1.TxtScadenze, 1000, "", "TF_PAGAMCONV")
        BindControl(Direction, ClsObj.BancaAppoggio.Banca, UC_Documenti_DatiFatt1.TxtBancaAppoggio, 70, "", "TF_BANCAAPP")
        BindControl(Direction, ClsObj.BancaAppoggio.IBAN, UC_Documenti_DatiFatt1.TxtIBAN, 50, "", "TF_IBAN")
        BindControl(Direction, ClsObj.BancaAppoggio.BIC, UC_Documenti_DatiFatt1.TxtBIC, 11, "", "TF_IBAN")
        BindControl(Direction, ClsObj.ContoCorrente, ComboContoCorrente, 5, "", "TF_CONTOCORRENTE")
        ' The description explains that MAV codes are filled in automatically, one per due date,
        ' separated by ';'.
        BindControl(Direction, ClsObj.CodiciMAV, TxtCodiciMAV, 100, "", "I codici MAV sono assegnati automaticamente nel caso di pagamento per MAV" & vbCrLf & "Nel caso di più scadenze saranno inclusi più codici separati da ';'" & vbCrLf & "Questi valori non devono essere modificati dall'utente")

        '-Dati Fattura
        BindControl(Direction, ClsObj.Valuta, UC_Documenti_DatiFatt1.Combo_Divisa, 4, "", "TF_VALUTA")
        BindControl(Direction, ClsObj.IVA.Esenz, UC_Documenti_DatiFatt1.Combo_Esenz, 3, "", "TF_ESENZ")
        BindControl(Direction, ClsObj.IVA.PercIVA, UC_Documenti_DatiFatt1.TxtPercIVA, 0, "", "TF_PERCIVA")

        ' In read-form mode this still reads the combo even when it was locked earlier for a
        ' single profile project.
        BindControl(Direction, ClsObj.Progetto, UC_Documenti_DatiFatt1.Combo_Progetto, 10, "", "TF_PROGETTO")
        BindControl(Direction, ClsObj.Lingua, UC_Documenti_DatiFatt1.SuperRadioButton_Lingua, 0, "", "TF_LINGUA")
        BindControl(Direction, ClsObj.Agente, UC_Documenti_DatiFatt1.Combo_Agente, 5, "", "TF_AGENTE")
        BindControl(Direction, ClsObj.SubAgente, UC_Documenti_DatiFatt1.Combo_SubAgente, 5, "", "TF_SUBAGENTE")
        BindControl(Direction, ClsObj.SEGNALATORE, UC_Documenti_DatiFatt1.Combo_Segnalatore, 5, "", "TF_SEGNALATORE")
        BindControl(Direction, ClsObj.DataLiqProvv, DateTimeDataLiqProvv, 0, "", "TF_DATA_LIQPROVV")
        BindControl(Direction, ClsObj.SpTrasp, UC_Documenti_DatiFatt1.TxtSpTrasp, 0, "", "TF_SPTRASP")
        BindControl(Direction, ClsObj.SpImb, UC_Documenti_DatiFatt1.TxtSpImb, 0, "", "TF_SPIMB")
        BindControl(Direction, ClsObj.SpMontaggio, UC_Documenti_DatiFatt1.TxtSpMontaggio, 0, "", "TF_SPMONTAGGIO")
        BindControl(Direction, ClsObj.SpIncasso, UC_Documenti_DatiFatt1.TxtSpIncasso, 0, "", "TF_SPINCASSO")
        BindControl(Direction, ClsObj.ScontoAgg, UC_Documenti_DatiFatt1.TxtScontoAgg, 0, "", "TF_SCONTOAGG")
        BindControl(Direction, ClsObj.AnticipoPagato, UC_Documenti_DatiFatt1.TxtAnticipoPagato, 0, "", "TF_PAGATO")
        BindControl(Direction, ClsObj.SpBolli, TxtSpBolli, 0, "", "Bolli applicati in fattura")

        '-Dati Fattura Collegata
        Dim Tip As String = "Per Note di Credito e Fatture di conguaglio contiene il riferimento a fatture precedentemente trasmesse" & vbCrLf & "Per Autofatture contiene il riferimento alla fattura passiva ricevuta" & vbCrLf & "Questi dati vengono riportati sul file xml di Fattura Elettronica"
        ' The same explanatory text serves as the description for both the linked invoice number
        ' and its date.
        BindControl(Direction, ClsObj.FattureCollegate_Numero, TextFattureCollegate_Numero, 20, "", Tip)
        BindControl(Direction, ClsObj.FattureCollegate_Data, DateTimeDataFattureCollegate_Data, 0, "", Tip)

        '-Dati Sped
        BindControl(Direction, ClsObj.Mezzo, UC_Documenti_DatiSped1.SuperRadioButton_TrasportoACura, 0, "", "TF_MEZZO")
        BindControl(Direction, ClsObj.Vettore, UC_Documenti_DatiSped1.Combo_Vettore, 5, "", "TF_VETTORE")
        BindControl(Direction, ClsObj.Porto, UC_Documenti_DatiSped1.ComboPorto, 20, "", "TF_PORTO")
        BindControl(Direction, ClsObj.Resa, UC_Documenti_DatiSped1.ComboResa, 20, "", "TF_RESA")
        BindControl(Direction, ClsObj.Via, UC_Documenti_DatiSped1.TxtVia, 30, "", "TF_VIA")
        BindControl(Direction, ClsObj.DataCons, UC_Documenti_DatiSped1.DateTimePicker_DatiSped, 0, "", "TF_DATACONS")
        BindControl(Direction, ClsObj.AspettoBeni, UC_Documenti_DatiSped1.TxtAspetto, 0, "", "TF_ASPETTO")
        BindControl(Direction, ClsObj.NColli, UC_Documenti_DatiSped1.TxtColli, 0, "", "TF_NCOLLI")
        BindControl(Direction, ClsObj.Peso, UC_Documenti_DatiSped1.TxtPeso, 0, "", "TF_PESO")
        BindControl(Direction, ClsObj.CodSSCC, UC_Documenti_DatiSped1.TxtCodSSCC, 0, "", "Codice SSCC Trasporto Merce")
        BindControl(Direction, ClsObj.PercConai, UC_Documenti_DatiSped1.TxtPercConai, 0, "", "TF_PERCCONAI")
        ' The warehouse is bound through a link-table control rather than a text box.
        BindControl(Direction, ClsObj.Magaz, LinkTable_Magaz, 0, "", "TF_MAGAZ")
        BindControl(Direction, ClsObj.InizioTrasp, DateTimePicker_OraInizTrasp, 0, "", "TF_INIZIOTRASP")

        '-FPA Ordine Acquisto
        BindControl(Direction, ClsObj.FPA_OrdAcq_Num, TextPA_ORDACQ_NUM, 20, "", "TF_PA_ORDACQ_NUM")
        BindControl(Direction, ClsObj.FPA_OrdAcq_Data, TextPA_ORDACQ_DATA, 10, "", "TF_PA_ORDACQ_DATA")
        BindControl(Direction, ClsObj.FPA_NumItem, TextPA_NUMITEM, 20, "", "TF_PA_ORDACQ_RIGA")
        BindControl(Direction, ClsObj.FPA_CodiceCommessaConvenzione, TextPA_COD_COMMESSA_CONVENZIONE, 100, "", "TF_PA_CODICE_COMMESSA")
        BindControl(Direction, ClsObj.FPA_CodiceCUP, TextPA_CUP, 15, "", "TF_PA_CUP")
        BindControl(Direction, ClsObj.FPA_CodiceCIG, TextPA_CIG, 15, "", "TF_PA_CIG")
        BindControl(Direction, ClsObj.FPA_CodiceContratto, TextPA_Contratto, 15, "", "TF_PA_CIG")

        '-Campi Jolly
        BindControl(Direction, ClsObj.Jolly.J1, UC_Documenti_Jolly1.TxtANJolly1, 50, "", "TF_AN_JOLLY1")
        BindControl(Direction, ClsObj.Jolly.J2, UC_Documenti_Jolly1.TxtANJolly2, 50, "", "TF_AN_JOLLY2")
        BindControl(Direction, ClsObj.Jolly.J3, UC_Documenti_Jolly1.TxtANJolly3, 50, "", "TF_AN_JOLLY3")
        BindControl(Direction, ClsObj.Jolly.J4, UC_Documenti_Jolly1.TxtANJolly4, 50, "", "TF_AN_JOLLY4")
        BindControl(Direction, ClsObj.Jolly.J5, UC_Documenti_Jolly1.TxtANJolly5, 50, "", "TF_AN_JOLLY5")
        BindControl(Direction, ClsObj.Jolly.J6, UC_Documenti_Jolly1.TxtANJolly6, 50, "", "TF_AN_JOLLY6")
        BindControl(Direction, ClsObj.Jolly.J7, UC_Documenti_Jolly1.TxtANJolly7, 50, "", "TF_AN_JOLLY7")
        BindControl(Direction, ClsObj.Jolly.J8, UC_Documenti_Jolly1.TxtANJolly8, 50, "", "TF_AN_JOLLY8")
        BindControl(Direction, ClsObj.Jolly.J9, UC_Documenti_Jolly1.TxtANJolly9, 50, "", "TF_AN_JOLLY9")
        BindControl(Direction, ClsObj.Jolly.J10, UC_Documenti_Jolly1.TxtANJolly10, 50, "", "TF_AN_JOLLY10")

        '-Num Partita
        BindControl(Direction, ClsObj.Num_Partita.Serie, UC_NumPartita.TxtSerie, 1, "", "TF_TIPO_PARTITA")
        BindControl(Direction, ClsObj.Num_Partita.Numero, UC_NumPartita.TxtNumero, 0, "", "TF_NUMERO_PARTITA")
        BindControl(Direction, ClsObj.Num_Partita.Ext, UC_NumPartita.TxtExt, 50, "", "TF_TIPOEXT_PARTITA")
        BindControl(Direction, ClsObj.Num_Partita.Data, UC_NumPartita.DateDataDoc, 0, "", "TF_DATAFAT_PARTITA")

        '-Nome File Allegato
        Dim Tip2 As String = "Allega il file a xml di fattura elettronica da inviare a Sistema Di Interscambio" & vbCrLf & "Non tutti i tipi di file vengono accettati da SDI." & vbCrLf & "Per inviare più file o tipi non gestiti creare un file ZIP che li contiene tutti" & vbCrLf & "ATTENZIONE !! Allegare file non previsti da SDI può comportare lo scarto integrale delle fattura inviata" & vbCrLf & "In caso di rifiuto da parte del sistema, togliere i files allegati ed inviarli al cliente attraverso altri mezzi"
        ' Tip2 describes how attachments sent with the electronic invoice xml should be handled,
        ' including zipping several files.
        BindControl(Direction, ClsObj.NomeFileAllegato1_XmlEFatt, SuperTextNomeFileAllegato1_XmlEFatt, 90, "", Tip2)

        BindControl(Direction, ClsObj.Note, TxtNote, 0, "", "TF_NOTE")
        BindControl(Direction, ClsObj.NoteDoc, TxtNoteDoc, 0, "", "TF_NOTEDOC")
        ' The three note-printing checkboxes share the TF_NOTEDOC description with the document
        ' notes.
        BindControl(Direction, ClsObj.StNoteTesta, CheckBoxStNoteTesta, 0, "", "TF_NOTEDOC")
        BindControl(Direction, ClsObj.StNoteCoda, CheckBoxStNoteCoda, 0, "", "TF_NOTEDOC")
        BindControl(Direction, ClsObj.NonStampareNoteRighe, CheckBoxNonStampareNoteRighe, 0, "", "TF_NOTEDOC")

        '-Dati ACL
        BindControl(Direction, ClsObj.CLERK_TARGA, TxtTarga, 15, "", "")
        BindControl(Direction, ClsObj.CLERK_KM, TxtKM, 0, "", "")

        ' The fields below are bound only on load, so they are displayed and never written back
        ' from the form.
        If Direction = ClsB_Base.Global.GlobalIOMode.IOLeggiProprieta Then
            ' Totals are computed before the status fields are shown.
            Call ValorizzaTotaliFattura()
            BindControl(Direction, ClsObj.DocumentoStampato, CheckBoxStampata, 0, "", "")
            BindControl(Direction, ClsObj.Fatturata, CheckBoxFatturata, 0, "", "")
            BindControl(Direction, ClsObj.RifMovMag, TxtRifMovMag, 0, "", "")
            BindControl(Direction, ClsObj.RifMovCont, TxtRifMovCont, 0, "", "")
            CheckBoxNotUpdatable.Visibility = Windows.Visibility.Visible
            ' With accounting enabled the checkbox shows the inverse of IsUpdatable(False): an
            ' updatable invoice leaves it unchecked, a non-updatable one checks it. Otherwise the
            ' checkbox, first made visible, is hidden again.
            If GBL_CONTABILITA = True Then
                Dim Val As Boolean = ClsB_Base.Global.Conv(ClsObj.IsUpdatable(False), Microsoft.VisualBasic.VariantType.Boolean, "")
                Select Case Val
                    Case True
                        Val = False
                    Case False
                        Val = True
                End Select
                ' Val is a local copy, so the checkbox is display-only and its state never reaches
                ' ClsObj.
                BindControl(Direction, Val, CheckBoxNotUpdatable, 0, "", "")
            Else
                CheckBoxNotUpdatable.Visibility = Windows.Visibility.Hidden
            End If

            BindControl(Direction, ClsObj.Operatore, TxtOperatore, 0, "", "")
            BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod, 0, "", "")
        End If

        ' Stops after binding in either mode: in read-form mode the object already holds the form
        ' values but is not saved, and the menu bar is not linked.
        If SaltaScritturaRecord Then Return False

        If Direction = ClsB_Base.Global.GlobalIOMode.IOLeggiForm Then
            ' BB goes to Salva as its fifth argument. It is set when rows were accessed through
            ' list-view row management, when the row count differs from the one stored at load, or
            ' when the global flag asks for rows to be rewritten every time.
            Dim BB As Boolean = ClsObj.LoadListView_RowManagement_Accesso_Avvenuto
            If AssociaControlli_Read_NRighe <> ClsObj.FattureCliente_Righe.Count Then BB = True
            If GBL_DB_RISCRIVISEMPRERIGHEDOC Then BB = True
            ' The save takes the menu bar's skip-validation setting and the code box text
            ' converted to String; a result greater than 0 is treated as failure.
            Dim R As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, Microsoft.VisualBasic.VariantType.String, ""), BB, 0, True)
            If R > 0 Then
                ' On failure the errors are shown and the rows reported by validation are
                ' highlighted in the list, so the user can see which details to correct.
                ClsObj.WPF_VisuaErrore()
                UC_ListWiewRighe.Righe_Evidenzia(ClsObj.Salva_ValidaClasseDettagli_ErroriRiga)
                Return False
            Else
                ' The three signatures are handled only after a successful save, so a failed save
                ' leaves them untouched.
                ClsObj.Signature_LoadAndSave(FirmaCompilatore, FirmaConducente, FirmaDestinatario, False)
            End If
        End If

        ' Reached after a load, or after a confirmed and successful save, so the menu bar always
        ' points at the current invoice object.
        UC_MenuBar.SetClsLink(ClsObj)
        Return True

    End Function

End Class
