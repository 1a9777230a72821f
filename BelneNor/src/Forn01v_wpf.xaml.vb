' Provides quick entry of a supplier purchase invoice with up to three cost-account rows, each
' with a taxable amount, VAT rate, non-deductible rate and exemption. On load it wires the
' supplier lookup, fills the combos and dates, clears the form through Pulisci and adds the
' Funzioni menu. Choosing a supplier runs CambioCliForFat, which prefills account, payment,
' currency, exemption and VAT rate. Typing the invoice total recomputes the first row's taxable
' amount by backing VAT out of the total plus withholdings. FGo is raised by the menu bar or the
' confirm button. It validates the fields, builds the three rows, passes them to
' FatturaFornitore.InserisciFattura and, on success, stores the new number in UltimoNumero, opens
' the generated ledger entry and clears the form.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

Public Class PurchaseInvoiceEntry

    ''' <summary>
    ''' Number of the last invoice inserted from this window instance. It stays 0 until the first
    ''' successful FGo, and while it is 0 the edit command refuses to open and FGo shows the extra
    ''' first-insert notice.
    ''' </summary>
    Dim UltimoNumero As Long = 0

    ''' <summary>
    ''' Re-entry guard for TxtTotFatt_TextChanged. It is False only while that handler is computing,
    ''' so a TextChanged raised during the computation does nothing.
    ''' </summary>
    Private bCalcoloTotFat As Boolean = True

    Public Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        UC_MenuBar.Loading_HideControls()
        ' PanelSel stays hidden until FORN01V_WPF_Loaded has finished wiring and filling the
        ' controls; that handler makes it visible as its last step.
        PanelSel.Visibility = System.Windows.Visibility.Hidden
    End Sub

    Private Sub FORN01V_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Inserimento Fatture Passive", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl()
        ' FGo can be reached from the menu bar's FGo event as well as from
        ' BtnConfirm_Insert_Click.
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        '****** associa form di gestione a codici ******
        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Fornitore", "", True, True, False)


        '***** Data Operazione *********
        AddHandler LinkTableCliFor.CodChanged, AddressOf CodCliForFattChanged

        '_______ Date ______
        DateTimeDataReg.DateValue = GEA.FORN01WPF_SalvaDataReg 'in LoadFormParamFromSession di GeaForm !!ATTENZIONE sarebbe FORN01 !!
        ' Both dates are read from GEA fields that FGo overwrites on every attempt, so the last
        ' registration and document dates carry over when the window is loaded again.
        DateTimeDataDoc.DateValue = GEA.FORN01WPF_SalvaDataDoc 'in LoadFormParamFromSession di GeaForm !!ATTENZIONE sarebbe FORN01 !!

        '***** Condizioni di Pagamento *********
        GEA.SetComboBox_Pagamento(ComboPagam)

        '***** Divisa *********
        GEA.SetComboBox_Divisa(ComboDivisa)

        '******* Movimenti Contabili e Analitica *********
        ALRINO.SetLinkTables(LinkTableControp, GEA_SetLinkTable.Contropartita, "", "", True, True, False)
        ' Rows 2 and 3 get the same account lookup setup as row 1, but FGo requires only row 1's
        ' account.
        ALRINO.SetLinkTables(LinkTableControp2, GEA_SetLinkTable.Contropartita, "", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableControp3, GEA_SetLinkTable.Contropartita, "", "", True, True, False)

        '***** Esenzioni *********
        GEA.SetComboBox_Esenzione(ComboEsenz)
        GEA.SetComboBox_Esenzione(ComboEsenz2)
        GEA.SetComboBox_Esenzione(ComboEsenz3)

        ' Pulisci runs after the lookups and combos are set up and leaves the form in the same
        ' blank state that FGo restores after each insert.
        Pulisci()
        ' The Funzioni menu is added only if the permission check inside CreaBarraMenu passes.
        CreaBarraMenu()

        Dim Desc As String
        ' Tooltips are assigned only when the global tooltip flag is on. Desc serves as a scratch
        ' string for the text shared by the three condition panels.
        If [Global].GetGBL_MSG_TOOLTIP_SHOW() Then
            DateTimeDataReg.ToolTip = Traduci("Data in cui viene eseguita la registrazione", [Global].GlobalLanguage.ITA, True, True, False)
            LinkTableCliFor.ToolTip = Traduci("Fornitore o mittente della fattura di acquisto", [Global].GlobalLanguage.ITA, True, True, False)
            TxtTotFatt.ToolTip = Traduci("Totale della fattura comprensivo di IVA e ritenute", [Global].GlobalLanguage.ITA, True, True, False)

            TxtSerieDoc.ToolTip = Traduci("Serie di numerazione associata al tipo di documento emesso" & vbCrLf &
"Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbCrLf &
"Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbCrLf &
"e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno", [Global].GlobalLanguage.ITA, True, True, True)
            PanelNumDoc.ToolTip = Traduci("Numero ed estensione del documento" & vbCrLf &
"Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')", [Global].GlobalLanguage.ITA, True, True, True)

            DateTimeDataDoc.ToolTip = Traduci("Data in cui è stato emesso il documento", [Global].GlobalLanguage.ITA, True, True, True)
            TxtTipoExt.ToolTip = Traduci("Numero ed estensione del documento" & vbCrLf &
"Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')", [Global].GlobalLanguage.ITA, True, True, True)

            ComboPagam.ToolTip = Traduci("Condizione di Pagamento definita", [Global].GlobalLanguage.ITA, True, True, False)
            ComboDivisa.ToolTip = Traduci("Codice della divisa usata per impostazione predefinita (EUR)", [Global].GlobalLanguage.ITA, True, True, False)

            '************ Pannello Condizioni *************
            Desc = Traduci("Contropartita Acquisti, Imponibile e IVA applicata", [Global].GlobalLanguage.ITA, True, True, False)

            PanelCond1.ToolTip = Desc
            PanelCond2.ToolTip = Desc
            PanelCond3.ToolTip = Desc
            PanelPagato.ToolTip = Traduci("Importi da non riportatare sullo scadenziario" & vbCrLf &
"Può contenere Anticipi già incassati/pagati o importi da compensare con altri debiti/crediti " & vbCrLf &
"Qualora non sia già stata eseguita precedentemente, dovrà essere creata a mano una scrittura di prima nota per registrare il suddetto anticipo", [Global].GlobalLanguage.ITA, True, True, True)
            PanelRitAcc.ToolTip = Traduci("Indicare l'importo della Ritenuta d'Acconto", [Global].GlobalLanguage.ITA, True, True, True)
            TxtRitCassaProf.ToolTip = Traduci("Indicare l'importo della Ritenuta Cassa Professionisti o altre Ritenute (come da Mod.770S)", [Global].GlobalLanguage.ITA, True, True, True)

            '************ Check Box Fatt. Acq. *************
            CheckBoxFattServizi.ToolTip = Traduci("Documento relativo ad una fornitura di servizi" & vbCrLf &
"Se non spuntato si intende che il documento è relativo ad una fornitura di beni", [Global].GlobalLanguage.ITA, True, True, True)
            CheckBoxFattReverseCharge.ToolTip = Traduci("Documento acquisto con Reverse Charge" & vbCrLf &
"L'autofattura non deve essere creata e la registrazione sul registro IVA vendite è automatica", [Global].GlobalLanguage.ITA, True, True, True)
            CheckBoxIVAxCassa.ToolTip = Traduci("Documento con IVA x Cassa o in Sospensione", [Global].GlobalLanguage.ITA, True, True, True)

            CheckBoxSpesometroTogli.ToolTip = Traduci("Determina se includere o escludere il documento nell'Esterometro" & vbCrLf &
"Con priorità rispetto alle regole generali indicate", [Global].GlobalLanguage.ITA, True, True, True)

        End If

        ' The note is built whatever the tooltip flag, because FGo appends LabelNote.Text to the
        ' notice it shows after the first insert.
        Desc = ""
        Desc &= Traduci("Se la registrazione prevede l'inserimento di maggiori dati non previsti in questa sede, selezionare 'Funzioni,Registrazione Complessa'", [Global].GlobalLanguage.ITA, True, True, False) & vbCrLf
        Desc &= Traduci("Qualora ci si accorgesse di avere inserito valori errati, selezionare 'Funzioni,Modifica Ultima Fattura Inserita' anzichè modificare il movimento di prima nota", [Global].GlobalLanguage.ITA, True, True, False) & vbCrLf
        LabelNote.Text = Desc

        'Attende verifica finale
        PanelSel.Visibility = System.Windows.Visibility.Visible

    End Sub

    Public Sub CreaBarraMenu()
        Dim mnuFunct As System.Windows.Controls.MenuItem

        '*** Verify if form exists in GBL_FORM_PERMIT table and if current user is enabled to use it
        If Form.IsFormPermit(Name) Then

            ' When the permission check fails, no Funzioni menu exists, so complex entry,
            ' last-invoice edit and both electronic invoice imports cannot be reached from this
            ' window.
            mnuFunct = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
            mnuFunct.Items.Add(GlobalF35.Wpf_SetMenuItem("Registrazioni Complesse", AddressOf BtnComplessa, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnuFunct.Items.Add(GlobalF35.Wpf_SetMenuItem("Modifica Ultima Fattura Inserita", AddressOf BtnModForn01, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnuFunct.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa File Fattura Elettronica (XML o P7M)", Sub() ImpFatturaPA1(), "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnuFunct.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa File Fattura Elettronica con Righe Articoli (XML o P7M)", Sub() ImpFatturaPA2(), "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

            UC_MenuBar.AddMenu(mnuFunct)

        End If
    End Sub


    ''' <summary>
    ''' Both import commands call the same importer with "P" and the menu bar label for progress.
    ''' They differ only in the Boolean, which is True for the variant whose menu label mentions
    ''' article rows.
    ''' </summary>
    Public Sub ImpFatturaPA1()
        ALRINO.Importa_EFATT_DaXML("P", False, UC_MenuBar.LabelEstr)
    End Sub
    Public Sub ImpFatturaPA2()
        ALRINO.Importa_EFATT_DaXML("P", True, UC_MenuBar.LabelEstr)
    End Sub

    Public Sub FGo()
        Dim CodCliFor As String = [Global].Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        Dim CodPagam As String = Form.GetComboBox_Value(ComboPagam, True)
        Dim CodValuta As String = Form.GetComboBox_Value(ComboDivisa, True)
        Dim DataReg As Date = [Global].Conv(DateTimeDataReg.DateValue, VariantType.Date, "")

        '********* Variante Mem Data
        GEA.FORN01WPF_SalvaDataReg = DateTimeDataReg.DateValue 'in MedVar
        ' The dates are saved before any validation or confirmation, so they are kept even when
        ' the entry is rejected or cancelled.
        GEA.FORN01WPF_SalvaDataDoc = DateTimeDataDoc.DateValue 'in MedVar

        Dim NumDoc As New GEA_Numero_Esterno
        NumDoc.Serie = [Global].Conv(TxtSerieDoc.Text, VariantType.String, "")
        NumDoc.Numero = [Global].Conv(TxtNumDoc.Text, VariantType.Integer, "")
        ' If the Integer conversion yields 0, a second parse through ConvertStringToObject is
        ' tried; a number that is still 0 is rejected further down.
        If NumDoc.Numero = 0 Then NumDoc.Numero = [Global].ConvertStringToObject(TxtNumDoc.Text, "System.Integer")
        NumDoc.Ext = [Global].Conv(TxtTipoExt.Text, VariantType.String, "")
        NumDoc.Data = [Global].Conv(DateTimeDataDoc.DateValue, VariantType.Date, "")
        ' The year comes from the document date, not from the registration date.
        NumDoc.Anno = [Global].Conv(DateTimeDataDoc.DateValue.Year, VariantType.Integer, "")

        Dim ImportoTot As Double = [Global].Conv(TxtTotFatt.Text, VariantType.Double, "")

        ' For a positive total, ImportoTot becomes what remains after both withholdings are added
        ' back and the three taxable amounts removed. For example, total 122, withholdings 0 and
        ' taxable amounts 100, 0, 0 give 22. A zero or negative total is passed on unchanged.
        If ImportoTot > 0 Then
            ImportoTot = ImportoTot + [Global].Conv(TxtRitAcc.Text, VariantType.Double, "")
            ImportoTot = ImportoTot + [Global].Conv(TxtRitCassaProf.Text, VariantType.Double, "")
            ImportoTot = ImportoTot - [Global].Conv(TxtTotImpon.Text, VariantType.Double, "")
            ImportoTot = ImportoTot - [Global].Conv(TxtTotImpon2.Text, VariantType.Double, "")
            ImportoTot = ImportoTot - [Global].Conv(TxtTotImpon3.Text, VariantType.Double, "")
        End If

        Dim RitAcc As Double = [Global].Conv(TxtRitAcc.Text, VariantType.Double, "")
        Dim RitCassaProf As Double = [Global].Conv(TxtRitCassaProf.Text, VariantType.Double, "")

        Dim ImportoPagato As Double = [Global].Conv(TxtPagato.Text, VariantType.Double, "")

        ' Checks run in this order and stop at the first failure with a message: supplier,
        ' payment, document number, first account, first taxable amount. Rows 2 and 3 are never
        ' checked.
        If CodCliFor = "" Then
            Messaggio("Fornitore Obbligatorio", "", True, False, False)
            Exit Sub
        End If

        If CodPagam = "" Then
            Messaggio("Pagamento Obbligatorio", "", True, False, False)
            Exit Sub
        End If

        If NumDoc.Numero = 0 Then
            Messaggio("Numero Documento Obbligatorio", "", True, False, False)
            Exit Sub
        End If

        If [Global].Conv(LinkTableControp.TxtCod.Text, VariantType.String, "") = "" Then
            Messaggio("Contropartita Obbligatoria", "", True, False, False)
            Exit Sub
        End If

        If [Global].Conv(TxtTotImpon.Text, VariantType.Double, "") = 0 Then
            Messaggio("Inserire gli importi", "", True, False, False)
            Exit Sub
        End If

        'Chiede conferma Finale
        Dim Ris As System.Windows.Forms.DialogResult
        ' Button2 makes No the default answer, so pressing Enter cancels the insert.
        Ris = GlobalF35.Wpf_MessageBox("Inserire Fattura ?", Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False)
        If Ris = Forms.DialogResult.No Then Exit Sub

        '' Inserisce contropartita
        Dim ListaCont As New ArrayList
        ' The list receives three rows in panel order, each with quantity 1 and its taxable amount
        ' as price. Rows 2 and 3 are added even when they hold the cleared values of an empty
        ' account and zero amounts.
        ListaCont.Clear()
        Dim TmpRiga As New FattureFornitore_Riga

        With TmpRiga.Prodotto
            .Contropartita = [Global].Conv(LinkTableControp.TxtCod.Text, VariantType.String, "")
            .Qta.Qta = 1
            .Pre.Prezzo = [Global].Conv(TxtTotImpon.Text, VariantType.Double, "")
            .Iva.PercIVA = [Global].Conv(TxtPercIVA.Text, VariantType.Single, "")
            .Iva.PercINDED = [Global].Conv(TxtPercIVAInded.Text, VariantType.Single, "")
            .Iva.Esenz = Form.GetComboBox_Value(ComboEsenz, True)
        End With
        ListaCont.Add(TmpRiga)

        With TmpRiga.Prodotto
            .Contropartita = [Global].Conv(LinkTableControp2.TxtCod.Text, VariantType.String, "")
            .Qta.Qta = 1
            .Pre.Prezzo = [Global].Conv(TxtTotImpon2.Text, VariantType.Double, "")
            .Iva.PercIVA = [Global].Conv(TxtPercIVA2.Text, VariantType.Single, "")
            .Iva.PercINDED = [Global].Conv(TxtPercIVAInded2.Text, VariantType.Single, "")
            .Iva.Esenz = Form.GetComboBox_Value(ComboEsenz2, True)
        End With
        ListaCont.Add(TmpRiga)

        With TmpRiga.Prodotto
            .Contropartita = [Global].Conv(LinkTableControp3.TxtCod.Text, VariantType.String, "")
            .Qta.Qta = 1
            .Pre.Prezzo = [Global].Conv(TxtTotImpon3.Text, VariantType.Double, "")
            .Iva.PercIVA = [Global].Conv(TxtPercIVA3.Text, VariantType.Single, "")
            .Iva.PercINDED = [Global].Conv(TxtPercIVAInded3.Text, VariantType.Single, "")
            .Iva.Esenz = Form.GetComboBox_Value(ComboEsenz3, True)
        End With
        ListaCont.Add(TmpRiga)


        '' Inserisce la fattura acquisto
        Dim TmpFat As New FatturaFornitore(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)

        ' Only a return value of 0 is treated as success. Any other value skips the message, the
        ' ledger entry and Pulisci, so the typed data stays on screen.
        If TmpFat.InserisciFattura(CodCliFor, CodPagam, CodValuta, DataReg, NumDoc, RitAcc, ImportoPagato, ListaCont, ImportoTot,
                                   CheckBoxFattServizi.IsChecked.Value, CheckBoxFattReverseCharge.IsChecked.Value, CheckBoxIVAxCassa.IsChecked.Value,
                                   CheckBoxSpesometroTogli.IsChecked.Value,
                                   RitCassaProf, "", "", False, Nothing) = 0 Then

            Dim TxtMsg As String = ""
            TxtMsg += Traduci("Protocollo assegnato", [Global].GlobalLanguage.ITA, True, True, False) & " : "
            ' The protocol is shown as series followed directly by number, with no separator.
            TxtMsg += [Global].Conv(TmpFat.Num_Prot.Serie, VariantType.String, "")
            TxtMsg += [Global].Conv(TmpFat.Num_Prot.Numero, VariantType.String, "")
            TxtMsg += vbCrLf
            TxtMsg += vbCrLf

            Messaggio(TxtMsg, "", True, False, False)

            ' The verification notice, which ends with the LabelNote text, appears only for the
            ' first invoice inserted since this window was created.
            If UltimoNumero = 0 Then
                Dim Desc As String = ""

                Desc += Traduci("Ora verrà visualizzato il movimento contabile per verificare il movimento di prima nota generato.", [Global].GlobalLanguage.ITA, True, True, False) & vbCrLf
                Desc += vbCrLf
                Desc += LabelNote.Text
                GlobalF35.Wpf_MessageBox(Desc, "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            End If
            ' Stored for BtnModForn01, which reopens this invoice in PurchaseInvoiceWindow.
            UltimoNumero = TmpFat.Numero

            ' chiama subito il movimento contabile
            If TmpFat.RifMovCont > 0 Then
                ' The generated ledger entry is opened only when the invoice reports a positive
                ' reference to it. Pulisci runs in either case.
                ALRINO.FormGestioneMovCont(TmpFat.RifMovCont)
            End If

            'Pulisce tutto
            Pulisci()
        End If

    End Sub

    ''' <summary>
    ''' Returns the form to its blank state: codes, document fields and total become empty; amounts,
    ''' rates and withholdings become "0"; combos and exemptions are cleared. Only IVA per cassa
    ''' takes its value from a global setting.
    ''' </summary>
    Public Sub Pulisci()

        LinkTableCliFor.TxtCod.Text = ""
        TxtSerieDoc.Text = ""
        TxtNumDoc.Text = ""
        TxtTipoExt.Text = ""
        TxtTotFatt.Text = ""
        Form.SetComboBox_Value(ComboPagam, "")
        Form.SetComboBox_Value(ComboDivisa, "")

        LinkTableControp.TxtCod.Text = ""
        TxtTotImpon.Text = "0"
        TxtPercIVA.Text = "0"
        TxtPercIVAInded.Text = "0"
        Form.SetComboBox_Value(ComboEsenz, "")

        LinkTableControp2.TxtCod.Text = ""
        TxtTotImpon2.Text = "0"
        TxtPercIVA2.Text = "0"
        TxtPercIVAInded2.Text = "0"
        Form.SetComboBox_Value(ComboEsenz2, "")

        LinkTableControp3.TxtCod.Text = ""
        TxtTotImpon3.Text = "0"
        TxtPercIVA3.Text = "0"
        TxtPercIVAInded3.Text = "0"
        Form.SetComboBox_Value(ComboEsenz3, "")

        TxtRitAcc.Text = "0"
        TxtRitCassaProf.Text = "0"
        TxtPagato.Text = "0"

        CheckBoxFattServizi.IsChecked = False
        CheckBoxFattReverseCharge.IsChecked = False
        ' Uses the same global IVA per cassa default that CambioCliForFat applies for an unknown
        ' supplier.
        CheckBoxIVAxCassa.IsChecked = GEA.GetGBL_GESTIONE_IVAXCASSA()
        CheckBoxSpesometroTogli.IsChecked = False
    End Sub

    '***** Chiamato alla perdita di focus del controllo codice cliente/frnitore ******
    Public Sub CodCliForFattChanged(Cod As String, DR As DataRow)

        ' Prefilling from the supplier record happens first. The advance check that follows only
        ' shows a message and does not change TxtPagato.
        CambioCliForFat(Cod)

        '*** Opzionale: Modifica automaticamente importo pagato in caso di anticipo disponibile
        If GEA.GBL_GESTIONE_ANTICIPI = True And GEA.GetGBL_CONTABILITA() = True Then
            ' The supplier account code is the global supplier ledger prefix followed by the code.
            ' Only a positive balance counts as an advance, and the check runs only when advance
            ' management and accounting are both enabled.
            Dim Mastro As New Conti(GEA.GBL_MASTROFORNITORE & Cod, Nothing, False, Nothing, Nothing)
            Dim SaldoMastro As Double = Mastro.GetSaldo()
            '*** Se vi sono anticipi mostra messaggio e può correggere il valore pagato
            If SaldoMastro > 0 Then
                Messaggio(Traduci("Anticipo attivo", [Global].GlobalLanguage.ITA, True, True, False) & " : " & String.Format(GBL_FORMAT_DOUBLE_S, [Global].Conv(SaldoMastro, VariantType.Double, "")), "", True, False, False)
            End If
        End If

    End Sub

    Public Sub CambioCliForFat(NewCode As String)
        ' The record is read using the code currently in LinkTableCliFor. EOF True means no
        ' supplier was found, and the global-defaults branch runs.
        Dim ClsAnag As Anag = GEA.GetAnag([Global].Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, ""))
        If Not ClsAnag.EOF Then

            LinkTableControp.TxtCod.Text = ClsAnag.CONTRACQ
            Form.SetComboBox_Value(ComboPagam, ClsAnag.Pagam_F)
            Form.SetComboBox_Value(ComboDivisa, ClsAnag.VALUTA_F)

            Form.SetComboBox_Value(ComboEsenz, ClsAnag.Esenz_F)

            ' With no supplier exemption, the rate starts at the ordinary rate and is replaced by
            ' the GetGBL_IVAAGEV rate for the hotel and restaurant sectors. With an exemption,
            ' TxtPercIVA is not set here.
            If ClsAnag.Esenz_F = "" Then
                TxtPercIVA.Text = GEA.GetGBL_IVAORD()
                '' nell'anagrafica non c'è la possibilità del tipo acq. 'non è possibile inserire aliquote diverse per clienti e fornitori'
                '1 	gestione alberghiera con aliquota per gli alloggi 10% o 22%, che verrebbe comunque recuperata nel tipo di documento alla voce "Esenz Acq" se inserita in riferimento ai documenti di tipo acquisto
                '2 	gestione per Bar, Ristoranti e Pizzerie di cui al decreto del 13dicembre 2000 in cui è stabilito che l’aliquota IVA deve essere cambiata nel caso di prodotto diverso tra acquisto e vendita, l’ aliquota viene quindi impostata in F35  sul tipo di documento acquisto e recuperata sulle registrazioni di acquisto principalmente, ma in seconda istanza anche da anagrafica alla voce aliquota Iva
                Select Case ClsAnag.Settore
                    Case GEA.GEA_SETTORE_ALBERGHIERO, GEA.GEA_SETTORE_RISTORANTI
                        TxtPercIVA.Text = GEA.GetGBL_IVAAGEV()
                End Select
            End If

            CheckBoxFattServizi.IsChecked = ClsAnag.FornDiServizi_F
            CheckBoxIVAxCassa.IsChecked = ClsAnag.HasIVAxCassa

        Else 'crea una riga da valori di default se l'anagrafica non viene trovata
            ' Unknown supplier: the global purchase account, direct-remittance payment and euro
            ' currency are used, with the ordinary rate, no exemption and the services flag
            ' cleared.
            LinkTableControp.TxtCod.Text = GEA.GBL_CONTRACQ

            Form.SetComboBox_Value(ComboPagam, GEA.GBL_PAGAM_RIMDIR)
            Form.SetComboBox_Value(ComboDivisa, GEA.GetGBL_EURO())

            TxtPercIVA.Text = GEA.GetGBL_IVAORD()

            Form.SetComboBox_Value(ComboEsenz, "")

            CheckBoxFattServizi.IsChecked = False
            CheckBoxIVAxCassa.IsChecked = GEA.GetGBL_GESTIONE_IVAXCASSA()
        End If


    End Sub

    Private Sub CheckBoxFattReverseCharge_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxFattReverseCharge.Checked
        ' Checking reverse charge always clears IVA per cassa. Unchecking it leaves IVA per cassa
        ' as it is.
        If CheckBoxFattReverseCharge.IsChecked.GetValueOrDefault() Then
            CheckBoxIVAxCassa.IsChecked = False
        End If
    End Sub

    Private Sub TxtTotFatt_TextChanged(sender As Object, e As EventArgs) Handles TxtTotFatt.TextChanged
        If bCalcoloTotFat Then
            ' Only TxtTotImpon is written from here. Rows 2 and 3 and the VAT rate field are left
            ' untouched.
            bCalcoloTotFat = False

            Dim sEsenz As String = Form.GetComboBox_Value(ComboEsenz, True)

            Dim PerIva As Single = [Global].Conv(TxtPercIVA.Text, VariantType.Single, "")
            Dim tot As Double = [Global].Conv(TxtTotFatt.Text, VariantType.Double, "")

            ' The gross base is the typed total plus both withholdings, the same addition FGo
            ' makes before subtracting the taxable amounts.
            tot = tot + [Global].Conv(TxtRitAcc.Text, VariantType.Double, "") + [Global].Conv(TxtRitCassaProf.Text, VariantType.Double, "")

            Dim EsenzFatt As Esenzione = GEA.GetEsenz(sEsenz)
            ' An exemption with a positive rate supplies that rate and is then treated as no
            ' exemption. An exemption with rate 0 keeps sEsenz set, which sends the code to the
            ' else branch.
            If EsenzFatt.PercIVA > 0 Then
                PerIva = EsenzFatt.PercIVA
                sEsenz = ""
            End If
            If PerIva > 0 And sEsenz = "" Then ' se sEsenz allora ha qualche effetto su percIVA
                ' VAT is backed out of the gross base. For example, a gross base of 122 at rate 22
                ' gives ImpIVA = 122 / 122 * 22 = 22 and a taxable amount of 100.
                Dim ImpIVA As Double = [Global].Arrotonda(tot / (100.0F + PerIva) * PerIva, GEA.GBL_ARROTONDAMENTO_EURO, False)
                Dim ImportoDoc As Double = [Global].Conv(tot - ImpIVA, VariantType.Double, "")

                'Verifica se il cliente gestisce TotDoc senza scorporo Iva-------
                Dim ClsAnag As Anag = GEA.GetAnag([Global].Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, ""))
                If ClsAnag.EOF = False Then
                    'SE NON GESTISCE ANTICIPI AGGIUSTA MEDIA DI 0.5 CENTESIMO 
                    'ES. 76883.99 CON IVA AL 22 DIVENTERà TOT=62771.70 E IVA=14112.29
                    If ClsAnag.IVAARROTMAT_F = False Then
                        ' For suppliers without IVAARROTMAT_F, a cent moves from taxable to VAT
                        ' whenever the raw VAT plus 0.0049 rounds above ImpIVA. With one-cent
                        ' rounding, gross 100 at 22 gives raw VAT 18.0327 and ImpIVA 18.03. Since
                        ' 18.0376 rounds to 18.04, the result is taxable 81.96 and VAT 18.04.
                        Dim NewImp As Double = tot / (100.0F + PerIva) * PerIva
                        Dim val_sott As Single = 0.0049
                        If ImpIVA < [Global].Arrotonda((NewImp + val_sott), GEA.GBL_ARROTONDAMENTO_EURO, False) Then
                            ImportoDoc = ImportoDoc - 0.01
                            ImpIVA = ImpIVA + 0.01
                        End If
                    End If
                End If
                '----------------------------------------------------------------

                TxtTotImpon.Text = [Global].Conv(ImportoDoc, VariantType.String, "")
            Else
                ' With no positive rate, or with a zero-rate exemption selected, the taxable
                ' amount is the typed total itself, without the withholdings added.
                TxtTotImpon.Text = TxtTotFatt.Text
            End If

            ' The guard is re-enabled only here, at the end of the computation.
            bCalcoloTotFat = True
        End If

    End Sub

    ''' <summary>
    ''' Same entry point as the menu bar's FGo event.
    ''' </summary>
    Private Sub BtnConfirm_Insert_Click(sender As Object, e As RoutedEventArgs) Handles BtnConfirm_Insert.Click
        FGo()
    End Sub

    Private Sub BtnComplessa(sender As Object, e As RoutedEventArgs)

        ' Opens PurchaseInvoiceWindow modally with this window as owner, passing 0 and True,
        ' whereas BtnModForn01 passes the last number and False. The dialog result changes nothing
        ' here.
        Dim frmDett As New PurchaseInvoiceWindow(0, True, "F")
        frmDett.Owner = Me
        Dim res As Nullable(Of Boolean) = frmDett.ShowDialog()
        If res = True Then
        End If

    End Sub

    Private Sub BtnModForn01(sender As Object, e As RoutedEventArgs)
        ' Allowed only after an invoice has been inserted in this window instance. Pulisci does
        ' not reset UltimoNumero, so it keeps pointing at the last insert.
        If UltimoNumero <> 0 Then
            Dim frmDett As New PurchaseInvoiceWindow(UltimoNumero, False, "F")
            frmDett.Owner = Me
            Dim res As Nullable(Of Boolean) = frmDett.ShowDialog()
            If res = True Then
            End If
        Else
            Messaggio("Operazione non consentita", "", True, False, False)
        End If


    End Sub

#Region "Esenzioni"
    ''' <summary>
    ''' When the selected code has no exemption record, row 1 falls back to the ordinary rate, while
    ''' rows 2 and 3 fall back to 0.
    ''' </summary>
    Private Sub ComboEsenz_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboEsenz.SelectionChanged
        Dim CodEsenz As String = Form.GetComboBox_Value(ComboEsenz, True)

        Dim Rel As Esenzione = GEA.GetEsenz(CodEsenz)
        If Rel.Exist = True Then
            ' An existing exemption imposes its own rate, which may be 0.
            TxtPercIVA.Text = [Global].Conv(Rel.PercIVA, VariantType.String, "")
        Else
            TxtPercIVA.Text = GEA.GetGBL_IVAORD()
        End If
    End Sub

    Private Sub ComboEsenz2_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboEsenz2.SelectionChanged
        Dim CodEsenz As String = Form.GetComboBox_Value(ComboEsenz2, True)

        Dim Rel As Esenzione = GEA.GetEsenz(CodEsenz)
        If Rel.Exist = True Then
            TxtPercIVA2.Text = [Global].Conv(Rel.PercIVA, VariantType.String, "")
        Else
            ' Unlike row 1, an empty or unknown exemption here sets the rate to "0", the same
            ' value Pulisci writes.
            TxtPercIVA2.Text = "0"
        End If
    End Sub

    Private Sub ComboEsenz3_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboEsenz3.SelectionChanged
        Dim CodEsenz As String = Form.GetComboBox_Value(ComboEsenz3, True)

        Dim Rel As Esenzione = GEA.GetEsenz(CodEsenz)
        If Rel.Exist = True Then
            TxtPercIVA3.Text = [Global].Conv(Rel.PercIVA, VariantType.String, "")
        Else
            ' Same fallback to "0" as row 2.
            TxtPercIVA3.Text = "0"
        End If
    End Sub
#End Region
End Class
