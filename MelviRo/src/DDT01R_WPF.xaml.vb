' Lets the user enter item codes one by one and saves them as lines of a DDTClienti or
' FatturaClienti document, chosen by TipoDoc and Numero. Pressing Enter in the code, quantity or
' lot box prices the item through CatturaCodice and SetProdotto, updates the running total and
' appends a "code;qty;lot;;" row to TxtRighe. On save, btnOk_Click reads TxtRighe again, prices
' each row again, adds it to the document and calls Salva. The quantity and lot boxes can be
' hidden, and that choice is read from the current user's registry on load and written back on
' close.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.ComponentModel

Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC
Imports GarroNor

Public Class DocumentLineEntryWindow

    Public TipoDoc As GEA_TipoDocumento = GEA_TipoDocumento.FatturaClienti
    Public Numero As Long = 0
    ''' <summary>
    ''' CliFor and Valuta go into the Listino_Chiave of every price lookup, so they decide which
    ''' price list applies.
    ''' </summary>
    Public CliFor As String = ""
    Public Valuta As String = ""

    ''' <summary>
    ''' The Loaded handler overwrites both values from the registry, so these initial False values
    ''' have no effect once the window is shown.
    ''' </summary>
    Public VisuaQta As Boolean = False
    Public VisuaLotto As Boolean = False

    ''' <summary>
    ''' Running total shown in LabelTotale. Every successful CatturaCodice call adds its amount to
    ''' it, replacing the amount already added for the entry in progress.
    ''' </summary>
    Dim ImpoTot As Double = 0
    ''' <summary>
    ''' This is the amount already included in ImpoTot for the code being entered. NuovoCodice
    ''' resets it to 0, which fixes that amount in the total.
    ''' </summary>
    Dim ImpoRigaCorrente As Double = 0

    ''' <summary>
    ''' The label's own foreground is saved here so that a found item can restore it after a
    ''' not-found message turned it red.
    ''' </summary>
    Dim SALVA_ForegroundColor As Object

    Private Sub DDT01R_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        GlobalF35.SetWindow(Me, "", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBarPopup.SetControl(True, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        TxtQta.Text = "1"

        SALVA_ForegroundColor = LabelDescri.Foreground

        ' Both boxes are shown by default. Only the exact stored string "False" hides one; a
        ' missing value or a failed read keeps it visible.
        VisuaQta = True
        Try
            Dim RU As String = [Global].Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & [Global].APPLICATION_NAME, "DDT01R_VisuaQTA", Nothing)
            If RU = "False" Then
                VisuaQta = False
            End If
        Catch ex As Exception
        End Try

        VisuaLotto = True
        Try
            Dim RU As String = [Global].Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & [Global].APPLICATION_NAME, "DDT01R_VisuaLotto", Nothing)
            If RU = "False" Then
                VisuaLotto = False
            End If
        Catch ex As Exception
        End Try

        CreaBarraMenu()

        VisuaCampiNascosti()

        TxtCod.Focus()
    End Sub

    Private Sub DDT01R_WPF_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Both flags are saved as strings so that the next Loaded can compare them with "False".
        [Global].Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & [Global].APPLICATION_NAME, "DDT01R_VisuaQTA", [Global].Conv(VisuaQta, VariantType.String, ""))
        [Global].Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & [Global].APPLICATION_NAME, "DDT01R_VisuaLotto", [Global].Conv(VisuaLotto, VariantType.String, ""))
    End Sub

    Public Sub CreaBarraMenu()
        MenuPrinc.Items.Clear()

        Dim mnuConfigura As Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Configurazione", Nothing, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None)

        mnuConfigura.Items.Add(GlobalF35.Wpf_SetMenuItem("Mostra/Nascondi Quantità", _
                                                            New Windows.RoutedEventHandler(AddressOf VisuaQuantita_Inverti), "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))

        mnuConfigura.Items.Add(GlobalF35.Wpf_SetMenuItem("Mostra/Nascondi Lotto", _
                                                         New Windows.RoutedEventHandler(AddressOf VisuaLotto_Inverti), "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))

        MenuPrinc.Items.Add(mnuConfigura)
    End Sub

    Private Sub btnCancel_Click()
        ' Answering No sets StopClose on the menu bar instead of setting DialogResult. Answering
        ' Yes sets DialogResult to False, which closes a WPF dialog.
        If GlobalF35.Wpf_MessageBox("Si vuole uscire senza salvare ?", Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.No Then
            UC_MenuBarPopup.StopClose = True
        Else
            Me.DialogResult = False
        End If
    End Sub

    Private Sub btnOk_Click()
        Call Wait(0.1)

        Me.Cursor = Input.Cursors.Wait

        ' Only the object that matches TipoDoc is created. Both later Select blocks use the same
        ' cases to choose which one to fill and save.
        Dim DDT As DDTClienti = Nothing
        Dim Fat As FatturaClienti = Nothing
        Select Case TipoDoc
            Case GEA_TipoDocumento.DDTClienti
                DDT = New DDTClienti(Numero, True, Nothing, Nothing, Nothing, Nothing)
            Case GEA_TipoDocumento.FatturaClienti
                Fat = New FatturaClienti(Numero, True, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        End Select

        ' Each line of TxtRighe is split on ";". Column 1 is the item code, column 2 the quantity
        ' and column 3 the lot, which is the format the KeyUp handlers write.
        Dim MaxRighe As Integer = NRigheCampoMemo(TxtRighe.Text)
        For Riga As Integer = 1 To MaxRighe
            Dim RigaTXT As String = Conv(RigaCampoMemo(TxtRighe.Text, Riga), VariantType.String, "")
            Dim Art As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 1, ";"), VariantType.String, "")
            Dim Qta As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 2, ";"), VariantType.Double, "")
            Dim Lotto As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 3, ";"), VariantType.String, "")

            ' Blank lines, or lines with no code, are skipped.
            If Art <> "" Then
                ' Each row is priced again at save time, using the quantity from the text. The
                ' price shown while typing is not reused.
                Dim mRiga As Documenti_Riga = SetProdotto(Art, Qta)
                ' An empty Art means the item could not be read or priced; nothing is saved.
                If mRiga.Art = "" Then
                    Messaggio("Articolo " & Art & " non elaborato" & vbCrLf & "Documento non salvato", "", True, False, False)
                    Me.Cursor = Nothing
                    Exit Sub
                End If
                mRiga.Lotto = Lotto
                Select Case TipoDoc
                    Case GEA_TipoDocumento.DDTClienti
                        DDT.AggiungiRigaDaProdotto(mRiga)
                    Case GEA_TipoDocumento.FatturaClienti
                        Fat.AggiungiRigaDaProdotto(mRiga)
                End Select
            End If
        Next

        Dim msgErrore As String = "Documento non salvato" & vbCrLf & _
                                "Verificare che nessun altro utente abbia il documento aperto"

        ' A Salva result greater than 0 is treated as a failure. The window stays open and
        ' TxtRighe is kept, so saving again rebuilds the document from scratch.
        Select Case TipoDoc
            Case GEA_TipoDocumento.DDTClienti
                If DDT.Salva(True, Nothing, Nothing, 0, True, True) > 0 Then
                    Messaggio(msgErrore, "", True, False, False)
                    Me.Cursor = Nothing
                    Exit Sub
                End If
            Case GEA_TipoDocumento.FatturaClienti
                If Fat.Salva(True, Nothing, Nothing, 0, True, 0, True) > 0 Then
                    Messaggio(msgErrore, "", True, False, False)
                    Me.Cursor = Nothing
                    Exit Sub
                End If
        End Select

        Me.Cursor = Nothing
        Me.DialogResult = True
    End Sub

    Public Sub VisuaQuantita_Inverti(ByVal sender As System.Object, ByVal e As EventArgs)
        VisuaQta = Not VisuaQta
        VisuaCampiNascosti()
    End Sub

    Public Sub VisuaLotto_Inverti(ByVal sender As System.Object, ByVal e As EventArgs)
        VisuaLotto = Not VisuaLotto
        VisuaCampiNascosti()
    End Sub

    ''' <summary>
    ''' Hidden, unlike Collapsed, keeps the space of the controls in the layout, so the other fields
    ''' do not move when a box is toggled.
    ''' </summary>
    Public Sub VisuaCampiNascosti()
        If VisuaQta Then
            LabelQta.Visibility = Visibility.Visible
            TxtQta.Visibility = Visibility.Visible
        Else
            LabelQta.Visibility = Visibility.Hidden
            TxtQta.Visibility = Visibility.Hidden
        End If
        If VisuaLotto Then
            LabelLotto.Visibility = Visibility.Visible
            TxtLotto.Visibility = Visibility.Visible
        Else
            LabelLotto.Visibility = Visibility.Hidden
            TxtLotto.Visibility = Visibility.Hidden
        End If
    End Sub

    Public Sub NuovoCodice()
        TxtCod.Text = ""
        TxtQta.Text = "1"
        TxtLotto.Text = ""
        ' Zeroing this value means the next CatturaCodice adds its whole amount to ImpoTot rather
        ' than replacing the amount of the row just written.
        ImpoRigaCorrente = 0
        TxtCod.Focus()
    End Sub

    Public Function CatturaCodice(ByVal Codice As String, ByVal qta As Double) As String
        Dim RitornoCodice As String = ""

        ' The typed text is looked up as an item. The returned value is the code reported by the
        ' lookup, not the raw text, and it is empty when the item does not exist.
        Dim M As New Maga(Conv(Codice, VariantType.String, ""), False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        If M.Exist = False Then
            Beep()

            ' When the item is not found, the text is selected so the next scan or keystroke
            ' replaces the wrong code.
            LabelDescri.Foreground = Media.Brushes.Red

            TxtCod.Background = Media.Brushes.Red
            GlobalF35.TextBox_SelectAll(TxtCod)
            TxtCod.Focus()

            LabelDescri.Text = "Articolo non trovato"
            LabelPrezzo.Text = ""
        Else
            TxtCod.Background = Media.Brushes.White
            LabelDescri.Foreground = SALVA_ForegroundColor

            RitornoCodice = M.Codice

            Dim mRiga As Documenti_Riga = SetProdotto(RitornoCodice, qta)

            LabelDescri.Text = Conv(mRiga.DescrArt, VariantType.Empty, "")
            LabelPrezzo.Text = "Prezzo: " + Conv(mRiga.Pre.Prezzo, VariantType.String, "")
            ' Each of the three discounts is added to the price text only when it is not zero.
            If mRiga.Pre.Sc1 <> 0 Then LabelPrezzo.Text = LabelPrezzo.Text + " Sc.: " + Conv(mRiga.Pre.Sc1, VariantType.String, "") + " % "
            If mRiga.Pre.Sc2 <> 0 Then LabelPrezzo.Text = LabelPrezzo.Text + ", " + Conv(mRiga.Pre.Sc2, VariantType.String, "") + " % "
            If mRiga.Pre.Sc3 <> 0 Then LabelPrezzo.Text = LabelPrezzo.Text + ", " + Conv(mRiga.Pre.Sc3, VariantType.String, "") + " % "

            mRiga.Importo = Gea.CalcolaImporto(mRiga.Pre, mRiga.Qta.Qta, 0.01)
            ' Only the change from the previous amount for this entry is added. For example, the
            ' code Enter prices quantity 1 at 10, so ImpoTot goes from 0 to 10. If the quantity
            ' Enter with 3 then gives 30, ImpoTot grows by 30 − 10 = 20.
            ImpoTot += mRiga.Importo - ImpoRigaCorrente
            ImpoRigaCorrente = mRiga.Importo

            LabelTotale.Text = "Totale : " + Conv(ImpoTot, VariantType.String, "")
        End If

        Return RitornoCodice
    End Function

    ''' <summary>
    ''' If SetProdotto2 throws, the caller gets a new Documenti_Riga without SetDefault applied
    ''' and with an empty Art.
    ''' </summary>
    Private Function SetProdotto(Codice As String, Qta As Double) As Documenti_Riga
        Dim Riga As New Documenti_Riga
        Try
            ' Pricing from this window always uses the Vendite list, so the promotion branch in
            ' SetProdotto2 always runs.
            Riga = SetProdotto2(Codice, Qta, GEA_TipoListino.Vendite, CliFor, Valuta)
        Catch ex As Exception
        End Try
        Return Riga
    End Function

    Private Function SetProdotto2(Codice As String, Qta As Double, TipoListino As GEA_TipoListino, CliFor As String, Valuta As String) As Documenti_Riga
        Dim Riga As New Documenti_Riga
        ' Defaults are set before any field is filled. An exception part-way through is passed on,
        ' so that no partly filled line is returned.
        Riga.SetDefault()

        Try
            Dim Prodotto As New Maga(Codice, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
            Riga.Art = Prodotto.Codice

            Riga.DescrArt = Prodotto.Descri
            Riga.Var = ""

            Riga.Qta.Qta = Qta
            ' Qta_TC receives the same quantity as Qta. No conversion between units is done here.
            Riga.Qta.Qta_TC = Qta
            Riga.Qta.UnMis = Prodotto.UnMis1

            Riga.Iva.PercIVA = Prodotto.IVA
            Riga.Iva.Esenz = Prodotto.Esenz

            ' The counter account comes from the item's sales or purchase field, depending on the
            ' list type.
            If TipoListino = GEA_TipoListino.Vendite Then
                Riga.Contropartita = Prodotto.ContrVen
            Else
                Riga.Contropartita = Prodotto.ContrAcq
            End If

            Dim ListinoChiave As New Listino_Chiave
            ListinoChiave.Tipo = TipoListino
            ListinoChiave.CliFor = Conv(CliFor, VariantType.String, "")
            ListinoChiave.Valuta = Conv(Valuta, VariantType.String, "")

            ListinoChiave.CodArt = Codice
            ListinoChiave.Var = ""

            Dim Listino As New Listino(ListinoChiave, Nothing, Now.Date)

            If ListinoChiave.Tipo = GEA_TipoListino.Vendite Then
                ' CalcolaPrezzoFinito writes its promotion text into this label. The label is
                ' cleared first so a promotion from an earlier item is not copied into this line.
                LabelNotePromo.Text = ""
                Listino.CalcolaPrezzoFinito(Now.Date, Qta, LabelNotePromo, True, "")
                Dim StringaPromo As String = LabelNotePromo.Text
                ' Only text that starts with the 8 characters "Promo : " is kept. It is added to
                ' the line notes on a new line after any existing note.
                If Mid(StringaPromo, 1, 8) = "Promo : " Then
                    If Riga.Note <> "" Then Riga.Note = Riga.Note + vbCrLf
                    Riga.Note = Riga.Note + StringaPromo
                End If
            End If

            ' The price block is taken after CalcolaPrezzoFinito, so it holds the final price for
            ' this quantity and date.
            Riga.Pre = Listino.Pre

        Catch ex As Exception
            Throw
        End Try

        Return Riga
    End Function

    Private Sub TxtCod_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TxtCod.KeyUp
        If e.Key = Input.Key.Return Then
            If Conv(TxtCod.Text, VariantType.Empty, "") <> "" Then
                ' Enter in the code box first prices the item at quantity 1. This gives immediate
                ' feedback even if a quantity is entered later.
                Dim Codice As String = CatturaCodice(TxtCod.Text, 1)
                If Codice <> "" Then
                    If VisuaQta Then
                        ' Pending UI work is processed before the focus moves to the quantity box
                        ' and its text is selected.
                        ClsB_Base.Form.DoEvents()
                        TxtQta.Focus()
                        GlobalF35.TextBox_SelectAll(TxtQta)
                    Else
                        If VisuaLotto Then
                            TxtLotto.Focus()
                        Else
                            ' With both quantity and lot hidden, the row is written at once with
                            ' quantity 1 and an empty lot.
                            TxtRighe.Text = TxtRighe.Text + Codice + ";1;;;" + vbCrLf
                            TxtRighe.ScrollToEnd()
                            NuovoCodice()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub TxtQta_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TxtQta.KeyUp
        If e.Key = Input.Key.Return Then
            ' When the lot box is visible, Enter in the quantity box only moves the focus. The
            ' final pricing and the row are written from the lot box.
            If VisuaLotto Then
                TxtLotto.Focus()
            Else
                ' The code is priced again with the typed quantity. This replaces the amount for
                ' quantity 1 that was added when the code was entered.
                Dim Codice As String = CatturaCodice(TxtCod.Text, Conv(TxtQta.Text, VariantType.Double, ""))
                If Codice <> "" Then
                    TxtRighe.Text = TxtRighe.Text + Codice + ";" + Conv(TxtQta.Text, VariantType.String, "") + ";;;" + vbCrLf
                    TxtRighe.ScrollToEnd()
                    NuovoCodice()
                End If
            End If
        End If
    End Sub

    Private Sub TxtLotto_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TxtLotto.KeyUp
        Try
            If e.Key = Input.Key.Return Then
                ' An empty quantity, for example when the quantity box is hidden, falls back to 1
                ' for both pricing and the saved row.
                If TxtQta.Text = "" Then TxtQta.Text = "1"
                Dim Codice As String = CatturaCodice(TxtCod.Text, Conv(TxtQta.Text, VariantType.Double, ""))
                If Codice <> "" Then
                    ' This is the only path that writes a lot into column 3 of the row.
                    TxtRighe.Text = TxtRighe.Text + Codice + ";" + Conv(TxtQta.Text, VariantType.String, "") + ";" + Conv(TxtLotto.Text, VariantType.String, "") + ";;" + vbCrLf
                    TxtRighe.ScrollToEnd()
                    NuovoCodice()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
