' Lets an administrator close a warehouse period by collecting a date range, an optional warehouse
' code, a valuation choice and two options, then passing them to
' ALRINO_Magazzino.ChiusuraMagazzino. The constructor hides the selection panel, and the Loaded
' handler fills defaults, warns about rights and about the opening and closing causals, then shows
' the panel. The menu bar's FGo event and the confirm button both lead to FGo. FGo checks rights
' and the end date, asks for confirmation using the NoteChiusura text, then runs Chiusura and
' closes the window.
Imports System.Security.Permissions
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports LormeTo
Imports GarroNor
Imports Microsoft.Win32
Imports System.Windows

Public Class StockClosureWindow
    Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub
    Private Sub MAGA51_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Rimozione Movimenti Magazzino", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard)
        ' Both this event and BtnConfirm_Chiusura reach FGo, so its admin and date checks guard
        ' either path.
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        ComboBoxTipoEstr.Items.Clear()
        ComboBoxTipoEstr.Items.Add("")
        ComboBoxTipoEstr.Items.Add(Traduci("Costo Corrente"))
        ComboBoxTipoEstr.Items.Add(Traduci("Costo Medio"))
        ComboBoxTipoEstr.Items.Add("LIFO")
        ComboBoxTipoEstr.Items.Add("FIFO")
        ComboBoxTipoEstr.SelectedIndex = 0


        ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Solo Magazzino", "", True, True)
        ' When the user profile is limited to one warehouse, that code is filled in and the field
        ' is locked, so the closure can only target that warehouse.
        If Gea.Profili_VisualizzaSoloMagaz <> "" Then
            LinkTableMagaz.TxtCod.Text = Gea.Profili_VisualizzaSoloMagaz
            LinkTableMagaz.IsEnabled = False
        End If

        ' During year Y the default end is 31/12 of Y-1. A stored closing date of 31/12 of Y-2
        ' gives a start of 01/01 of Y-1, so the range covers one year.
        DateTimeDaDataEstr.DateValue = Gea.GBL_DATACH_MAGAZ.AddDays(1)
        DateTimeADataEstr.DateValue = CDate(Conv("31/12/" & CStr(Now.Year - 1), VariantType.Date))


        ChkGeneraMovApert.IsChecked = True
        ChkEliminaMovPrec.IsChecked = True

        ' The legend is built from the control values at load time. FGo rebuilds the text with the
        ' values present when the user confirms.
        LabelLegenda.Text = NoteChiusura()

        ' At this point non-administrators only get a warning and the window still opens. FGo
        ' repeats the check and stops there.
        If GBLUSER_ADMIN = False Then
            Messaggio("Operazione consentita solo agli amministratori", "", True)
        End If

        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            PanelPeriodo.ToolTip = Traduci("Il periodo dell'esercizio solitamente coincide con l'anno solare") & ChrW(13) & ChrW(10) &
                                Traduci("Tuttavia in base alla tipologia e alla dimensione aziendale possono essere eseguite più chiusure nell'anno o una sola per più anni")
            Dim MsgToolTip As String = Traduci("Attivando/disattivando la creazione/eliminaziono dei movimenti è possibile:") & ChrW(13) & ChrW(10) &
                                Traduci("- Eliminare tutti i movimenti per reinserire l'inventario (Elimina=SI / Genera = NO)") & ChrW(13) & ChrW(10) &
                                Traduci("- Eliminare tutti i movimenti ma creare una apertura per la giacenza determinata (Elimina=SI / Genera = SI)") & ChrW(13) & ChrW(10) &
                                Traduci("- Mantenere tutti i movimenti anche degli anni passati con movimento di segno opposto per azzerare le giacenze a cui dovrà seguire reinserimento dell'inventatio (Elimina=NO / Genera = NO)") & ChrW(13) & ChrW(10) &
                                Traduci("- Mantenere i movimenti degli anni passati anche se non saranno conteggiati per la giacenza  (Elimina=NO / Genera = SI)")
            ChkGeneraMovApert.ToolTip = MsgToolTip
            ChkEliminaMovPrec.ToolTip = MsgToolTip
            ComboBoxTipoEstr.ToolTip = Traduci("La determinazione del valore è importante solo se valorizzazioni LIFO, FIFO o costo Medio") & ChrW(13) & ChrW(10) &
                                        Traduci("Eseguire la chiusura SOLO se si è certi che questo valore sia corretto")

        End If

        Dim Msg As String = "Le causali di Apertura e Chiusura Schede devono accettare sia valori in carico che in scarico " & _
                           "altrimenti non saranno riportate eventuali giacenze negative"
        ' The closing causal is checked only if the opening causal passes, so at most one warning
        ' appears. Each causal must allow both loads and unloads for negative stock to be carried
        ' over.
        Dim Causale As CausaleMagazzino = Gea.GetCausaleMagazzino(Gea.GetGBL_CAUSALI_APERTURA)
        If Causale.Carico = False Or Causale.Scarico = False Then
            Messaggio(Msg, "", True)
        Else
            Causale = Gea.GetCausaleMagazzino(Gea.GetGBL_CAUSALI_CHIUSURA)
            If Causale.Carico = False Or Causale.Scarico = False Then
                Messaggio(Msg, "", True)
            End If
        End If

        PanelSel.Visibility = Windows.Visibility.Visible
    End Sub
    Public Sub FGo()


        If GBLUSER_ADMIN = False Then
            Messaggio("Operazione consentita solo agli amministratori", "", True)
            Exit Sub
        End If

        Dim Msg As String
        ' Only the end date is compared with the stored closing date. An end equal to that date is
        ' also rejected.
        If DateTimeADataEstr.DateValue.Date <= Gea.GBL_DATACH_MAGAZ Then
            Messaggio("Periodo di Magazzino già chiuso", "", True)
            Exit Sub
        End If

        Msg = ""

        Msg = NoteChiusura()

        Msg = Msg & Traduci("Si vuole procedere ?") & ChrW(13) & ChrW(10)

        ' Any answer other than Yes leaves the window open and changes nothing.
        Select Case Wpf_MessageBox(Msg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question)


            Case Forms.DialogResult.Yes

                Chiusura()

                ' The window closes after Chiusura whatever result code it received.
                Me.Close()


            Case Else
                Exit Sub
        End Select


    End Sub
    Public Function NoteChiusura() As String
        Dim CodMagaz As String = Conv(LinkTableMagaz.TxtCod.Text, VariantType.String)


        Dim TB As String = ""

        TB = ""

        TB = TB & Traduci("Questa operazione esegue le chiusura nel periodo indicato.") & " (" & Conv(DateTimeDaDataEstr.DateValue.Date, VariantType.String) & "-" & Conv(DateTimeADataEstr.DateValue.Date, VariantType.String) & ") " & ChrW(13) & ChrW(10)
        ' The warehouse lines are added only when a code is entered. Their text tells the user
        ' that the stored closing date stays unchanged unless all warehouses are closed.
        If Conv(CodMagaz, VariantType.String) <> "" Then
            TB = TB & Traduci("Solo per il magazzino") & " " & Conv(CodMagaz, VariantType.String) & ChrW(13) & ChrW(10)
            TB = TB & Traduci("La data di chiusura del magazzino presente nelle impostazioni non verrà modificata.") & ChrW(13) & ChrW(10)
            TB = TB & Traduci("Questa data viene modificata solo se si chiudono tutti i magazzini.") & ChrW(13) & ChrW(10)

        End If
        TB = TB & ChrW(13) & ChrW(10)

        TB = TB & Traduci("Attenzione !!") & ChrW(13) & ChrW(10)
        TB = TB & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & ChrW(13) & ChrW(10)
        TB = TB & Traduci("Con la chiusura è possibile ricreare un movimento di apertura scheda con la Quantità giacente.") & ChrW(13) & ChrW(10)
        TB = TB & Traduci("Con la chiusura è possibile rimuovere TUTTI i movimenti di un periodo.") & ChrW(13) & ChrW(10)
        TB = TB & Traduci("Nessun altro operatore deve lavorare durante questa operazione") & ChrW(13) & ChrW(10)
        TB = TB & Traduci("La chiusura NON DEVE essere eseguita se la valorizzazione del magazzino è al LIFO o al FIFO in quanto rimuovendo i movimenti sarebbe impossibile risalire al valore dell'articolo.") & ChrW(13) & ChrW(10)
        TB = TB & Traduci("Qualora si decidesse comunque di procedere, valorizzare il magazzino di apertura secondo le modalità adottate dall'azienda.") & ChrW(13) & ChrW(10)
        TB = TB & ChrW(13) & ChrW(10)

        TB = TB & Traduci("L'operazione potrebbe durare alcuni minuti") & ChrW(13) & ChrW(10)

        Return TB
    End Function
    Public Sub Chiusura()

        ' The wait cursor and the visible progress label stay in place for the whole call. The
        ' label and progress bar are passed into ChiusuraMagazzino so it can report progress
        ' through them.
        Me.Cursor = System.Windows.Input.Cursors.Wait

        UC_MenuBar.LabelEstr.Visibility = Windows.Visibility.Visible

        Dim CodMagaz As String = Conv(LinkTableMagaz.TxtCod.Text, VariantType.String)

        Dim ris As Int64
        ' IsChecked.Value needs each checkbox to hold True or False, and both are set to True at
        ' load.
        ris = ALRINO_Magazzino.ChiusuraMagazzino(CodMagaz, DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, ChkGeneraMovApert.IsChecked.Value, ChkEliminaMovPrec.IsChecked.Value, CStr(ComboBoxTipoEstr.SelectedItem), _
                                    UC_MenuBar.LabelEstr, UC_MenuBar.ProgressBar1)
        ' The success message appears only for a result of zero. Any other value shows nothing
        ' here, and the window still closes afterwards.
        If ris = 0 Then
            Messaggio("Operazione eseguita correttamente", "", True)
        End If

        UC_MenuBar.LabelEstr.Visibility = Windows.Visibility.Hidden

        Me.Cursor = Nothing
    End Sub

    Private Sub BtnConfirm_Chiusura_Click(sender As Object, e As RoutedEventArgs) Handles BtnConfirm_Chiusura.Click
        FGo()
    End Sub
End Class
