' Edits one repair ticket (a CRM_Lavorazioni record keyed by a CRM_Lavorazioni_Chiave of customer
' and in date-time) in a WPF dialog, and from it can create a linked repair-centre order or
' customer invoice. On Loaded the window builds its menus and lookups, then binds the record to
' the controls with AssociaControlliKey and AssociaControlli in IO_IN mode. Saving runs the same
' two methods in IO_OUT mode through FSave, key first, so the record is rebuilt from the freshly
' written key. KeyList, ClsObj and IsInsert are shared by all these paths, and IsInsert turns
' False after the first successful save, after which the key is neither editable nor read back.
' The window closes through DialogResult: True after a save or delete, False on exit.
#Region "Imports"
Option Explicit On
Imports System.Windows
Imports System.Windows.Controls

#End Region

Public Class RepairTicketWindow


#Region "Dichiarazioni"
    ''' <summary>
    ''' Key of the ticket being edited; handed in by the caller and, while inserting, overwritten
    ''' from the customer and date-time controls before each save.
    ''' </summary>
    Private KeyList As CRM_Lavorazioni_Chiave
    ''' <summary>
    ''' True while the ticket is new; it enables key editing, the overwrite check and the default
    ''' employee, and is cleared by the first successful save.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Record bound to the form; rebuilt from KeyList on load and on every save while IsInsert is
    ''' True, and also handed to the menu bar and used for printing and the document references.
    ''' </summary>
    Private ClsObj As CRM_Lavorazioni
#End Region


#Region "Init"
    ''' <summary>
    ''' Only stores the arguments; all loading waits for the Loaded handler, when the controls are
    ''' ready for binding.
    ''' </summary>
    Public Sub New(ByVal iKeyList As CRM_Lavorazioni_Chiave, ByVal iIsInsert As Boolean)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Me.KeyList = iKeyList
        Me.IsInsert = iIsInsert

    End Sub

    Private Sub CRM03_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "Ticket Riparazione", True, True)                     ' Setto alcune proprietà della finestra in modo standard
        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)                               ' Inserisco codice identificazione

        ' Setto la barra menu
        UC_MenuBar.SetControl(IsInsert, New CRM_Lavorazioni(New CRM_Lavorazioni_Chiave, Nothing), False, Nothing, False, False, False, False)

        ' Associo gli item della barra menu alle funzioni
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ' Setto la barra popupmenu
        UC_MenuBarPopup.SetControl(False, False, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click


        CreaBarraMenu()

        GarroNor.ALRINO.SetLinkTables(LinkTableCliente, LormeTo.GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)   ' Setto Link Table
        GarroNor.ALRINO.SetLinkTables(LinkTableArt, LormeTo.GEA_SetLinkTable.Magaz, "", "", True, True, False)                  ' Setto Link Table
        LormeTo.Gea.SetComboBox_CRM_TIPOLAVORAZIONI(ComboTipoContCRM)
        GarroNor.ALRINO.SetLinkTables(LinkTableCentroRip, LormeTo.GEA_SetLinkTable.Anag, "Centro Riparazioni", "", True, True, False)   ' Setto Link Table
        LormeTo.Gea.SetComboBox_Dipendente(ComboDipendente)
        LormeTo.Gea.SetComboBox_StatoOrdine(ComboStato)

        ' The order and invoice references are read-only on screen; they are filled only by
        ' NewOrdine and NewFattura, which then save them into the ticket.
        TxtRifOrd.IsEnabled = False
        TxtRifFat.IsEnabled = False

        ' Key first, then the rest: AssociaControlli builds ClsObj from KeyList, so KeyList must
        ' already be bound.
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.IO_IN)                                        ' Associo i controlli
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.IO_IN, True)                                     ' Associo i controlli
        ' For an existing ticket the key stays locked, since a changed key would point the save at
        ' a different record.
        If Not IsInsert Then PanelKey.IsEnabled = False


        ' Permessi
        If Not ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Scrittura) Then UC_MenuBarPopup.BtnOK.Visibility = Visibility.Hidden

    End Sub

    Public Sub CreaBarraMenu()
        Dim I1, I2 As MenuItem

        ' Without write permission the Funzioni menu is not added at all, so no order, invoice or
        ' defect sheet can be started from here.
        If Not ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Scrittura) Then Exit Sub

        I1 = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)

        I2 = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Fattura", AddressOf NewFattura, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)
        I1.Items.Add(I2)
        I2 = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Ordine a Centro Riparazione", AddressOf NewOrdine, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)
        I1.Items.Add(I2)
        I2 = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Crea Scheda Difetto di Produzione", AddressOf NewDifetto, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)
        I1.Items.Add(I2)

        UC_MenuBar.AddMenu(I1)

    End Sub

    ''' <summary>
    ''' Re-enables the key panel that Loaded or a successful save disabled.
    ''' </summary>
    Public Sub ModKey()
        PanelKey.IsEnabled = True
    End Sub

    ''' <summary>
    ''' In IO_OUT mode the key is written back only while IsInsert is True; for an existing ticket
    ''' KeyList keeps the values it was opened with, whatever the controls show.
    ''' </summary>
    Public Sub AssociaControlliKey(Direction As ClsB_Base.Global.GlobalIOMode)
        ' Metodo che agisce in IN ed OUT per leggere e scrivere in ENTRAMBI i sensi
        ' Passando il parametro "senso", la procedura associa quel controllo in entrambi i sensi

        If Direction = ClsB_Base.Global.GlobalIOMode.IO_IN Or IsInsert Then
            Dim LocalKey As New CRM_Lavorazioni_Chiave
            Dim localClsOBJ As New CRM_Lavorazioni(LocalKey, Nothing)
            localClsOBJ.SetDefaultListaChiavi()

            Call ClsB_Base.Global.BindControl(Direction, KeyList.CliFor, LinkTableCliente.TxtCod, 5, "", "CRM_CODCLI")                    ' Uso Direction per il senso di associazione
            Call ClsB_Base.Global.BindControl(Direction, KeyList.DataOraIn, DateTimeDataOraIn, 0, "", "CRM_DATAORA_IN")                   ' Uso Direction per il senso di associazione

        End If


    End Sub

    ''' <summary>
    ''' Returns False when the user declines the confirmation or Salva reports an error, True
    ''' otherwise; in IO_IN mode it always returns True.
    ''' </summary>
    Public Function AssociaControlli(Direction As ClsB_Base.Global.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' Metodo che agisce in IN ed OUT per leggere e scrivere in ENTRAMBI i sensi
        ' Passando il parametro "senso", la procedura associa quel controllo in entrambi i sensi

        Dim IDordn As Integer
        Dim TmpStr As String

        ' Carico la classe 
        If Direction = ClsB_Base.Global.GlobalIOMode.IO_IN Or IsInsert Then
            ' Recreating the record here during an insert save means the Exist check below sees
            ' the key just written by AssociaControlliKey, not the one from load.
            Me.ClsObj = New CRM_Lavorazioni(KeyList, Nothing)

            If IsInsert Then
                ' Pre-fills the employee only for new tickets and only when the Windows user maps
                ' to an employee code; on a save the combo's value replaces it during binding.
                TmpStr = LormeTo.Gea.GetCodDipeFromUtenteWindows("")
                If TmpStr <> "" Then ClsObj.Dipendente = LormeTo.Gea.GetCodDipeFromUtenteWindows_NomeOperatore
            End If

        End If

        If Direction = ClsB_Base.Global.GlobalIOMode.IO_OUT Then
            If ChiediConferma Then
                TmpStr = ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?", ClsB_Base.Global.GlobalLanguage.ITA, True, True, False)
                ' For a new ticket whose key already exists, the plain question is replaced by an
                ' overwrite warning; any answer but Yes (No is the default button) aborts before
                ' any field is written to ClsObj.
                If IsInsert Then
                    If ClsObj.Exist Then
                        TmpStr = ""
                        TmpStr = TmpStr & ClsB_Base.Global.Traduci("Attenzione !!", ClsB_Base.Global.GlobalLanguage.ITA, True, True, False) & " " &
                                ClsB_Base.Global.Traduci("Esiste già una registrazione con lo stesso codice o chiave", ClsB_Base.Global.GlobalLanguage.ITA, True, True, False) & vbCrLf
                        TmpStr = TmpStr & ClsB_Base.Global.Traduci("Si vuole sovrascrivere ?", ClsB_Base.Global.GlobalLanguage.ITA, True, True, False)

                    End If
                End If
                If ClsB_Base.GlobalF35.Wpf_MessageBox(TmpStr, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
                    Return False
                End If
            End If
        End If

        ' The same call list serves load and save, so a field added here is handled in both
        ' directions.
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Stato, ComboStato, 20, "", "CRM_STATO")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.DataOraFin, DateTimeDataOraFin, 0, "", "CRM_DATAORA_FIN")

        Call ClsB_Base.Global.BindControl(Direction, ClsObj.TipoAss, ComboTipoContCRM, 5, "", "CRM_TIPORIPARAZIONE")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Dipendente, ComboDipendente, 20, "", "CRM_DIPENDENTE")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.NomeContatto, TxtContatto, 30, "", "CRM_NOMECONTATTO")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Art, LinkTableArt, 18, "", "CRM_CODART")

        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Matricola, TxtMatricola, 30, "", "CRM_MATRICOLA")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Note_Pre, TxtNotePre, 0, "", "CRM_NOTE_PRE")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Note_Post, TxtNotePost, 0, "", "CRM_NOTE_POST")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.Ricontattare, CheckBoxContattare, 0, "", "CRM_RICONTATTARE")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.CentroRip, LinkTableCentroRip.TxtCod, 5, "", "CRM_CENTRORIP")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.DataRipIn, DataRip_In, 0, "", "CRM_DATARIP_IN")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.DataRipFin, DataRip_Fin, 0, "", "CRM_DATARIP_FIN")

        Call ClsB_Base.Global.BindControl(Direction, ClsObj.RifIDOrd, TxtRifOrd, 0, "", "CRM_RIFORD")
        Call ClsB_Base.Global.BindControl(Direction, ClsObj.RifIDFat, TxtRifFat, 0, "", "CRM_RIFFAT")

        If Direction = ClsB_Base.Global.GlobalIOMode.IO_IN Then
        End If

        ' Direction = ClsB_Base.Global.GlobalIOMode.IO_OUT  ---->

        If Direction = ClsB_Base.Global.GlobalIOMode.IO_OUT Then
            'Salvo
            IDordn = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing)

            ' A positive result from Salva is treated as failure: insert mode and the key panel
            ' stay as they were, and btnOk_Click does not close the window.
            If IDordn > 0 Then Return False
            ' After the first successful save the ticket is no longer new, so the key is locked
            ' and later saves update this record without re-reading the key.
            PanelKey.IsEnabled = False
            IsInsert = False
        End If

        ' Runs on load and after each successful save, so the menu bar always works with the
        ' current ClsObj.
        UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function

    Public Sub EliminaRecord()
        Dim Ele As Int32

        ' Writes the key controls into KeyList only while inserting; for an existing ticket the
        ' key it was opened with is the one deleted.
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.IO_OUT)
        ' This local record hides the field, so the form's ClsObj is untouched; a positive result
        ' from Elimina shows this record's errors and keeps the window open.
        Dim ClsObj As New CRM_Lavorazioni(Me.KeyList, Nothing)

        Ele = ClsObj.Elimina(KeyList)
        If Ele > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            ' Chiudo la finestra
            Me.DialogResult = True
        End If

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' Closes with DialogResult True only when FSave succeeds; a declined confirmation or a failed
    ''' save leaves the window open.
    ''' </summary>
    Private Sub btnOk_Click()
        ' Controllo e sistemo 

        If Not FSave(True) Then Exit Sub

        Me.DialogResult = True
    End Sub
