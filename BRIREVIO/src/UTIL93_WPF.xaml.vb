#Region " Imports "
Imports System.IO
Imports System.Collections.ArrayList
Imports System.ComponentModel

Imports ClsB_Base.Global
Imports ClsB_Base.IO
Imports ClsB_Base.Form
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.DBFunct

Imports LormeTo.Gea
Imports LormeTo

Imports GarroNor.GeaForm

Imports ClsB_BaseUC.UCWPF_MenuBar

Imports DorroVo.Zip
#End Region

''' <summary>
''' Drives a two-way alignment between the local database and a remote SOAP database service. On
''' load it restores the connection settings and options from the current user's registry, tests the
''' service, and wires the menu bar's Go action to RunSync. RunSync exports each checked entity to
''' an XML file in the deposit folder, optionally zips and uploads it, then downloads and imports
''' the customer and online-order files, and finally writes and opens a log. SetDatiServizio
''' rebuilds the client and login object that every service call shares, so it runs again before
''' each group of remote steps. FileXML, FileZIP and aL_strLog are shared state that RunSync and the
''' zip helpers read and rewrite in place, so the helpers only work while RunSync is processing a
''' file.
''' </summary>
Public Class DbSyncWindow
    ''' <summary>
    ''' Every SetDatiServizio call replaces this client and points it at the URL typed in
    ''' TxtGeaWeb_DbService; all remote calls below go through it.
    ''' </summary>
    Public ServizioDatabase As ClsB_Base.ServiceReference1.DbServiceSoapClient = Nothing
    ''' <summary>
    ''' Replaced by the object that Init_SetUser returns. A non-empty UserName on it marks a
    ''' successful login, and it is the first argument of every service call.
    ''' </summary>
    Public LoginDataService As ClsB_Base.ServiceReference1.LoginData = Nothing

#Region " Dichiarazioni "
    ''' <summary>
    ''' Set by RunSync to LOG.TXT inside the deposit folder; the service monitor text is written
    ''' beside it with an extra ".WM" suffix.
    ''' </summary>
    Private FileLog As String = ""
    ''' <summary>
    ''' Path of the file being processed right now. UnZipFileImp rewrites it, and the per-block
    ''' error handlers log whatever value it holds when the failure happens.
    ''' </summary>
    Private FileXML As String = ""
    Private FileZIP As String = ""

    ''' <summary>
    ''' Log lines for one RunSync run. At the end, any line whose first seven characters are
    ''' "**Error" makes the run report failure.
    ''' </summary>
    Dim aL_strLog As New ArrayList

    ''' <summary>
    ''' Reset to False at the start of every SetDatiServizio call and set to True only after a login
    ''' returns a non-empty user name. ButtonTest_Click and EsportaDBLocale gate on it.
    ''' </summary>
    Dim SetDatiServizio_Test As Boolean = False
#End Region

    Public Sub New()
        InitializeComponent()
        ' Menu bar controls stay hidden until Loaded calls SetControl on the bar.
        UC_MenuBar.Loading_HideControls()
    End Sub

    ''' <summary>
    ''' Order matters here: the defaults are set first so that registry values can override them,
    ''' and the service test runs last so that it uses the restored URL and credentials.
    ''' </summary>
    Private Sub UTIL93_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Allineamento Dati AlriNo DbService", True, True)

        VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl()
        ' The menu bar's FGo event is the only trigger for RunSync in this class.
        AddHandler UC_MenuBar.FGo, AddressOf RunSync

        TextNote.Text = ""

        ' Fallback last-alignment date, used when nothing is stored. With it, the first export
        ' takes every record modified since the start of 2010.
        DateTimeGeaWeb_UltImpExp.DateValue = #1/1/2010#
        CheckGeaWeb_ZipImpExp.IsChecked = False

        ' Any registry or conversion failure is swallowed. An exception on one read skips the
        ' reads after it, and those controls keep their defaults.
        Try

            TxtGeaWeb_DbService.Text = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_TxtGeaWeb_DbService")
            TxtGeaWeb_Azienda.Text = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_TxtGeaWeb_Azienda")
            TxtGeaWeb_UserName.Text = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_TxtGeaWeb_UserName")
            TxtGeaWeb_Password.Password = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_TxtGeaWeb_Password")

            Dim Temp As String = ""


            Temp = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_DateTimeGeaWeb_UltImpExp")
            ' An empty string means the key is absent. Otherwise the stored text, which
            ' SalvaRegistry wrote through Conv, is converted back to a date.
            If Temp <> "" Then DateTimeGeaWeb_UltImpExp.DateValue = Conv(Temp, VariantType.Date)

            Temp = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_CheckGeaWeb_ZipImpExp")
            ' Only the exact text "True" turns the option on; any other stored value leaves it
            ' unchecked.
            If Temp = "True" Then CheckGeaWeb_ZipImpExp.IsChecked = True


        Catch ex As Exception
        End Try

        ' The deposit folder comes from the application's export path and is not saved to the
        ' registry.
        TxtCartellaImpExp.Text = GetPath_Export()
        SetFileName()
        ' When this changes the value, it fires Check_AllAutomatico_Checked, which fills in the
        ' explanatory label for automatic mode.
        Check_AllAutomatico.IsChecked = True
        CreaBarraMenu()

        ' The local-database panel cannot be used on a cloud connection.
        If IsCloudConnection() Then PanelPerDBLocal.IsEnabled = False

        ' Runs the service test right away, which shows a ready or unavailable message and shows
        ' or hides PanelPerDBLocal to match.
        Me.ButtonTest_Click(Me, Nothing)
    End Sub

    Private Sub UTIL93_WPF_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Settings are persisted on every close, including a new last-alignment date that RunSync
        ' may have set.
        SalvaRegistry()
    End Sub

    ''' <summary>
    ''' Writes under the same keys that Loaded reads. The date and the check state are turned into
    ''' strings through Conv so that Loaded can parse them back.
    ''' </summary>
    Public Sub SalvaRegistry()
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_TxtGeaWeb_DbService", TxtGeaWeb_DbService.Text)
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_TxtGeaWeb_Azienda", TxtGeaWeb_Azienda.Text)
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_TxtGeaWeb_UserName", TxtGeaWeb_UserName.Text)
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_TxtGeaWeb_Password", TxtGeaWeb_Password.Password)
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_DateTimeGeaWeb_UltImpExp", Conv(DateTimeGeaWeb_UltImpExp.DateValue, VariantType.String))
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "UTIL93_CheckGeaWeb_ZipImpExp", Conv(CheckGeaWeb_ZipImpExp.IsChecked, VariantType.String))

    End Sub

    ''' <summary>
    ''' Adds a single "Funzioni" menu whose one entry reruns the same service check as the test
    ''' button.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim WC_None As Boolean = True
        If IsCloudConnection() Then WC_None = False
        If Not (GetTipo_IsAccessLike()) Then WC_None = False

        Dim SenzaRestrizioni As Boolean = True

        'Menu "Funzioni"
        Dim M_Funzioni As System.Windows.Controls.MenuItem = Wpf_SetMenuItem("Funzioni")
        M_Funzioni.Items.Add(Wpf_SetMenuItem("Verifica AlriNo DbService", AddressOf ButtonTest_Click))
        UC_MenuBar.AddMenu(M_Funzioni)

    End Sub

    ''' <summary>
    ''' Checked and Unchecked swap the label text to describe how the selected mode moves the XML
    ''' files.
    ''' </summary>
    Private Sub Check_AllAutomatico_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Check_AllAutomatico.Checked
        Dim label_text As String = Traduci("La funzione di allineamento si collega al servizio web e scarica i file XML necessari per l'import/export dei dati")
        Label_AllAutomatico.Text = label_text
    End Sub

    Private Sub Check_AllAutomatico_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Check_AllAutomatico.Unchecked
        Dim label_text As String = Traduci("La funzione di allineamento richiede che i file XML necessari per l'import dei dati siano stati scaricati precedentemente e che i file per l'export siano copiato al termine della funzione")
        Label_AllAutomatico.Text = label_text
    End Sub

    ''' <summary>
    ''' Runs one full alignment. It validates the deposit folder, logs in when automatic mode is on,
    ''' runs the export blocks and then the import blocks, and saves the service monitor text. It
    ''' then writes and opens the log and offers to store today as the new last-alignment date. Each
    ''' entity block has its own Try, so a failure is logged and the next block still runs. Only
    ''' errors outside those blocks reach the outer handler.
    ''' </summary>
    Public Sub RunSync()

        Try
            Dim FileDir As String
            FileDir = TxtCartellaImpExp.Text

            '***verifica cartella inserita
            IOCreateDirectory(FileDir)
            If (Not IOPathExist(FileDir)) Then
                ClsB_Base.Messaggio("Cartella Deposito non esiste")
                Exit Sub
            End If

            If Check_AllAutomatico.IsChecked = True Then
                ' The URL is upper-cased before the search, so a fixed host name is refused in any
                ' letter case.
                If InStr(UCase(TxtGeaWeb_DbService.Text), "WWW.VENDOR-SITE.EXAMPLE") > 0 Then
                    Dim msg_text = "Non è possibile eseguire l'allineamento con il servizio " & TxtGeaWeb_DbService.Text & vbCrLf
                    ClsB_Base.Messaggio(msg_text)
                    Exit Sub
                End If

                ' Automatic mode needs a live login before any work starts. On failure it switches
                ' to manual mode, so the user can rerun with only the files already in the deposit
                ' folder.
                If SetDatiServizio() = False Then
                    Dim msg_text = "Il servizio non risponde. Il processo di allineamento deve essere eseguito manualmente." & vbCrLf
                    msg_text = msg_text & "I file da esportare rimarranno depositati sulla cartella di deposito." & vbCrLf
                    msg_text = msg_text & "Saranno importati solo i file presenti nella cartella di deposito." & vbCrLf
                    ClsB_Base.Messaggio(msg_text)
                    ' Unchecking fires the Unchecked handler, which updates the label to describe
                    ' manual mode.
                    Check_AllAutomatico.IsChecked = False
                    Exit Sub
                End If

            End If

            ' The wait cursor is cleared at the end of the method. Because the outer Catch does
            ' not return, that also happens after an unexpected error.
            Me.Cursor = System.Windows.Input.Cursors.Wait

            '***INIZIALIZZA IL FILE LOG e il file XML
            FileLog = FileDir & "\LOG.TXT"
            ' The log starts empty on each run. It reaches disk only after every block has run.
            aL_strLog = New ArrayList()

            Dim ex_Where1 As String
            Dim ex_Where2 As String
            ' Shared filter: records whose DATAULTMOD is on or after the last-alignment date. With
            ' the default date, that means every row modified on or after 1 January 2010. CSQL
            ' formats the value as a SQL date literal.
            ex_Where1 = "WHERE DATAULTMOD >= " & CSQL(Conv(DateTimeGeaWeb_UltImpExp.DateValue, VariantType.Date), ClsB_Base.ConvSQL.IsDate)

            ex_Where2 = ""

            Dim test1 As Integer = 0
            Dim test2 As Integer = 0
            'Cartella export XML Anagrafiche
            Try

                ' Export pattern repeated for each entity: write the XML, zip it if asked, and in
                ' automatic mode upload it under the service's entity key.
                If CheckExpAnag.IsChecked = True Then

                    ' ex_Where2 is reassigned in every block because the price-list block uses a
                    ' different date column.
                    ex_Where2 = ex_Where1

                    FileXML = FileDir & "\ANAG.XML"
                    aL_strLog.Add("-------------------------------------------")
                    aL_strLog.Add("Inizio Gestione file " & FileXML)

                    Dim Obj_Cliente As New LormeTo.Anag
                    ' EsportaXML returns the count of records written, which goes into the log.
                    test2 = Obj_Cliente.EsportaXML(FileXML, ex_Where2)

                    aL_strLog.Add("Generato " & FileXML)
                    aL_strLog.Add("   " & Conv(test2, VariantType.String) & " " & Traduci("Registrazioni esportate"))
                    ' ZipExpFile creates FileXML plus ".ZIP", which is why the upload path below
                    ' appends the same suffix when the option is on.
                    If CheckGeaWeb_ZipImpExp.IsChecked = True Then ZipExpFile()

                    If Check_AllAutomatico.IsChecked = True Then
                        aL_strLog.Add("   " & FileXML & " Inizio trasferimenti dati al servizio " & Now)
                        Dim FILE_TO_UPLOAD As String = FileXML
                        If CheckGeaWeb_ZipImpExp.IsChecked = True Then FILE_TO_UPLOAD = FILE_TO_UPLOAD & ".ZIP"
                        ' The whole file is read into memory and sent in one call. The stream is
                        ' closed before the service call, so the file is released even if the
                        ' upload fails.
                        Dim f As FileStream = IOGetStream(FILE_TO_UPLOAD, ClsB_Base.IOMode.Input)
                        Dim data As Byte() = IOGetBufferFromStream(f)
                        f.Close()
                        ' The entity key tells the service which table to import. The zip flag
                        ' says whether the bytes are compressed, and the last flag asks it to skip
                        ' validation.
                        ServizioDatabase.UTL_ImportXML(LoginDataService, "ANAG", data, CheckGeaWeb_ZipImpExp.IsChecked.Value, CheckSaltaControlliValidazione.IsChecked.Value)
                        aL_strLog.Add("   " & FileXML & " Fine trasferimenti dati al servizio " & Now)
                    End If

                    aL_strLog.Add("")

                End If

            Catch ex As Exception
                aL_strLog.Add("**Error, Generic** " & FileXML & " " & ex.Message)
                aL_strLog.Add("")
            End Try


            'Cartella export XML Magazzino
            Try

                If CheckExpMaga.IsChecked = True Then

                    ' Warehouse items use the same DATAULTMOD filter and the same export and
                    ' upload steps, under the "MAGA" key.
                    ex_Where2 = ex_Where1

                    FileXML = FileDir & "\MAGA.XML"
                    aL_strLog.Add("-------------------------------------------")
                    aL_strLog.Add("Inizio Gestione file " & FileXML)

                    Dim Obj_Cliente As New LormeTo.Maga
                    test2 = Obj_Cliente.EsportaXML(FileXML, ex_Where2)

                    aL_strLog.Add("Generato " & FileXML)
                    aL_strLog.Add("   " & Conv(test2, VariantType.String) & " " & Traduci("Registrazioni esportate"))
                    If CheckGeaWeb_ZipImpExp.IsChecked = True Then ZipExpFile()

                    If Check_AllAutomatico.IsChecked = True Then
                        aL_strLog.Add("   " & FileXML & " Inizio trasferimenti dati al servizio " & Now)
                        Dim FILE_TO_UPLOAD As String = FileXML
                        If CheckGeaWeb_ZipImpExp.IsChecked = True Then FILE_TO_UPLOAD = FILE_TO_UPLOAD & ".ZIP"
                        Dim f As FileStream = IOGetStream(FILE_TO_UPLOAD, ClsB_Base.IOMode.Input)
                        Dim data As Byte() = IOGetBufferFromStream(f)
                        f.Close()
                        ServizioDatabase.UTL_ImportXML(LoginDataService, "MAGA", data, CheckGeaWeb_ZipImpExp.IsChecked.Value, CheckSaltaControlliValidazione.IsChecked.Value)
                        aL_strLog.Add("   " & FileXML & " Fine trasferimenti dati al servizio " & Now)
                    End If

                    aL_strLog.Add("")

                End If

            Catch ex As Exception
                aL_strLog.Add("**Error, Generic** " & FileXML & " " & ex.Message)
                aL_strLog.Add("")
            End Try

            'XML Listini
            Try

                If CheckExpList.IsChecked = True Then

                    ' Price lists filter on LS_DATAULT instead of DATAULTMOD, still against the
                    ' last-alignment date.
                    ex_Where2 = "WHERE LS_DATAULT >= " & CSQL(Conv(DateTimeGeaWeb_UltImpExp.DateValue, VariantType.Date), ClsB_Base.ConvSQL.IsDate)

                    FileXML = FileDir & "\LISTINO.XML"
                    aL_strLog.Add("-------------------------------------------")
                    aL_strLog.Add("Inizio Gestione file " & FileXML)

                    Dim Obj_Cliente As New LormeTo.Listino(Nothing)
                    test2 = Obj_Cliente.EsportaXML(FileXML, ex_Where2)

                    aL_strLog.Add("Generato " & FileXML)
                    aL_strLog.Add("   " & Conv(test2, VariantType.String) & " " & Traduci("Registrazioni esportate"))
                    If CheckGeaWeb_ZipImpExp.IsChecked = True Then ZipExpFile()

                    If Check_AllAutomatico.IsChecked = True Then
                        aL_strLog.Add("   " & FileXML & " Inizio trasferimenti dati al servizio " & Now)
                        Dim FILE_TO_UPLOAD As String = FileXML
                        If CheckGeaWeb_ZipImpExp.IsChecked = True Then FILE_TO_UPLOAD = FILE_TO_UPLOAD & ".ZIP"
                        Dim f As FileStream = IOGetStream(FILE_TO_UPLOAD, ClsB_Base.IOMode.Input)
                        Dim data As Byte() = IOGetBufferFromStream(f)
                        f.Close()
                        ServizioDatabase.UTL_ImportXML(LoginDataService, "LISTINO", data, CheckGeaWeb_ZipImpExp.IsChecked.Value, CheckSaltaControlliValidazione.IsChecked.Value)
                        aL_strLog.Add("   " & FileXML & " Fine trasferimenti dati al servizio " & Now)
                    End If

                    aL_strLog.Add("")

                    ' The preferred price list shares this Try with the main list, so an exception
                    ' in the first file skips the second one too.
                    FileXML = FileDir & "\LISTINO_PREF.XML"
                    aL_strLog.Add("-------------------------------------------")
                    aL_strLog.Add("Inizio Gestione file " & FileXML)

                    Obj_Cliente = New LormeTo.Listino(Nothing)
                    ' The same exporter is pointed at the LS_PREF table, and it reuses the
                    ' LS_DATAULT filter built above.
                    Obj_Cliente.Table = "LS_PREF"
                    test2 = Obj_Cliente.EsportaXML(FileXML, ex_Where2)

                    aL_strLog.Add("Generato " & FileXML)
                    aL_strLog.Add("   " & Conv(test2, VariantType.String) & " " & Traduci("Registrazioni esportate"))
                    If CheckGeaWeb_ZipImpExp.IsChecked = True Then ZipExpFile()

                    If Check_AllAutomatico.IsChecked = True Then
                        aL_strLog.Add("   " & FileXML & " Inizio trasferimenti dati al servizio " & Now)
                        Dim FILE_TO_UPLOAD As String = FileXML
                        If CheckGeaWeb_ZipImpExp.IsChecked = True Then FILE_TO_UPLOAD = FILE_TO_UPLOAD & ".ZIP"
                        Dim f As FileStream = IOGetStream(FILE_TO_UPLOAD, ClsB_Base.IOMode.Input)
                        Dim data As Byte() = IOGetBufferFromStream(f)
                        f.Close()
                        ServizioDatabase.UTL_ImportXML(LoginDataService, "LISTINO_PREF", data, CheckGeaWeb_ZipImpExp.IsChecked.Value, CheckSaltaControlliValidazione.IsChecked.Value)
                        aL_strLog.Add("   " & FileXML & " Fine trasferimenti dati al servizio " & Now)
                    End If

                    aL_strLog.Add("")

                End If

            Catch ex As Exception
                aL_strLog.Add("**Error, Generic** " & FileXML & " " & ex.Message)
                aL_strLog.Add("")
            End Try


            'Cartella export XML Fatture
            Try

                If CheckExpFattCli.IsChecked = True Then

                    ' Customer invoices use the shared filter and the "FATTURACLIENTI" service
                    ' key.
                    ex_Where2 = ex_Where1


                    FileXML = FileDir & "\FATTURE.XML"
                    aL_strLog.Add("-------------------------------------------")
                    aL_strLog.Add("Inizio Gestione file " & FileXML)

                    Dim Obj_Fattura As New LormeTo.FatturaClienti
                    test2 = Obj_Fattura.EsportaXML(FileXML, ex_Where2)

                    aL_strLog.Add("Generato " & FileXML)
                    aL_strLog.Add("   " & Conv(test2, VariantType.String) & " " & Traduci("Registrazioni esportate"))
                    If CheckGeaWeb_ZipImpExp.IsChecked = True Then ZipExpFile()

                    If Check_AllAutomatico.IsChecked = True Then
                        aL_strLog.Add("   " & FileXML & " Inizio trasferimenti dati al servizio " & Now)
                        Dim FILE_TO_UPLOAD As String = FileXML
                        If CheckGeaWeb_ZipImpExp.IsChecked = True Then FILE_TO_UPLOAD = FILE_TO_UPLOAD & ".ZIP"
                        Dim f As FileStream = IOGetStream(FILE_TO_UPLOAD, ClsB_Base.IOMode.Input)
                        Dim data As Byte() = IOGetBufferFromStream(f)
                        f.Close()
                        ServizioDatabase.UTL_ImportXML(LoginDataService, "FATTURACLIENTI", data, CheckGeaWeb_ZipImpExp.IsChecked.Value, CheckSaltaControlliValidazione.IsChecked.Value)
                        aL_strLog.Add("   " & FileXML & " Fine trasferimenti dati al servizio " & Now)
                    End If

                    aL_strLog.Add("")

                End If

            Catch ex As Exception
                aL_strLog.Add("**Error, Generic** " & FileXML & " " & ex.Message)
                aL_strLog.Add("")
            End Try




            'Cartella export XML Ordini
            Try

                If CheckExpOrdini.IsChecked = True Then

                    ' Customer orders use the shared filter and the "ORDINECLIENTI" service key.
                    ex_Where2 = ex_Where1


                    FileXML = FileDir & "\ORDINI.XML"
                    aL_strLog.Add("-------------------------------------------")
                    aL_strLog.Add("Inizio Gestione file " & FileXML)

                    Dim Obj_Fattura As New LormeTo.OrdineClienti
                    test2 = Obj_Fattura.EsportaXML(FileXML, ex_Where2)

                    aL_strLog.Add("Generato " & FileXML)
                    aL_strLog.Add("   " & Conv(test2, VariantType.String) & " " & Traduci("Registrazioni esportate"))
                    If CheckGeaWeb_ZipImpExp.IsChecked = True Then ZipExpFile()

                    If Check_AllAutomatico.IsChecked = True Then
                        aL_strLog.Add("   " & FileXML & " Inizio trasferimenti dati al servizio " & Now)
                        Dim FILE_TO_UPLOAD As String = FileXML
                        If CheckGeaWeb_ZipImpExp.IsChecked = True Then FILE_TO_UPLOAD = FILE_TO_UPLOAD & ".ZIP"
                        Dim f As FileStream = IOGetStream(FILE_TO_UPLOAD, ClsB_Base.IOMode.Input)
                        Dim data As Byte() = IOGetBufferFromStream(f)
                        f.Close()
                        ServizioDatabase.UTL_ImportXML(LoginDataService, "ORDINECLIENTI", data, CheckGeaWeb_ZipImpExp.IsChecked.Value, CheckSaltaControlliValidazione.IsChecked.Value)
                        aL_strLog.Add("   " & FileXML & " Fine trasferimenti dati al servizio " & Now)
                    End If

                    aL_strLog.Add("")

                End If

            Catch ex As Exception
                aL_strLog.Add("**Error, Generic** " & FileXML & " " & ex.Message)
                aL_strLog.Add("")
            End Try

            Try

                If CheckExpScadenzario.IsChecked = True Then

                    ' The payment schedule uses the shared filter and the "SCADENZARIO" service
                    ' key.
                    ex_Where2 = ex_Where1


                    FileXML = FileDir & "\SCADENZARIO.XML"
                    aL_strLog.Add("-------------------------------------------")
                    aL_strLog.Add("Inizio Gestione file " & FileXML)

                    Dim Obj_Fattura As New LormeTo.Scadenzario(Nothing)
                    test2 = Obj_Fattura.EsportaXML(FileXML, ex_Where2)

                    aL_strLog.Add("Generato " & FileXML)
                    aL_strLog.Add("   " & Conv(test2, VariantType.String) & " " & Traduci("Registrazioni esportate"))
                    If CheckGeaWeb_ZipImpExp.IsChecked = True Then ZipExpFile()

                    If Check_AllAutomatico.IsChecked = True Then
                        aL_strLog.Add("   " & FileXML & " Inizio trasferimenti dati al servizio " & Now)
                        Dim FILE_TO_UPLOAD As String = FileXML
                        If CheckGeaWeb_ZipImpExp.IsChecked = True Then FILE_TO_UPLOAD = FILE_TO_UPLOAD & ".ZIP"
                        Dim f As FileStream = IOGetStream(FILE_TO_UPLOAD, ClsB_Base.IOMode.Input)
                        Dim data As Byte() = IOGetBufferFromStream(f)
                        f.Close()
                        ServizioDatabase.UTL_ImportXML(LoginDataService, "SCADENZARIO", data, CheckGeaWeb_ZipImpExp.IsChecked.Value, CheckSaltaControlliValidazione.IsChecked.Value)
                        aL_strLog.Add("   " & FileXML & " Fine trasferimenti dati al servizio " & Now)
                    End If

                    aL_strLog.Add("")

                End If

            Catch ex As Exception
                aL_strLog.Add("**Error, Generic** " & FileXML & " " & ex.Message)
                aL_strLog.Add("")
            End Try

            'Cartella export XML Movimenti di Magazzino
            Try

                If CheckExpMovMag.IsChecked = True Then

                    ' Rebuilds the same DATAULTMOD filter that ex_Where1 already holds, for
                    ' warehouse movements.
                    ex_Where2 = "WHERE DATAULTMOD >= " & CSQL(Conv(DateTimeGeaWeb_UltImpExp.DateValue, VariantType.Date), ClsB_Base.ConvSQL.IsDate)


                    FileXML = FileDir & "\MOVMAG.XML"
                    aL_strLog.Add("-------------------------------------------")
                    aL_strLog.Add("Inizio Gestione file " & FileXML)

                    Dim Obj_MovimentoMagazzino As New LormeTo.MovimentoMagazzino
                    test2 = Obj_MovimentoMagazzino.EsportaXML(FileXML, ex_Where2)

                    aL_strLog.Add("Generato " & FileXML)
                    aL_strLog.Add("   " & Conv(test2, VariantType.String) & " " & Traduci("Registrazioni esportate"))
                    If CheckGeaWeb_ZipImpExp.IsChecked = True Then ZipExpFile()

                    If Check_AllAutomatico.IsChecked = True Then
                        aL_strLog.Add("   " & FileXML & " Inizio trasferimenti dati al servizio " & Now)
                        Dim FILE_TO_UPLOAD As String = FileXML
                        If CheckGeaWeb_ZipImpExp.IsChecked = True Then FILE_TO_UPLOAD = FILE_TO_UPLOAD & ".ZIP"
                        Dim f As FileStream = IOGetStream(FILE_TO_UPLOAD, ClsB_Base.IOMode.Input)
                        Dim data As Byte() = IOGetBufferFromStream(f)
                        f.Close()
                        ServizioDatabase.UTL_ImportXML(LoginDataService, "MOVIMENTIMAGAZZINO", data, CheckGeaWeb_ZipImpExp.IsChecked.Value, CheckSaltaControlliValidazione.IsChecked.Value)
                        aL_strLog.Add("   " & FileXML & " Fine trasferimenti dati al servizio " & Now)
                    End If

                    aL_strLog.Add("")

                End If

            Catch ex As Exception
                aL_strLog.Add("**Error, Generic** " & FileXML & " " & ex.Message)
                aL_strLog.Add("")
            End Try


            Try
                Dim int_test2 As Integer = 0

                ' Import pattern: in automatic mode, download the file into the deposit folder; in
                ' either mode, import it if it exists; then move the local counter past the
                ' imported codes.
                If CheckImpNewAnag.IsChecked = True Then

                    FileXML = FileDir & "\" & FileNameNewAnag.Text
                    aL_strLog.Add("-------------------------------------------")
                    aL_strLog.Add("Inizio Gestione file " & FileXML)

                    '***Scarica file XML da WebAdmin
                    If Check_AllAutomatico.IsChecked = True Then
                        ' The old file is deleted first. If the download fails, no stale file from
                        ' an earlier run is left to be imported, and the existence check below
                        ' logs "**Error**" instead.
                        IOKill(FileXML)
                        aL_strLog.Add("   " & FileXML & " Inizio trasferimenti dati dal servizio " & Now)
                        ' Asks the service for customer records changed since the last-alignment
                        ' date, compressed when the zip option is on.
                        Dim str() As Byte = ServizioDatabase.UTL_EsportXML(LoginDataService, "WWW_CLIENTI", DateTimeGeaWeb_UltImpExp.DateValue, CheckGeaWeb_ZipImpExp.IsChecked.Value)
                        aL_strLog.Add("   " & FileXML & " Fine trasferimenti dati dal servizio " & Now)

                        Dim str1 As String = ConvByteArrayStr(str)
                        ' A reply whose first 18 characters are the service error marker is logged
                        ' and not written to disk.
                        If Mid(str1, 1, 18) = "* Service Error * " Then
                            aL_strLog.Add("   " & FileXML & " non scaricato dal servizio")
                        Else
                            IOWriteBinaryFile(FileXML, str)
                        End If

                    End If

                    '***Importa il file nel database
                    If IOExist(FileXML) Then

                        ' When zipped, UnZipFileImp moves FileXML to the extracted copy. For
                        ' example, deposit\WWW_CLIENTI.ZIP becomes deposit\WWW_CLIENTI.ZIP.XML,
                        ' and that is the file ImportaXML reads.
                        If CheckGeaWeb_ZipImpExp.IsChecked = True Then UnZipFileImp()

                        Dim Obj As New LormeTo.WWW_Clienti("", "")
                        int_test2 = Obj.ImportaXML(FileXML)
                        aL_strLog.Add("Importato " & FileXML)
                        aL_strLog.Add("   " & Traduci("Registrazioni importate") & " : " & Conv(int_test2, VariantType.String))

                        ' Copies the highest AN_COD now in WWW_CLIENTI into the counter row with
                        ' code "AW".
                        AggiornaProgressivi("WWW_CLIENTI", "AN_COD", "AW")
                    Else
                        aL_strLog.Add("**Error** " & FileXML & ", " & Traduci("File non trovato"))

                    End If



                    aL_strLog.Add("")
                End If
            Catch ex As Exception
                aL_strLog.Add("**Error, Generic** " & FileXML & " " & ex.Message)
                aL_strLog.Add("")
            End Try

            Try
                Dim int_test2 As Integer = 0

                ' Online orders follow the same download, import and counter steps as new
                ' customers, using the "WWW_ECOMMERCE" export key.
                If CheckImpOrdiniOnLine.IsChecked = True Then

                    FileXML = FileDir & "\" & FileNameOrdiniOnLine.Text
                    aL_strLog.Add("-------------------------------------------")
                    aL_strLog.Add("Inizio Gestione file " & FileXML)

                    '***Scarica file XML da WebAdmin
                    If Check_AllAutomatico.IsChecked = True Then
                        IOKill(FileXML)
                        aL_strLog.Add("   " & FileXML & " Inizio trasferimenti dati dal servizio " & Now)
                        Dim str() As Byte = ServizioDatabase.UTL_EsportXML(LoginDataService, "WWW_ECOMMERCE", DateTimeGeaWeb_UltImpExp.DateValue, CheckGeaWeb_ZipImpExp.IsChecked.Value)
                        aL_strLog.Add("   " & FileXML & " Fine trasferimenti dati dal servizio " & Now)

                        Dim str1 As String = ConvByteArrayStr(str)
                        If Mid(str1, 1, 18) = "* Service Error * " Then
                            aL_strLog.Add("   " & FileXML & " non scaricato dal servizio")
                        Else
                            IOWriteBinaryFile(FileXML, str)
                        End If

                    End If

                    '***Importa il file nel database
                    If IOExist(FileXML) Then

                        If CheckGeaWeb_ZipImpExp.IsChecked = True Then UnZipFileImp()

                        Dim Obj As New LormeTo.WWW_ECommerce
                        int_test2 = Obj.ImportaXML(FileXML)
                        aL_strLog.Add("Importato " & FileXML)
                        aL_strLog.Add("   " & Traduci("Registrazioni importate") & " : " & Conv(int_test2, VariantType.String))

                        ' Copies the highest TO_NUMERO in WWW_TECOMM into the counter row with
                        ' code "OE".
                        AggiornaProgressivi("WWW_TECOMM", "TO_NUMERO", "OE")
                    Else
                        aL_strLog.Add("**Error** " & FileXML & ", " & Traduci("File non trovato"))

                    End If



                    aL_strLog.Add("")
                End If
            Catch ex As Exception
                aL_strLog.Add("**Error, Generic** " & FileXML & " " & ex.Message)
                aL_strLog.Add("")
            End Try

            Try

                ' Logs in again and saves the service's latest working-monitor text beside the
                ' log. Any failure here is ignored and does not mark the run as failed.
                If SetDatiServizio() = True Then
                    Dim AL_linee As New ArrayList

                    Dim str As String = ServizioDatabase.Utl_GetLast_WORKING_MONITOR(LoginDataService)
                    AL_linee.Add(str)
                    IOWriteTextFile(FileLog & ".WM", AL_linee)
                End If
            Catch ex As Exception
                Dim msg_text As String = ""
            End Try


            ' The log is written, then its path is passed to ExecuteWinCmd so the user sees it
            ' before the final question.
            IOWriteTextFile(FileLog, aL_strLog)
            ExecuteWinCmd(FileLog, "")

            Dim ErroriPresenti As Boolean = False
            For Each riga As Object In aL_strLog
                ' The seven-character prefix matches both "**Error**" and "**Error, Generic**"
                ' lines.
                If Mid(CStr(riga), 1, 7) = "**Error" Then ErroriPresenti = True
            Next

            Dim msg_ok As String = Traduci("Operazione eseguita correttamente") & vbCrLf
            If ErroriPresenti Then msg_ok = Traduci("Operazione fallita") & vbCrLf
            ' Without skipped validation, a warning is added. Its tense depends on the mode: in
            ' automatic mode the service has already imported, and in manual mode it will import
            ' later.
            If CheckSaltaControlliValidazione.IsChecked = True Then

            Else
                msg_ok = msg_ok & Traduci("Attenzione !!") & " " & Traduci("Il servizio") & " "
                If Check_AllAutomatico.IsChecked = True Then
                    msg_ok = msg_ok & "ha importato"
                Else
                    msg_ok = msg_ok & "importerà"
                End If
                msg_ok = msg_ok & " solo le registrazioni che superano i controlli di validazione. " & vbCrLf
            End If

            msg_ok = msg_ok & Traduci("Si vuole salvare la data di oggi come ultimo allineamento ?")
            ' The default button is No. Only Yes sets the date to today; SalvaRegistry saves it on
            ' close, and the next run exports only records modified from today onward.
            If Wpf_MessageBox(msg_ok, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                DateTimeGeaWeb_UltImpExp.DateValue = Now.Date
            End If

        Catch ex As Exception

            Dim Err As New ClsB_Base.Errore
            ' Handles errors outside the per-block Try sections, for example a failure while
            ' writing the log, with the internal code 212.
            Err.ManagedInternalError("", Me.GetType.ToString, 212, Traduci("Operazione fallita"), Nothing, False)

        End Try


        Me.Cursor = Nothing

    End Sub

    ''' <summary>
    ''' Reads the highest value of NomeCampo by sorting that column in descending order and taking
    ''' the first row. It calls LeggiScriviTabellaProgressivi for CodiceTab, then writes the value
    ''' as text into TA_VALORE of the TA_PRGEST row with that code. An empty table leaves the
    ''' counter unchanged. NomeTabella and NomeCampo are concatenated into the SQL, so only the
    ''' fixed names used by RunSync are passed.
    ''' </summary>
    Public Sub AggiornaProgressivi(ByVal NomeTabella As String, ByVal NomeCampo As String, ByVal CodiceTab As String)

        Dim ExpSqlTemp As String = "SELECT " & NomeCampo & " FROM " & NomeTabella & " ORDER BY " & NomeCampo & " DESC"
        Dim Rec_Temp As New ClsB_Base.DBReader(Nothing, Nothing, ExpSqlTemp, False, Nothing, True)
        If (Rec_Temp.Read() = True) Then
            Dim Valore As String = Conv(Rec_Temp.FieldValue(NomeCampo), VariantType.String)
            LeggiScriviTabellaProgressivi("TA_PRGEST", CodiceTab, True, 0, 0)
            Dim uSql As String = "UPDATE TA_PRGEST SET TA_VALORE = " & CSQL(Valore, ClsB_Base.ConvSQL.IsString) & " WHERE TA_COD = " & CSQL(CodiceTab, ClsB_Base.ConvSQL.IsString)
            ExecuteSQL(uSql)
        End If
        Rec_Temp.Close()
        Rec_Temp = Nothing

    End Sub

    ''' <summary>
    ''' Reverses ZipExpFile for a downloaded file. FileZIP takes the downloaded path and FileXML
    ''' becomes that path plus ".XML". The archive is expected to hold ImpExp.XML, which is
    ''' extracted into the same folder and copied to the new FileXML. A failure logs "**Error**", so
    ''' the run reports failure.
    ''' </summary>
    Public Sub UnZipFileImp()

        Try
            FileZIP = FileXML
            FileXML = FileZIP & ".XML"
            Unzip(FileZIP)
            Dim PathTarget As String = IOFileProperty_Path(FileXML) & "\ImpExp.XML"
            IOFileCopy(PathTarget, FileXML)
            aL_strLog.Add(FileXML & " scompattato da " & FileZIP)
        Catch ex As Exception
            aL_strLog.Add("**Error** " & FileZIP & " NON scompattato correttamente.")
        End Try

    End Sub

    ''' <summary>
    ''' Copies the current FileXML to ImpExp.XML in the same folder, so the archive entry has the
    ''' same name whatever the entity, and zips it to FileXML plus ".ZIP". For example,
    ''' deposit\ANAG.XML gives deposit\ANAG.XML.ZIP. A failure logs "**Error**", and the caller's
    ''' upload of the missing archive then fails inside its own block.
    ''' </summary>
    Public Sub ZipExpFile()

        Try
            FileZIP = FileXML & ".ZIP"

            Dim TempFile As String = IOFileProperty_Path(FileXML) & "\ImpExp.XML"
            IOFileCopy(FileXML, TempFile)
            ZipFile(FileZIP, TempFile)

            aL_strLog.Add("Generato " & FileZIP)

        Catch ex As Exception
            aL_strLog.Add("**Error** " & FileZIP & " NON generato correttamente.")
        End Try

    End Sub


    ''' <summary>
    ''' Shows a warning that some providers may block compressed transfers. The import names switch
    ''' to .ZIP because the downloaded bytes are compressed when this option is on.
    ''' </summary>
    Private Sub CheckGeaWeb_ZipImpExp_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckGeaWeb_ZipImpExp.Checked
        Dim NOTA As String = ""
        NOTA = NOTA & Traduci("Attenzione !!") & vbCrLf & "Alcuni provider tra cui Aruba potrebbero non consentire l'invio e la ricezione di dati compressi."
        TextNote.Text = NOTA

        FileNameNewAnag.Text = "WWW_CLIENTI.ZIP"
        FileNameOrdiniOnLine.Text = "WWW_ORDINI.ZIP"
    End Sub


    ''' <summary>
    ''' Clears the warning and restores the plain .XML import names.
    ''' </summary>
    Private Sub CheckGeaWeb_ZipImpExp_UnChecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckGeaWeb_ZipImpExp.Unchecked
        Dim NOTA As String = ""
        TextNote.Text = NOTA
        SetFileName()
    End Sub

    ''' <summary>
    ''' Default names of the two downloaded import files inside the deposit folder.
    ''' </summary>
    Public Sub SetFileName()
        FileNameNewAnag.Text = "WWW_CLIENTI.XML"
        FileNameOrdiniOnLine.Text = "WWW_ORDINI.XML"
    End Sub

    ''' <summary>
    ''' Reports ready only when the login succeeded. The local-database panel is visible only in
    ''' that case and hidden otherwise.
    ''' </summary>
    Private Sub ButtonTest_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonTest.Click
        If SetDatiServizio() = True Then
            If SetDatiServizio_Test Then
                Messaggio("Servizio PRONTO")
                PanelPerDBLocal.Visibility = System.Windows.Visibility.Visible
                Exit Sub
            End If
        End If
        Messaggio("Servizio NON disponibile")
        PanelPerDBLocal.Visibility = System.Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Builds a fresh client on each call and logs in with the form's company, user and password.
    ''' It returns True only when Init_SetUser returns a non-empty user name; any exception gives
    ''' False with no message. Callers run it before each group of remote steps because it also
    ''' replaces LoginDataService.
    ''' </summary>
    Public Function SetDatiServizio() As Boolean
        Try
            SetDatiServizio_Test = False
            Dim UrlWebService As String = TxtGeaWeb_DbService.Text

            Try
                ServizioDatabase = New ClsB_Base.ServiceReference1.DbServiceSoapClient()
                ' If building the client or URI fails with a non-empty URL, the method returns
                ' False at once. With an empty URL it carries on, using the client's default
                ' endpoint.
                ServizioDatabase.Endpoint.Address = New System.ServiceModel.EndpointAddress(New System.Uri(UrlWebService))

                ' For an https URL, the BasicHttpBinding is switched to transport security; other
                ' URLs keep the binding's existing settings.
                If InStr(UCase(UrlWebService), "HTTPS:") > 0 Then
                    Dim binding As System.ServiceModel.BasicHttpBinding = ServizioDatabase.Endpoint.Binding
                    binding.Security.Mode = System.ServiceModel.BasicHttpSecurityMode.Transport
                    ServizioDatabase.Endpoint.Binding = binding
                End If
            Catch ex As Exception
                If UrlWebService <> "" Then Return False
            End Try

            LoginDataService = New ClsB_Base.ServiceReference1.LoginData
            ' This object only carries the culture into Init_SetUser and is then replaced by that
            ' call's result.
            LoginDataService.UserName = ""

            ' Takes the first two letters of the current culture: "it-IT" gives "IT", and any
            ' other culture, for example "de-DE", gives "EN".
            If UCase(Mid(System.Globalization.CultureInfo.CurrentCulture.ToString, 1, 2)) = "IT" Then
                LoginDataService.Culture = "IT"
            Else
                LoginDataService.Culture = "EN"
            End If

            LoginDataService = ServizioDatabase.Init_SetUser(TxtGeaWeb_Azienda.Text, "", TxtGeaWeb_UserName.Text, TxtGeaWeb_Password.Password, LoginDataService.Culture)
            If (LoginDataService.UserName <> "") Then
                If (Mid(LoginDataService.ReturnMessage, 1, 10) = "* ELECLI *") Then

                End If
                SetDatiServizio_Test = True
            Else
                ' A rejected login shows the service's own return message before returning False.
                ClsB_Base.Messaggio(LoginDataService.ReturnMessage)
                Return False
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the service's latest working-monitor text after a fresh login.
    ''' </summary>
    Private Sub BtnVerifica_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If SetDatiServizio() = True Then
            ClsB_Base.Messaggio(ServizioDatabase.Utl_GetLast_WORKING_MONITOR(LoginDataService))
        End If
    End Sub

    ''' <summary>
    ''' Uploads the whole local Access database to the service. It requires a passed service test, a
    ''' non-cloud Access-like connection, an existing file with an MDB extension in any case, and a
    ''' Yes answer, where No is the default. It logs in again before the copy. If the database file
    ''' does not exist, it returns silently.
    ''' </summary>
    Private Sub EsportaDBLocale(ByVal sender As Object, ByVal e As System.EventArgs)
        If SetDatiServizio_Test = False Then
            ClsB_Base.Messaggio("Il servizio potrebbe essere indisponibile. Riverificare.")
            Exit Sub
        End If

        Dim MsgErrore_DBLocale As String = Traduci("L'aggiornamento è disponibile solo per database Access Locali")
        If IsCloudConnection() = True Then ClsB_Base.Messaggio(MsgErrore_DBLocale) : Exit Sub
        If GetTipo_IsAccessLike() = False Then ClsB_Base.Messaggio(MsgErrore_DBLocale) : Exit Sub

        Me.Cursor = System.Windows.Input.Cursors.Wait

        Dim NomeAzienda As String = TxtGeaWeb_Azienda.Text
        Dim LocalDB As String = APPLICATION_DBNAME
        If IOExist(LocalDB) = True Then
            If UCase(IOFileProperty_Extension(LocalDB)) = "MDB" Then

                Dim msg_text As String = ""
                msg_text = msg_text & "Si sta per aggiornare il database del servizio web con il database locale. " & vbCrLf & vbCrLf
                msg_text = msg_text & "Prima di eseguire l'invio del database si raccomanda di interrompere qualsiasi attività su " & APPLICATION_NAME & " anche su altri PC connessi in rete." & vbCrLf & vbCrLf
                msg_text = msg_text & "Si vuole procedere alla copia del file " & LocalDB & " verso il servizio " & Conv(TxtGeaWeb_DbService.Text, VariantType.String) & " ?"
                If Wpf_MessageBox(msg_text, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                    If SetDatiServizio() = True Then
                        If SetDatiServizio_Test = True Then CopiaDatabasePerWebService(NomeAzienda, LocalDB)
                    End If
                End If

            Else
                ClsB_Base.Messaggio(MsgErrore_DBLocale)
            End If
        End If

        Me.Cursor = Nothing


    End Sub

    ''' <summary>
    ''' Uploads a copy of the database in blocks of 100000 bytes, each sent with its byte offset,
    ''' then asks the service to finalize the upload. Any block reply other than "ok" stops the
    ''' upload, shows the reply and resets the progress bar. A final value of "1" means success.
    ''' </summary>
    Public Sub CopiaDatabasePerWebService(NomeAzienda As String, LocalDB As String)

        Try

            If SetDatiServizio() = False Then
                Messaggio("Servizio non disponibile")
                Exit Sub
            End If

            ProgressBar_SetValue(UC_MenuBar.ProgressBar1, 1.0, True)
            ClsB_Base.Form.DoEvents()


            Dim DBFile As String = LocalDB
            ' Replaces every ".MDB" in the path, ignoring case, so C:\DATI\DB.MDB becomes
            ' C:\DATI\DB_COPY.MDB. The blocks are read from this copy, not from the live file.
            DBFile = Replace(DBFile, ".MDB", "_COPY.MDB", 1, -1, CompareMethod.Text)

            IOFileCopy(LocalDB, DBFile)
            Dim fInfo As New FileInfo(DBFile)
            Dim numBytes As Long = fInfo.Length

            Using file As FileStream = New FileStream(DBFile, FileMode.Open, FileAccess.Read)
                Dim buff As Integer = 0
                ' For a file of 250000 bytes, blocks start at offsets 0, 100000 and 200000. The
                ' last block holds 50000 bytes, and the progress bar reads 40 and then 80 after
                ' the first two blocks.
                While buff < numBytes
                    Dim MyByteArray As Byte() = CopiaDatabasePerWebService_FileReadBlock(DBFile, buff, 100000)
                    Dim AnswerMsg As String = ServizioDatabase.UTL_UploadDatabase_UploadBlock(LoginDataService, NomeAzienda, buff, MyByteArray)
                    If AnswerMsg <> "ok" Then
                        Messaggio(AnswerMsg)
                        ProgressBar_SetValue(UC_MenuBar.ProgressBar1, 0, False)
                        Exit Sub
                    End If
                    buff = buff + 100000
                    Try
                        Dim Perc As Integer = Int(buff / numBytes * 100)
                        ProgressBar_SetValue(UC_MenuBar.ProgressBar1, Perc, True)
                    Catch ex As Exception
                    End Try
                    ' Lets the UI repaint during the synchronous upload loop.
                    ClsB_Base.Form.DoEvents()
                End While
            End Using

            ' This call is made only after every block was acknowledged with "ok".
            Dim Answer As ClsB_Base.ServiceReference1.ServiceString = ServizioDatabase.UTL_UploadDatabase(LoginDataService, Nothing, NomeAzienda)
            If (Answer.Value = "1") Then
                ClsB_Base.Messaggio(Traduci("Operazione eseguita correttamente"))
            Else
                ClsB_Base.Messaggio(Answer.ReturnMessage & "User:" & Conv(LoginDataService.UserName, VariantType.String))
            End If

        Catch ex As Exception
            ClsB_Base.Messaggio(Traduci("Operazione fallita") & vbCrLf & ex.Message)
        End Try

        ProgressBar_SetValue(UC_MenuBar.ProgressBar1, 0, False)

    End Sub

    ''' <summary>
    ''' Opens the file for each call, seeks to position and reads at most length bytes. For example,
    ''' a 250000-byte file with position 200000 and length 100000 gives a 50000-byte array. When
    ''' position equals the file length, the array is empty.
    ''' </summary>
    Public Shared Function CopiaDatabasePerWebService_FileReadBlock(fileName As String, ByVal position As Long, ByVal length As Integer) As Byte()
        Dim fInfo As New FileInfo(fileName)
        Dim numBytes As Long = fInfo.Length

        Dim numBytesToRead As Long = Math.Min(length, (numBytes - position))
        ' Visual Basic array bounds are upper indexes, so subtracting one gives an array of
        ' exactly numBytesToRead bytes.
        Dim result(numBytesToRead - 1) As Byte
        Using stream As FileStream = File.OpenRead(fileName)
            stream.Seek(position, SeekOrigin.Begin)
            stream.Read(result, 0, result.Length)
            Return result
        End Using

    End Function

End Class
