' Binds each row of a customer transport document (DDTCliente_Riga) to list-view columns, for the
' one operation kind passed in TIPO. If no value type is given, the type comes from the current
' object; when there is no object, a default row is created first. The full type name then picks
' the branch. The row branch calls TrattaDettagliCampi once per column, in a fixed order, while
' some steps run only for certain operations (open list, import/export, copy to or from the blob,
' post-copy). CurrentTableDatails, ListFields_Details, Blob and the ByRef CurrentObject are the
' state these steps share with the caller.
Imports System.ServiceModel
Imports ClsB_Base
Imports ClsB_Base.Global

Partial Public Class DDTClienti
    Inherits Documenti


    ''' <summary>
    ''' Tratta dettagli e dettagli di dettagli di Liste dati
    ''' </summary>
    ''' <param name="TIPO">Operazione da effettuare</param>
    ''' <param name="ValueType">sottotipo (oggetto di dettaglio)</param>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        ' Usato in list view nel trattamento dati, chiamata da TrattaListaCampi della classe principale
        If ValueType = "" Then
            ' With no object to work on, the detail table currently selected decides which row
            ' type to build; only the rows table is handled here.
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Righe
                        Dim tmp As New DDTCliente_Riga
                        ' SetDefault fills the new row before any column call reads from it, so a
                        ' freshly opened list starts from default values instead of empty members.
                        tmp.SetDefault()
                        CurrentObject = tmp
                    Case Else
                        ' An unknown table is reported as a developer error. CurrentObject stays
                        ' Nothing, so ValueType stays empty and control falls to the Case Else
                        ' branch below.
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String, "") + ")", Nothing)
                End Select
            End If
            ' ValueType is derived from the runtime type, so a caller that passes an object but no
            ' type still reaches the matching branch.
            If Not (CurrentObject Is Nothing) Then
                ' ToString on a Type yields the namespace-qualified name, for example
                ' "LormeTo.DDTCliente_Riga". Renaming or moving the row class would stop it
                ' matching the literal below and silently send it to the base handling.
                ValueType = CurrentObject.GetType.ToString
            End If
        End If


        ' Only the row type is handled here. Every other value type, including an empty one, is
        ' delegated to the base class.
        Select Case ValueType
            Case "LormeTo.DDTCliente_Riga"
                ' Every column call below reads or writes members of this typed reference to the
                ' current object.
                Dim tmp As DDTCliente_Riga = CurrentObject
                ' The current table is set explicitly so that later calls without an object create
                ' the right row type.
                CurrentTableDatails = Table_Details_Righe
                ' When the list is opened, an extra DB_NUMERO column is registered with no bound
                ' value and a "?" caption, before the normal columns.
                If TIPO = ClsB_Base.DBClass.TipoTrattaCampi.APRI_LISTA Then
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DB_NUMERO", Nothing, Nothing, 10, "?")
                End If

                ' Export and import add an identifier column and four header columns taken from
                ' DatiTestata, so each exported line carries its document number, date and
                ' delivery destination.
                Select Case TIPO
                    Case ClsB_Base.DBClass.TipoTrattaCampi.ESPORTA_DATI, DBClass.TipoTrattaCampi.IMPORTA_DATI
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DB_NUMERO", Nothing, Nothing, 10, "#ID", )
                        ' The header columns pass "BO_TESTATA" and True in the same positions,
                        ' unlike the row columns, which leave those arguments empty.
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TB_NUMERO_ES", tmp.DatiTestata.NumDoc, 0, 7, "Numero DDT", "BO_TESTATA", , True)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TB_DATABOL_ES", tmp.DatiTestata.DataDoc, Now.Date, 10, "Data DDT", "BO_TESTATA", , True)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TB_CLISPED", tmp.DatiTestata.CliSped, , 5, "Cod.Dest.Merce", "BO_TESTATA", , True)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TB_RAGSOC", tmp.DatiTestata.CliSped_Desc, , 15, "Destinazione Merce", "BO_TESTATA", , True)
                End Select

                ' Each caption is a short heading followed by explanatory lines joined with
                ' vbNewLine. The code and description columns share the same explanation.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_ART", tmp.Prodotto.Art, , 18, "Codice Articolo" & vbNewLine & _
                     "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbNewLine & _
                     "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbNewLine & _
                     "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_DESCRART", tmp.Prodotto.DescrArt, , 50, "Articolo" & vbNewLine & _
                    "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbNewLine & _
                    "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbNewLine & _
                    "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_VAR", tmp.Prodotto.Var, , 4, "Variante" & vbNewLine & _
                    "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbNewLine & _
                    "Se non presente si intende il prodotto finito")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_UNMIS", tmp.Prodotto.Qta.UnMis, , 3, "U.M." & vbNewLine & _
                   "Unità di misura in cui è espressa la quantità")
                ' Quantity defaults to GBL_DEFAULTQTA and is shown with the global
                ' single-precision format. Unit of measure is a separate column just above.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_QTA", tmp.Prodotto.Qta.Qta, GBL_DEFAULTQTA, 9, "Quantità" & vbNewLine & _
                   "Quantità della compravendita e/o del carico/scarico" & vbNewLine & _
                   "Indicare sia il valore che l'Unità di Misura (ove richiesta)", , , , , , GetGBL_FORMAT_SINGLE_S)
                ' Only after a copy from the blob is the list view told that DB_ART, DB_QTA and
                ' DB_QTA_TC belong together; DB_QTA_TC itself has a "?" caption.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_QTA_TC", tmp.Prodotto.Qta.Qta_TC, , 32000, "?")
                If TIPO = DBClass.TipoTrattaCampi.POST_COPIA_DA_BLOB Then
                    CurrentWPF_ListView.AddQty_TC("DB_ART", "DB_QTA", "DB_QTA_TC")
                End If


                ' Five container quantity columns follow the same pattern. Only the index passed
                ' to GetGBL_CONTENITORE, with the current CliForDest, changes the heading, and
                ' each defaults to 0.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_CONTENITORE1", tmp.Prodotto.QtaContenitore1, 0, 4, GetGBL_CONTENITORE(1, CliForDest) & vbNewLine & _
                        "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine & _
                        "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine & _
                        "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_CONTENITORE2", tmp.Prodotto.QtaContenitore2, 0, 4, GetGBL_CONTENITORE(2, CliForDest) & vbNewLine & _
                       "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine & _
                       "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine & _
                       "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_CONTENITORE3", tmp.Prodotto.QtaContenitore3, 0, 4, GetGBL_CONTENITORE(3, CliForDest) & vbNewLine & _
                       "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine & _
                       "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine & _
                       "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_CONTENITORE4", tmp.Prodotto.QtaContenitore4, 0, 4, GetGBL_CONTENITORE(4, CliForDest) & vbNewLine & _
                      "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine & _
                      "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine & _
                      "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_CONTENITORE5", tmp.Prodotto.QtaContenitore5, 0, 4, GetGBL_CONTENITORE(5, CliForDest) & vbNewLine & _
                   "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine & _
                   "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine & _
                   "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")

                ' Price captions stay empty unless sales prices are to be shown. The price columns
                ' are still processed for every TIPO either way; only the caption text differs.
                Dim Ln_Prezzo As String = "", Ln_Sc1 As String = "", Ln_Sc2 As String = "", Ln_Sc3 As String = ""
                Dim Ln_Importo As String = "", Ln_ImportoInEuro As String = ""
                If VisualizzaPrezziVendita() = True Then
                    Ln_Prezzo = "Prezzo" & vbNewLine & _
                    "Prezzo e sconti applicati"
                    Ln_Sc1 = "Sc.1" & vbNewLine & _
                    "Prezzo e sconti applicati"
                    Ln_Sc2 = "Sc.2" & vbNewLine & _
                    "Prezzo e sconti applicati"
                    Ln_Sc3 = "Sc.3" & vbNewLine & _
                    "Prezzo e sconti applicati"
                    Ln_Importo = "Importo" & vbNewLine & _
                    "Prezzo e sconti applicati"
                    Ln_ImportoInEuro = "Importo EUR" & vbNewLine & _
                   "Prezzo e sconti applicati"
                End If
                ' The price uses the global double format, while the three discounts below use
                ' "{0:n2}", which shows two decimals.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_PREZZO", tmp.Prodotto.Pre.Prezzo, 0, 11, Ln_Prezzo, , , , , , GetGBL_FORMAT_DOUBLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_SC1", tmp.Prodotto.Pre.Sc1, 0, 5, Ln_Sc1, , , , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_SC2", tmp.Prodotto.Pre.Sc2, 0, 5, Ln_Sc2, , , , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_SC3", tmp.Prodotto.Pre.Sc3, 0, 5, Ln_Sc3, , , , , , "{0:n2}")
                ' Importo is recomputed from price, discounts and quantity before its column is
                ' processed, so the amount passed on always follows the current price and
                ' quantity.
                tmp.Prodotto.Importo = CalcolaImporto(tmp.Prodotto.Pre, tmp.Prodotto.Qta.Qta, 0)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_IMPORTORIGA", tmp.Prodotto.Importo, 0, 11, Ln_Importo, , , False, , , GetGBL_FORMAT_DOUBLE)
                ' The euro amount must be derived after Importo, because it converts that value
                ' with the document's Valuta; swapping these steps would convert a stale amount.
                tmp.Prodotto.Importo_InEuro = ConvertiValutaEuro(tmp.Prodotto.Importo, Me.Valuta)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_IMPORTORIGA_INEURO", tmp.Prodotto.Importo_InEuro, 0, 11, Ln_ImportoInEuro, , , , , , GetGBL_FORMAT_DOUBLE)


                ' Commission captions are filled only when commissions are enabled and sales
                ' prices are visible. Both flags must be true.
                Dim Ln_ProvvAg As String = "", Ln_ImpProvvAg As String = "", Ln_ProvvSub As String = "", Ln_ImpProvvSub As String = "", Ln_ImpProvvSeg As String = ""
                If GetGBL_PROVVIGIONI() And VisualizzaPrezziVendita() Then
                    Ln_ProvvAg = "% Provv.Agente" & vbNewLine & _
                    "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    Ln_ImpProvvAg = "Imp.Provv.Agente" & vbNewLine & _
                    "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    Ln_ProvvSub = "% Provv.Subagente" & vbNewLine & _
                    "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    Ln_ImpProvvSub = "Imp.Provv.Subagente" & vbNewLine & _
                    "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    Ln_ImpProvvSeg = "Imp.Provv.Segnalatore" & vbNewLine & _
                    "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_PROVVAG", tmp.Prodotto.Pre.ProvvAg, 0, 5, Ln_ProvvAg, , , , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_IMPPROVVAG", tmp.Prodotto.Pre.ImpProvvAg, 0, 11, Ln_ImpProvvAg, , , , , , GetGBL_FORMAT_DOUBLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_PROVVSUB", tmp.Prodotto.Pre.ProvvSub, 0, 5, Ln_ProvvSub, , , , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_IMPPROVVSUB", tmp.Prodotto.Pre.ImpProvvSub, 0, 11, Ln_ImpProvvSub, , , , , , GetGBL_FORMAT_DOUBLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_IMPPROVV_SEGNALATORE", tmp.Prodotto.ImpProvv_Segnalatore, 0, 11, Ln_ImpProvvSeg, , , , , , GetGBL_FORMAT_DOUBLE_S)

                Dim Ln_PercIVA As String = "", Ln_Esenz As String = ""
                ' The flag is fixed to True here, so the VAT rate and exemption captions are
                ' always set.
                Dim IVAAutomatica As Boolean = True ' sempre valorizzato (a meno di non far modificare manualmente i campi) 
                If IVAAutomatica Then
                    Ln_PercIVA = "% IVA" & vbNewLine & _
                    "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e delle scritture contabili" & vbNewLine & _
                    "Deve essere indicata solo se diversa dal regime di IVA ordinario"
                    Ln_Esenz = "Cod.Esenzione" & vbNewLine & _
                    "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbNewLine & _
                    "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella"
                End If
                ' VAT rate defaults to PercIvaDefault and the exemption code to an empty string,
                ' with widths 5 and 3.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_PERCIVA", tmp.Prodotto.Iva.PercIVA, PercIvaDefault, 5, Ln_PercIVA, , , , , , "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_ESENZ", tmp.Prodotto.Iva.Esenz, "", 3, Ln_Esenz)


                ' Only one lot member is bound, under the column name DB_LOTTO1.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_LOTTO1", tmp.Prodotto.Lotto, , 30, "Lotto" & vbNewLine & _
                    "E' possibile indicare fino a due lotti di produzione" & vbNewLine & _
                     "Se presente il codice lotto sarà possibile tracciare la produzione" & vbNewLine & _
                     "creando relazioni tra i lotti di acquisto e di produzione")

                ' The default expiry date is today plus GetGBL_MAXGG_DATASCAD days. For example,
                ' with a setting of 30 and today as the first of the month, the default is the
                ' 31st of a 30-day month's successor day count. The time part is dropped by
                ' Now.Date.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_DATA_SCADENZA", tmp.DataScadenza, (Now.Date.AddDays(GetGBL_MAXGG_DATASCAD)), 10, "Data Scadenza" & vbNewLine & _
                      "E' possibile indicare fino a due lotti di produzione" & vbNewLine & _
                      "Se presente il codice lotto sarà possibile tracciare la produzione" & vbNewLine & _
                      "creando relazioni tra i lotti di acquisto e di produzione")

                ' The charged amount and the total contribution are separate columns, both
                ' defaulting to 0, with the same explanation.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_IMPCONAI", tmp.Prodotto.ImpConai, 0, 11, "Imp.Conai" & vbNewLine & _
                    "Il costo del contributo CONAI viene calcolato in relazione all'imballo associato al prodotto" & vbNewLine & _
                    "Al cliente è possibile addebitare una percentuale del costo totale del contributo" & vbNewLine & _
                    "Sulla riga del documento vengono calcolati, ma sono modificabili, il contributo totale e quanto addebitato al cliente")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_TOTCONTRCONAI", tmp.Prodotto.TotContrConai, 0, 11, "Costo Conai Totale" & vbNewLine & _
                        "Il costo del contributo CONAI viene calcolato in relazione all'imballo associato al prodotto" & vbNewLine & _
                        "Al cliente è possibile addebitare una percentuale del costo totale del contributo" & vbNewLine & _
                        "Sulla riga del documento vengono calcolati, ma sono modificabili, il contributo totale e quanto addebitato al cliente")


                ' Ten free columns J1 to J10 each take their caption from GetGBL_MAJOLLY with the
                ' matching index, so their headings come from settings, not from this code.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MA_JOLLY1", tmp.Prodotto.Jolly.J1, , 50, GetGBL_MAJOLLY(1, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MA_JOLLY2", tmp.Prodotto.Jolly.J2, , 50, GetGBL_MAJOLLY(2, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MA_JOLLY3", tmp.Prodotto.Jolly.J3, , 50, GetGBL_MAJOLLY(3, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MA_JOLLY4", tmp.Prodotto.Jolly.J4, , 50, GetGBL_MAJOLLY(4, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MA_JOLLY5", tmp.Prodotto.Jolly.J5, , 50, GetGBL_MAJOLLY(5, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MA_JOLLY6", tmp.Prodotto.Jolly.J6, , 50, GetGBL_MAJOLLY(6, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MA_JOLLY7", tmp.Prodotto.Jolly.J7, , 50, GetGBL_MAJOLLY(7, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MA_JOLLY8", tmp.Prodotto.Jolly.J8, , 50, GetGBL_MAJOLLY(8, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MA_JOLLY9", tmp.Prodotto.Jolly.J9, , 50, GetGBL_MAJOLLY(9, True))
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MA_JOLLY10", tmp.Prodotto.Jolly.J10, , 50, GetGBL_MAJOLLY(10, True))
                ' Accessories, serial numbers and notes use width 32000, the same value used for
                ' the other long text columns here.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_ARTICOLI_ACCESSORI", tmp.Prodotto.Articoli_Accessori, , 32000, "Articoli Accessori" & vbNewLine & _
                    "Elenco degli articoli accessori al prodotto venduto o prodotto" & vbNewLine & _
                    "Sulle vendite/acquisti gli accessori non vengono caricati/scaricati dal magazzino," & vbNewLine & _
                    "se si desidera movimentare il magazzino inserire gli accessori su un'altra riga, come se si trattasse di articolo autonomo." & vbNewLine & _
                    "In produzione invece gli accessori vengono scalati dal magazzino come fossero componenti facente parte la distinta base")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_MATR", tmp.Prodotto.Matr, , 32000, "Matricole" & vbNewLine & _
                   "Elenco delle matricole o dei numeri di serie dei prodotti" & vbNewLine & _
                   "Riportare una matricola per ogni riga del campo e non inserire qui altre informazioni diverse dalla matricola stessa" & vbNewLine & _
                   "Se indicate le matricole, il numero di righe di questo campo deve corrispondere alla quantità")
                Dim Ln_Contr As String = "", Ln_Dsc_Contr As String = "", Ln_PercSpese As String = "", Ln_ImportoSpese As String = ""
                ' Counter-account captions appear only when accounting is enabled; otherwise the
                ' code and description columns are still processed with empty captions.
                If GetGBL_CONTABILITA() = True Then
                    Ln_Contr = "Cod.Contropartita Vendite" & vbNewLine & _
                    "Conto di ricavo/spesa da movimentare nella scrittura di Prima Nota" & vbNewLine & _
                    "Viene derivato da quello indicato sulla scheda articolo ma può essere modificato dall'operatore"
                    Ln_Dsc_Contr = "Contropartita Vendite"
                End If
                ' The counter-account code defaults to ContrDefault_Cod. Its description is bound
                ' with "PC_PIANOCONTI" and True, the same pattern as the header columns.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_CONTRVEN", tmp.Prodotto.Contropartita, ContrDefault_Cod, 9, Ln_Contr)
                TrattaDettagliCampi(TIPO, ListFields_Details, "PC_DESCR", tmp.Prodotto.Contropartita_Desc, , 30, Ln_Dsc_Contr, "PC_PIANOCONTI", , True)


                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_NOTE", tmp.Prodotto.Note, , 32000, "Note" & vbNewLine & _
                    "Note libere da stampare di seguito alla descrizione della voce di spesa" & vbNewLine & _
                    "Possono contenere la descrizione aggiuntiva dell'articolo o altre informazioni")


                ' Riferimento al Cliente (usato come filtro su scelta articoli [vedere proprietà CurrentCli])
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_CLI", CliForDest, , 5, , , , , True)

                ' The gift flag defaults to False, and the order number defaults to 0.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_OMAGGIO", tmp.Prodotto.Iva.Omaggio, False, 10, "Omaggio" & vbNewLine & _
                    "Sulla cessione di articoli in omaggio viene addebitata solamente l'IVA")

                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_NUMORD", tmp.NumOrd, 0, 10, "Num.Ord." & vbNewLine & _
                "Ordine di riferimento i cui estremi possono essere riportati in stampa se specificato nelle impostazioni")

                ' DATAULTMOD binds the class-level DataUltMod rather than a row member, with Now
                ' as the default.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DATAULTMOD", DataUltMod, Now, , , , , False, True)

                ' Before the DB_BLOB column is processed for a copy into the blob, Blob is reset
                ' and refilled. This way the stored text holds only this row's NumPP and NoMovMag.
                If TIPO = DBClass.TipoTrattaCampi.COPIA_IN_BLOB Then
                    Blob = ""
                    ' NumPP is written only when it converts to a non-zero Long, and ConvNSConZero
                    ' is applied with length 8. A zero NumPP leaves no NumPP entry in the blob.
                    If Conv(tmp.Prodotto.NumPP, VariantType.Long, "") <> 0 Then
                        CopiaInBlob("NumPP", ConvNSConZero(tmp.Prodotto.NumPP, 8))
                    End If
                    CopiaInBlob("NoMovMag", tmp.Prodotto.NoMovMag)
                End If
                ' DB_BLOB carries the packed extra values. It sits between the writes above and
                ' the reads below, so writing happens before the field is handed over and reading
                ' happens after.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DB_BLOB", Blob, , , "Varie")

                ' When copying from the blob, NumPP and NoMovMag are read back after the DB_BLOB
                ' call, converted to Long and Boolean.
                If TIPO = DBClass.TipoTrattaCampi.COPIA_DA_BLOB Then
                    tmp.Prodotto.NumPP = Conv(CopiaDaBlob("NumPP"), VariantType.Long, "")
                    tmp.Prodotto.NoMovMag = Conv(CopiaDaBlob("NoMovMag"), VariantType.Boolean, "")
                End If

                ' A zero amount is recomputed once more after the blob step. Any exception here is
                ' ignored, and Importo keeps whatever value it had.
                Try
                    If tmp.Prodotto.Importo = 0 Then
                        tmp.Prodotto.Importo = CalcolaImporto(tmp.Prodotto.Pre, tmp.Prodotto.Qta.Qta, 0)
                    End If
                Catch ex As Exception

                End Try


                ' The row is assigned back to the ByRef parameter, so the caller receives the
                ' object built at the start when it passed Nothing.
                CurrentObject = tmp
            Case Else

                ' Any other value type is handled by the base class, which receives only TIPO and
                ' not the object.
                MyBase.TrattaDettagliListaCampi_TabellaBase(TIPO)

        End Select

    End Sub

End Class
