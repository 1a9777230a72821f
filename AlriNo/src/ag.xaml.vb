' Code-behind for the WPF window that edits the application's configuration. The constructor
' builds the menu bar, fills the choice combos with fixed or translated entries, checks a set of
' checkboxes and then calls AssociaControlli in SHOWING mode. Only after that does it raise the
' ModificaImpostazioniConfig and TestScreenshot_Enabled flags. The OK handler checks and corrects
' the entries, may stop without saving, and otherwise calls AssociaControlli in SAVING mode,
' Gea.SaveConfig and sets DialogResult to True. Administrators outside the start version also get
' a Funzioni menu that runs a data consistency check after asking for confirmation.
#Region "Imports"
Imports ClsB_Base
Imports GarroNor
Imports LormeTo
Imports DorroVo
Imports IxleTro
Imports System.Windows.Input
Imports ClsB_BaseUC_Gruppi
Imports System.Windows
Imports System.Windows.Controls
#End Region
Partial Public Class SettingsWindow
    Inherits Window
#Region "Variabili private per la gestione della finestra"
    ''' <summary>
    ''' Stays False while the constructor fills the controls and becomes True as one of its last
    ''' steps, so it is only True once the initial load is done.
    ''' </summary>
    Private ModificaImpostazioniConfig As Boolean = False
    Private MessaggioErrore As String = ""
    Private InsertCodMancanti As Boolean = False
    Private TraduciDescTabelle As Boolean = False
    Private bMenuSpeciali As Boolean = False
    ''' <summary>
    ''' Set True at the very end of the constructor, after every control has been prepared and
    ''' loaded.
    ''' </summary>
    Private TestScreenshot_Enabled As Boolean = False
