' Manages the database structure from a window: menu items and Alt+F10/F11/F12 shortcuts run
' export, import, realignment and maintenance routines, mostly against the connection string shown
' in txtDBConnectionString. Every import follows the same order: a pre-conversion step, then
' UDB_Import, then the custom-fields and post-conversion steps only if the import succeeded. Long
' operations switch to the wait cursor and restore the previous cursor afterwards. Progress is
' reported through LabelLoading or a message window. Several entries first check an input box
' answer against PWD. When TIPO_EXEC is "IMPORTSTRUCT", the structure import runs on load and the
' window then closes itself.
Imports ClsB_Base
Imports System.Windows.Input

Partial Public Class DatabaseStructWindow
    Public ConfSet_Array() As ClsB_Base.XMLConfSet
    ''' <summary>
    ''' Read only in the Loaded handler, so a caller must set it before the window is shown.
    ''' "IMPORTSTRUCT" triggers the unattended import and close; any other value, including the
    ''' default, leaves the window open for normal use.
    ''' </summary>
    Public TIPO_EXEC As String = ""
    ''' <summary>
    ''' Compared with the input box answer in SVI_POPOLA, SVI_NO, SVI_PREMIUM, ExportStruct and
    ''' ExportStructData; a mismatch ends the routine.
    ''' </summary>
    Private PWD As String = "<PASSWORD>"
    ''' <summary>
    ''' The textbox must be filled before the TIPO_EXEC check below, because ImportStruct reads its
    ''' connection string from txtDBConnectionString rather than from the global.
    ''' </summary>
    Private Sub UTIL90_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "Gestione Struttura Database", True, True)
        GarroNor.GeaForm.VerificaCodiceIdentificazione()
        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard)
        AddHandler UC_MenuBar.FGo, Sub() FGo()
        txtDBConnectionString.Text = ClsB_Base.Global.APPLICATION_DBCONNSTRING

        LabelLoading.Content = ""
        'Con l'aumento di FromToPunto.xaml Horizontal Alignement => CENTER il wpf non viene globalmente renderizzato
        'la soluzione trovata è quella di aumentare (o diminuire) di un punto la proprietà RenderSize (width o height)
        Width = Width + 1
        CreaBarraMenu()
        ' Lets the window finish rendering before a possible long unattended import blocks the UI
        ' thread.
        ClsB_Base.Form.DoEvents()
        Select Case TIPO_EXEC
            Case "IMPORTSTRUCT"
                ImportStruct()
                ' Closes after the import whether or not UDB_Import reported success.
                Close()
        End Select
    End Sub
    ''' <summary>
    ''' Lets the user move the window by dragging anywhere on its surface.
    ''' </summary>
    Private Sub UTIL90_WPF_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        DragMove()
    End Sub
    Private Sub UTIL90_WPF_ManipulationStarted(sender As Object, e As System.Windows.Input.ManipulationStartedEventArgs) Handles Me.ManipulationStarted
        DragMove()
    End Sub
    Public Sub CreaBarraMenu()
        ' Each RoutedCommand binds an Alt+function-key gesture to a routine that has no menu
        ' entry: F10 populates test data, F11 runs SVI_NO, F12 runs SVI_PREMIUM.
        Dim RC1 As New System.Windows.Input.RoutedCommand
        RC1.InputGestures.Add(New KeyGesture(Key.F10, ModifierKeys.Alt))
        CommandBindings.Add(New CommandBinding(RC1, Sub() SVI_POPOLA()))
        Dim RC2 As New System.Windows.Input.RoutedCommand
        RC2.InputGestures.Add(New KeyGesture(Key.F11, ModifierKeys.Alt))
        CommandBindings.Add(New CommandBinding(RC2, Sub() SVI_NO()))
        Dim RC3 As New System.Windows.Input.RoutedCommand
        RC3.InputGestures.Add(New KeyGesture(Key.F12, ModifierKeys.Alt))
        CommandBindings.Add(New CommandBinding(RC3, Sub() SVI_PREMIUM()))
        Dim TypeOfItemMenuFiles As System.Windows.Controls.MenuItem = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Funzioni")
        TypeOfItemMenuFiles.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Esporta Struttura", Sub() ExportStruct()))
        TypeOfItemMenuFiles.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Esporta Struttura e Dati", Sub() ExportStructData()))
        TypeOfItemMenuFiles.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Importa Struttura", Sub() ImportStruct()))
        TypeOfItemMenuFiles.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Importa Struttura e Dati", Sub() ImportStructData()))
        TypeOfItemMenuFiles.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Riallneamento Struttura", Sub() RedefineStruct()))
        TypeOfItemMenuFiles.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Aggiornamento Multiaziendale", Sub() AggiornoDB_MultiAziendale()))
        TypeOfItemMenuFiles.Items.Add(New System.Windows.Controls.Separator())
        TypeOfItemMenuFiles.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Guida", Sub() ClsB_Base.Global.Help(), "help.png", "", Sub() ClsB_Base.Global.Help(), Me, "F1"))
        TypeOfItemMenuFiles.Items.Add(New System.Windows.Controls.Separator())
        TypeOfItemMenuFiles.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Esci", Sub() Close(), "exit.png", "", Sub() Close(), Me, "ESC"))
        UC_MenuBar.AddMenu(TypeOfItemMenuFiles)
    End Sub
    ''' <summary>
    ''' Both parameters are ignored; the menu bar's FGo event calls this with defaults, and it only
    ''' points the user to the command bar.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        ClsB_Base.Global.Messaggio("Selezionare le funzioni disponibili sulla barra comandi")
    End Sub
    Public Sub SVI_POPOLA()
        ' A wrong answer returns without any message.
        If ClsB_Base.GlobalF35.Wpf_InputBox("POPOLA TEST : PWD") <> PWD Then Return
        ClsB_Base.Global.Messaggio("Attendere circa un minuto")
        Dim X As Integer = 0
        ' For X = 1 to 32, creates a customer with code "Tst1" … "Tst32" and description "Desc1" …
        ' "Desc32", then saves an invoice whose CliForFat names that same code. The customer is
        ' saved before its invoice.
        For X = 1 To 32
            Dim OA As New LormeTo.Anag("Tst" & X)
            OA.DatiAnag.RagSoc = "Desc" & X
            OA.Salva()
            Dim [OF] As New LormeTo.FatturaClienti(0)
            [OF].CliForFat = "Tst" & X
            [OF].Salva()
        Next
        ClsB_Base.Global.Messaggio("Popolamento terminato")
    End Sub
    Public Sub SVI_NO()
        ' The identification code must be valid before the password is even asked.
        If LormeTo.GeaPRM.IsValid_CodiceIdentificazione = False Then
            ClsB_Base.Global.Messaggio("Inserire Codice Identificazione")
            Return
        End If
        If ClsB_Base.GlobalF35.Wpf_InputBox("NO ADV/INFO : PWD") <> PWD Then Return
        ClsB_Base.Global.Messaggio("*NOPRINTEDBY*")
    End Sub
    ''' <summary>
    ''' Gated the same way as SVI_NO: a valid identification code first, then the password.
    ''' </summary>
    Public Sub SVI_PREMIUM()
        If LormeTo.GeaPRM.IsValid_CodiceIdentificazione = False Then
            ClsB_Base.Global.Messaggio("Inserire Codice Identificazione")
            Return
        End If
        If ClsB_Base.GlobalF35.Wpf_InputBox("PRM : PWD") <> PWD Then Return
        Dim OC As New Crypter("")
        Dim Str As String = ""
        Str = ClsB_Base.Global.APPLICATION_VERSION
        Dim CodCrypt As String = OC.Encrypt("GNPREMIUM" & Str & ClsB_Base.Global.GetCOMPANY_NAME)
        Dim CodAAcrypt As String = OC.Encrypt("GNPREMIUM_AA_" & Now.Year + 1)
        Dim NomeBat As String = ClsB_Base.Global.APPLICATION_PATH & "\__GNPR.txt"
        Dim BtArray As New ArrayList
        ClsB_Base.IO.IOWriteTextFile(NomeBat, BtArray)
        ClsB_Base.Global.ExecuteWinCmd(NomeBat)
        ClsB_Base.Global.Wait(5)
        ClsB_Base.IO.IOKill(NomeBat, True)
    End Sub
    Public Sub ExportStruct()
        ' Unlike every other routine here, export works on a fixed Access file opened through Jet
        ' OLE DB, not on the textbox connection. If that file is absent, the function is reported
        ' unavailable before any password prompt.
        If ClsB_Base.IO.IOExist("C:\AlriNo5\PRIVATO\dbvuoti\AZIENDA_VUOTO.mdb") = False Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("Funzione non disponibile")
            Return
        End If
        If ClsB_Base.GlobalF35.Wpf_InputBox("PWD") <> PWD Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("Funzione non disponibile")
            Return
        End If
        Dim Conn As String = "Provider=Microsoft.Jet.OleDb.4.0;Data Source=C:\AlriNo5\PRIVATO\dbvuoti\AZIENDA_VUOTO.mdb;"
        Dim PrevCursor As System.Windows.Input.Cursor = Me.Cursor
        Me.Cursor = System.Windows.Input.Cursors.Wait
        ' Differs from the call in ExportStructData only in the first flag (False here, True
        ' there) and in the connection used.
        ALRINO_TOOLS.UDB_Export(False, LabelLoading, Conn)
        Me.Cursor = PrevCursor
    End Sub
    Public Sub ExportStructData()
        If ClsB_Base.GlobalF35.Wpf_InputBox("PWD") <> PWD Then Return
        Dim TipoExport As String = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire il Tipo Esportazione")
        ' The second answer is upper-cased before comparison, so "<struttura>-<dati>" is accepted
        ' as well.
        If UCase(TipoExport) <> "<STRUTTURA>-<DATI>" Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("Tipo Esportazione non disponibile. Chiamare l'assistenza.")
        Else
            Dim PrevCursor As System.Windows.Input.Cursor = Me.Cursor
            Me.Cursor = System.Windows.Input.Cursors.Wait
            ALRINO_TOOLS.UDB_Export(True, LabelLoading, txtDBConnectionString.Text)
            Me.Cursor = PrevCursor
        End If
    End Sub
    Public Sub RedefineStruct()
        Dim Msg As String = ""
        Msg &= "Si sta per modificare la struttura del database in modo da riallinearla alla struttura predefinita." & vbCrLf
        Msg &= "Potrebbe risolvere problemi dovuti a :" & vbCrLf
        Msg &= "- Porting automatico da Access a SqlServer (upsizing)" & vbCrLf
        Msg &= "- Ridimensionamento di campi testo" & vbCrLf
        Msg &= vbCrLf
        Msg &= "Questo comando potrebbe compromettere la struttura del database e i dati in esso contenuti." & vbCrLf
        Msg &= ClsB_Base.Global.Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf
        Msg &= vbCrLf
        Msg &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf

        ' Button2 (No) is the default, so pressing Enter cancels; any result other than Yes
        ' returns before the cursor changes.
        If ClsB_Base.GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then Return
        Dim PrevCursor As System.Windows.Input.Cursor = Me.Cursor
        Me.Cursor = System.Windows.Input.Cursors.Wait
        ' The confirmation appears only when UDB_RedefineStruct returns True; the cursor is
        ' restored in both cases.
        If ALRINO_TOOLS.UDB_RedefineStruct(LabelLoading, txtDBConnectionString.Text) = True Then

            ClsB_Base.GlobalF35.Wpf_MessageBox("Ridefinizione struttura database terminata")
        End If

        Me.Cursor = PrevCursor
    End Sub
    ''' <summary>
    ''' Runs without confirmation or password, which lets the Loaded handler call it unattended.
    ''' </summary>
    Public Sub ImportStruct()
        Dim PrevCursor As System.Windows.Input.Cursor = Me.Cursor
        Me.Cursor = System.Windows.Input.Cursors.Wait
        ClsB_Base.Form.DoEvents()
        ' The pre-conversion step always runs, even when the following UDB_Import fails; the two
        ' later steps run only on success.
        ALRINO_TOOLS.UDB_Import_PrimaDellaConversioneDatabase(txtDBConnectionString.Text)
        ClsB_Base.Form.DoEvents()
        ' False is the structure-only counterpart of the True passed in ImportStructData.
        If LormeTo.Gea.UDB_Import(False, LabelLoading, txtDBConnectionString.Text) = True Then
            ClsB_Base.Form.DoEvents()
            ALRINO_TOOLS.UDB_Import_CampiPersonalizzati(txtDBConnectionString.Text)
            ALRINO_TOOLS.UDB_Import_DopoLaConversioneDatabase(txtDBConnectionString.Text)
            ClsB_Base.Global.Messaggio("Riallineamento database terminato")

        End If
        Me.Cursor = PrevCursor

    End Sub
    Public Sub ImportStructData()
        Dim Msg As String = ""
        Msg &= ClsB_Base.Global.Traduci("Importazione Dati") & vbCrLf
        Msg &= ClsB_Base.Global.Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf
        Msg &= ClsB_Base.Global.Traduci("Si vuole procedere ?")
        ' First question: anything but Yes aborts, with No as the default choice.
        If ClsB_Base.GlobalF35.Wpf_MessageBox(Msg, "Importazione struttura e dati", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.No) <> System.Windows.Forms.DialogResult.Yes Then Return
        Msg = ""
        Msg &= ClsB_Base.Global.Traduci("Saranno importati i dati su un database completamente vuoto (Inserimento Veloce) oppure inserire o aggiornare le registrazioni su tabelle già caricate") & vbCrLf
        Msg &= ClsB_Base.Global.Traduci("L'inserimento veloce ignora aggiornamento su righe con Chiave Primaria già esistente") & vbCrLf
        Msg &= ClsB_Base.Global.Traduci("Si vuole usare l'inserimento Veloce ?")
        Dim ModoInserimentoVeloce As Boolean = False
        ' Second question: only Yes selects fast insertion; No or closing the box leaves False,
        ' which the message describes as inserting or updating rows on tables that are already
        ' loaded.
        If ClsB_Base.GlobalF35.Wpf_MessageBox(Msg, "Importazione struttura e dati", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.No) = System.Windows.Forms.DialogResult.Yes Then
            ModoInserimentoVeloce = True
        End If
        Dim PrevCursor As System.Windows.Input.Cursor = Me.Cursor
        Me.Cursor = System.Windows.Input.Cursors.Wait
        ClsB_Base.Form.DoEvents()
        ALRINO_TOOLS.UDB_Import_PrimaDellaConversioneDatabase(txtDBConnectionString.Text)
        ' The omitted fourth argument is the company name, which only AggiornoDB_MultiAziendale
        ' supplies.
        If LormeTo.Gea.UDB_Import(True, LabelLoading, txtDBConnectionString.Text, , ModoInserimentoVeloce) = True Then

            ALRINO_TOOLS.UDB_Import_CampiPersonalizzati(txtDBConnectionString.Text)
            ALRINO_TOOLS.UDB_Import_DopoLaConversioneDatabase(txtDBConnectionString.Text)
            ClsB_Base.Global.Messaggio("Riallineamento database terminato")

        End If
        Me.Cursor = PrevCursor

    End Sub
    ''' <summary>
    ''' Repeats the full import sequence for every company config file, temporarily repointing the
    ''' global connection string, company name and global connection at each one. The originals are
    ''' saved first and restored after the loop.
    ''' </summary>
    Public Sub AggiornoDB_MultiAziendale() ' usato per Upgrade per cambio struttura
        Dim OldConn As String = ClsB_Base.Global.APPLICATION_DBCONNSTRING
        Dim OldAzienda As String = ClsB_Base.Global.COMPANY_NAME
        Dim F As New ClsB_Base.Wpf_MsgBox("Aggiornamento database ...", "")
        F.Show()
        ' Widening by 300 while shifting left by 150 keeps the message window centred on its old
        ' position.
        F.Left = F.Left - 150
        F.Width = F.Width + 300
        Dim IOArray() As String = ClsB_Base.IO.IOGetFileList(ClsB_Base.Global.APPLICATION_PATH & "\DATI", "XML")
        Dim I As Integer
        For I = 0 To UBound(IOArray)
            Dim FileIn As String = IOArray(I)
            ' Only files whose name starts with "CONFIG", ignoring case, are processed;
            ' "Config_A.xml" qualifies but "MyConfig.xml" does not.
            If UCase(Mid(ClsB_Base.IO.IOFileProperty_Name(FileIn), 1, 6)) = "CONFIG" Then
                Dim Azienda As String = ClsB_Base.Global.Conv(ClsB_Base.GlobalF35.ReadConfigXML_Linq("COMPANY_NAME", FileIn), VariantType.String)
                Dim CnStr As String = ClsB_Base.Global.Conv(ClsB_Base.GlobalF35.ReadConfigXML_Linq("DBCONNSTRING", FileIn), VariantType.String)
                ' Files whose COMPANY_NAME reads as empty are skipped without touching the
                ' globals.
                If Azienda > "" Then
                    ClsB_Base.Global.APPLICATION_DBCONNSTRING = CnStr
                    ClsB_Base.Global.COMPANY_NAME = Azienda
                    ' The database type is reset from the new string before the global connection
                    ' is reopened on it.
                    ClsB_Base.DBFunct.ResetTIPODB(ClsB_Base.Global.APPLICATION_DBCONNSTRING)
                    ClsB_Base.Global.CN_GlobalConnection = ClsB_Base.DBFunct.ApriConnection(ClsB_Base.Global.APPLICATION_DBCONNSTRING)
                    ALRINO_TOOLS.UDB_Import_PrimaDellaConversioneDatabase(CnStr)
                    ' Progress goes to the message window's text instead of LabelLoading, and the
                    ' company name is passed explicitly.
                    If LormeTo.Gea.UDB_Import(False, F.GetTxtMsg, CnStr, Azienda) = True Then

                        ALRINO_TOOLS.UDB_Import_CampiPersonalizzati(CnStr)
                        ALRINO_TOOLS.UDB_Import_DopoLaConversioneDatabase(CnStr)
                    End If
                End If
            End If
        Next
        F.Close()
        ' Restores the saved globals and reopens the global connection, so the rest of the
        ' application works again on the database it started with.
        ClsB_Base.Global.APPLICATION_DBCONNSTRING = OldConn
        ClsB_Base.Global.COMPANY_NAME = OldAzienda
        ClsB_Base.Global.CN_GlobalConnection = ClsB_Base.DBFunct.ApriConnection(ClsB_Base.Global.APPLICATION_DBCONNSTRING)
    End Sub
End Class
