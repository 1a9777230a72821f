' Lets the user edit a list of accessory articles with quantities, and optionally append them to a
' caller's notes and price boxes. The caller sets the public TextBox fields and customer data
' before showing the window. On load, the accessories text is parsed into AccessoryList, keyed by
' article code. The select, delete and list-click handlers edit that collection, and CaricaListBox
' redraws the list after each change. On confirm, the collection is written back as "code;qty"
' lines, and the outputs the user checked are updated.
Imports System.Windows.Controls

Imports ClsB_Base
Imports LormeTo
Imports DorroVo

Imports ClsB_BaseUC

''' <summary>
''' Logica di interazione per DOC_01_ACC_WPF.xaml
''' </summary>
Partial Public Class DOC_01_ACC_WPF

    Public CodCliFor As String = ""
    Public CodAgente As String = ""
    ''' <summary>
    ''' Quantity of the parent item, passed to the price list lookup in place of each accessory's
    ''' own quantity.
    ''' </summary>
    Public Qta_Padre As Single = 1
    Public Valuta As String = GBL_EURO

    ''' <summary>
    ''' Shared working value used by the load loop, the selection handlers and the For Each loops.
    ''' </summary>
    Public ImpoACC As BRINEBEX_Articoli_Accessori
    ''' <summary>
    ''' Keyed by article code, so each code appears once; adding a code already present throws.
    ''' </summary>
    Public AccessoryList As New Collection

    ''' <summary>
    ''' Caller-supplied boxes are optional: a Nothing box hides its checkbox and forces the matching
    ''' output flag off.
    ''' </summary>
    Public TEXTBOX_Accessori As TextBox = Nothing
    Public TEXTBOX_Note As TextBox = Nothing
    Public WND_PADRE As Object
    Public TEXTBOX_Prezzo As TextBox = Nothing
    ''' <summary>
    ''' Output text with one "code;quantity" line per accessory, CRLF-terminated.
    ''' </summary>
    Public ValueOut As String = ""

    ''' <summary>
    ''' Output flags telling the caller which of its boxes were updated on confirm.
    ''' </summary>
    Public FunzOut_AggPrezzi As Boolean = False
    Public FunzOut_AggNote As Boolean = False

    Private Sub DOC_01_ACC_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call SetWindow(Me, "", True, False)
        Call UC_MenuBarPopup.SetControl(False, True, False)
        ' The popup menu bar's save and exit events route to the same handlers as the OK and
        ' Cancel logic.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Call ALRINO.SetLinkTables(LinkTableArtAcc, GEA_SetLinkTable.Magaz, "", "", True, True, False)
        AddHandler LinkTableArtAcc.CodChanged, AddressOf Me.CodDALRIVIKChanged

        ' Each memo row is "code;quantity"; only rows with a positive quantity are kept.
        If TEXTBOX_Accessori IsNot Nothing Then
            Dim Acc As String = Conv(TEXTBOX_Accessori.Text, VariantType.String, "")
            AccessoryList.Clear()
            Dim ss As Integer = NRigheCampoMemo(Acc)
            For i As Integer = 1 To ss
                Try
                    ImpoACC.ArticleCode = Conv(CampoMemoRigaColonna(Acc, i, 1, ";"), VariantType.String, "")
                    ImpoACC.Quantity = Conv(CampoMemoRigaColonna(Acc, i, 2, ";"), VariantType.Single, "")
                    If ImpoACC.Quantity > 0 Then
                        ' A repeated code makes Add throw, and the Catch skips that row, so the
                        ' first occurrence wins.
                        AccessoryList.Add(ImpoACC, ImpoACC.ArticleCode)
                    End If
                Catch ex As Exception
                    Dim ss1 As String = ""
                End Try
            Next
        End If

        If TEXTBOX_Note Is Nothing Then CheckBoxAggiornaNote.Visibility = Windows.Visibility.Hidden
        If TEXTBOX_Prezzo Is Nothing Then CheckBoxAggiornaImpo.Visibility = Windows.Visibility.Hidden

        Call CaricaListBox()
    End Sub

    Public Sub Carica()

    End Sub

    Public Sub CodDALRIVIKChanged(ByVal Cod As String, ByVal DR As System.Data.DataRow)
    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub

    Private Sub btnOk_Click()

        ' Short pause before reading the collection, via the shared Wait helper.
        Call Wait(0.1)
        Dim Qta_Tot As Double = 0
        ValueOut = ""
        For Each ImpoACC In AccessoryList
            ValueOut += Conv(ImpoACC.ArticleCode, VariantType.String, "")
            ValueOut += ";"
            ValueOut += Conv(ImpoACC.Quantity, VariantType.String, "")
            ValueOut += vbCrLf
            ' The total only decides whether to ask for confirmation; with it at zero the user
            ' must approve saving with no accessories, and "No" is the default button.
            Qta_Tot = Arrotonda(Qta_Tot + Conv(ImpoACC.Quantity, VariantType.Single, ""))
        Next

        If Qta_Tot = 0 Then
            Dim SSS As String = ""
            SSS += Traduci("Si vuole salvare senza inserire alcun accessorio ?", GlobalLanguage.Corrente, True, True, False)
            If Wpf_MessageBox(SSS, "", Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.No Then Exit Sub
        End If

        ' ValueOut is empty only when the collection is empty, in which case the accessories box
        ' is cleared.
        If ValueOut <> "" Then
            FunzOut_AggPrezzi = CheckBoxAggiornaImpo.IsChecked.Value
            If TEXTBOX_Prezzo Is Nothing Then FunzOut_AggPrezzi = False

            FunzOut_AggNote = CheckBoxAggiornaNote.IsChecked.Value
            If TEXTBOX_Note Is Nothing Then FunzOut_AggNote = False

            Dim Acc As String = Conv(ValueOut, VariantType.String, "")
            If Conv(Acc, VariantType.String, "") <> "" Then
                TEXTBOX_Accessori.Text = Acc

                ' Notes and prices are rebuilt from the text just written, not from the
                ' collection.
                If Acc <> "" And (FunzOut_AggNote Or FunzOut_AggPrezzi) Then
                    Dim LinguaDelCliente As GlobalLanguage = 0

                    Dim PrezziAcc As Double = 0

                    Dim ss As Integer, i As Integer

                    If FunzOut_AggNote Then
                        TEXTBOX_Note.Text += vbCrLf & "Accessori :" & vbCrLf
                        ' The customer record supplies the language for the accessory descriptions
                        ' appended to the notes.
                        Dim aa As New Anag(CodCliFor, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                        LinguaDelCliente = aa.Lingua
                    End If

                    If FunzOut_AggPrezzi Then
                        Try
                            ' Late-bound call on the parent window so its price box reflects the
                            ' parent item alone before the accessories are added; any failure is
                            ' ignored.
                            WND_PADRE.LeggiListino() ' Forzo la rilettura dei prezzi.
                        Catch ex As Exception
                            Dim ss1 As String = ""
                        End Try
                        ' The accessory prices accumulate on top of the current price box value.
                        PrezziAcc = Conv(TEXTBOX_Prezzo.Text, VariantType.Double, "")
                    End If

                    ss = NRigheCampoMemo(Acc)
                    For i = 1 To ss
                        Dim CodArt As String = Conv(CampoMemoRigaColonna(Acc, i, 1, ";"), VariantType.String, "")
                        Dim Qta As Single = Conv(CampoMemoRigaColonna(Acc, i, 2, ";"), VariantType.Single, "")

                        Dim DatiMaga As New Maga(CodArt, False, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)

                        If FunzOut_AggNote Then
                            ' Each note line reads "unit qty description (code)".
                            TEXTBOX_Note.Text = TEXTBOX_Note.Text + Conv(DatiMaga.UnMis1, VariantType.String, "") + " " + Conv(Qta, VariantType.String, "") + " " + Conv(DatiMaga.GetLenguage_Descri(LinguaDelCliente), VariantType.String, "") + " (" + Conv(DatiMaga.Codice, VariantType.String, "") + ") " + vbCrLf
                        End If


                        If FunzOut_AggPrezzi Then
                            Dim L As New LormeTo.Documenti
                            L.CliForFat = CodCliFor
                            L.Valuta = Valuta

                            ' Looks up the list price for the customer and currency set on the
                            ' Documenti object.
                            Dim LPrezzi As GEA_Prezzi = L.LeggiListinoCompleto(CodArt, "", Qta_Padre, Nothing)
                            Dim Prezzo As Double = LPrezzi.Prezzo

                            ' Example: price box 100, accessory price 2.5 with quantity 4 gives
                            ' 110, rounded and reformatted after each row.
                            PrezziAcc = Arrotonda(PrezziAcc + (Prezzo * Qta))
                            PrezziAcc = Conv(String.Format(GBL_FORMAT_DOUBLE_S, PrezziAcc), VariantType.Double, "")

                            TEXTBOX_Prezzo.Text = Conv(PrezziAcc, VariantType.String, "")
                        End If
                    Next

                End If
            End If
        Else
            If TEXTBOX_Accessori IsNot Nothing Then TEXTBOX_Accessori.Text = ""
        End If
        ' Setting DialogResult closes the modal window and reports acceptance to the caller.
        DialogResult = True
    End Sub


    Private Sub BtnSelez_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnSelez_Up.Click
        Dim Temp As String = Conv(LinkTableArtAcc.TxtCod.Text, VariantType.String, "")
        ImpoACC.ArticleCode = Temp
        ImpoACC.Quantity = Conv(Me.TextQta.Text, VariantType.Double, "")
        ' The quantity is normalised through the single-precision format string before the zero
        ' check.
        ImpoACC.Quantity = Conv(String.Format(GBL_FORMAT_SINGLE_S, ImpoACC.Quantity), VariantType.Double, "")
        If ImpoACC.Quantity = 0 Then
            Call Messaggio("Inserire la quantità", "", True, False, False)
            Exit Sub
        End If
        ' Remove then Add replaces an existing entry for the same code; Remove throws when the
        ' code is absent, and that is ignored.
        Try
            AccessoryList.Remove(Temp)
        Catch ex As System.Exception
        End Try
        Try
            AccessoryList.Add(ImpoACC, Temp)
        Catch ex As System.Exception

        End Try
        Call CaricaListBox()
    End Sub


    Private Sub BtnDel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnDel_Up.Click
        Try
            Dim Tx As String = ListBoxDALRIVIK.SelectedItem
            ' The key is read from the first 18 characters of the row, matching the fixed-width
            ' code column built in CaricaListBox.
            Dim Key As String = Conv(Mid(Tx, 1, 18), VariantType.String, "")
            Try
                AccessoryList.Remove(Key)
                Call CaricaListBox()
            Catch ex As System.Exception

            End Try
            ' Clears the editors whether or not the removal succeeded.
            LinkTableArtAcc.TxtCod.Text = ""
            Me.TextQta.Text = ""
        Catch ex As Exception

        End Try
    End Sub

    Public Sub CaricaListBox()

        ' A monospaced font keeps the fixed-width columns aligned.
        Me.ListBoxDALRIVIK.FontFamily = New System.Windows.Media.FontFamily("Courier New")

        Me.ListBoxDALRIVIK.Items.Clear()
        For Each ImpoACC In AccessoryList
            Dim TxArt As String
            Dim MAGArt As New MagaRead(Conv(ImpoACC.ArticleCode, VariantType.String, ""), "*", 0)
            TxArt = Conv(MAGArt.Descri, VariantType.String, "")
            Dim SS As String = ""
            ' Row layout: code padded to 18, " - ", description fitted to 15, " : ", quantity.
            SS += ConvSSFixedLength(Conv(ImpoACC.ArticleCode, VariantType.String, ""), 18, False) & " - "
            SS += ConvSSFixedLength(Conv(TxArt, VariantType.String, ""), 15, False) & " : "
            SS += Conv(ImpoACC.Quantity, VariantType.String, "")
            Me.ListBoxDALRIVIK.Items.Add(SS)
        Next
        ' Rows are sorted after loading, so their order does not follow the collection's insertion
        ' order.
        Call Wpf_ListBox_Sort(Me.ListBoxDALRIVIK)
    End Sub

    Private Sub ListBoxDALRIVIK_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBoxDALRIVIK.SelectionChanged
        Try
            ' Loads the clicked row's code and quantity back into the editors so BtnSelez can
            ' overwrite it; errors, such as no selection after the list is cleared, are ignored.
            Dim Tx As String = ListBoxDALRIVIK.SelectedItem
            Dim Key As String = Conv(Mid(Tx, 1, 18), VariantType.String, "")
            LinkTableArtAcc.TxtCod.Text = Key
            ImpoACC = AccessoryList.Item(Key)
            Me.TextQta.Text = Conv(ImpoACC.Quantity, VariantType.String, "")
        Catch ex As Exception
        End Try
    End Sub

End Class
