' Code-behind for a WPF window that edits one warehouse article held in ClsObj and identified by
' KeyCod. Printing, duplicating, generating size/colour codes and printing work sheets all call
' FSave first, so they act on the stored record. Price, VAT and margin fields recompute one
' another through CalcolaMargineInt and GetIva, and size/colour selections refresh the quantity
' controls. Other actions open child windows: bill-of-materials grids, the price list, quotations
' and size/colour grids. The family combo refills the category combo while keeping the typed
' category.
Imports System.Windows

Imports GarroNor
Imports ClsB_BaseUC_Gruppi


Imports System.Windows.Input
Imports System.Windows.Controls


Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports IxleTro
Imports System.Drawing.Printing

Partial Public Class ArticleEditWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Saves first, using insert mode when the record is new, and prints the "Base" layout only if
    ''' the save succeeds; when the save fails the function returns its default False.
    ''' </summary>
    Public Function FPrint() As Boolean
        If Me.FSave(IsInsert) Then

            ClsObj.Print("Base")

            FPrint = True

        Else

        End If


    End Function

#Region " Gestione Validazioni,Salvataggio,Stampa su FORM "

    ''' <summary>
    ''' Rebuilds ClsObj from KeyCod before deleting so the delete runs against a fresh instance. A
    ''' positive return from Elimina means the delete was refused and its errors are shown. On
    ''' success the window either hides and detaches from its owner, when closing is disabled, or
    ''' closes through DialogResult.
    ''' </summary>
    Public Sub EliminaRecord()
        Me.AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Elimina)

        ClsObj = New Maga(KeyCod)

        Dim ElimOk As Integer
        ElimOk = ClsObj.Elimina(KeyCod, , , , UC_MenuBar.SaltaControlliValidazione)

        If ElimOk > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            If UC_MenuBar.DisableClose Then
                Me.Owner = Nothing
                Me.Hide()
            Else
                Me.DialogResult = True
            End If
        End If

    End Sub

#End Region

