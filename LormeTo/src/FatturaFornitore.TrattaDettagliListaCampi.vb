' Maps each field of a supplier invoice detail row to a list column by calling TrattaDettagliCampi
' once per column, with the operation chosen by TIPO (read-only display, automatic code, blob
' packing or unpacking, copying TC quantities and the other modes of DBClass.TipoTrattaCampi). One
' routine serves both field and list handling. When no ValueType is given, it builds a new row if
' the rows table is current and then dispatches on the runtime type name. For a
' FattureFornitore_Riga it sets the current detail table and walks header, product, price, VAT,
' lot, quality-control and custom columns in a fixed order. Along the way it derives the row
' amount, moves extra values through the shared Blob field and writes the row back into
' CurrentObject. Any other type goes to TrattaDettagliListaCampi_TabellaBase.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports DorroVo
Partial Public Class FatturaFornitore
    Inherits Documenti

    'N.B. Questo codice è automaticamente parsato sia in Silverlight che in Windows Forms 
    '     cercare di non usare IFDEF e già che ci siete scrivete codice compatibile!


    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        'Sfrutto quasta routine sia per la gestione dei campi che delle liste

        'Se non definito il tipo, Cerco il tipo delle LISTA
        If ValueType = "" Then
            ' With no object supplied, a blank row is created only when the rows table is the
            ' current detail table. For any other table a developer error is reported and
            ' CurrentObject stays Nothing, so ValueType remains empty and the dispatch below falls
            ' through to Case Else.
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Righe
                        Dim NuovaRiga As New FattureFornitore_Riga
                        CurrentObject = NuovaRiga
                    Case Else
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, ("Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String, "") + ")"), Nothing)
                End Select
            End If
            ' The type name is the full runtime name, namespace included, so a row yields
            ' "LormeTo.FattureFornitore_Riga". It must match the Case string below exactly.
            ' Renaming the class or its namespace would silently send rows to the base table
            ' handler.
            If Not CurrentObject Is Nothing Then
                ValueType = CurrentObject.GetType.ToString
            End If
        End If

        ' An exception in any step stops the remaining fields for this call; it is reported, not
        ' passed to the caller. The field order therefore decides which fields get processed
        ' before a failure.
        Try

            ' Dispatch is by fully qualified type name, so only the row class gets the detailed
            ' column list and everything else goes to the base table routine.
            Select Case ValueType
                Case "LormeTo.FattureFornitore_Riga"
                    ' If CurrentObject cannot be converted to a row, CType throws and the outer
                    ' Catch reports it, so no field is processed.
                    Dim Dett As FattureFornitore_Riga = CType(CurrentObject, FattureFornitore_Riga)

                    ' Records the rows table as current. The creation branch at the top checks
                    ' this value on a later call that passes no object, and it then builds a new
                    ' row.
                    CurrentTableDatails = Table_Details_Righe

                    ' In CodiceAuto mode DF_NUMERO is handed over first, with caption "?", before
                    ' any other column. The same field is declared again with caption "#ID" only
                    ' in the read-only modes below.
                    If TIPO = DBClass.TipoTrattaCampi.CodiceAuto Then
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMERO", Nothing, Nothing, 10, "?", "", "", False, False, False, "")
                    End If

                    ' Header columns from FF_TFAT (document number, date, supplier code and name)
                    ' are added only in the two read-only modes, so editable lists never carry
                    ' them.
                    Select Case TIPO
                        'Numero Doc
                        Case DBClass.TipoTrattaCampi.SoloLettura, DBClass.TipoTrattaCampi.SoloLetturaCongelato
                            ' DF_NUMERO passes Nothing as both value and default, so this call
                            ' carries only the column metadata and no row value.
                            TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMERO", Nothing, Nothing, 10, "#ID", "", "", False, False, False, "")
                            ' These header values come from Dett.DatiTestata, not from the row's
                            ' product data. Each passes the source table and sets the first flag,
                            ' as the other descriptive columns PC_DESCR and TA_DESCRI do.
                            TrattaDettagliCampi(TIPO, ListFields_Details, "TF_NUMERO_ES", Dett.DatiTestata.NumDoc, 0, 7, "Numero Doc.", "FF_TFAT", "", True, False, False, "")
                            TrattaDettagliCampi(TIPO, ListFields_Details, "TF_DATAFAT_ES", Dett.DatiTestata.DataDoc, Now.Date, 10, "Data Doc.", "FF_TFAT", "", True, False, False, "")
                            TrattaDettagliCampi(TIPO, ListFields_Details, "TF_FORN", Dett.DatiTestata.CliSped, "", 5, "Cod.Fornitore", "FF_TFAT", "", True, False, False, "")
                            TrattaDettagliCampi(TIPO, ListFields_Details, "TF_RAGSOCFORN", Dett.DatiTestata.CliSped_Desc, "", 15, "Fornitore", "FF_TFAT", "", True, False, False, "")
                    End Select

                    ' The supplier code is taken from the document-level CliForFat rather than
                    ' from the row, and uses the second flag, like DATAULTMOD further down.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_FORN", CliForFat, "", 5, "", "", "", False, True, False, "")

                    Dim NotaContrAcq As String = ""
                    Dim NotaContrAcq_Desc As String = ""
                    ' The account captions are filled only when GetGBL_CONTABILITA is true.
                    ' Otherwise DF_CONTRACQ and PC_DESCR receive empty captions.
                    If GetGBL_CONTABILITA() Then
                        NotaContrAcq = "Cod.Contropartita Acquisti" + CRLF + _
                        "Conto di Prima Nota solitamente da utilizzare" + CRLF + _
                        "Viene ricavato dalla scheda dell'articolo e se non presente dalla scheda cliente/fornitore"
                        NotaContrAcq_Desc = "Contropartita Acquisti"
                    End If
                    ' The purchase counter-account falls back to ContrDefault_Cod. Its description
                    ' travels in PC_DESCR, which names PC_PIANOCONTI as its source table.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CONTRACQ", Dett.Prodotto.Contropartita, _
                                        ContrDefault_Cod, 9, NotaContrAcq, "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "PC_DESCR", Dett.Prodotto.Contropartita_Desc, "", 25, NotaContrAcq_Desc, "PC_PIANOCONTI", "", True, False, False, "")

                    ' In accounting-only mode the article code, description, variant and unit of
                    ' measure columns are skipped entirely. Quantity is still processed.
                    If Not SoloContabilita Then
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_ART", Dett.Prodotto.Art, _
                                            "", 18, "Codice Articolo" + CRLF + _
                                            "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" + CRLF + _
                                            "Se presente solo la descrizione non verrà creato il movimento di magazzino" + CRLF + _
                                            "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", "", "", False, False, False, "")
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_DESCRART", Dett.Prodotto.DescrArt, "", 50, "Articolo" + CRLF + _
                                            "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" + CRLF + _
                                            "Se presente solo la descrizione non verrà creato il movimento di magazzino" + CRLF + _
                                            "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", "", "", False, False, False, "")
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_VAR", Dett.Prodotto.Var, "", 4, "Variante" + CRLF + _
                                            "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" + CRLF + _
                                            "Se non presente si intende il prodotto finito", "", "", False, False, False, "")
                        ' The unit of measure belongs to the quantity object (Qta.UnMis), not to
                        ' the product, so it stays paired with DF_QTA.
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_UNMIS", Dett.Prodotto.Qta.UnMis, "", 3, "U.M." + CRLF + _
                                            "Unità di misura in cui è espressa la quantità", "", "", False, False, False, "")
                    End If
                    ' Quantity defaults to 1 and uses the global single-precision format. Its
                    ' companion DF_QTA_TC is a long free-text column with caption "?".
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_QTA", Dett.Prodotto.Qta.Qta, 1, 9, "Quantità" + CRLF + _
                                        "Quantità della compravendita e/o del carico/scarico" + CRLF + _
                                        "Indicare sia il valore che l'Unità di Misura (ove richiesta)", "", "", False, False, False, GetGBL_FORMAT_SINGLE_S())
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_QTA_TC", Dett.Prodotto.Qta.Qta_TC, "", 32000, "?", "", "", False, False, False, "")

                    Dim NotaImporto As String = ""
                    Dim NotaImportoSC1 As String = ""
                    Dim NotaImportoSC2 As String = ""
                    Dim NotaImportoSC3 As String = ""
                    Dim NotaImportoTot As String = ""
                    Dim NotaImportoTotEuro As String = ""
                    Dim NotaImportoTotIVA As String = ""
                    ' Price captions are built only when VisualizzaPrezziAcquisto returns true.
                    ' When it returns false, every price, discount and amount column gets an empty
                    ' caption.
                    If VisualizzaPrezziAcquisto() Then
                        NotaImporto = "Importo" + CRLF + "Prezzo e sconti applicati"
                        If Not SoloContabilita Then
                            ' The price caption reads "Importo" in accounting-only mode and
                            ' "Prezzo" otherwise, because only the latter shows discounts and a
                            ' separate row amount.
                            NotaImporto = "Prezzo" + CRLF + "Prezzo e sconti applicati"
                        End If

                        NotaImportoSC1 = "Sc.1" + CRLF + "Prezzo e sconti applicati"
                        NotaImportoSC2 = "Sc.2" + CRLF + "Prezzo e sconti applicati"
                        NotaImportoSC3 = "Sc.3" + CRLF + "Prezzo e sconti applicati"
                        NotaImportoTot = "Importo" + CRLF + "Prezzo e sconti applicati"
                        NotaImportoTotEuro = "Importo in Euro" + CRLF + "Prezzo e sconti applicati"
                        NotaImportoTotIVA = "Tot.IVA (opz.)" + CRLF + "Indicare il costo dell'IVA solo se non coincide quanto calcolato automaticamente"
                    End If
                    ' DF_PREZZO is processed in every mode. The discount and amount columns that
                    ' follow exist only outside accounting-only mode.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PREZZO", Dett.Prodotto.Pre.Prezzo, 0, 11, NotaImporto, "", "", False, False, False, GetGBL_FORMAT_DOUBLE_S())
                    If Not SoloContabilita Then
                        ' The three discounts default to 0 and are shown with two decimals.
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_SC1", Dett.Prodotto.Pre.Sc1, 0, 5, NotaImportoSC1, "", "", False, False, False, "{0:n2}")
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_SC2", Dett.Prodotto.Pre.Sc2, 0, 5, NotaImportoSC2, "", "", False, False, False, "{0:n2}")
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_SC3", Dett.Prodotto.Pre.Sc3, 0, 5, NotaImportoSC3, "", "", False, False, False, "{0:n2}")
                        ' The row amount is recomputed from price, discounts and quantity on every
                        ' call, whatever TIPO is, so DF_IMPORTORIGA always receives a value
                        ' consistent with the fields just handled. For a credit note the sign is
                        ' flipped: if CalcolaImporto gives 100, the row stores -100.
                        Dett.Prodotto.Importo = CalcolaImporto(Dett.Prodotto.Pre, Dett.Prodotto.Qta.Qta, 0)
                        If IsNotaDiCredito(TipoDocumento) Then Dett.Prodotto.Importo = Dett.Prodotto.Importo * -1
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPORTORIGA", Dett.Prodotto.Importo, 0, 11, NotaImportoTot, "", "", False, False, False, GetGBL_FORMAT_DOUBLE())
                        ' The euro amount is derived from the already signed amount using the
                        ' document currency Me.Valuta, so a credit note also yields a negative
                        ' euro value.
                        Dett.Prodotto.Importo_InEuro = ConvertiValutaEuro(Dett.Prodotto.Importo, Me.Valuta)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPORTORIGA_INEURO", Dett.Prodotto.Importo_InEuro, 0, 11, NotaImportoTotEuro, "", "", False, False, False, GetGBL_FORMAT_DOUBLE())
                    End If

                    ' The VAT rate falls back to PercIvaDefault. The non-deductible percentage
                    ' defaults to 0.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PERCIVA", Dett.Prodotto.Iva.PercIVA, PercIvaDefault, 5, "% IVA" + CRLF + _
                                        "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e delle scritture contabili" + CRLF + _
                                        "Deve essere indicata solo se diversa dal regime di IVA ordinario", "", "", False, False, False, "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PERCINDED", Dett.Prodotto.Iva.PercINDED, 0, 5, "% Inded.IVA" + CRLF + _
                                        "Percentuale Indeducibilità della voce di spesa", "", "", False, False, False, "")
                    ' The exemption code is paired with TA_DESCRI, whose description is looked up
                    ' from TA_ESENZ.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_ESENZ", Dett.Prodotto.Iva.Esenz, "", 3, "Cod.Esenzione" + CRLF + _
                                        "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" + CRLF + _
                                        "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "TA_DESCRI", Dett.Prodotto.Iva.Esenz_Desc, "", 20, "Esenzione", "TA_ESENZ", "", True, False, False, "")
                    ' The forced VAT total defaults to 0. Its caption is filled only when purchase
                    ' prices are visible.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_TOTIVA_FORZ", Dett.Prodotto.TotaleIVA_Forzata, 0, 5, NotaImportoTotIVA, "", "", False, False, False, "")

                    ' The lot defaults to "AS" followed by today's date as formatted by
                    ' ConvD_GGMMAA.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_LOTTO1", Dett.Prodotto.Lotto, "AS" & ConvD_GGMMAA(Now), 30, "Lotto" + CRLF + _
                                        "E' possibile indicare fino a due lotti di produzione" + CRLF + _
                                        "Se presente il codice lotto sarà possibile tracciare la produzione" + CRLF + _
                                        "creando relazioni tra i lotti di acquisto e di produzione", "", "", False, False, False, "")
                    ' The expiry date defaults to today plus GetGBL_MAXGG_DATASCAD days. If that
                    ' setting returns 30, a new row expires 30 days from today.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_DATA_SCADENZA", Dett.DataScadenza, Now.Date.AddDays(GetGBL_MAXGG_DATASCAD()), 10, "Data Scadenza" + CRLF + _
                                        "La scadenza determina la data massima entro la quale può essere utilizzato il prodotto" + CRLF + _
                                        "Oltre questa data il prodotto sarà da considerare indisponibile per la produzione", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NOTE_NON_CONFORMITA", Dett.NoteNonConf, "", 32000, "Note Difetti di Produzione" + CRLF + _
                                        "Note libere su cui possono essere riportati difetti di produzione o altre informazioni" + CRLF + _
                                        "Queste Informazioni saranno riportate sui movimenti di magazzino e nella gestione lotti", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NOTE", Dett.Prodotto.Note, "", 32000, "Note" + CRLF + _
                                        "Altre informazioni relative all'articolo ma non riportate su movimenti collegati" + CRLF + _
                                        "Può contenere informazioni presenti nell'XML della fattura elettronica", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MATR", Dett.Prodotto.Matr, "", 32000, "Matricole" + CRLF + _
                                        "Elenco delle matricole o dei numeri di serie dei prodotti" + CRLF + _
                                        "Riportare una matricola per ogni riga del campo e non inserire qui altre informazioni diverse dalla matricola stessa" + CRLF + _
                                        "Se indicate le matricole, il numero di righe di questo campo deve corrispondere alla quantità", "", "", False, False, False, "")
                    ' The gift flag defaults to False.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_OMAGGIO", Dett.Prodotto.Iva.Omaggio, False, 10, "Omaggio" + CRLF + _
                                        "Sulla cessione di articoli in omaggio viene addebitata solamente l'IVA", "", "", False, False, False, "")
                    ' Transport document and order references are handled only outside
                    ' accounting-only mode.
                    If Not SoloContabilita Then
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMBOL", Dett.NumDDT, 0, 10, "Rif.Int.DDT" + CRLF + _
                                            "ID del DDT Passivo che ha generato la voce di spesa", "", "", False, False, False, "")
                        ' DF_PROGRBOL is handed over with no caption, next to the internal
                        ' transport document number.
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PROGRBOL", Dett.ProgrDDT, 0, 32000, "", "", "", False, False, False, "")
                        Dim NotaRifDDT As String = "Identifica a quale documento di Trasporto fa riferimento la voce di spesa"
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_TIPOBOL_ES", Dett.RifBol.Tipo, "", 1, "Tipo DDT" + CRLF + NotaRifDDT, "", "", False, False, False, "")
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMBOL_ES", Dett.RifBol.Num, 0, 8, "Num.DDT" + CRLF + NotaRifDDT, "", "", False, False, False, "")
                        ' The transport document date defaults to DateTime.Now, time included,
                        ' whereas other date defaults use Now.Date.
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_DATABOL_ES", Dett.RifBol.Data, DateTime.Now, 10, "Data DDT" + CRLF + NotaRifDDT, "", "", False, False, False, "")

                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMORD", Dett.NumOrd, 0, 10, "Rif.Int.Ordine" + CRLF + _
                                            "Ordine di riferimento i cui estremi possono essere riportati in stampa se specificato nelle impostazioni", "", "", False, False, False, "")

                    End If

                    '---------------------------- Informazioni Sul Modificatore -------------------------------------------
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DATAULTMOD", DataUltMod, Now(), 32000, "", "", "", False, True, False, "")

                    ' The ten custom columns DF_MA_JOLLY1 to DF_MA_JOLLY10 map one to one to J1 to
                    ' J10. Each caption comes from GetGBL_MAJOLLY with the matching index.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY1", Dett.Prodotto.Jolly.J1, "", 50, GetGBL_MAJOLLY(1, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY2", Dett.Prodotto.Jolly.J2, "", 50, GetGBL_MAJOLLY(2, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY3", Dett.Prodotto.Jolly.J3, "", 50, GetGBL_MAJOLLY(3, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY4", Dett.Prodotto.Jolly.J4, "", 50, GetGBL_MAJOLLY(4, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY5", Dett.Prodotto.Jolly.J5, "", 50, GetGBL_MAJOLLY(5, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY6", Dett.Prodotto.Jolly.J6, "", 50, GetGBL_MAJOLLY(6, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY7", Dett.Prodotto.Jolly.J7, "", 50, GetGBL_MAJOLLY(7, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY8", Dett.Prodotto.Jolly.J8, "", 50, GetGBL_MAJOLLY(8, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY9", Dett.Prodotto.Jolly.J9, "", 50, GetGBL_MAJOLLY(9, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY10", Dett.Prodotto.Jolly.J10, "", 50, GetGBL_MAJOLLY(10, True), "", "", False, False, False, "")

                    ' The reverse charge exclusion flag defaults to False.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_ESCLUDI_REV_CHARGE", Dett.EscludiDaReverseCharge, False, 10, "Escludi Da Reverse Charge" + CRLF + _
                                        "Esclude questa riga dal Reverse Charge e non lo conteggia sul sezionale IVA Vendite ", "", "", False, False, False, "")

                    '---------------------------- Richieste di controllo Qualità -------------------------------------------
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CQ_DATAVERIFICA", Dett.CQ_DATAVERIFICA, #1/1/2000#, 10, "CQ Data Verifica" + CRLF + _
                                        "Data in cui è stato eseguito il controllo qualità", "", "", False, False, False, "")
                    ' Each quality-control quantity is paired with a _TC text column, matching the
                    ' DF_QTA and DF_QTA_TC pair.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CQ_QTAOK", Dett.CQ_QtaOK.Qta, 0, 9, "CQ Quantità OK" + CRLF + _
                                        "Numero di pezzi verificati che hanno superato il controllo", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CQ_QTAOK_TC", Dett.CQ_QtaOK.Qta_TC, "", 32000, "?", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CQ_QTASCARTATA", Dett.CQ_QtaScartata.Qta, 0, 9, "CQ Quantità Scartata" + CRLF + _
                                        "Numero di pezzi durante il controllo", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CQ_QTASCARTATA_TC", Dett.CQ_QtaScartata.Qta_TC, "", 32000, "?", "", "", False, False, False, "")

                    ' In Copia_TC_A_NTC mode, AddQty_TC runs after the scrapped-quantity column
                    ' and its _TC companion have been processed, using DF_ART as the article
                    ' column. It is called only for the scrapped quantity.
                    If TIPO = DBClass.TipoTrattaCampi.Copia_TC_A_NTC Then
                        CurrentWPF_ListView.AddQty_TC("DF_ART", "DF_CQ_QTASCARTATA", "DF_CQ_QTASCARTATA_TC", False)
                    End If

                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CQ_DESCRI", Dett.CQ_Descri, "", 50, "CQ Descrizione" + CRLF + _
                                        "Breve dercrizione delle operationi eseguite durante il controllo", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CQ_NOTE", Dett.CQ_Note, "", 32000, "CQ Note", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CQ_CONTROLLORE", Dett.CQ_Controllore, "", 20, "CQ Controllore" + CRLF + _
                                        "Operatore che ha eseguito il controllo Qualità", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CQ_TIPODIFETTO", Dett.CQ_TipoNC, "", 2, "CQ Difetto" + CRLF + _
                                        "Difetto riscontrato durante il controllo Qualità", "", "", False, False, False, "")

                    ' Before DF_BLOB is handled on insert, Blob is rebuilt from scratch. NumPP is
                    ' added only when it converts to a nonzero Long, padded to 8 characters by
                    ' ConvNSConZero. NoMovMag is always added.
                    If TIPO = DBClass.TipoTrattaCampi.InserisciBlob Then
                        Blob = ""
                        If Conv(Dett.Prodotto.NumPP, VariantType.Long, "") <> 0 Then CopiaInBlob("NumPP", ConvNSConZero(Dett.Prodotto.NumPP, 8))
                        CopiaInBlob("NoMovMag", Dett.Prodotto.NoMovMag)
                    End If
                    ' Blob is a shared field of the document, not of the row. Its contents
                    ' therefore depend on the packing step just above and on the unpacking step
                    ' just below.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_BLOB", Blob, "", 32000, "Varie", "", "", False, False, False, "")

                    ' On read, the extra values are unpacked after the DF_BLOB call, so
                    ' CopiaDaBlob works on whatever that call left in Blob.
                    If TIPO = DBClass.TipoTrattaCampi.LeggiBlob Then
                        Dett.Prodotto.NumPP = CLng(Conv(CopiaDaBlob("NumPP"), VariantType.Long, ""))
                        Dett.Prodotto.NoMovMag = CBool(Conv(CopiaDaBlob("NoMovMag"), VariantType.Boolean, ""))
                    End If

                    ' A zero amount is computed again as a fallback. This covers accounting-only
                    ' mode, where the recalculation above is skipped. For example, price 10 and
                    ' quantity 3 with Importo 0 becomes 30. Any error in this step is swallowed,
                    ' so it cannot reach the outer handler.
                    Try
                        If Dett.Prodotto.Importo = 0 Then
                            Dett.Prodotto.Importo = CalcolaImporto(Dett.Prodotto.Pre, Dett.Prodotto.Qta.Qta, 0)
                        End If
                    Catch ex As Exception
                    End Try

                    'riassegno l'oggetto modificato 
                    'solo necessario se di tipo value e classe della property 
                    CurrentObject = Dett

                ' Other types are handled by the base table routine, which receives only TIPO.
                ' CurrentObject is left as it is.
                Case Else
                    TrattaDettagliListaCampi_TabellaBase(TIPO)
            End Select

        Catch ex As Exception
            ' The error is reported with Err.Number, unlike the developer error above, and is not
            ' rethrown. The caller only sees that later fields were not processed.
            ErroreGestito(NomePagina, "TrattaDettagliListaCampi", Err.Number, ex.Message, Nothing)
        End Try

    End Sub


End Class
