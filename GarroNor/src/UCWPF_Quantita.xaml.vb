' A WPF user control for entering a quantity, its optional size/colour (taglie/colori) breakdown
' and a unit of measure, all held in the GEA_Quantita kept in Qta. SetControl configures it from
' an article code and the global size/colour settings. PushQuantityToControls copies Qta into the
' text boxes and combo, and PullControlsToQuantity copies them back, reconciling the typed total
' with the breakdown. Typing in Txt_Qta pulls and then raises QtaChanged, while the conversion and
' grid buttons rewrite Qta and push it. Push and pull share the Link_QTA_CTRL_Disabled flag, so
' writing the controls does not immediately read them back.
Imports ClsB_Base
Imports System.Windows
Imports System.Windows.Controls
Imports LormeTo
Imports ClsB_BaseUC
Imports System.Windows.Forms


''' <summary>
''' Logica di interazione per UCWPF_Quantita.xaml
''' </summary>
Public Class UCWPF_Quantita

    ''' <summary>
    ''' Size and colour lists handed to the grid dialog; the fallback is a one-entry list with
    ''' "T.UN." or "C.UN." at index 1 and index 0 left empty.
    ''' </summary>
    Private EleTag() As String
    Private EleCol() As String
    ''' <summary>
    ''' Title for the grid dialog, rebuilt at the end of each SetControl call.
    ''' </summary>
    Private DescrizGriglia As String = ""

    ''' <summary>
    ''' Article units and conversion factor, read only when SetControl gets an article code; while
    ''' they stay empty or zero the conversion button remains hidden.
    ''' </summary>
    Dim MagaUNMis1 As String = ""
    Dim MagaUNMis2 As String = ""
    Dim MagaCoeffConv As Double = 0
    '*--- Struttura per la Quantità ---*
    Dim Qta As GEA_Quantita

    ''' <summary>
    ''' Re-entrancy guard: push writes Txt_Qta, which fires TextChanged and would run pull; with the
    ''' flag set, that nested pull exits at once.
    ''' </summary>
    Dim Link_QTA_CTRL_Disabled As Boolean = False
    '*--- Evento di Cambiamento Valore Quantità ---*
    Public Event QtaChanged(ByVal Value As Double, ByVal Value_TC As String)

    Private Sub UCWPF_Quantita_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' Fallback only for the case where SetControl did not fill the lists before loading; ReDim
        ' (1) creates indices 0 and 1.
        If EleTag Is Nothing Then
            ReDim EleTag(1)
            EleTag(1) = "T.UN."
        End If
        If EleCol Is Nothing Then
            ReDim EleCol(1)
            EleCol(1) = "C.UN."
        End If

    End Sub

    ''' <summary>
    ''' Setta le impostazioni del controllo
    ''' </summary>
    Public Sub SetControl(
        Optional ByVal LabelQtaText As String = "",
        Optional ByVal ViewUM As Boolean = False,
        Optional ByVal CodArt As String = "",
        Optional ByVal Taglie As String = "",
        Optional ByVal Colori As String = "")

        If LabelQtaText <> "" Then
            LabelQta.Text = LabelQtaText
        End If

        '*----------------------------------------------------*
        '* Traduci le scritte nella lingua
        '*----------------------------------------------------*
        LabelQta.Text = [Global].Traduci(LabelQta.Text, [Global].GlobalLanguage.Italian, True, True, False)
        LabelUnMis.Text = [Global].Traduci(LabelUnMis.Text, [Global].GlobalLanguage.Italian, True, True, False)

        '*----------------------------------------------------*
        '* IF : Se è stato inserito il codice articolo
        '*      leggo i parametri che mi servono per il layout
        '*      delle taglie/colori e unità di misura.
        '*-----------
        If CodArt <> "" Then
            ' Caller-supplied Taglie/Colori win; the article's own lists are used only when the
            ' arguments are empty.
            Dim MagaParams = Gea.GetMagaRead(CodArt)
            MagaUNMis1 = MagaParams.UnMis1
            MagaUNMis2 = MagaParams.UnMis2
            MagaCoeffConv = MagaParams.CoeffConv
            '*--- Taglia/Colore
            If Taglie = "" Then Taglie = MagaParams.TC_Taglie
            If Colori = "" Then Colori = MagaParams.TC_Colori
        End If


        '*----------------------------------------------------*
        '* IF : Gestione Griglia Quantità
        '*-----------
        BtnTC.Visibility = Visibility.Hidden
        ' The grid button and the list rebuild depend on the global size/colour setting; when it
        ' is off, the lists keep whatever they held before.
        If Gea.GetGBL_TAGLIECOLORI() Then
            BtnTC.Visibility = Visibility.Visible
            BtnTC.ToolTip = [Global].Traduci("Gestione Griglia Quantità", [Global].GlobalLanguage.Italian, True, True, False)
            '*--- Taglie
            If Taglie <> "" Then
                EleTag = Gea.GetLista_TaglieColori(Taglie, "T")
            Else
                ReDim EleTag(1)
                EleTag(1) = "T.UN."
            End If
            '*--- Colori
            If Colori <> "" Then
                EleCol = Gea.GetLista_TaglieColori(Colori, "C")
            Else
                ReDim EleCol(1)
                EleCol(1) = "C.UN."
            End If
            '*--- Verifico se c'è un blocco
            If Gea.GetGBL_TAGLIECOLORI_BLOCCAINSERTQTA() Then
                ' With the lock setting on, the total is typeable only while both lists have upper
                ' bound 2 or less; the default one-entry lists (upper bound 1) leave it enabled.
                Txt_Qta.IsEnabled = True
                If UBound(EleTag) > 2 Or UBound(EleCol) > 2 Then
                    Txt_Qta.IsEnabled = False
                End If
            End If
        End If


        '*----------------------------------------------------*
        '* IF : Gestione Bottone Convertitore UnMis
        '*-----------
        BtnConvertUM.Visibility = Visibility.Hidden
        If ViewUM Then
            ' Conversion is offered only outside size/colour mode and only for articles with a
            ' second unit and a nonzero factor, so the click handler never sees a zero factor from
            ' this path.
            If Gea.GBL_TAGLIECOLORI = False Then
                If MagaUNMis2 <> "" And MagaCoeffConv <> 0 Then
                    BtnConvertUM.Visibility = Visibility.Visible
                End If
            End If
            '*--- Getione Combo
            Gea.SetComboBox_UnMis(ComboBox_UnMis)
        Else
            '*--- Getione Combo
            BtnConvertUM.Visibility = Visibility.Hidden
            ComboBox_UnMis.Visibility = Visibility.Hidden
        End If

        '*----------------------------------------------------*
        '* Imposto la descrizione della griglia
        '*-----------
        DescrizGriglia = LabelQta.Text
        ' For example, label "Qta" and code "A1" give "Qta (Cod.A1)".
        If CodArt <> "" Then
            DescrizGriglia = DescrizGriglia & " (Cod." & CodArt & ")"
        End If

    End Sub

    ''' <summary>
    ''' Conversione Dell'Unità di Misura
    ''' </summary>
    Private Sub BtnConvert_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Try

            ' Direction is chosen from the combo's Text, whereas PullControlsToQuantity reads
            ' SelectedItem.
            Dim UnMisMode As String = Conv(ComboBox_UnMis.Text, VariantType.String, "")

            '
            ' Gestione del Doppio Collegamento
            '
            If UnMisMode = MagaUNMis1 Then

                ' From unit 1 to unit 2 the quantity is divided by the factor: factor 4 and
                ' quantity 8 give 8 × 0.25 = 2.
                Dim UnMisCoeff As Single = 1 / Conv(MagaCoeffConv, VariantType.Single, "")
                If UnMisCoeff = 0 Then UnMisCoeff = 1

                Qta = Gea.GEAQTA_Moltiplica(Qta, UnMisCoeff)
                Qta.UnMis = Conv(MagaUNMis2, VariantType.String, "")

                ' Push writes the new unit into the combo, so the next click converts back.
                PushQuantityToControls()

            ElseIf UnMisMode = MagaUNMis2 Then

                ' From unit 2 to unit 1 the quantity is multiplied: factor 4 turns 2 back into 8.
                Dim UnMisCoeff As Single = Conv(MagaCoeffConv, VariantType.Single, "")
                If UnMisCoeff = 0 Then UnMisCoeff = 1

                Qta = Gea.GEAQTA_Moltiplica(Qta, UnMisCoeff)
                Qta.UnMis = Conv(MagaUNMis1, VariantType.String, "")

                PushQuantityToControls()

            Else
                Messaggio("Unità di misura non riconosciuta per la conversione", "", True, False, False)
            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Assegno o leggo la Quantità
    ''' </summary>
    Public Property Quantita() As GEA_Quantita
        Get
            Return Qta
        End Get
        Set(value As GEA_Quantita)
            Qta = value
            PushQuantityToControls()
        End Set
    End Property


    ''' <summary>
    ''' Chiamata Griglia Taglie e Colori
    ''' </summary>
    Private Sub BtnTC_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        '*--- Controllo Versione Premium
        If GeaPRM.IsPremiumVersion(False, True, "UCWPF_Quantita") = False Then Exit Sub


        Dim Form As New GrigliaTC1
        ' The dialog receives the current total, breakdown, lists and title.
        Form.SetTaglieColori(Qta.Qta, Qta.Qta_TC, EleTag, EleCol, DescrizGriglia, False)
        Form.ShowDialog()
        '*--- Aggiorno i valori con quelli restituiti
        Qta.Qta = GBL_WQTA
        Qta.Qta_TC = GBL_WQTA_TC
        '*--- Ricarlo all'interno del controllo
        PushQuantityToControls()

    End Sub

    ''' <summary>
    ''' Carico nel Controllo il contenuto della QTA
    ''' </summary>
    Public Sub PushQuantityToControls()
        ' Re-entrancy guard; see Link_QTA_CTRL_Disabled.
        If Link_QTA_CTRL_Disabled = True Then Exit Sub
        Link_QTA_CTRL_Disabled = True

        ' If this changes the text, TextChanged still raises QtaChanged with the new Qta, although
        ' its pull is skipped.
        Txt_Qta.Text = Conv(Qta.Qta, VariantType.Single, "")
        Txt_Qta_TC.Text = Conv(Qta.Qta_TC, VariantType.String, "")
        ComboBox_UnMis.Text = Conv(Qta.UnMis, VariantType.String, "")

        Link_QTA_CTRL_Disabled = False
    End Sub
    ''' <summary>
    ''' Carico nella QTA il contenuto del Controllo
    ''' </summary>
    Public Sub PullControlsToQuantity()
        If Link_QTA_CTRL_Disabled = True Then Exit Sub
        Link_QTA_CTRL_Disabled = True

        ClsB_Base.Form.DoEvents()

        Qta.Qta = Conv(Txt_Qta.Text, VariantType.Single, "")
        ' The unit defaults to "N", becomes empty for a zero quantity, and is then overridden by
        ' any selected combo item.
        Qta.UnMis = "N"

        If Qta.Qta = 0 Then Qta.UnMis = ""
        '*--- Porto la Qta_TC = Qta se l'utente vuole inserire un unico n° nella Qta
        Try
            If ComboBox_UnMis.SelectedItem IsNot Nothing Then
                Qta.UnMis = Conv(ComboBox_UnMis.SelectedItem.Text, VariantType.String, "")
            End If
        Catch ex As Exception

        End Try

        ' The total is reconciled with the breakdown only when they disagree. A breakdown of one
        ' line or fewer, size/colour mode off, or a zero total simply lets the typed total replace
        ' it.
        If Gea.GEAQTA_GetQtaFromTC(Qta) <> Qta.Qta Then
            ' Example: a three-line breakdown summing to 10 with 12 typed asks the user. Yes sets
            ' Qta_TC to 12 and drops the detail; No restores 10.
            If NRigheCampoMemo(Qta.Qta_TC) <= 1 Or Gea.GBL_TAGLIECOLORI = False Or Qta.Qta = 0 Then
                Qta.Qta_TC = Qta.Qta
            Else
                '*--- Dava errore sul titolo MISTERIOSAMENTE questa strana stranezza
                '                                       ' se il titolo era
                Dim msg As String                       ' troppo lungo
                msg = Traduci("Inserendo la quantità globale saranno persi i dettagli per taglie / colori", [Global].GlobalLanguage.Italian, True, True, False) & vbCrLf
                msg = msg & " - SI : " & Traduci("Conferma inserimento quantità globale", [Global].GlobalLanguage.Italian, True, True, False) & vbCrLf
                msg = msg & " - NO : " & Traduci("Mantieni dettaglio taglie / colori", [Global].GlobalLanguage.Italian, True, True, False) & vbCrLf
                msg = msg & Traduci("Si vuole procedere ?", [Global].GlobalLanguage.Italian, True, True, False) & vbCrLf
                If Wpf_MessageBox(msg, Conv(Me.Content, VariantType.String, ""), System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(256, System.Windows.MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes Then
                    Qta.Qta_TC = Qta.Qta
                Else
                    ' Writing Txt_Qta here fires TextChanged again, but the guard is still set, so
                    ' the nested pull does nothing.
                    Qta.Qta = Gea.GEAQTA_GetQtaFromTC(Qta)
                    Txt_Qta.Text = Conv(Qta.Qta, VariantType.Single, "")
                End If
            End If
        End If

        Link_QTA_CTRL_Disabled = False
    End Sub

    ''' <summary>
    ''' Gestione del Cambiamento Della QTA
    ''' </summary>
    Private Sub TxtQta_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_Qta.TextChanged
        ' QtaChanged is raised on every text change, even when the pull was skipped because a push
        ' was in progress.
        PullControlsToQuantity()
        RaiseEvent QtaChanged(Conv(Qta.Qta, VariantType.Single, ""), Conv(Qta.Qta_TC, VariantType.String, ""))
    End Sub
    ''' <summary>
    ''' Gestione del Cambiamento Della QTA
    ''' </summary>
    Private Sub ComboBoxUnMis_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' A unit change updates Qta.UnMis but raises no QtaChanged.
        PullControlsToQuantity()
    End Sub

    ''' <summary>
    ''' Setto l'Unità di Misura
    ''' </summary>
    Public Sub SetUnMis(ByVal UnMis As String)
        ' Only the combo text is set; Qta.UnMis is not updated here.
        ComboBox_UnMis.Text = UnMis
    End Sub

    ''' <summary>
    ''' Replacing a box or combo through these setters does not push the current Qta into it; later
    ''' push and pull calls use the new control.
    ''' </summary>
    Public Property QuantityInput As System.Windows.Controls.TextBox
        Get
            Return Txt_Qta
        End Get
        Set(value As System.Windows.Controls.TextBox)
            Txt_Qta = value
        End Set
    End Property

    Public Property SizeColorInput As System.Windows.Controls.TextBox
        Get
            Return Txt_Qta_TC
        End Get
        Set(value As System.Windows.Controls.TextBox)
            Txt_Qta_TC = value
        End Set
    End Property
    Public Property ComboUnMis As System.Windows.Controls.ComboBox
        Get
            Return ComboBox_UnMis
        End Get
        Set(value As System.Windows.Controls.ComboBox)
            ComboBox_UnMis = value
        End Set
    End Property

    ''' <summary>
    ''' Seleziona Tutti
    ''' </summary>
    Private Sub Txt_Qta_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txt_Qta.GotFocus
        ' Select-all is hooked to focus, keyboard focus and mouse capture, so the text is selected
        ' whether the box is reached by tab or by click.
        TextBox_SelectAll(Txt_Qta)
    End Sub
    Private Sub Txt_Qta_GotKeyboardFocus(sender As Object, e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles Txt_Qta.GotKeyboardFocus
        TextBox_SelectAll(Txt_Qta)
    End Sub
    Private Sub Txt_Qta_GotMouseCapture(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Txt_Qta.GotMouseCapture
        TextBox_SelectAll(Txt_Qta)
    End Sub

End Class
