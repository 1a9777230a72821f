' Moves the data of one registry record between a LormeTo.Anag object and the WPF controls of this
' window, in both directions, through a single method. A Read call builds a new ClsObj from KeyCod
' and the two list views and records how many alternate addresses it loaded. A Write call first
' checks for a duplicate key on insert, asks the user to confirm, and may prepend a split-payment
' note; it then passes the same long list of BindControl calls with Direction set to Write and
' finally calls ClsObj.Salva. The write path uses ClsObj and the recorded count, and both are set
' only by a Read call, so a Read must come before any Write.
Imports System.Windows
Imports System.Windows.Input

Partial Public Class AnagraficaWindow2
    Inherits System.Windows.Window

    ''' <summary>
    ''' Returns True after a completed read or a save whose result is not above zero. It returns
    ''' False when the user declines, when an insert key already exists (both paths use Exit
    ''' Function, which leaves the default Boolean False), or when Salva returns a positive number.
    ''' ChiediConferma set to False skips the duplicate check and the question, but not the
    ''' split-payment note or the save.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' The wait cursor is set before any work, and every return path below resets Cursor to
        ' Nothing.
        Cursor = Cursors.Wait
        ' Lets pending UI messages run so that the wait cursor is drawn before the record is
        ' loaded or saved.
        ClsB_Base.Form.DoEvents()
        If Direction = ClsB_Base.Global.GlobalIOMode.Read Then
            ' ClsObj is created only here, so every later line that reads ClsObj depends on an
            ' earlier Read call. The object is built from KeyCod together with the marketing and
            ' alternate-address list views.
            ClsObj = New LormeTo.Anag(KeyCod, _
                        True, Nothing, Nothing, Nothing, , _
                        UC_ListWiewMarketing, UC_ListWiewIndAlt)
            ' Keeps the number of alternate addresses as loaded. The Write branch near the end
            ' compares this number with the current count to decide whether the rows must be
            ' written again.
            AssociaControlli_Read_IndAlts = ClsObj.IndAlts.Count
        End If
       
        ' The Write preparation runs before any field is bound. Work done here, such as the note
        ' change below, is therefore what BindControl sees when it writes.
        If Direction = ClsB_Base.Global.GlobalIOMode.Write Then
            If ChiediConferma = True Then
                ' Msg starts as the confirmation question. It is replaced only when an insert
                ' finds an existing key, and in that case the function exits before the question
                ' is asked.
                Dim Msg As String = ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?", , , , False)

                ' The duplicate check runs only on insert and only when confirmation is requested.
                ' A call with ChiediConferma set to False never reaches it.
                If IsInsert = True Then
                    'Insert 
                    Dim Anag As New LormeTo.AnagRead(KeyCod, "*")
                    If Anag.Exist = True Then
                        Msg = ""
                        ' Builds a two-line message: the translated warning, the translated
                        ' duplicate text, then KeyCod converted to a string with "" as its
                        ' fallback, and a new line.
                        Msg = String.Concat(Msg, ClsB_Base.Global.Traduci("Attenzione !!", , , , False), " ", ClsB_Base.Global.Traduci("Esiste già una registrazione con lo stesso codice o chiave", , , , False), " : ") + ClsB_Base.Global.Conv(KeyCod, VariantType.String, "") + vbNewLine
                        Msg += ClsB_Base.Global.Traduci("Inserimento impossibile !", , , , False)
                        ' The cursor is reset and the function returns False without binding or
                        ' saving anything. The user's input stays in the controls.
                        ClsB_Base.Global.Messaggio(Msg, "", True, False, False)
                        Cursor = Nothing
                        Exit Function
                    End If
                End If


                ' The default button is Button2, which is No in a YesNo box, so pressing Enter
                ' does not save. A Yes answer goes on through the empty Then branch.
                If ClsB_Base.GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
                Else
                    ' A No answer, or any answer other than Yes, leaves the function with False
                    ' and the controls unchanged.
                    Cursor = Nothing
                    Exit Function
                End If
            End If


            ' The checkbox is read straight from the control here. This happens before it is bound
            ' to ClsObj.SplitPayment further down, and the Write branch runs this check even when
            ' ChiediConferma is False.
            If CheckIVASosp.IsChecked = True Then
                ' InStr returns 0 when the text is not found, and UCase makes the test ignore
                ' case. For example, a note "Grazie" becomes the legal sentence, a new line, then
                ' "Grazie". On the next save the note contains "scissione", which UCase turns into
                ' SCISSIONE, so the sentence is never added twice.
                If InStr(UCase(TextNoteFatturaEstero.Text), "SCISSIONE") = 0 Then
                    TextNoteFatturaEstero.Text = "Operazione con 'scissione dei pagamenti' di cui all'art.17ter, D.P.R.633/72" & vbNewLine & TextNoteFatturaEstero.Text
                End If
            End If
        End If
         
        ' This tooltip is set on every call, whatever the direction.
        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbNewLine & _
                               "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice" & vbNewLine & _
                               "Se non inserito verrà assegnato un progressivo"


        ' Every BindControl call receives the same Direction, so this one list serves both loading
        ' and saving. To add a field, add a single call here with the ClsObj property, the
        ' control, and the optional numeric and tooltip arguments. The main-address block binds
        ' DatiAnag members to the controls inside UC_DatiAnag1, each with the same literal
        ' tooltip.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.RagSoc, UC_DatiAnag1.TxtRagSoc, 30, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.RagSoc2, UC_DatiAnag1.TxtRagSoc2, 30, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.Indi, UC_DatiAnag1.TxtIndi, 30, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.Indi2, UC_DatiAnag1.TxtIndi2, 30, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.Zip, UC_DatiAnag1.TxtCAP, 10, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.Com, UC_DatiAnag1.TxtCom, 30, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        ' The province is the only field in the main-address block that is passed 2 as its numeric
        ' argument. The legal-address block below does the same for its province.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.Prov, UC_DatiAnag1.TxtProv, 2, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.Naz, UC_DatiAnag1.ComboNaz, 30, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.Telefono, UC_DatiAnag1.TextTelefono, 30, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.Fax, UC_DatiAnag1.TextFax, 15, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.EMail, UC_DatiAnag1.SuperTextEmail, 90, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnag.Web, UC_DatiAnag1.SuperTextWeb, 90, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        ' From here on, the last argument is sometimes literal text and sometimes a string shaped
        ' like AN_REFERENTE. Both are passed to BindControl as they stand.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Referente, TextReferente, 30, , "AN_REFERENTE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Cellulare, TxtCellulare, 30, , "AN_CELLULARE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Skype, SuperTextSkype, 90, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")

        ' Date, checkbox and radio-button controls are bound with the numeric argument left out.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DataDiNascita, DateTimeDataNascita, , , "AN_DATA_NASCITA")

        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Cliente, ChkCliente, , , "AN_CLIENTE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Fornitore, ChkFornitore, , , "AN_FORNITORE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.NonAttivo, ChkNonAttivo, , , "AN_NONATTIVO")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.ContattareIl, DateTimeContattareIl, , , "AN_CONTATTAREIL")

        ' Tax identifiers are bound with 15 and 16 as their numeric arguments. The bank fields
        ' below, which come from ClsObj.BANCAAPP, are bound with their own values.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PartitaIva, TextPIVA, 15, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.CodFiscale, TextCFisc, 16, , "Indicare i dati anagrafici dell'azienda" & vbNewLine & "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.CodDestinatarioFatturaPA, TextCodMerc, 10, , "AN_CODMERC")
        ' Some tooltips come from DESC_TOOLTIP_ members of ClsObj instead of literals. This works
        ' only because ClsObj already exists.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.EmailFattCli, TextEmailFattCli, , , ClsObj.DESC_TOOLTIP_PECInvioFatture)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.RifAmmEFatt, TextRifAmmEFatt, 20, , ClsObj.DESC_TOOLTIP_RifAmmEFatt)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.BANCAAPP.Banca, TextBancaApp, 70, , "AN_BANCAAPP")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.BANCAAPP.IBAN, TextIBAN, 50, , "AN_IBAN")
        ' BIC is given the same tooltip string as IBAN.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.BANCAAPP.BIC, TextBIC, 11, , "AN_IBAN")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.BANCAAPP.Abi, TextABI, 5, , "AN_ABI")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.BANCAAPP.Cab, TextCAB, 5, , "AN_CAB")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.BANCAAPP.NumCC, TextNumCC, 15, , "AN_NUMCC")

        ' These two agent fields are bound with only the property and the control, and pass no
        ' numeric or tooltip argument.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Agente_ProvvAg, TxtAgente_ProvvAg)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Agente_ProvvSub, TxtAgente_ProvvSub)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Ites, SuperRadioButtonITES, , , "AN_ITES")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Lingua, SuperRadioButtonLingua, , , "AN_LINGUA")

        ' The legal-address block uses the separate UC_DatiAnag_SedeLegale control and the
        ' DatiAnagSL object. No company-name fields are bound in this block.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSL.Indi, UC_DatiAnag_SedeLegale.TxtIndi, 30, , "AN_INDISL")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSL.Indi2, UC_DatiAnag_SedeLegale.TxtIndi2, 30, , "AN_INDISL2")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSL.Zip, UC_DatiAnag_SedeLegale.TxtCAP, 10, , "AN_ZIPSL")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSL.Com, UC_DatiAnag_SedeLegale.TxtCom, 30, , "AN_COMSL")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSL.Prov, UC_DatiAnag_SedeLegale.TxtProv, 2, , "AN_PROVSL")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSL.Naz, UC_DatiAnag_SedeLegale.ComboNaz, 30, , "AN_NAZSL")

        ' Classification and sales-network fields are bound to combo boxes and link tables.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Settore, ComboSettore, 20, , "AN_NOME_CONTENITORE1")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DescrAtt, TextDescrAtt, 150, , ClsObj.DESC_TOOLTIP_DescrAtt)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DimensioniAtt, ComboDimensioniAtt, 20, , "AN_NOME_CONTENITORE2")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Sottomastro, TxtSottoMastro, 2, , "AN_SOTTOMASTRO")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Tipologia, ComboTipologia, 20, , "AN_TIPOLOGIA")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Zona, ComboZona, 10, , "AN_ZONA")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Filiale, LinkTableFiliale, 5, , "AN_FILIALE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.CapoArea, ComboCapoArea, 5, , "AN_CAPOAREA")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Agente, ComboAgente, 5, , "AN_AGENTE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.SubAgente, ComboSubAgente, 5, , "AN_SUBAGENTE")

        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Note, TextNote, , , "AN_NOTE")
        ' In Write mode this note field is bound after the split-payment sentence may have been
        ' prepended above. The saved note therefore already includes that sentence.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.NOTEFATTURAESTERO, TextNoteFatturaEstero, , , "Note che vengono riportate in automatico sui documenti emessi" & vbNewLine & _
                                            "Se non vengono stampate verificare siano state abilitate nelle 'Impostazioni di Stampa'")
        ' Both fields of the intent declaration share one tooltip taken from ClsObj.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.INTENTO_Protocollo, TxtINTENTO_Protocollo, 60, , ClsObj.DESC_TOOLTIP_DichiarazioniIntento)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.INTENTO_DataRicevuta, DateTimeINTENTO_DataRicevuta, , , ClsObj.DESC_TOOLTIP_DichiarazioniIntento)

        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.CodDeposito, TxtCodDeposito, 10, , ClsObj.DESC_TOOLTIP_CodDeposito)


        ' The tooltip states that this article, or the components in its bill of materials, is
        ' always added to invoices made by 'Genera Fatture'.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.ArticoloSempreInFattura, LinkTableArticoloSempreInFattura, 18, , _
                                            "Articolo (o eventuali articoli in distinta base) da riportare sempre sulle fatture create da 'Genera Fatture'" & vbNewLine & _
                                            "Se l'articolo indicato ha distinta base in fattura saranno riportati gli articoli della distinta" & vbNewLine & _
                                            "Può essere utilizzato per riportare spese fisse da addebitare sempre")

        ' Commercial defaults: payment, currency, account, VAT, withholding, shipping and
        ' price-list settings, each bound to its control.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Pagam, ComboBoxPagam, 3, , "AN_PAGAM")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.VALUTA, ComboDivisa, 4, , "AN_VALUTA")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.ContoCorrente, ComboBoxContoCorrente, 5, , "AN_CONTOCORRENTE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PercIva, TextPercIVA, , , "AN_PERCIVA")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Esenz, ComboEsenz, 3, , "AN_ESENZ")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PERCRITACC, TextPercRitAcc, , , "AN_PERCRITACC")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PercConai, TextPercConai, , , "AN_PERCCONAI")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Vettore, ComboBoxVettore, 5, , "AN_VETTORE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PORTO, ComboBoxPorto, 20, , "AN_PORTO")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.RESA, ComboBoxResa, 20, , "AN_RESA")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.SPED, TextSped, 20, , "AN_SPED")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.MEZZO, SuperRadioButtonMezzo, , , "AN_MEZZO")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.SPSCADAGO, TxtSPSCADAGO, 5, , "AN_SPSCADAGO")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.SPSCADDIC, TxtSPSCADDIC, 5, , "AN_SPSCADDIC")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.CONTRVEN, LinkTableContrVen, 9, , "AN_CONTRVEN")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.RAGGRBOLLE, SuperRadioButtonRaggrDDT, , , "AN_RAGGRBOLLE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Fido, TextFido, , , "AN_FIDO")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PlafondArt8C, TextPlafondArt8c, , , "Plafond per esenzione Art.8/c come riportato sulla lettera d'intento")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.SCONTOBASE, TextScontoBase, , , "AN_SCONTOBASE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.LISTINO, TextListino, , , "AN_LISTINO")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.LISTPREF, CheckBoxListPref, , , "AN_LISTPREF")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.RISCHIO, CheckBoxARischio, , , "AN_RISCHIO")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.INSOLVENTE, CheckBoxInsolvente, , , "AN_INSOLVENTE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PRBOLLA, CheckBoxPrBolla, , , "AN_PRBOLLA")
        ' This group of checkboxes holds flags for documents and tax. Some take their tooltips
        ' from ClsObj constants.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.BolloInFattura, CheckBoxBolloInFatt, , , ClsObj.DESC_TOOLTIP_BOLLOINFATTURA)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.FATTMANUALE, CheckBoxFattManuale, , , "AN_FATTMANUALE")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.FATTFM, CheckBoxFATTFM, , , "AN_FATTFM")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.IgnoraCtrlPIVA, CheckIgnoraCtrlPIVA, , , ClsObj.DESC_TOOLTIP_IgnoraCtrlPIVA)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.MAIRIGHEACORPO, CheckMAIRIGHEACORPO, , , "AN_MAIRIGHEACORPO")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.EscludiDaSpesometro, CheckEscludiDaSpesometro, , , "AN_ESCLUDIDASPESOMETRO")
        ' This is the same CheckIVASosp that the Write branch tested before binding. Its value is
        ' stored in ClsObj.SplitPayment.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.SplitPayment, CheckIVASosp, , , "AN_IVASOSP")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.IVAXCASSA_NO, CheckIVAXCASSA_NO, , , ClsObj.DESC_TOOLTIP_IVAXCASSA_NO)

        ' This group repeats the payment, currency, account, exemption, carrier, port, delivery
        ' terms, shipping and transport-means bindings above. It uses the _F properties and
        ' controls.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Pagam_F, ComboBoxPagam_F, 3, , "AN_PAGAM_F")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.VALUTA_F, ComboDivisa_F, 4, , "AN_VALUTA_F")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.ContoCorrente_F, ComboBoxContoCorrente_F, 5, , "AN_CONTOCORRENTE_F")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Esenz_F, ComboEsenz_F, 3, , "AN_ESENZ_F")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Vettore_F, ComboBoxVettore_F, 5, , "AN_VETTORE_F")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PORTO_F, ComboBoxPorto_F, 20, , "AN_PORTO_F")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.RESA_F, ComboBoxResa_F, 20, , "AN_RESA_F")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.SPED_F, TextSped_F, 20, , "AN_SPED_F")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.MEZZO_F, SuperRadioButtonMezzo_F, , , "AN_MEZZO_F")

        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.CONTRACQ, LinkTableContrAcq, 9, , "AN_CONTRACQ")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.EscludiDaSpesometro_F, CheckEscludiDaSpesometro_F, , , "AN_ESCLUDIDASPESOMETRO_F")
        ' The IVAARROTMAT_F flag is bound to ChkIVAArrotMat. Its tooltip describes the two
        ' rounding modes of the VAT amount.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.IVAARROTMAT_F, ChkIVAArrotMat, , , "L'arrotondamento matematico dell'IVA comporta che se il terzo decimale è : " & vbNewLine & _
                                            "  compreso tra 0 e 4 l'importo sarà arrotondato al centesimo inferiore " & vbNewLine & _
                                            "  compreso tra 5 e 9 l'importo sarà arrotondato al centesimo superiore" & vbNewLine & _
                                            "Se non attivato, tutti gli importi dell'IVA si intendono allineati al centesimo superiore")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.FornDiServizi_F, ChkFornServizi, , , "AN_FORN_DI_SERVIZI")

        ' The three reminder texts share one tooltip and the same numeric argument, 100.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PromemoriaOrdini, TxtPromemoriaOrdini, 100, , ClsObj.DESC_TOOLTIP_PromemoriaDocumenti)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PromemoriaDDT, TxtPromemoriaDDT, 100, , ClsObj.DESC_TOOLTIP_PromemoriaDocumenti)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.PromemoriaFatture, TxtPromemoriaFatture, 100, , ClsObj.DESC_TOOLTIP_PromemoriaDocumenti)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.NsCodPressoCliente, TxtNsCodPressoCliente, 20, , "Codice con cui l'azienda è conosciuta presso il Cliente/Fornitore")

        ' The three alternative e-mail fields share the IndEmailAlternativo tooltip and pass no
        ' numeric argument.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.EmailOrdCli, TextEmailOrdCli, , , ClsObj.DESC_TOOLTIP_IndEmailAlternativo)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.EmailOrdFor, TextEmailOrdFor, , , ClsObj.DESC_TOOLTIP_IndEmailAlternativo)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.EmailFattFor, TextEmailFattFor, , , ClsObj.DESC_TOOLTIP_IndEmailAlternativo)

        ' These two panels are hidden on every call, after a load and after a save.
        PanelLogo.Visibility = Visibility.Hidden
        PanelContenitori.Visibility = Visibility.Hidden

        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.ValutazioneFornitore, TextValutazioneFornitore, 100, , _
        ClsObj.DESC_TOOLTIP_Valutazione)

        ' The SEPA mandate identifier and date share one tooltip constant.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.SEPA_IdMandato, TxtSEPA_IdMandato, 35, , ClsObj.DESC_TOOLTIP_MandatoIncassiSEPA)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.SEPA_DataMandato, DateTimeSEPA_DataMandato, , , ClsObj.DESC_TOOLTIP_MandatoIncassiSEPA)

        ' Ten free fields J1 to J10 are each bound to their own TxtANJolly control, with 50 as the
        ' numeric argument and a matching tooltip string.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J1, TxtANJolly1, 50, , "AN_JOLLY1")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J2, TxtANJolly2, 50, , "AN_JOLLY2")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J3, TxtANJolly3, 50, , "AN_JOLLY3")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J4, TxtANJolly4, 50, , "AN_JOLLY4")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J5, TxtANJolly5, 50, , "AN_JOLLY5")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J6, TxtANJolly6, 50, , "AN_JOLLY6")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J7, TxtANJolly7, 50, , "AN_JOLLY7")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J8, TxtANJolly8, 50, , "AN_JOLLY8")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J9, TxtANJolly9, 50, , "AN_JOLLY9")
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J10, TxtANJolly10, 50, , "AN_JOLLY10")

        ' Four privacy-consent checkboxes share the DESC_TOOLTIP_Privacy text.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Privacy_Trattamento, ChkPrivacy_Trattamento, , , ClsObj.DESC_TOOLTIP_Privacy)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Privacy_ComunicazioneTerzi, ChkPrivacy_ComunicazioneTerzi, , , ClsObj.DESC_TOOLTIP_Privacy)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Privacy_Marketing, ChkPrivacy_Marketing, , , ClsObj.DESC_TOOLTIP_Privacy)
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.Privacy_Altro, ChkPrivacy_Altro, , , ClsObj.DESC_TOOLTIP_Privacy)

        ' The header label is rebuilt from DatiAnag after the bindings, so it reflects what was
        ' just loaded or written. With RagSoc A, RagSoc2 B, Indi C, Indi2 D and Com E, it shows "A
        ' B", then a new line, then "C D  E" with two spaces before the town.
        LabelRagSoc.Text = ClsObj.DatiAnag.RagSoc & " " & ClsObj.DatiAnag.RagSoc2 & vbNewLine & _
                            ClsObj.DatiAnag.Indi & " " & ClsObj.DatiAnag.Indi2 & "  " & _
                            ClsObj.DatiAnag.Com

        ' DataUltMod is bound last and passes only the property and the control.
        Global.ClsB_Base.Global.BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod)

        If Direction = ClsB_Base.Global.GlobalIOMode.Write Then
            ' Decides whether Salva must rewrite the list-view rows. The flag starts from ClsObj's
            ' own value, and either condition below can force it to True but never to False.
            Dim LoadListView_RowManagement_Accesso_Avvenuto As Boolean = ClsObj.LoadListView_RowManagement_Accesso_Avvenuto
            ' If the alternate-address count differs from the count recorded at Read time, the
            ' rows are rewritten. For example, 3 addresses loaded and 1 added gives 4, which is
            ' not 3, so the flag becomes True.
            If Not AssociaControlli_Read_IndAlts = ClsObj.IndAlts.Count Then LoadListView_RowManagement_Accesso_Avvenuto = True
            ' A global setting can force the rows to be rewritten on every save.
            If LormeTo.Gea.GBL_DB_RISCRIVISEMPRERIGHEDOC = True Then LoadListView_RowManagement_Accesso_Avvenuto = True

            ' Salva receives the menu bar's flag for skipping validation and the code typed in
            ' TxtCod, converted to a string with "" as its fallback. Only a result above zero is
            ' treated as failure. Zero or a negative result goes on to the success path.
            Dim Salvato As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, ClsB_Base.Global.Conv(TxtCod.Text, VariantType.String, ""), LoadListView_RowManagement_Accesso_Avvenuto)
            If Salvato > 0 Then
                ' A failed save keeps the window and its controls as they are, and returns False
                ' so that the caller can stay in edit mode.
                Cursor = Nothing
                Return False
            End If
        End If


        'Aggiorna
        UC_MenuBar.SetClsLink(ClsObj)
        ' Reached after a successful read or save, once the menu bar has been linked to the
        ' current ClsObj.
        Cursor = Nothing
        Return True
    End Function

End Class