#End Region

#Region "Funzioni"
    ''' <summary>
    ''' When no order is referenced yet, creates a supplier-type order billed and delivered to the
    ''' repair centre, dated today, with one row for the ticket's article at quantity 1 and, if a
    ''' serial is entered, the note "Rif.Matr." plus it (serial AB12 gives "Rif.Matr.AB12").
    ''' Customer and repair centre must both be filled first. The order number goes into TxtRifOrd
    ''' and FSave(False) saves it into the ticket without asking; the order form then opens for
    ''' ClsObj.RifIDOrd.
    ''' </summary>
    Private Sub NewOrdine(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Cod As String
        Dim CodRip As String
        If ClsObj.RifIDOrd = 0 Then
            Cod = LinkTableCliente.TxtCod.Text
            If Cod = "" Then ClsB_Base.Global.Messaggio("Inserire il Cliente", "", True, False, False) : Exit Sub
            CodRip = LinkTableCentroRip.TxtCod.Text
            If CodRip = "" Then ClsB_Base.Global.Messaggio("Inserire il Centro di Riparazione", "", True, False, False) : Exit Sub
            Dim OrdCli As LormeTo.OrdineClienti = New LormeTo.OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)
            OrdCli.TipoDocumento = LormeTo.Gea.GetGBL_TIPOORDINE_ORDFOR()
            OrdCli.CliForFat = CodRip
            OrdCli.CambioCliForFat(CodRip, False)
            OrdCli.CliForDest = CodRip
            OrdCli.CambioCliForDest(CodRip)
            OrdCli.Num_Es.Data = Now.Date
            OrdCli.Num_Es.Numero = 0
            OrdCli.Causale = LormeTo.Gea.GBL_CAUSALI_LAVORAZIONE
            Dim newOrd As LormeTo.OrdiniCliente_Riga = New LormeTo.OrdiniCliente_Riga()
            newOrd.SetDefault()
            newOrd.Prodotto.Art = ClsB_Base.Global.Conv(LinkTableArt.TxtCod.Text, VariantType.String, "")
            newOrd.Prodotto.DescrArt = ClsB_Base.Global.Conv(LinkTableArt.TxtDesc.Text, VariantType.String, "")
            If ClsB_Base.Global.Conv(TxtMatricola.Text, VariantType.String, "") <> "" Then newOrd.Prodotto.Note = "Rif.Matr." + ClsB_Base.Global.Conv(TxtMatricola.Text, VariantType.String, "")
            newOrd.Prodotto.Qta = LormeTo.Gea.GEAQTA_SetQta(newOrd.Prodotto.Qta, 1, "1")
            OrdCli.OrdiniCliente_Righe.Add(newOrd, Nothing, Nothing, Nothing)
            OrdCli.Salva(True, Nothing, Nothing, 0, True)
            TxtRifOrd.Text = OrdCli.Numero
            FSave(False)
        End If

        GarroNor.ALRINO.FormGestioneOrdiniCliente(ClsObj.RifIDOrd, "P")
    End Sub

    ''' <summary>
    ''' Nothing from the ticket is passed to the defect window, and ShowDialog blocks until it
    ''' closes.
    ''' </summary>
    Private Sub NewDifetto(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim F30 As New DefectManagementWindow("", True)

        F30.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same flow as NewOrdine but for a customer invoice billed and delivered to the ticket's
    ''' customer, dated today, with no rows added here; its number lands in TxtRifFat and is saved
    ''' into RifIDFat before the invoice form opens.
    ''' </summary>
    Private Sub NewFattura(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Cod As String

        If ClsObj.RifIDFat = 0 Then
            Cod = LinkTableCliente.TxtCod.Text
            If Cod = "" Then ClsB_Base.Global.Messaggio("Inserire il Cliente", "", True, False, False) : Exit Sub
            Dim Doc As New LormeTo.FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
            Doc.CliForFat = Cod
            Doc.CambioCliForFat(Cod, False)
            Doc.CliForDest = Cod
            Doc.CambioCliForDest(Cod)
            Doc.Num_Es.Data = Now.Date
            Doc.Salva(True, Nothing, Nothing, 0, True, 0, True)
            TxtRifFat.Text = Doc.Numero
            FSave(False)
        End If


        GarroNor.ALRINO.FormGestioneFattureCliente(ClsObj.RifIDFat)
    End Sub

    ''' <summary>
    ''' Disables the whole window during the write-back so no input arrives mid-save, then restores
    ''' its earlier enabled state rather than forcing True.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim _IsEnabled As Boolean = IsEnabled
        IsEnabled = False
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.IO_OUT)                    ' Carico i dati
        FSave = AssociaControlli(ClsB_Base.Global.GlobalIOMode.IO_OUT, ChiediConferma)                                     ' Carico i dati
        IsEnabled = _IsEnabled
    End Function

    ''' <summary>
    ''' The global preview flag is set before FPrint, so one print routine serves both preview and
    ''' direct printing.
    ''' </summary>
    Public Sub StampaAnteprima()
        ClsB_Base.Global.APPLICATION_PRINTPREVIEW = True
        FPrint()                    ' Eseguo la routine dello stampa  
    End Sub

    Public Sub Stampa()
        ClsB_Base.Global.APPLICATION_PRINTPREVIEW = False
        FPrint()                    ' Eseguo la routine dello stampa  
    End Sub

    Public Function FPrint() As Boolean

        Dim Tmp As String
        Dim Messaggio As String = ""

        Messaggio = Messaggio & ClsB_Base.Global.Traduci("Stampare la ricevuta di consegna ?", ClsB_Base.Global.GlobalLanguage.ITA, True, True, False) & vbCrLf
        Tmp = Messaggio

        ' Any answer but Yes (No is the default) returns without saving or printing.
        If ClsB_Base.GlobalF35.Wpf_MessageBox(Tmp, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then Exit Function

        ' The ticket is saved before printing, asking only in insert mode, so the receipt reflects
        ' what is on screen; a failed save prints nothing.
        If Me.FSave(IsInsert) = False Then Exit Function       ' Se non salva esco

        ' The wait cursor covers only the print call.
        Me.Cursor = System.Windows.Input.Cursors.Wait
        ClsObj.Print("Base", "", Nothing, Nothing)
        Me.Cursor = Nothing
    End Function

    ''' <summary>
    ''' Only a positive value in TxtRifOrd opens the order; anything else shows the
    ''' missing-reference message. Reading the text box means a reference just created by NewOrdine
    ''' is picked up at once.
    ''' </summary>
    Private Sub BtnGoOrdine_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoOrdine.Click
        If ClsB_Base.Global.Conv(TxtRifOrd.Text, VariantType.Long, "") > 0 Then
            GarroNor.ALRINO.FormGestioneOrdiniCliente(CType(ClsB_Base.Global.Conv(TxtRifOrd.Text, VariantType.Long, ""), Long), "P")
        Else
            ClsB_Base.Global.Messaggio("Riferimento a Documento mancante", "", True, False, False)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Same check as BtnGoOrdine, opening the invoice form from TxtRifFat.
    ''' </summary>
    Private Sub BtnGoFatt_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoFatt.Click
        If ClsB_Base.Global.Conv(TxtRifFat.Text, VariantType.Long, "") > 0 Then
            GarroNor.ALRINO.FormGestioneFattureCliente(CType(ClsB_Base.Global.Conv(TxtRifFat.Text, VariantType.Long, ""), Long))
        Else
            ClsB_Base.Global.Messaggio("Riferimento a Documento mancante", "", True, False, False)
            Exit Sub
        End If
    End Sub

#End Region

End Class
