' A WPF dialog edits one journal-entry line held in Riga. The caller supplies the line and its
' context (movement number, reason code, accrual date, document number, customer or supplier). On
' load, AssociaControlli copies Riga into the controls in read mode; OK copies them back in save
' mode and closes with DialogResult True. Choosing a counter-account runs CodPCChanged, which
' shows or hides the VAT and open-item panels and resizes the window. A Funzioni menu, built once
' from Causale, records fixed-asset purchases or sales and cost or revenue deferrals, and opens
' the cost-centre distribution dialog that edits the multi-line text in TextRipartizioneDALRIVIK.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC

Partial Public Class JournalLineWindow
    Inherits Window

    ''' <summary>
    ''' The line being edited. It is read into the controls on Loaded and written back only on OK,
    ''' so it must be assigned before the window loads.
    ''' </summary>
    Public Riga As MovimentiContabilita_Riga
    ''' <summary>
    ''' Movement number, stored as the accounting-movement reference on every asset or deferral
    ''' created from this window.
    ''' </summary>
    Public NumMov As Long
    ''' <summary>
    ''' Reason code, compared as a string against the customer-invoice and supplier-invoice ranges
    ''' in Gea. It decides which menu items exist and whether the VAT panel can appear.
    ''' </summary>
    Public Causale As String
    ''' <summary>
    ''' Accrual date, passed as a string to the cost-centre distribution dialog as its default.
    ''' </summary>
    Public DataComp As Date
    ''' <summary>
    ''' Document number of the movement. Its Numero and Data key the asset and deferral lookups, and
    ''' its Serie, Numero and Ext are copied onto new records.
    ''' </summary>
    Public NumDoc As GEA_Numero_Esterno
    ''' <summary>
    ''' Customer or supplier code. It filters the asset-purchase and deferral lookups and is stored
    ''' on the records created here.
    ''' </summary>
    Public CliFor As String

    ''' <summary>
    ''' iCausale replaces Causale only when it is non-empty. A non-empty StartControp runs the panel
    ''' logic as if that account had been picked in the lookup.
    ''' </summary>
    Public Sub New(Optional ByVal iCausale As String = "", Optional ByVal StartControp As String = "")
        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Inserisci il codice di inizializzazione dopo la chiamata a InitializeComponent().
        If iCausale <> "" Then Causale = iCausale

        GlobalF35.SetWindow(Me, "Righe Movimento di Prima Nota", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBarPopup.SetControl(False, True, False)
        ' The menu bar's save and exit events go to the same handlers as OK and Cancel, so both
        ' paths apply the same validation.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        ' This must come after Causale is set above. The Funzioni items are chosen from Causale
        ' only here, so changing Causale after construction leaves the menu as it was.
        CreaBarraMenu()

        ALRINO.SetLinkTables(LinkTableCodPC, GEA_SetLinkTable.Contropartita, "", "", True, True, False)
        ' Each change of the counter-account code re-evaluates which panels are visible and the
        ' window width.
        AddHandler LinkTableCodPC.CodChanged, AddressOf CodPCChanged

        ' Both combos are filled from the same exemption list; they differ only in the Riga field
        ' they are bound to.
        Gea.SetComboBox_Esenzione(ComboEsenz)
        Gea.SetComboBox_Esenzione(ComboRaggrIVA)

        ' The VAT and open-item panels start hidden until a qualifying account is chosen. The
        ' distribution panel starts visible, which keeps RidimensionaForm on the wide layout while
        ' it stays so.
        PanelIva.Visibility = Visibility.Hidden
        PanelRipartizioneDALRIVIK.Visibility = Visibility.Visible
        PanelPartita.Visibility = Visibility.Hidden
        UC_NumPartita.SetControl("Partita", False, 1000)

        ' The VAT check inside CodPCChanged uses this passed code. The open-item check reads the
        ' lookup's text box instead.
        If StartControp <> "" Then CodPCChanged(StartControp, Nothing)

        RidimensionaForm()
    End Sub

    ''' <summary>
    ''' Fills the controls from Riga once the window has loaded, so Riga must already be set by the
    ''' caller.
    ''' </summary>
    Private Sub CONT02DT_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        AssociaControlli(GlobalIOMode.eRead)

        Wait(0.1)

    End Sub

    ''' <summary>
    ''' The VAT panel is shown only when Cod equals the sales or purchase VAT account and Causale
    ''' falls in either invoice range. DR is not read.
    ''' </summary>
    Sub CodPCChanged(ByVal Cod As String, ByVal DR As DataRow)

        PanelIva.Visibility = Visibility.Hidden
        If Cod = Gea.GBL_CONTOIVAVEND Or Cod = Gea.GBL_CONTOIVAACQ Then
            ' The range tests compare strings, not numbers. With placeholder bounds "01" and "10",
            ' Causale "05" is inside, but "5" is outside because "5" sorts after "10".
            If Causale >= Gea.GBL_PRIMACAUSCONTFATTCLI And Causale <= Gea.GBL_ULTIMACAUSCONTFATTCLI Then
                PanelIva.Visibility = Visibility.Visible
            End If
            If Causale >= Gea.GBL_PRIMACAUSCONTFATTFOR And Causale <= Gea.GBL_ULTIMACAUSCONTFATTFOR Then
                PanelIva.Visibility = Visibility.Visible
            End If
        End If

        ' The open-item panel is shown when the account text starts with the customer ledger
        ' prefix or the supplier ledger prefix. With a placeholder prefix "0401", code "040100123"
        ' gives Mid(...,1,4) = "0401" and matches.
        If Mid(LinkTableCodPC.TxtCod.Text, 1, Len(Gea.GBL_MASTROCLIENTE)) = Gea.GBL_MASTROCLIENTE Then
            PanelPartita.Visibility = Visibility.Visible
        Else
            If Mid(LinkTableCodPC.TxtCod.Text, 1, Len(Gea.GetGBL_MASTROFORNITORE())) = Gea.GetGBL_MASTROFORNITORE() Then
                PanelPartita.Visibility = Visibility.Visible
            Else
                PanelPartita.Visibility = Visibility.Hidden
            End If
        End If

        ' The width is recomputed after every visibility change.
        RidimensionaForm()

    End Sub

    ''' <summary>
    ''' The window is 720 wide when the VAT or distribution panel is visible, otherwise 430.
    ''' PanelPartita does not affect the width.
    ''' </summary>
    Sub RidimensionaForm()

        If PanelIva.Visibility = Visibility.Visible Or PanelRipartizioneDALRIVIK.Visibility = Visibility.Visible Then
            Me.Width = 720
        Else
            Me.Width = 430
        End If

    End Sub

    '*******************************************************************
    Sub CreaBarraMenu()
        '*******************************************************************
        Dim MenuFunz As MenuItem

        ' The top-level Funzioni entry is added to the popup menu bar once all items below are
        ' attached.
        MenuFunz = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        MenuFunz.Foreground = Media.Brushes.Navy
        MenuFunz.FontWeight = FontWeights.Bold

        ' Supplier-invoice reasons get the asset-purchase and cost-deferral actions.
        If Causale >= Gea.GBL_PRIMACAUSCONTFATTFOR And Causale <= Gea.GBL_ULTIMACAUSCONTFATTFOR Then
            MenuFunz.Items.Add(GlobalF35.Wpf_SetMenuItem("Registra Acquisto Cespite", AddressOf Cespite_Acquisto, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            MenuFunz.Items.Add(GlobalF35.Wpf_SetMenuItem("Registra Risconto del Costo", AddressOf Risconto_Costo, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If

        ' Customer-invoice reasons get the asset-sale and revenue-deferral actions.
        If Causale >= Gea.GBL_PRIMACAUSCONTFATTCLI And Causale <= Gea.GBL_ULTIMACAUSCONTFATTCLI Then
            MenuFunz.Items.Add(GlobalF35.Wpf_SetMenuItem("Registra Vendita Cespite", AddressOf Cespite_Vendita, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            MenuFunz.Items.Add(GlobalF35.Wpf_SetMenuItem("Registra Risconto del Ricavo", AddressOf Risconto_Ricavo, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If

        ' The cost-centre distribution action is added for every reason code.
        MenuFunz.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea Ripartizione per Centri di Costo", AddressOf IMPOxDALRIVIK, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        UC_MenuBarPopup.AddMenu(MenuFunz)

    End Sub

    ''' <summary>
    ''' The same BindControl list serves both directions: eRead on Loaded, eSave on OK. A new field
    ''' therefore needs only one added line here. The last argument is the field name, which also
    ''' keys tooltip text.
    ''' </summary>
    Sub AssociaControlli(ByVal Direction As GlobalIOMode)

        BindControl(Direction, Riga.CodPC, LinkTableCodPC, 9, "", "DM_CODPC")
        BindControl(Direction, Riga.ImpDare, TextImpDare, 0, "", "DM_IMPDARE")
        BindControl(Direction, Riga.ImpAvere, TextImpAvere, 0, "", "DM_IMPAVERE")
        BindControl(Direction, Riga.Descri, TextDescri, 50, "", "DM_DESCRI")
        BindControl(Direction, Riga.Num_Partita.Serie, UC_NumPartita.TxtSerie, 1, "", "DM_TIPODOC_PARTITA")
        BindControl(Direction, Riga.Num_Partita.Numero, UC_NumPartita.TxtNumero, 0, "", "DM_NUMDOC_PARTITA")
        BindControl(Direction, Riga.Num_Partita.Ext, UC_NumPartita.TxtExt, 50, "", "DM_TIPOEXT_PARTITA")
        BindControl(Direction, Riga.Num_Partita.Data, UC_NumPartita.DateDataDoc, 0, "", "DM_DATADOC_PARTITA")
        BindControl(Direction, Riga.Fa_Impon, TxtImpon, 0, "", "DM_FA_IMPON")
        BindControl(Direction, Riga.Fa_IVA, TxtIva, 0, "", "DM_FA_IVA")
        BindControl(Direction, Riga.Fa_PercIVA, TxtPercIVA, 0, "", "DM_FA_PERCIVA")
        BindControl(Direction, Riga.Fa_PercInded, TxtPercIvaInded, 0, "", "DM_FA_PERCINDED")
        BindControl(Direction, Riga.Fa_Esenz, ComboEsenz, 3, "", "DM_FA_ESENZ")
        BindControl(Direction, Riga.Fa_RaggrIVA, ComboRaggrIVA, 3, "", "DM_FA_NORMA_IVA")
        BindControl(Direction, Riga.DALRIVIK_IMPO, TextRipartizioneDALRIVIK, 0, "", "DM_DALRIVIK_IMPO")
        ' The distribution button shows the tooltip keyed by the distribution field's name.
        BtnInsRipDALRIVIK.ToolTip = GetToolTipDesc("DM_DALRIVIK_IMPO")

        ' The descriptions are written only on save. Any exception is swallowed, so a failure to
        ' read them does not stop OK from closing the window.
        Try
            If Direction = GlobalIOMode.eSave Then
                Riga.CodPC_Desc = LinkTableCodPC.TxtDesc.Text
                Riga.Fa_Esenz_Desc = ComboEsenz.SelectedValue
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Closes without calling AssociaControlli in save mode, so Riga keeps its previous values.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' The only required field is the counter-account. Messages accumulate in StrErr separated by
    ''' CR+LF, so further checks can append to it.
    ''' </summary>
    Private Sub btnOk_Click()
        Dim StrErr As String

        StrErr = ""
        If LinkTableCodPC.TxtCod.Text = "" Then
            StrErr = StrErr & "Contropartita obbligatoria" & Chr(13) & Chr(10)
        End If

        If StrErr <> "" Then
            ClsB_Base.Global.Messaggio(StrErr, "", True, False, False)
        Else

            ' Both amounts are rounded with the euro rounding setting and written back to their
            ' text boxes before saving, so Riga receives the rounded values.
            TextImpDare.Text = Conv(Arrotonda(Conv(TextImpDare.Text, VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False), VariantType.String, "")
            TextImpAvere.Text = Conv(Arrotonda(Conv(TextImpAvere.Text, VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False), VariantType.String, "")
            AssociaControlli(GlobalIOMode.eSave)
            ' Setting DialogResult True closes the modal window and reports success to the caller.
            Me.DialogResult = True
        End If
    End Sub
#Region "Ripartizione Per centro di costo"

    ''' <summary>
    ''' The button and the Funzioni menu item run the same routine.
    ''' </summary>
    Private Sub BtnInsRipDALRIVIK_Click(sender As Object, e As RoutedEventArgs) Handles BtnInsRipDALRIVIK.Click
        IMPOxDALRIVIK()
    End Sub

    ''' <summary>
    ''' ImpoMax is the absolute difference between Dare and Avere. Dare 100 and Avere 30 give 70;
    ''' Dare 0 and Avere 50 give -50, then 50. The current distribution text is parsed into the
    ''' dialog before it opens. The outer Try swallows any failure, leaving the text unchanged.
    ''' </summary>
    Sub IMPOxDALRIVIK()
        Dim FromDALRIVIK As Boolean
        Dim CodPC As String
        Dim i As Integer
        Dim StrDesc As String
        Dim ImpoMax As Double

        Try

            FromDALRIVIK = True
            CodPC = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String, "")
            ImpoMax = Conv(TextImpDare.Text, VariantType.Double, "")
            ImpoMax = ImpoMax - Conv(TextImpAvere.Text, VariantType.Double, "")
            If ImpoMax < 0 Then ImpoMax = ImpoMax * -1
            StrDesc = Conv(TextRipartizioneDALRIVIK.Text, VariantType.String, "")

            Me.Opacity = 1

            Dim FIMPOxDALRIVIK As New DalrivikDistributionWindow
            FIMPOxDALRIVIK.Owner = Me
            FIMPOxDALRIVIK.DataComp = Conv(DataComp, VariantType.String, "")
            FIMPOxDALRIVIK.CodPC = Conv(CodPC, VariantType.String, "")
            FIMPOxDALRIVIK.ImpoMax = Conv(ImpoMax, VariantType.String, "")

            FIMPOxDALRIVIK.DalrivikCollection.Clear()

            ' Each text line is read as "date;code;amount". Lines whose amount is not above zero,
            ' or whose parsing throws, are skipped. The collection key is the date converted by
            ' ConvD_AAAAMMGG followed by the code.
            For i = 1 To NRigheCampoMemo(StrDesc)
                Try
                    FIMPOxDALRIVIK.ImpoDALRIVIK.DataComp = Conv(CampoMemoRigaColonna(StrDesc, i, 1, ";"), VariantType.String, "")
                    FIMPOxDALRIVIK.ImpoDALRIVIK.DalrivikCode = Conv(CampoMemoRigaColonna(StrDesc, i, 2, ";"), VariantType.String, "")
                    FIMPOxDALRIVIK.ImpoDALRIVIK.Impo = Conv(CampoMemoRigaColonna(StrDesc, i, 3, ";"), VariantType.Double, "")
                    If FIMPOxDALRIVIK.ImpoDALRIVIK.Impo > 0 Then
                        FIMPOxDALRIVIK.DalrivikCollection.Add(FIMPOxDALRIVIK.ImpoDALRIVIK, ConvD_AAAAMMGG(FIMPOxDALRIVIK.ImpoDALRIVIK.DataComp, False) + Conv(FIMPOxDALRIVIK.ImpoDALRIVIK.DalrivikCode, VariantType.String, ""))
                    End If
                Catch ex As Exception
                End Try
            Next i

            FIMPOxDALRIVIK.ShowDialog()

            ' An empty ValueOut leaves the text unchanged. "VUOTO" means the user cleared the
            ' distribution, so the text is emptied. Any other value replaces the text.
            StrDesc = FIMPOxDALRIVIK.ValueOut

            Me.Opacity = 1
            If Conv(StrDesc, VariantType.String, "") <> "" Then
                If StrDesc = "VUOTO" Then StrDesc = ""
                TextRipartizioneDALRIVIK.Text = StrDesc
            End If

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Cespiti"

    ''' <summary>
    ''' Accounts that sort below the first economic ledger are rejected as balance-sheet accounts.
    ''' If an asset already matches the supplier, document number and document date, it is opened;
    ''' otherwise the user picks a category and confirms, and a new asset is saved and opened.
    ''' Declining leaves StatoOut empty, so nothing opens.
    ''' </summary>
    Sub Cespite_Acquisto()
        Dim CodPC As String

        Dim MovNum As Long
        Dim MovData As Date
        Dim MovCodPC As String
        Dim MovImpo As Double

        Dim StatoOut As String

        CodPC = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String, "")
        ' This is a string comparison. With a placeholder first ledger "06", code "0401..." is
        ' rejected and "0601..." passes.
        If CodPC < Gea.GBL_PRIMOMASTROECO Then
            ClsB_Base.Global.Messaggio("Non è possibile inserire un cespite assegnato ad un conto patrimoniale", "", True, False, False)
            Exit Sub
        End If

        StatoOut = ""

        ' The lookup and the new asset use the document date from NumDoc, not DataComp.
        MovNum = Conv(NumDoc.Numero, VariantType.Long, "")
        MovData = Conv(NumDoc.Data, VariantType.Date, "")
        MovCodPC = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String, "")
        ' The purchase amount is taken from the Dare side.
        MovImpo = Conv(TextImpDare.Text, VariantType.Double, "")

        Dim StrSql As String = ""
        StrSql = StrSql & "SELECT * FROM CE_CESPITI "
        StrSql = StrSql & " WHERE CE_FORN = " & DBFunct.CSQL(Conv(CliFor, VariantType.String, ""), ConvSQL.eString, False)
        StrSql = StrSql & " AND CE_NUMDOC_ACQ = " & DBFunct.CSQL(Conv(MovNum, VariantType.Long, ""), ConvSQL.eLong, False)
        StrSql = StrSql & " AND CE_DATADOC_ACQ = " & DBFunct.CSQL(Conv(MovData, VariantType.Date, ""), ConvSQL.eDate, False)

        Dim dr As New DBReader(Nothing, Nothing, StrSql, False, Nothing, True)
        ' Only the first matching asset is used.
        If dr.Read Then
            StatoOut = Conv(dr.FieldValue("CE_COD"), VariantType.String, "")
        End If
        dr.Close()
        dr = Nothing

        If Conv(StatoOut, VariantType.String, "") = "" Then

            Dim Categoria As String
            Categoria = ""

            Dim vArr1() As String
            Dim vArr2() As String
            Dim Larg() As Integer
            Dim vNascondi() As String

            Categoria = GlobForm.LoadSearchForm("TA_CATEGCESP", "TA_COD", "TA_DESCRI", "", "", "", "", Nothing, Nothing, vArr1, vArr2, Larg, vNascondi)

            Dim Messaggio As String
            Messaggio = ""
            Messaggio = Messaggio & Traduci("Si vuole inserire il cespite con categoria", GlobalLanguage.eItaliano, True, True, False) & " "
            Messaggio = Messaggio & Conv(Categoria, VariantType.String, "") & " ?"

            If GlobalF35.Wpf_MessageBox(Messaggio, "Acquisto Cespite", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False) = System.Windows.Forms.DialogResult.Yes Then
                Dim Cesp As LormeTo.Cespite
                Cesp = New LormeTo.Cespite("", False, False, Nothing, Nothing, Nothing, Nothing)
                Cesp.Fornitore = Conv(CliFor, VariantType.String, "")
                Cesp.Descrizione = "Nuovo Cespite"
                Cesp.AnnoIns = Conv(MovData.Year, VariantType.Long, "")
                Cesp.Fatt_Acq.Serie = Conv(NumDoc.Serie, VariantType.String, "")
                Cesp.Fatt_Acq.Numero = Conv(NumDoc.Numero, VariantType.Long, "")
                Cesp.Fatt_Acq.Ext = Conv(NumDoc.Ext, VariantType.String, "")
                Cesp.Fatt_Acq.Data = Conv(MovData, VariantType.Date, "")
                Cesp.Fatt_Acq.Anno = Conv(MovData.Year, VariantType.Long, "")
                Cesp.Importo_Acq = Conv(MovImpo, VariantType.Double, "")
                Cesp.Categoria = Categoria
                Cesp.ContoCesp = Conv(MovCodPC, VariantType.String, "")
                Cesp.RIFMOVCONT_ACQ = Conv(NumMov, VariantType.Long, "")
                Cesp.Salva(True, Nothing, Nothing, "", False)
                ' The code read after saving is what opens the asset management form below.
                StatoOut = Cesp.Codice
            End If
        End If

        If Conv(StatoOut, VariantType.String, "") <> "" Then
            ALRINO.FormGestioneCespite(StatoOut)
        End If

    End Sub

    ''' <summary>
    ''' An existing sale is matched by document number and date only; CliFor is not part of this
    ''' lookup. If none is found, the user picks an existing asset and confirms, and the sale
    ''' invoice, the Avere amount and the movement number are saved onto it. Declining clears
    ''' StatoOut.
    ''' </summary>
    Sub Cespite_Vendita()

        Dim vArr1() As String
        Dim vArr2() As String
        Dim Larg() As Integer
        Dim vNascondi() As String

        Dim CodPC As String

        Dim MovNum As Long
        Dim MovData As Date
        Dim MovCodPC As String
        Dim MovImpo As Double
        Dim StatoOut As String

        CodPC = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String, "")
        If CodPC < Gea.GBL_PRIMOMASTROECO Then
            ClsB_Base.Global.Messaggio("Non è possibile inserire un cespite assegnato ad un conto patrimoniale", "", True, False, False)
            Exit Sub
        End If

        StatoOut = ""

        MovNum = Conv(NumDoc.Numero, VariantType.Long, "")
        MovData = Conv(NumDoc.Data, VariantType.Date, "")
        MovCodPC = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String, "")
        MovImpo = Conv(TextImpAvere.Text, VariantType.Double, "")

        Dim StrSql As String = ""
        StrSql = StrSql & "SELECT * FROM CE_CESPITI "
        StrSql = StrSql & " WHERE CE_NUMDOC_VEN = " & DBFunct.CSQL(Conv(MovNum, VariantType.Long, ""), ConvSQL.eLong, False)
        StrSql = StrSql & " AND CE_DATADOC_VEN = " & DBFunct.CSQL(Conv(MovData, VariantType.Date, ""), ConvSQL.eDate, False)

        Dim dr As New DBReader(Nothing, Nothing, StrSql, False, Nothing, True)
        If dr.Read Then
            StatoOut = Conv(dr.FieldValue("CE_COD"), VariantType.String, "")
        End If
        dr.Close()
        dr = Nothing

        If Conv(StatoOut, VariantType.String, "") = "" Then
            StatoOut = GlobForm.LoadSearchForm("CE_CESPITI", "CE_COD", "CE_DESCRI", "", "", "", "", Nothing, Nothing, vArr1, vArr2, Larg, vNascondi)
            If StatoOut <> "" Then
                Dim Messaggio As String
                Messaggio = ""
                Messaggio = Messaggio & Traduci("Si vuole inserire la vendita del cespite", GlobalLanguage.eItaliano, True, True, False) & " "
                Messaggio = Messaggio & Conv(StatoOut, VariantType.String, "") & " ?"

                If GlobalF35.Wpf_MessageBox(Messaggio, "Vendite Cespite", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False) = System.Windows.Forms.DialogResult.Yes Then
                    Dim Cesp As LormeTo.Cespite = New LormeTo.Cespite(StatoOut, False, False, Nothing, Nothing, Nothing, Nothing)
                    Cesp.Fatt_Ven.Serie = Conv(NumDoc.Serie, VariantType.String, "")
                    Cesp.Fatt_Ven.Numero = Conv(NumDoc.Numero, VariantType.Long, "")
                    Cesp.Fatt_Ven.Ext = Conv(NumDoc.Ext, VariantType.String, "")
                    Cesp.Fatt_Ven.Data = Conv(MovData, VariantType.Date, "")
                    Cesp.Fatt_Ven.Anno = Conv(MovData.Year, VariantType.Long, "")
                    Cesp.Importo_Ven = Conv(MovImpo, VariantType.Double, "")
                    Cesp.RIFMOVCONT_VEN = Conv(NumMov, VariantType.Long, "")
                    Cesp.Salva(True, Nothing, Nothing, "", False)
                Else
                    StatoOut = ""
                End If
            End If
        End If

        If Conv(StatoOut, VariantType.String, "") <> "" Then
            ' This runs for a sale found by the lookup as well as one just recorded. A positive
            ' residual value to depreciate triggers a reminder before the asset form opens.
            Dim Cesp As LormeTo.Cespite = New LormeTo.Cespite(StatoOut, False, False, Nothing, Nothing, Nothing, Nothing)
            If Cesp.CalcolaValoreAncoraDaAmmortizzare > 0 Then
                ClsB_Base.Global.Messaggio("Ricordare di inserire la plusvalenza/minusvalenza come variazione di valore.", "", True, False, False)
            End If
            ALRINO.FormGestioneCespite(StatoOut)
        End If

    End Sub

