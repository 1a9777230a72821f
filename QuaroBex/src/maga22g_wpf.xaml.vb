''' <summary>
''' Edits one purchase-lot record, keyed by article code, variant, supplier and lot number, in a WPF
''' dialog. The constructor stores the key and whether this is an insert. On Loaded the window wires
''' menus and lookup fields, then reads the record into the controls with AssociaControlliKey
''' followed by AssociaControlli. Save and delete first run AssociaControlliKey in the Scrivi
''' direction, then build a LottiAcquisto from KeyList and save or delete it. The traceability and
''' used-quantity menu entries instead build their key from the current control values through
''' GetPKey. DialogResult becomes True after a successful save or delete and False on exit.
''' </summary>
Public Class PurchaseLotWindow

    ''' <summary>
    ''' Key received from the caller. AssociaControlliKey reads it into the key controls and, when
    ''' inserting, writes the controls back into it before each save or delete.
    ''' </summary>
    Dim KeyList As LormeTo.LottiAcquisto_Chiave
    ''' <summary>
    ''' When False, the key panel is locked on load and key controls are never written back. When
    ''' True, saving over an existing key triggers an overwrite warning.
    ''' </summary>
    Dim IsInsert As Boolean
    ''' <summary>
    ''' Rebuilt from KeyList on every AssociaControlli call, so it always reflects the key current
    ''' at that moment rather than an earlier load.
    ''' </summary>
    Dim ClsObj As LormeTo.LottiAcquisto

#Region "New e Load"
    ''' <summary>
    ''' Only stores its arguments; nothing is read from storage until the Loaded handler runs.
    ''' </summary>
    Public Sub New(ByVal iKeyList As LormeTo.LottiAcquisto_Chiave, ByVal iIsInsert As Boolean)
        Me.InitializeComponent()
        Me.KeyList = iKeyList
        Me.IsInsert = iIsInsert
    End Sub

    Private Sub MAGA22G_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "Gestione Lotti Acquisto", True, True)

        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)


        ' The bar first receives a blank LottiAcquisto; SetClsLink at the end of AssociaControlli
        ' later swaps in the object actually read.
        UC_MenuBar.SetControl(Me.IsInsert, New LormeTo.LottiAcquisto(Nothing, Nothing), False, Nothing, False, True, False, False)
        ' Save, Exit and Delete on the main bar, and Save and Exit on the popup bar, all route to
        ' the same handlers. Both bars therefore share one save and close path.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord

        UC_MenuBarPopup.SetControl(False, False, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Me.CreaBarraMenu()

        GarroNor.ALRINO.SetLinkTables(Me.LinkTableCliFor, LormeTo.GEA_SetLinkTable.Anag, "Fornitore", "", True, True, False)
        GarroNor.ALRINO.SetLinkTables(Me.LinkTableCodArt, LormeTo.GEA_SetLinkTable.Magaz, "", "", True, True, False)
        Gea.SetComboBox_Variante(Me.ComboVariante)
        ' Only hides the variant panel; ComboVariante is still bound as part of the key.
        If Gea.GetGBL_VARIANTI() = False Then
            Me.PanelVariante.Visibility = System.Windows.Visibility.Hidden
        End If
        GarroNor.ALRINO.SetLinkTables(Me.LinkTableMagaz, LormeTo.GEA_SetLinkTable.Anag, "Magazzino Stoccaggio", "", True, True, False)

        ' Both date controls are given the same 30-day value.
        Me.DataFine.EvidenziaProssimaScadenza_Giorni = 30
        Me.DataScad.EvidenziaProssimaScadenza_Giorni = 30

        ' The key must be read first, because AssociaControlli builds its object from KeyList. The
        ' True for confirmation has no effect in the Leggi direction.
        Me.AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Leggi)
        Me.AssociaControlli(ClsB_Base.Global.GlobalIOMode.Leggi, True)

        ' In edit mode the key cannot be changed unless ModKey re-enables the panel.
        If Me.IsInsert = False Then
            Me.PanelKey.IsEnabled = False
        End If

        ' Last-modified date is display only; AssociaControlli binds it only when reading.
        Me.DataUltMod.IsEnabled = False

        ' Attached after the initial read, so any code change raised by that read does not reach
        ' CodArtChanged. AssociaControlli calls SettaControlQta itself for that case.
        AddHandler Me.LinkTableCodArt.CodChanged, AddressOf CodArtChanged

        ' The same Varia permission also decides, in CreaBarraMenu, whether the Funzioni menu
        ' exists.
        If ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Varia) = False Then
            UC_MenuBarPopup.BtnOK.Visibility = System.Windows.Visibility.Hidden
        End If

    End Sub

    ''' <summary>
    ''' Skips codes that are too short when a minimum is set. For example, with GBL_MINCAR_MAGA = 3,
    ''' the code "AB" (length 2) exits here; with 0, any length passes. The quantity controls are
    ''' reset only for articles that exist.
    ''' </summary>
    Public Sub CodArtChanged(ByVal Cod As String, ByVal DR As DataRow)
        If Gea.GBL_MINCAR_MAGA > 0 And Cod.Length < Gea.GBL_MINCAR_MAGA Then
            Exit Sub
        End If

        Dim OBJMart As LormeTo.MagaRead = Gea.GetMagaRead(Cod)
        If Not OBJMart.Exist Then
            Exit Sub
        End If

        Me.SettaControlQta(Cod)
    End Sub

    Public Sub SettaControlQta(ByVal CodiceArticolo As String)
        ' Both quantity controls are configured from the same article code, so loaded and used
        ' quantities follow the same article.
        Me.UC_Qta.SetControl("Quantità Caricata", True, CodiceArticolo, "", "")
        Me.UC_QtaUsata.SetControl("Quantità Usata", True, CodiceArticolo, "", "")
    End Sub

    Public Sub CreaBarraMenu()
        Dim MnValue As System.Windows.Controls.MenuItem = Nothing

        Dim Add_Menu As Boolean = False
        ' Without Varia permission the Funzioni menu is omitted; the Rintracciabilità menu below
        ' is added in every case.
        If ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Varia) Then
            Add_Menu = True

            MnValue = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)

            MnValue.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Gestione DDT/Fattura", Sub() GestDDTFatt(), "MelviRo.png", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))

            UC_MenuBar.AddMenu(MnValue)
        End If

        '-------------------------------------------------------
        Dim AdMenu2 As Boolean = True
        MnValue = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Rintracciabilità", Nothing, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)
        MnValue.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Vendite/Uscite", Sub() Tracciabilita(), "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        MnValue.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Vendite/Uscite (solo DDT)", Sub() TracciabilitaSoloDDT(), "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        MnValue.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Vendite/Uscite (Solo Fatture)", Sub() TracciabilitaSoloFatt(), "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        MnValue.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Elenco e Calcolo Quantità Usata", Sub() ElencoCalcQtaUsata(), "LW_TOTAL.gif", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))

        UC_MenuBar.AddMenu(MnValue)
    End Sub

    Public Sub GestDDTFatt()
        ' Supplier, document reference and date come from the controls, not from the saved record.
        ' Unsaved edits are therefore passed on.
        Dim CliFor As String = ClsB_Base.Global.Conv(Me.LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        Dim RifDoc As Long = ClsB_Base.Global.Conv(Me.TxtRifDoc.Text, VariantType.Long, "")
        Dim Datadoc As Date = ClsB_Base.Global.Conv(Me.DataDoc.DateValue, VariantType.Date, "")

        GarroNor.ALRINO.FormGestioneFatturaFornitore(CliFor, RifDoc, Datadoc)
    End Sub

#End Region

#Region "ModKey, Save e Delete"
    ''' <summary>
    ''' Enabling the panel does not by itself change what a save writes. AssociaControlliKey copies
    ''' key controls back only when IsInsert is True.
    ''' </summary>
    Public Sub ModKey()
        Me.PanelKey.IsEnabled = True
    End Sub

    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean
        ' Restores the previous enabled state rather than forcing True, so a window that was
        ' already disabled stays disabled.
        Dim t As Boolean = Me.IsEnabled
        Me.IsEnabled = False

        Me.AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Scrivi)

        ' The result is False when the user declines the confirmation or the save reports errors.
        Dim s As Boolean = Me.AssociaControlli(ClsB_Base.Global.GlobalIOMode.Scrivi, ChiediConferma)

        Me.IsEnabled = t
        Return s
    End Function

    Public Sub AssociaControlliKey(ByVal Direction As ClsB_Base.Global.GlobalIOMode)
        ' Reading always fills the key controls; writing copies them back into KeyList only for an
        ' insert.
        If Direction = ClsB_Base.Global.GlobalIOMode.Leggi Or Me.IsInsert Then
            ClsB_Base.Global.BindControl(Direction, Me.KeyList.CodArt, Me.LinkTableCodArt.TxtCod, 18, "", "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf &
                                                                                                    "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf &
                                                                                                    "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")

            ClsB_Base.Global.BindControl(Direction, Me.KeyList.Var, Me.ComboVariante, 4, "", "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf &
                                                                                         "Se non presente si intende il prodotto finito")

            ClsB_Base.Global.BindControl(Direction, Me.KeyList.CliFor, Me.LinkTableCliFor, 5, "", "Fornitore del lotto")

            ClsB_Base.Global.BindControl(Direction, Me.KeyList.Lotto, Me.TxtLotto, 20, "", "Numero del Lotto di Acquisto")
        End If
    End Sub

    Public Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean
        ' In read mode this object supplies the values shown. In write mode its Exist result
        ' drives the overwrite warning before the controls are copied into it.
        Me.ClsObj = New LormeTo.LottiAcquisto(KeyList, Nothing)

        If Direction = ClsB_Base.Global.GlobalIOMode.Scrivi Then
            If ChiediConferma Then
                Dim strtmp As String = ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False)
                ' For an insert whose key already exists, the plain save question is replaced by
                ' an overwrite warning.
                If Me.IsInsert Then
                    If Me.ClsObj.Exist Then
                        strtmp = ""
                        strtmp = strtmp & ClsB_Base.Global.Traduci("Attenzione !!", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & " " & ClsB_Base.Global.Traduci("Esiste già una registrazione con lo stesso codice o chiave", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & vbCrLf
                        strtmp = strtmp & ClsB_Base.Global.Traduci("Si vuole sovrascrivere ?", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False)
                    End If
                End If
                ' The default button is No. Any answer other than Yes stops before any control is
                ' read, and Return Nothing in a Boolean function yields False.
                If ClsB_Base.GlobalF35.Wpf_MessageBox(strtmp, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
                    Return Nothing
                End If
            End If
        End If


        ' Quantity controls are set up for the article before the quantities themselves are bound
        ' into them.
        If Direction = ClsB_Base.Global.GlobalIOMode.Leggi Then
            Dim CodArt As String = ClsB_Base.Global.Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            Me.SettaControlQta(CodArt)
        End If

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.DataInizio, Me.DataInizio, 0, "", "MA_DATA_INIZIO")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.DataFine, Me.DataFine, 0, "", "MA_DATA_FINE")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.DataScadenza, Me.DataScad, 0, "", "MA_DATA_SCADENZA")

        ' Quantities are bound through the Quantita property of the quantity user controls.
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Qta, Me.UC_Qta.Quantita, 0, "UC", "")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.QtaUsata, Me.UC_QtaUsata.Quantita, 0, "UC", "")
        Me.UC_Qta.ToolTip = "Quantità della compravendita e/o del carico/scarico" & vbCrLf &
                            "Indicare sia il valore che l'Unità di Misura (ove richiesta)"
        Me.UC_QtaUsata.ToolTip = "Quantità usata per la produzione o attraverso vendita diretta"

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Magaz, Me.LinkTableMagaz, 5, "", "MA_MAGAZ")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.RifDoc, Me.TxtRifDoc, 20, "", "MA_RIFDOC")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.DataDoc, Me.DataDoc, 0, "", "MA_DATADOC")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Note, Me.TextNote, 0, "", "MA_NOTE")

        ' The last-modified date flows only from the record to the control, never back.
        If Direction = ClsB_Base.Global.GlobalIOMode.Leggi Then
            ClsB_Base.Global.BindControl(Direction, Me.ClsObj.DataUltMod, Me.DataUltMod, 0, "", "")
        End If


        If Direction = ClsB_Base.Global.GlobalIOMode.Scrivi Then
            ' A positive result means the save failed: its errors are shown and False is returned.
            ' Zero or a negative result counts as success.
            Dim esito As Integer = Me.ClsObj.Salva(Me.UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing)
            If esito > 0 Then
                Me.ClsObj.WPF_VisuaErrore()
                Return Nothing
            End If
        End If

        ' Links the menu bar to the object just read or saved, replacing the blank one given on
        ' load.
        Me.UC_MenuBar.SetClsLink(Me.ClsObj)

        Return True
    End Function

    Public Sub EliminaRecord()
        ' The key is copied back first, which happens only when inserting. A local object,
        ' separate from the ClsObj field, performs the delete.
        Me.AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Scrivi)

        Dim ClsObj As New LormeTo.LottiAcquisto(KeyList, Nothing)
        Dim Esito As Integer = ClsObj.Elimina(Nothing)
        If Esito > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            ' Only a successful delete closes the dialog; after an error the window stays open.
            Me.DialogResult = True
        End If
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' The dialog stays open when the save is declined or fails.
        If Me.FSave() = False Then
            Exit Sub
        End If

        Me.DialogResult = True
    End Sub
#End Region

#Region "Lancio Subform"
    ''' <summary>
    ''' Builds the key from what is currently typed in the key controls, not from KeyList.
    ''' Traceability and used-quantity lists therefore follow unsaved key edits.
    ''' </summary>
    Private Function GetPKey() As LormeTo.LottiAcquisto_Chiave
        Dim PKey As LormeTo.LottiAcquisto_Chiave

        PKey.CodArt = ClsB_Base.Global.Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        PKey.Var = ClsB_Base.Form.GetComboBox_Value(Me.ComboVariante, True)
        PKey.CliFor = ClsB_Base.Global.Conv(Me.LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        PKey.Lotto = ClsB_Base.Global.Conv(Me.TxtLotto.Text, VariantType.String, "")

        Return PKey
    End Function

    Private Sub Tracciabilita()
        Me.GrigliaTracciabilita(True, True)
    End Sub

    Private Sub TracciabilitaSoloDDT()
        Me.GrigliaTracciabilita(True, False)
    End Sub

    Private Sub TracciabilitaSoloFatt()
        Me.GrigliaTracciabilita(False, True)
    End Sub

    ''' <summary>
    ''' The flags select the documents: (True, True) lists all, (True, False) only DDT, and (False,
    ''' True) only invoices.
    ''' </summary>
    Private Sub GrigliaTracciabilita(IncludiDDT As Boolean, IncludiFatture As Boolean)
        Try
            Dim title As String = "Rintracciabilità Lotto Acquisto su Vendite/Uscite"

            Dim W As New ClsB_BaseUC_Gruppi.ListViewWindow(title)
            Dim txt As String = title & " ("
            ' Article code and variant are joined with no separator. For example, article "A1",
            ' variant "02", supplier "F01" and lot "L5" give "(Cod.Art.A102,Cod.Forn.F01,Lotto
            ' L5)".
            txt = txt + "Cod.Art." + ClsB_Base.Global.Conv(Me.GetPKey().CodArt, VariantType.String, "") + ClsB_Base.Global.Conv(Me.GetPKey().Var, VariantType.String, "") + ","
            txt = txt + "Cod.Forn." + ClsB_Base.Global.Conv(Me.GetPKey().CliFor, VariantType.String, "") + ","
            txt = txt + "Lotto " + ClsB_Base.Global.Conv(Me.GetPKey().Lotto, VariantType.String, "") + ")"
            W.SetTitolo(txt)

            Dim ClsObj As New LormeTo.LottiAcquisto(Me.GetPKey(), Nothing)
            ' The list is filled before the window opens modally.
            ClsObj.Tracciabilita_Vendita_WPF(W.ListWiew1, IncludiDDT, IncludiFatture)

            W.ShowDialog()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ElencoCalcQtaUsata()
        Me.CalcQtaUsata(True)
    End Sub
    Private Sub BtnTotal_QtaUsata_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnTotal_QtaUsata.Click
        Me.CalcQtaUsata(False)
    End Sub

    ''' <summary>
    ''' Computes the used quantity for the typed key and writes it into UC_QtaUsata. It also
    ''' overwrites the storage warehouse code with the object's Magaz. When bAncheGriglia is True,
    ''' the scrap list is filled and shown as well. Nothing is stored until the next save.
    ''' </summary>
    Public Sub CalcQtaUsata(ByVal bAncheGriglia As Boolean)
        Try
            If bAncheGriglia Then
                Dim title As String = "Elenco Scarichi Lotto Acquisto"

                Dim W As New ClsB_BaseUC_Gruppi.ListViewWindow(title)
                Dim txt As String = title & " ("
                txt = txt + "Cod.Art." + ClsB_Base.Global.Conv(Me.GetPKey().CodArt, VariantType.String, "") + ClsB_Base.Global.Conv(Me.GetPKey().Var, VariantType.String, "") + ","
                txt = txt + "Lotto " + ClsB_Base.Global.Conv(Me.GetPKey().Lotto, VariantType.String, "") + ")"
                W.SetTitolo(txt)


                Dim OBJ As New LormeTo.LottiAcquisto(Me.GetPKey(), Nothing)
                Me.UC_QtaUsata.Quantita = OBJ.CalcolaQtaUsata(W.ListWiew1)
                Me.LinkTableMagaz.TxtCod.Text = OBJ.Magaz

                W.ShowDialog()
            Else
                Dim OBJ As New LormeTo.LottiAcquisto(Me.GetPKey(), Nothing)
                Me.UC_QtaUsata.Quantita = OBJ.CalcolaQtaUsata(Nothing)
                Me.LinkTableMagaz.TxtCod.Text = OBJ.Magaz
            End If
        Catch ex As Exception
            ' Errors from the calculation are shown in a message box instead of propagating to the
            ' caller.
            ClsB_Base.GlobalF35.Wpf_MessageBox(ex.Message, Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.MessageBoxImage.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1, False, False)
        End Try
    End Sub



#End Region

End Class
