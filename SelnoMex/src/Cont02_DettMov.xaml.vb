' A WPF dialog edits one line of a bookkeeping movement: the account, the debit and credit
' amounts, a description, a matching-document reference, VAT data and a cost-centre split. The
' public fields must be set before the window is shown, because the Loaded handler copies Riga
' into the controls through AssociaControlli(Input). OK validates the account, rounds the amounts
' and copies the controls back into Riga through AssociaControlli(Output). Which panels and menu
' entries appear depends on the account code and on Causale. The menu actions find or create
' fixed-asset and deferral records keyed on NumDoc and CliFor, then open their own dialogs.
Imports System.Windows
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_Base.Settings
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.GlobForm
Imports ClsB_Base.DBFunct
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor
Imports ClsB_BaseUC

Public Class RigaMovimentoWindow
    ''' <summary>
    ''' The row being edited: it is read into the controls on Loaded and overwritten only when OK
    ''' succeeds, so it must be assigned before the window loads.
    ''' </summary>
    Public Riga As MovimentiContabilita_Riga
    Public NumMov As Long
    Public Causale As String
    Public DataComp As Date
    ''' <summary>
    ''' The external document number and date that the asset and deferral lookups match on; the
    ''' Cespite and Risconto routines read its members directly, so it must be set before those menu
    ''' items are used.
    ''' </summary>
    Public NumDoc As GEA_Numero_Esterno
    ''' <summary>
    ''' The customer or supplier code that filters the asset-purchase and deferral lookups and is
    ''' stored on any record they create.
    ''' </summary>
    Public CliFor As String

    ''' <summary>
    ''' Causale is set before CreaBarraMenu runs, so the menu reflects it only when it comes through
    ''' iCausale; assigning the field after construction does not rebuild the menu.
    ''' </summary>
    Public Sub New(Optional ByVal iCausale As String = "", Optional ByVal StartControp As String = "")
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        If iCausale <> "" Then
            Causale = iCausale
        End If
        SetWindow(Me, "Righe Movimento di Prima Nota", True)
        VerificaCodiceIdentificazione(False)
        '****************************************
        ' Inizio preparazione menu operatività rapida
        '****************************************
        UC_MenuBarPopup.SetControl(False, True, False)
        ' The menu bar's save and exit commands go through the same handlers as the buttons, so
        ' saving from the menu gets the same validation and rounding.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        CreaBarraMenu()
        '****************************************
        ' Fine preparazione menu operatività rapida
        '****************************************

        SetLinkTables(LinkTableCodPC, GEA_SetLinkTable.Contropartita, "", "", True, True)
        AddHandler LinkTableCodPC.CodChanged, AddressOf CodPCChanged

        SetComboBox_Esenzione(ComboEsenz)
        SetComboBox_Esenzione(ComboRaggrIVA)

        ' Initial layout: the VAT and matching-document panels stay hidden until an account is
        ' chosen, while the split panel is visible, so RidimensionaForm starts at the wide size.
        PanelIva.Visibility = Visibility.Hidden
        PanelRipartizioneDALRIVIK.Visibility = Visibility.Visible
        PanelPartita.Visibility = Visibility.Hidden
        ' A preset account passed by the caller runs the same panel logic as a user change, with
        ' no data row.
        If StartControp <> "" Then
            CodPCChanged(StartControp, Nothing)
        End If
        RidimensionaForm()
    End Sub

    ''' <summary>
    ''' Fills the controls from Riga once the window is loaded, which is why Riga has to be assigned
    ''' beforehand.
    ''' </summary>
    Private Sub CONT02DT_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        AssociaControlli(GlobalIOMode.Input)
        Wait(0.1)
    End Sub

    ''' <summary>
    ''' The VAT panel needs two things: the code must equal one of the two VAT accounts, and Causale
    ''' must lie in the customer-invoice or supplier-invoice range. These are string comparisons, so
    ''' the ranges are lexical, and an empty Causale sorts below any non-empty bound and never
    ''' matches. The matching-document check reads the text box, not Cod.
    ''' </summary>
    Public Sub CodPCChanged(ByVal Cod As String, ByVal DR As DataRow)
        PanelIva.Visibility = Visibility.Hidden
        If Cod = GBL_CONTOIVAVEND Or Cod = GBL_CONTOIVAACQ Then

            If Causale >= GBL_PRIMACAUSCONTFATTCLI And Causale <= GBL_ULTIMACAUSCONTFATTCLI Then
                PanelIva.Visibility = Visibility.Visible
            End If

            If Causale >= GBL_PRIMACAUSCONTFATTFOR And Causale <= GBL_ULTIMACAUSCONTFATTFOR Then
                PanelIva.Visibility = Visibility.Visible
            End If
        End If
        ' Mid takes as many leading characters as the master prefix has, so any code that starts
        ' with the customer or supplier prefix shows the matching-document panel. A code shorter
        ' than the prefix yields a shorter string and fails the match.
        If Mid(LinkTableCodPC.TxtCod.Text, 1, Len(GBL_MASTROCLIENTE)) = GBL_MASTROCLIENTE Then
            PanelPartita.Visibility = Visibility.Visible
        ElseIf Mid(LinkTableCodPC.TxtCod.Text, 1, Len(GetGBL_MASTROFORNITORE)) = GetGBL_MASTROFORNITORE Then
            PanelPartita.Visibility = Visibility.Visible
        Else
            PanelPartita.Visibility = Visibility.Hidden
        End If
        RidimensionaForm()
    End Sub

    ''' <summary>
    ''' With either the VAT panel or the split panel visible the window needs 720 units for the
    ''' extra columns; otherwise it shrinks to 430.
    ''' </summary>
    Public Sub RidimensionaForm()
        If PanelIva.Visibility = Visibility.Visible Or PanelRipartizioneDALRIVIK.Visibility = Visibility.Visible Then
            Me.Width = 720
        Else
            Me.Width = 430
        End If
    End Sub

    '************************************************************************************
    '* Barra Menu Funzioni
    '************************************************************************************
    Public Sub CreaBarraMenu()
        Dim MenuItem1 As System.Windows.Controls.MenuItem
        MenuItem1 = Wpf_SetMenuItem("Funzioni")
        MenuItem1.Foreground = Brushes.Navy
        MenuItem1.FontWeight = FontWeights.Bold
        ' Supplier-invoice causals offer asset purchase and deferred cost, customer-invoice
        ' causals offer asset sale and deferred revenue, and the cost-centre split is offered for
        ' every causal.
        If Causale >= GBL_PRIMACAUSCONTFATTFOR And Causale <= GBL_ULTIMACAUSCONTFATTFOR Then
            MenuItem1.Items.Add(Wpf_SetMenuItem("Registra Acquisto Cespite", AddressOf Cespite_Acquisto))
            MenuItem1.Items.Add(Wpf_SetMenuItem("Registra Risconto del Costo", AddressOf Risconto_Costo))
        End If
        If Causale >= GBL_PRIMACAUSCONTFATTCLI And Causale <= GBL_ULTIMACAUSCONTFATTCLI Then
            MenuItem1.Items.Add(Wpf_SetMenuItem("Registra Vendita Cespite", AddressOf Cespite_Vendita))
            MenuItem1.Items.Add(Wpf_SetMenuItem("Registra Risconto del Ricavo", AddressOf Risconto_Ricavo))
        End If
        MenuItem1.Items.Add(Wpf_SetMenuItem("Crea Ripartizione per Centri di Costo", AddressOf IMPOxDALRIVIK))
        UC_MenuBarPopup.AddMenu(MenuItem1)
    End Sub

    ''' <summary>
    ''' A single routine serves both directions: Input copies each Riga member into its control,
    ''' Output copies each control back. The last argument names the field key used for that
    ''' control.
    ''' </summary>
    Public Sub AssociaControlli(ByVal Direction As GlobalIOMode)
        BindControl(Direction, Riga.CodPC, LinkTableCodPC, 0, , "DM_CODPC")

        BindControl(Direction, Riga.ImpDare, TextImpDare, 0, , "DM_IMPDARE")
        BindControl(Direction, Riga.ImpAvere, TextImpAvere, 0, , "DM_IMPAVERE")
        BindControl(Direction, Riga.Descri, TextDescri, 50, , "DM_DESCRI")

        BindControl(Direction, Riga.Num_Partita.Serie, Text_Partita_Serie, 0, , "DM_TIPODOC_PARTITA")
        BindControl(Direction, Riga.Num_Partita.Numero, Text_Partita_Numero, 0, , "DM_NUMDOC_PARTITA")
        BindControl(Direction, Riga.Num_Partita.Ext, Text_Partita_Ext, 0, , "DM_TIPOEXT_PARTITA")
        BindControl(Direction, Riga.Num_Partita.Data, UC_Partita_Data, 0, , "DM_DATADOC_PARTITA")

        BindControl(Direction, Riga.Fa_Impon, TxtImpon, 0, , "DM_FA_IMPON")
        BindControl(Direction, Riga.Fa_IVA, TxtIva, 0, , "DM_FA_IVA")
        BindControl(Direction, Riga.Fa_PercIVA, TxtPercIVA, 0, , "DM_FA_PERCIVA")
        BindControl(Direction, Riga.Fa_PercInded, TxtPercIvaInded, 0, , "DM_FA_PERCINDED")
        BindControl(Direction, Riga.Fa_Esenz, ComboEsenz, 3, , "DM_FA_ESENZ")
        BindControl(Direction, Riga.Fa_RaggrIVA, ComboRaggrIVA, 3, , "DM_FA_NORMA_IVA")

        BindControl(Direction, Riga.DALRIVIK_IMPO, TextRipartizioneDALRIVIK, 0, , "DM_DALRIVIK_IMPO")
        BtnInsRipDALRIVIK.ToolTip = GetToolTipDesc("DM_DALRIVIK_IMPO")

        ' Only on Output are the account description and exemption value copied back. An exception
        ' raised by either read is discarded, and the earlier descriptions are left in Riga.
        Try
            If Direction = GlobalIOMode.Output Then
                Riga.CodPC_Desc = LinkTableCodPC.TxtDesc.Text
                Riga.Fa_Esenz_Desc = ComboEsenz.SelectedValue
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Closes the dialog without AssociaControlli(Output), so Riga keeps its loaded values.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' Er collects one line per failed check; the account code is the only required field.
        Dim Er As String = ""

        '************************************************************************************
        '* Controllo Obbligatoredità
        '************************************************************************************
        If LinkTableCodPC.TxtCod.Text = "" Then
            Er = Er & "Contropartita obbligatoria" & vbCrLf
        End If

        If Er <> "" Then
            Messaggio(Er)
            Exit Sub
        End If

        ' Rounding is done before AssociaControlli(Output) so that Riga receives the rounded
        ' amounts; reversing the two steps would store the unrounded text.
        TextImpDare.Text = Conv(Arrotonda(Conv(TextImpDare.Text, VariantType.Double), GBL_ARROTONDAMENTO_EURO), VariantType.String)
        TextImpAvere.Text = Conv(Arrotonda(Conv(TextImpAvere.Text, VariantType.Double), GBL_ARROTONDAMENTO_EURO), VariantType.String)
        AssociaControlli(GlobalIOMode.Output)
        ' Setting DialogResult to True closes the modal dialog and tells the caller to read Riga.
        Me.DialogResult = True
    End Sub

    Private Sub BtnInsRipDALRIVIK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnInsRipDALRIVIK.Click
        IMPOxDALRIVIK()
    End Sub

    ''' <summary>
    ''' Opens the cost-centre split dialog. It is seeded with the competence date, the account, the
    ''' absolute net amount as a ceiling and the split rows already stored in the text box, and it
    ''' writes back whatever the dialog returns.
    ''' </summary>
    Public Sub IMPOxDALRIVIK()
        Try
            Dim ModDALRIVIK As Boolean = True

            Dim PC As String = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String)
            ' Net amount is debit minus credit, made positive: debit 100 and credit 30 give 70,
            ' and debit 0 with credit 50 gives -50, which becomes 50.
            Dim Impo As Double = Conv(TextImpDare.Text, VariantType.Double)
            Impo = Impo - Conv(TextImpAvere.Text, VariantType.Double)
            If Impo < 0 Then
                Impo = Impo * -1
            End If
            ' The stored split is a multi-line memo, one row per line, with columns separated by
            ' ';' in the order date, cost-centre code, amount.
            Dim ImpoDALRIVIK As String = Conv(TextRipartizioneDALRIVIK.Text, VariantType.String)

            Me.Opacity = 1
            Dim FormDim As RipartizioneDalrivikWindow = New RipartizioneDalrivikWindow
            FormDim.Owner = Me
            FormDim.DataComp = Conv(DataComp, VariantType.String)
            FormDim.CodPC = Conv(PC, VariantType.String)
            FormDim.ImpoMax = Conv(Impo, VariantType.String)

            ' The dialog's collection is rebuilt from the memo on each call. Rows with a zero or
            ' negative amount are skipped, and each kept row is keyed by the date in AAAAMMGG form
            ' followed by the code.
            FormDim.aDALRIVIK.Clear()
            Dim NCDC As Integer = NRigheCampoMemo(ImpoDALRIVIK)
            For I As Integer = 1 To NCDC
                ' A row whose conversion or insertion throws is skipped, and the loop goes on with
                ' the next line.
                Try
                    FormDim.ImpoDALRIVIK.DataComp = Conv(CampoMemoRigaColonna(ImpoDALRIVIK, I, 1, ";"), VariantType.String)
                    FormDim.ImpoDALRIVIK.DALRIVIK = Conv(CampoMemoRigaColonna(ImpoDALRIVIK, I, 2, ";"), VariantType.String)
                    FormDim.ImpoDALRIVIK.Impo = Conv(CampoMemoRigaColonna(ImpoDALRIVIK, I, 3, ";"), VariantType.Double)
                    If FormDim.ImpoDALRIVIK.Impo > 0 Then
                        FormDim.aDALRIVIK.Add(FormDim.ImpoDALRIVIK, ConvD_AAAAMMGG(FormDim.ImpoDALRIVIK.DataComp) + Conv(FormDim.ImpoDALRIVIK.DALRIVIK, VariantType.String))
                    End If
                Catch ex As Exception
                    Dim K As String = ""
                End Try
            Next

            FormDim.ShowDialog()

            ' An empty ValueOut leaves the text box unchanged; the value "VUOTO" clears the split
            ' explicitly.
            ImpoDALRIVIK = FormDim.ValueOut
            Me.Opacity = 1
            If Conv(ImpoDALRIVIK, VariantType.String) <> "" Then
                If ImpoDALRIVIK = "VUOTO" Then
                    ImpoDALRIVIK = ""
                End If
                TextRipartizioneDALRIVIK.Text = ImpoDALRIVIK
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Codes that sort below the first income-statement master are rejected, so an asset is
    ''' registered only against an income-statement account.
    ''' </summary>
    Public Sub Cespite_Acquisto()
        Dim CodPC As String = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String)
        If CodPC < GBL_PRIMOMASTROECO Then
            Messaggio("Non è possibile inserire un cespite assegnato ad un conto patrimoniale")
            Exit Sub
        End If
        Dim CodCes As String = ""
        Dim NumeroDoc As Long = Conv(NumDoc.Numero, VariantType.Long)
        Dim DataDoc As Date = Conv(NumDoc.Data, VariantType.Date)
        Dim CodPCE As String = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String)
        Dim ImpoE As Double = Conv(TextImpDare.Text, VariantType.Double)

        ' Looks up an asset already tied to this supplier, document number and date. Only the
        ' first row read is used.
        Dim Sql As String = ""
        Sql = Sql & "SELECT * FROM CE_CESPITI "
        Sql = Sql & " WHERE CE_FORN = " & CSQL(Conv(CliFor, VariantType.String), ConvSQL.Stringa)
        Sql = Sql & " AND CE_NUMDOC_ACQ = " & CSQL(Conv(NumeroDoc, VariantType.Long), ConvSQL.Lungo)
        Sql = Sql & " AND CE_DATADOC_ACQ = " & CSQL(Conv(DataDoc, VariantType.Date), ConvSQL.Data)
        Dim aDBR As DBReader = New DBReader(Nothing, Nothing, Sql, False)
        If aDBR.Read Then
            CodCes = Conv(aDBR.FieldValue("CE_COD"), VariantType.String)
        End If
        aDBR.Close()
        aDBR = Nothing

        ' Se il cespite è nuovo lo creo.
        If Conv(CodCes, VariantType.String) = "" Then

            Dim CodCategCes As String
            ' With no matching asset, the user picks a category from a search list and confirms
            ' before a new asset is built from the invoice data, using the debit amount as the
            ' purchase cost.
            CodCategCes = LoadSearchForm("TA_CATEGCESP", "TA_COD", "TA_DESCRI", "", "", "")
            Dim tipoOperazione As String = ""
            tipoOperazione = tipoOperazione & Traduci("Si vuole inserire il cespite con categoria") & " " & Conv(CodCategCes, VariantType.String) & " ?"
            If Wpf_MessageBox(tipoOperazione, "Acquisto Cespite", Forms.MessageBoxButtons.YesNo) = Forms.DialogResult.Yes Then

                Dim aCES As Cespite = New Cespite
                aCES.Fornitore = Conv(CliFor, VariantType.String)
                aCES.Descrizione = "Nuovo Cespite"

                aCES.AnnoIns = Conv(DataDoc.Year, VariantType.Long)
                aCES.Fatt_Acq.Serie = Conv(NumDoc.Serie, VariantType.String)
                aCES.Fatt_Acq.Numero = Conv(NumDoc.Numero, VariantType.Long)
                aCES.Fatt_Acq.Ext = Conv(NumDoc.Ext, VariantType.String)
                aCES.Fatt_Acq.Data = Conv(DataDoc, VariantType.Date)
                aCES.Fatt_Acq.Anno = Conv(DataDoc.Year, VariantType.Long)
                aCES.Importo_Acq = Conv(ImpoE, VariantType.Double)

                aCES.Categoria = CodCategCes
                aCES.ContoCesp = Conv(CodPCE, VariantType.String)
                aCES.RIFMOVCONT_ACQ = Conv(NumMov, VariantType.Long)
                aCES.Salva()

                ' The code assigned when the asset is saved is what opens the detail window below.
                CodCes = aCES.Codice
            End If
        End If

        ' Ora a cespite nuovo o vecchio faccio apparire gli incrementi/decrementi sull'importo da ammortizzare
        If Conv(CodCes, VariantType.String) <> "" Then
            Dim FCes As CespiteDettaglioWindow = New CespiteDettaglioWindow(CodCes, False)
            FCes.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Mirrors Cespite_Acquisto for a sale, but takes the credit amount and matches existing assets
    ''' on sale document number and date only, with no customer filter.
    ''' </summary>
    Public Sub Cespite_Vendita()
        Dim CodPC As String = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String)
        If CodPC < GBL_PRIMOMASTROECO Then
            Messaggio("Non è possibile inserire un cespite assegnato ad un conto patrimoniale")
            Exit Sub
        End If
        Dim CodCes As String = ""
        Dim NumeroDoc As Long = Conv(NumDoc.Numero, VariantType.Long)
        Dim DataDoc As Date = Conv(NumDoc.Data, VariantType.Date)
        Dim CodPCE As String = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String)
        Dim ImpoE As Double = Conv(TextImpAvere.Text, VariantType.Double)

        Dim Sql As String = ""
        Sql = Sql & "SELECT * FROM CE_CESPITI "
        Sql = Sql & " WHERE CE_NUMDOC_VEN = " & CSQL(Conv(NumeroDoc, VariantType.Long), ConvSQL.Lungo)
        Sql = Sql & " AND CE_DATADOC_VEN = " & CSQL(Conv(DataDoc, VariantType.Date), ConvSQL.Data)
        Dim aDBR As DBReader = New DBReader(Nothing, Nothing, Sql, False)
        If aDBR.Read Then
            CodCes = Conv(aDBR.FieldValue("CE_COD"), VariantType.String)
        End If
        aDBR.Close()
        aDBR = Nothing

        ' Se il cespite è nuovo lo creo.
        If Conv(CodCes, VariantType.String) = "" Then

            ' With no asset linked to this sale, the user picks an existing asset instead of
            ' creating one. Answering No clears CodCes, so no detail window opens.
            CodCes = LoadSearchForm("CE_CESPITI", "CE_COD", "CE_DESCRI", "", "", "")
            If CodCes <> "" Then

                Dim tipoOperazione As String = ""
                tipoOperazione = tipoOperazione & Traduci("Si vuole inserire la vendita del cespite") & " " & Conv(CodCes, VariantType.String) & " ?"
                If Wpf_MessageBox(tipoOperazione, "Vendite Cespite", Forms.MessageBoxButtons.YesNo) = Forms.DialogResult.Yes Then

                    Dim aCES As Cespite = New Cespite(CodCes)
                    aCES.Fatt_Ven.Serie = Conv(NumDoc.Serie, VariantType.String)
                    aCES.Fatt_Ven.Numero = Conv(NumDoc.Numero, VariantType.Long)
                    aCES.Fatt_Ven.Ext = Conv(NumDoc.Ext, VariantType.String)
                    aCES.Fatt_Ven.Data = Conv(DataDoc, VariantType.Date)
                    aCES.Fatt_Ven.Anno = Conv(DataDoc.Year, VariantType.Long)
                    aCES.Importo_Ven = Conv(ImpoE, VariantType.Double)
                    aCES.RIFMOVCONT_VEN = Conv(NumMov, VariantType.Long)
                    aCES.Salva()
                Else
                    CodCes = ""
                End If
            End If
        End If

        ' Ora a cespite nuovo o vecchio faccio apparire gli incrementi/decrementi sull'importo da ammortizzare
        If Conv(CodCes, VariantType.String) <> "" Then
            Dim FCes As CespiteDettaglioWindow = New CespiteDettaglioWindow(CodCes, False)
            ' A fresh Cespite is loaded to work out the remaining depreciable value. When that
            ' value is positive, the user is reminded to record the gain or loss before the detail
            ' window opens.
            Dim Ces As Cespite = New Cespite(CodCes)
            If Ces.CalcolaValoreAncoraDaAmmortizzare > 0 Then
                Messaggio("Ricordare di inserire la plusvalenza/minusvalenza come variazione di valore.")
            End If

            FCes.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Costo_Ricavo 0 marks a cost, which uses the debit amount; 1 marks revenue, which uses the
    ''' credit amount. Both wrappers leave Pag_Ant_Post at 0.
    ''' </summary>
    Public Sub Risconto_Costo()
        Risconto(0)
    End Sub

    Public Sub Risconto_Ricavo()
        Risconto(1)
    End Sub

    Public Sub Risconto(Optional ByVal Costo_Ricavo As Integer = 0,
                              Optional ByVal Pag_Ant_Post As Integer = 0)
        Dim CodRat As String = ""
        Dim NumeroDoc As Long = Conv(NumDoc.Numero, VariantType.Long)
        Dim DataDoc As Date = Conv(NumDoc.Data, VariantType.Date)
        Dim DataCompIn As Date = DataDoc
        Dim DataCompOut As Date = DataDoc
        Dim CodPC As String = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String)
        Dim Impo As Double = Conv(TextImpDare.Text, VariantType.Double)
        If Costo_Ricavo = 1 Then
            Impo = Conv(TextImpAvere.Text, VariantType.Double)
        End If

        ' A deferral counts as existing when customer or supplier, document number, document date,
        ' cost/revenue flag and Pag_Ant_Post all match.
        Dim Sql As String = ""
        Sql = Sql & "SELECT * FROM MC_RATEI_RISCONTI "
        Sql = Sql & " WHERE MC_CLIFOR = " & CSQL(Conv(CliFor, VariantType.String), ConvSQL.Stringa)
        Sql = Sql & " AND MC_NUMDOC = " & CSQL(Conv(NumeroDoc, VariantType.Long), ConvSQL.Lungo)
        Sql = Sql & " AND MC_DATADOC = " & CSQL(Conv(DataDoc, VariantType.Date), ConvSQL.Data)
        Sql = Sql & " AND MC_COSTO_RICAVO = " & CSQL(Conv(Costo_Ricavo, VariantType.Integer), ConvSQL.Intero)
        Sql = Sql & " AND MC_PAG_ANT_POST = " & CSQL(Conv(Pag_Ant_Post, VariantType.Integer), ConvSQL.Intero)
        Dim aDBR As DBReader = New DBReader(Nothing, Nothing, Sql, False)
        If aDBR.Read Then
            CodRat = Conv(aDBR.FieldValue("MC_COD"), VariantType.String)
        End If
        aDBR.Close()
        aDBR = Nothing

        ' Se il risconto è nuovo lo creo.
        If Conv(CodRat, VariantType.String) = "" Then

            ' The suggested end date is one year after the document date less one day, so a
            ' document dated 15/03 proposes 14/03 of the following year. An empty answer leaves
            ' the routine with nothing saved, and any end date not later than the start asks
            ' again.
            Do
                Dim DataCompOutSTR As String = Wpf_InputBox("Inserire la data di termine", "", DataCompIn.AddYears(1).AddDays(-1))
                If DataCompOutSTR = "" Then
                    Exit Sub
                End If
                DataCompOut = Conv(DataCompOutSTR, VariantType.Date)
                If DataCompOut > DataCompIn Then
                    Exit Do
                End If
            Loop

            Dim tipoOperazione As String = ""
            tipoOperazione = tipoOperazione & Traduci("Si vuole inserire il risconto dal") & " " & Conv(DataCompIn, VariantType.String) & " " & Traduci("al") & " " & Conv(DataCompOut, VariantType.String) & " ?"
            If Wpf_MessageBox(tipoOperazione, "Inserimento Risconto", Forms.MessageBoxButtons.YesNo) = Forms.DialogResult.Yes Then

                ' The new deferral takes its document reference in the Fatt_Acq members for both
                ' costs and revenues, starting on the document date and ending on the chosen date.
                Dim aRR As RateiRisconti = New RateiRisconti("")
                aRR.CliFor = Conv(CliFor, VariantType.String)
                aRR.Descrizione = "Fatt." & Conv(NumDoc.Numero, VariantType.String) & " del " & Conv(DataDoc, VariantType.String) & " di " & Conv(CliFor, VariantType.String)

                aRR.CostoRicavo = Costo_Ricavo
                aRR.PagAntPost = Pag_Ant_Post

                aRR.Fatt_Acq.Serie = Conv(NumDoc.Serie, VariantType.String)
                aRR.Fatt_Acq.Numero = Conv(NumDoc.Numero, VariantType.Long)
                aRR.Fatt_Acq.Ext = Conv(NumDoc.Ext, VariantType.String)
                aRR.Fatt_Acq.Data = Conv(DataDoc, VariantType.Date)
                aRR.Fatt_Acq.Anno = Conv(DataDoc.Year, VariantType.Long)

                aRR.Importo = Impo
                aRR.Conto = Conv(CodPC, VariantType.String)
                aRR.DataComp_In = Conv(DataCompIn, VariantType.Date)
                aRR.DataComp_Fin = Conv(DataCompOut, VariantType.Date)
                aRR.RIFMOVCONT_ACQ = Conv(NumMov, VariantType.Long)
                aRR.Salva()
                CodRat = aRR.Codice
                ' After saving, the split text box is replaced with the split text that the new
                ' deferral record produces.
                TextRipartizioneDALRIVIK.Text = aRR.CONT02DT_TestoRipartizione()

            End If

        Else
            ' When the deferral already exists, the split dialog opens instead, so its
            ' distribution can be edited.
            IMPOxDALRIVIK()
        End If

        If Conv(CodRat, VariantType.String) <> "" Then
        End If
    End Sub

    ''' <summary>
    ''' Each amount and percentage box is reformatted as numeric on every text change, in the same
    ''' way for debit, credit, taxable amount, VAT, VAT rate and non-deductible rate.
    ''' </summary>
    Private Sub TextImpDare_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TextImpDare.TextChanged
        Wpf_FormattaTextBox_Numerico(TextImpDare)
    End Sub
    Private Sub TextImpAvere_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TextImpAvere.TextChanged
        Wpf_FormattaTextBox_Numerico(TextImpAvere)
    End Sub
    Private Sub TxtImpon_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtImpon.TextChanged
        Wpf_FormattaTextBox_Numerico(TxtImpon)
    End Sub
    Private Sub TxtIva_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtIva.TextChanged
        Wpf_FormattaTextBox_Numerico(TxtIva)
    End Sub
    Private Sub TxtPercIVA_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtPercIVA.TextChanged
        Wpf_FormattaTextBox_Numerico(TxtPercIVA)
    End Sub
    Private Sub TxtPercIvaInded_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtPercIvaInded.TextChanged
        Wpf_FormattaTextBox_Numerico(TxtPercIvaInded)
    End Sub

End Class
