' Code-behind for the AnagraficaWindow2 WPF window, which edits one registry record held in ClsObj
' and identified by KeyCod. Print and calendar export call FSave first and go on only when it
' returns True. Deletion, statistics and the two import commands read the IsInsert flag. Text
' typed into the form can be filled from a VAT-number web lookup or from a QR code image, and two
' combo boxes change the layout and defaults of the form when their selection changes.
Imports ClsB_Base, ClsB_BaseUC, ClsB_BaseUC_Gruppi, GarroNor, IxleTro
Imports System.Windows, System.Windows.Input, System.Windows.Media
Imports ClsB_Base.Global, ClsB_Base.GlobalF35, ClsB_Base.GlobForm

Partial Public Class AnagraficaWindow2
    Inherits System.Windows.Window

    Friend WithEvents ANAG01_WPF As AlriNo.AnagraficaWindow2

    ''' <summary>
    ''' Printing goes ahead only after FSave(IsInsert) succeeds. When the save fails the function is
    ''' never assigned, so it returns False.
    ''' </summary>
    Public Function FPrint() As Boolean
        If FSave(IsInsert) = True Then
            Me.ClsObj.Print("Base", "", Nothing, Nothing)
            FPrint = True
        Else
        End If
    End Function

    Public Sub EliminaRecord()
        ' KeyRead mode is set before KeyCod is used, and ClsObj is then replaced with a new
        ' LormeTo.Anag built for that key, so the delete runs on that fresh object.
        Me.AssociaControlliKey(GlobalIOMode.KeyRead)

        Me.ClsObj = New LormeTo.Anag(KeyCod, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        Dim i As Integer = Me.ClsObj.Elimina(KeyCod, Nothing, True, Nothing, UC_MenuBar.SaltaControlliValidazione)

        ' A positive return from Elimina means the delete failed: the error is shown and the
        ' window stays open. On success, a window with DisableClose set is detached from its owner
        ' and hidden, and any other window closes by setting DialogResult to True.
        If i > 0 Then
            Me.ClsObj.WPF_VisuaErrore()
        Else
            If UC_MenuBar.DisableClose = True Then
                Me.Owner = Nothing
                Me.Hide()
            Else
                DialogResult = True
            End If
        End If
    End Sub

    Private Sub ComboTipologia_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboTipologia.SelectionChanged
        ' The defaults are restored on every change, so the widths and labels from an earlier
        ' choice never carry over. The Try hides errors from the late-bound SelectedItem.text, for
        ' example when nothing is selected, and the defaults then stay in place.
        PanelProvvAg.Width = 0
        LabelNoteFatturaEstero.Text = "Note Automatiche su Fattura"
        Try
            Dim s As String
            s = Conv(ComboTipologia.SelectedItem.text, VariantType.String, "")
            ' UCase makes the match case-insensitive, so "Agente" and "AGENTE" both widen the
            ' panel to 160.
            If UCase(Conv(s, VariantType.String, "")) = "VETTORE" Then LabelNoteFatturaEstero.Text = "Altri Dati Vettore da Stampare su Documenti"
            If UCase(Conv(s, VariantType.String, "")) = "AGENTE" Then PanelProvvAg.Width = 160
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BtnVerPIVA_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnVerPIVA.Click
        VerificaPIVAFromWS(Me, Nothing)
    End Sub

    Private Sub ComboSettore_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboSettore.SelectionChanged
        Dim s As String = ""
        Try
            ' If the late-bound read fails, s stays empty and no case matches, so the contract
            ' account field is left as it is.
            s = Conv(ComboSettore.SelectedValue.text, VariantType.String, "")
        Catch ex As Exception
        End Try
        Select Case s
            ' Only the hotel and restaurant sectors prefill the contract account code. Any other
            ' sector leaves TxtCod untouched.
            Case LormeTo.Gea.GEA_SETTORE_ALBERGHIERO, LormeTo.Gea.GEA_SETTORE_RISTORANTI
                Me.LinkTableContrAcq.TxtCod.Text = LormeTo.Gea.GetGBL_CONTOSPESERIST()
        End Select
    End Sub

    Public Sub Statistiche()
        ' A record still being inserted has not been saved yet, so no sales or purchase statistics
        ' are asked for.
        If IsInsert = True Then
            Messaggio("Statistiche non disponibili", "", True, False, False)
        Else
            Dim s As String = ""
            s = s & ClsObj.StatisticheVendutoAcquistato("")
            Messaggio(s, "", True, True, False)
        End If
    End Sub

    Public Sub ImportAnagDaPIVA(sender As Object, e As EventArgs)
        ' Only an existing record asks for confirmation before its data is overwritten. The
        ' default button is the second one (No), so pressing Enter cancels. New records skip the
        ' prompt.
        If IsInsert = False Then
            Dim s As String = ""
            s = s & Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) & " " & Traduci("I dati anagrafici verranno ricoperti", GlobalLanguage.Corrente, True, True, False) & vbCrLf
            s = s & Traduci("Si vuole sovrascrivere ?", GlobalLanguage.Corrente, True, True, False)

            If Wpf_MessageBox(s, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then

            Else
                Exit Sub
            End If
        End If
        Dim PIVA As String = TextPIVA.Text
        ' An empty field makes the code ask for the number. If the input is also empty, the import
        ' ends silently.
        If PIVA = "" Then
            PIVA = Wpf_InputBox("Inserire la Partita IVA", "Importa Anagrafica da Partita IVA", "", False)
        End If
        If PIVA <> "" Then
            ' The address data is read from ControllaPIVA_FromWebService_DatiAnag after the lookup
            ' succeeds. The fiscal code is set to the VAT number only when it is blank.
            If ControllaPIVA_FromWebService(PIVA) = True Then
                Dim DatiAnag As Global_DatiAnag = ControllaPIVA_FromWebService_DatiAnag
                Me.UC_DatiAnag1.TxtRagSoc.Text = DatiAnag.RagSoc
                Me.UC_DatiAnag1.TxtRagSoc2.Text = DatiAnag.RagSoc2
                Me.UC_DatiAnag1.TxtIndi.Text = DatiAnag.Indi
                Me.UC_DatiAnag1.TxtIndi2.Text = DatiAnag.Indi2
                Me.UC_DatiAnag1.TxtCAP.Text = DatiAnag.Zip
                Me.UC_DatiAnag1.TxtCom.Text = DatiAnag.Com
                Me.UC_DatiAnag1.TxtProv.Text = DatiAnag.Prov
                Me.TextPIVA.Text = PIVA
                If Me.TextCFisc.Text = "" Then Me.TextCFisc.Text = PIVA
            Else
                Messaggio("Anagrafica non riconosciuta", "", True, False, False)
            End If
        End If
    End Sub

    Public Sub ImportAnagDaQRCode(sender As Object, e As EventArgs)
        If IsInsert = False Then
            Dim s As String = ""
            s = s & Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) & " " & Traduci("I dati anagrafici verranno ricoperti", GlobalLanguage.Corrente, True, True, False) & vbCrLf
            s = s & Traduci("Si vuole sovrascrivere ?", GlobalLanguage.Corrente, True, True, False)

            If Wpf_MessageBox(s, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then

            Else
                Exit Sub
            End If
        End If
        Dim PathFile As String = OpenDialog("", "Importa Anagrafica da File QR Code", GlobalFileType.IMG)
        ' An empty path means the file dialog was cancelled.
        If PathFile = "" Then Exit Sub
        Dim DatiAnag As Global_DatiAnag = LormeTo.Gea.GetDatiAnagFromQRCode(PathFile)
        ' An empty Naz is taken to mean the QR code gave no usable registry data.
        If DatiAnag.Naz = "" Then
            Messaggio("Anagrafica non riconosciuta", "", True, False, False)
        Else
            Me.UC_DatiAnag1.TxtRagSoc.Text = DatiAnag.RagSoc
            Me.UC_DatiAnag1.TxtRagSoc2.Text = DatiAnag.RagSoc2
            Me.UC_DatiAnag1.TxtIndi.Text = DatiAnag.Indi
            Me.UC_DatiAnag1.TxtIndi2.Text = DatiAnag.Indi2
            Me.UC_DatiAnag1.TxtCAP.Text = DatiAnag.Zip
            Me.UC_DatiAnag1.TxtCom.Text = DatiAnag.Com
            Me.UC_DatiAnag1.TxtProv.Text = DatiAnag.Prov
            Me.UC_DatiAnag1.SuperTextEmail.TextBase = DatiAnag.EMail
            Me.TextPIVA.Text = DatiAnag.Cell
            Me.TextCFisc.Text = DatiAnag.Telefono
            Me.TextCodMerc.Text = DatiAnag.Fax
            Me.TextEmailFattCli.TextBase = DatiAnag.EMail
        End If
    End Sub

    Public Sub InserisciCalendario()
        ' This reuses the button handler, so the same save-first rule applies.
        BtnExpCalendar_Click(Me, Nothing)
    End Sub

    Private Sub BtnExpCalendar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnExpCalendar.Click
        ' Unlike FPrint, the save here is called with False whatever IsInsert is. The calendar
        ' entry is made only if that save succeeds, and the wait cursor is shown while it runs.
        If FSave(False) = True Then
            Me.Cursor = Cursors.Wait
            Me.ClsObj.InserisciSuCalendario()
            Me.Cursor = Nothing
        End If
    End Sub

End Class
