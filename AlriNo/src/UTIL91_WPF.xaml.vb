' Presents a window for importing data from up to eight CSV or XML files, each chosen in its own
' file picker, and a utility that converts an XLSX file to CSV. The Loaded handler sets up the
' menu bar, the pickers, the bold note text and a Utility menu. RunImport can be started from the
' menu bar's FGo event or from the confirm button. It reads each picker's path in a fixed order
' and sends a CSV file to the matching object's ImportaDaCSV, or an XML file to ImportaXML after a
' premium check or an authorization prompt. The counts it gathers are shown in one summary
' message.
Imports System.Windows
Imports System.Windows.Controls

Imports IxleTro.MsOffice_OOXML_Module
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports IxleTro
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo
Imports ClsB_Base.IO

Public Class ImportDataWindow : Inherits System.Windows.Window
    ' The line break of the notes text (vbCrLf, as the other copy of this window writes it).
    Private Const NewLineChars As String = vbCrLf
  ''' <summary>
  ''' The menu bar's controls are hidden while the window is built; the bar is configured later, in
  ''' the Loaded handler.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
    Call Me.UC_MenuBar.Loading_HideControls()
  End Sub
  Private Sub UTIL91_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

    Call GlobalF35.SetWindow(CType(Me, Window), "Importa Dati", True, True)

    Call GeaForm.VerificaCodiceIdentificazione(False)

    ' Barra Operativa
    Call Me.UC_MenuBar.SetControl( _
         UCWPF_MenuBar.TypeOfMenuBar.Standard, _
         Nothing, _
         "")


    ' Specifica Eventi del Menu
    AddHandler Me.UC_MenuBar.FGo, AddressOf Me.RunImport

    ' Each picker is set up as a file text with its own prompt and the Importa file type.
    ' RunImport later reads its TextBase as the path to import.
    Call Me.SuperTextFileAnag.SetControl( _
         UCWPF_SuperText.TypeOfText.File, _
         "Selezionare File Anagrafiche (CSV o XML)", _
         ClsB_Base.Global.GlobalFileType.Importa, _
         Nothing)

    Call Me.SuperTextFileMaga.SetControl( _
         UCWPF_SuperText.TypeOfText.File, _
         "Selezionare File Articoli (CSV o XML)", _
         ClsB_Base.Global.GlobalFileType.Importa, _
         Nothing)

    Call Me.SuperTextFilePianoConti.SetControl( _
         UCWPF_SuperText.TypeOfText.File, _
         "Selezionare File Piano Dei Conti (CSV o XML)", _
         ClsB_Base.Global.GlobalFileType.Importa, _
         Nothing)

    Call Me.SuperTextFileOrdini.SetControl( _
         UCWPF_SuperText.TypeOfText.File, _
         "Selezionare File Ordini (CSV o XML)", _
         ClsB_Base.Global.GlobalFileType.Importa, _
         Nothing)

    Call Me.SuperTextFileDDT.SetControl( _
         UCWPF_SuperText.TypeOfText.File, _
         "Selezionare File Documenti di Trasporto (CSV o XML)", _
         ClsB_Base.Global.GlobalFileType.Importa, _
         Nothing)

    Call Me.SuperTextFileFatture.SetControl( _
         UCWPF_SuperText.TypeOfText.File, _
         "Selezionare File Fatture (CSV o XML)", _
         ClsB_Base.Global.GlobalFileType.Importa, _
         Nothing)

    Call Me.SuperTextFileFattForn.SetControl( _
         UCWPF_SuperText.TypeOfText.File, _
         "Selezionare File Fatture e DDT Passivi (CSV o XML)", _
         ClsB_Base.Global.GlobalFileType.Importa, _
         Nothing)

    Call Me.SuperTextFileMovMag.SetControl( _
         UCWPF_SuperText.TypeOfText.File, _
         "Selezionare File Movimenti di Magazzino (CSV o XML)", _
         ClsB_Base.Global.GlobalFileType.Importa, _
         Nothing)

    ' The note is built line by line, and each line ends with NewLineChars, so the label shows
    ' four separate paragraphs. The third paragraph includes the application name.
    Dim StrInfo As String = ""

    StrInfo &= "NOTE IMPORTANTI" & NewLineChars
    StrInfo &= "Per importare da un altro software occorre predisporre un file CSV formattato secondo le specifiche richieste. Fare click sul pulsante di Help ('?') per maggiori dettagli sulla struttura del file di importazione." & NewLineChars
    StrInfo &= "Per importare correttamente da un altro database di " & ClsB_Base.Global.APPLICATION_NAME & ", aprire la funzione di elenco dell'oggetto da importare, quindi selezionare 'Esporta XML' sulla barra comandi." & NewLineChars
    StrInfo &= "Consultando il file di log è possibile avere maggiori informazioni su eventuali registrazioni scartate." & NewLineChars

    Me.LabelNote.Text = StrInfo
    Me.LabelNote.FontWeight = FontWeights.Bold

    ' The company name is upper-cased before the search. When it contains the given word, the
    ' stock movement picker is filled in with a network file path that includes today's date
    ' formatted by ConvD_AAMMGG. InStr returns 0 when the word is absent, and the picker is then
    ' left empty.
    If InStr(UCase(ClsB_Base.Global.COMPANY_NAME), "CODOGNO") > 0 Then
      Me.SuperTextFileMovMag.TextBase = "\\SERVER\BravoProdOut\Produzione_" & ClsB_Base.Global.ConvD_AAMMGG(Now) & "_000000.csv"
    End If

    ' The Utility menu is added only after SetControl has configured the menu bar above.
    Call Me.CreaBarraMenu()

  End Sub

  ''' <summary>
  ''' Builds a top-level Utility item that has no action of its own and one child item that runs
  ''' ConvertiXLSX. The item is then handed to the menu bar.
  ''' </summary>
  Sub CreaBarraMenu()
    Dim MainMnuItem As MenuItem

    MainMnuItem = GlobalF35.Wpf_SetMenuItem("Utility", Nothing, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None)

    MainMnuItem.Items.Add(GlobalF35.Wpf_SetMenuItem("Converti da File Excel (XLSX) a CSV", _
                                                    Sub(o, e) Call Me.ConvertiXLSX(), _
                                                    "convert.png", _
                                                    "", _
                                                    Nothing, _
                                                    Nothing, _
                                                    "", _
                                                    Input.ModifierKeys.None, _
                                                    Input.Key.None))

    Call Me.UC_MenuBar.AddMenu(MainMnuItem)

  End Sub

  ''' <summary>
  ''' Warns the user that the conversion can be slow, asks for an Excel file, and accepts it only if
  ''' its extension is XLSX in any letter case. The destination is the same path with a CSV
  ''' extension.
  ''' </summary>
  Sub ConvertiXLSX()


    ClsB_Base.Global.Messaggio("Attenzione, la conversione di un file XLSX di 500 righe potrebbe richiedere più di 1 minuto e la riuscita non è garantita se generato con alcune versioni" & vbNewLine & _
                               "Se possibile convertire il file con Microsoft Excel", "", True, False, False)

    Dim StrCurrDir As String = ""
    Dim StrSource As String = ClsB_Base.GlobForm.OpenDialog(StrCurrDir, _
                                                         "Selezionare il file da convertire", _
                                                         ClsB_Base.Global.GlobalFileType.ExcelFile)
    Dim StrDest As String

    ' An empty result from the dialog ends the conversion without any message.
    If StrSource = "" Then Exit Sub

    If UCase(ClsB_Base.IO.IOFileProperty_Extension(StrSource)) = "XLSX" Then

      ' The whole path is upper-cased so that Replace finds ".XLSX" whatever case the user's file
      ' had. For example, c:\dati\Listino.xlsx becomes C:\DATI\LISTINO.XLSX, with the destination
      ' C:\DATI\LISTINO.CSV. Both paths appear upper-cased in the messages.
      StrSource = UCase(StrSource)
      StrDest = StrSource.Replace(".XLSX", ".CSV")
      If (Not ClsB_Base.IO.IOExist(StrSource)) Then
        ' Non esiste il file
        Call ClsB_Base.Global.Messaggio(StrSource & " non trovato", "", True, False, False)
      Else
        ' An existing CSV file is never overwritten; the user gets a message and nothing is
        ' converted.
        If ClsB_Base.IO.IOExist(StrDest) Then
          ' File già esistente
          Call ClsB_Base.Global.Messaggio(StrDest & " già esistente", "", True, False, False)
        Else

          ' The wait cursor is set and DoEvents is called before the conversion runs on this
          ' thread, so the cursor change can show while the thread is busy.
          Me.Cursor = Input.Cursors.Wait
          ClsB_Base.Form.DoEvents()
          ConvertFile_XLSX2CSV(StrSource, StrDest, 9999, 100, "", Nothing)
          Me.Cursor = Nothing

          Messaggio(StrDest & " è stato generato", "", True, False, False)

        End If
      End If

    Else
      Call ClsB_Base.Global.Messaggio("Formato non valido", "", True, False, False)
    End If


  End Sub


  ''' <summary>
  ''' The button only delegates to RunImport, the same method FGo calls.
  ''' </summary>
  Private Sub BtnConfirm_Importa_Click(sender As Object, e As RoutedEventArgs) Handles BtnConfirm_Importa.Click
    Call Me.RunImport()
  End Sub
  Sub RunImport()

    Dim StrAutorizzazione As String

    ' In trial mode, a non-empty path in any of the last five pickers shows one warning. The
    ' import then goes on, so this is only a notice. The first three pickers never trigger it.
    If LormeTo.GeaPRM.IsTrialVersion(False) Then
      Dim BlnDatiPremium As Boolean = False
      If ClsB_Base.Global.Conv(SuperTextFileOrdini.TextBase, VariantType.String, "") <> "" Then BlnDatiPremium = True
      If ClsB_Base.Global.Conv(SuperTextFileDDT.TextBase, VariantType.String, "") <> "" Then BlnDatiPremium = True
      If ClsB_Base.Global.Conv(SuperTextFileFatture.TextBase, VariantType.String, "") <> "" Then BlnDatiPremium = True
      If ClsB_Base.Global.Conv(SuperTextFileFattForn.TextBase, VariantType.String, "") <> "" Then BlnDatiPremium = True
      If ClsB_Base.Global.Conv(SuperTextFileMovMag.TextBase, VariantType.String, "") <> "" Then BlnDatiPremium = True
      If BlnDatiPremium Then
        Dim StrAvviso As String = "Attenzione !!" & NewLineChars
        StrAvviso = StrAvviso & ClsB_Base.Global.APPLICATION_FUNZIONI_PREMIUM & NewLineChars
        StrAvviso &= "Caricare una grossa mole di dati potrebbe inibire l'utilizzo delle funzioni Premium." & NewLineChars
        StrAvviso &= "Se si è in fase di valutazione si consiglia di caricare solo poche registrazioni."
        Call ClsB_Base.Global.Messaggio(StrAvviso, "", True, False, False)
      End If
    End If

    ' Imposta il cursore
    Me.Cursor = Input.Cursors.Wait


    ' The failure text is translated once, here, and reused by all four authorization prompts
    ' further down.
    StrAutorizzazione = "Codice autorizzazione non valido. Richiederlo al servizio di assistenza"
    StrAutorizzazione = ClsB_Base.Global.Traduci(StrAutorizzazione, 98, True, True, False)


    Try


      ' ImpOk is shared by all sections. Inside each section, every branch either assigns it or
      ' leaves the method, so a count from an earlier section is never reported again. StrMsg
      ' collects one line per section.
      Dim StrFile As String = ""
      Dim ImpOk As Integer = 0
      Dim StrMsg As String = ""


      ' A picker whose path does not point to an existing file is skipped without any message.
      StrFile = SuperTextFileAnag.TextBase
      If ClsB_Base.IO.IOExist(StrFile) Then

        Dim A As New LormeTo.Anag("", False, Nothing, Nothing, Nothing, "", Nothing, Nothing)


        ' The extension is compared upper-cased. A file that is neither CSV nor XML shows an error
        ' and ends the whole run. Sections already processed stay imported, later sections are not
        ' run, and no summary is shown.
        If UCase(IOFileProperty_Extension(StrFile)) = "CSV" Then
          ImpOk = A.ImportaDaCSV(StrFile, Me.LabelCounterAnag)

        ElseIf UCase(IOFileProperty_Extension(StrFile)) = "XML" Then

          ' XML import of this section needs the premium check to pass. On failure the run stops
          ' the same way as for an invalid file, with the cursor cleared first.
          If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, "UTIL91.ImportaAnag") Then
            Me.Cursor = Nothing
            Exit Sub
          End If

          ImpOk = A.ImportaXML(StrFile, Me.LabelCounterAnag, False, False)
        Else
          ClsB_Base.Global.Messaggio("File non valido per questa operazione", "", True, False, False)
          Me.Cursor = Nothing
          Exit Sub
        End If
        ' Only a positive count adds a line. For example, 12 imported records add "Anagrafiche :
        ' 12"; a count of 0 adds nothing.
        If ImpOk > 0 Then StrMsg &= "Anagrafiche : " & ClsB_Base.Global.Conv(ImpOk, VariantType.String, "") & NewLineChars

      End If


      StrFile = SuperTextFileMaga.TextBase
      If ClsB_Base.IO.IOExist(StrFile) Then

        ' Same CSV/XML dispatch as the first section, with this section's counter label passed to
        ' the import method.
        Dim M As New LormeTo.Maga("", False, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)

        If UCase(IOFileProperty_Extension(StrFile)) = "CSV" Then
          ImpOk = M.ImportaDaCSV(StrFile, Me.LabelCounterMaga)

        ElseIf UCase(IOFileProperty_Extension(StrFile)) = "XML" Then

          If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, "UTIL91.ImportaMaga") Then
            Me.Cursor = Nothing
            Exit Sub
          End If

          ImpOk = M.ImportaXML(StrFile, Me.LabelCounterMaga, False, False)
        Else
          ClsB_Base.Global.Messaggio("File non valido per questa operazione", "", True, False, False)
          Me.Cursor = Nothing
          Exit Sub
        End If
        If ImpOk > 0 Then StrMsg &= "Articoli : " & ClsB_Base.Global.Conv(ImpOk, VariantType.String, "") & NewLineChars

      End If

      StrFile = SuperTextFilePianoConti.TextBase
      If ClsB_Base.IO.IOExist(StrFile) Then

        ' Same pattern again, with its own counter label and premium check name.
        Dim C As New LormeTo.Conti("", Nothing, False, Nothing, Nothing)

        If UCase(IOFileProperty_Extension(StrFile)) = "CSV" Then
          ImpOk = C.ImportaDaCSV(StrFile, Me.LabelCounterPianoConti)

        ElseIf UCase(IOFileProperty_Extension(StrFile)) = "XML" Then

          If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, "UTIL91.ImportaPiano") Then
            Me.Cursor = Nothing
            Exit Sub
          End If

          ImpOk = C.ImportaXML(StrFile, Me.LabelCounterPianoConti, False, False)
        Else
          ClsB_Base.Global.Messaggio("File non valido per questa operazione", "", True, False, False)
          Me.Cursor = Nothing
          Exit Sub
        End If
        If ImpOk > 0 Then StrMsg &= "Conti : " & ClsB_Base.Global.Conv(ImpOk, VariantType.String, "") & NewLineChars

      End If

      StrFile = SuperTextFileOrdini.TextBase
      If ClsB_Base.IO.IOExist(StrFile) Then

        ' Orders still use the premium check for XML. From the next section on, XML is gated by a
        ' typed code instead.
        Dim O As New LormeTo.OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)

        If UCase(IOFileProperty_Extension(StrFile)) = "CSV" Then
          ImpOk = O.ImportaDaCSV(StrFile, Me.LabelCounterOrdini)

        ElseIf UCase(IOFileProperty_Extension(StrFile)) = "XML" Then

          If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, "UTIL91.ImportaOrdini") Then
            Me.Cursor = Nothing
            Exit Sub
          End If

          ImpOk = O.ImportaXML(StrFile, Me.LabelCounterOrdini, False, False)
        Else
          ClsB_Base.Global.Messaggio("File non valido per questa operazione", "", True, False, False)
          Me.Cursor = Nothing
          Exit Sub
        End If
        If ImpOk > 0 Then StrMsg &= "Ordini : " & ClsB_Base.Global.Conv(ImpOk, VariantType.String, "") & NewLineChars

      End If


      StrFile = SuperTextFileDDT.TextBase
      If ClsB_Base.IO.IOExist(StrFile) Then

        Dim D As New LormeTo.DDTClienti(0, False, Nothing, Nothing, Nothing, Nothing)

        If UCase(IOFileProperty_Extension(StrFile)) = "CSV" Then
          ImpOk = D.ImportaDaCSV(StrFile, Me.LabelCounterDDT)

        ElseIf UCase(IOFileProperty_Extension(StrFile)) = "XML" Then

          ' The user must type the expected authorization code in an input box. Any other input,
          ' including an empty one, shows StrAutorizzazione and ends the run. Each of the four
          ' sections with this prompt asks separately, so importing several XML files means
          ' several prompts.
          If ClsB_Base.GlobalF35.Wpf_InputBox("Inserire codice di autorizzazione DDT", "", "", False) <> "AGN51" Then
            Call ClsB_Base.Global.Messaggio(StrAutorizzazione, "", True, False, False)
            Me.Cursor = Nothing
            Exit Sub
          End If

          ImpOk = D.ImportaXML(StrFile, Me.LabelCounterDDT, False, False)
        Else
          ClsB_Base.Global.Messaggio("File non valido per questa operazione", "", True, False, False)
          Me.Cursor = Nothing
          Exit Sub
        End If
        If ImpOk > 0 Then StrMsg &= "DDT : " & ClsB_Base.Global.Conv(ImpOk, VariantType.String, "") & NewLineChars
      End If

      StrFile = SuperTextFileFatture.TextBase
      If ClsB_Base.IO.IOExist(StrFile) Then

        ' The object is built with its own constructor arguments, but the CSV/XML dispatch is the
        ' same as in the earlier sections.
        Dim F As New LormeTo.FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)

        If UCase(IOFileProperty_Extension(StrFile)) = "CSV" Then
          ImpOk = F.ImportaDaCSV(StrFile, Me.LabelCounterFatture)

        ElseIf UCase(IOFileProperty_Extension(StrFile)) = "XML" Then

          If ClsB_Base.GlobalF35.Wpf_InputBox("Inserire codice di autorizzazione FA", "", "", False) <> "AGN51" Then
            Call ClsB_Base.Global.Messaggio(StrAutorizzazione, "", True, False, False)
            Me.Cursor = Nothing
            Exit Sub
          End If

          ImpOk = F.ImportaXML(StrFile, Me.LabelCounterFatture, False, False)

        Else
          ClsB_Base.Global.Messaggio("File non valido per questa operazione", "", True, False, False)
          Me.Cursor = Nothing
          Exit Sub
        End If
        If ImpOk > 0 Then StrMsg &= "Fatture : " & ClsB_Base.Global.Conv(ImpOk, VariantType.String, "") & NewLineChars
      End If

      StrFile = SuperTextFileFattForn.TextBase
      If ClsB_Base.IO.IOExist(StrFile) Then

        ' This F is a different variable from the one in the invoice section; each lives only
        ' inside its own If block.
        Dim F As New LormeTo.FatturaFornitore(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)

        If UCase(IOFileProperty_Extension(StrFile)) = "CSV" Then
          ImpOk = F.ImportaDaCSV(StrFile, Me.LabelCounterFattForn)

        ElseIf UCase(IOFileProperty_Extension(StrFile)) = "XML" Then

          If ClsB_Base.GlobalF35.Wpf_InputBox("Inserire codice di autorizzazione FF", "", "", False) <> "AGN51" Then
            Call ClsB_Base.Global.Messaggio(StrAutorizzazione, "", True, False, False)
            Me.Cursor = Nothing
            Exit Sub
          End If

          ImpOk = F.ImportaXML(StrFile, Me.LabelCounterFattForn, False, False)
        Else
          ClsB_Base.Global.Messaggio("File non valido per questa operazione", "", True, False, False)
          Me.Cursor = Nothing
          Exit Sub
        End If
        ' Unlike most other summary lines, this label is passed through Traduci before being
        ' added.
        If ImpOk > 0 Then StrMsg &= ClsB_Base.Global.Traduci("Fatture e DDT Passivi", 98, True, True, False) & " : " & ClsB_Base.Global.Conv(ImpOk, VariantType.String, "") & NewLineChars
      End If

      StrFile = SuperTextFileMovMag.TextBase
      If ClsB_Base.IO.IOExist(StrFile) Then

        Dim M As New LormeTo.MovimentoMagazzino(0, False, Nothing, Nothing, Nothing, Nothing)

        If UCase(IOFileProperty_Extension(StrFile)) = "CSV" Then
          ' The stock movement CSV import is the only one called with an extra third argument,
          ' True.
          ImpOk = M.ImportaDaCSV(StrFile, Me.LabelCounterMovMag, True)

        ElseIf UCase(IOFileProperty_Extension(StrFile)) = "XML" Then

          If ClsB_Base.GlobalF35.Wpf_InputBox("Inserire codice di autorizzazione MM", "", "", False) <> "AGN51" Then
            Call ClsB_Base.Global.Messaggio(StrAutorizzazione, "", True, False, False)
            Me.Cursor = Nothing
            Exit Sub
          End If

          ImpOk = M.ImportaXML(StrFile, Me.LabelCounterMovMag, False, False)
        Else
          ClsB_Base.Global.Messaggio("File non valido per questa operazione", "", True, False, False)
          Me.Cursor = Nothing
          Exit Sub
        End If
        If ImpOk > 0 Then StrMsg &= "Movimenti Magazzino" & " : " & ClsB_Base.Global.Conv(ImpOk, VariantType.String, "") & NewLineChars
      End If

      ' If no section produced a positive count, the summary is a single line ending in ": 0".
      ' Otherwise a header line is followed by the section lines. For example, 12 records and 3
      ' accounts give the header, "Anagrafiche : 12" and "Conti : 3".
      If StrMsg = "" Then
        StrMsg = ClsB_Base.Global.Traduci("Registrazioni importate", 98, True, True, False) & " : 0"
      Else
        StrMsg = ClsB_Base.Global.Traduci("Registrazioni importate", 98, True, True, False) & NewLineChars & StrMsg
      End If

      Call ClsB_Base.Global.Messaggio(StrMsg, "", True, False, False)


    Catch ex As Exception
      ' An exception from any section ends up here and is reported as DbInsertFailed with a
      ' translated failure text. Sections completed before the exception stay imported, but their
      ' counts are not shown.
      Dim Errore As New ClsB_Base.Errore
      Call Errore.ManagedInternalError("", Me.GetType().ToString, ErrInt.DbInsertFailed, ClsB_Base.Global.Traduci("Operazione fallita", 98, True, True, False), Nothing, False)
    End Try


    ' Rimuove il cursore
    Me.Cursor = Nothing


  End Sub


End Class
