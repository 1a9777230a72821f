' Builds the article edit window's menu bar and handles its confirm and cancel buttons.
' CreaBarraMenu fills a "Funzioni" menu and a "Stampe" menu, showing each entry only when the form
' permission or the matching Gea setting allows it. OK saves first through FSave, which writes the
' key field and then the other bound controls back in the direction to the database. Both buttons
' either hide the window, when UC_MenuBar.DisableClose is set, or close it through DialogResult.
Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports GarroNor

Partial Public Class ArticleEditWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' M holds the top-level menu being built and F the submenu currently being filled; each
    ''' submenu is added to M, and M is handed to UC_MenuBar when complete.
    ''' </summary>
    Public Sub CreaBarraMenu()
        'MENU BAR DEL MAGAZZINO
        Dim M As System.Windows.Controls.MenuItem
        Dim F As System.Windows.Controls.MenuItem

        M = Wpf_SetMenuItem("Funzioni")

        If IsFormPermit(Me.Name) Then
            M.Items.Add(Wpf_SetMenuItem("Duplica Articolo", Sub() DuplicaArticolo(), "copy.png"))

            If Gea.GetGBL_ASSOCIA_CODICI_CLIFOR Then M.Items.Add(Wpf_SetMenuItem("Associa Codici Articolo Clienti/Fornitori", Sub() AssociaCodArtClFor(), "convert.png"))
        End If


        ' Statistics, revaluation and every price-list entry appear only when Gea allows sales
        ' prices to be shown.
        If Gea.VisualizzaPrezziVendita() Then
            M.Items.Add(Wpf_SetMenuItem("Statistiche Venduto/Acquistato", AddressOf VisuaStatistiche, "grafico.png"))
            M.Items.Add(Wpf_SetMenuItem("Ricalcola Valore Attuale", AddressOf RicalcoloValorizzazione, "LW_TOTAL.gif"))

            '///////////////////
            'LISTINI
            Dim btnListini = True
            If btnListini Then
                F = Wpf_SetMenuItem("Listini", , "MineRel.png")

                F.Items.Add(Wpf_SetMenuItem("Prezzi di Acquisto", Sub() ListaPrAcquisto()))
                F.Items.Add(Wpf_SetMenuItem("Calcola prezzo di vendita", Sub() BtnCalcolaPrVen_Click()))
                F.Items.Add(Wpf_SetMenuItem("Gestione Listini", AddressOf GestioneListino))
                F.Items.Add(Wpf_SetMenuItem("Gestione Quotazioni Materie Prime", AddressOf GestioneQuotazioni))
                M.Items.Add(F)
            End If
            '///////////////////
        End If

        '///////////////////////////////////////////////////////////////////////////////////////////////////////
        'MENU' DISTINTA BASE
        If Gea.GBL_DISTINTABASE Or Gea.GBL_VARIANTI Then
            ' This submenu is built when either the bill-of-materials option or the variants
            ' option is on.
            F = Wpf_SetMenuItem("Distinta Base e Cicli", , "QuaroBex.png")

            F.Items.Add(Wpf_SetMenuItem("Distinta Base valorizzata a più livelli", AddressOf DistintaBaseValorizzata))
            F.Items.Add(Wpf_SetMenuItem("Ubicazione Componenti", AddressOf DistintaBase_Ubicazione))
            F.Items.Add(Wpf_SetMenuItem("Articoli in cui è usato come componente", AddressOf DistintaBase_UsatoIn))
            F.Items.Add(Wpf_SetMenuItem("Prelievo Componenti da Magazzino Verticale", AddressOf EsportaMagazVerticale, "LW_CSV.gif"))

            ' Importing a bill of materials changes data, so unlike the read-only entries above it
            ' also requires form permission.
            If IsFormPermit(Me.Name) Then F.Items.Add(Wpf_SetMenuItem("Importa Distinta Base da file CSV", AddressOf ImportaDistintaBase_DaCSV, "Import.png"))

            M.Items.Add(F)
        End If

        '///////////////////////////////////////////////////////////////////////////////////////////////////////
        'MENU' QR CODE
        Dim BtnQRCode = True
        If BtnQRCode Then
            F = Wpf_SetMenuItem("QR Code", , "barcode.png")
            F.Items.Add(Wpf_SetMenuItem("Crea Immagine QRCode", AddressOf QRCode_CreaImage))
            F.Items.Add(Wpf_SetMenuItem("Leggi QRCode", AddressOf QRCode_Leggi))
            M.Items.Add(F)
        End If

        '///////////////////////////////////////////////////////////////////////////////////////////////////////
        'MENU' ALLEGATI
        Dim btnAllegati = True
        If btnAllegati Then
            F = Wpf_SetMenuItem("Allegati", , "ifolder.png")
            F.Items.Add(Wpf_SetMenuItem("Visualizza Immagine", AddressOf Immagine_Mostra))
            ' Sending to AlriNo Web is offered only on a cloud connection.
            If [Global].IsCloudConnection() Then F.Items.Add(Wpf_SetMenuItem("Invia Immagine a AlriNo Web", AddressOf Immagine_InviaWS))
            F.Items.Add(Wpf_SetMenuItem("Visualizza Scheda Tecnica", AddressOf SchedaTecnica_Mostra))
            If [Global].IsCloudConnection() Then F.Items.Add(Wpf_SetMenuItem("Invia Scheda Tecnica a AlriNo Web", AddressOf SchedaTecnica_InviaWS))
            M.Items.Add(F)
        End If

        '///////////////////////////////////////////////////////////////////////////////////////////////////////
        'TAGLIE E COLORI
        If Gea.GetGBL_TAGLIECOLORI Then
            ' With the 10+4+4 option on and no form permission, neither group below adds anything,
            ' so this submenu is added empty.
            F = Wpf_SetMenuItem("Taglie e Colori", , "IPerson.png")

            If IsFormPermit(Me.Name) Then
                If Gea.GetGBL_TAGLIECOLORI_COD1044() = True Then
                    F.Items.Add(Wpf_SetMenuItem("Genera Articoli composti 10+4+4", Sub() BtnCod1044_Gen_Click()))
                    F.Items.Add(Wpf_SetMenuItem("Genera Distinta Base (e Articoli composti 10+4+4)", Sub() BtnDistintaTC_Gen_Click()))
                End If
            End If

            ' The quantity totals and the 10+4+4 generators are mutually exclusive: they depend on
            ' opposite values of the same option.
            If Gea.GetGBL_TAGLIECOLORI_COD1044() = False Then
                F.Items.Add(Wpf_SetMenuItem("Totale quantità caricata", Sub() LabelQtaCar_Click()))
                F.Items.Add(Wpf_SetMenuItem("Totale quantità scaricata", Sub() LabelQtaScar_Click()))
                F.Items.Add(Wpf_SetMenuItem("Totale quantità in giacenza", Sub() LabelGiac_Click()))
            End If

            M.Items.Add(F)
        End If

        'Inserisco la voce funzioni
        UC_MenuBar.AddMenu(M)

        '////////////////////////////////////////////////////////////////////
        '' STAMPE ''/////////////////////////////////////////////////////////
        '////////////////////////////////////////////////////////////////////
        Dim VnsStampe = True
        ' M is reused for the second top-level menu because the "Funzioni" menu was already passed
        ' to UC_MenuBar.
        M = Wpf_SetMenuItem("Stampe")

        Dim VnsStampeDistinta = True
        ' Variants add the assembly-and-machining and machining sheets, the bill-of-materials
        ' option adds assembly sheets and the pick list, and the image and technical-sheet entries
        ' are always present.
        F = Wpf_SetMenuItem("Schede di Produzione", , "QuaroBex.png")
        If Gea.GetGBL_VARIANTI Then
            F.Items.Add(Wpf_SetMenuItem("Schede Assemblaggio e Lavorazione", AddressOf StampaSchedaLavorazioneAssemblaggio, "SchedaLavoro.png"))
            F.Items.Add(Wpf_SetMenuItem("Schede Lavorazione", AddressOf StampaSchedaLavorazione))
        End If
        If Gea.GetGBL_DISTINTABASE Then F.Items.Add(Wpf_SetMenuItem("Schede Assemblaggio", AddressOf StampaSchedaAssemblaggio))
        F.Items.Add(Wpf_SetMenuItem("Schede con Immagine", AddressOf StampaSchedaConImmagine))
        F.Items.Add(Wpf_SetMenuItem("Schede Tecniche su stampante predefinita", AddressOf SchedaTecnica_stampa))
        If Gea.GetGBL_DISTINTABASE Then F.Items.Add(Wpf_SetMenuItem("Lista Prelievo Componenti per Ubicazione", AddressOf StampaListaPrelievo, "Acquista.png"))
        M.Items.Add(F)

        Dim VnsStampeEtichette = True
        F = Wpf_SetMenuItem("Etichette", , "barcode.png")

        F.Items.Add(Wpf_SetMenuItem("Configurazione Formato Etichette", AddressOf Configurazione_Etichette_FromWindow, "iService.png"))
        ' The caption comes from [Global] instead of a fixed string, unlike the other entries.
        F.Items.Add(Wpf_SetMenuItem([Global].GetLabel_StampaEtichetteArticolo(), AddressOf NewStampaEtic, "barcode.png"))
        M.Items.Add(F)

        ''///////////////////////////////////////////////
        UC_MenuBar.AddMenu(M)
    End Sub
    ''' <summary>
    ''' When closing is disabled the window is kept alive and only hidden, and its owner is cleared
    ''' first; otherwise a False DialogResult closes it.
    ''' </summary>
    Private Sub btnCancel_Click()
        If UC_MenuBar.DisableClose Then
            Me.Owner = Nothing
            Me.Hide()
        Else
            Me.DialogResult = False
        End If
    End Sub

    ''' <summary>
    ''' Nothing is saved on a failed FSave: the window stays open and no DialogResult is set.
    ''' </summary>
    Private Sub btnOk_Click()
        Dim Conferma As Boolean = FSave()

        If Conferma = False Then Exit Sub

        If UC_MenuBar.DisableClose Then
            Me.Owner = Nothing
            Me.Hide()
        Else
            ' The code is published before DialogResult is set, so it is in place once the window
            ' closes and the caller resumes.
            GBL_W_CODICE_MODIFICATO = TxtCod.Text
            Me.DialogResult = True
        End If

    End Sub
    ''' <summary>
    ''' Returns the result of AssociaControlli. ChiediConferma is passed through to it unchanged.
    ''' </summary>
    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean
        Const DirectionToDb As ClsB_Base.Global.GlobalIOMode = 2

        ' The previous enabled state is restored afterwards instead of forcing True, so a window
        ' that was already disabled stays disabled.
        Dim e = Me.IsEnabled

        Me.IsEnabled = False

        ' The key is bound before the other controls. On an existing article AssociaControlliKey
        ' does nothing in this direction.
        Call AssociaControlliKey(DirectionToDb)
        FSave = AssociaControlli(DirectionToDb, ChiediConferma)
        Me.IsEnabled = e


    End Function
    ''' <summary>
    ''' Binds only the article code. Example: editing an existing article with Direction toward the
    ''' database gives IsInsert False and a direction other than FromDb, so TxtCod is not written
    ''' back and the key stays unchanged. Loading, or saving a new article, binds it.
    ''' </summary>
    Public Sub AssociaControlliKey(ByVal Direction As [Global].GlobalIOMode)

        If Direction = [Global].GlobalIOMode.FromDb Or IsInsert = True Then
            'KEY ARTICOLO
                BindControl(Direction, KeyCod, Me.TxtCod, 18)
        End If


    End Sub

End Class
