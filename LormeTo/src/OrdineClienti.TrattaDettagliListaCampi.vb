' Describes the fields of a customer-order detail row and passes each one, with its value, default
' and label text, to TrattaDettagliCampi in the mode given by TIPO. TrattaDettagliListaCampi first
' makes sure there is a row object, creating a default one for the current details table when none
' is passed. It then works out the row's type name and only handles OrdiniCliente_Riga. Some steps
' run only in certain modes: Create, ID/ChiaveForzata, SelectAll, Update/DefValues and Convert.
' The class members CurrentTableDatails, Blob, ListFields_Details and CurrentWPF_ListView are
' shared across calls, so the order of the field calls matters, above all around DO_BLOB.
Imports System.Text
Imports ClsB_Base
Imports ClsB_Base.DBClass
Imports ClsB_Base.Convalida


Partial Public Class OrdineClienti
    Inherits Documenti

#Region "METODI VARI"

    ''' <summary>
    ''' TIPO selects the mode that each TrattaDettagliCampi call runs in. CurrentObject is ByRef, so
    ''' a row created or changed here goes back to the caller. ValueType lets the caller name the
    ''' row type instead of having it read from the object.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")

        ' When no type name is given, it is taken from the object, and an object is created first
        ' if none was passed.
        If ValueType = "" Then
            ' A Nothing object is replaced only when CurrentTableDatails is Table_Details_Righe.
            ' For any other table ErroreGestito is called and CurrentObject stays Nothing, so
            ' ValueType stays empty and the Select below falls into Case Else.
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Righe
                        Dim obj As New OrdiniCliente_Riga
                        ' SetDefault runs before the object is handed back, so the caller receives
                        ' a row that already holds its default values.
                        obj.SetDefault()
                        CurrentObject = obj
                    Case Else
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" & Conv(CurrentTableDatails, VariantType.String) & ")", Nothing)
                End Select
            End If
            If Not CurrentObject Is Nothing Then
                ' GetType.ToString gives the namespace-qualified name, which is why the prefix is
                ' stripped below.
                ValueType = CurrentObject.GetType.ToString
            End If
        End If

        ' Only the text after the first dot is compared, so "LormeTo.OrdiniCliente_Riga" becomes
        ' "OrdiniCliente_Riga". A name with further dots keeps the rest of its prefix and falls
        ' into Case Else, where nothing is done.
        Dim I As Integer = InStr(ValueType, ".")
        Dim [Type] As String = ValueType
        ' InStr is 1-based and returns 0 when there is no dot, so a bare name such as
        ' "OrdiniCliente_Riga" is compared unchanged.
        If I > 0 Then
            [Type] = Mid(ValueType, I + 1)
        End If

        Select Case [Type]
            Case "OrdiniCliente_Riga"
                ' When ValueType is passed explicitly, CurrentObject must really be an
                ' OrdiniCliente_Riga, or CType throws. If it is Nothing, obj is Nothing and the
                ' first obj.Prodotto access fails.
                Dim obj As OrdiniCliente_Riga = CType(CurrentObject, OrdiniCliente_Riga)
                ' Setting the table here means a later call that passes no object will create a
                ' row of this same type.
                CurrentTableDatails = Table_Details_Righe
                ' In Create mode DO_NUMERO is passed with the label "?". In ID and ChiaveForzata
                ' modes it is passed again below with the label "#ID".
                If TIPO = TipoTrattaCampi.Create Then
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DO_NUMERO", Nothing, Nothing, 10, "?")
                End If
                Select Case TIPO
                    ' The header fields come from obj.DatiTestata and are tagged with "OR_TESTATA"
                    ' and a final True. They are passed only in the ID and ChiaveForzata modes, so
                    ' no other mode touches them.
                    Case TipoTrattaCampi.ID, TipoTrattaCampi.ChiaveForzata
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DO_NUMERO", Nothing, Nothing, 10, "#ID")
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TO_NUMERO_ES", obj.DatiTestata.NumDoc, 0, 7, "Numero Ordine", "OR_TESTATA", , True)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TO_DATAORD", obj.DatiTestata.DataDoc, Now.Date, 10, "Data Ordine", "OR_TESTATA", , True)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TO_CLISPED", obj.DatiTestata.CliSped, "", 5, "Cod.Dest.Merce", "OR_TESTATA", , True)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TO_RAGSOC", obj.DatiTestata.CliSped_Desc, "", 15, "Destinazione Merce", "OR_TESTATA", , True)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TO_VSRIF", obj.DatiTestata.VsRif, "", 50, "Vs.Rif", "OR_TESTATA", , True)
                End Select
                ' DO_ART and DO_DESCRART share the same explanatory text. Only the first line of
                ' each label differs.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_ART", obj.Prodotto.Art, "", 18, "Codice Articolo" & vbNewLine & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbNewLine & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbNewLine & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_DESCRART", obj.Prodotto.DescrArt, "", 50, "Articolo" & vbNewLine & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbNewLine & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbNewLine & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_VAR", obj.Prodotto.Var, "", 4, "Variante" & vbNewLine & "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbNewLine & "Se non presente si intende il prodotto finito")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_UNMIS", obj.Prodotto.Qta.UnMis, "", 3, "U.M." & vbNewLine & "Unità di misura in cui è espressa la quantità")
                ' DO_CLI takes the document-level CliForDest, not a value from the row, so every
                ' row of a document gets the same customer code.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_CLI", Me.CliForDest, "", 5, "", , , , True)
                Dim Label_QtaCons As String = "Q.Cons." & vbNewLine & "Quantità Consegnata fino ad ora"
                Dim Label_QtaRim As String = "Q.Riman." & vbNewLine & "Quantità Rimanente data dalla differenza tra quantità in ordine e quantità consegnata"
                ' Each quantity field is followed by a matching _TC field that carries Qta_TC with
                ' the label "?". The SelectAll block below ties the pairs together.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTA", obj.Prodotto.Qta.Qta, GBL_DEFAULTQTA, 9, "Quantità" & vbNewLine & "Quantità della compravendita e/o del carico/scarico" & vbNewLine & "Indicare sia il valore che l'Unità di Misura (ove richiesta)", , , , , , GetGBL_FORMAT_SINGLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTA_TC", obj.Prodotto.Qta.Qta_TC, "", 32000, "?")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTACONS", obj.QtaCons.Qta, 0, 7, Label_QtaCons, , , , , , GetGBL_FORMAT_SINGLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTACONS_TC", obj.QtaCons.Qta_TC, "", 32000, "?")
                ' The remaining-quantity field name comes from CreaStringaQtaRim rather than a
                ' fixed column name, and it is passed with True in its tenth argument.
                TrattaDettagliCampi(TIPO, ListFields_Details, CreaStringaQtaRim(), obj.QtaRim.Qta, 0, 7, Label_QtaRim, , , True, , , GetGBL_FORMAT_SINGLE_S)
                ' Only when all rows are selected does the list view get the article, quantity and
                ' _TC column triples for the ordered and delivered quantities. DO_ART is the key
                ' column in each triple.
                If TIPO = TipoTrattaCampi.SelectAll Then
                    CurrentWPF_ListView.AddQty_TC("DO_ART", "DO_QTA", "DO_QTA_TC")
                    CurrentWPF_ListView.AddQty_TC("DO_ART", "DO_QTACONS", "DO_QTACONS_TC")
                End If
                ' The five container labels each begin with the name returned by
                ' GetGBL_CONTENITORE for that container number and the document's CliForDest,
                ' followed by the same shared description.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_CONTENITORE1", obj.Prodotto.QtaContenitore1, 0, 4, GetGBL_CONTENITORE(1, Me.CliForDest) & vbNewLine & "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine & "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine & "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_CONTENITORE2", obj.Prodotto.QtaContenitore2, 0, 4, GetGBL_CONTENITORE(2, Me.CliForDest) & vbNewLine & "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine & "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine & "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_CONTENITORE3", obj.Prodotto.QtaContenitore3, 0, 4, GetGBL_CONTENITORE(3, Me.CliForDest) & vbNewLine & "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine & "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine & "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_CONTENITORE4", obj.Prodotto.QtaContenitore4, 0, 4, GetGBL_CONTENITORE(4, Me.CliForDest) & vbNewLine & "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine & "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine & "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_CONTENITORE5", obj.Prodotto.QtaContenitore5, 0, 4, GetGBL_CONTENITORE(5, Me.CliForDest) & vbNewLine & "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine & "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine & "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                Dim label_prezzo As String = ""
                Dim label_sc1 As String = ""
                Dim label_sc2 As String = ""
                Dim label_sc3 As String = ""
                Dim label_importo As String = ""
                Dim label_importo_euro As String = ""
                ' And binds tighter than Or, so this reads as (customer and sale prices visible)
                ' or (not customer and purchase prices visible). And/Or do not short-circuit, so
                ' all four functions are always called. For a customer document with sale prices
                ' hidden, every price label stays empty.
                If IsCliente() And VisualizzaPrezziVendita() Or Not IsCliente() And VisualizzaPrezziAcquisto() Then
                    label_prezzo = "Prezzo" & vbNewLine & "Prezzo e sconti applicati"
                    label_sc1 = "Sc.1" & vbNewLine & "Prezzo e sconti applicati"
                    label_sc2 = "Sc.2" & vbNewLine & "Prezzo e sconti applicati"
                    label_sc3 = "Sc.3" & vbNewLine & "Prezzo e sconti applicati"
                    label_importo = "Importo" & vbNewLine & "Prezzo e sconti applicati"
                    label_importo_euro = "Importo EUR" & vbNewLine & "Prezzo e sconti applicati"
                End If
                ' The price and discount fields are passed in every mode; only their labels depend
                ' on the visibility check above. Discounts use the fixed "{0:n2}" format, and the
                ' price uses GetGBL_FORMAT_DOUBLE_S.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_PREZZO", obj.Prodotto.Pre.Prezzo, 0, 11, label_prezzo, , , , , , GetGBL_FORMAT_DOUBLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_SC1", obj.Prodotto.Pre.Sc1, 0, 5, label_sc1, , , , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_SC2", obj.Prodotto.Pre.Sc2, 0, 5, label_sc2, , , , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_SC3", obj.Prodotto.Pre.Sc3, 0, 5, label_sc3, , , , , , "{0:n2}")
                ' Importo is recomputed from the row's price data and quantity before
                ' DO_IMPORTORIGA is passed, so the field always carries the value derived from the
                ' current price and quantity, never the stored one.
                obj.Prodotto.Importo = CalcolaImporto(obj.Prodotto.Pre, obj.Prodotto.Qta.Qta) 'Forzo ricalcolo
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_IMPORTORIGA", obj.Prodotto.Importo, 0, 11, label_importo, , , , , , GetGBL_FORMAT_DOUBLE)
                ' This must follow the Importo recalculation, because the euro amount is converted
                ' from the freshly computed Importo using the document's Valuta.
                obj.Prodotto.Importo_InEuro = ConvertiValutaEuro(obj.Prodotto.Importo, Me.Valuta) 'Forzo ricalcolo
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_IMPORTORIGA_INEURO", obj.Prodotto.Importo_InEuro, 0, 11, label_importo_euro, , , , , , GetGBL_FORMAT_DOUBLE)
                Dim LabelMinutiLavoro As String = "Minuti Lavoro" & vbNewLine & "Tempo Lavorazione espresso in minuti richiesto dalla produzione della quantità totale"
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_TEMPO_INST", obj.TempoInst, 0, 9, LabelMinutiLavoro, , , , , , "{0:n2}")
                Dim LabelQtaInProd As String = "Q.In Prod." & vbNewLine & "Quantità attualmente in produzione"
                Dim LabelQtaPronta As String = "Q.Pronta" & vbNewLine & "Quantità già pronta da consegnare"
                ' Outside customer documents the "ready" quantity is relabelled as "in delivery".
                ' The field name DO_QTAPRO stays the same.
                If Not IsCliente() Then
                    LabelQtaPronta = "Q.In Cons." & vbNewLine & "Quantità in consegna"
                End If
                ' GetGBL_AUTOFFICINE empties both labels, and this overrides the relabelling just
                ' above.
                If GetGBL_AUTOFFICINE() Then
                    LabelQtaInProd = ""
                    LabelQtaPronta = ""
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTALAN", obj.QtaLan.Qta, 0, 9, LabelQtaInProd, , , , , , GetGBL_FORMAT_SINGLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTALAN_TC", obj.QtaLan.Qta_TC, "", 32000, "?")
                ' DO_QTAIMP is passed without a label or format, and it is not added to the
                ' list-view triples below, unlike DO_QTALAN and DO_QTAPRO.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTAIMP", obj.QtaImp.Qta, 0, 9)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTAIMP_TC", obj.QtaImp.Qta_TC, "", 32000, "?")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTAPRO", obj.QtaPro.Qta, 0, 9, LabelQtaPronta, , , , , , GetGBL_FORMAT_SINGLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTAPRO_TC", obj.QtaPro.Qta_TC, "", 32000, "?")
                ' Same pairing as for DO_QTA and DO_QTACONS, now for the in-production and ready
                ' quantities.
                If TIPO = TipoTrattaCampi.SelectAll Then
                    CurrentWPF_ListView.AddQty_TC("DO_ART", "DO_QTALAN", "DO_QTALAN_TC")
                    CurrentWPF_ListView.AddQty_TC("DO_ART", "DO_QTAPRO", "DO_QTAPRO_TC")
                End If
                Dim LabelProvvAg As String = ""
                Dim LabelImpProvvAg As String = ""
                Dim LabelProvvSub As String = ""
                Dim LabelImpProvvSub As String = ""
                Dim LabelImpProvvSeg As String = ""
                ' Commission labels are filled only when GetGBL_PROVVIGIONI is on and this is a
                ' customer document with sale prices visible. Otherwise the five commission fields
                ' are still passed, but with empty labels.
                If GetGBL_PROVVIGIONI() And (VisualizzaPrezziVendita() And IsCliente()) Then
                    LabelProvvAg = "% Provv.Agente" & vbNewLine & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    LabelImpProvvAg = "Imp.Provv.Agente" & vbNewLine & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    LabelProvvSub = "% Provv.Subagente" & vbNewLine & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    LabelImpProvvSub = "Imp.Provv.Subagente" & vbNewLine & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    LabelImpProvvSeg = "Imp.Provv.Segnalatore" & vbNewLine & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_PROVVAG", obj.Prodotto.Pre.ProvvAg, 0, 5, LabelProvvAg, , , , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_IMPPROVVAG", obj.Prodotto.Pre.ImpProvvAg, 0, 11, LabelImpProvvAg, , , , , , GetGBL_FORMAT_DOUBLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_PROVVSUB", obj.Prodotto.Pre.ProvvSub, 0, 5, LabelProvvSub, , , , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_IMPPROVVSUB", obj.Prodotto.Pre.ImpProvvSub, 0, 11, LabelImpProvvSub, , , , , , GetGBL_FORMAT_DOUBLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_IMPPROVV_SEGNALATORE", obj.Prodotto.ImpProvv_Segnalatore, 0, 11, LabelImpProvvSeg, , , , , , GetGBL_FORMAT_DOUBLE_S)
                ' The UM1 quantities are recomputed only when writing (Update) or defaulting
                ' (DefValues). In the other modes the values already on the row are passed as they
                ' are.
                If TIPO = TipoTrattaCampi.Update Or TIPO = TipoTrattaCampi.DefValues Then
                    ' By default the UM1 quantities equal the ordered and delivered quantities as
                    ' entered.
                    obj.Qta_UnMis1 = obj.Prodotto.Qta
                    obj.QtaCons_UnMis1 = obj.QtaCons
                    ' The UM1 values are recalculated only on documents whose TipoDocumento equals
                    ' GetGBL_TIPOORDINE_ORDFOR. The coefficient is looked up from the article code
                    ' and the row's unit of measure.
                    If Me.TipoDocumento = GetGBL_TIPOORDINE_ORDFOR() Then 'scorporo u.m. 1 in pezzi
                        Dim CoeffConv As Single = GetMaga_CoeffConv(Conv(obj.Prodotto.Art, VariantType.String), Conv(obj.Prodotto.Qta.UnMis, VariantType.String))
                        ' A coefficient of exactly 1 leaves the copies unchanged. Any other value
                        ' replaces both copies with the result of Gea.GEAQTA_Moltiplica applied to
                        ' the original quantities.
                        If CoeffConv <> 1 Then
                            obj.Qta_UnMis1 = Gea.GEAQTA_Moltiplica(obj.Prodotto.Qta, CoeffConv)
                            obj.QtaCons_UnMis1 = Gea.GEAQTA_Moltiplica(obj.QtaCons, CoeffConv)
                        End If
                    End If
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTA_UNMIS1", obj.Qta_UnMis1.Qta, GBL_DEFAULTQTA, 9, "Quantità UM1", , , , , , GetGBL_FORMAT_SINGLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTA_UNMIS1_TC", obj.Qta_UnMis1.Qta_TC, "", 32000, "?")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTACONS_UNMIS1", obj.QtaCons_UnMis1.Qta, 0, 7, "Quantità Cons.UM1", , , , , , GetGBL_FORMAT_SINGLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_QTACONS_UNMIS1_TC", obj.QtaCons_UnMis1.Qta_TC, "", 32000, "?")
                Dim LabelIva As String = ""
                Dim LabelEsenz As String = ""
                Dim VisualizzaIva As Boolean = True
                LabelIva = "% IVA" & vbNewLine & "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e delle scritture contabili" & vbNewLine & "Deve essere indicata solo se diversa dal regime di IVA ordinario"
                LabelEsenz = "Cod.Esenzione" & vbNewLine & "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbNewLine & "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella"
                ' The VAT rate defaults to PercIvaDefault. DO_PERCINDED on the next line is passed
                ' with no label at all.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_PERCIVA", obj.Prodotto.Iva.PercIVA, PercIvaDefault, 5, LabelIva, , , , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_PERCINDED", obj.Prodotto.Iva.PercINDED, 0, 32000)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_ESENZ", obj.Prodotto.Iva.Esenz, "", 3, LabelEsenz)
                Dim LabelLotto As String = ""
                ' The lot label is filled only when GetGBL_LOTTI is on. DO_LOTTO1 is passed in
                ' every case.
                If GetGBL_LOTTI() Then
                    LabelLotto = "Lotto" & vbNewLine & "E' possibile indicare fino a due lotti di produzione" & vbNewLine & "Se presente il codice lotto sarà possibile tracciare la produzione" & vbNewLine & "creando relazioni tra i lotti di acquisto e di produzione"
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_LOTTO1", obj.Prodotto.Lotto, "", 30, LabelLotto)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_RIFPIANOPROD", obj.Prodotto.NumPP, 0, 10, "Rif.Piano Prod." & vbNewLine & "Numero Piano di Produzione in cui è trattata la riga")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MATR", obj.Prodotto.Matr, "", 32000, "Matricole" & vbNewLine & "Elenco delle matricole o dei numeri di serie dei prodotti" & vbNewLine & "Riportare una matricola per ogni riga del campo e non inserire qui altre informazioni diverse dalla matricola stessa" & vbNewLine & "Se indicate le matricole, il numero di righe di questo campo deve corrispondere alla quantità")
                ' DO_ARTICOLI_ACCESSORI is passed only for customer documents. For other documents
                ' the field is left out of this list entirely, not just left unlabelled.
                If IsCliente() Then
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DO_ARTICOLI_ACCESSORI", obj.Prodotto.Articoli_Accessori, "", 32000, "Articoli Accessori" & vbNewLine & "Elenco degli articoli accessori al prodotto venduto o prodotto" & vbNewLine & "Sulle vendite/acquisti gli accessori non vengono caricati/scaricati dal magazzino," & vbNewLine & "se si desidera movimentare il magazzino inserire gli accessori su un'altra riga, come se si trattasse di articolo autonomo." & vbNewLine & "In produzione invece gli accessori vengono scalati dal magazzino come fossero componenti facente parte la distinta base")
                End If
                ' Delivery dates and the fulfilment date are normalised only before writing or
                ' defaulting.
                If TIPO = TipoTrattaCampi.Update Or TIPO = TipoTrattaCampi.DefValues Then
                    ' A planned delivery date on or before Num_Es.Data is treated as unset and
                    ' replaced by the document's DataCons. Only the date parts are compared, so a
                    ' row dated the same day as Num_Es.Data is replaced as well.
                    If Conv(obj.DataPCons, VariantType.Date).Date <= Conv(Num_Es.Data, VariantType.Date).Date Then
                        obj.DataPCons = DataCons
                    End If
                    ' The requested delivery date follows the same rule, falling back to the
                    ' document's DataRCons.
                    If Conv(obj.DataRCons, VariantType.Date).Date <= Conv(Num_Es.Data, VariantType.Date).Date Then
                        obj.DataRCons = DataRCons
                    End If
                    ' A row still short of its ordered quantity gets the placeholder date that is
                    ' also the field default below. For example, with 10 ordered and 4 delivered,
                    ' the row is open and any fulfilment date is cleared.
                    If obj.QtaCons.Qta < obj.Prodotto.Qta.Qta Then
                        obj.DataEvasione = Conv(#1/1/1901#, VariantType.Date)
                    Else
                        ' A fully delivered row keeps an existing fulfilment date. Only a year
                        ' before 2000, such as the placeholder, is replaced with today. For
                        ' example, with 10 ordered and 10 delivered and no real date yet, the row
                        ' gets today's date.
                        If obj.DataEvasione.Year < 2000 Then
                            obj.DataEvasione = Conv(Now.Date, VariantType.Date)
                        End If
                    End If
                End If
                Dim LabelDataCons As String = "Data Consegna" & vbNewLine & "Data in cui è prevista la consegna del prodotto"
                Dim LabelDataRichCons As String = "Data Richiesta Consegna" & vbNewLine & "Data in cui è stata richiesta la consegna del prodotto"
                Dim LabelDataEvasione As String = "Data Evasione" & vbNewLine & "Data in cui è stato consegnato il prodotto"
                ' The defaults for the two delivery dates come from the document-level DataCons
                ' and DataRCons, the same values used as fallbacks above.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_DATAPCONS", obj.DataPCons, Conv(DataCons, VariantType.Date), 10, LabelDataCons)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_DATARCONS", obj.DataRCons, Conv(DataRCons, VariantType.Date), 10, LabelDataRichCons)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_DATALANPROD", obj.DataLanProd, Now.Date, 32000)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_DATAPPROD", obj.DataPProd, Now.Date, 32000)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_DATA_EVASIONE", obj.DataEvasione, #1/1/1901#, 10, LabelDataEvasione)
                ' The ten jolly fields take their labels from GetGBL_MAJOLLY with the field number
                ' and True, and they map to J1 through J10 of the article data.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MA_JOLLY1", obj.Prodotto.Jolly.J1, "", 50, GetGBL_MAJOLLY(1, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MA_JOLLY2", obj.Prodotto.Jolly.J2, "", 50, GetGBL_MAJOLLY(2, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MA_JOLLY3", obj.Prodotto.Jolly.J3, "", 50, GetGBL_MAJOLLY(3, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MA_JOLLY4", obj.Prodotto.Jolly.J4, "", 50, GetGBL_MAJOLLY(4, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MA_JOLLY5", obj.Prodotto.Jolly.J5, "", 50, GetGBL_MAJOLLY(5, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MA_JOLLY6", obj.Prodotto.Jolly.J6, "", 50, GetGBL_MAJOLLY(6, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MA_JOLLY7", obj.Prodotto.Jolly.J7, "", 50, GetGBL_MAJOLLY(7, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MA_JOLLY8", obj.Prodotto.Jolly.J8, "", 50, GetGBL_MAJOLLY(8, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MA_JOLLY9", obj.Prodotto.Jolly.J9, "", 50, GetGBL_MAJOLLY(9, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_MA_JOLLY10", obj.Prodotto.Jolly.J10, "", 50, GetGBL_MAJOLLY(10, True))
                Dim LabelContopartita As String = ""
                If GetGBL_CONTABILITA() Then
                    LabelContopartita = "Cod.Contropartita" & vbNewLine & "Conto di ricavo/spesa da movimentare nella scrittura di Prima Nota" & vbNewLine & "Viene derivato da quello indicato sulla scheda articolo ma può essere modificato dall'operatore"
                End If
                ' The contra-account defaults to ContrDefault_Cod. Its label is shown only when
                ' GetGBL_CONTABILITA is on.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_CONTRVEN", obj.Prodotto.Contropartita, ContrDefault_Cod, 9, LabelContopartita)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_NOTE", obj.Prodotto.Note, "", 32000, "Note" & vbNewLine & "Note libere da stampare di seguito alla descrizione della voce di spesa" & vbNewLine & "Possono contenere la descrizione aggiuntiva dell'articolo o altre informazioni")
                ' DATAULTMOD takes the class-level DataUltMod, not a value from the row, and
                ' defaults to Now.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DATAULTMOD", DataUltMod, Now, 32000, , , , , True)
                ' Blob is a class member shared across rows. On Update it is emptied before
                ' NoMovMag is copied in, so the DO_BLOB field passed next holds only this row's
                ' data and nothing left over from the previous row.
                If TIPO = TipoTrattaCampi.Update Then
                    Blob = ""
                    CopiaInBlob("NoMovMag", obj.Prodotto.NoMovMag)
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "DO_BLOB", Blob, "", 32000, "Varie")
                ' On Convert, NoMovMag is read back from Blob only after DO_BLOB has been passed.
                ' Moving this block above that call would read whatever Blob held before.
                If TIPO = TipoTrattaCampi.Convert Then
                    obj.Prodotto.NoMovMag = Conv(CopiaDaBlob("NoMovMag"), VariantType.Boolean)
                End If
                ' As a fallback, a zero Importo is recomputed, and a zero remaining quantity
                ' becomes ordered minus delivered. For example, 10 − 4 gives 6. Any exception
                ' raised by these conversions is discarded and the row is returned as it stands.
                Try
                    If obj.Prodotto.Importo = 0 Then 'Forzo ricalcolo
                        obj.Prodotto.Importo = CalcolaImporto(obj.Prodotto.Pre, obj.Prodotto.Qta.Qta)
                    End If
                    If obj.QtaRim.Qta = 0 Then
                        obj.QtaRim.Qta = Conv(obj.Prodotto.Qta.Qta, VariantType.Single) - Conv(obj.QtaCons.Qta, VariantType.Single)
                    End If
                Catch ex As Exception
                End Try
                ' Reassigning the ByRef parameter returns the processed row to the caller,
                ' including the recomputed Importo, Importo_InEuro and QtaRim values.
                CurrentObject = obj
            ' Any other type name leaves CurrentObject and the field list untouched.
            Case Else
        End Select
    End Sub

#End Region

#Region "INTERFACCE"

#End Region

End Class
