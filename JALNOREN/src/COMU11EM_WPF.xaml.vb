' Code-behind for a WPF dialog that sends one email, built from a subject, a body file and up to
' three attachments, to each line of a recipient list file, or to a single address typed in place
' of the file. The Loaded handler fills the controls and wires the menu bar's save and exit events
' to btnOk_Click and btnCancel_Click, so saving runs InviaEmailMultiple. That method validates the
' inputs, asks for confirmation, then sends line by line, optionally logs each line as a
' Comunicazioni record, and waits between lines. The body and attachment paths are read from the
' SuperText controls set up in Loaded.
Option Strict Off
Imports ClsB_Base
Imports ClsB_BaseUC
Imports System.Windows
Imports System.Windows.Input

Public Class COMU11EM_WPF

    Private Sub COMU11EM_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "", True, True)

        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        ' Menu bar events are routed to this dialog's handlers, so the save command starts the
        ' sending process.
        UC_MenuBarPopup.SetControl(False, True, False)

        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ' Item texts must stay "Normal", "High" and "Low", because InviaEmailMultiple maps the
        ' priority by comparing SelectedItem with these exact strings.
        ComboBoxPriorita.Items.Clear()
        ComboBoxPriorita.Items.Add("Normal")
        ComboBoxPriorita.Items.Add("High")
        ComboBoxPriorita.Items.Add("Low")
        ComboBoxPriorita.SelectedIndex = 0

        TxtWait.ToolTip = "Tempo di attesa (in secondi) tra l'invio di due messaggi." + vbCrLf + "Potrebbe essere necessario affinchè le comunicazioni non siano scambiate per SPAM."

        ' For one hard-coded company name prefix, the "first address only" option is pre-ticked;
        ' InviaEmailMultiple tests the same prefix to require a wait time.
        If UCase(Mid(ClsB_Base.Global.GetCOMPANY_NAME(), 1, 15)) = "VERDI ANTONELLO" Then
            CheckSoloPrimoIndirizzo.IsChecked = True
        End If
        CheckSoloPrimoIndirizzo.ToolTip = "Qualora su una riga fossero presenti più indirizzi Email" + vbCrLf + "invia il messaggio solo al primo indirizzo presente sulla riga."

        ' Only the body control is set to HTML files; the attachments accept any file type.
        SuperTextListaIndirizzi.SetControl(UCWPF_SuperText.TypeOfText.File, "..", ClsB_Base.Global.GlobalFileType.File_TXT, Nothing)
        SuperTextFileBody.SetControl(UCWPF_SuperText.TypeOfText.File, "..", ClsB_Base.Global.GlobalFileType.File_HTML, Nothing)
        SuperTextFileAttach1.SetControl(UCWPF_SuperText.TypeOfText.File, "..", ClsB_Base.Global.GlobalFileType.File_XX, Nothing)
        SuperTextFileAttach2.SetControl(UCWPF_SuperText.TypeOfText.File, "..", ClsB_Base.Global.GlobalFileType.File_XX, Nothing)
        SuperTextFileAttach3.SetControl(UCWPF_SuperText.TypeOfText.File, "..", ClsB_Base.Global.GlobalFileType.File_XX, Nothing)

        Me.LabelSMTP.Text = "SMTP : " + ClsB_Base.Global.COMPANY_SMTP
        Me.LabelContatore.Text = ""

        ' The sender defaults to the company's email username; the user can overwrite it or
        ' double-click to refresh it.
        Me.TxtMittente.Text = ClsB_Base.Global.GetCOMPANY_EMAIL_USERNAME()
        If ClsB_Base.Global.ControllaEmail(ClsB_Base.Global.GetCOMPANY_EMAIL_USERNAME()) Then
            Me.TxtMittente.Text = ClsB_Base.Global.GetCOMPANY_EMAIL_USERNAME()
        End If

        Me.TxtMittente.Focus()
    End Sub

    Private Sub btnCancel_Click()
        ' Any DialogResult value closes the window, so exiting ends the dialog without sending.
        Me.DialogResult = True
    End Sub

    Private Sub btnOk_Click()
        InviaEmailMultiple()
    End Sub

    Public Sub InviaEmailMultiple()
        Me.Cursor = Cursors.Wait

        Dim p_Mittente As String
        Dim p_ListaIndirizzi As String
        Dim p_FileBody As String
        Dim p_FileAllegato As String
        Dim p_FileAllegato2 As String
        Dim p_FileAllegato3 As String

        p_Mittente = Me.TxtMittente.Text
        ' The list box may hold either a file path or one email address; the check below tells the
        ' two apart.
        p_ListaIndirizzi = Me.SuperTextListaIndirizzi.TextBase
        p_FileBody = Me.SuperTextFileBody.TextBase
        p_FileAllegato = Me.SuperTextFileAttach1.TextBase
        p_FileAllegato2 = Me.SuperTextFileAttach2.TextBase
        p_FileAllegato3 = Me.SuperTextFileAttach3.TextBase

        Dim p_LstRichieste() As String
        p_LstRichieste = ClsB_Base.IO.IOReadTextFile(p_ListaIndirizzi, False)
        ' When the text can't be read as a file, it is accepted as a one-element list only if it
        ' is a non-empty valid address; otherwise the list stays Nothing and is rejected below.
        If p_LstRichieste Is Nothing Then
            If ClsB_Base.Global.ControllaEmail(p_ListaIndirizzi) And p_ListaIndirizzi <> "" Then
                ReDim Preserve p_LstRichieste(0)
                p_LstRichieste(0) = p_ListaIndirizzi
            End If
        End If

        ' Checks run in the order sender, subject, recipient list, body file; the first failure
        ' shows a message, restores the cursor and stops before anything is sent.
        If Not ClsB_Base.Global.ControllaEmail(p_Mittente) Or p_Mittente = "" Then
            ClsB_Base.Global.Messaggio("Indicare l'indirizzo del mittente", "", True, False, False)
            Me.Cursor = Nothing
            Exit Sub
        End If

        If ClsB_Base.Global.Conv(Me.TxtOggetto.Text, VariantType.String, "") = "" Then
            ClsB_Base.Global.Messaggio("Indicare l'oggetto", "", True, False, False)
            Me.Cursor = Nothing
            Exit Sub
        End If
        If p_LstRichieste Is Nothing Then
            ClsB_Base.Global.Messaggio("Indicare il file di lista dei destinatari", "", True, False, False)
            Me.Cursor = Nothing
            Exit Sub
        End If
        If Not ClsB_Base.IO.IOExist(p_FileBody) Then
            ClsB_Base.Global.Messaggio("Indicare il file contenente il corpo del messaggio", "", True, False, False)
            Me.Cursor = Nothing
            Exit Sub
        End If

        Dim p_sngSecondiAttesaTraDueMsg As Single
        Dim p_bolTrattaSingoloMessaggio As Boolean
        ' The wait time is converted to Single; zero or less means no pause between lines.
        p_sngSecondiAttesaTraDueMsg = CSng(ClsB_Base.Global.Conv(Me.TxtWait.Text, VariantType.Single, ""))
        p_bolTrattaSingoloMessaggio = True

        ' For the hard-coded company prefix, a positive wait is mandatory and
        ' p_bolTrattaSingoloMessaggio is cleared, so no Comunicazioni record is saved for that
        ' company.
        If UCase(Mid(ClsB_Base.Global.GetCOMPANY_NAME(), 1, 15)) = "VERDI ANTONELLO" Then
            If p_sngSecondiAttesaTraDueMsg <= 0 Then
                ClsB_Base.Global.Messaggio("Indicare i secondi di attesa tra l'invio di due messaggi", "", True, False, False)
                Me.Cursor = Nothing
                Exit Sub
            End If
            p_bolTrattaSingoloMessaggio = False
        End If

        Dim p_Righe As Integer
        Dim p_Msg As String
        p_Righe = UBound(p_LstRichieste) + 1
        p_Msg = ""
        ' With one line the prompt shows the address itself, otherwise the count, e.g. 3 lines
        ' gives "... : 3 indirizzi specificati ?". Button2 makes No the default answer.
        If p_Righe = 1 Then
            p_Msg = ClsB_Base.Global.Traduci("Inviare EMail a", ClsB_Base.Global.GlobalLanguage.LinguaCorrente, True, True, False) + " : " + p_LstRichieste(0) + " ?" + vbCrLf
        Else
            p_Msg = ClsB_Base.Global.Traduci("Inviare EMail a", ClsB_Base.Global.GlobalLanguage.LinguaCorrente, True, True, False) + " : " + CStr(p_Righe) + " " + ClsB_Base.Global.Traduci("indirizzi specificati ?", ClsB_Base.Global.GlobalLanguage.LinguaCorrente, True, True, False) + vbCrLf
        End If
        If GlobalF35.Wpf_MessageBox(p_Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
            Dim p_i As Integer
            For p_i = 0 To UBound(p_LstRichieste)


                Dim p_Oggetto As String
                Dim p_Body As String
                Dim p_ListaBodyAllegati() As String
                p_Oggetto = Me.TxtOggetto.Text
                p_Body = ""
                ' The body file is read again on each pass and its lines are joined with CRLF, so
                ' every message gets the file's current content.
                p_ListaBodyAllegati = ClsB_Base.IO.IOReadTextFile(p_FileBody, False)
                Dim p_righe_Int As Integer
                For p_righe_Int = 0 To UBound(p_ListaBodyAllegati)
                    p_Body = p_Body + p_ListaBodyAllegati(p_righe_Int) + vbCrLf
                Next


                Dim p_Mitt As String
                Dim p_Dest As String
                Dim p_FileAttachTmp As String
                Dim p_HTML As Boolean
                Dim p_InviaAllegati3 As Boolean
                Dim p_LstAllegati() As String
                p_Mitt = p_Mittente
                p_Dest = p_LstRichieste(p_i)
                p_FileAttachTmp = ""
                ' The first attachment is also kept as a single path for the send call used when
                ' no second or third attachment exists.
                If ClsB_Base.IO.IOExist(p_FileBody) Then p_FileAttachTmp = p_FileAllegato
                p_HTML = False
                ' Any extension containing "HTM" (.htm, .html) sends the body as HTML.
                If InStr(UCase(ClsB_Base.IO.IOFileProperty_Extension(p_FileBody)), "HTM") > 0 Then p_HTML = True
                p_InviaAllegati3 = False
                ' The array starts with one empty element at index 0, and each existing attachment
                ' is appended after it. For example, if only attachments 1 and 3 exist, the array
                ' is {"", a1, a3}.
                ReDim p_LstAllegati(0)
                If ClsB_Base.IO.IOExist(p_FileAllegato) Then
                    Dim p_Righe_Int2 As Integer
                    p_Righe_Int2 = 0
                    Try : p_Righe_Int2 = UBound(p_LstAllegati) + 1 : Catch ex As Exception : End Try
                    ReDim Preserve p_LstAllegati(p_Righe_Int2)
                    p_LstAllegati(p_Righe_Int2) = p_FileAllegato
                End If
                If ClsB_Base.IO.IOExist(p_FileAllegato2) Then
                    Dim p_Righe_Int2 As Integer
                    p_Righe_Int2 = 0
                    Try : p_Righe_Int2 = UBound(p_LstAllegati) + 1 : Catch ex As Exception : End Try
                    ReDim Preserve p_LstAllegati(p_Righe_Int2)
                    p_LstAllegati(p_Righe_Int2) = p_FileAllegato2
                    ' Only the second or third attachment switches to the array-based send; the
                    ' first alone goes through the single-path argument.
                    p_InviaAllegati3 = True
                End If
                If ClsB_Base.IO.IOExist(p_FileAllegato3) Then
                    Dim p_Righe_Int2 As Integer
                    p_Righe_Int2 = 0
                    Try : p_Righe_Int2 = UBound(p_LstAllegati) + 1 : Catch ex As Exception : End Try
                    ReDim Preserve p_LstAllegati(p_Righe_Int2)
                    p_LstAllegati(p_Righe_Int2) = p_FileAllegato3
                    p_InviaAllegati3 = True
                End If


                ' The error code is reset for each line and holds only the result of the last send
                ' on that line. If the line yields no address, nothing is sent and the code stays
                ' 0.
                Dim p_ErrCod As Long : p_ErrCod = 0
                Dim p_CollMitt As New System.Collections.ArrayList
                ' A line without ";" is one recipient. Otherwise columns 1 to 20 are read with ";"
                ' as the separator, and empty results are skipped. With "first address only"
                ' ticked the loop stops after column 1, even when that column is empty.
                If InStr(p_Dest, ";") = 0 Then
                    p_CollMitt.Add(p_Dest)
                Else
                    Dim p_Pos3_Int As Integer
                    Dim p_Strng As String
                    p_Pos3_Int = 0
                    For p_Pos3_Int = 1 To 20
                        p_Strng = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(p_Dest, 1, p_Pos3_Int, ";"), VariantType.String, "")
                        If p_Strng <> "" Then
                            p_CollMitt.Add(p_Strng)
                        End If
                        If CheckSoloPrimoIndirizzo.IsChecked = True Then
                            Exit For
                        End If
                    Next
                End If
                For Each p_DestTmp As String In p_CollMitt
                    If p_DestTmp <> "" Then
                        Dim p_Priorita As System.Net.Mail.MailPriority = System.Net.Mail.MailPriority.Normal
                        If ComboBoxPriorita.SelectedItem = "High" Then p_Priorita = System.Net.Mail.MailPriority.High
                        If ComboBoxPriorita.SelectedItem = "Low" Then p_Priorita = System.Net.Mail.MailPriority.Low

                        Dim p_SMTPForce As String
                        p_SMTPForce = ""
                        ' UCase makes the Gmail test case-insensitive, and "> 1" requires text
                        ' before "@". When it matches, the sender address is passed as the
                        ' forced-SMTP argument.
                        If InStr(UCase(p_Mitt), "@GMAIL.", CompareMethod.Binary) > 1 Then p_SMTPForce = p_Mitt
                        If Not p_InviaAllegati3 Then
                            p_ErrCod = ClsB_Base.Global.InvioEMail(p_Mitt, p_DestTmp, p_Oggetto, p_Body, "", p_SMTPForce, "", p_FileAttachTmp, False, False, False, p_HTML, "", True, p_Priorita, 0, False, False, Nothing, "")
                        Else
                            p_ErrCod = ClsB_Base.Global.InvioEMail(p_Mitt, p_DestTmp, p_Oggetto, p_Body, p_LstAllegati, p_SMTPForce, "", "", False, False, False, p_HTML, "", True, p_Priorita, 0, False, False, Nothing, "")
                        End If
                    End If
                Next

                ' The whole line, not the single address used for sending, is stored as the
                ' destination and used to look up the customer code. The note records only the
                ' body file and the first attachment.
                If p_ErrCod = 0 Then
                    If p_bolTrattaSingoloMessaggio Then
                        Dim p_Chiave As New LormeTo.Comunicazioni_Chiave
                        p_Chiave.GetKeyDefaultValue()
                        p_Chiave.Canale = "EM"
                        p_Chiave.Oggetto = Me.TxtOggetto.Text
                        p_Chiave.IndirizzoDest = p_LstRichieste(p_i)
                        p_Chiave.DataCom = Now
                        Dim p_Comunicazione As New LormeTo.Comunicazioni(p_Chiave, Nothing)
                        p_Comunicazione.CliFor = p_Comunicazione.GetCodiceCliente(p_LstRichieste(p_i), "")
                        p_Comunicazione.CodArt = ""
                        Dim p_NotaAdd As String = ""
                        p_NotaAdd += "File Body : " + p_FileBody + vbCrLf
                        p_NotaAdd += "File Allegato : " + p_FileAllegato + vbCrLf
                        p_Comunicazione.Note = p_NotaAdd
                        p_Comunicazione.Salva(True, Nothing, Nothing)
                    End If

                    ' The counter shows the 1-based number of the line just completed, e.g. 5
                    ' after the fifth line.
                    Me.LabelContatore.Text = CStr(p_i + 1)
                End If


                ' The pause is per line, not per address, and it also runs after the last line.
                If p_sngSecondiAttesaTraDueMsg > 0 Then
                    ClsB_Base.Global.Wait(p_sngSecondiAttesaTraDueMsg)
                End If


            Next

            ' After the For loop p_i equals the number of lines, so a 3-line list shows "FINE (3)"
            ' even if some lines failed.
            Me.LabelContatore.Text = "FINE (" + CStr(p_i) + ")"
        End If

        Me.Cursor = Nothing
    End Sub

    Private Sub TxtMittente_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles TxtMittente.MouseDoubleClick
        ' After the master data form returns, the sender is reloaded from the company email
        ' username, which may have been changed there.
        GarroNor.ALRINO.FormGestioneDatiAnag_UTIL01("")
        Me.TxtMittente.Text = ClsB_Base.Global.GetCOMPANY_EMAIL_USERNAME()
    End Sub
End Class
