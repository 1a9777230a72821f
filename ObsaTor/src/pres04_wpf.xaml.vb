Imports System.Windows
Imports System.Windows.Input
Public Class ShiftPlanningWindow
    Dim ClsSeq As TurniSequenza = Nothing
    Dim DaDataGo As Date
    Dim ADataGo As Date

    Public Sub New()
        '-------------------------------------------------------------------------------------------------
        ' Chiamata richiesta da Progettazione Finestre WPF.
        '-------------------------------------------------------------------------------------------------
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()
        ' The selection panel stays hidden until Loaded has filled the combos and dates.
        PanelSel.Visibility = Visibility.Hidden
    End Sub

    Private Sub PRES04_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        '-------------------------------------------------------------------------------------------------
        'Funzione avviata subito dopo l'apertura della finestra per il caricamento dei dati
        '-------------------------------------------------------------------------------------------------
        ClsB_Base.GlobalF35.SetWindow(Me, "Pianificazione Turni", True, True)

        '-------------------------------------------------------------------------------------------------
        'Verifica di aver specificato nello speciale FLPR1 il codice identificavo della installazione
        '-------------------------------------------------------------------------------------------------
        Call GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        AddHandler UC_MenuBar.FGo, AddressOf OnGoClicked

        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_SelectionChanged

        LormeTo.Gea.SetComboBox_SequenzaTurni(ComboSeq)
        LormeTo.Gea.SetComboBox_DALRIVIK(ComboDALRIVIK)
        ' A profile limited to one cost centre locks the combo to that value, so the list cannot
        ' be widened.
        If LormeTo.Gea.Profili_VisualizzaSoloDALRIVIK() <> "" Then
            ClsB_Base.Form.SetComboBox_Value(ComboDALRIVIK, LormeTo.Gea.Profili_VisualizzaSoloDALRIVIK())
            ComboDALRIVIK.IsEnabled = False
        End If

        ' The default range starts tomorrow and ends 15 days from today, so it passes the
        ' no-backdating check in AssegnaTurno.
        DateTimeDaData.DateValue = Now.Date.AddDays(1)
        DateTimeAData.DateValue = Now.Date.AddDays(15)

        If ClsB_Base.Global.GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = ClsB_Base.Global.Traduci("Inserire il valore di filtro sulla selezione", Global.ClsB_Base.Global.GlobalLanguage.Italiano, True, True, False)
            ChkForzaTimbrature.ToolTip = ClsB_Base.Global.Traduci("Inserisce nel cartellino l'orario previsto dal turno assegnato", Global.ClsB_Base.Global.GlobalLanguage.Italiano, True, True, False)
        End If

        UC_ListWiew.Visibility = Visibility.Hidden
        PanelSel.Visibility = Visibility.Visible
    End Sub

    Public Sub OnGoClicked()
        '-------------------------------------------------------------------------------------------------
        'Procedura funzionante quando viene premuto il pulsante "GO"
        '   data di inizio deve essere minore uguale a quella di fine
        '   la sequenza deve essere caricata nella tabella sequenza turni (GE_SEQUENZATURNI)
        '-------------------------------------------------------------------------------------------------
        If Conv(DateTimeDaData.DateValue.Date, VariantType.Date, "") > Conv(DateTimeAData.DateValue.Date, VariantType.Date, "") Then
            ClsB_Base.Global.Messaggio("La data di inizio periodo deve essere minore di quella di fine periodo", "", True, False, False)
            Exit Sub
        End If

        Dim CodiceSeq As String = ""
        Try
            ' SelectedValue throws when nothing is selected. The error is ignored and the code
            ' stays "", which the check below then rejects.
            CodiceSeq = Conv(ComboSeq.SelectedValue.value, VariantType.String, "")
        Catch ex As Exception

        End Try

        ' The sequence is kept in a field. Rows are then planned with the sequence loaded at the
        ' last GO, even if the combo has changed since.
        ClsSeq = New TurniSequenza(CodiceSeq, 0)
        ' GGRotazione 0 means the code was not found or has no days. Stopping here also keeps the
        ' wrap in AssegnaTurno from running on an empty rotation.
        If ClsSeq.GGRotazione = 0 Then
            Call Global.ClsB_Base.Global.Messaggio("Il codice sequenza non esiste oppure non è stata valorizzata" & vbCrLf &
                                                   "Caricare la Sequenza nella tabella 'Sequenza Turni'", "", True, False, False)
            Exit Sub
        End If

        Dim CodDALRIVIK As String = ""
        Try
            ' With no cost centre selected, CodDALRIVIK stays "" and is passed on as is.
            CodDALRIVIK = Conv(ComboDALRIVIK.SelectedValue.value, VariantType.String, "")
        Catch ex As Exception

        End Try

        Me.Cursor = Cursors.Wait
        DaDataGo = DateTimeDaData.DateValue.Date
        ADataGo = DateTimeAData.DateValue.Date
        ClsSeq.UCWPF_SLV_PianificaTurni(UC_ListWiew, Nothing, CodDALRIVIK, DaDataGo, ADataGo, Nothing)
        UC_ListWiew.Visibility = Visibility.Visible
        Me.Cursor = Nothing
    End Sub

    Public Sub LV_SelectionChanged(DRV As DataRowView)
        '-------------------------------------------------------------------------------------------------
        'Pianificazione sul collaboratore del turno in automatico, perchè seguendo la sequenza
        'si conosce di quale giorno del periodo dovrà svolgere una data attività
        '   Se inserisce R allora il gg di attività è riposo
        '   Se inserisce numero allora il turno seguendo la sequenza è:
        '       GG1:1 GG2:2 GG3:3 GG4:R GG4:1
        '       se ha inserito il numero 3 allora scrive 3 R 1 2 
        '
        '  DRV("INIZGG01") = "1" --> 1
        '  DRV("INIZGG02") = "R"
        '
        'questa procedura funziona anche se viene cancellato il contenuto inserendo "" come numero gg
        '-------------------------------------------------------------------------------------------------
        AssegnaTurno(DRV)
    End Sub

    ''' <summary>
    ''' The default "?" asks the user for the starting day. A caller that passes a value skips the
    ''' dialog.
    ''' </summary>
    Public Sub AssegnaTurno(DRV As DataRowView, Optional ByVal GG_InizS As String = "?")
        '-------------------------------------------------------------------------------------------------
        'Pianificazione sul collaboratore del turno in automatico, perchè seguendo la sequenza
        'si conosce di quale giorno del periodo dovrà svolgere una data attività
        '   Se inserisce R allora il gg di attività è riposo
        '   Se inserisce numero allora il turno seguendo la sequenza è:
        '       GG1:1 GG2:2 GG3:3 GG4:R GG4:1
        '       se ha inserito il numero 3 allora scrive 3 R 1 2 
        '
        '  DRV("INIZGG01") = "1" --> 1
        '  DRV("INIZGG02") = "R"
        '
        'questa procedura funziona anche se viene cancellato il contenuto inserendo "" come numero gg
        '-------------------------------------------------------------------------------------------------
        If ClsSeq Is Nothing Then Call Global.ClsB_Base.Global.Messaggio("Selezionare il codice sequenza", "", True, False, False) : Exit Sub

        ' Only the start date is checked, so ranges that begin today are allowed.
        If Conv(DaDataGo, VariantType.Date, "") < Conv(Now.Date, VariantType.Date, "") Then Call Global.ClsB_Base.Global.Messaggio("La pianificazione non può essere retroattiva", "", True, False, False) : Exit Sub

        Dim CodDipe As String = ""
        Try
            CodDipe = Conv(DRV("CODDIPE"), VariantType.String, "")
        Catch ex As Exception

        End Try
        If CodDipe = "" Then Call Global.ClsB_Base.Global.Messaggio("Codice collaboratore non riconosciuto", "", True, False, False) : Exit Sub

        Dim Forza As Boolean = False

        '---------------------------------------------------------------------------------
        'Calcolo differenza tra date per vedere quanti turni e giorni dovrà riempire
        '---------------------------------------------------------------------------------
        Dim Diff As Long = ClsB_Base.Global.Date_DiffGiorni(CDate(Conv(DaDataGo, VariantType.Date, "")),
                                                            CDate(Conv(ADataGo, VariantType.Date, "")))
        ' The upper bound is Diff, so cGio holds Diff + 1 slots (0 to Diff), one per day of the
        ' range. Slot C - 2 in the fill loop matches day column C of the row.
        Dim cGio(Diff) As String

        '----------------------------------------------------------------------------
        'Se GG_InizS non è stato passato chiede all'utente il numero del giorno
        'da cui iniziare ad assegnare i turni
        '----------------------------------------------------------------------------
        If GG_InizS = "?" Then
            Dim txt As String
            txt = "Inserire il numero del giorno di attività da svolgere il " & Conv(DaDataGo, VariantType.String, "") & vbCrLf
            txt += "La sequenza ruota su " & Conv(ClsSeq.GGRotazione, VariantType.String, "") & " giorni pertanto deve essere inserito un numero da 1 a " & Conv(ClsSeq.GGRotazione, VariantType.String, "") & vbCrLf
            txt += "Inserire 'R' se il collaboratore è a riposo o se non gli si vuole assegnare alcun turno" & vbCrLf
            txt += vbCrLf
            txt += "Il turno pianificato verrà salvato sul cartellino del collaboratore."

            GG_InizS = ClsB_Base.GlobalF35.Wpf_InputBox(txt, "", "", False)
        End If

        If GG_InizS = "R" Then
            Forza = True
            Dim N As Integer
            Try
                ' "R" blanks every day column for the range. cGio is left unfilled, and Forza is
                ' set so the empty plan is still saved to the time card.
                For N = 2 To Diff + 2
                    DRV(N) = ""
                Next N
            Catch ex As Exception

            End Try
        End If

        '----------------------------------------------------------------------------
        'Converto il valore di GGInizS in integer e faccio i controlli sui valori
        '----------------------------------------------------------------------------
        Dim GG_Iniz As Integer = CInt(Conv(GG_InizS, VariantType.Integer, ""))
        ' Only the upper limit is checked here. A value of 0 or below skips the fill below, and
        ' then nothing is saved unless "R" was entered.
        If GG_Iniz > ClsSeq.GGRotazione Then
            Call Global.ClsB_Base.Global.Messaggio("Il codice sequenza selezionato ruota su " & Conv(ClsSeq.GGRotazione, VariantType.String, "") & " giorni", "", True, False, False)
            Exit Sub
        End If

        '-------------------------------------------------------------------------------
        'Prepara il vettore cGio con la sequenza dell'assegnazione dei turni
        'Il vettore è compilato 1 alla volta quindi non è possibile usare move.
        '-------------------------------------------------------------------------------
        If GG_Iniz > 0 Then
            Forza = True
            Dim C As Integer

            Try
                Dim J As Integer
                J = GG_Iniz
                ' Day columns in the row start at index 2, so the row and cGio are filled in step.
                ' With GGRotazione 4 and a start of 3, days get cSEQUENZA(3), (4), (1), (2), (3),
                ' and so on.
                For C = 2 To Diff + 2
                    DRV(C) = ClsSeq.cSEQUENZA(J)
                    cGio(C - 2) = CStr(ClsSeq.cSEQUENZA(J))

                    J = J + 1
                    ' The sequence is indexed from 1 to GGRotazione, so J wraps to 1, never 0.
                    If J > Conv(ClsSeq.GGRotazione, VariantType.Integer, "") Then J = 1
                Next
            Catch ex As Exception

            End Try
        End If

        ' SalvaTurniPianificati gets the range and the cGio plan. When the box is checked, it also
        ' writes the shift hours as clock-ins.
        If Forza Then
            '------------------------------------------------------------------------------------------------
            'Procedura che si occupa di salvare le ore nel cartellino
            '
            '   Chiama la procedura che effettua tutti i salvataggi del flusso PRESENZE
            '------------------------------------------------------------------------------------------------
            Cartellini.SalvaTurniPianificati(CodDipe, CDate(Conv(DaDataGo, VariantType.Date, "")), CDate(Conv(ADataGo, VariantType.Date, "")), cGio, ChkForzaTimbrature.IsChecked.Value)
        End If

    End Sub

End Class
