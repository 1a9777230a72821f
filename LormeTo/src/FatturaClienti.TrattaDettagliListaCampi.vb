' Maps a customer-invoice row onto the fields of the detail list, mostly with one
' TrattaDettagliCampi call per column, for whichever pass the TIPO argument names. The row type
' comes from ValueType or from the runtime type of CurrentObject. Only FattureCliente_Riga is
' handled here, and any other type goes to TrattaDettagliListaCampi_TabellaBase. The columns and
' their captions depend on shared form state: SoloContabilita, the document type, the currency and
' several global settings. Along the way the method recomputes row amounts and fixes their sign,
' packs or unpacks extra values through the shared Blob field, and finally writes the row back
' through CurrentObject.
Imports ClsB_Base.App
Imports ClsB_Base.DBClass
Imports ClsB_Base.Grafica
Imports ClsB_Base.Global
Imports ClsB_Base.Tabelle

Imports System
Imports System.Data.SqlClient
Imports System.Windows.Threading

Partial Public Class FatturaClienti
    Inherits Documenti

#Region " Codice non Generato Automaticamente "


#Region "Campi"

#End Region

#Region "Tabelle"

    ''' <summary>
    ''' Called once per pass kind (TIPO) with the current row. CurrentObject is ByRef, so the row
    ''' handled below is handed back to the caller. ValueType lets a caller name the row type
    ''' directly; when it is empty the type is worked out from the object or from
    ''' CurrentTableDatails.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        Dim Pos As Integer
        Dim Typ As String

        ' The type is derived only when the caller passes no ValueType. A non-empty ValueType is
        ' trusted as given and skips this whole block.
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                ' Only the row detail table is known to this form. Any other CurrentTableDatails
                ' value is reported through ErroreGestito as a developer error, with the table
                ' code converted to text in the message.
                Select Case CurrentTableDatails
                    Case Table_Details_Righe
                        Dim MM As FattureCliente_Riga = Nothing
                        CurrentObject = MM
                    Case Else
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String) + ")", Nothing)
                End Select
            End If
            If CurrentObject IsNot Nothing Then
                ' The runtime type name includes its namespace, which is why the prefix stripping
                ' below is needed before matching against the Case labels.
                ValueType = CurrentObject.GetType().ToString
            End If
        End If

        ' GetType().ToString returns the namespace-qualified name, and only the part after the
        ' first dot is kept, e.g. "LormeTo.FattureCliente_Riga" gives "FattureCliente_Riga". A
        ' name with more than one dot keeps the extra prefix and falls through to Case Else.
        Pos = InStr(ValueType, ".")
        Typ = ValueType
        If Pos > 0 Then
            Typ = Mid(ValueType, Pos + 1)
        End If

        ' Typ is matched exactly, so an empty Typ or any unrecognised name takes the Case Else
        ' branch and is handled by the base table routine.
        Select Case Typ
            Case "FattureCliente_Riga"

                Dim MOV As FattureCliente_Riga = CurrentObject
                ' Marks the row table as current so that later calls, including the null-object
                ' path above, resolve to this table.
                CurrentTableDatails = Table_Details_Righe

                ' In the pass that looks for unsaved autoincrement values only DF_NUMERO is passed
                ' here, with no default or caption. The pass still continues through all the
                ' column calls below.
                If TIPO = TipoTrattaCampi.TrovaAutoincrementNonSalvati Then
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMERO", Nothing)
                End If

                Select Case TIPO
                    ' The #ID column and the invoice header values are declared only in the
                    ' first-page and settings passes. In these calls, as with PC_DESCR and
                    ' TA_DESCRI further down, a table name is passed together with True.
                    Case TipoTrattaCampi.PrimaPagina, TipoTrattaCampi.Impostazioni
                        TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMERO", Nothing, Nothing, 10, "#ID")

                        TrattaDettagliCampi(TIPO, ListFields_Details, "TF_NUMERO_ES", MOV.DatiTestata.NumDoc, 0, 7, "Numero Fattura", "FA_TFAT", "", True)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TF_DATAFAT_ES", MOV.DatiTestata.DataDoc, Now.Date, 10, "Data Fattura", "FA_TFAT", "", True)

                        TrattaDettagliCampi(TIPO, ListFields_Details, "TF_CLISPED", MOV.DatiTestata.CliSped, "", 5, "Cod.Dest.Merce", "FA_TFAT", "", True)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "TF_RAGSOC", MOV.DatiTestata.CliSped_Desc, "", 15, "Destinazione Merce", "FA_TFAT", "", True)
                End Select

                ' Accounting-only mode swaps the article, variant and unit columns for the revenue
                ' account code and its description. DF_CONTRVEN and PC_DESCR are therefore
                ' declared here in one mode and in the block further down in the other, so each
                ' mode sees them once.
                If SoloContabilita = False Then
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_ART", MOV.Prodotto.Art, "", 18, "Codice Articolo" & vbCrLf & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_DESCRART", MOV.Prodotto.DescrArt, "", 50, "Articolo" & vbCrLf & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", "", "", False, False, False, "")

                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_VAR", MOV.Prodotto.Var, "", 4, "Variante" & vbCrLf & "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se non presente si intende il prodotto finito", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_UNMIS", MOV.Prodotto.Qta.UnMis, "", 3, "U.M." & vbCrLf & "Unità di misura in cui è espressa la quantità", "", "", False, False, False, "")
                Else
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CONTRVEN", MOV.Prodotto.Contropartita, ContrDefault_Cod, 9, "Cod.Contropartita Vendite" & vbCrLf & "Conto di ricavo/spesa da movimentare nella scrittura di Prima Nota" & vbCrLf & "Viene derivato da quello indicato sulla scheda articolo ma può essere modificato dall'operatore", "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "PC_DESCR", MOV.Prodotto.Contropartita_Desc, "", 30, "Contropartita Vendite", "PC_PIANOCONTI", "", True, False, False, "")
                End If

                ' The default quantity is GBL_DEFAULTQTA for normal invoices and is forced to 1 in
                ' accounting-only mode, where a row stands for a single amount rather than a
                ' counted item.
                Dim DefQta As Integer = GBL_DEFAULTQTA
                If SoloContabilita = False Then
                Else
                    DefQta = 1
                End If

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_QTA", MOV.Prodotto.Qta.Qta, DefQta, 9, "Quantità" & vbCrLf & "Quantità della compravendita e/o del carico/scarico" & vbCrLf & "Indicare sia il valore che l'Unità di Misura (ove richiesta)", "", "", False, False, False, GetGBL_FORMAT_SINGLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_QTA_TC", MOV.Prodotto.Qta.Qta_TC, "", 32000)
                ' Only in the autoincrement pass is the list view told to link DF_ART, DF_QTA and
                ' DF_QTA_TC, so the quantity columns are wired to the article column once rather
                ' than on every data pass.
                If TIPO = TipoTrattaCampi.TrovaAutoincremento Then
                    CurrentWPF_ListView.AddQty_TC("DF_ART", "DF_QTA", "DF_QTA_TC")
                End If

                ' The five container columns take their captions from GetGBL_CONTENITORE with the
                ' number 1 to 5 and CliForDest, so the header text can vary with the destination
                ' customer.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CONTENITORE1", MOV.Prodotto.QtaContenitore1, 0, 4, GetGBL_CONTENITORE(1, CliForDest) + vbCrLf + "AlriNo prevede che al momento dell'emissione di un documento di trasporto" + vbCrLf + "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" + vbCrLf + "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CONTENITORE2", MOV.Prodotto.QtaContenitore2, 0, 4, GetGBL_CONTENITORE(2, CliForDest) + vbCrLf + "AlriNo prevede che al momento dell'emissione di un documento di trasporto" + vbCrLf + "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" + vbCrLf + "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CONTENITORE3", MOV.Prodotto.QtaContenitore3, 0, 4, GetGBL_CONTENITORE(3, CliForDest) + vbCrLf + "AlriNo prevede che al momento dell'emissione di un documento di trasporto" + vbCrLf + "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" + vbCrLf + "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CONTENITORE4", MOV.Prodotto.QtaContenitore4, 0, 4, GetGBL_CONTENITORE(4, CliForDest) + vbCrLf + "AlriNo prevede che al momento dell'emissione di un documento di trasporto" + vbCrLf + "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" + vbCrLf + "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CONTENITORE5", MOV.Prodotto.QtaContenitore5, 0, 4, GetGBL_CONTENITORE(5, CliForDest) + vbCrLf + "AlriNo prevede che al momento dell'emissione di un documento di trasporto" + vbCrLf + "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" + vbCrLf + "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto")

                Dim P_Prezzo As String = ""
                Dim P_Sconto1 As String = ""
                Dim P_Sconto2 As String = ""
                Dim P_Sconto3 As String = ""
                Dim P_Importo As String = ""
                Dim P_Importo_InEuro As String = ""
                ' When sales prices are not to be shown, every price, discount and amount caption
                ' stays an empty string and these columns get no caption text. In accounting-only
                ' mode the price column is labelled as an amount instead of a price.
                If VisualizzaPrezziVendita() = True Then
                    P_Prezzo = "Importo" & vbCrLf & "Prezzo e sconti applicati"
                    If SoloContabilita = False Then
                        P_Prezzo = "Prezzo" & vbCrLf & "Prezzo e sconti applicati"
                    End If
                    P_Sconto1 = "Sc.1" & vbCrLf & "Prezzo e sconti applicati"
                    P_Sconto2 = "Sc.2" & vbCrLf & "Prezzo e sconti applicati"
                    P_Sconto3 = "Sc.3" & vbCrLf & "Prezzo e sconti applicati"

                    P_Importo = "Importo" & vbCrLf & "Prezzo e sconti applicati"
                    P_Importo_InEuro = "Importo in Euro" & vbCrLf & "Prezzo e sconti applicati"
                End If

                ' DF_PREZZO is declared in both modes. The three discounts and the computed
                ' amounts are declared only outside accounting-only mode.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PREZZO", MOV.Prodotto.Pre.Prezzo, 0, 11, P_Prezzo, , , False, False, False, GetGBL_FORMAT_DOUBLE_S)
                If SoloContabilita = False Then
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_SC1", MOV.Prodotto.Pre.Sc1, 0, 5, P_Sconto1, , , False, False, False, "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_SC2", MOV.Prodotto.Pre.Sc2, 0, 5, P_Sconto2, , , False, False, False, "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_SC3", MOV.Prodotto.Pre.Sc3, 0, 5, P_Sconto3, , , False, False, False, "{0:n2}")

                    ' The row amount is recomputed from price, discounts and quantity on every
                    ' pass and is then negated for a credit note. For example, a computed 100.00
                    ' is stored as -100.00. Because the value is rebuilt before the sign change,
                    ' running the pass again gives -100.00 again instead of flipping the sign
                    ' back.
                    MOV.Prodotto.Importo = CalcolaImporto(MOV.Prodotto.Pre, MOV.Prodotto.Qta.Qta, 0)
                    If IsNotaDiCredito(TipoDocumento) Then
                        MOV.Prodotto.Importo = MOV.Prodotto.Importo * -1
                    End If
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPORTORIGA", MOV.Prodotto.Importo, 0, 11, P_Importo, , , False, False, False, GetGBL_FORMAT_DOUBLE)

                    ' The euro amount is converted from the already signed amount, so on a credit
                    ' note it is negative as well, using the form's Valuta.
                    MOV.Prodotto.Importo_InEuro = ConvertiValutaEuro(MOV.Prodotto.Importo, Valuta)
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPORTORIGA_INEURO", MOV.Prodotto.Importo_InEuro, 0, 11, P_Importo_InEuro, , , False, False, False, GetGBL_FORMAT_DOUBLE)
                End If

                ' Commission amounts are negated on a credit note only when positive. For example,
                ' 5.00 becomes -5.00, and on a later pass -5.00 fails the > 0 test and stays
                ' -5.00, so repeated passes never toggle the sign.
                If IsNotaDiCredito(TipoDocumento) Then
                    If MOV.Prodotto.Pre.ImpProvvAg > 0 Then
                        MOV.Prodotto.Pre.ImpProvvAg = MOV.Prodotto.Pre.ImpProvvAg * -1
                    End If
                    If MOV.Prodotto.Pre.ImpProvvSub > 0 Then
                        MOV.Prodotto.Pre.ImpProvvSub = MOV.Prodotto.Pre.ImpProvvSub * -1
                    End If
                End If

                Dim P_ProvvAg As String = ""
                Dim P_ImpProvvAg As String = ""
                Dim P_ProvvSub As String = ""
                Dim P_ImpProvvSub As String = ""

                Dim P_ImpProvv_Segnalatore As String = ""
                ' The commission columns get captions only when commissions are enabled globally,
                ' sales prices are visible and the form is not in accounting-only mode. Otherwise
                ' they are declared with empty captions.
                If GetGBL_PROVVIGIONI() And VisualizzaPrezziVendita() And (SoloContabilita = False) Then
                    P_ProvvAg = "% Provv.Agente" & vbCrLf & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    P_ImpProvvAg = "Imp.Provv.Agente" & vbCrLf & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    P_ProvvSub = "% Provv.Subagente" & vbCrLf & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                    P_ImpProvvSub = "Imp.Provv.Subagente" & vbCrLf & "Percentuale/Importo di provvigione sulla vendita dell'articolo"

                    P_ImpProvv_Segnalatore = "Imp.Provv.Segnalatore" & vbCrLf & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
                End If

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PROVVAG", MOV.Prodotto.Pre.ProvvAg, 0, 5, P_ProvvAg, , , False, False, False, "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPPROVVAG", MOV.Prodotto.Pre.ImpProvvAg, 0, 11, P_ImpProvvAg, , , False, False, False, GetGBL_FORMAT_DOUBLE_S)

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PROVVSUB", MOV.Prodotto.Pre.ProvvSub, 0, 5, P_ProvvSub, , , False, False, False, "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPPROVVSUB", MOV.Prodotto.Pre.ImpProvvSub, 0, 11, P_ImpProvvSub, , , False, False, False, GetGBL_FORMAT_DOUBLE_S)

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPPROVV_SEGNALATORE", MOV.Prodotto.ImpProvv_Segnalatore, 0, 11, P_ImpProvv_Segnalatore, , , False, False, False, GetGBL_FORMAT_DOUBLE_S)

                ' The VAT rate defaults to PercIvaDefault, and the non-deductible percentage
                ' defaults to the global setting for sales invoices.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PERCIVA", MOV.Prodotto.Iva.PercIVA, PercIvaDefault, 5, "% IVA" & vbCrLf & "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e delle scritture contabili" & vbCrLf & "Deve essere indicata solo se diversa dal regime di IVA ordinario", , , False, False, False, "{0:n2}")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_PERCINDED", MOV.Prodotto.Iva.PercINDED, GetGBL_IVAINDETR_SUFATTUREATTIVE, 5, "% IVA 'InDetr.'" & vbCrLf & "La detrazione IVA sulle fatture di vendita può essere utilizzato da soggetti come le associazioni sportive" & vbCrLf & "in applicazione del regime forfettario ex Legge n. 398/1991")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_ESENZ", MOV.Prodotto.Iva.Esenz, "", 3, "Cod.Esenzione" & vbCrLf & "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbCrLf & "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella", "", "", False, False, False, "")
                TrattaDettagliCampi(TIPO, ListFields_Details, "TA_DESCRI", MOV.Prodotto.Iva.Esenz_Desc, "", 20, "Esenzione", "TA_ESENZ", "", True, False, False, "")
                ' DF_TOTIVA_ADD1CENT is a Boolean flag with default False. Its caption text
                ' describes adding one cent to the computed VAT to round the document total.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_TOTIVA_ADD1CENT", MOV.Prodotto.TotaleIVA_Add1Cent, False, 10, "Somma 1 cent al calcolo dell'IVA" & vbCrLf & "Permette di sommare 1 cent all'IVA calcolata in modo da generare un documento con importo totale arrotondato all'Euro (per i privati)", "", "", False, False, False, "")

                Dim P_LOTTO1 As String = ""
                ' The lot column caption is set only when lots are enabled globally and the form
                ' is not in accounting-only mode. The column itself is declared in every case.
                If GetGBL_LOTTI() And SoloContabilita = False Then
                    P_LOTTO1 = "Lotto" & vbCrLf & "E' possibile indicare fino a due lotti di produzione" & vbCrLf & "Se presente il codice lotto sarà possibile tracciare la produzione" & vbCrLf & "creando relazioni tra i lotti di acquisto e di produzione"
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_LOTTO1", MOV.Prodotto.Lotto, "", 30, P_LOTTO1, "", "", False, False, False, "")

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_IMPCONAI", MOV.Prodotto.ImpConai, 0, 11, "Imp.Conai" & vbCrLf & "Il costo del contributo CONAI viene calcolato in relazione all'imballo associato al prodotto" & vbCrLf & "Al cliente è possibile addebitare una percentuale del costo totale del contributo" & vbCrLf & "Sulla riga del documento vengono calcolati, ma sono modificabili, il contributo totale e quanto addebitato al cliente", , , False, False, False, GetGBL_FORMAT_DOUBLE_S)
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_TOTCONTRCONAI", MOV.Prodotto.TotContrConai, 0, 11, "Costo Conai Totale" & vbCrLf & "Il costo del contributo CONAI viene calcolato in relazione all'imballo associato al prodotto" & vbCrLf & "Al cliente è possibile addebitare una percentuale del costo totale del contributo" & vbCrLf & "Sulla riga del documento vengono calcolati, ma sono modificabili, il contributo totale e quanto addebitato al cliente", , , False, False, False, GetGBL_FORMAT_DOUBLE_S)

                If SoloContabilita = False Then
                    ' The ten free-use columns take their captions from GetGBL_MAJOLLY with the
                    ' numbers 1 to 10 and are left out entirely in accounting-only mode.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY1", MOV.Prodotto.Jolly.J1, "", 50, GetGBL_MAJOLLY(1, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY2", MOV.Prodotto.Jolly.J2, "", 50, GetGBL_MAJOLLY(2, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY3", MOV.Prodotto.Jolly.J3, "", 50, GetGBL_MAJOLLY(3, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY4", MOV.Prodotto.Jolly.J4, "", 50, GetGBL_MAJOLLY(4, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY5", MOV.Prodotto.Jolly.J5, "", 50, GetGBL_MAJOLLY(5, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY6", MOV.Prodotto.Jolly.J6, "", 50, GetGBL_MAJOLLY(6, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY7", MOV.Prodotto.Jolly.J7, "", 50, GetGBL_MAJOLLY(7, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY8", MOV.Prodotto.Jolly.J8, "", 50, GetGBL_MAJOLLY(8, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY9", MOV.Prodotto.Jolly.J9, "", 50, GetGBL_MAJOLLY(9, True), "", "", False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MA_JOLLY10", MOV.Prodotto.Jolly.J10, "", 50, GetGBL_MAJOLLY(10, True), "", "", False, False, False, "")
                End If

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_ARTICOLI_ACCESSORI", MOV.Prodotto.Articoli_Accessori, "", 32000, "Articoli Accessori" & vbCrLf & "Elenco degli articoli accessori al prodotto venduto o prodotto" & vbCrLf & "Sulle vendite/acquisti gli accessori non vengono caricati/scaricati dal magazzino," & vbCrLf & "se si desidera movimentare il magazzino inserire gli accessori su un'altra riga, come se si trattasse di articolo autonomo." & vbCrLf & "In produzione invece gli accessori vengono scalati dal magazzino come fossero componenti facente parte la distinta base")
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_MATR", MOV.Prodotto.Matr, "", 32000, "Matricole" & vbCrLf & "Elenco delle matricole o dei numeri di serie dei prodotti" & vbCrLf & "Riportare una matricola per ogni riga del campo e non inserire qui altre informazioni diverse dalla matricola stessa" & vbCrLf & "Se indicate le matricole, il numero di righe di questo campo deve corrispondere alla quantità", , , False, False, False, "")

                If SoloContabilita = False Then
                    Dim P_ContPart As String = ""
                    Dim P_ContPartDescr As String = ""
                    ' In normal mode the revenue account columns get captions only when accounting
                    ' is enabled globally. The account code still defaults to ContrDefault_Cod, as
                    ' in the accounting-only branch above.
                    If GetGBL_CONTABILITA() Then
                        P_ContPart = "Cod.Contropartita Vendite" & vbCrLf & "Conto di ricavo/spesa da movimentare nella scrittura di Prima Nota" & vbCrLf & "Viene derivato da quello indicato sulla scheda articolo ma può essere modificato dall'operatore"
                        P_ContPartDescr = "Contropartita Vendite"
                    End If

                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CONTRVEN", MOV.Prodotto.Contropartita, ContrDefault_Cod, 9, P_ContPart, , , False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "PC_DESCR", MOV.Prodotto.Contropartita_Desc, "", 30, P_ContPartDescr, "PC_PIANOCONTI", "", True, False, False, "")
                End If

                If SoloContabilita = False Then
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NOTE", MOV.Prodotto.Note, "", 32000, "Note" & vbCrLf & "Note libere da stampare di seguito alla descrizione della voce di spesa" & vbCrLf & "Possono contenere la descrizione aggiuntiva dell'articolo o altre informazioni", , , False, False, False, "")
                End If
                ' DF_CLI is filled from the form's CliForDest rather than from the row, so every
                ' row carries the current destination customer. It is passed with True in the same
                ' position as DATAULTMOD.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_CLI", CliForDest, "", 5, "", "", "", False, True, False, "")

                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_OMAGGIO", MOV.Prodotto.Iva.Omaggio, False, 10, "Omaggio" & vbCrLf & "Sulla cessione di articoli in omaggio viene addebitata solamente l'IVA", , , False, False, False, "")
                ' DF_NONSTAPREZZO is passed only a default of False and a size, with no caption.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NONSTAPREZZO", MOV.NonStampaPrezzo, False, 32000)

                If SoloContabilita = False Then
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_DIPENDENTE", MOV.Dipendente, "", 20, "Agente Interno" & vbCrLf & "Persona interna che ha gestito la vendita, l'intervento o la consegna", , , False, False, False, "")

                    Dim Mess_DF_IDDOCDESTINAZIONE As String = "Identifica a quale documento fa riferimento la vendita" & vbCrLf & "Gli estremi del documento di trasporto vengono riportati sulla stampa"
                    ' The caption of DF_RIFRICFISC encodes its values, 0 for a transport document
                    ' and 1 for a fiscal receipt. The DF_TIPOBOL, DF_NUMBOL, DF_TIPOBOLEXT and
                    ' DF_DATABOL columns that follow share one help text built once in
                    ' Mess_DF_IDDOCDESTINAZIONE.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_RIFRICFISC", MOV.RifRicFisc, 0, 8, "Rif.Tipo Doc.(0=DDT/1=Ric.Fisc.)" & vbCrLf & Mess_DF_IDDOCDESTINAZIONE, , , False, False, False, "")

                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_TIPOBOL", MOV.RifBol.Tipo, "", 1, "Serie DDT" & vbCrLf & Mess_DF_IDDOCDESTINAZIONE, , , False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMBOL", MOV.RifBol.Num, 0, 8, "Num.DDT" & vbCrLf & Mess_DF_IDDOCDESTINAZIONE, , , False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_TIPOBOLEXT", MOV.RifBol.TipoBolExt, "", 50, "Estensione Num.DDT" & vbCrLf & Mess_DF_IDDOCDESTINAZIONE, , , False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_DATABOL", MOV.RifBol.Data, Now.Date, 10, "Data DDT" & vbCrLf & Mess_DF_IDDOCDESTINAZIONE, , , False, False, False, "")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "DF_NUMORD", MOV.NumOrd, 0, 10, "Rif.Int.Ordine" & vbCrLf & "Ordine di riferimento i cui estremi possono essere riportati in stampa se specificato nelle impostazioni")
                End If

                ' DATAULTMOD is bound to the form's DataUltMod with Now as default, keeping the
                ' time of day, unlike the date-only defaults that use Now.Date.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DATAULTMOD", DataUltMod, Now, 32000, "", "", "", False, True, False, "")

                ' When moving grid values to the database, Blob is cleared and refilled before the
                ' DF_BLOB call so that the call sees only this row's values. NumPP is stored only
                ' when non-zero, as an 8-character string via ConvNSConZero; RifAmm and NoMovMag
                ' are always stored.
                If TIPO = TipoTrattaCampi.PassaggioGridAlDB Then
                    Blob = ""
                    If Conv(MOV.Prodotto.NumPP, VariantType.Long) <> 0 Then
                        CopiaInBlob("NumPP", ConvNSConZero(MOV.Prodotto.NumPP, 8))
                    End If
                    CopiaInBlob("RifAmm", MOV.Prodotto.RiferimentoAmministrazione)
                    CopiaInBlob("NoMovMag", MOV.Prodotto.NoMovMag)
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "DF_BLOB", Blob, "", 32000, "Varie")

                ' When moving database values to the grid, the three extra values are read back
                ' only after the DF_BLOB call, mirroring the write pass, which fills Blob before
                ' that call. Each value is converted back to its own type: Long, String and
                ' Boolean.
                If TIPO = TipoTrattaCampi.PassaggioDBAGrid Then
                    MOV.Prodotto.NumPP = CLng(Conv(CopiaDaBlob("NumPP"), VariantType.Long))
                    MOV.Prodotto.RiferimentoAmministrazione = CStr(Conv(CopiaDaBlob("RifAmm"), VariantType.String))
                    MOV.Prodotto.NoMovMag = CBool(Conv(CopiaDaBlob("NoMovMag"), VariantType.Boolean))
                End If

                Try
                    ' The amount is rebuilt when it is still zero. This covers accounting-only
                    ' mode, where the recomputation above is skipped. Any exception from
                    ' CalcolaImporto is swallowed, so the amount keeps its current value and the
                    ' row is still handed back.
                    If MOV.Prodotto.Importo = 0 Then
                        MOV.Prodotto.Importo = CalcolaImporto(MOV.Prodotto.Pre, MOV.Prodotto.Qta.Qta, 0)
                    End If
                Catch ex As Exception
                End Try

                ' The row, with its recomputed amounts and any values unpacked from Blob, is
                ' returned to the caller through the ByRef parameter.
                CurrentObject = MOV
            Case Else
                ' Every type other than the invoice row, including an empty Typ, is delegated to
                ' the base table routine with only the pass kind.
                TrattaDettagliListaCampi_TabellaBase(TIPO)
        End Select

    End Sub

#End Region

#End Region

End Class
