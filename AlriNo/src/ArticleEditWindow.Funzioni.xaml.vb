' Event handlers and helpers for the article edit window, acting on the article held in ClsObj and
' on the window's controls. Actions that use stored data (pick list, valuation, CSV
' bill-of-materials import) first call FSave and stop if it returns False. This way they always
' work on the saved record. Image and technical-sheet actions resolve a file name from ClsObj,
' check that it exists, and then open, print or upload it. The remaining handlers print labels,
' build QR codes, open the statistics and tree dialogs, and send component pick lists to the
' vertical warehouse. Long operations set the wait cursor or dim the window and restore it at the
' end.
Imports System.Windows
Imports System.Windows.Controls
Imports GarroNor
Imports ClsB_Base.[Global]

Partial Public Class ArticleEditWindow
    Inherits System.Windows.Window

    Public Sub StampaListaPrelievo(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Saving first matters because the components are then reloaded from the stored record
        ' through LormeTo.Maga. If the save fails, nothing is printed.
        If FSave(IsInsert) = False Then Exit Sub  'SALVA RECORD

        Dim Coll As New Collection
        Call ClearCollection(Coll)

        Dim MCod As String = Conv(ClsObj.Codice, VariantType.String)

        Dim mmaga As New LormeTo.Maga(MCod)

        'aggiunge i componenti a coll
        For Each dbi As LormeTo.Maga_DistintaBase In mmaga.DistintaBases
            ' Each bill-of-materials entry becomes one document row. SetDefault is called before
            ' filling it, so every field not set here keeps its default value.
            Dim r As New LormeTo.Documenti_Riga
            r.SetDefault()
            r.Art = Conv(dbi.CodFiglio, VariantType.String)

            ' The component quantity goes in twice, as a Single and as a String. GEAQTA_SetQta
            ' returns the updated quantity, and that value replaces r.Qta.
            r.Qta = LormeTo.Gea.GEAQTA_SetQta(r.Qta, Conv(dbi.Qta, VariantType.Single), Conv(dbi.Qta, VariantType.String))
            Coll.Add(r)
        Next

        ' The report title combines the article code with the description read from the reloaded
        ' Maga. Both are converted to String, so an empty value still gives a valid title.
        Dim Titolo As String = "Lista Prelievo Componenti Cod. " & Conv(ClsObj.Codice, VariantType.String) & " - " & Conv(mmaga.Descri, VariantType.String)
        Dim ClsDoc As New LormeTo.Documenti()
        Call ClsDoc.StampaListaPrelievo(Titolo, Coll)

    End Sub

    Public Sub RicalcoloValorizzazione(ByVal sender As Object, ByVal e As System.EventArgs)
        RicalcolaValorizzazione()
    End Sub
    Public Sub RicalcolaValorizzazione()
        Dim Msg As String

        ' The prompt lists four valuation methods, and their numbers map one-to-one to the Select
        ' Case branches below.
        Msg = ClsB_Base.Global.Traduci("Tipo Valorizzazione", ClsB_Base.Global.GlobalLanguage.L_Base) & " :" & vbCrLf
        Msg &= "1 - " & ClsB_Base.Global.Traduci("Costo Corrente", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        Msg &= "2 - " & ClsB_Base.Global.Traduci("Costo Medio", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        Msg &= "3 - " & ClsB_Base.Global.Traduci("LIFO", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        Msg &= "4 - " & ClsB_Base.Global.Traduci("FIFO", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf

        Dim Titolo = ClsB_Base.Global.Traduci("Tipo Valorizzazione", ClsB_Base.Global.GlobalLanguage.L_Base)
        Dim d As String = ClsB_Base.GlobalF35.Wpf_InputBox(Msg, Titolo, "1")
        Dim Dmode As Integer = Conv(d, VariantType.Integer)
        ' The input is checked before saving. If the converted input is 0 (for example, the user
        ' types "0"), the method exits without saving or calculating anything.
        If Dmode = 0 Then Exit Sub

        ' Any other nonzero value saves the record. A number outside 1–4 matches no Case, so the
        ' final message shows only the stock and Prezzo stays 0.
        If FSave(False) = False Then Exit Sub  'SALVA RECORD

        Me.Cursor = System.Windows.Input.Cursors.Wait

        Dim mmaga = ClsObj
        ' The stock period starts the day after LormeTo.Gea.GBL_DATACH_MAGAZ and ends at a fixed
        ' far-future date. Only the first element of the returned array is shown.
        Dim Giacenza As Single = mmaga.GetGiacenza(LormeTo.Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), New Date(2100, 1, 1), "*", "")(0)

        Dim Msg2 As String = ""
        Msg2 &= "Giacenza : " & Conv(Giacenza, VariantType.String) & vbCrLf

        Dim AggRettifiche As Boolean = True
        Dim Prezzo As Double = 0
        Select Case Dmode
            Case 1
                ' All four branches use the same GetValore arguments, so they differ only in the
                ' valuation type. Only that type needs to change if the calculation is adjusted.
                Dim Val As Double = mmaga.GetValore(LormeTo.GEA_TipoValorizzazione.COSTOCORRENTE, LormeTo.Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), New Date(2100, 12, 31), "", "", 1, 0, LormeTo.Gea.ArrotondamentoPrezzi, Nothing, AggRettifiche)
                Prezzo = Val
                Msg2 &= "Val.Unit. Costo Corrente : " & Conv(Val, VariantType.String) & vbCrLf

            Case 2
                Dim Val As Double = mmaga.GetValore(LormeTo.GEA_TipoValorizzazione.COSTOMEDIO, LormeTo.Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), New Date(2100, 12, 31), "", "", 1, 0, LormeTo.Gea.ArrotondamentoPrezzi, Nothing, AggRettifiche)
                Prezzo = Val
                Msg2 &= "Val.Unit. Costo Medio : " & Conv(Val, VariantType.String) & vbCrLf

            Case 3
                Dim Val As Double = mmaga.GetValore(LormeTo.GEA_TipoValorizzazione.LIFO, LormeTo.Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), New Date(2100, 12, 31), "", "", 1, 0, LormeTo.Gea.ArrotondamentoPrezzi, Nothing, AggRettifiche)
                Prezzo = Val
                Msg2 &= "Val.Unit. LIFO : " & Conv(Val, VariantType.String) & vbCrLf

            Case 4
                Dim Val As Double = mmaga.GetValore(LormeTo.GEA_TipoValorizzazione.FIFO, LormeTo.Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), New Date(2100, 12, 31), "", "", 1, 0, LormeTo.Gea.ArrotondamentoPrezzi, Nothing, AggRettifiche)
                Prezzo = Val
                Msg2 &= "Val.Unit. FIFO : " & Conv(Val, VariantType.String) & vbCrLf

        End Select
        Messaggio(Msg2)

        ' A zero valuation leaves the cost field untouched. Otherwise Prezzo and TextCosto go to
        ' BindControl in ModeControlToVariant mode.
        If Prezzo <> 0 Then
            BindControl(ClsB_Base.Global.GlobalIOMode.ModeControlToVariant, Prezzo, TextCosto)
        End If
        Me.Cursor = Nothing

    End Sub


    Public Sub ImportaDistintaBase_DaCSV(ByVal sender As Object, ByVal e As System.EventArgs)
        If FSave(False) = False Then Exit Sub  'salva record

        ' The user first sees the required CSV layout. The header row is skipped, the separator is
        ' ';', and the columns are code, description, quantity, price and an optional supplier
        ' code in column H.
        Dim msg As String = ""
        msg &= ClsB_Base.Global.Traduci("Verranno importati i componenti", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        msg &= ClsB_Base.Global.Traduci("Il file CSV selezionato deve avere una riga di intestazione che sarà ignorata. Le colonne devono avere come separatore ';' e devono contenere", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        msg &= ClsB_Base.Global.Traduci("- Colonna A : Codice Componente ", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        msg &= ClsB_Base.Global.Traduci("- Colonna B : Descrizione Componente ", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        msg &= ClsB_Base.Global.Traduci("- Colonna C : Quantità ", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        msg &= ClsB_Base.Global.Traduci("- Colonna D : Prezzo ", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        msg &= ClsB_Base.Global.Traduci("- Colonna H : Codice Fornitore (opzionale)", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        ClsB_Base.Global.Messaggio(msg)

        Dim r As String = ClsB_Base.GlobForm.OpenDialog(ClsB_Base.Global.APPLICATION_DBPATH + "\DISTBASE.CSV", "Importa Distinta Base", ClsB_Base.Global.GlobalFileType.CSV)
        ' An empty path from the file dialog ends the import before the cursor changes.
        If r = "" Then Exit Sub

        Me.Cursor = System.Windows.Input.Cursors.Wait

        Dim r1 = TxtCod.Text
        ' The Maga instance is created with an empty code and only carries the import. The target
        ' article code comes from TxtCod.Text and is passed next to the file path.
        Dim mmaga As New LormeTo.Maga("", False, False)
        mmaga.ImportaDistintaBase_DaCSV(r, r1)

        Me.Cursor = Nothing


        ' The controls are reloaded so the imported components appear in the window.
        CaricaControlli()


    End Sub
    Public Sub Immagine_Mostra(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim NF As String = ClsObj.GetNomeFile_Immagini
        ' Only names starting with "HTTP:" or "HTTPS:" skip the existence check. Any other name is
        ' checked as a local file.
        If Mid(UCase(NF), 1, 5) <> "HTTP:" And Mid(UCase(NF), 1, 6) <> "HTTPS:" Then
            If ClsB_Base.IO.IOExist(NF) = False Then
                Messaggio(NF & " : " & ClsB_Base.Global.Traduci("File non trovato", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf & ClsB_Base.Global.Traduci(WMsgFileNotFound, ClsB_Base.Global.GlobalLanguage.L_Base))
                Exit Sub
            End If
        End If

        ExecuteWinCmd(NF)


    End Sub

    Public Sub Immagine_InviaWS(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim NF As String = ClsObj.GetNomeFile_Immagini
        ' Only a name starting with "HTTP:" skips the local existence check here. Any other name
        ' must exist on disk.
        If Mid(UCase(NF), 1, 5) <> "HTTP:" Then
            If ClsB_Base.IO.IOExist(NF) = False Then
                Messaggio(NF & " : " & ClsB_Base.Global.Traduci("File non trovato", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf & ClsB_Base.Global.Traduci(WMsgFileNotFound, ClsB_Base.Global.GlobalLanguage.L_Base))
                Exit Sub
            End If
        End If

        Try
            Dim NomeDB = ClsB_Base.DBFunct.WS_GetValueFromConnectionString("NOMEDB")
            ' The upload needs the NOMEDB value from the connection string, so the method stops
            ' early if it is empty.
            If NomeDB = "" Then
                ClsB_Base.Global.Messaggio("NOMEDB obbligatorio in ConnectionString")
                Exit Sub
            End If

            ' The test is case-insensitive and looks only at the last three characters. "foto.jpg"
            ' passes, while "foto.jpeg" is rejected.
            If Right(UCase(NF), 3) <> "JPG" Then
                ClsB_Base.Global.Messaggio("ATTENZIONE !! Il file deve essere in formato JPG per poter essere gestito da AlriNo Web")
                Exit Sub
            End If


            ' The remote name is the article code, a dot, and the extension returned for NF.
            ' Uploads for the same article therefore end up with the same name.
            Dim NomeFile As String = ClsObj.Codice & "." & ClsB_Base.IO.IOFileProperty_Extension(NF)

            Dim r = ClsB_Base.DBFunct.WS_UTL_UploadFile_AppDeskTop(NF, NomeFile, NomeDB)
            ' The success message appears only when the upload returns 0. Other return values
            ' produce no message, and exceptions are shown as "ERROR:" text.
            If r = 0 Then
                ClsB_Base.Global.Messaggio("File inviato a AlriNo Web")
            End If


        Catch ex As Exception
            ClsB_Base.Global.Messaggio("ERROR: " & ex.Message.ToString)

        End Try

    End Sub

    Public Sub SchedaTecnica_Mostra(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim NF As String = ClsObj.GetNomeFile_SchedaTecnica
        If ClsB_Base.IO.IOExist(NF) = False Then
            Messaggio(NF & " : " & ClsB_Base.Global.Traduci("File non trovato", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf & ClsB_Base.Global.Traduci(WMsgFileNotFound, ClsB_Base.Global.GlobalLanguage.L_Base))
            Exit Sub
        End If

        ExecuteWinCmd(NF)
    End Sub
    Public Sub SchedaTecnica_stampa(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim NF As String = ClsObj.GetNomeFile_SchedaTecnica
            If ClsB_Base.IO.IOExist(NF) = False Then
                Messaggio(NF & " : " & ClsB_Base.Global.Traduci("File non trovato", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf & ClsB_Base.Global.Traduci(WMsgFileNotFound, ClsB_Base.Global.GlobalLanguage.L_Base))
                Exit Sub
            End If
            StampaDocumenti_SuStampantePredefinita(NF)


        Catch ex As Exception
            ' If printing on the default printer throws, the sheet is opened with the shell
            ' instead. That path checks for the file again before opening it.
            SchedaTecnica_Mostra(Me, Nothing)

        End Try


    End Sub
    Public Sub SchedaTecnica_InviaWS(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim NF As String = ClsObj.GetNomeFile_SchedaTecnica
        If ClsB_Base.IO.IOExist(NF) = False Then
            Messaggio(NF & " : " & ClsB_Base.Global.Traduci("File non trovato", ClsB_Base.Global.GlobalLanguage.L_Base))
            Exit Sub
        End If

        Try
            Dim NomeDB = ClsB_Base.DBFunct.WS_GetValueFromConnectionString("NOMEDB")
            If NomeDB = "" Then
                ClsB_Base.Global.Messaggio("NOMEDB obbligatorio in ConnectionString")
                Exit Sub
            End If

            ' This follows the same rules as the image upload, but the file must end in PDF
            ' (ignoring case).
            If Right(UCase(NF), 3) <> "PDF" Then
                ClsB_Base.Global.Messaggio("ATTENZIONE !! Il file deve essere in formato PDF per poter essere gestito da AlriNo Web")
                Exit Sub
            End If


            Dim NomeFile As String = ClsObj.Codice & "." & ClsB_Base.IO.IOFileProperty_Extension(NF)

            Dim r = ClsB_Base.DBFunct.WS_UTL_UploadFile_AppDeskTop(NF, NomeFile, NomeDB)
            If r = 0 Then
                ClsB_Base.Global.Messaggio("File inviato a AlriNo Web")
            End If


        Catch ex As Exception
            ClsB_Base.Global.Messaggio("ERROR: " & ex.Message.ToString)

        End Try


    End Sub

    Public Sub QRCode_CreaImage(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The sale price text is converted to Double and passed when the QR file is created. The
        ' file is opened only if it exists afterwards.
        Dim NF As String = ClsObj.QRCode_CreaFileNote(conv(UC_PrezzoVendita.TxtImporto.Text, vbDouble))
        If ClsB_Base.IO.IOExist(NF) Then ExecuteWinCmd(NF)
    End Sub
    Public Sub QRCode_Leggi(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim t As String = ClsB_Base.Reflection.QrCode_LeggiFile(ClsObj.QRCode_GetFileName)
        ' An empty decode result shows nothing. Any other text is displayed in a message box.
        If t <> "" Then
            ClsB_Base.GlobalF35.Wpf_MessageBox(t, "QR Code")
        End If


    End Sub

    Public Sub NewStampaEtic(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cursor = System.Windows.Input.Cursors.Wait

        Dim mmaga As New LormeTo.Maga(ClsObj.Codice)

        Dim Coll As New Collection
        ' The label printer gets one semicolon-separated entry per label. With code A100 and price
        ' 12,50 the entry is "A100;12,50;0;".
        Coll.Add(conv(TxtCod.Text, VariantType.String) & ";" & conv(UC_PrezzoVendita.TxtImporto.Text, VariantType.String) & ";0;")
        mmaga.StampaEtichette("", Coll, False, "", True)

        Me.Cursor = Nothing
    End Sub

    Private Sub BtnInfo_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnInfo.Click
        Statistiche()

    End Sub

    Public Sub AssociaCodArtClFor()
        Dim newOwner = New AlternativeCodesWindow("", Me.TxtCod.Text)
        newOwner.Owner = Me
        newOwner.ShowDialog()
    End Sub

    Public Sub VisuaStatistiche(ByVal sender As Object, ByVal e As System.EventArgs)
        Statistiche()
    End Sub
    Public Sub Statistiche()
        ' Statistics need a saved article code, so they are refused while a new record is being
        ' inserted.
        If IsInsert Then
            Messaggio("Statistiche non disponibili")
            Exit Sub
        End If

        ' The window is dimmed while the modal statistics dialog is open. It is set back to full
        ' opacity whatever the dialog returns.
        Me.Opacity = 0.5
        Dim Stat As New GarroNor.MAGASTAT(ClsObj.Codice)
        Stat.Owner = Me
        If Stat.ShowDialog Then

        Else

        End If
        Me.Opacity = 1
    End Sub

    Private Sub CheckCALCOLAPREZZOV_DAVALORE_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckCALCOLAPREZZOV_DAVALORE.Checked
        Pannelli_CALCOLAPREZZOV_DAVALORE(True)

    End Sub

    Private Sub CheckCALCOLAPREZZOV_DAVALORE_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckCALCOLAPREZZOV_DAVALORE.Unchecked
        Pannelli_CALCOLAPREZZOV_DAVALORE(False)
    End Sub
    Public Sub Pannelli_CALCOLAPREZZOV_DAVALORE(ByVal DaValore As Boolean)
        ' The value-based price panel and the two price controls are mutually exclusive: enabling
        ' one side disables the other.
        Dim b As Boolean = Not DaValore
        PanelCALCOLAPREZZOV_DAVALORE.IsEnabled = DaValore
        UC_PrezzoVendita.IsEnabled = b
        UC_PrezzoAcquisto.IsEnabled = b
    End Sub

    Private Sub BtnCaricaTreeViewDB_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCaricaTreeViewDB.Click
        Opacity = 0.5
        Cursor = System.Windows.Input.Cursors.Wait
        ' DoEvents lets the dimming and wait cursor repaint before the modal tree dialog blocks
        ' the window.
        ClsB_Base.Form.DoEvents()

        Dim newOwner As New BomTreeWindow
        newOwner.Codice = Me.ClsObj.Codice
        newOwner.Owner = Me
        If newOwner.ShowDialog.GetValueOrDefault Then

        Else

        End If
        Opacity = 1
        Cursor = Nothing


    End Sub

    Private Sub MouseEnter_TreeViewItem(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ClsB_Base.GlobalF35.Wpf_MouseEnter_TreeViewItem(sender)
    End Sub
    Private Sub MouseLeave_TreeViewItem(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ClsB_Base.GlobalF35.Wpf_MouseLeave_TreeViewItem(sender)

    End Sub

    Private Sub ChkNoMovMag_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkNoMovMag.Checked
        ChkNoMovMag_CheckedChanged()
    End Sub
    Private Sub ChkNoMovMag_UnChecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkNoMovMag.Unchecked
        ChkNoMovMag_CheckedChanged()
    End Sub
    Private Sub ChkNoMovMag_CheckedChanged()
        If ChkNoMovMag.IsChecked.GetValueOrDefault = True Then
            ' Hidden keeps the panel's layout space (unlike Collapsed), so the surrounding
            ' controls do not move when the checkbox changes.
            PanelMovim2.Visibility = Visibility.Hidden
        Else
            PanelMovim2.Visibility = Visibility.Visible
        End If

    End Sub

    Private Sub ComboBoxUnMis_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxUnMis.SelectionChanged
        Dim d As String = ClsB_Base.Form.GetComboBox_Value(ComboBoxUnMis)
        ' The unit of measure selected in the combo box is shown in the per-package label, for
        ' example "PZ x Confez.".
        LabelQtaUMXConfez.Text = d & " x Confez."
    End Sub

    Private Sub EsportaMagazVerticale(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim QtaEstrazione As Single = 1

        ' The default description includes the build quantity in brackets. The user can edit that
        ' number to produce more than one assembly.
        Dim Msg As String = "Assembl.Cod:" & Conv(ClsObj.Codice, vbString) & " Rif.Ord.:_ Qta:[" & Conv(QtaEstrazione, vbString) & "]"
        Msg = Conv(ClsB_Base.GlobalF35.Wpf_InputBox(ClsB_Base.Global.Traduci("Descrizione Prelievo" & vbCrLf & "(cambiare la quantità tra [] per produrne più di 1 pezzo)", ClsB_Base.Global.GlobalLanguage.L_Base), "Prelievo da Magazzino verticale", Msg), vbString)
        If Msg = "" Then Exit Sub

        ' Only the text between "Qta:[" and the first "]" is used. If "Qta:[" is at position 40
        ' and "]" at 46, Mid takes 1 character from position 45, for example "3". If "]" appears
        ' before "Qta:[", the quantity stays 1.
        Dim p1 As Integer = InStr(Msg, "Qta:[")
        Dim p2 As Integer = InStr(Msg, "]")
        If p1 > 0 And p2 > 0 Then
            If p2 > p1 Then
                Dim Qta As String = Conv(Mid(Msg, p1 + 5, p2 - p1 - 5), vbString)
                If Qta <> "" Then QtaEstrazione = Conv(Qta, vbSingle)
            End If
        End If

        Dim s1 As String = ""
        s1 &= ClsB_Base.Global.Traduci("Sta per essere creato il file per eseguire il Prelievo dei componenti dal Magazzino Verticale degli Articoli per assemblare ", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        s1 &= "N." & QtaEstrazione & " - " & ClsObj.Descri & vbCrLf & vbCrLf
        s1 &= ClsB_Base.Global.Traduci("Si vuole procedere ?", ClsB_Base.Global.GlobalLanguage.L_Base) & vbCrLf
        ' The default button is No, so confirming with Enter cancels the export.
        If ClsB_Base.GlobalF35.Wpf_MessageBox(s1, Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub

        Me.Cursor = System.Windows.Input.Cursors.Wait
        ClsB_Base.Form.DoEvents()

        Dim Errore As Boolean = True
        Dim Id1 As Long = 0
        Dim Id2 As Long = 0

        Dim mMagazzinoVerticale As New LormeTo.MagazzinoVerticale
        ' A TipoEstrazione of "X" means the vertical warehouse cannot be used. Its error message
        ' is shown and no rows are added.
        If mMagazzinoVerticale.TipoEstrazione = "X" Then
            Messaggio(mMagazzinoVerticale.MsgErrore_TipoEstrazione)
        Else

            Dim TxCaricoScarico As String = ""
            For Each row As System.Data.DataRowView In UC_ListWiewDistintaBase.ListView1.Items
                ClsB_Base.Form.DoEvents()

                'LEGGE LA DB
                Dim MCodFiglio As String = Conv(row.Item("MA_CODFIGLIO"), vbString)
                ' Each component quantity is multiplied by the build quantity. For example, MA_QTA
                ' 2.5 with QtaEstrazione 3 gives 7.5. Rows whose result is not positive are
                ' skipped.
                Dim MQta As Single = Conv(Conv(row.Item("MA_QTA"), vbSingle) * QtaEstrazione, vbSingle)
                Dim QtaStr As String = CStr(MQta)
                If Conv(MQta, vbSingle) > 0 Then
                    Dim Cli As String = Conv(MCodFiglio, vbString)
                    Dim vgQ As New LormeTo.GEA_Quantita
                    vgQ = LormeTo.Gea.GEAQTA_SetQta(vgQ, Conv(MQta, vbSingle), Conv(QtaStr, vbString))

                    Id1 = mMagazzinoVerticale.AggiungiRiga_CaricoScarico("P", Cli, vgQ)
                End If
            Next
            ' All accumulated rows are sent as one list of type "PP", using the user's description
            ' text. This happens once, after the loop over the bill-of-materials rows.
            Id2 = mMagazzinoVerticale.InserisciLista_CarichiScarichi("PP", Msg)


            ' A non-empty error text from the list insertion decides between the error report and
            ' the success message.
            If mMagazzinoVerticale.InserisciLista_CarichiScarichi_MsgErr <> "" Then
                Messaggio("Errori su Export a Magazzino Verticale" & vbCrLf & mMagazzinoVerticale.InserisciLista_CarichiScarichi_MsgErr)
            Else
                Messaggio("Operazione eseguita correttamente")
            End If
        End If

        Me.Cursor = Nothing


    End Sub

End Class