#End Region


    Public Sub New()
        MyBase.New()
        'Questa chiamata è richiesta da Progettazione finestre.
        InitializeComponent()
        ' This is a shared global, so it keeps whichever help page key the window that last set it
        ' assigned.
        [Global].VENDOR_SITE_HELP_PAGETOVIEW = "UTIL02"
        CreaBarraMenu()
        GlobalF35.SetWindow(Me, "Gestione Impostazioni " & [Global].APPLICATION_NAME, True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        '-------------------------------------------------------

        [Global].SetComboBox_EmailSecurityProtocol(ComboWindowBackGroundColor)
        ' The background list starts with a blank entry, so the user can leave the colour unset.
        ' The brush names are added after it.
        ComboWindowBackGroundColor.Items.Clear()
        ComboWindowBackGroundColor.Items.Add("")
        ComboWindowForeGroundColor.Items.Clear()
        ComboWindowForeGroundColor.Items.Add("")
        ' The foreground colours are a short fixed list, unlike the background list, which holds
        ' every predefined brush.
        ComboWindowForeGroundColor.Items.Add("Black")
        ComboWindowForeGroundColor.Items.Add("White")
        ComboWindowForeGroundColor.Items.Add("DarkBlue")
        ComboWindowForeGroundColor.Items.Add("DarkRed")
        ComboWindowForeGroundColor.Items.Add("LightGray")
        ComboWindowForeGroundColor.Items.Add("LightBlue")
        ' Reflection on System.Windows.Media.Brushes returns one static property per predefined
        ' brush, and its Name, such as "AliceBlue", is what goes into the combo.
        For Each _Brush As System.Reflection.PropertyInfo In GetType(System.Windows.Media.Brushes).GetProperties()
            ComboWindowBackGroundColor.Items.Add(_Brush.Name)
        Next
        '-------------------------------------------------------
        CheckBox_STAMPADOC_TOTALI_SOLO_SU_ULTIMA_PAGINA.IsEnabled = False
        '-------------------------------------------------------
        ComboEticMagaDefault.Items.Clear()
        ' The label types start with a blank entry and are then translated through
        ' [Global].Traduci, so the text shown depends on the current language.
        ComboEticMagaDefault.Items.Add("")
        ComboEticMagaDefault.Items.Add([Global].Traduci("Standard"))
        ComboEticMagaDefault.Items.Add([Global].Traduci("Piccola"))
        ComboEticMagaDefault.Items.Add([Global].Traduci("QR Code"))
        ComboEticMagaDefault.Items.Add([Global].Traduci("Personalizzata"))
        ComboEticPacchiDefault.Items.Clear()
        ComboEticPacchiDefault.Items.Add("")
        ComboEticPacchiDefault.Items.Add([Global].Traduci("Per Riga"))
        ComboEticPacchiDefault.Items.Add([Global].Traduci("Per Quantità"))
        ComboEticPacchiDefault.Items.Add([Global].Traduci("Maxi (Per Quantità)"))
        ComboEticPacchiDefault.Items.Add([Global].Traduci("Maxi (Odette, Per Riga)"))
        ComboEticPacchiDefault.Items.Add([Global].Traduci("Maxi (Imballi Logistici GS1 e GDO, Per Riga)"))
        '-------------------------------------------------------
        ComboFaxServer.Items.Clear()
        ' The fax servers are fixed, untranslated names after a blank entry meaning none.
        ComboFaxServer.Items.Add("")
        ComboFaxServer.Items.Add("ZETAFAX")
        ComboFaxServer.Items.Add("FAXATOR")
        ComboFaxServer.Items.Add("ALTRI")
        ComboSMSServer.Items.Clear()
        ComboSMSServer.Items.Add("")
        ComboSMSServer.Items.Add("MOBYT")
        '-------------------------------------------------------
        LabelStato.Content = ""
        '-------------------------------------------
        CheckBoxAggiornaListini.IsChecked = True
        ' These checkboxes are checked before AssociaControlli runs in SHOWING mode, so they are
        ' the values the controls start from before that call.
        CheckBoxTaglieColori.IsChecked = True
        CheckBoxImballi.IsChecked = True
        CheckBoxGED.IsChecked = True
        CheckBoxContabilita.IsChecked = True
        CheckBoxProvvigioni.IsChecked = True
        CheckBoxVariante.IsChecked = True
        CheckBoxLotti.IsChecked = True
        AssociaControlli([Global].GlobalIOMode.SHOWING)
        VisuaBtnRecupero(False)

        ' In the start version the attendance tab is hidden. The same check also removes the
        ' Funzioni menu in CreaBarraMenu.
        If Gea.IsStartVersion() Then TabPresenze.Visibility = Visibility.Collapsed

        ModificaImpostazioniConfig = True

        ' Advice for cloud connections is shown only after the window has been loaded.
        If [Global].IsCloudConnection() Then ConsigliPerWebService()

        TestScreenshot_Enabled = True

    End Sub

    ''' <summary>
    ''' Builds a list of suggested settings, one line each. At present it only checks whether
    ''' advance and credit handling is enabled. The heading and the message are shown only if at
    ''' least one line was added.
    ''' </summary>
    Public Sub ConsigliPerWebService()

        Dim Stringa As String = ""
        If Gea.GBL_GESTIONE_ANTICIPI Then Stringa &= [Global].Traduci("Disattivare la gestione degli anticipi/fidi") & vbCrLf
        If Stringa <> "" Then
            Stringa = [Global].Traduci("Per migliorare le prestazioni di accesso ai dati si consiglia") & vbCrLf & Stringa
            [Global].Messaggio(Stringa, "", True)
        End If
    End Sub


    ''' <summary>
    ''' crea la barra dei menu
    ''' </summary>
    ''' <remarks></remarks>
    Sub CreaBarraMenu()

        Dim Funzioni As Boolean

        ' The Comandi menu is always created. Its Guida and Esci entries are also bound to the F1
        ' and ESC keys through the extra arguments.
        Dim MenuItemNew35 As MenuItem = GlobalF35.Wpf_SetMenuItem("Comandi")
            '--------------------------------------------------------------
            MenuItemNew35.Items.Add(GlobalF35.Wpf_SetMenuItem(ToDoList.GBL_MSG_TODOLIST, AddressOf ToDoList.ViewToDoList, "TODO.png"))
            '--------------------------------------------------------------
            MenuItemNew35.Items.Add(GlobalF35.Wpf_SetMenuItem("Guida", AddressOf [Global].Help, "help.png", "", AddressOf [Global].Help, Me, "F1"))
            '--------------------------------------------------------------
            MenuItemNew35.Items.Add(New Separator)
            '--------------------------------------------------------------
            MenuItemNew35.Items.Add(GlobalF35.Wpf_SetMenuItem("Esci", Sub() Me.Close(), "exit.png", , Sub() Me.Close(), Me, "ESC"))
            '--------------------------------------------------------------
        MenuPrinc.Items.Add(MenuItemNew35)
        '--------------------------------------------------------------

        Funzioni = True
        ' Funzioni starts as True and is cleared by either condition, so the menu appears only for
        ' an administrator outside the start version.
        If Not [Global].GBLUSER_ADMIN Then Funzioni = False
        If Gea.IsStartVersion() Then Funzioni = False

        If Funzioni Then

            Dim MenuGestione As MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni")
            '--------------------------------------------------------------
            MenuGestione.Items.Add(GlobalF35.Wpf_SetMenuItem("Verifica Incongruenza Dati", Sub() Me.VerificaAnomalie(), "bug.png"))
            '--------------------------------------------------------------
            MenuGestione.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Liste Vuote da Tabelle", Sub() Me.ImportaListeDaTabelle()))
            '--------------------------------------------------------------
            MenuPrinc.Items.Add(MenuGestione)

        End If

    End Sub

    ''' <summary>
    ''' Event handler that opens the help through [Global].Help, the same call the Guida menu entry
    ''' uses.
    ''' </summary>
    Private Sub ShowHelp(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        [Global].Help()
    End Sub

#Region "--------------------------------- BOTTONI DI CONFERMA/ANNULLA E ALTRE ROUTINE LOCALI ------------ ---------------------"

    ''' <summary>
    ''' sub che gestisce gli eventi successivi al click del pulsante di annulla modifica/inserimento
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)


        '------------------------------
        DialogResult = False
        '------------------------------

    End Sub

    ''' <summary>
    ''' sub che gestisce gli eventi successivi al click del pulsante di conferma modifica/inserimento
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim S As String

        ' Caps the global short-description length at 50, for example 80 becomes 50, before any
        ' check on the form.
        If Gea.GBL_NCHRDESCRBREVE > 50 Then Gea.GBL_NCHRDESCRBREVE = 50

        '------------------------------
        'Per le quantità il controllo è a parte, non può essere su diversi decimali
        If [Global].Conv(TxtDecimaliQta.Text, VariantType.Integer, "") > 5 Then
            ' A value above 5, for example 7, is reset to 5 after the message, and the save
            ' carries on. The same applies to the price decimals below.
            [Global].Messaggio("Non possono essere essere gestiti più di 5 decimali", "", True)
            TxtDecimaliQta.Text = "5"
        End If
        If [Global].Conv(TxtDecimaliPrezzi.Text, VariantType.Integer, "") > 5 Then
            [Global].Messaggio("Non possono essere essere gestiti più di 5 decimali", "", True)
            TxtDecimaliPrezzi.Text = "5"
        End If

        '------------------------
        'PERCIVA_SUFATTUREATTIVE
        If [Global].Conv(TxtIVAOrd.Text, VariantType.Single, "") = [Global].Conv(TxtPERCIVA_SUFATTUREATTIVE.Text, VariantType.Single, "") Then
            ' Entering the same rate in both fields, for example 22 and 22, resets the
            ' sales-invoice rate to 0. A non-zero value is kept only when it differs from the
            ' ordinary rate.
            [Global].Messaggio("La % IVA sulle fatture emesse deve essere indicata solo se diversa dall'IVA Ordinaria", "", True)
            TxtPERCIVA_SUFATTUREATTIVE.Text = "0"
        End If
        '------------------------

        '-----------------------------------
        If [Global].Conv(TxtMAXGGVALIDITACOSTOCORRENTE.Text, VariantType.Integer, "") < 1 Then
            ' A value below 1, for example 0, is reset to 1. The message also includes the field's
            ' tooltip text, which explains the setting.
            [Global].Messaggio([Global].Traduci("Attenzione !!") + vbCrLf _
                                  + [Global].Traduci("Non sono stati indicati i giorni di validità del Costo Corrente calcolato") + vbCrLf _
                                  + TxtMAXGGVALIDITACOSTOCORRENTE.ToolTip, "", True)
            TxtMAXGGVALIDITACOSTOCORRENTE.Text = "1"
        End If
        '-----------------------------------
        '-----------------------------------
        'RICERCA PROTOCOLLI ACQUISTO
        TxtSerieProtAcqIntra.Text = UCase([Global].Conv(TxtSerieProtAcqIntra.Text, VariantType.String, ""))
        ' Every protocol series is upper-cased first, so "i" and "I" compare as equal in the
        ' duplicate checks below.
        TxtSerieProtAcqExtra.Text = UCase([Global].Conv(TxtSerieProtAcqExtra.Text, VariantType.String, ""))
        TxtSerieProtAcqIntra_Servizi.Text = UCase([Global].Conv(TxtSerieProtAcqIntra_Servizi.Text, VariantType.String, ""))
        TxtSerieProtAcqExtra_Servizi.Text = UCase([Global].Conv(TxtSerieProtAcqExtra_Servizi.Text, VariantType.String, ""))
        ' Blank series get the defaults I, J, S and T, which are all different, so blank fields
        ' alone can never trigger the duplicate message.
        If [Global].Conv(TxtSerieProtAcqIntra.Text, VariantType.String, "") = "" Then TxtSerieProtAcqIntra.Text = "I"
        If [Global].Conv(TxtSerieProtAcqExtra.Text, VariantType.String, "") = "" Then TxtSerieProtAcqExtra.Text = "J"
        If [Global].Conv(TxtSerieProtAcqIntra_Servizi.Text, VariantType.String, "") = "" Then TxtSerieProtAcqIntra_Servizi.Text = "S"
        If [Global].Conv(TxtSerieProtAcqExtra_Servizi.Text, VariantType.String, "") = "" Then TxtSerieProtAcqExtra_Servizi.Text = "T"
        ' The six comparisons below cover every pair of the four series. Any equal pair ends the
        ' handler without saving and leaves the window open, although the corrections already made
        ' to the fields stay in place.
        S = "Le serie dei protocolli Intra e Extra CEE per Beni e Servizi devono essere diverse"
        If [Global].Conv(TxtSerieProtAcqIntra.Text, VariantType.String, "") = [Global].Conv(TxtSerieProtAcqIntra_Servizi.Text, VariantType.String, "") Then
            GlobalF35.Wpf_MessageBox(S)
            Exit Sub
        End If
        If [Global].Conv(TxtSerieProtAcqIntra.Text, VariantType.String, "") = [Global].Conv(TxtSerieProtAcqExtra.Text, VariantType.String, "") Then
            GlobalF35.Wpf_MessageBox(S)
            Exit Sub
        End If
        If [Global].Conv(TxtSerieProtAcqIntra.Text, VariantType.String, "") = [Global].Conv(TxtSerieProtAcqExtra_Servizi.Text, VariantType.String, "") Then
            GlobalF35.Wpf_MessageBox(S)
            Exit Sub
        End If
        If [Global].Conv(TxtSerieProtAcqExtra.Text, VariantType.String, "") = [Global].Conv(TxtSerieProtAcqIntra_Servizi.Text, VariantType.String, "") Then
            GlobalF35.Wpf_MessageBox(S)
            Exit Sub
        End If
        If [Global].Conv(TxtSerieProtAcqExtra.Text, VariantType.String, "") = [Global].Conv(TxtSerieProtAcqExtra_Servizi.Text, VariantType.String, "") Then
            GlobalF35.Wpf_MessageBox(S)
            Exit Sub
        End If
        If [Global].Conv(TxtSerieProtAcqExtra_Servizi.Text, VariantType.String, "") = [Global].Conv(TxtSerieProtAcqIntra_Servizi.Text, VariantType.String, "") Then
            GlobalF35.Wpf_MessageBox(S)
            Exit Sub
        End If
        '-----------------------------------

        '-----------------------------------
        '-----------------------------------
        If CheckBoxIVAXCassa.IsChecked And CheckBoxLiqIVAperDATADOC.IsChecked Then
            ' Cash-basis VAT and VAT settlement by document date cannot both be on. In that case
            ' only the message is shown: nothing is saved and the dialog stays open.
            GlobalF35.Wpf_MessageBox("Non è possibile attivare 'Liquidazione IVA x Data Documento' se gestita l'IVA per cassa")


            '-----------------------------------
            '-----------------------------------
        Else

            ' The next backup date is capped at three months from now. A date six months ahead
            ' becomes Now.AddMonths(3), which includes the current time of day.
            If Me.DateTime_DataProxBackup.DateValue > Now.AddMonths(3) Then Me.DateTime_DataProxBackup.DateValue = Now.AddMonths(3)

            '-------------------------
            S = VerificaCartelle()
            ' Any message from VerificaCartelle is shown, but the save stops only if it contains
            ' "C:\" in any case. Otherwise saving goes on.
            If S <> "" Then
                [Global].Messaggio(S, "", True)
                If InStr(UCase(S), "C:\") > 0 Then
                    [Global].Messaggio("Non è possibile continuare se non viene rimossa dal tab 'Servizi e Cartelle'", "", True)
                    Exit Sub
                End If
            End If
            '-------------------------
            AssociaControlli([Global].GlobalIOMode.SAVING)
            ' These two global lists are set to Nothing after the controls have been passed
            ' through AssociaControlli in SAVING mode and before Gea.SaveConfig is called.
            Gea.W_ClsList = Nothing
            Gea.W_PKList = Nothing
            Gea.SaveConfig()

            ' Setting DialogResult closes the window when it was opened with ShowDialog, and
            ' reports that the settings were saved.
            DialogResult = True

        End If
        '-----------------------------------
    End Sub

    ''' <summary>
    ''' Shows a status text, asks for confirmation and runs VerificaImpostazioni(False, False) under
    ''' a wait cursor only on Yes. The status text is cleared whatever the answer.
    ''' </summary>
    Public Sub VerificaAnomalie()

        Dim Question As String
        Dim Answer As System.Windows.Forms.DialogResult

        LabelStato.Content = [Global].Traduci("Operazione in corso ..")
        Question = [Global].Traduci("Verificare la congruenza dei dati potrebbe richiedere diversi secondi") & vbCrLf _
                                 & [Global].Traduci("Si vuole procedere ?")
        ' Button2 makes No the default, so pressing Enter does not start the lengthy check.
        Answer = GlobalF35.Wpf_MessageBox(Question, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)
        If Answer = System.Windows.Forms.DialogResult.Yes Then

            ' The wait cursor is set before the check and reset to Nothing afterwards, which
            ' restores the window's normal cursor.
            Cursor = Cursors.Wait
            ClsB_Base.Form.DoEvents()
            VerificaImpostazioni(False, False)
            Cursor = Nothing

        End If
        LabelStato.Content = ""

    End Sub

#End Region

End Class
