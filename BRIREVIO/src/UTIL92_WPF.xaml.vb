' Window that lets an administrator delete, from one chosen group of tables at a time, all records
' dated up to a chosen day. The load handler fills the table selector and subscribes to the menu
' bar's FGo event, so the menu bar and the confirm button both reach FGo. FGo checks the admin
' flag and an authorization code, then shows the warning built by NoteChiusura and, on Yes, calls
' Chiusura. Chiusura maps the selected label to header and detail tables with their WHERE clauses
' and counts the matching rows. It then asks a second confirmation showing those counts, and
' deletes details before headers. NoteChiusura is rerun whenever the table or the date changes, so
' the legend label stays current.
Imports ClsB_Base

Partial Public Class RemoveOldRecordsWindow

    Public Sub New()
        InitializeComponent()
        Me.UC_MenuBar.Loading_HideControls()
    End Sub

    Private Sub UTIL92_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Rimozione Registrazioni Anni Precedenti", True, True)


        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)
        Me.UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' Subscribing here routes the menu bar's go action to the same FGo used by the confirm
        ' button.
        AddHandler Me.UC_MenuBar.FGo, AddressOf FGo


        Me.ComboBoxTipoEstr.Items.Clear()
        ' The blank first entry is selected by default and matches no case in Chiusura, which then
        ' refuses with a message, so nothing is deleted until a table is picked.
        Me.ComboBoxTipoEstr.Items.Add("")
        ' Each label goes through Traduci with the same arguments as the Case labels in Chiusura;
        ' the two lists must stay identical or the selection falls to Case Else.
        Me.ComboBoxTipoEstr.Items.Add(Traduci("Ordini", GlobalLanguage.Corrente, True, True, False))
        Me.ComboBoxTipoEstr.Items.Add(Traduci("DDT", GlobalLanguage.Corrente, True, True, False))
        Me.ComboBoxTipoEstr.Items.Add(Traduci("Fatture", GlobalLanguage.Corrente, True, True, False))
        Me.ComboBoxTipoEstr.Items.Add(Traduci("Fatture e DDT Passivi", GlobalLanguage.Corrente, True, True, False))
        Me.ComboBoxTipoEstr.Items.Add(Traduci("Incassi e Pagamenti", GlobalLanguage.Corrente, True, True, False))
        Me.ComboBoxTipoEstr.Items.Add(Traduci("Mov.Contabilità", GlobalLanguage.Corrente, True, True, False))
        Me.ComboBoxTipoEstr.Items.Add(Traduci("Mov.Magazzino", GlobalLanguage.Corrente, True, True, False))
        Me.ComboBoxTipoEstr.SelectedIndex = 0

        ' Fills the legend for the initial blank selection and the current date.
        NoteChiusura()

        ' Non-admins are only warned here; the window stays open, and FGo repeats the check before
        ' anything can run.
        If (GBLUSER_ADMIN = False) Then
            Messaggio("Operazione consentita solo agli amministratori", "", True, False, False)
        End If

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            Me.ComboBoxTipoEstr.ToolTip = Traduci("Indicare la tabella che sulla quale si desidera rimuovere le registrazioni", GlobalLanguage.Corrente, True, True, False)
            Me.PanelPeriodo.ToolTip = Traduci("Tutti i documenti con data precedente a quella indicata saranno rimossi", GlobalLanguage.Corrente, True, True, False)
        End If

    End Sub

    Private Sub DateTimeDelete_DateChanged(DateValue As Date) Handles DateTimeDelete.DateChanged

        ' Rebuilds the legend so it names the new cutoff date.
        NoteChiusura()

    End Sub

    Private Sub ComboBoxTipoEstr_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged
        DoEvents()

        ' Rebuilds the legend so it names the newly selected table group.
        NoteChiusura()

    End Sub

    Private Sub BtnConfirm_Chiusura_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnConfirm_Chiusura.Click

        FGo()

    End Sub
    ''' <summary>
    ''' Entry point shared by the confirm button and the menu bar. Chiusura is reached only after
    ''' three gates pass in order: the admin flag, the authorization code typed in the input box,
    ''' and a Yes on the confirmation dialog.
    ''' </summary>
    Public Sub FGo()
        Dim As_String As String

        If (GBLUSER_ADMIN = False) Then
            Messaggio("Operazione consentita solo agli amministratori", "", True, False, False)
            Exit Sub
        End If

        ' controllo password 
        If Wpf_InputBox("Inserire codice di autorizzazione", "", "", False) <> "RIRT68" Then
            ' Any input other than the expected code, including an empty one, stops here before
            ' any table is touched.
            As_String = Traduci("Codice autorizzazione non valido. Richiederlo al servizio di assistenza", GlobalLanguage.Corrente, True, True, False)
            Messaggio(As_String, "", True, False, False)
            Me.Cursor = Nothing
            Exit Sub
        End If

        As_String = ""
        ' Predispongo il messaggio con la spiegazione

        As_String = NoteChiusura()

        ' Appends the question to the same warning text shown in the legend, so the dialog repeats
        ' what the label says.
        As_String = As_String & Traduci("Si vuole procedere ?", GlobalLanguage.Corrente, True, True, False) & vbCrLf


        ' On Yes, Chiusura runs, and it asks its own second confirmation with row counts before
        ' deleting anything.
        If Wpf_MessageBox(As_String, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, CType(System.Windows.Forms.MessageBoxDefaultButton.Button2, System.Windows.MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes Then
            Chiusura()
        End If

    End Sub

    ''' <summary>
    ''' Builds the warning text from the current combo selection and date, writes it into
    ''' LabelLegenda as a side effect and returns it so FGo can reuse it in the dialog. With the
    ''' blank item selected, the table name in the text is empty.
    ''' </summary>
    Public Function NoteChiusura() As String
        Dim As_String As String

        As_String = ""


        As_String = ""
        As_String = As_String & Traduci("Questa operazione esegue la rimozione dei documenti presenti sulla tabella " + Conv(Me.ComboBoxTipoEstr.SelectedItem, VariantType.String, "") + " con data precedente al " + Conv(Me.DateTimeDelete.DateValue.Date, VariantType.String, ""), GlobalLanguage.Corrente, True, True, False) & vbCrLf
        As_String = As_String & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", GlobalLanguage.Corrente, True, True, False) & vbCrLf
        As_String = As_String & vbCrLf

        As_String = As_String & Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) & vbCrLf
        As_String = As_String & Traduci("- Confermando questa operazione tutti i movimenti saranno eliminati senza possibilità di recupero se non quello del ripristino dell'intero database. ", GlobalLanguage.Corrente, True, True, False) & vbCrLf
        As_String = As_String & Traduci("- Per motivi di sicurezza questa operazione può essere eseguita per una sola tabella per volta.", GlobalLanguage.Corrente, True, True, False) & vbCrLf
        As_String = As_String & Traduci("- Per procedere si deve essere a conoscenza di una password di sicurezza che deve essere richiesta al servizio di Assistenza.", GlobalLanguage.Corrente, True, True, False) & vbCrLf
        As_String = As_String & Traduci("- Se si usa un database Access al termine delle operazioni è consigliato eseguire la funzione di 'Recupera e Compatta'", GlobalLanguage.Corrente, True, True, False) & vbCrLf

        Me.LabelLegenda.Text = As_String

        Return As_String
    End Function

    ''' <summary>
    ''' Performs the deletion for the selected group in a fixed order: resolve tables and filters,
    ''' count details, count headers, confirm, delete details, then delete headers. A failed detail
    ''' count exits before any data changes.
    ''' </summary>
    Public Sub Chiusura()

        Dim StringWhereRelDett As String
        Dim StringWhereRelTest As String
        Dim StringaSQL As String
        Dim DateStringSQL As String
        Dim Fl_Errore As Long
        Dim tableDetail As String
        Dim whereTDetail As String
        Dim tableTestate As String
        Dim whereTestate As String
        Dim QtaDet As Integer
        Dim QtaTest As Integer
        Dim DateElab As Date
        Dim Stringa As String

        DateElab = Me.DateTimeDelete.DateValue
        DateElab = DateElab.Date
        ' The cutoff is the chosen day at 23:00, compared with <=. For example, choosing 15 March
        ' gives 15 March 23:00, so records of 15 March up to that hour are removed along with all
        ' earlier ones.
        DateStringSQL = CSQL(Conv(DateElab.AddHours(23), VariantType.Date, ""), ConvSQL.DataOra, False)

        tableDetail = ""
        whereTDetail = ""
        QtaDet = 0
        tableTestate = ""
        whereTestate = ""
        QtaTest = 0

        Stringa = CStr(Conv(Me.ComboBoxTipoEstr.SelectedItem, VariantType.String, ""))

        ' Case labels are translated at run time with the same Traduci call used to fill the
        ' combo, so the match holds in whatever language is current.
        Select Case Stringa
            Case Traduci("Ordini", GlobalLanguage.Corrente, True, True, False)
                tableDetail = "OR_DETTAGLIO"
                ' Details are selected through their header numbers, so they are matched by the
                ' header's date rather than by a date of their own.
                whereTDetail = " WHERE DO_NUMERO IN (SELECT TO_NUMERO FROM OR_TESTATA WHERE TO_DATAORD <= " & DateStringSQL & ")"
                tableTestate = "OR_TESTATA"
                whereTestate = " WHERE TO_DATAORD <= " & DateStringSQL
            Case Traduci("DDT", GlobalLanguage.Corrente, True, True, False)
                tableDetail = "BO_DETTAGLIO"
                whereTDetail = " WHERE DB_NUMERO IN (SELECT TB_NUMERO FROM BO_TESTATA WHERE TB_DATABOL_ES <= " & DateStringSQL & ")"
                tableTestate = "BO_TESTATA"
                whereTestate = " WHERE TB_DATABOL_ES <= " & DateStringSQL
            Case Traduci("Fatture", GlobalLanguage.Corrente, True, True, False)
                tableDetail = "FA_DFAT"
                whereTDetail = " WHERE DF_NUMERO IN (SELECT TF_NUMERO FROM FA_TFAT WHERE TF_DATAFAT_ES <= " & DateStringSQL & ")"
                tableTestate = "FA_TFAT"
                whereTestate = " WHERE TF_DATAFAT_ES <= " & DateStringSQL
            Case Traduci("Fatture e DDT Passivi", GlobalLanguage.Corrente, True, True, False)
                tableDetail = "FF_DFAT"
                whereTDetail = " WHERE DF_NUMERO IN (SELECT TF_NUMERO FROM FF_TFAT WHERE TF_DATAFAT_ES <= " & DateStringSQL & ")"
                tableTestate = "FF_TFAT"
                whereTestate = " WHERE TF_DATAFAT_ES <= " & DateStringSQL
            Case Traduci("Incassi e Pagamenti", GlobalLanguage.Corrente, True, True, False)
                ' This group has a single table; whereTDetail stays empty, so the detail count and
                ' the detail delete are both skipped.
                tableTestate = "SC_SCADENZIARIO"
                whereTestate = " WHERE SC_DATASCAD <= " & DateStringSQL
            Case Traduci("Mov.Contabilità", GlobalLanguage.Corrente, True, True, False)
                tableDetail = "MC_DMOV"
                ' Here details are filtered by their own registration date column instead of
                ' through the header table.
                whereTDetail = " WHERE DM_DATAREG <= " & DateStringSQL
                tableTestate = "MC_TMOV"
                whereTestate = " WHERE TM_DATAREG <= " & DateStringSQL
            Case Traduci("Mov.Magazzino", GlobalLanguage.Corrente, True, True, False)
                tableDetail = "MM_MOV"
                whereTDetail = " WHERE MM_DATAMOV <= " & DateStringSQL
                tableTestate = "MM_TMOV"
                whereTestate = " WHERE TM_DATAMOV <= " & DateStringSQL
            Case Else
                ' Reached for the blank item or any label not listed above; the wait cursor has
                ' not been set yet, so there is nothing to reset.
                Messaggio("Operazione non consentita", "", True, False, False)
                Exit Sub
        End Select


        ' Every later exit path resets the cursor to Nothing.
        Me.Cursor = System.Windows.Input.Cursors.Wait

        If whereTDetail <> "" Then
            ' A failed detail count stops the operation, so the headers are not deleted while their
            ' details remain. A table with count 0 is never deleted.
            Try
                StringaSQL = "SELECT COUNT(*) AS TOTROWS FROM " & tableDetail & " " & whereTDetail
                Dim dbTrigger As New DBReader(Nothing, Nothing, StringaSQL, False, Nothing, True)

                If dbTrigger.Read Then
                    ' COUNT(*) is read as text and converted, so QtaDet holds the number of detail
                    ' rows matching the filter.
                    QtaDet = CInt(Conv(dbTrigger.FieldValue("TOTROWS"), VariantType.String, ""))
                Else
                    dbTrigger.Close()
                    ' Returning no row is treated as a failure, so the Catch below reports the
                    ' query and stops.
                    Throw New Exception(StringaSQL)
                End If
                dbTrigger.Close()
                dbTrigger = Nothing


            Catch ex As Exception
                Messaggio("Non Eseguito comando " & StringaSQL, "", True, False, False)
                Me.Cursor = Nothing
                Exit Sub
            End Try
        End If

        If whereTestate <> "" Then
            ' Unlike the detail count, a failure here is swallowed. QtaTest stays 0, so the header
            ' delete below is skipped while the detail delete may still run.
            Try
                StringaSQL = "SELECT COUNT(*) AS TOTROWS FROM " & tableTestate & " " & whereTestate
                Dim dbTrigger As New DBReader(Nothing, Nothing, StringaSQL, False, Nothing, True)

                If dbTrigger.Read Then
                    QtaTest = CInt(Conv(dbTrigger.FieldValue("TOTROWS"), VariantType.String, ""))
                End If
                dbTrigger.Close()
                dbTrigger = Nothing

            Catch ex As Exception
            End Try
        End If

        StringaSQL = ""

        StringaSQL = "Stanno per essere eliminate :" & vbCrLf
        StringaSQL = StringaSQL & vbCrLf
        ' The header line is always shown, even with a count of 0; the detail lines appear only
        ' when QtaDet is above zero.
        StringaSQL = StringaSQL & QtaTest & " registrazioni dalla tabella " & tableTestate & vbCrLf
        StringaSQL = StringaSQL & "    -> " & whereTestate & vbCrLf

        If QtaDet > 0 Then
            StringaSQL = StringaSQL & vbCrLf
            StringaSQL = StringaSQL & QtaDet & " registrazioni dalla tabella " & tableDetail & vbCrLf
            StringaSQL = StringaSQL & "    -> " & whereTDetail & vbCrLf

        End If

        StringaSQL = StringaSQL & vbCrLf
        StringaSQL = StringaSQL & Traduci("Si vuole procedere ?", GlobalLanguage.Corrente, True, True, False) & vbCrLf

        If Wpf_MessageBox(StringaSQL, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, CType(System.Windows.Forms.MessageBoxDefaultButton.Button2, System.Windows.MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes Then
            ' Details go first. For Ordini, DDT and the invoice groups, the detail filter reads
            ' the header table, so deleting headers first would leave those details unmatched.
            If QtaDet > 0 Then
                StringWhereRelDett = "DELETE FROM " & tableDetail & " " & whereTDetail
                Fl_Errore = CLng(ExecuteSQL(StringWhereRelDett, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", True, False))
                ' A nonzero result from ExecuteSQL is treated as failure and stops before the
                ' headers are touched.
                If Fl_Errore <> 0 Then
                    Messaggio("Non Eseguito comando " & StringWhereRelDett, "", True, False, False)
                    Me.Cursor = Nothing
                    Exit Sub
                End If
            End If

            If QtaTest > 0 Then
                StringWhereRelTest = "DELETE FROM " & tableTestate & " " & whereTestate
                Fl_Errore = CLng(ExecuteSQL(StringWhereRelTest, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", True, False))
                ' Details already deleted are not restored if this delete fails; the message is
                ' the only signal.
                If Fl_Errore <> 0 Then
                    Messaggio("Non Eseguito comando " & StringWhereRelTest, "", True, False, False)
                End If
            End If

        End If


        Me.Cursor = Nothing

    End Sub
End Class
