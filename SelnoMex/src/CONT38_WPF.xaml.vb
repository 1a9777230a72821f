' Provides a window that produces files for the tax authority: a periodic VAT settlement
' communication, an export of invoice data, or an annulment of a previously sent export. On load,
' the window fills its combo boxes and defaults. It reads the declarant, intermediary and activity
' codes that the Closing handler saved to the current user's registry. Editing the year or period
' text recomputes a quarter date range through ChangePeriodo. The menu bar's Go event reaches FGo,
' which asks for confirmation and passes that date range to Comunica. Comunica validates the
' inputs and calls the generator that matches the selected extraction type.
Imports System
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_BaseUC
Imports ClsB_BaseUC.UCWPF_MenuBar
Imports GarroNor
Imports LormeTo
Imports LormeTo.Gea
Imports LormeTo.GeaPRM

Partial Public Class SpesometroWindow
    Inherits Window

    ''' <summary>
    ''' Integer cast to the language enum and passed as the language argument of every Traduci call
    ''' in this window.
    ''' </summary>
    Private Const LINGUA_ITALIANO As GlobalLanguage = CType(98, GlobalLanguage)

    ''' <summary>
    ''' Index selected in ComboBoxTipoEstr when Loaded runs. Zero matches TE_LIQIVA, because Loaded
    ''' adds that item first.
    ''' </summary>
    Private TE_INDEX As Integer = 0
    ''' <summary>
    ''' These display strings also act as keys: Comunica, ChangePeriodo and the selection handler
    ''' compare SelectedItem to them, so editing one text changes both the label and the matching.
    ''' </summary>
    Private TE_SPESOMETRO As String = "Esterometro (o Spesometro)"
    Private TE_SPESOMETRO_ANNULLAMENTO As String = "Annullamento Esterometro (o Spesometro)"
    Private TE_LIQIVA As String = "Liquidazione IVA"

    ''' <summary>
    ''' Selects the VAT settlement entry. The field is set too, so a call made before Loaded still
    ''' takes effect when Loaded applies TE_INDEX.
    ''' </summary>
    Public Sub SetLIQIVA()
        TE_INDEX = 0
        ComboBoxTipoEstr.SelectedIndex = TE_INDEX
    End Sub

    Public Sub New()
        InitializeComponent()

        ' Menu bar controls and the selection panel stay hidden until Loaded has filled every
        ' field; the panel is shown again at the end of that handler.
        UC_MenuBar.Loading_HideControls()

        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub CONT38_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        GlobalF35.SetWindow(Me, "Comunicazioni all'AE", True, True)

        ' The False argument is passed unchanged to GeaForm; its effect is decided there.
        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' Wires the menu bar's Go action to FGo, which is the only entry point to generation in
        ' this window.
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        ComboBoxTipoEstr.Items.Clear()

        ComboBoxTipoEstr.Items.Add(TE_LIQIVA)
        ComboBoxTipoEstr.Items.Add(TE_SPESOMETRO)
        ComboBoxTipoEstr.Items.Add(TE_SPESOMETRO_ANNULLAMENTO)

        ' Setting the index raises ComboBoxTipoEstr_SelectionChanged, which sets the initial panel
        ' visibility.
        ComboBoxTipoEstr.SelectedIndex = TE_INDEX

        ' The default period is the previous month. For example, in March the year stays the same
        ' and the period becomes 2, which ChangePeriodo turns into the first quarter. In January
        ' the default becomes December of the previous year. Each assignment raises TextChanged
        ' and so reruns ChangePeriodo.
        TxtAnno.Text = Conv(Now.Year, VariantType.Empty, "").ToString
        Select Case Now.Month
            Case 1
                TxtAnno.Text = Conv(Now.Year - 1, VariantType.Empty, "").ToString
                TxtPeriodo.Text = "12"
            Case Else
                TxtPeriodo.Text = Conv(Now.Month - 1, VariantType.Empty, "").ToString
        End Select

        ' Autotrasportatori mode pre-checks the fourth-quarter option described in its tooltip.
        If GBL_GESTIONE_IVAXAUTOTRASPORTATORI = True Then
            CheckBoxQuartoTrimestreUg4.IsChecked = True
        End If

        ' The file sequence number starts at 00, and the document limit starts at 1000, the cap
        ' given in its tooltip. Both document kinds (DTE and DTR) are included by default.
        TxtProgrNomeFile.Text = "00"
        TxtMaxNFatt.Text = "1000"
        CheckBoxDTE.IsChecked = True
        CheckBoxDTR.IsChecked = True

        ' Restores the declarant code saved by the Closing handler. If nothing is stored, it falls
        ' back to the company fiscal code.
        TextDichiarante.Text = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT38_CFDich", Nothing)
        If Conv(TextDichiarante.Text, VariantType.String, "") = "" Then
            TextDichiarante.Text = GetCOMPANY_CFISC()
        End If
        TextCaricaDichiarante.Text = "1"

        TxtIntermediario.Text = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT38_CFInt", Nothing)

        Dim Text As String = ""
        Text = ""

        Text += "Note : Le seguenti anomalie potrebbero causare lo scarto dell'intero flusso :" & vbCrLf
        Text += "- I codici fiscali devono essere scritti senza spazi iniziali o intermedi" & vbCrLf
        Text += "- Tutti i caratteri (dati anagrafici, codici fiscali) devono essere inseriti in maiuscolo" & vbCrLf
        Text += "- Il nome del comune del contribuente deve essere quello registrato all'anagrafe dei comuni" & vbCrLf

        LabelNote.Text = Text

        SuperTextFileAnag.SetControl(UCWPF_SuperText.TypeOfText.File, "Elenco Fatture", GlobalFileType.Text, Nothing)
        SuperTextFileXLS.SetControl(UCWPF_SuperText.TypeOfText.File, "Foglio di Verifica Dati", GlobalFileType.Text, Nothing)

        ' Both output paths sit in the CONTAB archive folder.
        SuperTextFileAnag.TextBase = GetPath_Archivio("CONTAB") & "\SpesoMtr.TXT"
        SuperTextFileXLS.TextBase = GetPath_Archivio("CONTAB") & "\ElencoSpesometro.XLS"

        ' The default threshold for sales to private customers, as described in the field's
        ' tooltip.
        TxtImportoMinimo.Text = "3600"

        CheckBoxTroncaImporti.IsChecked = True

        ComboBoxTipoSped.Items.Clear()

        ComboBoxTipoSped.Items.Add("Ordinario")
        ComboBoxTipoSped.Items.Add("Sostitutivo")
        ComboBoxTipoSped.Items.Add("Annullamento")

        ' Index 0 is Ordinario, so PanelTipoSped starts hidden through the SelectionChanged
        ' handler.
        ComboBoxTipoSped.SelectedIndex = 0

        TxtATECO.Text = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT38_ATECO", Nothing)

        ' Tooltips are assigned only when the global tooltip setting is on. Most texts go through
        ' Traduci, but some are plain literals.
        If GetGBL_MSG_TOOLTIP_SHOW() = True Then

            CheckBoxQuartoTrimestreUg4.ToolTip = "Devono selezionare questa opzione SOLO i contribuenti trimestrali IVA che non versano acconto (Autotrasportatori iscritti all'Albo e Distributori di Carburante)" & vbCrLf &
                "Per tutti gli altri (la maggioranza) sul file verrà indicato Trimestre = 5 e non saranno riportati InteressiDovuti e ImportoDaVarsare" & vbCrLf &
                "Infatti, avendo versato Acconto IVA e dovendo versare Saldo, questi valori verranno conteggiati al momento del Saldo"

            Dim dov As String = Traduci("Anno/Trimestre fiscale di riferimento per cui sarà estratto l'Esterometro", LINGUA_ITALIANO, True, True, False)
            TxtAnno.ToolTip = dov
            TxtPeriodo.ToolTip = dov

            TxtProgrNomeFile.ToolTip = _
                Traduci("Numero Progressivo del Nome File nel periodo", LINGUA_ITALIANO, True, True, False) & vbCrLf &
                Traduci("Deve contenere valore diverso da '00' in caso di annullamento o di reinvio del flusso (Valori ammessi da 00 a 99)", LINGUA_ITALIANO, True, True, False)

            TxtMaxNFatt.ToolTip = Traduci("Numero Massimo di Documenti in un singolo flusso, se superiore di 1000 il flusso non verrà accettato dall'AE", LINGUA_ITALIANO, True, True, False)
            TextDichiarante.ToolTip = Traduci("Codice fiscale del dichiarante la comunicazione (azienda, del tutore o del curatore fallimentare)", LINGUA_ITALIANO, True, True, False)
            TextCaricaDichiarante.ToolTip = Traduci("Carica del dichiarante come previsto dalla tabella dell'AE", LINGUA_ITALIANO, True, True, False)
            TxtIntermediario.ToolTip = Traduci("Codice fiscale del commercialista consulente che invia il flusso", LINGUA_ITALIANO, True, True, False) & vbCrLf &
                Traduci("Nel caso sia inviato da uno studio associato richiedere il codice fiscale con cui è conosciuta dall'AE", LINGUA_ITALIANO, True, True, False)

            SuperTextFileAnag.ToolTip = "Nome del file generato che sarà da inoltrare all'AE"
            SuperTextFileXLS.ToolTip = "Nome del file leggibile da foglio elettronico che contiene le stesse informazioni riportate sul flusso per l'AE"

            TxtImportoMinimo.ToolTip = "Importo delle vendite a Privati oltre il quale l'operazione deve essere inclusa nel flusso"
            TxtATECO.ToolTip = "Codice che identifica l'attività aziendale attribuito all'atto del rilascio della partita IVA" & vbCrLf &
                "Si veda anche http://www.codiciateco.it/"
            ComboBoxTipoSped.ToolTip = "Il primo invio deve essere di tipo Ordinario" & vbCrLf &
                "In caso di errori è possibile inviare un flusso di annullamento o sostituzione" & vbCrLf &
                "Per annullare/sostituire un flusso occorre conoscere i codici assegnati dall'AE ed inviati in sede di accettazione del flusso stesso"


        End If


        ' Reveals the panel now that every default has been set.
        PanelSel.Visibility = Windows.Visibility.Visible

    End Sub

    ''' <summary>
    ''' Persists the three codes on every close, including empty values, so the next Loaded restores
    ''' exactly what was last typed.
    ''' </summary>
    Private Sub CONT38_WPF_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT38_CFDich", TextDichiarante.Text)
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT38_CFInt", TxtIntermediario.Text)
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "CONT38_ATECO", TxtATECO.Text)
    End Sub

    ''' <summary>
    ''' Only the end date is checked with IsValidDateFunction. Both dates are then reread from the
    ''' date controls that ChangePeriodo last filled. The default button is No, so pressing Enter
    ''' cancels the run.
    ''' </summary>
    Public Sub FGo()

        Dim DaData As Date
        Dim AData As Date
        DaData = Conv(DateTimeADataComp.DateValue, VariantType.Date, "")
        If IsValidDateFunction(DaData) = False Then
            Messaggio("Funzione non disponibile per il periodo richiesto", "", True, False, False)
            Return
        End If
        DaData = Conv(DateTimeDaDataComp.DateValue, VariantType.Date, "")
        AData = Conv(DateTimeADataComp.DateValue, VariantType.Date, "")

        Dim Text As String = ""
        Text = ""
        Text += Traduci("Sarà generato il flusso da inviare all'AE", LINGUA_ITALIANO, True, True, False)
        Text += vbCrLf
        Text += Traduci("Si vuole procedere ?", LINGUA_ITALIANO, True, True, False) & vbCrLf
        If GlobalF35.Wpf_MessageBox(Text, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then
            Comunica(DaData, AData)
        End If


    End Sub

    ''' <summary>
    ''' The run stops before the wait cursor is set if the sequence number is above 99 or either
    ''' fiscal code is invalid. A code is accepted when it is empty, or has 11 characters and passes
    ''' ControllaPIVA, or has 16 characters and passes ControllaCFis. Any other length, such as 13,
    ''' is rejected.
    ''' </summary>
    Sub Comunica(ByVal DaDataReg As Date, ByVal ADataReg As Date)

        Dim ProgrNomeFile As Integer = Conv(TxtProgrNomeFile.Text, VariantType.Integer, "")
        If ProgrNomeFile > 99 Then
            Messaggio("Il Progressivo Nome file deve essere minore di 100", "", True, False, False)
            Return
        End If

        ' MaxNFatt is not range-checked here; it is passed to the export as it stands.
        Dim MaxNFatt As Integer = Conv(TxtMaxNFatt.Text, VariantType.Integer, "")

        Dim PercorsoFile As String = GetPath_Archivio("CONTAB")
        Dim Dichiarante As String = Conv(TextDichiarante.Text, VariantType.String, "")
        Dim CaricaDichiarante As String = Conv(TextCaricaDichiarante.Text, VariantType.String, "")
        Dim Intermediario As String = Conv(TxtIntermediario.Text, VariantType.String, "")
        ' Shared success text, shown by each branch only when its generator returns 0.
        Dim msgRes As String = _
            Traduci("Operazione eseguita correttamente", LINGUA_ITALIANO, True, True, False) & vbCrLf & _
            Traduci("Files generati nella cartella", LINGUA_ITALIANO, True, True, False) & " " & PercorsoFile

        Dim dichiMsg As String = Traduci("Codice Fiscale Dichiarante o Intermediario non valido", LINGUA_ITALIANO, True, True, False)
        For i As Integer = 1 To 2
            Dim vv As String = Dichiarante
            If i = 2 Then vv = Intermediario
            If Conv(vv, VariantType.String, "") <> "" Then
                If vv.Length = 11 Then
                    If ControllaPIVA(vv) = False Then
                        Messaggio(dichiMsg, "", True, False, False)
                        Return
                    End If
                ElseIf vv.Length = 16 Then
                    If ControllaCFis(vv) = False Then
                        Messaggio(dichiMsg, "", True, False, False)
                        Return
                    End If
                Else
                    Messaggio(dichiMsg, "", True, False, False)
                    Return
                End If
            End If
        Next

        ' Each early return after this point resets the cursor itself; otherwise the final line
        ' resets it.
        Me.Cursor = Input.Cursors.Wait

        ' The three If blocks are separate, but SelectedItem holds only one string, so at most one
        ' branch runs.
        If ComboBoxTipoEstr.SelectedItem = TE_SPESOMETRO Then


            ' Years before 2017 are refused with a message. The cursor is restored before
            ' returning.
            If Conv(TxtAnno.Text, VariantType.Long, "") < 2017 Then
                Messaggio("Questa funzione non deve più essere utilizzata ed è stata rimossa. " & vbCrLf & _
                          "Usare vecchie versioni di AlriNo o richiederne l'integrazione.", "", True, False, False)
                Me.Cursor = Nothing
                Return
            End If


            Dim R As Integer = Spesometro2017.Spesometro_2017(PercorsoFile, DaDataReg, ADataReg, Dichiarante, CaricaDichiarante, _
                                             MaxNFatt, CheckBoxDTE.IsChecked, CheckBoxDTR.IsChecked, _
                UC_MenuBar.ProgressBar1, ProgrNomeFile)
            ' Shows the totals only when the generator returns 0. The SP2017 totals are read from
            ' Spesometro2017 after the call. If both taxable totals are zero, a second message
            ' points to the invoice-type table.
            If R = 0 Then
                msgRes &= vbCrLf
                msgRes &= vbCrLf
                msgRes = msgRes + "Totale Impon.DTE : " + Conv(Spesometro2017.SP2017_TotImpon_DTE, VariantType.String, "") + " " + GetGBL_EURO() + vbCrLf
                msgRes = msgRes + "Totale IVA DTE . : " + Conv(Spesometro2017.SP2017_TotIVA_DTE, VariantType.String, "") + " " + GetGBL_EURO() + vbCrLf
                msgRes = msgRes + "Totale Impon.DTR : " + Conv(Spesometro2017.SP2017_TotImpon_DTR, VariantType.String, "") + " " + GetGBL_EURO() + vbCrLf
                msgRes = msgRes + "Totale IVA DTR . : " + Conv(Spesometro2017.SP2017_TotIVA_DTR, VariantType.String, "") + " " + GetGBL_EURO() + vbCrLf
                Messaggio(msgRes, "", True, False, False)
                If Spesometro2017.SP2017_TotImpon_DTE = 0 And Spesometro2017.SP2017_TotImpon_DTR = 0 Then
                    Messaggio("Verificare se nella tabella Tipo Fatture è stato indicato quali documenti devono essere inseriti nell'Esterometro", "", True, False, False)
                End If
            End If

        End If

        If ComboBoxTipoEstr.SelectedItem = TE_SPESOMETRO_ANNULLAMENTO Then
            ' The input box is pre-filled with zeros. An empty answer skips the annulment, and no
            ' message is shown.
            Dim IdFileAnnullare As String = GlobalF35.Wpf_InputBox("IdFile da Annullare", "", "0000000", False)
            If IdFileAnnullare <> "" Then
                Dim Mov As New MovimentoContabilita(0L, False, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' The annulment uses only the end date of the range, along with the declarant
                ' data, the sequence number and the IdFile that was entered.
                Dim R As Integer = Spesometro2017.Spesometro_2017_Annullamento(PercorsoFile, ADataReg, Dichiarante, CaricaDichiarante, ProgrNomeFile, IdFileAnnullare)
                If R = 0 Then
                    Messaggio(msgRes, "", True, False, False)
                End If
            End If
        End If


        If ComboBoxTipoEstr.SelectedItem = TE_LIQIVA Then
            Dim Liq As New Liquidazione(ADataReg, True, Nothing, Nothing)
            ' The intermediary code is passed only in this branch. The fourth-quarter checkbox
            ' value is forwarded as a flag.
            Dim R As Long = Liq.ComunicazioneIVP17(PercorsoFile, DaDataReg, ADataReg, Dichiarante, CaricaDichiarante, Intermediario, Nothing, CheckBoxQuartoTrimestreUg4.IsChecked)
            If R = 0 Then
                Messaggio(msgRes, "", True, False, False)
            End If
        End If


        Me.Cursor = Nothing

    End Sub


    ''' <summary>
    ''' Only the first letter of the shipment type matters. "O" (Ordinario) hides PanelTipoSped;
    ''' Sostitutivo and Annullamento show it.
    ''' </summary>
    Private Sub ComboBoxTipoSped_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoSped.SelectionChanged

        Select Case Mid(Conv(ComboBoxTipoSped.SelectedItem, VariantType.String, ""), 1, 1)
            Case "O"
                PanelTipoSped.Visibility = Windows.Visibility.Hidden
            Case Else
                PanelTipoSped.Visibility = Windows.Visibility.Visible
        End Select

    End Sub

    Private Sub TxtAnno_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtAnno.TextChanged
        ChangePeriodo()
    End Sub

    Private Sub TxtTrimestre_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtPeriodo.TextChanged
        ChangePeriodo()
    End Sub

    ''' <summary>
    ''' Turns the year and period text into a calendar-quarter range. A period outside 1 to 12
    ''' counts as 1. For example, year 2024 with period 5 gives 01/04/2024 to the last day of month
    ''' 6. Years before 2017 show Panel2013. The computed dates are written into the two date
    ''' controls, and FGo reads them from there.
    ''' </summary>
    Sub ChangePeriodo()

        Dim Anno As Integer
        Dim Mese As Integer
        Dim DaData As Date
        Dim AData As Date

        Anno = Conv(TxtAnno.Text, VariantType.Integer, "")
        Mese = Conv(TxtPeriodo.Text, VariantType.Integer, "")

        If Mese < 1 Or Mese > 12 Then Mese = 1

        If Anno < 2017 Then
            Panel2013.Visibility = Windows.Visibility.Visible
        Else
            Panel2013.Visibility = Windows.Visibility.Hidden
        End If

        DaData = New Date(Anno, Mese, 1)
        AData = UltimoDelMese(Mese, Anno)

        Select Case Anno
            Case 2018
                DaData = Conv("01/07/" & Anno, VariantType.Date, "")
                AData = Conv("31/12/" & Anno, VariantType.Date, "")
        End Select

        Dim GestioneIVAXAutotrasportatori As Boolean = True

        ' The quarter start dates are built as day/month/year strings and converted with Conv. The
        ' end dates come from UltimoDelMese.
        Select Case Mese
            Case 1, 2, 3
                DaData = Conv("01/01/" & Anno, VariantType.Date, "")
                AData = UltimoDelMese(3, Anno)
            Case 4, 5, 6
                DaData = Conv("01/04/" & Anno, VariantType.Date, "")
                AData = UltimoDelMese(6, Anno)
            Case 7, 8, 9
                DaData = Conv("01/07/" & Anno, VariantType.Date, "")
                AData = UltimoDelMese(9, Anno)
            Case 10, 11, 12
                DaData = Conv("01/10/" & Anno, VariantType.Date, "")
                AData = UltimoDelMese(12, Anno)
        End Select

        DateTimeDaDataComp.DateValue = DaData
        DateTimeADataComp.DateValue = AData

        Me.PanelLiqIVA.Visibility = Windows.Visibility.Visible

        ' For the VAT settlement, a range ending in month 10 or later, which is the fourth
        ' quarter, hides PanelLiqIVA.
        If ComboBoxTipoEstr.SelectedItem = TE_LIQIVA Then
            If AData.Month >= 10 Then
                Me.PanelLiqIVA.Visibility = Windows.Visibility.Hidden
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the panels for the chosen extraction type. VAT settlement shows PanelLiqIVA and
    ''' PanelSpes. The export shows PanelLiqIVA and the intermediary panel. Annulment shows all
    ''' three. This handler always makes PanelLiqIVA visible; the fourth-quarter hiding happens only
    ''' in ChangePeriodo.
    ''' </summary>
    Private Sub ComboBoxTipoEstr_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged
        PanelLiqIVA.Visibility = Windows.Visibility.Visible
        PanelSpes.Visibility = Windows.Visibility.Hidden
        PanelIntermediario.Visibility = Windows.Visibility.Hidden
        If ComboBoxTipoEstr.SelectedItem = TE_SPESOMETRO Then PanelIntermediario.Visibility = Windows.Visibility.Visible
        If ComboBoxTipoEstr.SelectedItem = TE_SPESOMETRO_ANNULLAMENTO Then
            PanelSpes.Visibility = Windows.Visibility.Visible
            PanelIntermediario.Visibility = Windows.Visibility.Visible
        End If
        If ComboBoxTipoEstr.SelectedItem = TE_LIQIVA Then PanelSpes.Visibility = Windows.Visibility.Visible
    End Sub
End Class
