' Builds the document window's menus from the user's write permission on this form, the TIPO_FORM
' mode and the feature flags read through Gea, and saves the window's data when OK is pressed.
' CreaBarraMenu adds three top menus to UC_MenuBar, in this order: Funzioni, Importa (only with
' write permission) and Stampe. btnOk_Click calls FSave, which binds the key field through
' AssociaControlliKey before calling AssociaControlli for the remaining fields in Save mode. The
' dialog result is set to True only when FSave returns True.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports GarroNor.ALRINO
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Enumeratori
Imports ClsB_Base.Funzioni_BaseTabelle
Imports LormeTo

Partial Public Class DdtDocumentWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Builds each submenu fully before handing it to UC_MenuBar.AddMenu, so a submenu added later
    ''' never appears ahead of one added earlier. Every permission and flag is checked once, here,
    ''' at build time.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim mnuBar, mnu As MenuItem
        Dim Permit As Boolean

        ' Funzioni is only a container. It gets Genera, Lotti, Articolo, Movimenti Collegati and
        ' Speciali, and is handed to the menu bar at the end of that block.
        mnuBar = Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        ' Without write permission the whole Genera submenu and the Lotti submenu are left out,
        ' not merely disabled.
        If IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) Then
            Permit = True

            mnu = Wpf_SetMenuItem("Genera", Nothing, "inew.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
            mnu.Items.Add(Wpf_SetMenuItem("Duplica Documento", AddressOf DuplicaDocumento, "copy.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            ' TIPO_FORM "I" puts the window in intervention mode. There, Genera offers an
            ' intervention invoice instead of building a sale or return DDT from a viewing DDT.
            If TIPO_FORM = "I" Then
                mnu.Items.Add(Wpf_SetMenuItem("Fattura Intervento", AddressOf CreaFattura, "MelviRo.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            Else
                mnu.Items.Add(Wpf_SetMenuItem("DDT di Vendita/Reso da DDT di Visione", AddressOf ImportaDDTVisione, "MelviRo.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

            End If

            mnu.Items.Add(Wpf_SetMenuItem("Movimento di Prima Nota di Anticipo", AddressOf CreaMovcAnticipo, "IMoney.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            ' Assembly, bill-of-materials and production-sheet items follow the feature flags read
            ' from Gea when the menu is built. Changing a flag afterwards does not
            ' update the menu.
            If Gea.GetGBL_DISTINTABASE() Then
                mnu.Items.Add(Wpf_SetMenuItem("Movimento di Assemblaggio Primo Livello (presso Magazzino)", AddressOf Assemblaggio, "Assembly.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            End If
            mnu.Items.Add(Wpf_SetMenuItem("Imballo Logistico per Trasporto Merce", AddressOf GestImballi, "iSolution.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnu.Items.Add(Wpf_SetMenuItem("Documento su File MS Word (da modello)", AddressOf GeneraDocWord, "word.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnu.Items.Add(Wpf_SetMenuItem("File CSV con Dettagli Documento", AddressOf EsportaDettagliSuExcel, "LW_CSV.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            ' Genera is added to Funzioni only inside the permission check, so a read-only user
            ' never sees an empty Genera entry.
            mnuBar.Items.Add(mnu)

            ' Lots are editable only when the lots flag is on and the user can write, since this
            ' block sits inside the outer permission check.
            If Gea.GetGBL_LOTTI() Then
                Dim mnuLotti As MenuItem
                mnuLotti = Wpf_SetMenuItem("Lotti", Nothing, "edit.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
                mnuLotti.Items.Add(Wpf_SetMenuItem("Inserisci Lotto Manuale", AddressOf EvInserisciLotti, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                mnuLotti.Items.Add(Wpf_SetMenuItem("Inserisci Lotto Standard", AddressOf EvInserisciLottiProgr, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                mnuLotti.Items.Add(Wpf_SetMenuItem("Elimina Lotti", AddressOf EvEliminaLotti, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                mnuBar.Items.Add(mnuLotti)
            End If
        End If

        Permit = True

        Dim mnuArt As MenuItem
        mnuArt = Wpf_SetMenuItem("Articolo", Nothing, "Assembly.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        ' Items that show a shortcut label such as "Ctrl-G" pass the same handler a second time,
        ' together with this window. The modifier and key arguments stay None in every call, so
        ' the shortcut text is all that varies between them.
        mnuArt.Items.Add(Wpf_SetMenuItem("Mostra Giacenza e Valore Corrente", AddressOf EvArtGetGiacenzaValore, "MineLia.png", "", AddressOf EvArtGetGiacenzaValore, Me, "Ctrl-G", ModifierKeys.None, Key.None))
        ' Both bill-of-materials items and the work-cycle item need write permission and
        ' GBL_DISTINTABASE. Giacenza, above, is open to every user.
        If IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) Then
            If Gea.GetGBL_DISTINTABASE() Then
                mnuArt.Items.Add(Wpf_SetMenuItem("Esplodi Componenti Distinta base di livello 1", AddressOf EvArtEsplodiDistintaBase, "QuaroBex.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                mnuArt.Items.Add(Wpf_SetMenuItem("Inserisci Distinta Base", AddressOf EvArtInsDistintaBase, "QuaroBex.png", "", AddressOf EvArtInsDistintaBase, Me, "Shift-F7", ModifierKeys.None, Key.None))
            End If
            If Gea.GetGBL_DISTINTABASE() Then
                mnuArt.Items.Add(Wpf_SetMenuItem("Inserisci Ciclo Lavorazione", AddressOf EvArtInsCicloLavorazione, "QuaroBex.png", "", AddressOf EvArtInsCicloLavorazione, Me, "Shift-F8", ModifierKeys.None, Key.None))
            End If
        End If



        mnuBar.Items.Add(mnuArt)

        Permit = True
        Dim mnuMovColl As MenuItem
        mnuMovColl = Wpf_SetMenuItem("Movimenti Collegati", Nothing, "ifolder.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        mnuMovColl.Items.Add(Wpf_SetMenuItem("Gestione Movimento Magazzino", AddressOf GestioneMovMag, "MineLia.png", "", AddressOf GestioneMovMag, Me, "Ctrl-M", ModifierKeys.None, Key.None))
        mnuBar.Items.Add(mnuMovColl)

        Permit = True
        Dim mnuSpec As MenuItem
        mnuSpec = Wpf_SetMenuItem("Speciali", Nothing, "IService.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        ' Barcode row entry changes the document, so it needs write permission. Totals, the
        ' delivery site and the activity view are added for every user.
        If IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) Then
            mnuSpec.Items.Add(Wpf_SetMenuItem("Inserimento Veloce Righe per Codice a Barre", AddressOf InserRighe, "barcode.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If
        mnuSpec.Items.Add(Wpf_SetMenuItem("Calcola Totale Documento", AddressOf EvTotaleOrdine, "LW_TOTAL.gif", "", AddressOf EvTotaleOrdine, Me, "Ctrl-Z", ModifierKeys.None, Key.None))
        mnuSpec.Items.Add(Wpf_SetMenuItem("Mostra Sede Consegna", AddressOf MostraMappa, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        ' Verifica Sottoscorta is offered only when the under-stock feature flag is on.
        If Gea.GetGBL_SOTTOSCORTA() Then
            mnuSpec.Items.Add(Wpf_SetMenuItem("Verifica Sottoscorta", AddressOf VerificaSottoScorta, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If

        Dim strLabel As String
        strLabel = "Mostra Attività Addetto alla Vendita"

        ' The same VisuaAttivita handler serves both modes; only the label changes. With TIPO_FORM
        ' "I" it refers to the technician, otherwise to the salesperson.
        If TIPO_FORM = "I" Then
            strLabel = "Mostra/Pianifica Attività del Tecnico addetto all'Intervento"
        End If
        mnuSpec.Items.Add(Wpf_SetMenuItem(strLabel, AddressOf VisuaAttivita, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        ' The calendar export exists only in intervention mode.
        If TIPO_FORM = "I" Then
            mnuSpec.Items.Add(Wpf_SetMenuItem("Esporta su Calendario di Windows", AddressOf InserisciCalendario, "Calendar.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If

        mnuBar.Items.Add(mnuSpec)

        ' Funzioni is added first, so it is always the leftmost of the three menus this method
        ' creates.
        UC_MenuBar.AddMenu(mnuBar)

        If IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) Then
            Dim mnuImp As MenuItem
            mnuImp = Wpf_SetMenuItem("Importa", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

            ' The Excel row import is offered only when COMPANY_NAME, uppercased, contains the
            ' given literal. For example, "xrenritia srl" becomes "XRENRITIA SRL" and matches at
            ' position 2.
            If InStr(UCase(COMPANY_NAME), "RENRITIA") > 0 Then mnuImp.Items.Add(Wpf_SetMenuItem("Righe da file Excel", AddressOf ImportaRigheDaXLSPersonalizzato, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

            ' All import entries add rows to the open document, which is why the Importa menu as a
            ' whole needs write permission.
            mnuImp.Items.Add(Wpf_SetMenuItem("Righe Offerte", AddressOf ImportaPreventivi, "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnuImp.Items.Add(Wpf_SetMenuItem("Righe Ordini", AddressOf ImportaOrdiniNormali, "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnuImp.Items.Add(Wpf_SetMenuItem("Ordini COMPLETI e ACCORPATI", AddressOf ImportaOrdiniCompleti, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

            UC_MenuBar.AddMenu(mnuImp)
        End If

        Dim mnuRep As MenuItem
        mnuRep = Wpf_SetMenuItem("Stampe", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        Permit = True
        Dim mnuFir As MenuItem
        mnuFir = Wpf_SetMenuItem("Firme", Nothing, "Firma.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        ' In intervention mode there are two signatures. "Tecnico" reuses Firma_Conducente and
        ' "Cliente" reuses Firma_Destinatario, and no compiler signature is offered.
        If TIPO_FORM = "I" Then
            mnuFir.Items.Add(Wpf_SetMenuItem("Tecnico", AddressOf Firma_Conducente, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnuFir.Items.Add(Wpf_SetMenuItem("Cliente", AddressOf Firma_Destinatario, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        Else
            mnuFir.Items.Add(Wpf_SetMenuItem("Compilatore", AddressOf Firma_Compilatore, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnuFir.Items.Add(Wpf_SetMenuItem("Conducente", AddressOf Firma_Conducente, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnuFir.Items.Add(Wpf_SetMenuItem("Destinatario", AddressOf Firma_Destinatario, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If

        mnuRep.Items.Add(mnuFir)

        Permit = True
        Dim mnuREPSchedeProd As MenuItem

        ' The production-sheets submenu is always added. Its last item, for technical sheets, has
        ' no condition, so the submenu is never empty even when the variants and bill-of-materials
        ' flags are both off.
        mnuREPSchedeProd = Wpf_SetMenuItem("Schede di Produzione", Nothing, "QuaroBex.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        If Gea.GetGBL_VARIANTI() Then
            mnuREPSchedeProd.Items.Add(Wpf_SetMenuItem("Schede Assemblaggio e Lavorazione", AddressOf EvStaTutteLeSchedaLavorazioneAssemblaggio, "SchedaLavoro.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            mnuREPSchedeProd.Items.Add(Wpf_SetMenuItem("Schede Lavorazione", AddressOf EvStaTutteLeSchedaLavorazione, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If
        If Gea.GetGBL_DISTINTABASE() Then
            mnuREPSchedeProd.Items.Add(Wpf_SetMenuItem("Schede Assemblaggio", AddressOf EvStaTutteLeSchedaAssemblaggio, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If
        mnuREPSchedeProd.Items.Add(Wpf_SetMenuItem("Schede Tecniche su stampante predefinita", AddressOf SchedeTecniche_Stampa, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        mnuRep.Items.Add(mnuREPSchedeProd)

        Permit = True
        Dim mnuREPEtichetta As MenuItem
        mnuREPEtichetta = Wpf_SetMenuItem("Etichette", Nothing, "barcode.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        mnuREPEtichetta.Items.Add(Wpf_SetMenuItem("Configurazione Formato Etichette", AddressOf Configurazione_Etichette_FromWindow, "iService.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        ' The label of the package-label item comes from GetLabel_StampaEtichettePacchi() each
        ' time the menu is built, not from a fixed literal.
        mnuREPEtichetta.Items.Add(Wpf_SetMenuItem(GetLabel_StampaEtichettePacchi(), AddressOf NewStampaEtic, "barcode.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))


        mnuRep.Items.Add(mnuREPEtichetta)

        Permit = True
        Dim mnuRepOther As MenuItem
        mnuRepOther = Wpf_SetMenuItem("Altre Stampe", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        ' As its label says, this reprint is the print that creates no due-date, stock or
        ' accounting movements.
        mnuRepOther.Items.Add(Wpf_SetMenuItem("Stampa di Prova/Ristampa (non crea Movimenti Scad./Mag./Cont.)", AddressOf StampaDiProva, "Office.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        mnuRepOther.Items.Add(Wpf_SetMenuItem("Stampa Lista di Prelievo Articoli per Ubicazione", AddressOf StampaListaPrelievo, "Acquista.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        mnuRepOther.Items.Add(Wpf_SetMenuItem("Stampa Lista di Prelievo Personalizzata", AddressOf StampaListaPrelievoPersonalizzata, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        mnuRep.Items.Add(mnuRepOther)

        ' Stampe is added last and needs no write permission, so every user who can open the
        ' window can print.
        UC_MenuBar.AddMenu(mnuRep)

    End Sub

    ''' <summary>
    ''' Setting DialogResult closes a window opened with ShowDialog and returns False to the caller,
    ''' and nothing is saved.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' When FSave returns False the method exits before DialogResult is set, so the window stays
    ''' open with the user's input intact.
    ''' </summary>
    Private Sub btnOk_Click()
        If FSave(True) = False Then Exit Sub

        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' Returns the result of AssociaControlli in Save mode. ChiediConferma is passed through to it,
    ''' and the trailing False argument is fixed.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' Without write permission a message is shown and the function returns True without
        ' binding anything. btnOk_Click then still closes the window with DialogResult True.
        If IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) = False Then
            Messaggio("Non si posseggono i permessi in scrittura", "", True, False, False)
            Return True
        End If

        ' The window is disabled while saving so the user cannot edit or click during the save.
        ' Afterwards the previous IsEnabled value is restored, not True, so a window that was
        ' already disabled stays that way.
        Dim OldEN As Boolean
        OldEN = Me.IsEnabled
        Me.IsEnabled = False

        ' The key is bound before the other fields, so AssociaControlli runs after any key value
        ' for a new document has been written.
        AssociaControlliKey(GlobalIOMode.Save)
        FSave = AssociaControlli(GlobalIOMode.Save, ChiediConferma, False)
        Me.IsEnabled = OldEN
    End Function

    ''' <summary>
    ''' Binds KeyID to TxtCod only during initialisation or while a new document is being inserted.
    ''' For example, saving an existing document skips the binding, so its key is not changed, while
    ''' saving a new one writes TxtCod's value through BindControl.
    ''' </summary>
    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' VB's Or evaluates both operands, so IsInsert is always read. This is harmless here
        ' because the test has no side effects.
        If Direction = GlobalIOMode.Init Or IsInsert Then

            BindControl(Direction, KeyID, TxtCod)

        End If
    End Sub

End Class
