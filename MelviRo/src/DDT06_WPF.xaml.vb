Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor
Imports IxleTro

Partial Public Class MaintenanceFeesWindow

    ''' <summary>
    ''' Columns the grid loads for each row. Several handlers read AS_CLIFOR, AS_CODART,
    ''' AS_DATAINIZIO, AS_DESCRART, AS_PREZZO and AS_SC1 to AS_SC3 back from the row views. When
    ''' variants are enabled, the Loaded handler appends AS_VAR.
    ''' </summary>
    Private SoloCampi As String() = {"AS_CLIFOR", "AN_ANAG.AN_RAGSOC", "AS_DATAINIZIO", "AS_CODART", "AS_DESCRART", "AS_DATA_PRIMO_GG_PERIODO", "AS_MESI", "AS_QTA", "AS_PREZZO", "AS_SC1", "AS_SC2", "AS_SC3", "AS_SERVIZIO_SOSPESO"}
    ''' <summary>
    ''' Reset to the key's default value before every reload. While the selection string is built,
    ''' it receives the client and article filters, but nothing in this class reads it back.
    ''' </summary>
    Private ListKey As Assistenza_Chiave
    ''' <summary>
    ''' Shared flag written by GetPKAssistenza. It is False when any key column could not be read
    ''' from the row. Callers must check it immediately after that call. GestioneRecord also checks
    ''' it on the FNewRecord path, where it still holds the result of the last GetPKAssistenza call
    ''' (True at construction).
    ''' </summary>
    Private GetPK_COlOK As Boolean = True

    Public Sub New()
        InitializeComponent()
        ' Both panels start collapsed. PanelSel is shown only at the end of the Loaded handler,
        ' after the filters are initialised.
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Visibility.Collapsed
        PanelAggAssistenza.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Wires the menu-bar and grid events, sets the default filters, and then either loads the grid
    ''' or leaves it waiting. The filters must be set before FGo runs, because ComponiSELEZ reads
    ''' them.
    ''' </summary>
    Private Sub DDT06_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        GlobalF35.SetWindow(Me, "Canoni Assistenza", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf Me.LV_Selection_Click
        ' Defaults the list to services that are not suspended.
        RBSospesiNO.IsChecked = True
        ALRINO.SetLinkTables(Me.LinkTableArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)
        ALRINO.SetLinkTables(Me.LinkTableForn, GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        ' The start-date range defaults to 2000 through 2100, so the date condition in
        ' ComponiSELEZ excludes nothing until the user narrows it.
        Me.DateTimeDaDataInizio.DateValue = Conv("01/01/2000", VariantType.Date)
        Me.DateTimeADataInizio.DateValue = Conv("31/12/2100", VariantType.Date)
        SetPanelAggAssistenza()
        ListKey = ListKey.GetKeyDefaultValue
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.Assistenza, New Assistenza)
        ' ReDim Preserve grows the array by one slot and keeps the existing names. The variant
        ' column is then both loaded and ordered on.
        If Gea.GBL_VARIANTI Then
            ReDim Preserve SoloCampi(UBound(SoloCampi) + 1)
            SoloCampi(UBound(SoloCampi)) = "AS_VAR"
        End If
        CreaBarraMenu()
        BtnAggPrezzi.Content = Traduci("Aggiorna Prezzo")
        BtnAggSconti.Content = Traduci("Aggiorna Sconti")
        BtnAggProvv.Content = Traduci("Aggiorna Provvigioni")
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            Dim SFatt As String = Traduci("Periodo relativo alla prossima fatturazione dei servizi")
            PanelFatt1.ToolTip = SFatt
            PanelFatt2.ToolTip = SFatt
            Dim SAgg As String = Traduci("Consente di fare operazioni massive di aggiornamento condizioni") & Chr(13) & Chr(10) & _
                                 Traduci("Se non si conosce esattamente il funzionamento dei comandi prima di procedere su tutte le registrazioni") & Chr(13) & Chr(10) & _
                                 Traduci("si consiglia di eseguire l'operazione solo su un piccolo numero di righe filtrandone la ricerca") & Chr(13) & Chr(10) & _
                                 Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI")
            Me.CheckBoxAggAssistenza.ToolTip = SAgg
            PanelAggAssistenza.ToolTip = SAgg
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & Chr(13) & Chr(10) & _
                                          Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If
        PanelSel.Visibility = Visibility.Visible
        ' With automatic loading off, the grid is only shown as waiting until the user triggers
        ' FGo from the menu bar.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    ''' <summary>
    ''' Builds the "Funzioni" menu. Each item is bound to a handler in this class. The two activity
    ''' items are added only when the first 15 characters of the company name, uppercased, equal one
    ''' fixed name.
    ''' </summary>
    Sub CreaBarraMenu()
        Dim SPUB As Boolean = True
        Dim MI As MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni")
        MI.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea Lista Indirizzi e Invio Email (Mass Mailing)", AddressOf InvioEmailConCOMU11EM, "Mail.png"))
        MI.Items.Add(GlobalF35.Wpf_SetMenuItem("Invio Email Avviso di Scadenza", AddressOf InviaScadenze, "Mail.png"))
        MI.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Anagrafica", AddressOf GestAnag01, "ICard.png"))
        MI.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Ticket", AddressOf GestCRM32, "JALNOREN.png"))
        If UCase(Mid(GetCOMPANY_NAME(), 1, 15)) = "BIANCHI ALBERTO" Then
            MI.Items.Add(GlobalF35.Wpf_SetMenuItem("Attività Cliente", AddressOf BF_VisuaAttivita, ""))
            MI.Items.Add(GlobalF35.Wpf_SetMenuItem("Attività Tutti i Clienti su CSV", AddressOf BF_CSVAttivita, ""))
        End If
        UC_MenuBar.AddMenu(MI)
    End Sub

    ''' <summary>
    ''' Opens the per-client activity text file for the single selected row with ExecuteWinCmd. The
    ''' count check guarantees the loop body runs exactly once.
    ''' </summary>
    Sub BF_VisuaAttivita()
        If Me.UC_ListWiew.ListView1.SelectedItems.Count <> 1 Then
            Messaggio("Selezionare la riga da gestire")
            Exit Sub
        End If
        For Each DRV As DataRowView In Me.UC_ListWiew.ListView1.SelectedItems
            DoEvents()
            Dim CliFor As String
            CliFor = Conv(DRV.Item("AS_CLIFOR"), VariantType.String)
            Dim FileAttivita As String = GetPath_Archivio("GNUSER") & "\" & "ACTIVITY_" & CliFor & ".TXT"
            ExecuteWinCmd(FileAttivita)
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' Builds one CSV line per grid row (all rows, not only the selection) from that client's
    ''' activity file. It writes the lines to ACTIVITY_ALL.TXT and opens the result.
    ''' </summary>
    Sub BF_CSVAttivita()
        Dim AR As New ArrayList
        For Each DRV As DataRowView In Me.UC_ListWiew.ListView1.Items
            DoEvents()
            Dim CliFor As String
            CliFor = Conv(DRV.Item("AS_CLIFOR"), VariantType.String)
            Dim Descri As String
            Descri = Conv(DRV.Item("AN_ANAG_AN_RAGSOC"), VariantType.String)
            Dim FileAttivita As String = GetPath_Archivio("GNUSER") & "\" & "ACTIVITY_" & CliFor & ".TXT"
            Dim Riga As String = ""
            ' Each line of the file is expected to carry the markers "-F", "-H" and "-TF". Lines
            ' without all three are skipped and leave a zero amount.
            Dim Vet As String() = IOReadTextFile(FileAttivita, False)
            Dim Conta As Integer = 0
            ' Sized to Vet.Count, so the indexes run from 0 to Count. Index 0 is never written,
            ' because Conta is incremented before use.
            Dim Importi(Vet.Count) As Single
            Dim Prec As Single = 0
            Dim DATA As String = ""
            For Each Riga In Vet
                Conta += 1
                ' DATA is overwritten on every line, so the CSV records the first six characters
                ' of the file's last line.
                DATA = Mid(Riga, 1, 6)
                Dim IF1 As Integer = InStr(Riga, "-F", CompareMethod.Binary)
                Dim IH1 As Integer = InStr(Riga, "-H", CompareMethod.Binary)
                Dim ITF1 As Integer = InStr(Riga, "-TF", CompareMethod.Binary)
                If IF1 > 0 And IH1 > 0 And ITF1 > 0 Then
                    ' F is the text between "-F" and "-H", and H is the text between "-H" and
                    ' "-TF". For a line containing "-F12-H3-TF", F = 12, H = 3, and TF is
                    ' Arrotonda(36).
                    Dim F As Single = Conv(Mid(Riga, IF1 + 2, IH1 - IF1 - 2), VariantType.Single)
                    Dim H As Single = Conv(Mid(Riga, IH1 + 2, ITF1 - IH1 - 2), VariantType.Single)
                    Dim TF As Single = Arrotonda(F * H)
                    ' Stores the increase over the previous parsed line rather than the running
                    ' total. Totals of 36 then 50 give amounts 36 and 14.
                    Importi(Conta) = Arrotonda(TF - Prec)
                    Prec = TF
                Else
                End If
            Next
            Dim STR As String = ""
            STR &= DATA & ";"
            STR &= CliFor & ";"
            STR &= Descri & ";"
            Dim I As Integer = Vet.Count
            ' Writes the amounts from the last line backwards. The exit fires after writing the
            ' index below Count-24: with 30 lines, indexes 30 down to 5 are written. With 24 lines
            ' or fewer, every index down to 1 is written.
            For Conta = I To 1 Step -1
                STR &= ConvNSFormat(Importi(Conta)) & ";"
                If Conta < Vet.Count - 24 Then
                    Exit For
                End If
            Next
            AR.Add(STR)
        Next
        Dim FATT As String = GetPath_Archivio("GNUSER") & "\" & "ACTIVITY_ALL.TXT"
        IOWriteTextFile(FATT, AR)
        ExecuteWinCmd(FATT)
    End Sub

    ''' <summary>
    ''' Starts the CRM32 form from an external assembly, passing the selected row's client code as
    ''' the key.
    ''' </summary>
    Sub GestCRM32()
        If Me.UC_ListWiew.ListView1.SelectedItems.Count <> 1 Then
            Messaggio("Selezionare la riga da gestire")
            Exit Sub
        End If
        Dim KEY As String = ""
        For Each DRV As DataRowView In Me.UC_ListWiew.ListView1.SelectedItems
            DoEvents()
            KEY = Conv(DRV.Item("AS_CLIFOR"), VariantType.String)
            Exit For
        Next
        StartFormFromAssembly("JALNOREN.DLL", "CRM32", KEY)
    End Sub

    ''' <summary>
    ''' Opens the client-registry form for the one selected row's AS_CLIFOR.
    ''' </summary>
    Sub GestAnag01()
        If Me.UC_ListWiew.ListView1.SelectedItems.Count <> 1 Then
            Messaggio("Selezionare la riga da gestire")
            Exit Sub
        End If
        Dim KEY As String = ""
        For Each DRV As DataRowView In Me.UC_ListWiew.ListView1.SelectedItems
            DoEvents()
            KEY = Conv(DRV.Item("AS_CLIFOR"), VariantType.String)
            ALRINO.FormGestioneAnagrafica(KEY)
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' Collects email addresses from the selected rows, or from every row when nothing is selected.
    ''' It writes them one per line to a per-user file in the export folder and hands that file to
    ''' the email form.
    ''' </summary>
    Private Sub InvioEmailConCOMU11EM()
        Dim SL As System.Collections.IList = Nothing
        If Me.UC_ListWiew.ListView1.SelectedItems.Count > 0 Then
            SL = Me.UC_ListWiew.ListView1.SelectedItems
        Else
            SL = Me.UC_ListWiew.ListView1.Items
        End If

        Dim Mex As String = Traduci("Sta per essere preparata una lista con gli indirizzi email delle anagrafiche selezionate") & Chr(13) & Chr(10)
        Mex &= Traduci("Al termine verrà riproposta la finestra per selezionare il contenuto della email per la spedizione") & Chr(13) & Chr(10)
        Mex &= Traduci("Per rendere più veloce questa operazione l'indirizzo email dovrebbe essere presente nella griglia") & Chr(13) & Chr(10)
        Mex &= Traduci("Si vuole procedere ?") & Chr(13) & Chr(10)
        If Wpf_MessageBox(Mex, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Forms.DialogResult.Yes Then
            Me.Cursor = Cursors.Wait
            Dim FILE As String = GetPath_Export("") & "\" & "LISTA_EM_" & GBLUSER_NAME & ".TXT"
            Dim AR As New ArrayList

            Dim COLL As New Collection
            ClearCollection(COLL)
            For Each DRV As System.Data.DataRowView In SL
                DoEvents()
                Dim EMAIL As String = ""
                ' Reading AN_EMAIL throws when that column is not loaded in the grid. The fallback
                ' then loads the client registry by AS_CLIFOR, which is slower per row.
                Try
                    EMAIL = Conv(DRV.Item("AN_EMAIL"), VariantType.String)
                Catch ex As Exception
                    Try
                        Dim CODICE As String = Conv(DRV.Item("AS_CLIFOR"), VariantType.String)
                        Dim ANAG As New Anag(CODICE)
                        EMAIL = Conv(ANAG.DatiAnag.EMail, VariantType.String)
                    Catch ex1 As Exception
                        ' With neither column available, the whole operation stops and nothing is
                        ' written.
                        Messaggio(Traduci("Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui") & Chr(13) & Chr(10) _
                                  & Traduci("l'indirizzo email oppure il codice"))
                        Me.Cursor = Nothing
                        Exit Sub
                    End Try
                End Try
                ' Blank addresses are skipped. Duplicates are kept, since every non-empty value is
                ' added.
                If Conv(EMAIL, VariantType.String) <> "" Then
                    AR.Add(EMAIL)
                End If
            Next
            Me.Cursor = Nothing
            If AR.Count > 0 Then
                IOWriteTextFile(FILE, AR)
                ALRINO.FormInvioEMail(FILE)
            Else
                Messaggio("Nessun indirizzo email presente nelle righe selezionate")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends an expiry reminder for each selected service row. Failures are collected into ARR and
    ''' shown afterwards as a log file instead of stopping the loop.
    ''' </summary>
    Public Sub InviaScadenze()
        If Me.UC_ListWiew.ListView1.SelectedItems.Count < 1 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If
        ' ARR(0) stays empty as a placeholder, and failures are appended from index 1. UBound(ARR)
        ' > 0 therefore means at least one failure.
        Dim ARR(0) As String
        Dim OK As Boolean = True
        Dim ScadenzaDes As String = ""
        Try
            Dim SRIS As String = Traduci("Questa funzione invierà una email di promemoria della scadenza delle righe selezionate") & Chr(13) & Chr(10)
            SRIS &= Traduci("Si vuole procedere ?") & Chr(13) & Chr(10)
            If Wpf_MessageBox(SRIS, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Forms.DialogResult.Yes Then
                Me.Cursor = Cursors.Wait
                ' ToList copies the selection before the loop, so DoEvents and grid changes during
                ' sending do not alter what is enumerated.
                For Each DRV As DataRowView In Me.UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                    DoEvents()
                    Dim PK As New Assistenza_Chiave
                    PK = GetPKAssistenza(DRV)
                    ' A missing key column aborts the remaining rows. Reminders already sent stay
                    ' sent.
                    If GetPK_COlOK = False Then
                        Messaggio(Traduci("Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui") & Chr(13) & Chr(10) _
                                  & Traduci("Cliente, Articolo, Variante e Data Inizio"))
                        Me.Cursor = Nothing
                        LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
                        Exit Sub
                    End If
                    Dim ASS As New Assistenza(PK)
                    ScadenzaDes = "Scadenza Assistenza codice " & Conv(PK.CliFor, VariantType.String) & " del " & Conv(PK.DataFatturazione, VariantType.String)
                    LabelEstr_SetText(UC_MenuBar.LabelEstr, ScadenzaDes)
                    DoEvents()
                    Dim MailTo As String = ""
                    ' Same column fallback as the mass-mailing function: the grid's AN_EMAIL
                    ' first, then the client registry read by PK.CliFor.
                    Try
                        MailTo = Conv(DRV.Item("AN_EMAIL"), VariantType.String)
                    Catch ex As Exception
                        Try
                            Dim ANAG As New AnagRead(PK.CliFor, "*")
                            MailTo = Conv(ANAG.DatiAnag.EMail, VariantType.String)
                        Catch ex1 As Exception
                            Messaggio(Traduci("Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui") & Chr(13) & Chr(10) _
                                      & Traduci("l'indirizzo email oppure il codice"))
                            Me.Cursor = Nothing
                            Exit Sub
                        End Try
                    End Try
                    ' The address must be non-empty and pass ControllaEmail. Otherwise the row is
                    ' logged as missing an email.
                    If ControllaEmail(Conv(MailTo, VariantType.String)) And Conv(MailTo, VariantType.String) <> "" Then
                        Dim MESS As String = ""
                        MESS = ASS.InviaAvvisoScadenza(True, False)
                        Dim SUBJ As String = CampoMemoRigaColonna(MESS, 1, 1, Chr(9))
                        Dim BODY As String = MESS
                        Dim RiM As Integer = 0
                        Dim NRM As Integer = NRigheCampoMemo(BODY)
                        MESS = ""
                        For RiM = 2 To NRM
                            Dim Riga As String = CampoMemoRigaColonna(BODY, RiM, 1, Chr(9))
                            MESS &= Riga & Chr(13) & Chr(10)
                        Next

                        Dim IS_SEND As Integer = Gea.InvioEMail_e_LogComunicazione(COMPANY_EMAIL, Conv(MailTo, VariantType.String), SUBJ, MESS, "", "", "", "", False, False, False)
                        ' Only a zero return is treated as success. Any other value is logged as a
                        ' generic mail error.
                        If IS_SEND = 0 Then
                        Else
                            ReDim Preserve ARR(UBound(ARR) + 1)
                            ARR(UBound(ARR)) = "Invio non riuscito " & ScadenzaDes & " : errore generico sulla posta elettronica"
                        End If
                    Else
                        ReDim Preserve ARR(UBound(ARR) + 1)
                        ARR(UBound(ARR)) = "Invio non riuscito " & ScadenzaDes & " : " & PK.CliFor & ", " & Traduci("Indirizzo email mancante")
                    End If
                Next
                Me.Cursor = Nothing
            End If
        Catch ex As Exception
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing
            Messaggio(Traduci("Operazione fallita") & " : " & ScadenzaDes)
        End Try
        Try
            If UBound(ARR) > 0 Then
                ' The file name uses date plus hour, minute and second without zero padding. At
                ' 9:05:03, for example, the suffix is "953".
                Dim FILE As String = GetPath_Log("") & "\" & "Errori_Elenco_ScadenzeAssistenza_" & ConvD_AAAAMMGG(Now, False) & "_" & Now.Hour & Now.Minute & Now.Second & ".txt"
                IOWriteTextFile(FILE, ARR, False)
                ExecuteWinCmd(FILE)
            End If
        Catch ex As Exception
        End Try
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Builds the service key from a grid row: article, start date, client, description and, when
    ''' present, variant. Each field is read in its own Try, so one missing column does not hide the
    ''' others.
    ''' </summary>
    Function GetPKAssistenza(ByVal DRV As DataRowView) As Assistenza_Chiave
        ' Reset on every call, so the flag describes only this row.
        GetPK_COlOK = True
        Dim RVAL As Assistenza_Chiave
        RVAL = New Assistenza_Chiave
        Try
            ' The filter text is assigned first. If the row lacks AS_CODART, the key keeps the
            ' filter's article code, and the flag reports the failure.
            RVAL.CodArt = Conv(LinkTableArt.TxtCod.Text, VariantType.String)
            RVAL.CodArt = Conv(DRV.Item("AS_CODART"), VariantType.String)
        Catch ex As Exception
            GetPK_COlOK = False
        End Try
        Try
            ' Fallback of today's date when AS_DATAINIZIO is not loaded.
            RVAL.DataFatturazione = Now.Date
            RVAL.DataFatturazione = Conv(DRV.Item("AS_DATAINIZIO"), VariantType.Date)
        Catch ex As Exception
            GetPK_COlOK = False
        End Try
        Try
            RVAL.CliFor = Conv(LinkTableForn.TxtCod.Text, VariantType.String)
            RVAL.CliFor = Conv(DRV.Item("AS_CLIFOR"), VariantType.String)
        Catch ex As Exception
            GetPK_COlOK = False
        End Try
        Try
            RVAL.Descri = ""
            RVAL.Descri = Conv(DRV.Item("AS_DESCRART"), VariantType.String)
        Catch ex As Exception
            GetPK_COlOK = False
        End Try
        ' A missing AS_VAR column counts as an error only when variants are enabled. Otherwise the
        ' variant stays empty.
        Try
            RVAL.Var = ""
            RVAL.Var = Conv(DRV.Item("AS_VAR"), VariantType.String)
        Catch ex As Exception
            If Gea.GetGBL_VARIANTI Then
                GetPK_COlOK = False
            End If
        End Try
        Return RVAL
    End Function

    ''' <summary>
    ''' The new record starts from the default key. GestioneRecord then fills client and article
    ''' from the filter boxes.
    ''' </summary>
    Public Sub FNewRecord()
        Dim PK As New Assistenza_Chiave
        PK = PK.GetKeyDefaultValue
        GestioneRecord(PK, True)
    End Sub

    ''' <summary>
    ''' Opens the single currently selected row exactly as a grid click would.
    ''' </summary>
    Public Sub FOpenRecord()
        If Me.UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = CType(Me.UC_ListWiew.ListView1.SelectedItem, DataRowView)
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire")
            Exit Sub
        End If
    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim PK As New Assistenza_Chiave
        PK = GetPKAssistenza(DRV)
        GestioneRecord(PK, False)
    End Sub

    ''' <summary>
    ''' Opens the service detail window modally for the given key. When it closes with a True
    ''' result, only the grid's data set is reloaded.
    ''' </summary>
    Sub GestioneRecord(ByVal PK As Assistenza_Chiave, ByVal IsInsert As Boolean)
        ' For edits, this flag was just set by GetPKAssistenza. For inserts, it holds whatever the
        ' previous call left.
        If GetPK_COlOK = False Then
            Messaggio(Traduci("Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui") & Chr(13) & Chr(10) _
                     & Traduci("Cliente, Articolo, Variante e Data Inizio") & Chr(13) & Chr(10) _
                     & Traduci("Se non usate disattivare l'opzione 'Varianti' dalle Impostazioni"))
            Exit Sub
        End If
        If IsInsert = True Then
            PK.CliFor = Conv(LinkTableForn.TxtCod.Text, VariantType.String)
            PK.CodArt = Conv(LinkTableArt.TxtCod.Text, VariantType.String)
        End If
        ' DialogResult is nullable, so a window closed without setting it counts as not confirmed.
        Dim DDT02 As ServiceInvoiceWindow = New ServiceInvoiceWindow(PK, IsInsert)
        DDT02.Owner = Me
        DDT02.ShowDialog()
        If DDT02.DialogResult Then
            FGo(False, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the WHERE and ORDER BY text shared by grid loading and the bulk-discount and
    ''' bulk-commission updates.
    ''' </summary>
    Function ComponiSELEZ() As String
        Dim SELEZ As String = ""
        ' "0 = 0" lets every following condition start with AND, whichever filters are empty.
        SELEZ = "WHERE 0 = 0"
        SELEZ &= " AND AS_DATAINIZIO BETWEEN " & DBFunct.CSQL(Conv(DateTimeDaDataInizio.DateValue, VariantType.Date), ConvSQL.Data, False)
        SELEZ &= " AND " & DBFunct.CSQL(Conv(DateTimeADataInizio.DateValue, VariantType.Date), ConvSQL.Data, False)
        Dim KEY As String
        KEY = LinkTableForn.TxtCod.Text
        If KEY <> "" Then
            SELEZ &= " AND AS_CLIFOR = " & DBFunct.CSQL(KEY, ConvSQL.Stringa, False)
            ListKey.CliFor = KEY
        End If
        KEY = LinkTableArt.TxtCod.Text
        If KEY <> "" Then
            SELEZ &= " AND AS_CODART = " & DBFunct.CSQL(KEY, ConvSQL.Stringa, False)
            ListKey.CodArt = KEY
        End If
        ' Only one of the two radio buttons adds a condition. When neither is checked, suspended
        ' and active rows are both listed.
        If RBSospesiSI.IsChecked Then SELEZ &= " AND AS_SERVIZIO_SOSPESO = " & DBFunct.CSQL(True, ConvSQL.Booleano, False)
        If RBSospesiNO.IsChecked Then SELEZ &= " AND AS_SERVIZIO_SOSPESO = " & DBFunct.CSQL(False, ConvSQL.Booleano, False)
        KEY = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If KEY <> "" Then
            ' The user's free SQL is wrapped in parentheses so an OR inside it stays inside the
            ' AND chain. With client C1 and text "A OR B", the result is "... AND AS_CLIFOR = 'C1'
            ' AND (A OR B) ORDER BY ...".
            SELEZ &= " AND (" & KEY & ")"
        End If
        SELEZ &= " ORDER BY AS_CLIFOR, AS_DATAINIZIO, AS_CODART, AS_DESCRART, AS_VAR"
        Return SELEZ
    End Function

    ''' <summary>
    ''' Reloads the grid from the current filters. ReloadDataSetOnly refreshes only the data, and is
    ''' used after edits and bulk updates. Otherwise the full LoadGridWpf runs, with the
    ''' collection-manager option passed through.
    ''' </summary>
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        ListKey = ListKey.GetKeyDefaultValue
        Dim SELEZ As String = ComponiSELEZ()
        If SELEZ = "" Then Exit Sub
        Dim Assistenza As New Assistenza
        If ReloadDataSetOnly Then
            Assistenza.LoadGridWpf_ReloadDataSet(Me.UC_ListWiew, SELEZ, SoloCampi)
        Else
            Assistenza.LoadGridWpf(Me.UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager)
        End If
    End Sub

    Private Sub CheckBoxAggAssistenza_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckBoxAggAssistenza.Unchecked
        SetPanelAggAssistenza()
    End Sub

    Private Sub CheckBoxAggAssistenza_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckBoxAggAssistenza.Checked
        SetPanelAggAssistenza()
    End Sub

    ''' <summary>
    ''' Shows or hides the bulk-update panel. Each time it is shown, every input is reset to its
    ''' default: zero markup, discounts and commissions, with a rounding step of 0,01.
    ''' </summary>
    Public Sub SetPanelAggAssistenza()
        If CheckBoxAggAssistenza.IsChecked Then
            PanelAggAssistenza.Visibility = Visibility.Visible
            TxtRicarico.Text = "0"
            TxtArrotondamento.Text = "0,01"
            TxtSc1.Text = "0"
            TxtSc2.Text = "0"
            TxtSc3.Text = "0"
            TxtProvvAg.Text = "0"
            TxtProvvSub.Text = "0"
            ' The commission button is collapsed when commissions are disabled. Nothing in this
            ' class makes it visible again.
            If Gea.GBL_PROVVIGIONI = False Then
                BtnAggProvv.Visibility = Visibility.Collapsed
            End If
        Else
            PanelAggAssistenza.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Applies the markup percentage to the price of each selected row and saves each service
    ''' individually. The grid's AS_PREZZO is the starting value, so the price shown in the grid is
    ''' the one marked up.
    ''' </summary>
    Private Sub BtnAggPrezzi_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAggPrezzi.Click
        If Me.UC_ListWiew.ListView1.SelectedItems.Count < 1 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If
        Dim SRIS As String
        SRIS = Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & Chr(13) & Chr(10)
        SRIS &= Traduci("Stanno per essere modificati i prezzi su tutte le righe selezionate") & Chr(13) & Chr(10)
        SRIS &= Traduci("Ad esse sarà applicato un ricarico del") & " " & Conv(TxtRicarico.Text, VariantType.String) & "%" & Chr(13) & Chr(10)
        SRIS &= Traduci("Si vuole procedere ?") & Chr(13) & Chr(10)
        If Wpf_MessageBox(SRIS, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Forms.DialogResult.Yes Then
            For Each DRV As DataRowView In Me.UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                DoEvents()
                Dim PRE As Double = 0
                Dim SC1 As Single = 0
                Dim SC2 As Single = 0
                Dim SC3 As Single = 0
                ' Price and all three discounts must be loaded in the grid. The first row missing
                ' any of them stops the update, and rows already saved stay changed.
                Try
                    PRE = Conv(DRV.Item("AS_PREZZO"), VariantType.Double)
                    SC1 = Conv(DRV.Item("AS_SC1"), VariantType.Single)
                    SC2 = Conv(DRV.Item("AS_SC2"), VariantType.Single)
                    SC3 = Conv(DRV.Item("AS_SC3"), VariantType.Single)
                Catch ex As Exception
                    Wpf_MessageBox("Per poter eseguire questa funzione devono essere visualizzati il prezzo e gli sconti")
                    Exit Sub
                End Try
                Dim PK As New Assistenza_Chiave
                PK = GetPKAssistenza(DRV)
                If GetPK_COlOK = False Then
                    Messaggio(Traduci("Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui") & Chr(13) & Chr(10) _
                              & Traduci("Cliente, Articolo, Variante e Data Inizio"))
                    LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
                    Exit Sub
                End If
                LabelEstr_SetText(UC_MenuBar.LabelEstr, "Codice : " & Conv(PK.CliFor, VariantType.String) & " " & Conv(PK.DataFatturazione, VariantType.String))
                Dim ASS As New Assistenza(PK)
                ' Markup example: a price of 100 with TxtRicarico 10 becomes 100 + 100*10/100 =
                ' 110. The result is then passed to Arrotonda with the step from
                ' TxtArrotondamento.
                PRE += (PRE * Conv(TxtRicarico.Text, VariantType.Single)) / 100
                PRE = Arrotonda(PRE, Conv(TxtArrotondamento.Text, VariantType.Single))
                ASS.Pre.Prezzo = PRE
                Call ASS.Salva(True, Nothing)
            Next
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            FGo(False, True)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the price update, this acts on every row matching the current filters, not on the
    ''' selection.
    ''' </summary>
    Private Sub BtnAggSconti_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAggSconti.Click
        Dim SELEZ As String = ComponiSELEZ()
        If SELEZ = "" Then Exit Sub
        Dim SRIS As String
        SRIS = Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & Chr(13) & Chr(10)
        SRIS &= Traduci("Stanno per essere modificati gli sconti su tutte le righe visualizzate") & Chr(13) & Chr(10)
        SRIS &= Traduci("Si vuole procedere ?") & Chr(13) & Chr(10)
        If Wpf_MessageBox(SRIS, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Forms.DialogResult.Yes Then
            ' Only the WHERE part is passed to AggiornaSconti, so the ORDER BY tail added by
            ' ComponiSELEZ is cut off.
            Dim I As Integer = InStr(SELEZ, "ORDER BY", CompareMethod.Binary)
            If I > 0 Then
                SELEZ = Mid(SELEZ, 1, I - 1)
            End If
            Dim ASS As New Assistenza
            ' The three discount boxes are converted to Single. Their values, zero by default, are
            ' what AggiornaSconti receives.
            ASS.AggiornaSconti(SELEZ, Conv(TxtSc1.Text, VariantType.Single), Conv(TxtSc2.Text, VariantType.Single), Conv(TxtSc3.Text, VariantType.Single))
            FGo(False, True)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the discount update: the filter's WHERE part without ORDER BY, with agent and
    ''' sub-agent commission values from the panel, applied to all matching rows.
    ''' </summary>
    Private Sub BtnAggProvv_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAggProvv.Click
        Dim SELEZ As String = ComponiSELEZ()
        If SELEZ = "" Then Exit Sub
        Dim SRIS As String
        SRIS = Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & Chr(13) & Chr(10)
        SRIS &= Traduci("Stanno per essere modificate le provvigioni su tutte le righe visualizzate") & Chr(13) & Chr(10)
        SRIS &= Traduci("Si vuole procedere ?") & Chr(13) & Chr(10)
        If Wpf_MessageBox(SRIS, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Forms.DialogResult.Yes Then
            Dim I As Integer = InStr(SELEZ, "ORDER BY", CompareMethod.Binary)
            If I > 0 Then
                SELEZ = Mid(SELEZ, 1, I - 1)
            End If
            Dim ASS As New Assistenza
            ASS.AggiornaProvvigioni(SELEZ, Conv(TxtProvvAg.Text, VariantType.Single), Conv(TxtProvvSub.Text, VariantType.Single))
            FGo(False, True)
        End If
    End Sub


End Class
