' Edits the quantity price breaks of one article, optional variant and currency. On load it builds
' a Listino_PrezziXQta from the caller's fields and fills the list from its cPrezzi collection.
' Adding or deleting a break changes that collection, keyed by quantity, and then rebuilds the
' list. ClsList.ePrezzo is a shared working entry: it is filled from the inputs, set by list
' selection, and reassigned while the list is rebuilt. Saving goes through the menu bar and closes
' the window only when Salva reports no error.
Imports ClsB_Base
Imports GarroNor
Imports LormeTo


''' <summary>
''' Interaction logic for List18_WPF.xaml
''' </summary>
Partial Public Class PriceBreakListWindow
    'Variabili passate dalla chiamate 
    Public CodArt As String = ""
    ''' <summary>
    ''' The caller must set CodArt, Var and Valuta before Loaded runs, because Loaded reads them to
    ''' build the label and ClsList.
    ''' </summary>
    Public Var As String = ""
    Public Valuta As String = ""
    'Class utilzzata per le lavorazioni interne 
    Public ClsList As LormeTo.Listino_PrezziXQta


    Private Sub LIST18_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'Setto le informazioni della window 
        SetWindow(Me, "Prezzi a scaglioni di quantità", True, False)

        'Verifico il codice di identificazione
        GeaForm.VerificaCodiceIdentificazione(False)

        'Setto le info di sistema
        VENDOR_SITE_HELP_PAGETOVIEW = "LIST18"

        'Settaggio utente 
        Dim bBtnEdit As Boolean = False
        ' bBtnEdit becomes True when the form lacks Modifica permission or GBL_AGGIORNA_LISTINI is
        ' off, and it is passed as the third SetControl argument.
        If Not ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Modifica) Or Not GBL_AGGIORNA_LISTINI Then bBtnEdit = True

        UC_MenuBarPopup.SetControl(False, True, bBtnEdit)
        ' Save and exit come only from these menu bar events, wired to the OK and cancel routines.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click


        'Libero caricato in grasetto, e restituisco e setto 
        'la descrizione nella label. 
        Dim VRead As New MagaRead(CodArt, "*", GlobalLanguage.Italiano)
        Dim DesArt As String = CodArt + " " + Conv(VRead.Descri, VariantType.Empty, "")
        ' The variant is shown only when GBL_VARIANTI is on and Var is not empty, giving for
        ' example "A1 Desc / Var.V2 - Valuta : EUR".
        If GBL_VARIANTI And Conv(Var, VariantType.String, "") <> "" Then DesArt = DesArt + " / Var." + Conv(Var, VariantType.String, "")
        DesArt = DesArt + " - Valuta : " + Conv(Valuta, VariantType.String, "")
        LabelCodArt.Text = DesArt

        '***************************************************************************
        'Carico l'oggetto che mi contiene i valori e caricote nella class 
        ClsList = New LormeTo.Listino_PrezziXQta(CodArt, Var, Valuta)

        'Carico TextBox e ListBox 
        CaricaListBox()

        'Set Tooltip
        Me.TextQta.ToolTip = "Quantità minima dello scaglione"
        Me.UC_Prezzo1.ToolTip = "Prezzo e sconti applicati"
        Me.ListBoxScaglioni.ToolTip = "Lista degli scaglioni per quantità"
        Me.TextQta.Focus()

    End Sub


    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()

        'Salvatggio delle informazioni 
        Wait(0.1)
        ' Salva returns True on failure, so the window stays open with an error message; otherwise
        ' DialogResult True closes it.
        If ClsList.Salva() Then
            Messaggio("Errore durante la fase di salvataggio. Verificare l'integrità delle tabelle.", "", True, False, False)
        Else
            Me.DialogResult = True
        End If

    End Sub

    Private Sub BtnSelez_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSelez_Up.Click

        Dim nQta As Single = Conv(TextQta.Text, VariantType.Double, "")

        ' A zero quantity is rejected before anything is written into ePrezzo.
        If nQta = 0 Then
            Messaggio("Inserire la quantità", "", True, False, False)
            Exit Sub
        End If

        ClsList.ePrezzo.Qta = nQta
        ClsList.ePrezzo.Prezzo = UC_Prezzo1.Prezzo

        If ClsList.ePrezzo.Prezzo.Prezzo = 0 Then
            Messaggio("Inserire il prezzo", "", True, False, False)
            Exit Sub
        End If

        'Aggiungo alla classe 
        Try
            ' Removing the same quantity key first makes a break at an existing quantity replace
            ' the old one. A missing key throws and is ignored, and so does any failure of Add.
            ClsList.cPrezzi.Remove(CStr(nQta))
        Catch ex As System.Exception
        End Try
        Try
            ClsList.cPrezzi.Add(ClsList.ePrezzo, nQta)
        Catch ex As System.Exception
        End Try

        'Carico listbox 
        CaricaListBox()

    End Sub

    Private Sub BtnDel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDel_Up.Click
        Try
            Dim nQta As Single = Conv(TextQta.Text, VariantType.Double, "")
            Try
                ' Deletes the break whose quantity matches the text box. An unknown quantity
                ' throws and is ignored, leaving the list unchanged.
                ClsList.cPrezzi.Remove(CStr(nQta))
                CaricaListBox()
            Catch ex As System.Exception
            End Try
        Catch ex As System.Exception
        End Try

    End Sub

    Sub CaricaListBox()

        ' The monospaced font keeps the columns aligned, and SelectionChanged reads the first 15
        ' characters back as the quantity key.
        ListBoxScaglioni.FontFamily = New System.Windows.Media.FontFamily("Courier New")
        ListBoxScaglioni.Items.Clear()
        For Each c In ClsList.cPrezzi
            ' ePrezzo is reassigned to each entry in turn, so after the loop it refers to the last
            ' break, if there is one.
            ClsList.ePrezzo = c

            Dim DES2 As String = ""
            DES2 &= ConvNSFormat(ClsList.ePrezzo.Qta, 2, 15, True, True, False, False) & " - "
            DES2 &= ConvNSFormat(ClsList.ePrezzo.Prezzo.Prezzo, 2, 10, True, True, False, False) & " (Sconti "
            DES2 &= ConvNSFormat(ClsList.ePrezzo.Prezzo.Sc1, 2, 5, True, True, False, False) & " "
            DES2 &= ConvNSFormat(ClsList.ePrezzo.Prezzo.Sc2, 2, 5, True, True, False, False) & " "
            DES2 &= ConvNSFormat(ClsList.ePrezzo.Prezzo.Sc3, 2, 5, True, True, False, False) & ") "
            ListBoxScaglioni.Items.Add(DES2)

        Next c
    End Sub

    Private Sub ListBoxScaglioni_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBoxScaglioni.SelectionChanged
        Try
            Dim stringa As String = ListBoxScaglioni.SelectedItem
            ' The first 15 characters are the quantity column written by CaricaListBox. Any
            ' exception in parsing or lookup ends the handler silently.
            Dim KEY As Single = Conv(Mid(stringa, 1, 15), VariantType.Single, "")
            TextQta.Text = KEY
            ' The lookup uses CStr of the parsed quantity, the same key form used when removing,
            ' and loads that break's price into UC_Prezzo1 for editing.
            ClsList.ePrezzo = ClsList.cPrezzi.Item(CStr(KEY))
            UC_Prezzo1.Prezzo = ClsList.ePrezzo.Prezzo
        Catch ex As System.Exception
        End Try
    End Sub

End Class
