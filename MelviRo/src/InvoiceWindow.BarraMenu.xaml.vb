' Builds the invoice window's menu bar and handles its OK, Cancel and save actions. CreaBarraMenu
' assembles up to three top-level menus (functions, import, prints) from nested MenuItems, adding
' each entry only when write permission, a global feature flag or the company name allows it, and
' hands each finished menu to UC_MenuBar. The OK path calls FSave, which checks permission,
' disables the window, writes the key control and then the other bound controls, and restores the
' previous enabled state. The dialog result is set only when that save succeeds.
Imports ClsB_Base
Imports ClsB_Base.Verify
Imports ClsB_Base.Global
Imports ClsB_Base.F35
Imports ClsB_Base.GLB
Imports ClsB_Base.Application
Imports ClsB_Base.Log
Imports ClsB_Base.CFG

Imports LormeTo
Imports LormeTo.Gea
Imports LormeTo.CFG

Imports ClsB_BaseUC
Imports ClsB_BaseUC.UC
Imports System.Windows.Markup.XamlReader
Imports System.Xml
Imports System.Windows.Markup

Imports System.IO

Imports GarroNor

Partial Public Class InvoiceWindow
    Inherits System.Windows.Window


#Region "Inizializzazione "

    ''' <summary>
    ''' The Functions and Prints menus are always added, and the Import menu only with write
    ''' permission. Inside them, entries that change data sit behind IsFormPermit(Name), while
    ''' lookups such as stock value, linked movements and the delivery map are offered to read-only
    ''' users too.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim NewM As System.Windows.Controls.MenuItem


        'GESTIONE 
        NewM = New System.Windows.Controls.MenuItem
        With NewM
            ' Only this top-level header is passed through Traduci here; the other labels go to
            ' Wpf_SetMenuItem as literal text.
            .Header = Traduci("Funzioni")
            'OPZIONI SPECIFICHE E GENERICHE FORM
            'GESTIONE FUNZIONI
            If IsFormPermit(Name) Then
                Dim MenuGenera As System.Windows.Controls.MenuItem
                ' A submenu is created with Nothing as its handler and is filled before being
                ' attached, so it serves only as a container.
                MenuGenera = Wpf_SetMenuItem("Genera", Nothing, "inew.png")

                ' Lambdas that ignore sender and event args wrap methods called without arguments,
                ' while AddressOf passes a method directly as the handler.
                MenuGenera.Items.Add(Wpf_SetMenuItem("File XML Fattura Elettronica", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) CreaFatturaPA, "ExpXML.png"))

                MenuGenera.Items.Add(Wpf_SetMenuItem("Duplica Documento", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) DuplicaDocumento, "copy.png"))
                MenuGenera.Items.Add(Wpf_SetMenuItem("Nota Di Credito", AddressOf CreaNotaDiCredito))
                MenuGenera.Items.Add(Wpf_SetMenuItem("Movimento di Prima Nota di Anticipo", AddressOf CreaMovcAnticipo, "IMoney.png"))
                ' The assembly entry appears only when the bill-of-materials flag is on; the same
                ' flag also gates the article entries further down.
                If GetGBL_DISTINTABASE() Then
                    MenuGenera.Items.Add(Wpf_SetMenuItem("Movimento di Assemblaggio Primo Livello (presso Magazzino)", AddressOf Assemblaggio, "Assembly.png"))
                End If
                MenuGenera.Items.Add(Wpf_SetMenuItem("Imballo Logistico per Trasporto Merce", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) GestImballi, "iSolution.png"))
                MenuGenera.Items.Add(Wpf_SetMenuItem("Documento su File MS Word (da modello)", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) GeneraDocWord, "word.png"))

                .Items.Add(MenuGenera)


                'LOTTI
                If LormeTo.Gea.GetGBL_LOTTI Then
                    Dim MenuLotti As System.Windows.Controls.MenuItem
                    ' The lot commands are nested inside the permission check, so they need both
                    ' write permission and the lots flag.
                    MenuLotti = Wpf_SetMenuItem("Lotti", Nothing, "edit.png")
                    MenuLotti.Items.Add(Wpf_SetMenuItem("Inserisci Lotto Manuale", AddressOf EvInserisciLotti))
                    MenuLotti.Items.Add(Wpf_SetMenuItem("Inserisci Lotto Standard", AddressOf EvInserisciLottiProgr))
                    MenuLotti.Items.Add(Wpf_SetMenuItem("Elimina Lotti", AddressOf EvEliminaLotti))

                    .Items.Add(MenuLotti)
                End If
            End If


            'ARTICOLO 
            Dim MENUGestioneArticolo As System.Windows.Controls.MenuItem
            MENUGestioneArticolo = Wpf_SetMenuItem("Articolo", , "Assembly.png")

            ' The long form passes the same handler twice, plus Me and a key label such as Ctrl-G.
            ' The stock lookup sits outside the permission check, so read-only users still get it.
            MENUGestioneArticolo.Items.Add(Wpf_SetMenuItem("Mostra Giacenza e Valore Corrente", AddressOf EvArtGetGiacenzaValore, "MineLia.png", "", AddressOf EvArtGetGiacenzaValore, Me, "Ctrl-G"))
            If IsFormPermit(Name) Then
                If LormeTo.Gea.GetGBL_DISTINTABASE Then
                    MENUGestioneArticolo.Items.Add(Wpf_SetMenuItem("Esplodi Componenti Distinta base di livello 1", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) EvArtEsplodiDistintaBase, "QuaroBex.png"))
                    MENUGestioneArticolo.Items.Add(Wpf_SetMenuItem("Inserisci Distinta Base", AddressOf EvArtInsDistintaBase, "QuaroBex.png", "", AddressOf EvArtInsDistintaBase, Me, "Shift-F7"))

                End If
                ' This is tested with the same flag as the block above, so the cycle entry appears
                ' exactly when the two bill-of-materials entries do.
                If LormeTo.Gea.GetGBL_DISTINTABASE Then
                    MENUGestioneArticolo.Items.Add(Wpf_SetMenuItem("Inserisci Ciclo Lavorazione", AddressOf EvArtInsCicloLavorazione, "QuaroBex.png", "", AddressOf EvArtInsCicloLavorazione, Me, "Shift-F8"))

                End If
            End If


            .Items.Add(MENUGestioneArticolo)

            'MOVIMENTI COLLEGATI
            Dim MenuMovCollegati As System.Windows.Controls.MenuItem
            MenuMovCollegati = Wpf_SetMenuItem("Movimenti Collegati", Nothing, "ifolder.png")
            ' The linked-movement entries are added for every user, each with its handler repeated
            ' alongside Me and a Ctrl key label.
            MenuMovCollegati.Items.Add(Wpf_SetMenuItem("Gestione Scadenzario", AddressOf GestioneScadenzario, "MineRel.png", "", AddressOf GestioneScadenzario, Me, "Ctrl-S"))
            MenuMovCollegati.Items.Add(Wpf_SetMenuItem("Gestione Movimento Contabile", AddressOf GestioneMovCont, "SelnoMex.png", "", AddressOf GestioneMovCont, Me, "Ctrl-P"))
            MenuMovCollegati.Items.Add(Wpf_SetMenuItem("Gestione Movimento Magazzino", AddressOf GestioneMovMag, "MineLia.png", "", AddressOf GestioneMovMag, Me, "Ctrl-M"))
            .Items.Add(MenuMovCollegati)

            'SPECIALI    
            Dim menuSpeciali As System.Windows.Controls.MenuItem
            menuSpeciali = Wpf_SetMenuItem("Speciali", , "IService.png")
            If (IsFormPermit(NAME)) Then
                menuSpeciali.Items.Add(Wpf_SetMenuItem("Inserimento Veloce Righe per Codice a Barre", AddressOf InserRighe, "barcode.png"))
                menuSpeciali.Items.Add(Wpf_SetMenuItem("Ricarica Prezzi (in %)", AddressOf RicaricaPrezzo, "IMoney.png"))
            End If
            ' The map entry has no condition, and the under-stock check depends only on its
            ' feature flag, not on write permission.
            menuSpeciali.Items.Add(Wpf_SetMenuItem("Mostra Sede Consegna", AddressOf MostraMappa))
            If GetGBL_SOTTOSCORTA() Then
                menuSpeciali.Items.Add(Wpf_SetMenuItem("Verifica Sottoscorta", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) VerificaSottoScorta))
            End If
            .Items.Add(menuSpeciali)

        End With
        ' The Functions menu is handed over only after all its children are attached.
        UC_MenuBar.AddMenu(NewM)

        'FINE GESTIONE MENU

        'IMPORTA 
        If IsFormPermit(NAME) Then
            Dim NewImport As System.Windows.Controls.MenuItem
            NewImport = Wpf_SetMenuItem("Importa")
            With NewImport
                ' This Excel import is offered only when the upper-cased company name contains a
                ' fixed marker. InStr returns 0 when the marker is absent, so every other
                ' installation skips the entry.
                If InStr(UCase(COMPANY_NAME), "RENRITIA") > 0 Then
                    .Items.Add(Wpf_SetMenuItem("Righe da file Excel", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) ImportaRigheDaXLSPersonalizzato))
                End If
                .Items.Add(Wpf_SetMenuItem("Righe Offerte", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) ImportaPreventivi, "Import.png"))
                .Items.Add(Wpf_SetMenuItem("Righe Ordini", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) ImportaOrdini, "Import.png"))
                .Items.Add(Wpf_SetMenuItem("Ordini COMPLETI e ACCORPATI", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) ImportaOrdiniCompleti))


                ' The three DDT import variants differ only in the method each one calls.
                .Items.Add(Wpf_SetMenuItem("Documenti di Trasporto", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) ImportaDDT1))
                .Items.Add(Wpf_SetMenuItem("Riferimenti DDT", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) ImportaDDT2))
                .Items.Add(Wpf_SetMenuItem("DDT con Compattazione Articoli", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) ImportaDDT3))
                .Items.Add(Wpf_SetMenuItem("Fatture da Compensare", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) ImportaFattureDaCompensare))
                .Items.Add(Wpf_SetMenuItem("Righe Cassa Professionisti e Ritenute", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) ImportaCassaProf))

            End With
            UC_MenuBar.AddMenu(NewImport)
        End If


        'Stampe 
        Dim NewS As System.Windows.Controls.MenuItem
        ' The Prints menu is added regardless of permission; only the CONAI summary depends on the
        ' packaging flag.
        NewS = Wpf_SetMenuItem("Stampe")
        With NewS
            Dim menuStampaFirma As System.Windows.Controls.MenuItem
            menuStampaFirma = Wpf_SetMenuItem("Firme", Nothing, "Firma.png")
            menuStampaFirma.Items.Add(Wpf_SetMenuItem("Conducente", AddressOf Firma_Conducente))
            menuStampaFirma.Items.Add(Wpf_SetMenuItem("Destinatario", AddressOf Firma_Destinatario))

            .Items.Add(menuStampaFirma)


            'MENU STAMPA ETICHETTE 
            Dim menuStampaetichette As System.Windows.Controls.MenuItem
            menuStampaetichette = Wpf_SetMenuItem("Etichette", Nothing, "barcode.png")
            menuStampaetichette.Items.Add(Wpf_SetMenuItem("Configurazione Formato Etichette", AddressOf Configurazione_Etichette_FromWindow, "iService.png"))
            ' This label comes from GetLabel_StampaEtichettePacchi rather than from a literal.
            menuStampaetichette.Items.Add(Wpf_SetMenuItem(ClsB_Base.Global.GetLabel_StampaEtichettePacchi(), AddressOf NewStampaEtic, "barcode.png"))
            .Items.Add(menuStampaetichette)


            'ALTRE STAMPE    
            Dim menuAltreStampe As System.Windows.Controls.MenuItem
            menuAltreStampe = Wpf_SetMenuItem("Altre Stampe")
            menuAltreStampe.Items.Add(Wpf_SetMenuItem("Stampa di Prova/Ristampa (non crea Movimenti Scad./Mag./Cont.)", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) StampaDiProva, "Office.png"))
            menuAltreStampe.Items.Add(Wpf_SetMenuItem("Stampa Lista di Prelievo Articoli per Ubicazione", AddressOf StampaListaPrelievo, "Acquista.png"))
            If LormeTo.Gea.GetGBL_IMBALLI Then
                menuAltreStampe.Items.Add(Wpf_SetMenuItem("Stampa Riepilogo Contrib.CONAI", Sub(a0 As Object, a1 As System.Windows.RoutedEventArgs) StampaConai))
            End If
            .Items.Add(menuAltreStampe)


        End With
        UC_MenuBar.AddMenu(NewS)


    End Sub

#End Region

    Private Sub btnCancel_Click()
        ' In WPF, assigning DialogResult on a window opened with ShowDialog closes it and returns
        ' False to the caller.
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' DialogResult is set only after a successful save, so a failed or refused save leaves the
        ' window open for correction.
        If Not FSave() Then Return
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' Returns False without touching the controls when the form lacks write permission; otherwise
    ''' it returns whatever AssociaControlli reports. ChiediConferma is forwarded unchanged to
    ''' AssociaControlli.
    ''' </summary>
    Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        If Not IsFormPermit(Name) Then
            ClsB_Base.Global.Messaggio("Non si posseggono i permessi in scrittura")
            Return False
        End If
        ' The current enabled state is kept so that it can be restored after the write, rather
        ' than forcing the window back to enabled.
        Dim IsEnabledEdit As Boolean = IsEnabled
        IsEnabled = False
        ' The key control is bound before the rest of the controls in the write pass.
        AssociaControlliKey(GlobalIOMode.IOMode_WRITE)
        FSave = AssociaControlli(GlobalIOMode.IOMode_WRITE, ChiediConferma, False)
        IsEnabled = IsEnabledEdit
    End Function


    Sub AssociaControlliKey(Direction As ClsB_Base.Global.GlobalIOMode)
        ' Binding happens on writes, and also on reads while inserting. For example, a read with
        ' IsInsert False binds nothing, while a read with IsInsert True binds KeyID to TxtCod in
        ' the read direction.
        Dim Scrittura As Boolean = (Direction = GlobalIOMode.IOMode_WRITE) Or IsInsert
        If Scrittura Then BindControl(Direction, KeyID, TxtCod)
    End Sub


End Class