#End Region

#Region "Risconti"

    Sub Risconto_Costo()
        ' 0 selects the cost deferral, which takes its amount from Dare.
        Risconto(0, 0)
    End Sub

    Sub Risconto_Ricavo()
        ' 1 selects the revenue deferral, which takes its amount from Avere. Both callers pass 0
        ' for Pag_Ant_Post.
        Risconto(1, 0)
    End Sub

    ''' <summary>
    ''' A deferral already matching customer or supplier, document number, document date, type and
    ''' payment flag is not recreated; the distribution dialog opens instead. Otherwise the deferral
    ''' runs from the document date to an end date the user enters, and saving it replaces the
    ''' line's distribution text.
    ''' </summary>
    Sub Risconto(Optional ByVal Costo_Ricavo As Integer = 0, Optional ByVal Pag_Ant_Post As Integer = 0)
        Dim Rateo As RateiRisconti

        Dim CodRateo As String

        Dim MovNum As Long
        Dim MovData As Date
        Dim MovDataInRisc As Date
        Dim MovDataFinRisc As Date
        Dim MovCodPC As String
        Dim MovImpo As Double

        CodRateo = ""

        MovNum = Conv(NumDoc.Numero, VariantType.Long, "")
        MovData = Conv(NumDoc.Data, VariantType.Date, "")
        MovDataInRisc = MovData
        MovDataFinRisc = MovData
        MovCodPC = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String, "")
        MovImpo = Conv(TextImpDare.Text, VariantType.Double, "")
        If Costo_Ricavo = 1 Then
            MovImpo = Conv(TextImpAvere.Text, VariantType.Double, "")
        End If

        Dim StrSql As String = ""
        StrSql = StrSql & "SELECT * FROM MC_RATEI_RISCONTI "
        StrSql = StrSql & " WHERE MC_CLIFOR = " & DBFunct.CSQL(Conv(CliFor, VariantType.String, ""), ConvSQL.eString, False)
        StrSql = StrSql & " AND MC_NUMDOC = " & DBFunct.CSQL(Conv(MovNum, VariantType.Long, ""), ConvSQL.eLong, False)
        StrSql = StrSql & " AND MC_DATADOC = " & DBFunct.CSQL(Conv(MovData, VariantType.Date, ""), ConvSQL.eDate, False)
        StrSql = StrSql & " AND MC_COSTO_RICAVO = " & DBFunct.CSQL(Conv(Costo_Ricavo, VariantType.Integer, ""), ConvSQL.eInteger, False)
        StrSql = StrSql & " AND MC_PAG_ANT_POST = " & DBFunct.CSQL(Conv(Pag_Ant_Post, VariantType.Integer, ""), ConvSQL.eInteger, False)

        Dim dr As New DBReader(Nothing, Nothing, StrSql, False, Nothing, True)
        If dr.Read Then
            CodRateo = Conv(dr.FieldValue("MC_COD"), VariantType.String, "")
        End If
        dr.Close()
        dr = Nothing

        If Conv(CodRateo, VariantType.String, "") = "" Then

            ' The default end date is one day short of a year after the document date. An empty
            ' answer abandons the whole routine, and the prompt repeats until the end date is
            ' after the start date.
            Do
                Dim Results As String
                Results = GlobalF35.Wpf_InputBox("Inserire la data di termine", "", CStr(MovDataInRisc.AddYears(1).AddDays(-1)), False)
                If Results = "" Then
                    Exit Sub
                End If
                MovDataFinRisc = Conv(Results, VariantType.Date, "")
            Loop Until MovDataFinRisc > MovDataInRisc

            Dim Messaggio As String
            Messaggio = ""
            Messaggio = Messaggio & Traduci("Si vuole inserire il risconto dal", GlobalLanguage.eItaliano, True, True, False) & " "
            Messaggio = Messaggio & Conv(MovDataInRisc, VariantType.String, "") & " "
            Messaggio = Messaggio & Traduci("al", GlobalLanguage.eItaliano, True, True, False) & " "
            Messaggio = Messaggio & Conv(MovDataFinRisc, VariantType.String, "") & " ?"

            If GlobalF35.Wpf_MessageBox(Messaggio, "Inserimento Risconto", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False) = System.Windows.Forms.DialogResult.Yes Then
                Rateo = New RateiRisconti("")
                Rateo.CliFor = Conv(CliFor, VariantType.String, "")
                ' The description combines the document number, the document date and the customer
                ' or supplier code.
                Rateo.Descrizione = "Fatt." & Conv(NumDoc.Numero, VariantType.String, "") & " del " & Conv(MovData, VariantType.String, "") & " di " & Conv(CliFor, VariantType.String, "")
                Rateo.CostoRicavo = Costo_Ricavo
                Rateo.PagAntPost = Pag_Ant_Post
                Rateo.Fatt_Acq.Serie = Conv(NumDoc.Serie, VariantType.String, "")
                Rateo.Fatt_Acq.Numero = Conv(NumDoc.Numero, VariantType.Long, "")
                Rateo.Fatt_Acq.Ext = Conv(NumDoc.Ext, VariantType.String, "")
                Rateo.Fatt_Acq.Data = Conv(MovData, VariantType.Date, "")
                Rateo.Fatt_Acq.Anno = Conv(MovData.Year, VariantType.Long, "")
                Rateo.Importo = Conv(MovImpo, VariantType.Double, "")
                Rateo.Conto = Conv(MovCodPC, VariantType.String, "")
                Rateo.DataComp_In = Conv(MovDataInRisc, VariantType.Date, "")
                Rateo.DataComp_Fin = Conv(MovDataFinRisc, VariantType.Date, "")
                Rateo.RIFMOVCONT_ACQ = Conv(NumMov, VariantType.Long, "")
                Rateo.Salva(True, Nothing, Nothing, "")
                CodRateo = Rateo.Codice

                ' The deferral's own distribution text replaces the line's, so the cost-centre
                ' split follows the deferral periods.
                TextRipartizioneDALRIVIK.Text = Rateo.CONT02DT_TestoRipartizione
            End If
        Else
            IMPOxDALRIVIK()
        End If

    End Sub

#End Region

End Class
