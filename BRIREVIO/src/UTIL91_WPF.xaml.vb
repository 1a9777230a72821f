' Imports records from CSV or XML files chosen by the user into eight areas: contacts, articles,
' chart of accounts, orders, transport documents, invoices, supplier invoices and stock movements.
' For one configured company it can also poll a folder without end for stock movement CSV files.
' Loading sets up the file pickers, the notes label and, for that company, an extra menu. The
' confirm button and the menu bar's go event both call RunImport. RunImport walks the pickers in a
' fixed order, sends each file to its own business class with its own counter label, and ends with
' a summary of the counts.
Imports System.ServiceModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports AppGea

Public Class ImportDataWindow

    ''' <summary>
    ''' Menu bar controls are hidden here, before Loaded runs. The Loaded handler then configures
    ''' the bar with SetControl and attaches its go event.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione finestre.
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()
    End Sub

    ''' <summary>
    ''' Sets up the window in this order: title, menu bar and its go event, the eight file pickers,
    ''' the notes text, then the extra menu. CreaBarraMenu runs last so it can add to a bar that
    ''' SetControl has already configured.
    ''' </summary>
    Private Sub UTIL91_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Importa Dati", True)

        GeaForm.VerificaCodiceIdentificazione(False)

        ' menubar
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar._Nulla, Nothing, "")
        ' Pressing go on the menu bar runs the same RunImport as the confirm button, so the two
        ' entry points always behave the same way.
        AddHandler Me.UC_MenuBar.FGo, AddressOf RunImport

        ' Every picker is set up for CSV selection. RunImport still accepts a .xml path because it
        ' decides the format from the path's extension, not from this setting.
        SuperTextFileAnag.SetControl(UCWPF_SuperText.TypeOfText.SelezionaFileCSV,
                                     "Selezionare File Anagrafiche (CSV o XML)",
                                     [Global].GlobalFileType.CSV, Nothing)

        SuperTextFileMaga.SetControl(UCWPF_SuperText.TypeOfText.SelezionaFileCSV,
                                     "Selezionare File Articoli (CSV o XML)",
                                     [Global].GlobalFileType.CSV, Nothing)

        SuperTextFilePianoConti.SetControl(UCWPF_SuperText.TypeOfText.SelezionaFileCSV,
                                           "Selezionare File Piano Dei Conti (CSV o XML)",
                                           [Global].GlobalFileType.CSV, Nothing)

        SuperTextFileOrdini.SetControl(UCWPF_SuperText.TypeOfText.SelezionaFileCSV,
                                       "Selezionare File Ordini (CSV o XML)",
                                       [Global].GlobalFileType.CSV, Nothing)

        SuperTextFileDDT.SetControl(UCWPF_SuperText.TypeOfText.SelezionaFileCSV,
                                    "Selezionare File Documenti di Trasporto (CSV o XML)",
                                    [Global].GlobalFileType.CSV, Nothing)

        SuperTextFileFatture.SetControl(UCWPF_SuperText.TypeOfText.SelezionaFileCSV,
                                        "Selezionare File Fatture (CSV o XML)",
                                        [Global].GlobalFileType.CSV, Nothing)

        SuperTextFileFattForn.SetControl(UCWPF_SuperText.TypeOfText.SelezionaFileCSV,
                                         "Selezionare File Fatture e DDT Passivi (CSV o XML)",
                                         [Global].GlobalFileType.CSV, Nothing)

        SuperTextFileMovMag.SetControl(UCWPF_SuperText.TypeOfText.SelezionaFileCSV,
                                       "Selezionare File Movimenti di Magazzino (CSV o XML)",
                                       [Global].GlobalFileType.CSV, Nothing)

        Dim TmpString As String

        ' The notes tell the user to format CSV files to the specification and to produce XML with
        ' the list view's XML export. They also point to the log file for records that were
        ' discarded.
        TmpString = ""
        TmpString += "NOTE IMPORTANTI" & vbCrLf
        TmpString += "Per importare da un altro software occorre predisporre un file CSV formattato secondo le specifiche richieste. Fare click sul pulsante di Help ('?') per maggiori dettagli sulla struttura del file di importazione." & vbCrLf
        TmpString += "Per importare correttamente da un altro database di " & [Global].APPLICATION_NAME & ", aprire la funzione di elenco dell'oggetto da importare, quindi selezionare 'Esporta XML' sulla barra comandi." & vbCrLf
        TmpString += "Consultando il file di log è possibile avere maggiori informazioni su eventuali registrazioni scartate." & vbCrLf
        LabelNote.Text = TmpString
        LabelNote.FontWeight = FontWeights.Bold

        ' The match is case-insensitive, because the company name is upper-cased before InStr
        ' searches it. For that company the stock movement picker is pre-filled with a file name
        ' built from today's date, so a plain confirm imports that day's file.
        If InStr(UCase([Global].COMPANY_NAME), "SELNETIA") > 0 Then
            SuperTextFileMovMag.TextBase = "\\SERVER\BravoProdOut\Produzione_" + [Global].ConvD_AAMMGG(Now) + "_000000.csv"
        End If

        CreaBarraMenu()

    End Sub

    ''' <summary>
    ''' Adds a menu with one entry that starts folder polling. The same case-insensitive
    ''' company-name test used in Loaded decides whether it is added; for any other company the bar
    ''' stays unchanged.
    ''' </summary>
    Public Sub CreaBarraMenu()

        ' Industria 4.0
        If InStr(UCase([Global].COMPANY_NAME), "SELNETIA") > 0 Then
            Dim nuovoMenu As MenuItem = GlobalF35.Wpf_SetMenuItem("Industria 4.0", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
            nuovoMenu.Items.Add(
                GlobalF35.Wpf_SetMenuItem("Importa Produzione", Sub() ImportaProduzioneSelnetia(), "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            UC_MenuBar.AddMenu(nuovoMenu)
        End If

    End Sub

    ''' <summary>
    ''' Polls a folder for stock movement CSV files until the application is closed. Each file is
    ''' imported and then moved to a Backup subfolder under a time-stamped name. The only way out of
    ''' the loop is a file that cannot be moved.
    ''' </summary>
    Public Sub ImportaProduzioneSelnetia()

        Dim params As String
        Dim dbPath As String
        Dim filePath As String
        Dim item As String
        Dim fileList() As String
        Dim newFileName As String
        Dim FileOutDir As String

        ' An empty answer cancels before any message is shown or the cursor changes.
        params = GlobalF35.Wpf_InputBox("Nome Cartella Bravo", "", "\\SERVER\BravoProdOut", False)
        If params = "" Then Exit Sub
        [Global].Messaggio("Questa funzione cercherà la presenza di files nella cartella " & params & vbCrLf &
                           "Se trovati li elaborerà e li sposterà in " & params & "\Backup" & vbCrLf &
                           "Per terminare questa funzione occorre chiudere l'applicazione", "", True, False, False)

        ' The wait cursor is reset only on the failed-move exit. While polling continues, it stays
        ' as the wait cursor.
        Me.Cursor = Cursors.Wait

        dbPath = params

        ' The Backup folder sits inside the polled folder. This function does not create it, so
        ' the move depends on it already existing.
        FileOutDir = dbPath + "\Backup"

        LabelCounterMovMag.Text = ""
        LabelCounterMovMag.Foreground = Brushes.Red

        ' The loop has no exit condition. Each pass lists the folder, handles every CSV file in
        ' it, and then waits before the next pass.
        Do
            ' DoEvents at the start of each pass, and again before each file, lets pending window
            ' work run, because this loop holds the calling thread.
            DoEvents()
            Try
                fileList = Nothing
                fileList = IOGetFileList(dbPath, "")
                filePath = ""
                ' An empty listing ends only this pass. Control goes straight to the wait and the
                ' folder is listed again.
                If fileList Is Nothing Then
                    LabelCounterMovMag.Text = "Nessun file nella cartella " + dbPath
                    Exit Try
                End If
                For Each item In fileList
                    filePath = item
                    ' A listed entry that no longer exists is skipped; the label reports that the
                    ' folder is empty.
                    If Not IOExist(filePath) Then
                        LabelCounterMovMag.Text = "Nessun file nella cartella " + dbPath
                        Continue For
                    End If

                    ' Files are skipped unless their extension, upper-cased, is CSV. They stay in
                    ' the folder, so they appear again on every pass and are never moved.
                    If Not IOFileProperty_Extension(UCase(filePath)) = "CSV" Then
                        LabelCounterMovMag.Text = "Nella cartella " + dbPath + " che non possono essere processati"
                        Continue For
                    End If

                    LabelCounterMovMag.Text = "Elaborazione in corso : " + filePath
                    DoEvents()

                    ' A new MovimentoMagazzino is built for each file, so no import state carries
                    ' over from one file to the next.
                    Dim mm As MovimentoMagazzino = New MovimentoMagazzino(0, False, Nothing, Nothing, False, Nothing)

                    ' Passes False as the third argument, while RunImport passes True for the same
                    ' class and format. The two paths therefore do not call ImportaDaCSV
                    ' identically.
                    mm.ImportaDaCSV(filePath, LabelCounterMovMag, False)

                    ' The file name is put under Backup whatever form the listed path takes.
                    newFileName = FileOutDir + "\" + IOFileProperty_Name(filePath)
                    ' The last four characters are dropped, which is the dot and extension of a
                    ' .csv name, and date and time stamps are appended. For example,
                    ' Backup\Prod.csv becomes Backup\Prod_<date>_<time>.CSV, so repeated imports
                    ' of the same name do not collide.
                    newFileName = Mid(newFileName, 1, Len(newFileName) - 4) +
                                  "_" + [Global].ConvD_AAMMGG(Now) + "_" + [Global].ConvD_OOMMSS(Now) + ".CSV"

                    ' The rename takes the file out of the polled folder, so the next pass does
                    ' not import it again; a file that cannot be moved stops the polling.
                    If Not IOFileRename(filePath, newFileName) Then
                        Me.Cursor = Nothing
                        [Global].Messaggio("Impossibile spostare il file " & filePath & " in " & newFileName, "", True, False, False)
                        Exit Sub
                    End If
                Next item

            Catch ex As Exception

            End Try

            ' Any exception raised during a pass ends that pass without a message. Polling resumes
            ' after this wait.
            Wait(10)

        Loop

    End Sub

    Private Sub BtnConfirm_Importa_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnConfirm_Importa.Click
        RunImport()
    End Sub

    ''' <summary>
    ''' Each picker is handled in a fixed order: contacts, articles, accounts, orders, transport
    ''' documents, invoices, supplier invoices, stock movements. Each import's count is added to a
    ''' summary. An unknown extension or a refused gate exits the whole method at once. Sections
    ''' already imported before that point are not undone here.
    ''' </summary>
    Public Sub RunImport()

        Dim TmpString As String

        ' In a trial version, a warning is shown only if a document or stock movement picker has a
        ' path. Contacts, articles and accounts alone do not trigger it. The warning does not stop
        ' the import.
        If GeaPRM.IsTrialVersion(False) Then
            Dim Trovato As Boolean
            Trovato = False
            If [Global].Conv(SuperTextFileOrdini.TextBase, VariantType.String, "") <> "" Then Trovato = True
            If [Global].Conv(SuperTextFileDDT.TextBase, VariantType.String, "") <> "" Then Trovato = True
            If [Global].Conv(SuperTextFileFatture.TextBase, VariantType.String, "") <> "" Then Trovato = True
            If [Global].Conv(SuperTextFileFattForn.TextBase, VariantType.String, "") <> "" Then Trovato = True
            If [Global].Conv(SuperTextFileMovMag.TextBase, VariantType.String, "") <> "" Then Trovato = True
            If Trovato Then
                TmpString = ""
                TmpString = "Attenzione !!" & vbCrLf
                TmpString = TmpString + [Global].APPLICATION_FUNZIONI_PREMIUM + vbCrLf
                TmpString = TmpString + "Caricare una grossa mole di dati potrebbe inibire l'utilizzo delle funzioni Premium." & vbCrLf
                TmpString = TmpString + "Se si è in fase di valutazione si consiglia di caricare solo poche registrazioni."
                [Global].Messaggio(TmpString, "", True, False, False)
            End If
        End If

        ' Every early exit below resets the cursor before leaving. An exception reaches the final
        ' reset through the Catch block.
        Me.Cursor = Cursors.Wait

        Dim MsgErrore As String
        ' The translated rejection text is prepared once and reused by the four authorization-code
        ' checks further down.
        MsgErrore = [Global].Traduci("Codice autorizzazione non valido. Richiederlo al servizio di assistenza", [Global].GlobalLanguage.Corrente, True, True, False)

        Try

            Dim FileSource As String
            Dim Counter As Integer
            Dim TmpRiepilogo As String

            ' Counter is reused across sections and is not reset between them. It is read only
            ' inside the section that has just assigned it, so a skipped section adds nothing to
            ' the summary.
            Counter = 0
            TmpRiepilogo = ""

            FileSource = SuperTextFileAnag.TextBase
            ' A picker whose path does not exist is skipped silently. The extension is compared
            ' upper-cased, so .csv, .CSV and .Csv all take the CSV branch.
            If IOExist(FileSource) Then
                Dim A As Anag
                A = New Anag("", False, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing)
                If UCase(IOFileProperty_Extension(FileSource)) = "CSV" Then
                    Counter = A.ImportaDaCSV(FileSource, LabelCounterAnag)
                Else
                    If UCase(IOFileProperty_Extension(FileSource)) = "XML" Then
                        ' Contacts, articles and accounts gate XML import on a premium check,
                        ' identified by a per-area tag. If the check fails, the method returns
                        ' without a message of its own.
                        If Not GeaPRM.IsPremiumVersion(False, True, "UTIL91.ImportaAnag") Then
                            Me.Cursor = Nothing
                            Exit Sub
                        End If
                        Counter = A.ImportaXML(FileSource, LabelCounterAnag, False, False)
                    Else
                        ' Any extension other than CSV or XML stops the whole run, including the
                        ' sections that come after this one.
                        [Global].Messaggio("File non valido per questa operazione", "", True, False, False)
                        Me.Cursor = Nothing
                        Exit Sub
                    End If
                End If
                ' Only a positive count adds a summary line. A file that imports zero records
                ' leaves no trace in the summary.
                If Counter > 0 Then TmpRiepilogo += "Anagrafiche : " + [Global].Conv(Counter, VariantType.String, "") + vbCrLf
            End If

            FileSource = SuperTextFileMaga.TextBase
            If IOExist(FileSource) Then
                Dim M As Maga
                M = New Maga("", False, True, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing)
                If UCase(IOFileProperty_Extension(FileSource)) = "CSV" Then
                    Counter = M.ImportaDaCSV(FileSource, LabelCounterMaga)
                Else
                    If UCase(IOFileProperty_Extension(FileSource)) = "XML" Then
                        If Not GeaPRM.IsPremiumVersion(False, True, "UTIL91.ImportaMaga") Then
                            Me.Cursor = Nothing
                            Exit Sub
                        End If
                        Counter = M.ImportaXML(FileSource, LabelCounterMaga, False, False)
                    Else
                        [Global].Messaggio("File non valido per questa operazione", "", True, False, False)
                        Me.Cursor = Nothing
                        Exit Sub
                    End If
                End If
                If Counter > 0 Then TmpRiepilogo += "Articoli : " + [Global].Conv(Counter, VariantType.String, "") + vbCrLf
            End If

            FileSource = SuperTextFilePianoConti.TextBase
            If IOExist(FileSource) Then
                Dim C As Conti
                C = New Conti("", Nothing, False, Nothing, Nothing)
                If UCase(IOFileProperty_Extension(FileSource)) = "CSV" Then
                    Counter = C.ImportaDaCSV(FileSource, LabelCounterPianoConti)
                Else
                    If UCase(IOFileProperty_Extension(FileSource)) = "XML" Then
                        If Not GeaPRM.IsPremiumVersion(False, True, "UTIL91.ImportaPiano") Then
                            Me.Cursor = Nothing
                            Exit Sub
                        End If
                        Counter = C.ImportaXML(FileSource, LabelCounterPianoConti, False, False)
                    Else
                        [Global].Messaggio("File non valido per questa operazione", "", True, False, False)
                        Me.Cursor = Nothing
                        Exit Sub
                    End If
                End If
                If Counter > 0 Then TmpRiepilogo += "Conti : " + [Global].Conv(Counter, VariantType.String, "") + vbCrLf
            End If

            FileSource = SuperTextFileOrdini.TextBase
            If IOExist(FileSource) Then
                Dim OC As OrdineClienti
                OC = New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)
                If UCase(IOFileProperty_Extension(FileSource)) = "CSV" Then
                    Counter = OC.ImportaDaCSV(FileSource, LabelCounterOrdini)
                Else
                    If UCase(IOFileProperty_Extension(FileSource)) = "XML" Then
                        If Not GeaPRM.IsPremiumVersion(False, True, "UTIL91.ImportaOrdini") Then
                            Me.Cursor = Nothing
                            Exit Sub
                        End If
                        Counter = OC.ImportaXML(FileSource, LabelCounterOrdini, False, False)
                    Else
                        [Global].Messaggio("File non valido per questa operazione", "", True, False, False)
                        Me.Cursor = Nothing
                        Exit Sub
                    End If
                End If
                If Counter > 0 Then TmpRiepilogo += "Ordini : " + [Global].Conv(Counter, VariantType.String, "") + vbCrLf
            End If

            FileSource = SuperTextFileDDT.TextBase
            If IOExist(FileSource) Then
                Dim DDTC As DDTClienti
                DDTC = New DDTClienti(0, False, Nothing, Nothing, Nothing, Nothing)
                If UCase(IOFileProperty_Extension(FileSource)) = "CSV" Then
                    Counter = DDTC.ImportaDaCSV(FileSource, LabelCounterDDT)
                Else
                    If UCase(IOFileProperty_Extension(FileSource)) = "XML" Then
                        ' The four document areas gate XML import differently: the user must type
                        ' a value matching a fixed string. A mismatch, including an empty answer,
                        ' shows the shared rejection message and ends the run.
                        If Not GlobalF35.Wpf_InputBox("Inserire codice di autorizzazione DDT", "", "", False) = "AUTH_CODE_PLACEHOLDER" Then
                            [Global].Messaggio(MsgErrore, "", True, False, False)
                            Me.Cursor = Nothing
                            Exit Sub
                        End If
                        Counter = DDTC.ImportaXML(FileSource, LabelCounterDDT, False, False)
                    Else
                        [Global].Messaggio("File non valido per questa operazione", "", True, False, False)
                        Me.Cursor = Nothing
                        Exit Sub
                    End If
                End If
                If Counter > 0 Then TmpRiepilogo += "DDT : " + [Global].Conv(Counter, VariantType.String, "") + vbCrLf
            End If

            FileSource = SuperTextFileFatture.TextBase
            If IOExist(FileSource) Then
                Dim FC As FatturaClienti
                FC = New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing)
                If UCase(IOFileProperty_Extension(FileSource)) = "CSV" Then
                    Counter = FC.ImportaDaCSV(FileSource, LabelCounterFatture)
                Else
                    If UCase(IOFileProperty_Extension(FileSource)) = "XML" Then
                        If Not GlobalF35.Wpf_InputBox("Inserire codice di autorizzazione FA", "", "", False) = "AUTH_CODE_PLACEHOLDER" Then
                            [Global].Messaggio(MsgErrore, "", True, False, False)
                            Me.Cursor = Nothing
                            Exit Sub
                        End If
                        Counter = FC.ImportaXML(FileSource, LabelCounterFatture, False, False)
                    Else
                        [Global].Messaggio("File non valido per questa operazione", "", True, False, False)
                        Me.Cursor = Nothing
                        Exit Sub
                    End If
                End If
                If Counter > 0 Then TmpRiepilogo += "Fatture : " + [Global].Conv(Counter, VariantType.String, "") + vbCrLf
            End If

            FileSource = SuperTextFileFattForn.TextBase
            If IOExist(FileSource) Then
                Dim FF As FatturaFornitore
                FF = New FatturaFornitore(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing)
                If UCase(IOFileProperty_Extension(FileSource)) = "CSV" Then
                    Counter = FF.ImportaDaCSV(FileSource, LabelCounterFattForn)
                Else
                    If UCase(IOFileProperty_Extension(FileSource)) = "XML" Then
                        If Not GlobalF35.Wpf_InputBox("Inserire codice di autorizzazione FF", "", "", False) = "AUTH_CODE_PLACEHOLDER" Then
                            [Global].Messaggio(MsgErrore, "", True, False, False)
                            Me.Cursor = Nothing
                            Exit Sub
                        End If
                        Counter = FF.ImportaXML(FileSource, LabelCounterFattForn, False, False)
                    Else
                        [Global].Messaggio("File non valido per questa operazione", "", True, False, False)
                        Me.Cursor = Nothing
                        Exit Sub
                    End If
                End If
                ' This label goes through the translation helper, while the other section labels
                ' are written as fixed text.
                If Counter > 0 Then TmpRiepilogo += [Global].Traduci("Fatture e DDT Passivi", [Global].GlobalLanguage.Corrente, True, True, False) + " : " + [Global].Conv(Counter, VariantType.String, "") + vbCrLf
            End If

            FileSource = SuperTextFileMovMag.TextBase
            If IOExist(FileSource) Then
                Dim MM As MovimentoMagazzino
                MM = New MovimentoMagazzino(0, False, Nothing, Nothing, False, Nothing)
                If UCase(IOFileProperty_Extension(FileSource)) = "CSV" Then
                    ' The third argument is True here and False in the polling loop, so a
                    ' confirmed import and a polled import of the same file go through
                    ' ImportaDaCSV differently.
                    Counter = MM.ImportaDaCSV(FileSource, LabelCounterMovMag, True)
                Else
                    If UCase(IOFileProperty_Extension(FileSource)) = "XML" Then
                        If Not GlobalF35.Wpf_InputBox("Inserire codice di autorizzazione MM", "", "", False) = "AUTH_CODE_PLACEHOLDER" Then
                            [Global].Messaggio(MsgErrore, "", True, False, False)
                            Me.Cursor = Nothing
                            Exit Sub
                        End If
                        Counter = MM.ImportaXML(FileSource, LabelCounterMovMag, False, False)
                    Else
                        [Global].Messaggio("File non valido per questa operazione", "", True, False, False)
                        Me.Cursor = Nothing
                        Exit Sub
                    End If
                End If
                If Counter > 0 Then TmpRiepilogo += "Movimenti Magazzino : " + [Global].Conv(Counter, VariantType.String, "") + vbCrLf
            End If

            ' With no counts, the summary reads "Registrazioni importate : 0". With counts of 5
            ' contacts and 3 articles, it shows the heading followed by "Anagrafiche : 5" and
            ' "Articoli : 3", one per line.
            If TmpRiepilogo = "" Then
                TmpRiepilogo = [Global].Traduci("Registrazioni importate", [Global].GlobalLanguage.Corrente, True, True, False) + " : 0"
            Else
                TmpRiepilogo = [Global].Traduci("Registrazioni importate", [Global].GlobalLanguage.Corrente, True, True, False) + vbCrLf + TmpRiepilogo
            End If

            Messaggio(TmpRiepilogo, "", True, False, False)

        Catch ex As Exception
            ' Any exception in the sections is reported as a failed database insert under this
            ' class's type name. Sections finished before the failure stay imported.
            Dim E1 As Errore = New Errore()
            E1.ManagedInternalError("", MyClass.GetType.ToString, ErrInt.DbInsertFailed, [Global].Traduci("Operazione fallita", [Global].GlobalLanguage.Corrente, True, True, False), Nothing, False)
        End Try

        ' This single reset covers the normal path and the Catch path; the early exits above reset
        ' the cursor themselves.
        Me.Cursor = Nothing

    End Sub

End Class
