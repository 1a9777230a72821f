Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports LormeTo

Partial Public Class VatSettlementWindow

    ''' <summary>
    ''' CHIAVE TABELLA
    ''' </summary>
    Dim KeyDataLiq As Date


    ''' <summary>
    ''' TRUE If INSERIMENTO
    ''' </summary>
    Dim IsInsert As Boolean

    ''' <summary>
    ''' CLS DA GESTIRE
    ''' </summary>
    Dim ClsObj As Liquidazione

    ''' <summary>
    ''' The key arrives as text and is converted to a date here. IsInsert decides whether the key
    ''' can be edited and whether saving warns about overwriting.
    ''' </summary>
    Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

        ' Chiave  
        KeyDataLiq = ClsB_Base.Global.Conv(iKeyCod, VariantType.Date, "")
        'Modifica

        IsInsert = iIsInsert

    End Sub ' NEW


    ''' <summary>
    ''' LOAD GESTIONE FORM
    ''' </summary>
    Private Sub TABE08LIQ_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'Titoletto 
        GlobalF35.SetWindow(Me, "Gestione Liquidazione", True, True)
        'CHIAVE FISCALE
        Call GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        ' Imposta i parametri del menubar
        UC_MenuBar.SetControl(IsInsert, New Liquidazione(New Date(2000, 1, 31), False, Nothing, Nothing), False, Nothing, False, False, False, False)

        ' Associa l'evento di pressione del pulsante Salva su menubar
        AddHandler UC_MenuBar.FSave, AddressOf Me.btnOk_Click

        ' Associa l'evento di pressione del pulsante Esci su menubar
        AddHandler UC_MenuBar.FExit, AddressOf Me.btnCancel_Click

        ' Associa l'evento di pressione del pulsante Elimina su menubar
        AddHandler UC_MenuBar.FDelete, AddressOf Me.EliminaRecord

        ' Associa l'evento di pressione del pulsante Stampa su menubar
        AddHandler UC_MenuBar.FPrint, AddressOf Me.FPrint

        ' CREA MENU
        Call CreaBarraMenu()


        '*** COMBO BOX ***
        'DATA CONTO CORRENTE
        Call Gea.SetComboBox_ContoCorrente(ComboContoCorrente)

        'NASCONDI PANNELLO 
        PanelAmministratore.Visibility = Windows.Visibility.Collapsed

        'Trasforma in READ ONLY************************************************
        If [Global].GBLUSER_ADMIN = True Then
            ' Administrators see the operator and last change date but cannot edit them; for
            ' everyone else the panel stays collapsed. These fields are bound only on load and
            ' never written back.
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Windows.Visibility.Visible
        End If


        'LABEL  IVA DA SOSP./CASSA
        If Gea.GetGBL_GESTIONE_IVAXCASSA = True Then
            ' When both options are set, the cash-basis label is used because it is tested first.
            LabelIVADASOSP.Text = "Diff.Liq.IVA x Cassa"
        ElseIf Gea.GetGBL_LIQIVAxDATADOC = True Then
            LabelIVADASOSP.Text = "Diff.Liq.IVA x Dt.Doc."
        End If

        ' *** CHIAVE 
        Call AssociaControlliKey([Global].GlobalIOMode.FInput)

        ' *** CONTROLLI 
        'formatta i controlli nella form escluso la chiave
        Call AssociaControlli([Global].GlobalIOMode.FInput, True)

        ' *** DISATTIVA LA CHIAVE IN MODIFICA DEL CODICE
        If IsInsert = 0 Then
            ' In edit mode the settlement date cannot be changed.
            PanelKey.IsEnabled = 0
        End If

        'PERMESSI UTENTE ***
        If ClsB_Base.Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) = False Then
            ' Without create or delete permission the OK button is hidden.
            btnOk.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

    ''' <summary>
    ''' Crea barra menù personalizzata
    ''' </summary>
    Public Sub CreaBarraMenu()

        Dim mnuFunz As MenuItem

        ' Creo un nuovo menu
        mnuFunz = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        ' Aggiungo un Item al menu
        With mnuFunz
            .Items.Add(GlobalF35.Wpf_SetMenuItem("Ripartizione per Aliquota", AddressOf BtnRipPerAliq, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End With

        With mnuFunz
            ' This item saves the record and then books the payment entries.
            .Items.Add(GlobalF35.Wpf_SetMenuItem("Versa Liquidazione IVA", Sub() VersaLiquidazione(), "Imoney.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End With

        With mnuFunz
            ' This item opens the booked entries, or reports that none is linked.
            .Items.Add(GlobalF35.Wpf_SetMenuItem("Mostra movimenti di Liquidazione IVA", Sub() VisuaLiquidazione(), "SelnoMex.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End With

        'Attacco nella barra Menu
        UC_MenuBar.AddMenu(mnuFunz)

    End Sub


    ''' <summary>
    ''' CLICK SU CANCELLA
    ''' </summary>
    Private Sub btnCancel_Click()

        'CHIUDO
        Me.DialogResult = False

    End Sub


    ''' <summary>
    ''' CLICK SU PULSANTE OK 
    ''' RICHIAMA IL SALVATAGGIO DEL RECORD ED ESCE 
    ''' True salva e chiude la finestra 
    ''' False mantiene la finestra aperta 
    ''' </summary>
    Private Sub btnOk_Click()
        Dim RetSave As Boolean

        'SALVA IL RECORD
        RetSave = FSave()

        'VERIFICA SE SI DESIDERA CHIUDERE
        If RetSave = True Then

            'AGGIORNO IL VALORE DI RETURN
            [Global].GBL_W_CODICE_MODIFICATO = Conv(DateTimeDataLiq.DateValue, VariantType.String, "")

            'CHIUDO
            Me.DialogResult = True
        End If

    End Sub


    ''' <summary>
    ''' SALVATAGGIO DEI DATI 
    ''' </summary>
    Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        'Verifica le chiavi
        If Conv(DateTimeDataLiq.DateValue, VariantType.String, "") < New Date(2000, 1, 1) Then
            ' Dates before 1 January 2000 are refused.
            Call Messaggio("Inserire una data valida", "", True, False, False)
            ' Leaving here returns False, so OK, print and payment keep the window open.
            Exit Function
        End If

        'LEGGO DAI CONTROLLI Tasto OK
        Call AssociaControlliKey([Global].GlobalIOMode.FOutput)
        ' The key is read first so that KeyDataLiq holds the date on screen when AssociaControlli
        ' checks whether a record with that key already exists.
        Return AssociaControlli([Global].GlobalIOMode.FOutput, ChiediConferma)

    End Function

#Region " Gestire in funzione della chiave fisica della tabella sottostante "

    Public Sub AssociaControlliKey(ByVal Direction As [Global].GlobalIOMode)

        ' *** FA IL BIND DEI DATI CON I CONTROLLI  
        If Direction = [Global].GlobalIOMode.FInput Or IsInsert = True Then
            ' On output the key control is read only when inserting, so in edit mode KeyDataLiq
            ' keeps the loaded date and an edited record never moves to another key.
            Call BindControl(Direction, KeyDataLiq, DateTimeDataLiq, 0, "", "")
        End If

    End Sub
#End Region


    ''' <summary>
    ''' Associa Controlli
    ''' </summary>
    ''' <param name="Direction">IN o OUT</param>
    ''' <param name="ChiediConferma">Richiedi salvataggio</param>
    Public Function AssociaControlli(ByVal Direction As [Global].GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        ' *** INSTANZIA L'OGGETTO DA VISUALIZZARE 
        If Direction = [Global].GlobalIOMode.FInput Then
            'CREA ISTANZA OGGETTO
            ClsObj = New Liquidazione(KeyDataLiq, True, Nothing, Nothing)
        End If


        'Se SALVATAGGIO
        If Direction = [Global].GlobalIOMode.FOutput Then
            Dim ClsVerifica As Liquidazione
            Dim MSG As String

            ' ClsVerifica is loaded only to test Exist. The values saved come from ClsObj, which
            ' was created when the form was loaded.
            ClsVerifica = New Liquidazione(KeyDataLiq, False, Nothing, Nothing)

            'Richiede la conferma del salvataggio
            If ChiediConferma = True Then
                ' This is the default question. When inserting over a key that already exists, it
                ' is replaced by the overwrite warning below.
                MSG = Traduci("Si vuole salvare la registrazione ?", [Global].GlobalLanguage.Corrente, True, True, False)

                'Controllo se sono in INSERIMENTO
                If IsInsert = True Then

                    'Se MI TROVO in modalita INSERIMENTO ma il record ESISTE GIA
                    If ClsVerifica.Exist = True Then

                        'Richiede la forzatura di sovrascrittura dei dati 
                        MSG = ""
                        MSG = MSG + Traduci("Attenzione !!", [Global].GlobalLanguage.Corrente, True, True, False) + " " + Traduci("Esiste già una registrazione con lo stesso codice o chiave", [Global].GlobalLanguage.Corrente, True, True, False) + " Data:" + Conv(KeyDataLiq, VariantType.String, "") + vbCrLf
                        MSG = MSG + Traduci("Si vuole sovrascrivere ?", [Global].GlobalLanguage.Corrente, True, True, False)
                    End If

                End If

                ' The default button is No, so pressing Enter does not save.
                If GlobalF35.Wpf_MessageBox(MSG, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
                Else
                    ' Declining leaves ClsObj untouched and returns False, so the window stays
                    ' open.
                    Exit Function
                End If

            End If

        End If

        ' *** FA IL BIND DEI DATI CON I CONTROLLI 
        Call BindControl(Direction, ClsObj.DaData, DateTimeDaData, 0, "", "")

        Call BindControl(Direction, ClsObj.AData, DateTimeAData, 0, "", "")


        '##################################
        'PAGINE E RIGHE DEI REGISTRI IVA
        Call BindControl(Direction, ClsObj.ULTPAG_REGIVAACQ, TxtULTPAG_REGIVAACQ, 0, "", "")
        Call BindControl(Direction, ClsObj.ULTRIGA_REGIVAACQ, TxtULTRIGA_REGIVAACQ, 0, "", "")
        Call BindControl(Direction, ClsObj.ULTPAGINE_SEZACQ, TextULTPAGINE_SEZACQ, 0, "", "")

        Call BindControl(Direction, ClsObj.ULTPAG_REGIVAVEN, TxtULTPAG_REGIVAVEN, 0, "", "")
        Call BindControl(Direction, ClsObj.ULTRIGA_REGIVAVEN, TxtULTRIGA_REGIVAVEN, 0, "", "")
        Call BindControl(Direction, ClsObj.ULTPAGINE_SEZVEN, TextULTPAGINE_SEZVEN, 0, "", "")

        Call BindControl(Direction, ClsObj.ULTPAG_REGIVACORR, TxtULTPAG_REGIVACORR, 0, "", "")
        Call BindControl(Direction, ClsObj.ULTRIGA_REGIVACORR, TxtULTRIGA_REGIVACORR, 0, "", "")
        Call BindControl(Direction, ClsObj.ULTPAGINE_SEZCORR, TextULTPAGINE_SEZCORR, 0, "", "")

        '##################################
        'IVA ACQUISTI 
        Call BindControl(Direction, ClsObj.TOTIMPONACQ, TxtTOTIMPONACQ, 0, "", "")
        Call BindControl(Direction, ClsObj.TOTIVAACQ, TxtTOTIVAACQ, 0, "", "")
        '#################################

        'IMPONIBILE IVA 
        Call BindControl(Direction, ClsObj.IMPONACQINTRA, TxtIMPONACQINTRA, 0, "", "")
        Call BindControl(Direction, ClsObj.IVAACQINTRA, TxtIVAACQINTRA, 0, "", "")

        Call BindControl(Direction, ClsObj.IMPONACQEXTRA, TxtIMPONACQEXTRA, 0, "", "")
        Call BindControl(Direction, ClsObj.PurchaseExtraVat, TxtIVAACQEXTRA, 0, "", "")

        'INTRA REVERSE CHARGE
        Call BindControl(Direction, ClsObj.IMPONACQ_REVERSECHARGE, TxtIMPONACQ_REVERSE_CHARGE, 0, "", "")
        Call BindControl(Direction, ClsObj.IVAACQ_REVERSECHARGE, TxtIVAACQ_REVERSE_CHARGE, 0, "", "")
        '##################################
        'IVA VENDITE
        Call BindControl(Direction, ClsObj.TOTIMPONVEN, TxtTOTIMPONVEN, 0, "", "")
        Call BindControl(Direction, ClsObj.TOTIVAVEN, TxtTOTIVAVEN, 0, "", "")
        '#################################

        'NASCONDO PANNELLO INTRA
        PanelVenIntra.Visibility = Windows.Visibility.Collapsed

        ' These are bound although the panel is collapsed, so the stored intra sales values are
        ' loaded and written back unchanged on save.
        Call BindControl(Direction, ClsObj.IMPONVENINTRA, TxtIMPONVENINTRA, 0, "", "")
        Call BindControl(Direction, ClsObj.IVAVENINTRA, TxtIVAVENINTRA, 0, "", "")

        'Liquidazioni correttive
        Call BindControl(Direction, ClsObj.IMPONCORR, TxtIMPONCORR, 0, "", "")
        Call BindControl(Direction, ClsObj.IVACORR, TxtIVACORR, 0, "", "")


        '########################################################
        'IVA DA SOSPENDERE 
        Call BindControl(Direction, ClsObj.IVADASOSP, TxtIVADASOSP, 0, "", "")

        'VENDITE AL 22% (O PERCENTUALE IMPOSTA) DA STAMPARE IN QUELLA DELL'ANNO SUCCESSIVO
        Call BindControl(Direction, ClsObj.PERCASSA_IMPONVEN, TxtPERCASSA_IMPONVEN, 0, "", "")
        Call BindControl(Direction, ClsObj.PERCASSA_IVAVEN, TxtPERCASSA_IVAVEN, 0, "", "")

        'ACQUISTI AL 22% (O PERCENTUALE IMPOSTA) DA STAMPARE IN QUELLA DELL'ANNO SUCCESSIVO
        Call BindControl(Direction, ClsObj.PERCASSA_IMPONACQ, TxtPERCASSA_IMPONACQ, 0, "", "")
        Call BindControl(Direction, ClsObj.PERCASSA_IVAACQ, TxtPERCASSA_IVAACQ, 0, "", "")

        'SOSPESO ANNO PREC.==> Non esiste solamente da settare
        Call BindControl(Direction, ClsObj.PERCASSA_IMPONDASOSP, TxtPERCASSA_IMPONDASOSP, 0, "", "")
        Call BindControl(Direction, ClsObj.PERCASSA_IVADASOSP, TxtPERCASSA_IVADASOSP, 0, "", "")

        '#################################

        'IVA SPLITPAYMENT
        Call BindControl(Direction, ClsObj.SPLITPAYMENT_IMPON, TxtSPLITPAYMENT_IMPON, 0, "", "")
        Call BindControl(Direction, ClsObj.SPLITPAYMENT_IVA, TxtSPLITPAYMENT_IVA, 0, "", "")


        '########################################################
        'PLAFOND
        Call BindControl(Direction, ClsObj.PLAFOND_ART8C, TxtPlafond, 0, "", "")


        '########################################################
        'ACCONTO 
        Call BindControl(Direction, ClsObj.ACCONTO, TxtAcconto, 0, "", "")


        'IMPOSTA TRIMESTRALE E DI DICEMBRE 
        Call BindControl(Direction, ClsObj.IMPOSTATRIM, TxtIMPOSTATRIM, 0, "", "")

        'IVA DA LIQ 
        Call BindControl(Direction, ClsObj.IVADALIQ, TxtIVADALIQ, 0, "", "")

        'IVA A CRED. O DEB.
        Call BindControl(Direction, ClsObj.IVAACREDITO, TxtIVAACREDITO, 0, "", "")
        Call BindControl(Direction, ClsObj.IVAADEBITO, TxtIVAADEBITO, 0, "", "")

        'Arrotondamenti ### dalla versione 5.0.1 ###
        Call BindControl(Direction, ClsObj.ARROTIVA, TxtARROTIVA, 0, "", "")

        'PAGAMENTI 
        Call BindControl(Direction, ClsObj.IVAVERSATA, TxtIVAVERSATA, 0, "", "")

        'PAGAM_CONTOCORRENTE conto
        Call BindControl(Direction, ClsObj.PAGAM_CONTOCORRENTE, ComboContoCorrente, 5, "", "")

        Call BindControl(Direction, ClsObj.PAGAM_DATALIQUIDAZIONE, DateTimePAGAM_DataVersIVA, 0, "", "")

        Call BindControl(Direction, ClsObj.PAGAM_IVALIQ, TxtPAGAM_IVALIQ, 0, "", "")


        '##################################################################################
        If Direction = [Global].GlobalIOMode.FInput Then

            'MOVIMENTO DI CONTABILITA 
            'ID MOVIMENTO 
            Call BindControl(Direction, ClsObj.RifMovCont, TxtRifMovCont, 0, "", "")


            'OPERATORE 
            Call BindControl(Direction, ClsObj.Operatore, TxtOperatore, 0, "", "")

            'DATA ULTIMA MODIFICA 
            Call BindControl(Direction, ClsObj.DataEffReg, DateTimeDataUltMod, 0, "", "")

        End If


        'AGGIORNAMENTO DA SOLO 
        If Direction = [Global].GlobalIOMode.FOutput Then
            Dim RetSave As Integer

            'SALVA MOVIMENTO 
            RetSave = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, [Global].Conv(DateTimeDataLiq.DateValue, VariantType.String, ""), True)


            ' A result above zero means the save failed. Returning 0 gives False, so the caller
            ' keeps the window open and SetClsLink is skipped.
            If RetSave > 0 Then
                Return 0
            End If


        End If


        'AGGIORNA IL BINDING DEL NUOVO OGGETTO 
        UC_MenuBar.SetClsLink(ClsObj)

        'ESCI 
        Return True


    End Function


    ''' <summary>
    ''' Esegui Stampa
    ''' </summary>
    Function FPrint() As Boolean
        ' Saving without a question first makes the printout match what is on screen. If the save
        ' fails nothing is printed and False is returned.
        If FSave(chiediConferma:=False) = True Then

            ClsObj.Print("Base", "", Nothing, Nothing)

            Return True
        Else
            Exit Function
        End If
    End Function


    ''' <summary>
    ''' Click su pulsante elimina 
    ''' </summary>
    Public Sub EliminaRecord()
        ' The record is reloaded from the stored key before deleting, so unsaved edits are
        ' discarded. In edit mode the key control is not read, so the loaded date is the one
        ' deleted.
        Dim RetDel As Integer

        'Associa i controlli key 
        Call AssociaControlliKey([Global].GlobalIOMode.FOutput)

        'Carica le variabili sui controlli
        ClsObj = New Liquidazione(KeyDataLiq, False, Nothing, Nothing)


        'Cancella effettivamente
        RetDel = ClsObj.Elimina(KeyDataLiq, True, Nothing, True)

        ' A result above zero means errors: they are shown and the window stays open. Otherwise
        ' the window closes with DialogResult True.
        If RetDel > 0 Then

            'Ci sono errori 
            ClsObj.WPF_VisuaErrore()

        Else
            'Tutto ok chiude la form
            Me.DialogResult = True
        End If

    End Sub


    '*** Frontend *****************************************************

    ''' <summary>
    ''' Visualizza dettaglio IVA per distinta
    ''' </summary>
    Private Sub BtnRipPerAliq(sender As Object, e As RoutedEventArgs)

        RipPerAliq()

    End Sub


    ''' <summary>
    ''' Visualizza dettaglio IVA per distinta
    ''' </summary>
    Sub RipPerAliq()
        Try

            Me.Opacity = 1


            ' The rate breakdown window is modal and owned by this one. The collection it returns
            ' replaces ClsObj.Liquidazione_Righe however it is closed; this method only stores it
            ' on ClsObj.
            Dim FF As New VatLiquidationWindow

            'Setto il parente 
            FF.Owner = Me
            FF.WND_PADRE = Me

            'carica collezione aliquote IVA
            FF.RowCollection = ClsObj.Liquidazione_Righe

            'Apro il modal associato alla form inferiore 
            FF.ShowDialog()

            'Riprende la collezione aliquote IVA
            ClsObj.Liquidazione_Righe = FF.RowCollection

            'Rimette la FORM come prima 
            Me.Opacity = 1

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Importo il movimento di versamento 
    ''' </summary>
    Sub VersaLiquidazione()

        Dim PeriodoDa As Date
        Dim ContoCorrente As String = ""
        Dim DataMovimento As Date
        Dim ImportoIvaVersata As Double
        Dim MSG As String
        Dim RetSave As Boolean
        Dim RetMov As Long


        '##################################
        'Verifico i dati 
        ' 
        PeriodoDa = Conv(DateTimeDataLiq.DateValue, VariantType.Date, "")
        ' This value is empty when no account is selected.
        ContoCorrente = Form.GetComboBox_Value(ComboContoCorrente, True)
        DataMovimento = Conv(DateTimePAGAM_DataVersIVA.DateValue, VariantType.Date, "")

        'Verifico l'importo 
        ImportoIvaVersata = Conv(TxtPAGAM_IVALIQ.Text, VariantType.Double, "")


        'Data pagamento DEVE ESSERE >= PERIODO DA
        If DataMovimento < PeriodoDa Then
            ' A payment dated before the settlement date is refused before any question is asked.
            Call Messaggio("Il pagamento non può essere inferiore alla data di liquidazione", "", True, False, False)
            Exit Sub
        End If


        'Se l'IVA è inferiore a 0 verifico se andiamo a creare solamente un giroconto
        If ImportoIvaVersata <= 0 Then
            ' Zero or a negative amount is treated as VAT credit. Only the transfer on the VAT
            ' account is made, and no bank account is needed.
            MSG = Traduci("L'importo non è stato inserito pertanto verrà interpretato come IVA a Credito", [Global].GlobalLanguage.Corrente, True, True, False)
            MSG = MSG & " " & Traduci("Sarà creato solamente il giroconto su ERARIO C/IVA", [Global].GlobalLanguage.Corrente, True, True, False)
            MSG = MSG & vbCrLf
            MSG = MSG & Traduci("Si vuole procedere ?", [Global].GlobalLanguage.Corrente, True, True, False)

            'Sono a credito IVA 
            If GlobalF35.Wpf_MessageBox(MSG, "Conferma", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
            Else
                Exit Sub
            End If

        Else

            ' A bank account is required only when a positive amount is paid.
            If ContoCorrente = "" Then
                Call Messaggio("Inserire il conto corrente", "", True, False, False)
                Exit Sub
            End If

        End If


        'Salvo e poi provvedo a versare 
        MSG = ""
        ' After this confirmation the screen values are copied into ClsObj and saved without a
        ' further question. The entries are written only if that save succeeds, and shown only
        ' when a non-zero reference comes back.
        MSG = MSG & Traduci("Creare i movimenti contabili di liquidazione IVA ?", [Global].GlobalLanguage.Corrente, True, True, False)
        MSG = MSG & vbCrLf

        'Creare i movimenti contabili di liquidazione IVA ?
        'in seguito alla selezione del conto indicato
        If GlobalF35.Wpf_MessageBox(MSG, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then

            'Salvo senza chiedere
            RetSave = FSave(ChiediConferma:=False)

            'Se ho salvato allora posso scrivere il movimento di prima nota
            If RetSave = True Then

                'Scrittura movimento di prima nota
                RetMov = ClsObj.VersaLiquidazione()


                '#########################
                'È stato creato il movimento 
                If RetMov <> 0 Then

                    'Mostra il movimento 
                    Call VisuaLiquidazione()

                End If

                '#########################

            End If

        End If


    End Sub

    ''' <summary>
    ''' Apri form di movimentazione associata al movimento
    ''' </summary>
    Private Sub BtnGoMovCont_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoMovCont.Click

        Call VisuaLiquidazione()

    End Sub


    ''' <summary>
    ''' Mostra il movimento associato, precedente ed attuale
    ''' </summary>
    Sub VisuaLiquidazione()

        '###################################################
        'Visualizzazione Form liquidazione IVA 
        '###################################################
        If ClsObj.RifMovCont > 0 Then
            ' Without a first entry reference the message is shown and the second entry is not
            ' opened either.
            Call GarroNor.ALRINO.FormGestioneMovCont(ClsObj.RifMovCont)
        Else
            Call Messaggio("Il Movimento di liquidazione non è presente o è stato generato con una versione precedente", "", True, False, False)
            Exit Sub
        End If

        'Apertura secondo movimento di liquidazione se presente 
        If ClsObj.RifMovCont2 > 0 Then

            ' The second entry is opened only if it still exists. The first one is opened without
            ' that check.
            Dim MC As New MovimentoContabilita(ClsObj.RifMovCont2, False, Nothing, Nothing, Nothing, Nothing, Nothing)

            If MC.Exist = True Then
                Call GarroNor.ALRINO.FormGestioneMovCont(ClsObj.RifMovCont2)
            End If

        End If

    End Sub

End Class
