' A WPF dialog where the user picks rows from one of four lists: open order or quote lines,
' on-approval delivery note lines, delivery notes to invoice, or invoices to offset. The user
' marks quantities or tick flags on those rows, and the choices are returned in OutputSelected.
' The caller sets the public input fields before showing the window. Loaded then chooses labels
' and menu entries from TipoDocumento and TipoDocumentoModalita, FGo queries the database into
' UC_ListWiew, and PreparaFGo may narrow the list. Filter commands change a stored value and call
' FGo again, bulk commands go through SetValue, and OK validates, confirms and reads the grid
' back.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global
Imports ClsB_Base.GlobForm
Imports ClsB_Base.GlobalF35

Imports LormeTo
Imports LormeTo.Gea

''' <summary>
''' The window's state is the public input fields plus the private filter values, which together
''' drive the query in FGo. That query is rebuilt from scratch on every reload, so any quantities
''' typed into the grid are lost each time.
''' </summary>
Public Class SelectDocument_WPF

    '**************************************************************************************************************
    'Proprieta'
    '**************************************************************************************************************
    Public TipoDocumento As GEA_TipoDocumento = GEA_TipoDocumento.DocumentoGenerico
    ''' <summary>
    ''' Sub-mode text compared literally in Loaded, SetValue, btnOk_Click, PreparaFGo and FGo. The
    ''' values tested are "SCO" and "LAV" for orders and quotes, "FATTURA" for delivery notes and
    ''' "DACOMPENSARE" for invoices.
    ''' </summary>
    Public TipoDocumentoModalita As String = ""
    ''' <summary>
    ''' When not empty, FGo restricts the list to this article code and shrinks the article columns
    ''' to zero width.
    ''' </summary>
    Public InputCodArt As String = ""
    ''' <summary>
    ''' Client filter used by FGo. For orders it matches either the invoicing or the shipping
    ''' client, for on-approval notes the shipping client, and for notes to invoice and invoices to
    ''' offset the account column.
    ''' </summary>
    Public InputCodCli As String = ""
    ''' <summary>
    ''' Document number for on-approval delivery notes. When it is zero, PreparaFGo may fill it from
    ''' the loaded rows or by asking the user.
    ''' </summary>
    Public InputNumero As Long = 0
    ''' <summary>
    ''' Upper limit checked by VerificaOK against the sum of ticked invoice amounts. With the
    ''' default of zero, any ticked row with a positive amount exceeds it.
    ''' </summary>
    Public InputImportoMax As Double = 0

    ''' <summary>
    ''' Result of the dialog, cleared on load and rebuilt by btnOk_Click. It holds
    ''' GEA_ListaArticoli_DaDocumenti items for order, quote and on-approval lines, and Long
    ''' document numbers for notes to invoice and invoices to offset.
    ''' </summary>
    Public OutputSelected As New Collection

    ''' <summary>
    ''' Header text composed in Loaded, including the suffix added when the premium check fails.
    ''' </summary>
    Private Testata As String = ""

    ''' <summary>
    ''' First line of the confirmation shown by btnOk_Click; it is set per document type in Loaded.
    ''' </summary>
    Private MsgConferma As String = ""

    ''' <summary>
    ''' Menu labels for the filter commands. CreaBarraMenu adds a filter entry only when its label
    ''' is not empty, and only the order and quote branch of Loaded sets them.
    ''' </summary>
    Private sFunzFiltroSerieDoc As String = ""
    Private sFunzFiltroNumDoc As String = ""
    Private sFunzFiltroVsRif As String = ""
    Private sFunzFiltroCausale As String = ""
    Private sFunzFiltroReparto As String = ""
    Private sFunzFiltroJolly2 As String = ""

    ''' <summary>
    ''' Current filter values. They are read only by the order and quote branch of FGo and are all
    ''' reset by TogliFiltri.
    ''' </summary>
    Private ValoreFiltroSerieDoc As String = ""
    Private ValoreFiltroNumDoc As String = ""
    Private ValoreFiltroVsRif As String = ""
    Private ValoreFiltroCausale As String = ""
    Private ValoreFiltroReparto As String = ""
    Private ValoreFiltroJolly2 As String = ""

    ''' <summary>
    ''' Labels for the bulk commands. An empty label means CreaBarraMenu adds no menu entry for that
    ''' command.
    ''' </summary>
    Private sFunzSelectAll As String = ""
    Private sFunzResoAll As String = ""
    Private sFunzClearAll As String = ""

    ''' <summary>
    ''' Column expression chosen in FGo and aliased as QTADACONS_TC. It is DO_QTALAN_TC in
    ''' "LAV"/"SCO" mode and DO_QTACONS_TC otherwise.
    ''' </summary>
    Private SQL_QTADACONS_TC As String = ""

    ''' <summary>
    ''' Warning appended to every filter prompt, because FGo reloads the grid and discards the
    ''' quantities already typed.
    ''' </summary>
    Private MSG_QTACONS_PERSE As String = "Selezionando/Togliendo il filtro le modifiche sulle quantità consegnate saranno perse"

    '***************************************************************************************************************

    Private Sub SelectDocument_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Window setup comes first; everything below depends on TipoDocumento and
        ' TipoDocumentoModalita, which the caller must already have set.
        SetWindow(Me)

        ' This block fills only labels and messages. Which menu entries exist later depends solely
        ' on which labels are left non-empty here.
        Select Case TipoDocumento

            ' Orders and quotes get all the filter labels. The sixth filter appears only when the
            ' second configurable field label from GetGBL_MAJOLLY(2, False) is not empty.
            Case GEA_TipoDocumento.OrdineClienti, GEA_TipoDocumento.OrdineFornitori
                Testata = Traduci("Seleziona Ordini")
                sFunzFiltroSerieDoc = Traduci("Serie Documento")
                sFunzFiltroNumDoc = Traduci("Numero Documento")
                sFunzFiltroVsRif = Traduci("Vs.Riferimento")
                sFunzFiltroCausale = Traduci("Causale")
                sFunzFiltroReparto = Traduci("Reparto")
                ' The same configured label is reused by FiltraJolly2 in its prompt text.
                If GetGBL_MAJOLLY(2, False) <> "" Then
                    sFunzFiltroJolly2 = Traduci(GetGBL_MAJOLLY(2, False))
                End If
                sFunzSelectAll = Traduci("Tutto Consegnato")
                sFunzClearAll = Traduci("Annulla Selezione")

                MsgConferma = Traduci("Saranno importati i prodotti in ordine")
                ' In "SCO" mode the confirmation speaks of assigning rather than importing. This
                ' text is assigned without passing through Traduci.
                If TipoDocumentoModalita = "SCO" Then
                    MsgConferma = "Saranno assegnati i prodotti in ordine"
                End If

            Case GEA_TipoDocumento.PreventivoClienti, GEA_TipoDocumento.PreventivoFornitori
                Testata = Traduci("Seleziona Offerte")
                sFunzFiltroSerieDoc = Traduci("Serie Documento")
                sFunzFiltroNumDoc = Traduci("Numero Documento")
                sFunzFiltroVsRif = Traduci("Vs.Riferimento")
                sFunzFiltroCausale = Traduci("Causale")
                sFunzFiltroReparto = Traduci("Reparto")
                If GetGBL_MAJOLLY(2, False) <> "" Then
                    sFunzFiltroJolly2 = Traduci(GetGBL_MAJOLLY(2, False))
                End If
                sFunzSelectAll = Traduci("Tutto Consegnato")
                sFunzClearAll = Traduci("Annulla Selezione")

                MsgConferma = Traduci("Saranno importati i prodotti su preventivi")
                If TipoDocumentoModalita = "SCO" Then
                    MsgConferma = "Saranno assegnati i prodotti su preventivi"
                End If

            ' Delivery notes have two modes. "FATTURA" gives a tick list of whole notes to invoice
            ' with no return command. Any other mode gives on-approval lines, where both purchased
            ' and returned commands are offered.
            Case GEA_TipoDocumento.DDTClienti
                ' Only in the non-"FATTURA" branch is sFunzResoAll set, so "Tutto Reso" appears in
                ' the menu only for on-approval lines.
                If TipoDocumentoModalita = "FATTURA" Then
                    Testata = Traduci("Seleziona DDT")
                    sFunzSelectAll = Traduci("Fatturare Tutto")
                    sFunzClearAll = Traduci("Annulla Selezione")

                    MsgConferma = Traduci("Questo comando fattura i DDT selezionati.")
                Else
                    Testata = Traduci("Seleziona DDT di Visione")
                    sFunzSelectAll = Traduci("Tutto Acquistato")
                    sFunzResoAll = Traduci("Tutto Reso")
                    sFunzClearAll = Traduci("Annulla Selezione")

                    MsgConferma = Traduci("Questo comando rende definitiva la vendita dei prodotti in visione.")
                End If

            ' Only "DACOMPENSARE" mode is configured; any other mode leaves every label empty, so
            ' the header and menu stay bare.
            Case GEA_TipoDocumento.FatturaClienti, GEA_TipoDocumento.FatturaClienti
                ' Offsetting invoices uses the tick column TF_FATTURATA as its selection flag,
                ' both here and in SetValue and btnOk_Click.
                If TipoDocumentoModalita = "DACOMPENSARE" Then
                    Testata = Traduci("Seleziona Fattura")
                    sFunzSelectAll = Traduci("Compensare Tutto")
                    sFunzClearAll = Traduci("Annulla Selezione")

                    MsgConferma = Traduci("Questo comando compensa le fatture selezionate")
                Else
                End If

        End Select

        ' When the premium check fails, the header only gets a note. btnOk_Click repeats the check
        ' and stops before producing any output.
        If GeaPRM.IsPremiumVersion(False, False, "SelectDocument_WPF") = False Then
            Testata = Testata + " (Funz.PREMIUM non attive)"
        End If

        ' The header shows the text assembled above, including any suffix.
        txtHeader.Text = Testata

        ' Any leftover result from a previous use of the same instance is discarded before the
        ' list is loaded.
        ClearCollection(OutputSelected)

        ' The free-text reference box is hidden, but FGo still reads its Text and adds a LIKE
        ' condition when it is not empty.
        LabelVsRif.Visibility = Visibility.Hidden
        TextVsRif.Visibility = Visibility.Hidden

        Select Case TipoDocumento
            Case GEA_TipoDocumento.PreventivoClienti, GEA_TipoDocumento.PreventivoFornitori, GEA_TipoDocumento.OrdineClienti, GEA_TipoDocumento.OrdineFornitori
            Case Else

        End Select

        ' The menu must be built after the labels are set above, because each entry depends on its
        ' label being non-empty.
        Call CreaBarraMenu()

        ' PreparaFGo may ask for a document number in vision mode after the list is loaded.
        Call FGo()

        ' This runs after the first FGo, because it reads TB_NUMERO_ES from rows that are already
        ' loaded. It may then call FGo a second time.
        Call PreparaFGo()

    End Sub

    ''' <summary>
    ''' Builds the "Funzioni" menu from the bulk labels and the "Filtra per" menu from the filter
    ''' labels. Each entry's handler is a method of this window.
    ''' </summary>
    Sub CreaBarraMenu()

        Dim bGroup As Boolean = True

        ' Menu  **************************************
        Dim OP1Funz = Wpf_SetMenuItem("Funzioni")

        ' "Tutto Consegnato", "Fatturare Tutto" or "Compensare Tutto" all route to
        ' SetValue("SelectAll"); what that fills depends on the document type.
        If sFunzSelectAll <> "" Then
            OP1Funz.Items.Add(Wpf_SetMenuItem(sFunzSelectAll, AddressOf SelectAll, "Acquista.png"))
        End If
        ' The return entry exists only in on-approval delivery note mode, the one branch of Loaded
        ' that sets sFunzResoAll.
        If sFunzResoAll <> "" Then
            OP1Funz.Items.Add(Wpf_SetMenuItem(sFunzResoAll, AddressOf ResoAll))
        End If
        If sFunzClearAll <> "" Then
            OP1Funz.Items.Add(Wpf_SetMenuItem(sFunzClearAll, AddressOf ClearAll, "Acquista_Togli.png"))
        End If

        ' The enlarge entry is added for every document type; Massimizza itself limits how far the
        ' window grows.
        OP1Funz.Items.Add(Wpf_SetMenuItem("Ingrandisci Finestra", AddressOf Massimizza))

        MenuPrinc.Items.Add(OP1Funz)

        ' Menu con aggiunta delle relative voci di Filtro ********************************************************************

        Dim bGroup2 As Boolean = True
        Dim bAdd2 As Boolean = False
        ' bAdd2 records whether any filter entry was added, so the filter menu and its "Togli
        ' tutti i filtri" entry appear only when there is something to clear.
        Dim OP2Filtro = Wpf_SetMenuItem("Filtra per")

        If sFunzFiltroSerieDoc <> "" Then
            OP2Filtro.Items.Add(Wpf_SetMenuItem(sFunzFiltroSerieDoc, AddressOf FiltraSerieDoc))
            bAdd2 = True
        End If

        If sFunzFiltroNumDoc <> "" Then
            OP2Filtro.Items.Add(Wpf_SetMenuItem(sFunzFiltroNumDoc, AddressOf FiltraNumDoc))
            bAdd2 = True
        End If

        If sFunzFiltroVsRif <> "" Then
            OP2Filtro.Items.Add(Wpf_SetMenuItem(sFunzFiltroVsRif, AddressOf FiltraVsRif))
            bAdd2 = True
        End If

        If sFunzFiltroCausale <> "" Then
            OP2Filtro.Items.Add(Wpf_SetMenuItem(sFunzFiltroCausale, AddressOf FiltraCausale))
            bAdd2 = True
        End If

        If sFunzFiltroReparto <> "" Then
            OP2Filtro.Items.Add(Wpf_SetMenuItem(sFunzFiltroReparto, AddressOf FiltraReparto))
            bAdd2 = True
        End If

        If sFunzFiltroJolly2 <> "" Then
            OP2Filtro.Items.Add(Wpf_SetMenuItem(sFunzFiltroJolly2, AddressOf FiltraJolly2))
            bAdd2 = True
        End If

        ' For delivery notes and invoices no filter label is set, so the whole "Filtra per" menu
        ' is left out.
        If bAdd2 = True Then
            OP2Filtro.Items.Add(Wpf_SetMenuItem("Togli tutti i filtri", AddressOf TogliFiltri))

            MenuPrinc.Items.Add(OP2Filtro)
        End If

    End Sub

    ''' <summary>
    ''' Each text filter handler prompts with the current value as the default, stores what the user
    ''' typed and reloads through FGo. An empty answer therefore removes that single filter.
    ''' </summary>
    Sub FiltraSerieDoc(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim STRSegnalazionePerdita As String
        STRSegnalazionePerdita = Traduci("Inserire Serie Documento") & vbNewLine
        STRSegnalazionePerdita = STRSegnalazionePerdita & Traduci(MSG_QTACONS_PERSE)

        ' The value becomes a TO_TIPO_ES equality condition in FGo.
        ValoreFiltroSerieDoc = Conv(Wpf_InputBox(STRSegnalazionePerdita, "", ValoreFiltroSerieDoc, False), VariantType.String)
        ' Reloading rebuilds the grid, which resets every QTACONS back to zero; this is what the
        ' warning text refers to.
        FGo()
    End Sub

    Sub FiltraNumDoc(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim STRSegnalazionePerdita As String
        STRSegnalazionePerdita = Traduci("Inserire Numero Documento") & vbNewLine
        STRSegnalazionePerdita = STRSegnalazionePerdita & Traduci(MSG_QTACONS_PERSE)

        ' The number is passed to CSQL as numeric for TO_NUMERO_ES, so text that is not a number
        ' depends on how CSQL converts it.
        ValoreFiltroNumDoc = Conv(Wpf_InputBox(STRSegnalazionePerdita, "", ValoreFiltroNumDoc, False), VariantType.String)
        FGo()
    End Sub

    Sub FiltraVsRif(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim STRSegnalazionePerdita As String
        STRSegnalazionePerdita = Traduci("Inserire Vs. Riferimento o parte di esso") & vbNewLine
        STRSegnalazionePerdita = STRSegnalazionePerdita & Traduci(MSG_QTACONS_PERSE)

        ' The prompt asks for the reference or part of it, and FGo compares it with LIKE, passing
        ' True as the extra CSQL argument.
        ValoreFiltroVsRif = Conv(Wpf_InputBox(STRSegnalazionePerdita, "", ValoreFiltroVsRif, False), VariantType.String)
        FGo()
    End Sub

    ''' <summary>
    ''' Causale and Reparto use a lookup form on their code tables instead of free text. The code
    ''' picked there is stored as the filter value and the list is reloaded.
    ''' </summary>
    Public Sub FiltraCausale(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The value returned from TA_CAUSALE becomes a LIKE condition on TO_CAUSALE in FGo,
        ' without the extra True argument used for the reference filter.
        ValoreFiltroCausale = LoadSearchForm( _
                                "TA_CAUSALE", _
                                "TA_COD", "TA_DESCRI", _
                                "", "", "Causale Ordine", "", Me)
        FGo()
    End Sub

    ''' <summary>
    ''' The returned code is compared for equality with MA_CODREPARTO, which comes from the MA_ANAG
    ''' join in FGo.
    ''' </summary>
    Sub FiltraReparto(ByVal sender As Object, ByVal e As System.EventArgs)
        ValoreFiltroReparto = LoadSearchForm( _
                    "TA_REPARTO", _
                    "TA_COD", "TA_DESCRI", _
                    "", "", "Reparto", "", Me)
        FGo()
    End Sub

    ''' <summary>
    ''' The prompt embeds the configured label of the second extra field, and FGo matches the answer
    ''' with LIKE on DO_MA_JOLLY2.
    ''' </summary>
    Sub FiltraJolly2(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim STRSegnalazionePerdita As String
        STRSegnalazionePerdita = Traduci("Inserire " & GetGBL_MAJOLLY(2, False) & " o parte di esso") & vbNewLine
        STRSegnalazionePerdita = STRSegnalazionePerdita & Traduci(MSG_QTACONS_PERSE)

        ValoreFiltroJolly2 = Conv(Wpf_InputBox(STRSegnalazionePerdita, "", ValoreFiltroJolly2, False), VariantType.String)
        FGo()
    End Sub

    ''' <summary>
    ''' Clears every stored filter value at once, but only after a Yes/No confirmation that warns
    ''' typed quantities will be lost.
    ''' </summary>
    Sub TogliFiltri(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim iNum As Integer = 0
        Dim STRSegnalazionePerdita As String
        STRSegnalazionePerdita = Traduci("Togli Filtri") & vbNewLine
        STRSegnalazionePerdita = STRSegnalazionePerdita & Traduci(MSG_QTACONS_PERSE)

        ' The default button is the second one, so pressing Enter without choosing leaves the
        ' filters untouched.
        iNum = Wpf_MessageBox(STRSegnalazionePerdita, "", Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(Windows.Forms.MessageBoxDefaultButton.Button2, MessageBoxResult))
        If iNum <> Windows.Forms.DialogResult.Yes Then Exit Sub

        ' The reference text box, if it holds text, is not cleared here, so its condition survives
        ' the reload.
        ValoreFiltroSerieDoc = ""
        ValoreFiltroNumDoc = ""
        ValoreFiltroVsRif = ""
        ValoreFiltroCausale = ""
        ValoreFiltroReparto = ""
        ValoreFiltroJolly2 = ""

        FGo()
    End Sub

    ''' <summary>
    ''' The three bulk handlers pass a mode name to SetValue. Only "SelectAll", "ResoAll" and
    ''' "ClearAll" are recognised there.
    ''' </summary>
    Sub SelectAll(ByVal sender As Object, ByVal e As System.EventArgs)
        Call SetValue("SelectAll")
    End Sub

    Sub ResoAll(ByVal sender As Object, ByVal e As System.EventArgs)
        Call SetValue("ResoAll")
    End Sub

    Sub ClearAll(ByVal sender As Object, ByVal e As System.EventArgs)
        Call SetValue("ClearAll")
    End Sub

    ''' <summary>
    ''' Enlarges the window by 300 by 100 and moves it 150 left and 50 up, so its centre stays put.
    ''' For example, a 700-wide window reaches 1000 after one call, and every later call returns at
    ''' once.
    ''' </summary>
    Sub Massimizza(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.Width >= 1000 Then Exit Sub

        ' With Manual startup location, the window keeps the explicit Left and Top values set
        ' below.
        WindowStartupLocation = Windows.WindowStartupLocation.Manual

        ' The inner border is grown by the same amounts as the window so the content fills the new
        ' size.
        MainBorder_NoShadow.Height += 100
        MainBorder_NoShadow.Width += 300

        Height += 100
        Width += 300

        Left -= 150
        Top -= 50
    End Sub

    ''' <summary>
    ''' Fills the editable columns of the selected rows, or of all rows when none is selected. TIPO
    ''' chooses between full quantity, full return and clear, and the meaning changes with the
    ''' document type. Rows are changed in place through their DataRowView, so btnOk_Click later
    ''' reads these values.
    ''' </summary>
    Sub SetValue(ByVal TIPO As String)

        'contrllo che la matrice corrisponda alla Qta inserita
        'se riga con una matrice NON a posto lascio la quantita senza taglie
        Dim STRSegnalazione As String
        ' This warning is shown whenever a row's computed _TC text disagrees with its numeric
        ' quantity, which the text calls the size/colour matrix.
        STRSegnalazione = Traduci("Attenzione !!") & vbNewLine
        STRSegnalazione = STRSegnalazione & Traduci("La Matrice Taglie/Colori non corrisponde alla Quantità complessiva. E' necessario reinserire i dettagli.")

        Dim DRV As DataRowView

        Dim bValue_TB_FATTURATA As Boolean
        Dim bValue_TF_FATTURATA As Boolean

        Dim sValue_DO_QTA_TC As String
        Dim sValue_QTADACONS_TC As String

        Dim fValue_QTACONS As Single
        Dim fValue_QTARESA As Single

        ' With nothing selected the command applies to the whole list. Because this selects every
        ' item, the selection remains in place afterwards.
        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            UC_ListWiew.ListView1.SelectAll()
        End If

        For Each DRV In UC_ListWiew.ListView1.SelectedItems

            Dim bOK As Boolean = True

            Select Case TipoDocumento

                ' For order and quote lines only "SelectAll" and "ClearAll" act. Any other TIPO
                ' leaves the quantity at 0 and the text empty, which has the same effect as
                ' clearing.
                Case GEA_TipoDocumento.PreventivoClienti, GEA_TipoDocumento.OrdineClienti, GEA_TipoDocumento.PreventivoFornitori, GEA_TipoDocumento.OrdineFornitori
                    Dim STR_SQL_VALUE_QTACONS As String
                    Dim STRTC As String

                    fValue_QTACONS = 0
                    STRTC = ""
                    STR_SQL_VALUE_QTACONS = TIPO

                    Select Case STR_SQL_VALUE_QTACONS

                        ' The delivered quantity becomes the whole outstanding quantity. For
                        ' example, with DO_QTA 10 and DO_QTACONS 4, FGo computed QTADACONS as 6,
                        ' so QTACONS becomes 6.
                        Case "SelectAll"
                            fValue_QTACONS = Conv(DRV("QTADACONS"), VariantType.Single)
                            sValue_DO_QTA_TC = Conv(DRV("DO_QTA_TC"), VariantType.String)
                            sValue_QTADACONS_TC = Conv(DRV("QTADACONS_TC"), VariantType.String)
                            ' The _TC text is produced by GEAQTA_Operazione with "-" applied to
                            ' the ordered text DO_QTA_TC and the outstanding text QTADACONS_TC.
                            STRTC = GEAQTA_Operazione("-", sValue_DO_QTA_TC, sValue_QTADACONS_TC)


                        Case "ClearAll"
                            fValue_QTACONS = 0
                            STRTC = ""

                    End Select

                    ' If the quantity derived from the text differs from the numeric one, the
                    ' numeric value wins. For example, text worth 5 against a quantity of 6 turns
                    ' the text into "6". The warning appears only when GBL_TAGLIECOLORI is on and
                    ' the text held a positive quantity.
                    If GEAQTA_GetQtaFromTC(STRTC) <> fValue_QTACONS Then
                        If GBL_TAGLIECOLORI And GEAQTA_GetQtaFromTC(STRTC) > 0 Then Wpf_MessageBox(STRSegnalazione)
                        STRTC = fValue_QTACONS
                    End If

                    ' Both values are written back into the row, which updates the grid cell the
                    ' user sees.
                    DRV("QTACONS") = Conv(fValue_QTACONS, VariantType.Single)
                    DRV("QTACONS_TC") = Conv(STRTC, VariantType.String)

                ' Delivery notes in "FATTURA" mode only toggle the TB_FATTURATA tick. Other modes
                ' set purchased and returned quantities, filled from the note line quantity.
                Case GEA_TipoDocumento.DDTClienti

                    ' "SelectAll" ticks every affected row, while "ResoAll" and "ClearAll" untick
                    ' them.
                    If TipoDocumentoModalita = "FATTURA" Then
                        'aggiorno i valori presenti nella colonna scelta da Utente 
                        bValue_TB_FATTURATA = False
                        Select Case TIPO
                            Case "SelectAll"
                                bValue_TB_FATTURATA = True
                                'False è già settato a default quindi non serve settarlo

                        End Select

                        DRV("TB_FATTURATA") = Conv(bValue_TB_FATTURATA, VariantType.Boolean)

                    Else
                        'aggiorno i valori presenti nelle rispettive colonne scelte da Utente '
                        Dim STR_SQL_VALUE_QTACONS As String
                        Dim STR_SQL_VALUE_QTACONS_TC As String
                        Dim STR_SQL_VALUE_QTARESA_TC As String

                        ' Both quantities are reset before the Select, so an unrecognised TIPO
                        ' also clears the row.
                        fValue_QTACONS = 0
                        fValue_QTARESA = 0
                        STR_SQL_VALUE_QTACONS_TC = ""
                        STR_SQL_VALUE_QTARESA_TC = ""
                        STR_SQL_VALUE_QTACONS = TIPO

                        Select Case STR_SQL_VALUE_QTACONS

                            ' Purchase and return are exclusive here. For example, a line with
                            ' DB_QTA 3 gets QTACONS 3 and QTARESA 0, while "ResoAll" swaps these
                            ' to QTACONS 0 and QTARESA 3.
                            Case "SelectAll"
                                fValue_QTACONS = Conv(DRV("DB_QTA"), VariantType.Single)
                                STR_SQL_VALUE_QTACONS_TC = Conv(DRV("DB_QTA_TC"), VariantType.String)
                                fValue_QTARESA = 0
                                STR_SQL_VALUE_QTARESA_TC = ""
                            Case "ResoAll"
                                fValue_QTACONS = 0
                                STR_SQL_VALUE_QTACONS_TC = ""
                                fValue_QTARESA = Conv(DRV("DB_QTA"), VariantType.Single)
                                STR_SQL_VALUE_QTARESA_TC = Conv(DRV("DB_QTA_TC"), VariantType.String)
                            Case "ClearAll"
                                fValue_QTACONS = 0
                                STR_SQL_VALUE_QTACONS_TC = ""
                                fValue_QTARESA = 0
                                STR_SQL_VALUE_QTARESA_TC = ""

                        End Select

                        ' Each side is checked separately: a text whose quantity does not match
                        ' its numeric value is replaced by that value, with the same warning rule
                        ' as for orders.
                        If GEAQTA_GetQtaFromTC(STR_SQL_VALUE_QTACONS_TC) <> fValue_QTACONS Then
                            If GBL_TAGLIECOLORI And GEAQTA_GetQtaFromTC(STR_SQL_VALUE_QTACONS_TC) > 0 Then Wpf_MessageBox(STRSegnalazione)
                            STR_SQL_VALUE_QTACONS_TC = fValue_QTACONS
                        End If

                        If GEAQTA_GetQtaFromTC(STR_SQL_VALUE_QTARESA_TC) <> fValue_QTARESA Then
                            If GBL_TAGLIECOLORI And GEAQTA_GetQtaFromTC(STR_SQL_VALUE_QTARESA_TC) > 0 Then Wpf_MessageBox(STRSegnalazione)
                            STR_SQL_VALUE_QTARESA_TC = fValue_QTARESA
                        End If

                        ' All four columns are written in one pass so that purchased and returned
                        ' values on a row stay consistent.
                        DRV("QTACONS") = Conv(fValue_QTACONS, VariantType.Single)
                        DRV("QTACONS_TC") = Conv(STR_SQL_VALUE_QTACONS_TC, VariantType.String)
                        DRV("QTARESA") = Conv(fValue_QTARESA, VariantType.Single)
                        DRV("QTARESA_TC") = Conv(STR_SQL_VALUE_QTARESA_TC, VariantType.String)

                    End If


                ' Invoices to offset only toggle the TF_FATTURATA tick. "SelectAll" sets it, and
                ' any other TIPO clears it.
                Case GEA_TipoDocumento.FatturaClienti, GEA_TipoDocumento.FatturaClienti
                    If TipoDocumentoModalita = "DACOMPENSARE" Then
                        'aggiorno il valore presente nella colonne scelte da Utente '
                        bValue_TF_FATTURATA = False
                        Select Case TIPO
                            Case "SelectAll"
                                bValue_TF_FATTURATA = True
                                'False è già settato a default quindi non serve settarlo
                        End Select

                        ' VerificaOK later totals TF_PAGATO over exactly the rows ticked here.
                        DRV("TF_FATTURATA") = Conv(bValue_TF_FATTURATA, VariantType.Boolean)

                    Else
                    End If

            End Select

        Next

    End Sub

    ''' <summary>
    ''' For a window opened with ShowDialog, setting DialogResult closes it and returns False to the
    ''' caller, leaving OutputSelected as cleared at load.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        DialogResult = False

    End Sub

    ''' <summary>
    ''' Runs the premium check, VerificaOK and a Yes/No confirmation, then rebuilds OutputSelected
    ''' from every grid row, not only the selected ones. It closes the dialog with True only when at
    ''' least one row produced output.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim DRV As DataRowView
        Dim ArticoloDaDocumento As GEA_ListaArticoli_DaDocumenti

        Dim bValue_TB_FATTURATA As Boolean
        Dim bValue_TF_FATTURATA As Boolean

        Dim fValue_QTACONS As Single
        Dim fValue_QTARESA As Single

        'SE sono in premium versione lascio procedere senn esco
        If GeaPRM.IsPremiumVersion(False, True, "SelectDocument_WPF") = False Then Exit Sub

        ' Only invoices in "DACOMPENSARE" mode can fail this check; every other type passes.
        If VerificaOK() = False Then
            Exit Sub
        End If

        ' The short wait from the shared Wait helper runs before the confirmation box is built.
        Call Wait(0.1)

        Dim STRMSG As String = ""
        STRMSG = STRMSG & MsgConferma & vbNewLine
        ' The warning that later edits will not restore the current state is left out for delivery
        ' notes.
        If TipoDocumento <> GEA_TipoDocumento.DDTClienti Then
            STRMSG = STRMSG & Traduci("La successiva eliminazione o modifica del documento generato non ripristinerà lo stato attuale") & vbNewLine
        End If
        STRMSG = STRMSG & Traduci("Si vuole procedere ?") & vbNewLine

        If Wpf_MessageBox(STRMSG, Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(Windows.Forms.MessageBoxDefaultButton.Button2, MessageBoxResult)) = Windows.Forms.DialogResult.Yes Then

            ' Stays True until some row adds an entry, and decides below whether the dialog may
            ' close.
            Dim LastRowSelectedCantDo As Boolean = True

            ' The collection is cleared here, just before the rows are read, so a previous attempt
            ' that was rejected by the empty check does not leave stale entries.
            ClearCollection(OutputSelected)

            For Each DRV In UC_ListWiew.ListView1.Items

                Select Case TipoDocumento
                    ' Only rows with a positive QTACONS are exported, so a cleared row or one set
                    ' to a negative value is skipped.
                    Case GEA_TipoDocumento.PreventivoClienti, GEA_TipoDocumento.OrdineClienti, GEA_TipoDocumento.PreventivoFornitori, GEA_TipoDocumento.OrdineFornitori
                        fValue_QTACONS = Conv(DRV("QTACONS"), VariantType.Single)
                        If fValue_QTACONS > 0 Then
                            With ArticoloDaDocumento
                                .NumDoc = Conv(DRV("DO_NUMERO"), VariantType.Long)
                                .ProgrDoc = Conv(DRV("DO_PROGR"), VariantType.Integer)
                                .CodArt = Conv(DRV("DO_ART"), VariantType.String)
                                ' DO_VAR is read inside Try, so a failed read of that field leaves
                                ' an empty variant instead of aborting the loop.
                                Try
                                    .Var = Conv(DRV("DO_VAR"), VariantType.String)
                                Catch ex As Exception
                                    .Var = ""
                                End Try

                                ' The delivered quantity and its text come from the editable
                                ' columns. The return part is set to zero and empty because orders
                                ' have no returns.
                                .QTA.Qta = Conv(DRV("QTACONS"), VariantType.Single)
                                .QTA.Qta_TC = Conv(DRV("QTACONS_TC"), VariantType.String)
                                .QTA.UnMis = Conv(DRV("DO_UNMIS"), VariantType.String)
                                .QTA_Ritorno.Qta = 0
                                .QTA_Ritorno.Qta_TC = ""
                                .QTA_Ritorno.UnMis = ""

                                ' The same local variable is reused for every row, with all its
                                ' fields assigned again before each Add.
                                OutputSelected.Add(ArticoloDaDocumento)
                                LastRowSelectedCantDo = False
                            End With
                        End If

                    Case GEA_TipoDocumento.DDTClienti
                        ' In "FATTURA" mode the output is the internal note number TB_NUMERO of
                        ' each ticked note, not its displayed number.
                        If TipoDocumentoModalita = "FATTURA" Then
                            bValue_TB_FATTURATA = Conv(DRV("TB_FATTURATA"), VariantType.Boolean)
                            If bValue_TB_FATTURATA = True Then

                                Dim NumDoc As Long = Conv(DRV("TB_NUMERO"), VariantType.Long)
                                OutputSelected.Add(NumDoc)
                                LastRowSelectedCantDo = False
                            End If
                        Else
                            ' An on-approval line is exported when it has either a purchased or a
                            ' returned quantity, e.g. QTACONS 0 with QTARESA 2 still produces an
                            ' entry.
                            fValue_QTACONS = Conv(DRV("QTACONS"), VariantType.Single)
                            fValue_QTARESA = Conv(DRV("QTARESA"), VariantType.Single)
                            If fValue_QTACONS > 0 Or fValue_QTARESA > 0 Then
                                With ArticoloDaDocumento
                                    .NumDoc = Conv(DRV("DB_NUMERO"), VariantType.Long)
                                    .ProgrDoc = Conv(DRV("DB_PROGR"), VariantType.Integer)
                                    .CodArt = Conv(DRV("DB_ART"), VariantType.String)
                                    Try
                                        .Var = Conv(DRV("DB_VAR"), VariantType.String)
                                    Catch ex As Exception
                                        .Var = ""
                                    End Try

                                    ' Purchased quantities go into QTA and returned ones into
                                    ' QTA_Ritorno, both using the line's own unit of measure
                                    ' DB_UNMIS.
                                    .QTA.Qta = Conv(DRV("QTACONS"), VariantType.Single)
                                    .QTA.Qta_TC = Conv(DRV("QTACONS_TC"), VariantType.String)
                                    .QTA.UnMis = Conv(DRV("DB_UNMIS"), VariantType.String)
                                    .QTA_Ritorno.Qta = Conv(DRV("QTARESA"), VariantType.Single)
                                    .QTA_Ritorno.Qta_TC = Conv(DRV("QTARESA_TC"), VariantType.String)
                                    .QTA_Ritorno.UnMis = Conv(DRV("DB_UNMIS"), VariantType.String)

                                    OutputSelected.Add(ArticoloDaDocumento)
                                    LastRowSelectedCantDo = False
                                End With
                            End If
                        End If

                    ' For offsetting, the output is the internal invoice number TF_NUMERO of each
                    ' ticked row.
                    Case GEA_TipoDocumento.FatturaClienti, GEA_TipoDocumento.FatturaClienti
                        If TipoDocumentoModalita = "DACOMPENSARE" Then
                            bValue_TF_FATTURATA = Conv(DRV("TF_FATTURATA"), VariantType.Boolean)
                            If bValue_TF_FATTURATA = True Then
                                Dim NumDoc As Long = Conv(DRV("TF_NUMERO"), VariantType.Long)
                                OutputSelected.Add(NumDoc)
                                LastRowSelectedCantDo = False
                            End If
                        Else
                        End If
                End Select

            Next

            ' When nothing was exported the window stays open, the message appears and
            ' OutputSelected remains empty.
            If LastRowSelectedCantDo = True Then
                Messaggio("Selezionare almeno una riga indicando la quantità consegnata nella relativa colonna")
                Exit Sub
            End If

            ' Setting True closes the dialog, and the caller then reads OutputSelected.
            DialogResult = True

        End If

    End Sub

    ''' <summary>
    ''' Acts only for on-approval delivery notes opened without a document number. If the loaded
    ''' list yields a number, the list is reloaded limited to that document.
    ''' </summary>
    Sub PreparaFGo()

        Select Case TipoDocumento
            Case GEA_TipoDocumento.DDTClienti
                If TipoDocumentoModalita = "FATTURA" Then
                Else

                    ' With a single row, its TB_NUMERO_ES is taken silently. As soon as a second
                    ' row exists, the user is asked for the number, with the first row's number as
                    ' the default.
                    If InputNumero = 0 Then
                        Dim DRV As DataRowView
                        For Each DRV In UC_ListWiew.ListView1.Items
                            ' The number is converted as Double and then stored in a Long
                            ' variable.
                            Dim NumDoc As Long = Conv(DRV("TB_NUMERO_ES"), VariantType.Double)
                            If InputNumero = 0 Then
                                InputNumero = NumDoc
                            Else
                                ' The prompt repeats until the answer converts to a number greater
                                ' than zero, so the user cannot leave it without a positive value.
                                Do
                                    InputNumero = Conv(Wpf_InputBox("Indicare il Numero del documento da gestire", "", CStr(InputNumero), False), VariantType.Long)
                                Loop Until InputNumero > 0
                                Exit For
                            End If
                        Next
                        ' With no rows loaded, InputNumero stays 0 and the first, unfiltered list
                        ' remains.
                        If InputNumero > 0 Then
                            Call FGo()
                        Else
                        End If
                    Else
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Returns False and shows the maximum allowed amount when the ticked invoices to offset total
    ''' more than InputImportoMax. Every other document type passes unchecked.
    ''' </summary>
    Function VerificaOK() As Boolean

        Select Case TipoDocumento
            Case GEA_TipoDocumento.FatturaClienti, GEA_TipoDocumento.FatturaClienti
                If TipoDocumentoModalita = "DACOMPENSARE" Then
                    Dim DRV As DataRowView
                    Dim fSaldoTot As Double = 0
                    ' For example, ticked rows with TF_PAGATO 300 and 250 total 550. Against a
                    ' maximum of 500 this is refused, while against a maximum of 550 it is
                    ' accepted because the test is strictly greater.
                    For Each DRV In UC_ListWiew.ListView1.Items
                        If Conv(DRV("TF_FATTURATA"), VariantType.Boolean) Then
                            fSaldoTot += Conv(DRV("TF_PAGATO"), VariantType.Double)
                        End If
                    Next
                    If fSaldoTot > InputImportoMax Then
                        Dim STRSegnalazione As String = ""
                        STRSegnalazione += "L'importo che si desidera compensare è superiore a quello consentito" & vbNewLine
                        STRSegnalazione &= "Importo massimo : " & Conv(InputImportoMax, VariantType.String)

                        Messaggio(STRSegnalazione)
                        Return False
                    End If
                Else
                End If
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Builds and runs the query for the current document type and mode, hands the data set to
    ''' UC_ListWiew, then declares the visible columns. Order and quote lines get computed QTADACONS
    ''' plus a zero QTACONS; on-approval lines get zero QTACONS and QTARESA. The editable columns
    ''' start as a zero cast by CastZeroToSingle with empty _TC text, so each reload resets them.
    ''' </summary>
    Sub FGo()

        Select Case TipoDocumento
            Case GEA_TipoDocumento.PreventivoClienti, GEA_TipoDocumento.OrdineClienti, GEA_TipoDocumento.PreventivoFornitori, GEA_TipoDocumento.OrdineFornitori

                Dim sFunzQtaDaCons_Visuale As String = "Q.DaCons"
                Dim sFunzQtaAlias As String = "CONSEGNATA"

                Dim Confronto As String
                Dim sWhere As String
                Dim CastZero As String
                Dim SQL As String

                Dim bValue_QTACONS As Boolean

                ' "LAV" and "SCO" measure the outstanding quantity against DO_QTALAN instead of
                ' DO_QTACONS. The column header changes to "ASSEGNATA" to match.
                Select Case TipoDocumentoModalita
                    Case "LAV", "SCO"
                        sFunzQtaDaCons_Visuale = "Q.Da Lav"
                        sFunzQtaAlias = "ASSEGNATA"
                    Case Else
                End Select

                ' The outstanding quantity is computed in the query itself, e.g. DO_QTA 10 minus
                ' DO_QTACONS 4 gives QTADACONS 6. The _TC text is taken from the matching column
                ' without any subtraction.
                Confronto = "(DO_QTA - DO_QTACONS)"
                SQL_QTADACONS_TC = "DO_QTACONS_TC"
                Select Case TipoDocumentoModalita
                    Case "LAV", "SCO"
                        Confronto = "(DO_QTA - DO_QTALAN)"
                        SQL_QTADACONS_TC = "DO_QTALAN_TC"
                    Case Else
                End Select

                ' Only lines with something still outstanding are listed. In normal mode, orders
                ' whose state equals GBL_STATOORDINE_EVASO are also excluded.
                sWhere = ""
                Select Case TipoDocumentoModalita
                    Case "LAV", "SCO"
                        sWhere = "WHERE DO_QTA > DO_QTALAN"
                    Case Else
                        sWhere = "WHERE DO_QTA > DO_QTACONS"
                        sWhere &= " AND (TO_STATO <> " & CSQL(GBL_STATOORDINE_EVASO, ConvSQL.Text) & ") "
                End Select

                ' TO_TIPO separates the four kinds. Any type not matched above, i.e. customer
                ' orders, uses the order type value returned by
                ' GetGBL_TIPOORDINE_ORDINE_PERRICERCA.
                If TipoDocumento = GEA_TipoDocumento.OrdineFornitori Then
                    sWhere &= " AND (TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDFOR(), ConvSQL.Text) & ") "

                ElseIf TipoDocumento = GEA_TipoDocumento.PreventivoFornitori Then
                    sWhere &= " AND (TO_TIPO = " & CSQL(GetGBL_TIPOORDINE_PREVENTIVOFORNITORI(), ConvSQL.Text) & ") "

                ElseIf TipoDocumento = GEA_TipoDocumento.PreventivoClienti Then
                    sWhere &= " AND (TO_TIPO = " & CSQL(GetGBL_TIPOORDINE_PREVENTIVOCLIENTI(), ConvSQL.Text) & ") "

                Else
                    sWhere &= " AND (TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDINE_PERRICERCA(), ConvSQL.Text) & ") "

                End If

                ' Each user filter adds one AND condition, so setting several filters narrows the
                ' result to rows matching all of them.
                If ValoreFiltroSerieDoc <> "" Then
                    sWhere &= " AND (TO_TIPO_ES = " & CSQL(ValoreFiltroSerieDoc, ConvSQL.Text) & ") "
                End If

                If ValoreFiltroNumDoc <> "" Then
                    sWhere &= " AND (TO_NUMERO_ES = " & CSQL(ValoreFiltroNumDoc, ConvSQL.Numeric) & ") "
                End If

                If ValoreFiltroVsRif <> "" Then
                    sWhere &= " AND (TO_VSRIF LIKE " & CSQL(ValoreFiltroVsRif, ConvSQL.Text, True) & ") "
                End If

                If ValoreFiltroCausale <> "" Then
                    sWhere &= " AND (TO_CAUSALE LIKE " & CSQL(ValoreFiltroCausale, ConvSQL.Text) & ") "
                End If

                If ValoreFiltroReparto <> "" Then
                    sWhere &= " AND (MA_CODREPARTO = " & CSQL(ValoreFiltroReparto, ConvSQL.Text) & ") "
                End If

                If ValoreFiltroJolly2 <> "" Then
                    sWhere &= " AND (DO_MA_JOLLY2 LIKE " & CSQL(ValoreFiltroJolly2, ConvSQL.Text, True) & ") "
                End If
                '-------------------------------------------------------------------

                Dim strWhereTitolo = "Elenco Righe Ordine inevase "

                ' When an article code is given, only that article's lines are listed.
                If InputCodArt <> "" Then
                    sWhere &= " AND DO_ART = " & CSQL(InputCodArt, ConvSQL.Text)
                    strWhereTitolo = " Cod.Art." & InputCodArt
                End If

                ' The two client conditions are wrapped in one pair of parentheses, so either the
                ' invoicing or the shipping client may match.
                If InputCodCli <> "" Then
                    sWhere &= " AND (TO_CLIFAT = " & CSQL(InputCodCli, ConvSQL.Text)
                    sWhere &= " OR TO_CLISPED = " & CSQL(InputCodCli, ConvSQL.Text) & ") "
                    strWhereTitolo = " Cod.Cl." & InputCodCli
                End If

                ' In "SCO" mode, orders whose invoicing client equals GBL_MAGAZ are left out.
                If TipoDocumentoModalita = "SCO" Then
                    sWhere &= " AND TO_CLIFAT <> " & CSQL(GBL_MAGAZ, ConvSQL.Text)
                End If

                Dim TextVsRifCriteria As String = Conv(TextVsRif.Text, VariantType.String)
                If TextVsRifCriteria <> "" Then

                    sWhere &= " AND TO_VSRIF LIKE " & CSQL(TextVsRifCriteria, ConvSQL.Text, True)

                End If

                ' Every column from both tables is selected, plus the four aliases the grid and
                ' SetValue rely on: QTADACONS, QTADACONS_TC, QTACONS and QTACONS_TC.
                SQL = ""
                SQL &= "OR_TESTATA.*, OR_DETTAGLIO.*, "
                SQL &= Confronto & " AS QTADACONS" & ", "
                SQL &= SQL_QTADACONS_TC & " AS QTADACONS_TC" & ", "
                ' CastZeroToSingle supplies the database-specific expression for a Single zero, so
                ' QTACONS arrives typed for editing.
                CastZero = CastZeroToSingle()
                SQL &= CastZero & " AS QTACONS" & ", "
                SQL &= "('') as QTACONS_TC "

                Dim STRsql_From As String = ""
                STRsql_From = "OR_DETTAGLIO"
                ' The joins are assembled through DBCreaJoin. MA_ANAG is always joined because the
                ' Reparto filter and the extra DO_MA_ fields refer to it, while AN_ANAG is joined
                ' only when an article code is given.
                STRsql_From = DBCreaJoin(STRsql_From, "OR_TESTATA", "OR_DETTAGLIO.DO_NUMERO = OR_TESTATA.TO_NUMERO")
                STRsql_From = DBCreaJoin(STRsql_From, "MA_ANAG", "OR_DETTAGLIO.DO_ART = MA_ANAG.MA_COD")
                If InputCodArt <> "" Then STRsql_From = DBCreaJoin(STRsql_From, "AN_ANAG", "OR_TESTATA.TO_CLIFAT = AN_ANAG.AN_COD")

                SQL = "SELECT " & SQL & " FROM " & STRsql_From

                ' The connection opens, its data set is passed to the grid, and the connection
                ' closes again.
                Dim DBReturn As New DBMaster(Nothing, Nothing, "", False, Nothing, True)
                DBReturn.Open("", Nothing, SQL & " " & sWhere, False, Nothing)
                UC_ListWiew.SetControl(DBReturn.DS)
                DBReturn.Close()
                DBReturn = Nothing

                ' Columns declared with width 0 are present for the code, such as DO_NUMERO and
                ' DO_PROGR read in btnOk_Click, even when given no display width.
                UC_ListWiew.AddColumn("DO_NUMERO", 0, "N.Int.", GetType(Long), False)
                UC_ListWiew.AddColumn("DO_PROGR", 0, "Pr.", GetType(Long), False)
                UC_ListWiew.AddColumn("OR_TESTATA.TO_NUMERO_ES", 50, "N.Ord.", GetType(Long), False)
                UC_ListWiew.AddColumn("OR_TESTATA.TO_DATAORD", 90, "Data", GetType(Date), False)
                UC_ListWiew.AddColumn("OR_TESTATA.TO_VSRIF", 60, "Vs.Rif.", GetType(String), False)
                UC_ListWiew.AddColumn("OR_TESTATA.TO_CAUSALE", 30, "Caus.", GetType(String), False)
                UC_ListWiew.AddColumn("DO_DATAPCONS", 90, "Consegna", GetType(Date), False)

                ' Widths are in units of 8. With no article filter the code column is 80 wide and
                ' the description 160. With variants the variant column becomes 32 and the
                ' description 128, and with lots the description loses another 40. An article
                ' filter leaves all three at zero.
                Dim IndexSize As Integer
                Dim CodeSize As Integer
                Dim VarSize As Integer

                IndexSize = 0
                CodeSize = 0
                VarSize = 0

                If InputCodArt = "" Then
                    IndexSize = 10
                    CodeSize = 20
                    VarSize = 0
                    If GetGBL_VARIANTI() = True Then
                        VarSize = 4
                        CodeSize = 16
                    End If
                    If GetGBL_LOTTI() = True Then
                        CodeSize = CodeSize - 5
                    End If
                End If

                UC_ListWiew.AddColumn("DO_ART", (IndexSize * 8), "Codice Articolo", GetType(String), False)
                UC_ListWiew.AddColumn("DO_DESCRART", (CodeSize * 8), "Articolo", GetType(String), False)
                UC_ListWiew.AddColumn("DO_VAR", (VarSize * 8), "Variante", GetType(String), False)

                If GetGBL_LOTTI() = True Then
                    UC_ListWiew.AddColumn("DO_LOTTO1", 40, "Lotto", GetType(String), False)
                End If

                ' The client columns are shown only when the list is not already limited to one
                ' client.
                If InputCodCli = "" Then
                    UC_ListWiew.AddColumn("OR_TESTATA.TO_CLIFAT", 60, "Codice Cliente", GetType(String), False)
                    UC_ListWiew.AddColumn("AN_ANAG.AN_RAGSOC", 120, "Cliente", GetType(String), False)
                End If

                ' This column is added only when the configured company name contains a specific
                ' word.
                If InStr(UCase(COMPANY_NAME), "OVALE") > 0 Then
                    UC_ListWiew.AddColumn("DO_MA_JOLLY1", 30, "GARANZIA", GetType(String), False)
                End If
                UC_ListWiew.AddColumn("DO_UNMIS", 40, "U.M", GetType(String), False)

                UC_ListWiew.AddColumn("DO_QTA", 65, "Qta in Ordine", GetType(Single), False)
                UC_ListWiew.AddColumn("DO_QTA_TC", 0, "Qta in Ordine TC", GetType(String), False)

                UC_ListWiew.AddColumn("QTADACONS", 65, "Qta Da Consegnare", GetType(Single), False)
                UC_ListWiew.AddColumn("QTADACONS_TC", 0, "Qta Da Consegnare TC", GetType(String), False)
                '-------------------------------------------------------
                bValue_QTACONS = True
                ' When the tag-colour option and its block flag are both on, QTACONS is created
                ' with its last argument False, so the quantity has to be entered through the _TC
                ' column, which always gets True.
                If GetGBL_TAGLIECOLORI() = True Then
                    If GetGBL_TAGLIECOLORI_BLOCCAINSERTQTA() = True Then
                        bValue_QTACONS = False
                    End If
                End If
                UC_ListWiew.AddColumn("QTACONS", 80, sFunzQtaAlias, GetType(Single), bValue_QTACONS)
                UC_ListWiew.AddColumn("QTACONS_TC", 0, "Qta Consegnata TC", GetType(String), True)

                ' Each AddQty_TC call pairs an article column with a quantity column and its _TC
                ' text column. The last argument is True only for the outstanding and delivered
                ' pairs.
                UC_ListWiew.AddQty_TC("DO_ART", "DO_QTA", "DO_QTA_TC", False)

                UC_ListWiew.AddQty_TC("DO_ART", "QTADACONS", "QTADACONS_TC", True)

                UC_ListWiew.AddQty_TC("DO_ART", "QTACONS", "QTACONS_TC", True)

                ' With variants enabled, the launched and ready quantities are shown too. For
                ' supplier documents the ready column is headed "Qta InCons.".
                If GetGBL_VARIANTI() = True Then
                    Dim AliasLanciato = "Qta Pronta"
                    Select Case TipoDocumento
                        Case GEA_TipoDocumento.PreventivoFornitori, GEA_TipoDocumento.OrdineFornitori
                            AliasLanciato = "Qta InCons."
                    End Select
                    UC_ListWiew.AddColumn("DO_QTALAN", 65, "Qta in Prod.", GetType(Single), False)
                    UC_ListWiew.AddColumn("DO_QTALAN_TC", 0, "Qta in Prod. TC", GetType(String), False)
                    UC_ListWiew.AddColumn("DO_QTAPRO", 65, AliasLanciato, GetType(Single), False)
                    UC_ListWiew.AddColumn("DO_QTAPRO_TC", 0, AliasLanciato & " TC", GetType(String), False)
                    UC_ListWiew.AddQty_TC("DO_ART", "DO_QTALAN", "DO_QTALAN_TC", False)
                    UC_ListWiew.AddQty_TC("DO_ART", "DO_QTAPRO", "DO_QTAPRO_TC", False)
                End If

                ' Each extra field column appears only when its global label is configured, and
                ' that label becomes its header.
                If Conv(Gea.GBL_MAJOLLY1, VariantType.String) <> "" Then UC_ListWiew.AddColumn("DO_MA_JOLLY1", 50, Gea.GBL_MAJOLLY1, GetType(String), False)
                If Conv(Gea.GBL_MAJOLLY2, VariantType.String) <> "" Then UC_ListWiew.AddColumn("DO_MA_JOLLY2", 50, Gea.GBL_MAJOLLY2, GetType(String), False)
                If Conv(Gea.GBL_MAJOLLY3, VariantType.String) <> "" Then UC_ListWiew.AddColumn("DO_MA_JOLLY3", 50, Gea.GBL_MAJOLLY3, GetType(String), False)
                If Conv(Gea.GBL_MAJOLLY4, VariantType.String) <> "" Then UC_ListWiew.AddColumn("DO_MA_JOLLY4", 50, Gea.GBL_MAJOLLY4, GetType(String), False)
                If Conv(Gea.GBL_MAJOLLY5, VariantType.String) <> "" Then UC_ListWiew.AddColumn("DO_MA_JOLLY5", 50, Gea.GBL_MAJOLLY5, GetType(String), False)
                If Conv(Gea.GBL_MAJOLLY6, VariantType.String) <> "" Then UC_ListWiew.AddColumn("DO_MA_JOLLY6", 50, Gea.GBL_MAJOLLY6, GetType(String), False)
                If Conv(Gea.GBL_MAJOLLY7, VariantType.String) <> "" Then UC_ListWiew.AddColumn("DO_MA_JOLLY7", 50, Gea.GBL_MAJOLLY7, GetType(String), False)
                If Conv(Gea.GBL_MAJOLLY8, VariantType.String) <> "" Then UC_ListWiew.AddColumn("DO_MA_JOLLY8", 50, Gea.GBL_MAJOLLY8, GetType(String), False)
                If Conv(Gea.GBL_MAJOLLY9, VariantType.String) <> "" Then UC_ListWiew.AddColumn("DO_MA_JOLLY9", 50, Gea.GBL_MAJOLLY9, GetType(String), False)
                If Conv(Gea.GBL_MAJOLLY10, VariantType.String) <> "" Then UC_ListWiew.AddColumn("DO_MA_JOLLY10", 50, Gea.GBL_MAJOLLY10, GetType(String), False)

            ' Delivery notes in "FATTURA" mode list the client's printed notes that are due for
            ' invoicing and not yet invoiced. The TB_FATTURATA flag is reused as the editable tick
            ' column.
            Case GEA_TipoDocumento.DDTClienti
                If TipoDocumentoModalita = "FATTURA" Then
                    'GESIONE DDT
                    Dim sWhere As String

                    ' All four conditions must hold. Because of TB_FATTURATA = False, every listed
                    ' note starts unticked.
                    sWhere = ""
                    sWhere &= " WHERE TB_STAMPATA = " & CSQL(True, ConvSQL.Bool)

                    sWhere &= " AND TB_DAFATTURARE = " & CSQL(True, ConvSQL.Bool)
                    sWhere &= " AND TB_FATTURATA = " & CSQL(False, ConvSQL.Bool)
                    sWhere &= " AND TB_CLIFAT = " & CSQL(InputCodCli, ConvSQL.Text)

                    Dim bTrovato = False

                    ' A quick read first checks that at least one note exists. If not, the user is
                    ' told and the window closes without loading the grid.
                    Dim DB As New DBReader(Nothing, Nothing, "select * from BO_TESTATA " & sWhere, False, Nothing, True)
                    If DB.Read() Then
                        bTrovato = True
                    End If
                    DB.Close()
                    DB = Nothing

                    If bTrovato <> True Then
                        Messaggio("Nessun documento trovato")
                        Me.Close()
                        Exit Sub
                    End If

                    ' The same WHERE clause is used for the real load, so the grid shows exactly
                    ' the rows the check found.
                    Dim SQL_SELECT As String = "* "

                    Dim SQL As String = ""
                    SQL = "SELECT " & SQL_SELECT & " FROM BO_TESTATA "

                    Dim DBROW As New DBMaster(Nothing, Nothing, "", False, Nothing, True)
                    DBROW.Open("", Nothing, SQL & " " & sWhere, False, Nothing)
                    UC_ListWiew.SetControl(DBROW.DS)
                    DBROW.Close()
                    DBROW = Nothing

                    UC_ListWiew.AddColumn("TB_NUMERO", 0, "N.Int.", GetType(Long), False)
                    UC_ListWiew.AddColumn("TB_TIPO_ES", 40, "Serie", GetType(String), False)
                    UC_ListWiew.AddColumn("TB_NUMERO_ES", 70, "Num.Doc.", GetType(Long), False)
                    UC_ListWiew.AddColumn("TB_TIPOEXT_ES", 80, "Estensione", GetType(String), False)
                    UC_ListWiew.AddColumn("TB_DATABOL_ES", 100, "Data", GetType(Date), False)

                    ' This tick column is what SetValue, btnOk_Click and the user's clicks all act
                    ' on.
                    UC_ListWiew.AddColumn("TB_FATTURATA", 90, "Da fatturare", GetType(Boolean), True)

                Else
                    ' On-approval delivery note lines of the visione causale with a positive
                    ' quantity, optionally limited by article, shipping client and displayed
                    ' document number. The last of these is set by PreparaFGo.
                    Dim sWhere As String

                    sWhere = ""
                    sWhere = "WHERE DB_QTA > 0 "
                    sWhere = sWhere & " AND TB_CAUSALE = " & CSQL(Gea.GBL_CAUSALI_VISIONE, ConvSQL.Text)
                    If InputCodArt <> "" Then sWhere = sWhere & " AND DB_ART = " & CSQL(InputCodArt, ConvSQL.Text)
                    If InputCodCli <> "" Then sWhere = sWhere & " AND TB_CLISPED = " & CSQL(InputCodCli, ConvSQL.Text)
                    ' A non-zero InputNumero limits the list to one displayed note number; it is
                    ' what the second FGo call from PreparaFGo relies on.
                    If InputNumero <> 0 Then
                        sWhere = sWhere & " AND TB_NUMERO_ES = " & CSQL(InputNumero, ConvSQL.Numeric)
                    End If

                    Dim sCastZero As String
                    sCastZero = CastZeroToSingle()

                    Dim SQL_SELECT As String = ""

                    ' Two editable pairs are added, purchased QTACONS and returned QTARESA, each
                    ' starting as a zero Single with empty text.
                    SQL_SELECT = "*" & ", "
                    SQL_SELECT = SQL_SELECT & sCastZero & " as QTACONS" & ", "
                    SQL_SELECT = SQL_SELECT & "('') as QTACONS_TC" & ", "
                    SQL_SELECT = SQL_SELECT & sCastZero & " as QTARESA" & ", "
                    SQL_SELECT = SQL_SELECT & "('') as QTARESA_TC "

                    Dim SQL As String = ""
                    ' A LEFT JOIN attaches the header to each line. The header-side columns are
                    ' addressed with the BO_TESTATA prefix in the column list below.
                    SQL = "SELECT " & SQL_SELECT & " FROM BO_DETTAGLIO LEFT JOIN BO_TESTATA ON BO_DETTAGLIO.DB_NUMERO = BO_TESTATA.TB_NUMERO"

                    Dim DBROW As New DBMaster(Nothing, Nothing, "", False, Nothing, True)
                    DBROW.Open("", Nothing, SQL & " " & sWhere, False, Nothing)
                    UC_ListWiew.SetControl(DBROW.DS)
                    DBROW.Close()
                    DBROW = Nothing

                    UC_ListWiew.AddColumn("DB_NUMERO", 0, "N.Int.", GetType(Long), False)
                    UC_ListWiew.AddColumn("DB_PROGR", 0, "Pr", GetType(Integer), False)
                    UC_ListWiew.AddColumn("BO_TESTATA.TB_TIPO_ES", 20, "Serie", GetType(String), False)
                    UC_ListWiew.AddColumn("BO_TESTATA.TB_NUMERO_ES", 50, "Num.Doc.", GetType(Long), False)
                    UC_ListWiew.AddColumn("BO_TESTATA.TB_TIPOEXT_ES", 40, "Estensione", GetType(String), False)
                    UC_ListWiew.AddColumn("BO_TESTATA.TB_DATABOL_ES", 80, "Data", GetType(Date), False)
                    UC_ListWiew.AddColumn("DB_ART", 100, "Codice Articolo", GetType(String), False)
                    UC_ListWiew.AddColumn("DB_DESCRART", 200, "Articolo", GetType(String), False)

                    If Gea.GBL_VARIANTI = True Then
                        UC_ListWiew.AddColumn("DB_VAR", 35, "Variante", GetType(String), False)
                    End If

                    UC_ListWiew.AddColumn("DB_UNMIS", 40, "U.M", GetType(String), False)
                    UC_ListWiew.AddColumn("DB_QTA", 80, "Qta in Visione", GetType(Single), False)
                    UC_ListWiew.AddColumn("DB_QTA_TC", 0, "Qta in Visione TC", GetType(String), False)
                    ' The same blocking rule used for orders applies to both the purchased and the
                    ' returned quantity columns.
                    Dim bValue_QTACONS As Boolean = True
                    If Gea.GetGBL_TAGLIECOLORI() = True Then
                        If Gea.GetGBL_TAGLIECOLORI_BLOCCAINSERTQTA() = True Then
                            bValue_QTACONS = False
                        End If
                    End If
                    UC_ListWiew.AddColumn("QTACONS", 80, "ACQUISTI", GetType(Single), bValue_QTACONS)
                    UC_ListWiew.AddColumn("QTACONS_TC", 0, "ACQUISTI TC", GetType(String), True)
                    UC_ListWiew.AddColumn("QTARESA", 80, "RESI", GetType(Single), bValue_QTACONS)
                    UC_ListWiew.AddColumn("QTARESA_TC", 0, "RESI TC", GetType(String), True)

                    UC_ListWiew.AddQty_TC("DB_ART", "DB_QTA", "DB_QTA_TC", False)
                    UC_ListWiew.AddQty_TC("DB_ART", "QTACONS", "QTACONS_TC", True)
                    UC_ListWiew.AddQty_TC("DB_ART", "QTARESA", "QTARESA_TC", True)

                End If

            ' Invoices to offset lists the client's invoices whose payment code equals the value
            ' from GetGBL_PAGAM_ACOMPENSAZIONE, whose TF_PAGATO is positive and whose TF_PAGAMCONV
            ' is empty.
            Case GEA_TipoDocumento.FatturaClienti, GEA_TipoDocumento.FatturaClienti
                If TipoDocumentoModalita = "DACOMPENSARE" Then
                    Dim sWhere As String
                    Dim sSelect As String

                    ' The supplier-side table and column names are defaults. They are replaced
                    ' when the type is FatturaClienti, giving FA_TFAT and TF_CLIFAT.
                    Dim FF_TFAT As String = "FF_TFAT"
                    Dim TF_FATFORCLI As String = "TF_FORN"

                    If TipoDocumento = GEA_TipoDocumento.FatturaClienti Then
                        FF_TFAT = "FA_TFAT"
                        TF_FATFORCLI = "TF_CLIFAT"
                    End If

                    sWhere = ""
                    sWhere = sWhere & " WHERE TF_PAGAM = " & CSQL(GetGBL_PAGAM_ACOMPENSAZIONE(), ConvSQL.Text)
                    sWhere = sWhere & " AND TF_PAGATO > " & CSQL(0, ConvSQL.Double)
                    sWhere = sWhere & " AND TF_PAGAMCONV = " & CSQL("", ConvSQL.Text)
                    sWhere = sWhere & " AND " & TF_FATFORCLI & " = " & CSQL(InputCodCli, ConvSQL.Text)

                    ' The invoice total is taxable plus tax. On Access-like and SQL Server-like
                    ' databases it is rounded to 2 decimals, e.g. 100.004 + 22.001 shows as
                    ' 122.01.
                    Dim CampoTotale As String = "(TF_IMPONVAL + TF_IMPOSVAL) AS SALDOTOTFAT"
                    If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
                        CampoTotale = "(Round(TF_IMPONVAL + TF_IMPOSVAL, 2)) AS SALDOTOTFAT"
                    End If

                    sSelect = "*, " & CampoTotale

                    ' As for notes to invoice, an empty result shows a message and closes the
                    ' window before the grid is loaded.
                    Dim bTrovato As Boolean = False

                    Dim DB As New DBReader(Nothing, Nothing, "select " & sSelect & "  from " & FF_TFAT & " " & sWhere, False, Nothing, True)
                    If DB.Read() Then
                        bTrovato = True
                    End If
                    DB.Close()
                    DB = Nothing

                    If bTrovato <> True Then
                        Messaggio("Nessun documento trovato")
                        Me.Close()
                        Exit Sub
                    End If

                    Dim SQL As String = ""
                    SQL = "SELECT " & sSelect & " FROM " & FF_TFAT & " "

                    Dim DBROW As New DBMaster(Nothing, Nothing, "", False, Nothing, True)
                    DBROW.Open("", Nothing, SQL & " " & sWhere, False, Nothing)
                    UC_ListWiew.SetControl(DBROW.DS)
                    DBROW.Close()
                    DBROW = Nothing

                    UC_ListWiew.AddColumn("TF_NUMERO", 0, "N.Int.", GetType(Long), False)
                    UC_ListWiew.AddColumn("TF_TIPO_ES", 20, "Serie", GetType(String), False)
                    UC_ListWiew.AddColumn("TF_NUMERO_ES", 70, "Num.Doc.", GetType(Long), False)
                    UC_ListWiew.AddColumn("TF_TIPOEXT_ES", 40, "Estensione", GetType(String), False)
                    UC_ListWiew.AddColumn("TF_DATAFAT_ES", 100, "Data", GetType(Date), False)
                    UC_ListWiew.AddColumn("TF_PROGETTO", 100, "Progetto", GetType(String), False)
                    UC_ListWiew.AddColumn("TF_VALUTA", 40, "Divisa", GetType(String), False)
                    UC_ListWiew.AddColumn("TF_IMPONVAL", 70, "Imponibile", GetType(Double), False)
                    UC_ListWiew.AddColumn("TF_IMPOSVAL", 70, "Imposta", GetType(Double), False)
                    ' TF_PAGATO is both shown and summed by VerificaOK, and it is the value
                    ' compared with InputImportoMax.
                    UC_ListWiew.AddColumn("SALDOTOTFAT", 70, "Totale", GetType(Double), False)
                    UC_ListWiew.AddColumn("TF_PAGATO", 90, "Imp.da Comp.", GetType(Double), False)

                    ' The editable tick column reuses TF_FATTURATA, which SetValue and btnOk_Click
                    ' treat as "offset this invoice".
                    UC_ListWiew.AddColumn("TF_FATTURATA", 70, "COMPENSA", GetType(Boolean), True)
                Else
                End If

        End Select

    End Sub

    Private Sub SelectDocument_WPF_ManipulationStarted(ByVal sender As System.Object, ByVal e As System.Windows.Input.ManipulationStartedEventArgs) Handles Me.ManipulationStarted
    End Sub

    ''' <summary>
    ''' DragMove lets the user move the window by dragging anywhere on it with the left button held
    ''' down.
    ''' </summary>
    Private Sub SelectDocument_WPF_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

End Class
