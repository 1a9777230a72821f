' A window that prints the general journal for a chosen date range. On load it reads the last
' stored journal date and proposes the next day as the start date, with yesterday as the end date.
' It then fills the carried-forward page, line, debit and credit counters for the start year and
' wires the menu bar's go event to printing. Changing the start date reloads those counters.
' Printing hands the dates and the editable counter fields to Contab_StampeElenchi.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo

Public Partial Class GeneralJournalWindow

    Dim InviaNetSend As Boolean = False

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        UC_MenuBar.Loading_HideControls()
        ' The selection panel stays hidden until Loaded has finished filling it, and is shown
        ' again at the end of that handler.
        PanelSel.Visibility = System.Windows.Visibility.Hidden
    End Sub


    Private Sub UTIL91_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call GlobalF35.SetWindow(Me, "Stampa Libro Giornale / Brogliaccio Prima Nota", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard_Print, Nothing, "")

        Dim DataDaStampare1 As Date = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GG"), VariantType.Date)

        Dim DataDaStampare As Date

        ' A stored year below 2000, for example 1999, makes the start date 1 January of the
        ' current year. Otherwise a stored 31/03 gives a start of 01/04.
        If Year(DataDaStampare1) < 2000 Then
            DataDaStampare = Conv("01/01/" & Now.Year.ToString, Microsoft.VisualBasic.VariantType.Date)
        Else
            DataDaStampare = DataDaStampare1.AddDays(1)
        End If

        DateTimeDaDataComp.DateValue = DataDaStampare
        DateTimeADataComp.DateValue = Now.Date.AddDays(-1)
        ' The DateChanged handler is attached only further down, so the counters for the proposed
        ' start date are loaded here by a direct call.
        DateChanged(DataDaStampare)
        ' Trial mode is the default, so a print runs without the confirmation dialog.
        ChkProva.IsChecked = True

        TxtRighePerPagina.Text = "95"

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelDate.ToolTip = Traduci("Tutte le scritture di prima nota con data registrazione comprese nel periodo sono riportate sul registro")
            PanelProgr.ToolTip = Traduci("Progressivi derivati dalla stampa dei Registri del periodo precedente" & vbCrLf & _
                "I dati sono stati salvati durante la stampa precedente ma possono essere modificati dall'operatore" & vbCrLf & _
                "La prima stampa dell'anno non riporta i progressivi ma riparte da zero", , , True)
            PanelProgr2.ToolTip = Traduci("Progressivi derivati dalla stampa dei Registri del periodo precedente" & vbCrLf & _
                "I dati sono stati salvati durante la stampa precedente ma possono essere modificati dall'operatore" & vbCrLf & _
                "La prima stampa dell'anno non riporta i progressivi ma riparte da zero", , , True)
            ChkProva.ToolTip = Traduci("La stampa non in prova segna come definitivi i movimenti di prima nota riportati sul registro" & vbCrLf & _
                "Ogni modifica successiva a questi movimenti è possibile solo con l'opzione 'Salta controli di Validazione'" & vbCrLf & _
                "Una stampa non in prova poò essere rieseguita anche in caso di modifiche successive", , , True)
        End If

        ' The handlers are attached only after the initial values are set, so that setup does not
        ' trigger them.
        AddHandler DateTimeDaDataComp.DateChanged, AddressOf DateChanged
        AddHandler UC_MenuBar.FGo, AddressOf PrintGeneralJournal

        PanelSel.Visibility = System.Windows.Visibility.Visible
    End Sub

    Public Sub PrintGeneralJournal()
        Try
            ' The check uses the end date minus three months; for example, an end date of 30/06
            ' checks 30/03. A failure stops here, before anything is printed.
            If Not GeaPRM.IsValidDateFunction(DateTimeADataComp.DateValue.Date.AddMonths(-3)) Then  ' data di inizio
                [Global].Messaggio("Data di Estrazione non compatibile con codice funzioni PREMIUM")
                Exit Sub
            End If

            Dim sSql As String = ""
            Dim Stampa As Boolean = False
            ' A trial print proceeds directly. A non-trial print needs an explicit Yes, and No is
            ' the default button.
            If Conv(ChkProva.IsChecked, VariantType.Boolean) Then
                Stampa = True
            Else
                sSql = ""
                sSql = sSql + "La stampa del giornale renderà i movimenti non più modificabili e archivierà i progressivi calcolati. " & vbCrLf
                sSql = sSql + Traduci("Si vuole stampare ?")
                If GlobalF35.Wpf_MessageBox(sSql, "Stampa Libro Giornale", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False) = System.Windows.Forms.DialogResult.Yes Then
                    Stampa = True
                End If
            End If
            If Not Stampa Then
                Exit Sub
            End If
            Dim Giornale As New Contab_StampeElenchi
            ' The counters and lines per page are taken from the text boxes as the user left them,
            ' not reread from the table.
            Giornale.Stampa_LibroGiornale(DateTimeDaDataComp.DateValue, DateTimeADataComp.DateValue, Conv(TxtProgrRiga.Text, VariantType.Integer), Conv(TxtProgrDare.Text, VariantType.Double), Conv(TxtProgrAvere.Text, VariantType.Double), Conv(TxtProgrPag.Text, VariantType.Integer), Conv(TxtRighePerPagina.Text, VariantType.Integer), Conv(ChkProva.IsChecked, VariantType.Boolean), False)

        Catch ex As Exception
            ' Any exception raised while checking or printing is shown as a message instead of
            ' propagating out of the event handler.
            [Global].Messaggio(ex.Message)
        End Try
    End Sub

    Private Sub DateChanged(ByVal Data As Date)
        With Data
            ' Counters are read for the year of the start date, so a start of 01/04/2024 loads the
            ' 2024 values. For years up to 2002, the fields keep whatever they held before.
            If .Year > 2002 Then
                TxtProgrPag.Text = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GP", Year(Data)), VariantType.String)
                TxtProgrRiga.Text = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GR", Year(Data)), VariantType.String)
                TxtProgrDare.Text = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GD", Year(Data)), VariantType.String)
                TxtProgrAvere.Text = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GA", Year(Data)), VariantType.String)
            End If
        End With
    End Sub

End Class
