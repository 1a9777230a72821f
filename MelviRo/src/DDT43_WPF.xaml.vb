' A WPF window that imports transport documents from a text file, driven by a configuration file,
' an entry chosen in ComboProven and two options. On load it sets up the menu bar and file
' pickers, restores earlier choices from the current user's registry key and warns about large
' data changes. On closing it writes those choices back. The menu bar's FGo event runs
' StartImport, which checks permission, asks for confirmation and passes everything to
' LormeTo.DDTClienti, then shows the text it returns.
Imports ClsB_Base
Imports ClsB_BaseUC

Public Class DdtImportWindow

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
    End Sub

    Private Sub DDT43_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'Inizio Obbligatorio per ogni window
        GlobalF35.SetWindow(Me, "Importazione Documenti di Trasporto", True, True)


        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        'Set possibili valori MenuBar
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' The import is reachable only through this handler, so it can start only after the window
        ' has loaded.
        AddHandler UC_MenuBar.FGo, AddressOf StartImport


        ComboProven.Items.Clear()
        ' The combo starts with one blank item; TextArchConfChanged refills it from the
        ' configuration file.
        ComboProven.Items.Add("")

        SuperTextArchivio.SetControl(UCWPF_SuperText.TypeOfText.File, "File da Importare", GlobalFileType.TXT, Nothing)
        SuperTextArchConf.SetControl(UCWPF_SuperText.TypeOfText.File, "File di configurazione", GlobalFileType.TXT, Nothing)

        CheckBoxAbilitaTrans.IsChecked = True
        ' When DB_USETRANSACTION is False the box is forced off and locked, so StartImport always
        ' passes False for transactions.
        If DB_USETRANSACTION = False Then
            CheckBoxAbilitaTrans.IsEnabled = False
            CheckBoxAbilitaTrans.IsChecked = False
        End If
        ' The handler is attached before the saved configuration path is assigned below, so that
        ' assignment can fill the combo and reselect the stored entry.
        AddHandler SuperTextArchConf.TextBaseChanged, AddressOf TextArchConfChanged


        SuperTextArchivio.TextBase = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "DDT43_Archivio", Nothing)
        ' An empty or missing registry value falls back to DDT.TXT in APPLICATION_PATH.
        If SuperTextArchivio.TextBase = "" Then
            SuperTextArchivio.TextBase = APPLICATION_PATH & "\DDT.TXT"
        End If

        SuperTextArchConf.TextBase = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "DDT43_ArchConf", Nothing)
        If SuperTextArchConf.TextBase = "" Then
            SuperTextArchConf.TextBase = APPLICATION_PATH & "\CONF_ACQ.TXT"
        End If

        CheckBoxGeneraMovMag.IsChecked = True
        Try
            Dim strFlg As String = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "DDT43_ChkGeneraMovMag", Nothing)
            ' Only the exact text "False", as written on closing, unchecks the box; a missing
            ' value or a read error leaves it checked.
            If strFlg = "False" Then CheckBoxGeneraMovMag.IsChecked = False
        Catch ex As Exception
        End Try

        Dim strMsg As String = Traduci("Questa funzione modificherà una grossa quantità di dati", GlobalLanguage.ENG_ITA, True, True, False) & vbCrLf
        strMsg &= Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", GlobalLanguage.ENG_ITA, True, True, False) & vbCrLf
        strMsg &= Traduci("Si consiglia di terminare ogni altra operazione, anche da eventuali PC collegati", GlobalLanguage.ENG_ITA, True, True, False) & vbCrLf
        Messaggio(strMsg, "", True, False, False)

    End Sub
    Private Sub DDT43_WPF_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "DDT43_Archivio", SuperTextArchivio.TextBase)
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "DDT43_ArchConf", SuperTextArchConf.TextBase)
        ' The combo text is stored here and reapplied in TextArchConfChanged after the combo is
        ' refilled.
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "DDT43_ComboProven", ComboProven.Text)
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "DDT43_ChkGeneraMovMag", Conv(CheckBoxGeneraMovMag.IsChecked, VariantType.String, ""))


    End Sub


    ''' <summary>
    ''' Any error while reading the configuration or the registry is swallowed, so a bad
    ''' configuration path shows no message.
    ''' </summary>
    Public Sub TextArchConfChanged(ByVal Text As String)
        Try
            Dim CCA = New ConfAcq
            CCA.CaricaCombo("BO", Text, ComboProven)
            ' The saved entry is applied only after CaricaCombo has filled the list for the new
            ' file.
            ComboProven.Text = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "DDT43_ComboProven", Nothing)

        Catch ex As Exception

        End Try
    End Sub

    Public Sub StartImport()
        'Permessi Utente per questa funzione
        If ClsB_Base.Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Execute) = False Then
            Messaggio("Utente non abilitato a questa operazione", "", True, False, False)
            Exit Sub
        End If

        Dim strMsg As String = ""
        strMsg = strMsg + Traduci("Si sta per eseguire l'importazione dei DDT da", GlobalLanguage.ENG_ITA, True, True, False) + vbCrLf + Conv(SuperTextArchivio.TextBase, VariantType.String, "") + vbCrLf
        strMsg &= Traduci("Si vuole procedere ?", GlobalLanguage.ENG_ITA, True, True, False) & vbCrLf
        ' Only a Yes answer starts the import; any other answer ends the method with nothing
        ' changed.
        If GlobalF35.Wpf_MessageBox(strMsg, Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, CType(256, System.Windows.MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes Then

            Me.Cursor = System.Windows.Input.Cursors.Wait
            Dim gea_DDTClienti = New LormeTo.DDTClienti(0L, False, Nothing, Nothing, Nothing, Nothing)
            ' The import receives both paths, the combo text and both check box states, and its
            ' returned string is shown as the final message.
            Messaggio(gea_DDTClienti.ImportazioneDDT_DaConfAcq(Conv(SuperTextArchivio.TextBase, VariantType.String, ""), Conv(SuperTextArchConf.TextBase, VariantType.String, ""), Conv(ComboProven.Text, VariantType.String, ""), CheckBoxGeneraMovMag.IsChecked.Value, CheckBoxAbilitaTrans.IsChecked.Value, ""), "", True, False, False)
            Me.Cursor = Nothing

        End If

    End Sub

End Class
