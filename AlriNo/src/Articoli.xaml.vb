' Loads one article record into the edit window's controls and writes the edited values back, with
' the GlobalIOMode argument choosing the direction. A load rebuilds ClsObj from KeyCod and
' remembers how many bill-of-materials and work-cycle rows it had. A later save compares those
' counts to decide whether the row lists must be rewritten, so a load has to come before a save.
' Both directions share one long run of BindControl calls, each pairing a ClsObj property with a
' control. Load-only steps fill the stock labels and lock panels; save-only steps ask the user to
' confirm, call Salva and clear the initial-quantity input.
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports LormeTo
Imports LormeTo.Gea
Imports ClsB_BaseUC.BaseUC
Imports GarroNor.GeaForm
Imports IxleTro.Office
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media


Partial Public Class ArticleEditWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Returns True when the transfer completes and False when the user declines, an insert hits an
    ''' existing code, or Salva reports errors. ChiediConferma only matters on save: passing False
    ''' skips both the duplicate-code check and the Yes/No prompt.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        Dim TestoMessaggio As String
        ' SALVARE becomes the third argument of the Maga constructor; it starts True and turns
        ' False when the stored record has CALCOLAPREZZOV_DAVALORE set.
        Dim SALVARE As Boolean

        ' The wait cursor set here is reset to Nothing on every return path below, including the
        ' early False returns.
        Me.Cursor = Cursors.Wait

        ' Blocco INIZIALE
        If Direction = GlobalIOMode.toControl Then

            SALVARE = True
            ' A separate MagaRead of the same code is opened only to inspect its
            ' CALCOLAPREZZOV_DAVALORE flag before the full object is built.
            Dim objCheckMagaX As New MagaRead(KeyCod, "*", 0)
            If objCheckMagaX.CALCOLAPREZZOV_DAVALORE Then
                SALVARE = False
            End If
            ' ClsObj is replaced on every load, so changes left on the previous instance are
            ' dropped; the two list-view controls are passed in together with the key.
            ClsObj = New Maga(KeyCod, True, SALVARE, Nothing, Nothing, Nothing, "", UC_ListWiewDistintaBase, UC_ListWiewCicli)

            'Serve per sapere se DistintaBasi o CicliLavorazione sono cambiati in fase di salvataggio
            AssociaControlli_Read_DistintaBases = ClsObj.DistintaBases.Count
            ' Both counts are captured right after the load and compared on save; for example, 3
            ' components at load and 4 at save forces the row lists to be rewritten.
            AssociaControlli_Read_CicliLavoraziones = ClsObj.CicliLavoraziones.Count

            ' With no usual supplier, a purchase price equal to the sale price is cleared in the
            ' object before binding; for example, both at 12.50 leaves purchase 0 and sale 12.50
            ' on the form.
            If Conv(ClsObj.Forn, VariantType.String, "") = "" Then
                If ClsObj.PrezzoAcquisto.Prezzo = ClsObj.PrezzoVendita.Prezzo Then
                    ClsObj.PrezzoAcquisto.Prezzo = 0
                End If
            End If

            ' Fine Blocco INIZIALE
        End If


        ' The confirmation block runs only on save with ChiediConferma True, and the prompt
        ' defaults to the plain save question.
        If (Direction = GlobalIOMode.fromControl And ChiediConferma = True) Then
            ' Dati sul controllo da salvare ( In Editing )  
            TestoMessaggio = Traduci("Si vuole salvare la registrazione ?", 98, True, True, False)

            ' Nuova Reg.
            If IsInsert Then
                ' For a new record the code is looked up again; if it already exists, the insert
                ' is refused without asking, so in this path a duplicate code does not reach
                ' Salva.
                Dim ReadRecord As New MagaRead(KeyCod, "*", 0)
                If ReadRecord.Exist Then
                    TestoMessaggio = ""
                    ' The refusal text names the conflicting code and is built from translated
                    ' pieces joined with spaces and a line break.
                    TestoMessaggio &= Traduci("Attenzione !!", 98, True, True, False) & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave", 98, True, True, False) & " : " & Conv(KeyCod, VariantType.String, "") & vbCrLf
                    TestoMessaggio &= Traduci("Inserimento impossibile !", 98, True, True, False)
                    Messaggio(TestoMessaggio, "", True, False, False)
                    ' The cursor is reset before each early return because the common reset near
                    ' the end is not reached on these paths.
                    Me.Cursor = Nothing
                    Return False
                End If
            End If

            ' Any answer other than Yes aborts with False and leaves ClsObj untouched, since no
            ' BindControl call has run yet in this call.
            If Not Wpf_MessageBox(TestoMessaggio, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, 256, False, False) = Forms.DialogResult.Yes Then
                Me.Cursor = Nothing
                Return False
            End If

        End If

        ' The code tooltip is assigned on every call, whichever the direction.
        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbCrLf & _
                         "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice" & vbCrLf & _
                         "Se non inserito verrà assegnato un progressivo"

        ' Each BindControl call is written once for both directions and receives Direction as its
        ' first argument. The numeric argument varies per field: 50 for descriptions, 1500 for
        ' long texts, and 0 for checkboxes, notes and numbers. The last argument is either an MA_
        ' field code or an explanatory text.
        BindControl(Direction, ClsObj.Descri, txtDescri, 50, "", "MA_DESCRI")
        BindControl(Direction, ClsObj.DesAgg, TxtDesAgg, 1500, "", "MA_DESAGG")

        BindControl(Direction, ClsObj.CodBar, TxtCodBar, 18, "", "MA_CODBAR")
        BindControl(Direction, ClsObj.LISTA_EANAlt, TxtLISTA_EAN_ALT, 1500, "", "MA_LISTA_EAN_ALT")
        BindControl(Direction, ClsObj.LISTA_CodiciSostituzione, TxtLISTA_COD_SOST, 1500, "", "MA_LISTA_COD_ALT")
        BindControl(Direction, ClsObj.NOTE, TxtNote, 0, "", "MA_NOTE")
        BindControl(Direction, ClsObj.NOTEETICH, TxtNoteEtich, 0, "", "MA_NOTEETICH")
        ' The short-description length comes from the global GBL_NCHRDESCRBREVE setting rather
        ' than a fixed number.
        BindControl(Direction, ClsObj.DescrBreve, TxtDescrBreve, CInt(GBL_NCHRDESCRBREVE), "", "MA_DESCRBREVE")
        BindControl(Direction, ClsObj.Ubicazione, TxtUbicazione, 50, "", "MA_UBICAZIONE")

        BindControl(Direction, ClsObj.DESAGGINDOC, ChkDesAggInDoc, 0, "", "MA_DESAGGINDOC")
        BindControl(Direction, ClsObj.NonAttivo, ChkNonAttivo, 0, "", "MA_NONATTIVO")
        BindControl(Direction, ClsObj.NoMovMag, ChkNoMovMag, 0, "", "MA_NOMOVMAG")

        BindControl(Direction, ClsObj.RIGHEACORPO, CheckRIGHEACORPO, 0, "", "MA_RIGHEACORPO")

        BindControl(Direction, ClsObj.TipoArt, ComboTipoArt, 15, "", "MA_TIPO")
        BindControl(Direction, ClsObj.Famiglia, ComboFamiglia, 18, "", "MA_FAMIGLIA")
        BindControl(Direction, ClsObj.Categ, ComboCategoria, 18, "", "MA_CATEG")
        BindControl(Direction, ClsObj.UnMis1, ComboBoxUnMis, 3, "", "MA_UNMIS1")
        BindControl(Direction, ClsObj.UnMis2, ComboBoxUnMis2, 3, "", "MA_UNMIS2")
        BindControl(Direction, ClsObj.CoeffConv, TextCoeffConv, 0, "", "MA_COEFFCONV")
        BindControl(Direction, ClsObj.CodRFID, TxtCodRFID, 20, "", "MA_CODRFID")
        ' Quantity and price user controls are bound through an inner property, with the "UC"
        ' marker and an empty last argument, and get their tooltip set separately right after.
        BindControl(Direction, ClsObj.GIACMIN, UC_QtaGiacMin.Quantita, 0, "UC", "")
        UC_QtaGiacMin.ToolTip = "Giacenza Minima che deve essere sempre presente a magazzino"

        BindControl(Direction, ClsObj.QTAMIN_ACQUISTO, TextQtaMinAcq, 0, "", "MA_LOTTOMIN")
        BindControl(Direction, ClsObj.QTAMIN_FATTURABILE, TextQtaMinVend, 0, "", "MA_QTAMIN_FATTURABILE")
        BindControl(Direction, ClsObj.PESOUNIT, TextPesoUnit, 0, "", "MA_PESOUNIT")
        ' Here and on some later fields the last argument is a full explanatory text rather than a
        ' field code.
        BindControl(Direction, ClsObj.QtaUMXConfez, TextQtaUMXConfez, 0, "", "Quantità per confezione espressa per Unità di Misura Principale" & vbCrLf & _
                    "Può essere espressa in pezzi, Kg, Metri, ecc." & vbCrLf & _
                    "Non utilizzata per il calcolo del Packaging.")

        BindControl(Direction, ClsObj.GG_EVASIONE, TxtGGEvasione, 0, "", "Giorni necessari all'evasione di un ordine cliente")
        BindControl(Direction, ClsObj.GG_APPROVVIGIONAMENTO, TxtGGApprovvigionamento, 0, "", "Giorni necessari all'approvvigionamento del prodotto")
        BindControl(Direction, ClsObj.GG_PRODUZIONE, TxtGGProduzione, 0, "", "MA_GG_PRODUZIONE")
        BindControl(Direction, ClsObj.GG_SCAD, TxtGGScad, 0, "", "MA_GG_SCAD")

        BindControl(Direction, ClsObj.PezziXCartone, TextPezziXCartone, 0, "", "MA_PEZZIXCARTONE")
        BindControl(Direction, ClsObj.CartoniXStrato, TextCartoniXStrato, 0, "", "MA_CARTONIXSTRATO")
        BindControl(Direction, ClsObj.StratiXPallet, TextStratiXPallet, 0, "", "MA_STRATOXPALLET")

        BindControl(Direction, ClsObj.Lunghezza, TextLunghezza, 0, "", "MA_LUNGHEZZA")
        BindControl(Direction, ClsObj.Larghezza, TextLarghezza, 0, "", "MA_LARGHEZZA")
        BindControl(Direction, ClsObj.Altezza, TextAltezza, 0, "", "MA_ALTEZZA")
        BindControl(Direction, ClsObj.Diametro, TextDiametro, 0, "", "MA_DIAMETRO")
        BindControl(Direction, ClsObj.PesoSpecifico, TextPesoSpecifico, 0, "", "MA_PESOSPECIFICO")
        BindControl(Direction, ClsObj.Tara, TextTara, 0, "", "MA_TARA")
        BindControl(Direction, ClsObj.PercCaloPeso, TextPercCaloPeso, 0, "", "MA_PERCCALOPESO")

        BindControl(Direction, ClsObj.IVA, TextPercIVA, 0, "", "MA_IVA")

        BindControl(Direction, ClsObj.Esenz, ComboEsenz, 3, "", "MA_ESENZ")

        BindControl(Direction, ClsObj.Forn, LinkTableForn, 5, "", "MA_FORN")


        BindControl(Direction, ClsObj.Costo, TextCosto, 0, "", "MA_COSTO")

        BindControl(Direction, ClsObj.Reparto, ComboReparto, 3, "", "MA_CODREPARTO")

        BindControl(Direction, ClsObj.FPA_CodiceTipo, TextFPA_CodiceTipo, 35, "", "Codice Tipo da riportare sul tracciato della fattura elettronica")
        BindControl(Direction, ClsObj.FPA_CodiceValore, TextFPA_CodiceValore, 35, "", "Codice Valore da riportare sul tracciato della fattura elettronica")

        BindControl(Direction, ClsObj.BILANCIA, ComboBilancia, 3, "", "MA_GD_CODBILANCIA")
        BindControl(Direction, ClsObj.TASTO_BILANCIA, TextTastoBilancia, 3, "", "MA_GD_CODTASTO_BILANCIA")
        BindControl(Direction, ClsObj.TipoImballo, ComboImballo, 20, "", "MA_TIPOIMBALLO")

        BindControl(Direction, ClsObj.ImportoConaiCobat, TxtImportoConaiCobat, 0, "", "MA_IMPCOBAT")

        BindControl(Direction, ClsObj.ContrVen, LinkTableContrVen, 9, "", "MA_CONTRVEN")
        BindControl(Direction, ClsObj.ContrAcq, LinkTableContrAcq, 9, "", "MA_CONTRACQ")
        BindControl(Direction, ClsObj.ContrLav, LinkTableContrLav, 9, "", "MA_CONTRLAV")

        BindControl(Direction, ClsObj.MULTIMEDIA1, SuperTextMultimedia1, 90, "", "MA_MULTIMEDIA1")
        BindControl(Direction, ClsObj.MULTIMEDIA2, SuperTextMultimedia2, 90, "", "MA_MULTIMEDIA2")
        BindControl(Direction, ClsObj.MULTIMEDIA3, SuperTextMultimedia3, 90, "", "MA_MULTIMEDIA3")


        ' One translated text is shared by all eight foreign-language description fields.
        Dim ToolTip As String = Traduci("Descrizione e Descrizione Aggiuntiva che saranno riportati sui documenti emessi con lingua diversa dall'italiano", 98, True, True, False)
        BindControl(Direction, ClsObj.DescriGB, TextDescriGB, 50, "", ToolTip)
        BindControl(Direction, ClsObj.DesAggGB, TextDesAggGB, 1500, "", ToolTip)
        BindControl(Direction, ClsObj.DescriD, TextDescriD, 50, "", ToolTip)
        BindControl(Direction, ClsObj.DesAggD, TextDesAggD, 1500, "", ToolTip)
        BindControl(Direction, ClsObj.DescriF, TextDescriF, 50, "", ToolTip)
        BindControl(Direction, ClsObj.DesAggF, TextDesAggF, 1500, "", ToolTip)
        BindControl(Direction, ClsObj.DescriE, TextDescriE, 50, "", ToolTip)
        BindControl(Direction, ClsObj.DesAggE, TextDesAggE, 1500, "", ToolTip)


        BindControl(Direction, ClsObj.PrezzoVendita, UC_PrezzoVendita.Prezzo, 0, "UC", "")
        UC_PrezzoVendita.ToolTip = Traduci("Prezzo e sconti di vendita applicati al listino comune n.1", 98, True, True, False)
        BindControl(Direction, ClsObj.PrezzoAcquisto, UC_PrezzoAcquisto.Prezzo, 0, "UC", "")
        UC_PrezzoAcquisto.ToolTip = Traduci("Prezzo e sconti di acquisto applicati dal fornitore abituale", 98, True, True, False)

        BindControl(Direction, ClsObj.CALCOLAVALORE_DAQUOTAZIONE, CheckCALCOLAVALORE_DAQUOTAZIONE, 0, "", "MA_CALCOLAVALORE_DAQUOTAZIONE")

        BindControl(Direction, ClsObj.CALCOLAPREZZOV_DAVALORE, CheckCALCOLAPREZZOV_DAVALORE, 0, "", "MA_CALCOLAPREZZOV_DAVALORE")
        ' The panel state follows the checkbox after binding, so on load it reflects the stored
        ' flag and on save it reflects what the user left checked.
        If CheckCALCOLAPREZZOV_DAVALORE.IsChecked = False Then
            Pannelli_CALCOLAPREZZOV_DAVALORE(False)
        Else
            Pannelli_CALCOLAPREZZOV_DAVALORE(True)
        End If
        BindControl(Direction, ClsObj.CALCOLAPREZZOV_DAVAL_RICARICO_PERC, TextCALCOLAPREZZOV_DAVAL_RICARICO_PERC, 0, "", "MA_CALCOLAPREZZOV_DAVAL_RICARICO_PERC")
        BindControl(Direction, ClsObj.CALCOLAPREZZOV_DAVAL_RICARICO_IMPORTO, TextCALCOLAPREZZOV_DAVAL_RICARICO_IMPORTO, 0, "", "MA_CALCOLAPREZZOV_DAVAL_RICARICO_IMPORTO")


        BindControl(Direction, ClsObj.PercRifatturazione, TxtPercRifatturazione, 0, "", "% Provvigionale su fatture emesse spettante dal Fornitore Abituale" & vbCrLf & _
                    "Serve per rifatturare le proprie commisioni al fornitore," & vbCrLf & _
                    "qualora venga rivenduto un servizio/bene allo stesso importo del costo")


        ' Gruppi
        BindControl(Direction, ClsObj.PPROD_DALRIVIK, ComboPPROD_DALRIVIK, 5, "", "MA_PPROD_DALRIVIK")
        BindControl(Direction, ClsObj.PPROD_Terzista, LinkTablePPROD_TERZISTA, 5, "", "MA_PPROD_TERZISTA")
        BindControl(Direction, ClsObj.PPROD_ESPLODERE, ChkPPROD_ESPLODERE, 0, "", "MA_PPROD_ESPLODERE")

        ' Cicli
        BindControl(Direction, ClsObj.Cicli_Deriv_Cod, LinkTableDeriv_Cod, 18, "", "MA_DERIV_COD")
        BindControl(Direction, ClsObj.Cicli_Deriv_Var, ComboDeriv_Variante, 4, "", "MA_DERIV_VAR")
        BindControl(Direction, ClsObj.Cicli_Deriv_Qta, TxtDeriv_Qta, 0, "", "MA_DERIV_QTA")
        BindControl(Direction, ClsObj.QtaDaCaricare, UC_QtaDaCaricare.Quantita, 0, "UC", "")
        ' The tooltip warns that the initial quantity applies only when the article card is
        ' inserted; the load block below also hides this control when stock is not zero.
        UC_QtaDaCaricare.ToolTip = Traduci("Attenzione !!", 98, True, True, False) & " " & Traduci("La quantità caricata può essere inserita solo al momento dell'inserimento della scheda articolo", 98, True, True, False) & vbCrLf & _
                                    "E' una scorciatoia che permette di inserire in un unico punto sia la scheda che la giacenza iniziale"

        'TAGLIECOLORI
        BindControl(Direction, ClsObj.TC_Anno, TxtTC_Anno, 0, "", "MA_TC_ANNO")

        BindControl(Direction, ClsObj.TC_Stagione, ComboBoxTC_Stagione, 20, "", "MA_TC_STAGIONE")
        BindControl(Direction, ClsObj.TC_Linea, ComboBoxTC_Linea, 20, "", "MA_TC_LINEA")
        BindControl(Direction, ClsObj.TC_Taglie, ComboBoxTC_Taglie, 20, "", "MA_TC_TAGLIE")
        BindControl(Direction, ClsObj.TC_Colori, ComboBoxTC_Colori, 20, "", "MA_TC_COLORI")
        BindControl(Direction, ClsObj.TC_Composiz, TxtTC_Composiz, 1500, "", "MA_TC_COMPOSIZ")
        BindControl(Direction, ClsObj.TC_Materiale, TxtTC_Materiale, 1500, "", "MA_TC_MATERIALE")

        ' Campi Jolly
        BindControl(Direction, ClsObj.Jolly.J1, TxtANJolly1, 50, "", "MA_JOLLY1")
        BindControl(Direction, ClsObj.Jolly.J2, TxtANJolly2, 50, "", "MA_JOLLY2")
        BindControl(Direction, ClsObj.Jolly.J3, TxtANJolly3, 50, "", "MA_JOLLY3")
        BindControl(Direction, ClsObj.Jolly.J4, TxtANJolly4, 50, "", "MA_JOLLY4")
        BindControl(Direction, ClsObj.Jolly.J5, TxtANJolly5, 50, "", "MA_JOLLY5")
        BindControl(Direction, ClsObj.Jolly.J6, TxtANJolly6, 50, "", "MA_JOLLY6")
        BindControl(Direction, ClsObj.Jolly.J7, TxtANJolly7, 50, "", "MA_JOLLY7")
        BindControl(Direction, ClsObj.Jolly.J8, TxtANJolly8, 50, "", "MA_JOLLY8")
        BindControl(Direction, ClsObj.Jolly.J9, TxtANJolly9, 50, "", "MA_JOLLY9")
        BindControl(Direction, ClsObj.Jolly.J10, TxtANJolly10, 50, "", "MA_JOLLY10")

        BindControl(Direction, ClsObj.ListinoNonModif, ChkListinoNonModif, 0, "", "MA_GD_LISTINOVENDITA_NONMODIF")

        BindControl(Direction, ClsObj.GRMERCEOLOGICO, ComboGrMerceologico, 5, "", "MA_GD_CODGRMERCEOLOGICO")

        'GDO
        If GBL_GRANDE_DISTRIBUZIONE Then
            ' These three fields are bound only when GBL_GRANDE_DISTRIBUZIONE is on; with it off
            ' they are neither shown nor read back, so the object keeps the values it was loaded
            ' with.
            BindControl(Direction, ClsObj.GD_CODDIPARTIMENTO, ComboDipartimento, 5, "", "")
            BindControl(Direction, ClsObj.GD_CODSUBDIPARTIMENTO, ComboSubDipartimento, 5, "", "")
            BindControl(Direction, ClsObj.GD_LISTA_ASSORTIMENTI, TxtListaAssortimenti, 0, "", "")
        End If

        BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod, 0, "", "")

        If Direction = GlobalIOMode.toControl Then

            ' Label giacenze
            Try
                Dim ElencaGiacenze As Single()
                ' Stock is computed from the day after GBL_DATACH_MAGAZ up to the last day of 2100
                ' with the "*" filter; index 0 is shown as stock, 1 as loaded quantity and 2 as
                ' unloaded quantity.
                ElencaGiacenze = ClsObj.GetGiacenza(GBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, "*", "")
                BindControl(Direction, ElencaGiacenze(0), LabelGiac, 0, "", "")
                BindControl(Direction, ElencaGiacenze(1), LabelQtaCar, 0, "", "")
                BindControl(Direction, ElencaGiacenze(2), LabelQtaScar, 0, "", "")

                LabelGiac.Foreground = Brushes.Green
                ' Negative stock turns the label red and anything else stays green; for example,
                ' -2 shows red and 0 shows green.
                If ElencaGiacenze(0) < 0 Then
                    LabelGiac.Foreground = Brushes.Red
                End If

                ' Se c'è una giacenza non sono ammessi riporti di ingresso
                If Not ElencaGiacenze(0) = 0 Then UC_QtaDaCaricare.Visibility = Windows.Visibility.Hidden

                LabelQtaCar.Foreground = Brushes.Blue
                LabelQtaScar.Foreground = Brushes.Blue

                ' Totali Pannello TAGLIECOLORI
                SettaQtaTaglieColori()
                ' The sizes-and-colours panel is enabled first and disabled only when
                ' GBL_TAGLIECOLORI_COD1044 is on and the key is longer than 10 characters; an
                ' 11-character code locks it, a 10-character one does not.
                PanelTC.IsEnabled = True
                If GBL_TAGLIECOLORI_COD1044 Then
                    ' Modificare le taglie e colori DEVE essere impedito per tutti gli articoli che sono stati movimentati o caricati:
                    If Len(KeyCod) > 10 Then
                        PanelTC.IsEnabled = False
                    End If
                End If


            Catch ex As Exception
                ' Any failure in the stock block is shown to the user and swallowed, so the form
                ' still finishes loading and the method still returns True.
                Messaggio(Traduci("Attenzione !!", 98, True, True, False) & " " & ex.Message, "", True, False, False)
            End Try
        End If

        ' Fasi ripresa comuni con "associaControlliTutto"
        If Direction = GlobalIOMode.fromControl Then

            ' Dati sul controllo da salvare ( In Editing )  

            Dim LoadListView_RowManagement_Accesso_Avvenuto As Boolean = ClsObj.LoadListView_RowManagement_Accesso_Avvenuto
            ' The row-rewrite flag starts from the object's own flag and is forced True when
            ' either row count differs from the load snapshot or when
            ' GBL_DB_RISCRIVISEMPRERIGHEDOC is on.
            If Not (AssociaControlli_Read_DistintaBases = ClsObj.DistintaBases.Count) Then
                LoadListView_RowManagement_Accesso_Avvenuto = True
            End If
            If Not (AssociaControlli_Read_CicliLavoraziones = ClsObj.CicliLavoraziones.Count) Then
                LoadListView_RowManagement_Accesso_Avvenuto = True
            End If
            If GBL_DB_RISCRIVISEMPRERIGHEDOC Then LoadListView_RowManagement_Accesso_Avvenuto = True

            ' Salva receives the validation-skip choice from the menu bar and the code typed in
            ' TxtCod; a result above 0 stops with False, while 0 or less continues.
            Dim myer As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""), LoadListView_RowManagement_Accesso_Avvenuto, True)
            If myer > 0 Then
                Me.Cursor = Nothing
                Return False
            End If

            ' The initial quantity is reset after a successful save, so the same quantity is not
            ' applied again if this window saves a second time.
            UC_QtaDaCaricare.QuantityInput.Text = "0"

        End If

        ' Reached in both directions once everything succeeded; the menu bar is then pointed at
        ' the current ClsObj.
        Me.Cursor = Nothing

        ' Localizzo il LINK al TABELLONE
        UC_MenuBar.SetClsLink(ClsObj)

        ' True means the transfer finished and, on save, that Salva reported no errors.
        Return True

    End Function


End Class
