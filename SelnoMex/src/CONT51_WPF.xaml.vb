' Runs the year-end accounting close from a WPF window, and can also undo it. The user picks a
' balance period, a closing date and an opening date. An administrator then confirms a warning
' dialog. The close first removes any earlier close on the closing date, then extracts balances
' for the period through BilancioChiusure, then posts the closing and opening entries through
' MovimentoContabilita. The menu bar's FGo event and the confirm button both start the close,
' while the "Annulla Chiusura" menu item only removes the close.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo

Public Class ClosingWindow


    ''' <summary>
    ''' The menu bar controls and the selection panel stay hidden from construction until the Loaded
    ''' handler has filled in default dates and tooltips. This keeps the user from acting on an
    ''' unready form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub


    ''' <summary>
    ''' Wires the menu bar and sets defaults. The panel is made visible only as the last step.
    ''' </summary>
    Private Sub CONT51_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Chiusure Contabili", True, True)

        VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl()
        AddHandler UC_MenuBar.FGo, AddressOf Me.FGo

        ' Defaults to the previous calendar year. If the current year is N, the period runs from
        ' 01/01 of N-1 to 31/12 of N-1, the closing date is 31/12 of N-1 and the opening date is
        ' 01/01 of N.
        DateTimeDaDataEstr.DateValue = Conv("01/01/" & (Now.Year - 1).ToString, VariantType.Date)
        DateTimeADataEstr.DateValue = Conv("31/12/" & (Now.Year - 1).ToString, VariantType.Date)
        DateTimeDataCh.DateValue = Conv("31/12/" & (Now.Year - 1).ToString, VariantType.Date)
        DateTimeDataAp.DateValue = Conv("01/01/" & Now.Year.ToString, VariantType.Date)

        CreaBarraMenu()

        ' Tooltips are attached only when the global tooltip setting is on. The closing and
        ' opening pickers share one message.
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelBilancio.ToolTip = Traduci("Il periodo del bilancio solitamente coincide con l'anno solare", GlobalLanguage.Corrente) & vbNewLine &
                Traduci("La data di fine periodo deve coincidere con la data in cui saranno eseguite le scritture di chiusura", GlobalLanguage.Corrente)
            Dim s As String = Traduci("La data di chiusura deve essere l'ultimo giorno dell'esercizio, quella di apertura il primo dell'esercizio successivo", GlobalLanguage.Corrente) & vbNewLine &
                Traduci("Verranno creati movimenti con specifiche causali di apertura/chiusura in queste date", GlobalLanguage.Corrente)
            DateTimeDataCh.ToolTip = s
            DateTimeDataAp.ToolTip = s
        End If

        PanelSel.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Adds a "Funzioni" menu to the menu bar whose single item runs AnnullaChiusura.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim mnItm As MenuItem

        mnItm = Wpf_SetMenuItem("Funzioni")
        mnItm.Items.Add(Wpf_SetMenuItem("Annulla Chiusura", AddressOf AnnullaChiusura, "Delete.png"))
        UC_MenuBar.AddMenu(mnItm)
    End Sub


    ''' <summary>
    ''' Checks that the user is an administrator and that the dates are valid, then asks for
    ''' confirmation before calling Chiusura.
    ''' </summary>
    Public Sub FGo()
        If GBLUSER_ADMIN = False Then
            Messaggio("Operazione consentita solo agli amministratori")
            Exit Sub
        End If


        ' Only the date parts are compared. A start equal to the end is accepted as a one-day
        ' period.
        If DateTimeDaDataEstr.DateValue.Date > DateTimeADataEstr.DateValue.Date Then
            Messaggio(Traduci("Operazione non consentita", GlobalLanguage.Corrente) & " : Periodo Contabile non valido")
            Exit Sub
        End If

        ' Both the closing date and the period end must fall strictly after the stored accounting
        ' closing date. A date equal to it counts as already closed.
        If DateTimeDataCh.DateValue.Date <= GetGBL_DATACH_CONTAB() Then
            Messaggio("Periodo fiscale già chiuso")
            Exit Sub
        End If
        If DateTimeADataEstr.DateValue.Date <= GetGBL_DATACH_CONTAB() Then
            Messaggio("Periodo fiscale già chiuso")
            Exit Sub
        End If

        Dim sMsg As String
        sMsg = ""

        sMsg &= ""
        sMsg &= Traduci("Questa operazione esegue le chiusura nel periodo indicato", GlobalLanguage.Corrente) & " (" & Conv(DateTimeDaDataEstr.DateValue.Date, VariantType.String) & "-" & Conv(DateTimeADataEstr.DateValue.Date, VariantType.String) & ") " & vbNewLine

        sMsg &= vbNewLine
        sMsg &= Traduci("Attenzione !!", GlobalLanguage.Corrente) & vbNewLine
        sMsg &= Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", GlobalLanguage.Corrente) & vbNewLine
        sMsg &= Traduci("La chiusura di un esercizio deve essere eseguita solo dopo avere registrato le scritture di assestamento", GlobalLanguage.Corrente) & vbNewLine
        sMsg &= Traduci("Nessun altro operatore deve lavorare durante questa operazione", GlobalLanguage.Corrente) & vbNewLine
        sMsg &= Traduci("L'operazione potrebbe durare alcuni minuti", GlobalLanguage.Corrente) & vbNewLine

        sMsg &= vbNewLine
        sMsg &= Traduci("Si vuole procedere ?", GlobalLanguage.Corrente) & vbNewLine

        ' Nothing is posted unless the user answers Yes. The wait cursor and status label cover
        ' the whole Chiusura call and are reset afterwards.
        If Wpf_MessageBox(sMsg, Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Windows.Forms.DialogResult.Yes Then
            Me.Cursor = Cursors.Wait
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "Elaborazione in corso")
            Chiusura()
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Runs three steps in a fixed order, and the method stops at the first step that reports a
    ''' failure.
    ''' </summary>
    Public Sub Chiusura()
        Dim MC As MovimentoContabilita
        Dim nRet As Integer

        MC = New MovimentoContabilita
        ' Removing any close already posted on the closing date lets the operation be repeated
        ' without duplicate entries. A positive return is treated as failure.
        nRet = MC.ChiusuraContabilePeriodo_Annulla(DateTimeDataCh.DateValue)
        If nRet > 0 Then
            Messaggio("Operazione fallita(1)")
            Exit Sub
        End If

        LabelEstr_SetText(UC_MenuBar.LabelEstr, Traduci("Elaborazione in corso", GlobalLanguage.Corrente) & " : Calcolo Saldi Chiusura")
        Dim Bil As New BilancioChiusure
        ' Extracts balances for the selected period with progress shown on the menu bar. A
        ' positive return aborts before anything new is posted.
        nRet = Bil.EstrazioneBilancio("", "zzzzzzzzz", DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, "", "", False, False, True, False, False, UC_MenuBar.ProgressBar1)
        If nRet > 0 Then
            Messaggio("Operazione fallita(11)")
            Exit Sub
        End If


        ' A positive Chiusura_REGSALTATE count after extraction also aborts the close. The earlier
        ' close has already been removed at this point.
        If Bil.Chiusura_REGSALTATE > 0 Then
            Messaggio("Operazione fallita(12)")
            Exit Sub
        End If

        LabelEstr_SetText(UC_MenuBar.LabelEstr, Traduci("Elaborazione in corso", GlobalLanguage.Corrente) & " : Registrazione Scritture")

        ' Posts the entries using all four dates. Success is reported only on a zero return, and
        ' any other value produces no message here.
        If MC.ChiusuraContabilePeriodo(DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, DateTimeDataAp.DateValue, DateTimeDataCh.DateValue, UC_MenuBar.ProgressBar1) = 0 Then
            Messaggio("Operazione eseguita correttamente")
        End If
    End Sub

    ''' <summary>
    ''' Runs the same checks and confirmation as the menu bar's FGo event.
    ''' </summary>
    Private Sub BtnConfirm_Chiusura_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnConfirm_Chiusura.Click
        FGo()
    End Sub


    ''' <summary>
    ''' Menu handler that performs only the removal step of Chiusura for the chosen closing date. It
    ''' is limited to administrators and asks for confirmation first.
    ''' </summary>
    Private Sub AnnullaChiusura(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If GBLUSER_ADMIN = False Then
            Messaggio("Operazione consentita solo agli amministratori")
            Exit Sub
        End If

        Dim sMsg As String = ""
        sMsg = Traduci("Sarà annullata la chiusura al", GlobalLanguage.Corrente) & " " & Conv(DateTimeDataCh.DateValue.Date, VariantType.String) & vbNewLine
        sMsg &= Traduci("Elimina tutti i movimenti di chiusura a questa data e di apertura al giorno successivo", GlobalLanguage.Corrente) & vbNewLine

        sMsg &= vbNewLine
        sMsg &= Traduci("Attenzione !!", GlobalLanguage.Corrente) & vbNewLine
        sMsg &= Traduci("Nessun altro operatore deve lavorare durante questa operazione", GlobalLanguage.Corrente) & vbNewLine

        sMsg &= vbNewLine
        sMsg &= Traduci("Si vuole procedere ?", GlobalLanguage.Corrente) & vbNewLine

        If Wpf_MessageBox(sMsg, Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Windows.Forms.DialogResult.Yes Then
            Cursor = Cursors.Wait
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "Riapertura in corso")
            Dim MC As MovimentoContabilita

            MC = New MovimentoContabilita
            ' A zero return means success. Any other result leaves the user without a message, but
            ' the cursor and label are still reset.
            If MC.ChiusuraContabilePeriodo_Annulla(DateTimeDataCh.DateValue) = 0 Then
                Messaggio("Operazione eseguita correttamente")
            End If

            LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Cursor = Nothing
        End If
    End Sub

End Class