#Region " Gestione associazione backend/frontend "

    ''' <summary>
    ''' Both size and colour combos route to SettaQtaTaglieColori, so changing either one refreshes
    ''' the quantities for the new size/colour pair.
    ''' </summary>
    Private Sub ComboBoxTC_Colori_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTC_Colori.SelectionChanged
        SettaQtaTaglieColori()
    End Sub

    Private Sub ComboBoxTC_Taglie_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTC_Taglie.SelectionChanged
        SettaQtaTaglieColori()
    End Sub

    ''' <summary>
    ''' With no selection, reading SelectedItem.text throws; the empty Try/Catch blocks then leave
    ''' that key as an empty string, and the quantity controls still refresh for whichever key is
    ''' set.
    ''' </summary>
    Sub SettaQtaTaglieColori()
        Dim Taglia As String = ""
        Dim Colore As String = ""
        Try
            Taglia = Me.ComboBoxTC_Taglie.SelectedItem.text
        Catch ex As Exception

        End Try
        Try
            Colore = Me.ComboBoxTC_Colori.SelectedItem.text
        Catch ex As Exception

        End Try
        Me.UC_QtaGiacMin.SetControl("Giacenza Minima", , , Taglia, Colore)
        Me.UC_QtaDaCaricare.SetControl("Qta Da Caricare", , , Taglia, Colore)
    End Sub

    ''' <summary>
    ''' The new value V is ignored; the margin is always recomputed from both price boxes.
    ''' </summary>
    Sub PrAcqChanged(V As Double)
        CalcolaMargineInt()
    End Sub
    Sub PrVenChanged(V As Double)
        CalcolaMargineInt()
    End Sub

    ''' <summary>
    ''' Clears the margin first, so it stays blank when either price is zero or a conversion throws.
    ''' The selling price has VAT removed using GetIva before it is compared with the purchase
    ''' price. The weight-loss percentage is passed through to the margin calculation.
    ''' </summary>
    Sub CalcolaMargineInt()
        TxtMargine.Text = ""
        Try
            Dim PrVen As Double = Conv(Me.UC_PrezzoVendita.TxtImporto.Text, VariantType.Double)
            PrVen = Gea.ListiniIvati_ScorporaIva(PrVen, , , GetIva)
            Dim PrAcq As Double = (Conv(Me.UC_PrezzoAcquisto.TxtImporto.Text, VariantType.Double))

            If PrAcq = 0 Or PrVen = 0 Then Return

            Dim iva As Single = (GetIva)
            TxtMargine.Text = Conv(Gea.CalcolaMargine(PrAcq, PrVen, Conv(TextPercCaloPeso.Text, VariantType.Single)), VariantType.String)
        Catch ex As Exception
            Dim Descrizione As String = ""
        End Try
    End Sub

    ''' <summary>
    ''' An empty or zero VAT box falls back to the global ordinary rate. Any non-empty exemption
    ''' code forces zero VAT, overriding both the box and the fallback.
    ''' </summary>
    Function GetIva() As Single
        Dim iva As Single = (Conv(Me.TextPercIVA.Text, VariantType.Single))
        If iva = 0 Then iva = Gea.GetGBL_IVAORD

        If Conv(ClsB_Base.Form.GetComboBox_Value(Me.ComboEsenz), VariantType.String) <> "" Then
            iva = 0
        End If
        Return iva
    End Function

    ''' <summary>
    ''' Keeps the category text before the category list is rebuilt for the selected family, then
    ''' writes it back, so a family change does not wipe the category already entered.
    ''' </summary>
    Private Sub ComboFamiglia_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        Dim OldSelectedCat As String = Conv(ComboCategoria.Text, VariantType.String)
        Dim Cat As String = ""
        Try
            Cat = Conv(Me.ComboFamiglia.SelectedValue.text, VariantType.String)
        Catch ex As Exception

        End Try
        Gea.SetComboBox_Categoria(ComboCategoria, Cat)
        ComboCategoria.Text = OldSelectedCat
    End Sub
#End Region

#Region " Finestre Integrate "

    Private Sub LabelQtaCar_Click()
        VisuaTC(GEA_MagazCaricoScarico.QCar)
    End Sub

    Private Sub LabelQtaScar_Click()
        VisuaTC(GEA_MagazCaricoScarico.QScar)
    End Sub

    Private Sub LabelGiac_Click()
        VisuaTC(GEA_MagazCaricoScarico.Giacenza)
    End Sub

    ''' <summary>
    ''' Does nothing unless size/colour handling is enabled globally. With composite codes enabled,
    ''' a warning is shown but the grid still opens. The grid data is taken by TIPO from
    ''' GetGiacenza_TC, run from the day after the warehouse closing date to a fixed far-future
    ''' date. The total quantity and caption come from the label that was clicked.
    ''' </summary>
    Private Sub VisuaTC(ByVal TIPO As GEA_MagazCaricoScarico)
        If Gea.GBL_TAGLIECOLORI Then

            If Gea.GBL_TAGLIECOLORI_COD1044 Then Messaggio(Traduci("La gestione Taglie/Colori con Codice Articolo composto (10+4+4) non l'archiviazione per taglie/colori sull'articolo stesso." & vbCrLf & Traduci("Eventuali movimenti che riportano quantità sulla griglia possono essere stati generati da errate configurazioni precedenti.", , True), , True))

            Dim TC As String = ClsObj.GetGiacenza_TC(Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#)(TIPO)
            Dim Qta As Double = 0
            Dim Desc As String = ""
            Select Case TIPO
                Case GEA_MagazCaricoScarico.Giacenza
                    Qta = (Conv(LabelGiac.Text, VariantType.Double))
                    Desc = (Conv(LabelGiac.Text, VariantType.String))
                Case GEA_MagazCaricoScarico.QCar
                    Qta = (Conv(LabelQtaCar.Text, VariantType.Double))
                    Desc = (Conv(LabelQtaCar_D.Text, VariantType.String))
                Case GEA_MagazCaricoScarico.QScar
                    Qta = (Conv(LabelQtaScar.Text, VariantType.Double))
                    Desc = (Conv(LabelQtaScar_D.Text, VariantType.String))
            End Select

            Dim fTC As New Global.ClsB_BaseUC.GrigliaTC1
            fTC.SetTaglieColori(Qta, TC, Gea.GetLista_TaglieColori(ClsObj.TC_Taglie, "T"), Gea.GetLista_TaglieColori(ClsObj.TC_Colori, "C"), Desc)
            fTC.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Skips validation only for this save, then clears the flag again, so later saves validate as
    ''' usual. Generation runs only if the save succeeds, and the wait cursor stays on until it
    ''' finishes.
    ''' </summary>
    Private Sub BtnCod1044_Gen_Click()
        Dim Messaggio As String

        Messaggio = "Questa funzione genera i Codici articolo composto (10+4+4)" & vbCrLf
        Messaggio &= SOSTSTRINGA("L'operazione potrebbe durare alcuni minuti", "minuti", "secondi") & vbCrLf
        Messaggio &= vbCrLf & "Si vuole procedere ?"
        If GlobalF35.Wpf_MessageBox(Messaggio, "Generatore", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.No) = System.Windows.Forms.DialogResult.No Then
            Return
        End If

        UC_MenuBar.SaltaControlliValidazione = True
        Dim IsOk As Boolean = FSave(False)
        If IsOk Then
            Me.Cursor = Input.Cursors.Wait

            Dim gOrd As New Distinta_TC(KeyCod)
            If gOrd.SalvaArticoliPerTagliaColore1044 Then
                GlobalF35.Wpf_MessageBox("Operazione eseguita correttamente")
            Else
                GlobalF35.Wpf_MessageBox("Operazione fallita")
            End If
            Me.Cursor = Nothing

        End If
        UC_MenuBar.SaltaControlliValidazione = False
    End Sub

    ''' <summary>
    ''' The prompt text depends on whether composite (10+4+4) codes are enabled.
    ''' </summary>
    Private Sub BtnDistintaTC_Gen_Click()
        ' This generator needs QuaroBex.dll in the application folder.
        If Not ClsB_Base.IO.IOExist(ClsB_Base.Global.APPLICATION_PATH & "\QuaroBex.dll") Then
            GlobalF35.Wpf_MessageBox("Produzione Taglie e Colori non gestita")
            Return
        End If

        Dim Messaggio As String

        Messaggio = "Questa funzione :" & vbCrLf
        If Gea.GetGBL_TAGLIECOLORI_COD1044 Then
            Messaggio &= "- crea un Articolo per ogni combinazione Taglia/Colore (necessario per gestire il magazzino)" & vbCrLf
        Else
            Messaggio &= "- NON deve creare un articolo per ogni combinazione di Taglia e Colore perchè l'opzione 'Codice Articolo Composto (10+4+4)' non è stata attivata nelle Impostazioni" & vbCrLf
        End If
        Messaggio &= "- crea un modello di distinta base in base alle diverse taglie e colori del prodotto" & vbCrLf
        Messaggio &= vbCrLf & "Si vuole procedere ?"
        If GlobalF35.Wpf_MessageBox(Messaggio, "Generatore", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.No) = System.Windows.Forms.DialogResult.No Then
            Return
        End If

        ' With composite codes on, at least one of the size or colour lists must be filled in. The
        ' code must also fit the 10-character prefix: an 11-character code such as "ABCDEFGHIJK"
        ' is rejected before the generator opens.
        If Gea.GetGBL_TAGLIECOLORI_COD1044 Then
            If Conv(ComboBoxTC_Taglie.Text, VariantType.String) = "" And Conv(ComboBoxTC_Colori.Text, VariantType.String) = "" Then
                ClsB_Base.Global.Messaggio("Inserire la lista delle taglie e dei colori")
                Return
            End If
            If Len(TxtCod.Text) > 10 Then
                ClsB_Base.Global.Messaggio("Il generatore di articoli figli può essere utilizzato solo con codici non più lunghi di 10 caratteri")
                Return
            End If
        End If

        GarroNor.ALRINO.FormGestioneDistintaTC_Gen(TxtCod.Text)

    End Sub

    ''' <summary>
    ''' The input is split on ";" into variant, size index and colour index. The default ";1;1"
    ''' gives an empty variant, size 1 and colour 1. An empty answer cancels.
    ''' </summary>
    Sub OLD_DBTC_View_MA_DISTINTA_TC()
        Dim Mex As String = "Inserire [Variante];[Indice Taglia];[Indice Colore] da mostrare" & vbCrLf
        Mex &= vbCrLf
        Mex &= "la variante viene utilizzata solamente in produzioni particolari e nella maggior parte dei casi non deve essere indicata" & vbCrLf
        Mex &= "per Indice si intende il progressivo della Taglia o del Colore e non la descrizione" & vbCrLf
        Mex &= vbCrLf
        Mex &= "Il Valore proposto per impostazione predefinita è relativo alla Prima Taglia e al Primo Colore della griglia TC." & vbCrLf

        Dim Prom As String = Conv(GlobalF35.Wpf_InputBox(Mex, "Distinta Base", ";1;1"), VariantType.String)

        If Prom <> "" Then
            Me.Cursor = Input.Cursors.Wait

            Dim Variante As String = Conv(CampoMemoRigaColonna(Prom, 1, 1, ";"), VariantType.String)
            Dim iTaglia As Integer = Conv(CampoMemoRigaColonna(Prom, 1, 2, ";"), VariantType.Integer)
            Dim iColore As Integer = Conv(CampoMemoRigaColonna(Prom, 1, 3, ";"), VariantType.Integer)

            ' The window is created with the base grid name, and only its displayed title gets the
            ' article description and code appended.
            Dim Grid_DistintaBase As String = "Griglia Ubicazione Componenti"
            Dim SuperListViewWindow As New ClsB_BaseUC_Gruppi.ListViewWindow(Grid_DistintaBase)
            Grid_DistintaBase &= " " & Conv(ClsObj.Descri, VariantType.String) & " (cod." & Conv(ClsObj.Codice, VariantType.String) & ")"
            SuperListViewWindow.SetTitolo(Grid_DistintaBase)

            ClsObj.OLD_UCWPF_SLV_DistintaBase_TC(SuperListViewWindow.ListWiew1, Nothing, Variante, iTaglia, iColore)

            SuperListViewWindow.ShowDialog()
            Me.Cursor = Nothing

        End If

    End Sub


    ''' <summary>
    ''' Asks for the maximum explosion depth; zero or a negative answer cancels before any window is
    ''' built.
    ''' </summary>
    Sub DistintaBaseValorizzata(ByVal sender As Object, ByVal e As EventArgs)
        Dim Liv As Integer = Conv(GlobalF35.Wpf_InputBox("Livello Massimo di esplosione", "Distinta Base", "1"), VariantType.Integer)
        If Liv <= 0 Then Return

        Me.Cursor = Input.Cursors.Wait

        Dim Grid_DistintaBase As String = "Griglia Ubicazione Componenti"
        Dim SuperListViewWindow As New ClsB_BaseUC_Gruppi.ListViewWindow(Grid_DistintaBase)
        Grid_DistintaBase &= " " & Conv(ClsObj.Descri, VariantType.String) & " (cod." & Conv(ClsObj.Codice, VariantType.String) & ")"
        SuperListViewWindow.SetTitolo(Grid_DistintaBase)

        ClsObj.UCWPF_SLV_DistintaBaseValorizzata(SuperListViewWindow.ListWiew1, Nothing, Liv)

        SuperListViewWindow.ShowDialog()
        Me.Cursor = Nothing

    End Sub

    ''' <summary>
    ''' Same flow as DistintaBaseValorizzata, but passes an extra argument of 1 to the valued-BOM
    ''' loader to produce the location view.
    ''' </summary>
    Sub DistintaBase_Ubicazione(ByVal sender As Object, ByVal e As EventArgs)
        Dim Liv As Integer = Conv(GlobalF35.Wpf_InputBox("Livello Massimo di esplosione", "Distinta Base", "1"), VariantType.Integer)
        If Liv <= 0 Then Return

        Me.Cursor = Input.Cursors.Wait

        Dim Grid_DistintaBase As String = "Griglia Ubicazione Componenti"
        Dim SuperListViewWindow As New ClsB_BaseUC_Gruppi.ListViewWindow(Grid_DistintaBase)
        Grid_DistintaBase &= " " & Conv(ClsObj.Descri, VariantType.String) & " (cod." & Conv(ClsObj.Codice, VariantType.String) & ")"
        SuperListViewWindow.SetTitolo(Grid_DistintaBase)

        ClsObj.UCWPF_SLV_DistintaBaseValorizzata(SuperListViewWindow.ListWiew1, Nothing, Liv, 1)

        SuperListViewWindow.ShowDialog()
        Me.Cursor = Nothing

    End Sub

    ''' <summary>
    ''' Needs no depth prompt; it lists where this article is used as a component.
    ''' </summary>
    Sub DistintaBase_UsatoIn(ByVal sender As Object, ByVal e As EventArgs)
        Me.Cursor = Input.Cursors.Wait

        Dim Grid_DistintaBase As String = "Griglia Distinta Base"
        Dim SuperListViewWindow As New ClsB_BaseUC_Gruppi.ListViewWindow(Grid_DistintaBase)
        Grid_DistintaBase &= " " & Conv(ClsObj.Descri, VariantType.String) & " (cod." & Conv(ClsObj.Codice, VariantType.String) & ")"
        SuperListViewWindow.SetTitolo(Grid_DistintaBase)

        ClsObj.UCWPF_SLV_DistintaBaseUsatoIn(SuperListViewWindow.ListWiew1)

        SuperListViewWindow.ShowDialog()
        Me.Cursor = Nothing


    End Sub

    ''' <summary>
    ''' Shows the supplier purchase-price list that ClsObj builds as text.
    ''' </summary>
    Sub ListaPrAcquisto()
        Dim Mess As String = ClsObj.ListaFornitoriPrezziToString()
        Messaggio(Mess,, True, True)
    End Sub

    ''' <summary>
    ''' Reuses the margin box as the markup percentage. Both the purchase price and the markup must
    ''' be non-zero before the selling price is computed.
    ''' </summary>
    Private Sub BtnCalcolaPrVen_Click()
        If Conv(UC_PrezzoAcquisto.TxtImporto.Text, VariantType.Double) <= 0 Then
            Messaggio("Inserire il Prezzo di Acquisto")
            Return
        End If
        If Conv(TxtMargine.Text, VariantType.Double) = 0 Then
            Messaggio("Inserire la % di ricarico")
            Return
        End If
        Dim PrAcq As Double = Conv(UC_PrezzoAcquisto.TxtImporto.Text, VariantType.Double)
        Dim Magg As Single = Conv(TxtMargine.Text, VariantType.Single)
        Dim CaloPeso As Single = Conv(TextPercCaloPeso.Text, VariantType.Single)
        Dim Iva As Single = (GetIva)
        Dim PrVen As Double = Gea.CalcolaPrezzoDaMargine(PrAcq, Magg, CaloPeso,, , Iva)

        ' Writes the result into the gross price and resets all three discounts to zero, so the
        ' computed price is also the net selling price.
        UC_PrezzoVendita.TxtPrezzo.Text = Conv(PrVen, VariantType.String)
        UC_PrezzoVendita.TxtSc1.Text = "0"
        UC_PrezzoVendita.TxtSc2.Text = "0"
        UC_PrezzoVendita.TxtSc3.Text = "0"

        ' The summary lists the purchase price, the markup and the computed price. The weight-loss
        ' line appears only when that percentage is non-zero.
        Dim Mess As String = ""

        Mess &= "Pr.Acquisto Forn.abituale :" & ConvNSFormat(PrAcq, Gea.GetGBL_DECIMALI_PREZZI) & " " & Gea.GetGBL_EURO & vbCrLf
        Mess &= "Percentuale di ricarico   :" & ConvNSFormat(Magg, 2) & " %" & vbCrLf
        If CaloPeso <> 0 Then Mess &= "Percentuale di calo peso  :" & ConvNSFormat(CaloPeso, 2) & " %" & vbCrLf
        Mess &= "Pr.Vendita Calcolato (L1) :" & ConvNSFormat(PrVen, Gea.GetGBL_DECIMALI_PREZZI) & " " & Gea.GetGBL_EURO & vbCrLf

        Messaggio(Mess,, True, True)
    End Sub

#End Region

    ''' <summary>
    ''' Cancels when the answer is empty or equals the current code, and refuses when that code
    ''' already exists.
    ''' </summary>
    Sub DuplicaArticolo()
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "Elaborazione in corso")

        Dim NuovoCodice As String = TxtCod.Text
        NuovoCodice = GlobalF35.Wpf_InputBox("Inserire il codice del nuovo prodotto", "Duplica articolo", NuovoCodice)
        If NuovoCodice <> "" And NuovoCodice <> TxtCod.Text Then
            Dim Cls As New MagaRead(NuovoCodice)
            If Cls.Exist Then
                Dim M As String = ""
                M &= Traduci("Attenzione !!") & " " & _
                        Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(NuovoCodice, VariantType.String) & vbCrLf
                M &= Traduci("Duplicazione impossibile !")
                Messaggio(M)
                LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
                Return
            End If

            ' The current article is saved before copying, so the copy holds the edits on screen.
            ' KeyCod then switches to the new code and the controls reload, so the window goes on
            ' editing the duplicate.
            If Me.FSave(False) Then
                KeyCod = ClsObj.DuplicaArticolo(NuovoCodice)
                Me.CaricaControlli()
            End If
        End If

        LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
    End Sub

    ''' <summary>
    ''' Opens the price list and quotation windows with this article fixed as both the filter text
    ''' and the forced article code.
    ''' </summary>
    Sub GestioneListino(ByVal sender As Object, ByVal e As EventArgs)
        Dim FMagaListino As New PriceListWindow2()
        FMagaListino.LinkTableDaArt.TxtCod.Text = KeyCod
        FMagaListino.ForceCodArt = KeyCod
        FMagaListino.ShowDialog()
    End Sub

    Sub GestioneQuotazioni(ByVal sender As Object, ByVal e As EventArgs)
        Dim FMagaQuot As New QuotazioniListWindow()
        FMagaQuot.LinkTableArt.TxtCod.Text = KeyCod
        FMagaQuot.ForceCodArt = KeyCod
        FMagaQuot.ShowDialog()
    End Sub

    ''' <summary>
    ''' Each work-sheet entry point maps to a type code passed to StampaSchedaLav: "AL", "L", "A" or
    ''' "I".
    ''' </summary>
    Sub StampaSchedaLavorazioneAssemblaggio(ByVal sender As Object, ByVal e As EventArgs)
        StampaSchedaLav("AL")
    End Sub
    Sub StampaSchedaLavorazione(ByVal sender As Object, ByVal e As EventArgs)
        StampaSchedaLav("L")
    End Sub
    Sub StampaSchedaAssemblaggio(ByVal sender As Object, ByVal e As EventArgs)
        StampaSchedaLav("A")
    End Sub
    Sub StampaSchedaConImmagine(ByVal sender As Object, ByVal e As EventArgs)
        StampaSchedaLav("I")
    End Sub
    ''' <summary>
    ''' Prints only after a successful save. The key is built as a "code;" row in a one-item
    ''' Collection, which is 1-based, so FiltroKey(1) reads the row back. Column 1 of that row gives
    ''' the code that loads the Maga instance used for printing.
    ''' </summary>
    Sub StampaSchedaLav(Tipo As String)
        If Me.FSave(IsInsert) Then
            Dim PrimaRiga As String = ""

            PrimaRiga &= Conv(ClsObj.Codice, VariantType.String) & ";"

            Dim FiltroKey As New Collection
            ClearCollection(FiltroKey)
            FiltroKey.Add(PrimaRiga)
            PrimaRiga = FiltroKey(1)

            Dim Cod As String = Conv(CampoMemoRigaColonna(PrimaRiga, 1, 1, ";"), VariantType.String)

            Dim Maga As New Maga(Cod, True, True)
            Maga.StampaSchedeLavorazione(Tipo, FiltroKey)
        End If

    End Sub

End Class
