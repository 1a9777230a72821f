' Imports a customer's open orders into this invoice, adds professional-fund rows from a settings
' memo, and expands bill-of-materials articles into their components. ImportaOrdiniClientiCompleti
' first lists the open orders for the billing customer and asks the user to pick one number or "T"
' for all. It then reads them again with the same query and appends rows for each order, either
' one per order row or grouped into lump-sum rows with a closing total. It also adds the order's
' packing, transport and assembly costs to the invoice's own SpImb, SpTrasp and SpMontaggio and
' writes the order back. Both import methods end by saving the invoice and return 0 when Salva
' succeeds, or W_Numero otherwise.
Option Strict Off
Option Explicit On

Partial Public Class FatturaClienti
    Inherits Documenti



    'Class FatturaClienti
    '-----------------------------------------------------------------------------
    Public Function ImportaOrdiniClientiCompleti() As Long

        ' Riga_Fattura is created per order at the reference-row step, then reset with SetDefault
        ' and refilled before each row it is used to add.
        Dim Riga_Fattura As FattureCliente_Riga
        ' Per order, TotaleAcorpo collects the amounts folded into lump-sum rows plus the document
        ' costs; a positive total produces the closing "TOTALE A CORPO" row.
        Dim TotaleAcorpo As Double

        ' Reset on each call; it gathers per-order notes (different payment terms, orders skipped
        ' on error) for the caller to show.
        ImportazioneOrdini_Warning = ""

        ' Every early exit, and a failed final save, returns W_Numero; only a successful save
        ' returns 0.
        If CliForFat = "" Then
            ClsB_Base.Global.Messaggio("Cliente mancante", "", True, False, False)
            Return W_Numero
        End If

        ' The customer record is needed later because MAIRIGHEACORPO decides whether order rows
        ' are copied one by one or grouped.
        Dim Anagr As Anag = Gea.GetAnag(ClsB_Base.Global.Conv(CliForFat, VariantType.String, ""))
        If Not Anagr.Exist Then
            ClsB_Base.Global.Messaggio("Anagrafica non riconosciuta", "", True, False, False)
            Return W_Numero
        End If

        '.................... elenco ordini da importare
        Dim SQL As String = "SELECT * FROM OR_TESTATA "
        ' The same SQL string is extended with the order filter further down and reused for the
        ' import pass, so listing and import share these filters: billing customer, order type and
        ' not yet fulfilled.
        SQL &= " WHERE TO_CLIFAT = " & ClsB_Base.DBFunct.CSQL(CliForFat, ClsB_Base.ConvSQL.Stringa, False)
        SQL &= " AND TO_TIPO = " & ClsB_Base.DBFunct.CSQL(Gea.GetGBL_TIPOORDINE_ORDINE_PERRICERCA(), ClsB_Base.ConvSQL.Stringa, False)
        SQL &= " AND TO_EVASO = " & ClsB_Base.DBFunct.CSQL(False, ClsB_Base.ConvSQL.Booleano, False)

        ' In this first pass StrIns holds one prompt line at a time, and Num counts the open
        ' orders found.
        Dim StrIns As String = ""
        Dim Num As Integer = 0
        Dim Del_Strg As String = ClsB_Base.Global.Traduci("Inserire l'ID dell'ordine da importare", ClsB_Base.Global.GlobalLanguage.Italiano, True, True, False)
        Dim StrIns_DISP As String = Del_Strg & vbCrLf
        StrIns_DISP &= "T - Tutti" & vbCrLf
        ' Each prompt line reads "internal number - Ord.N. external number del date"; the internal
        ' TO_NUMERO on the left is what the user must type.
        Dim Dr As ClsB_Base.DBReader = New ClsB_Base.DBReader(Nothing, Nothing, SQL, False, Nothing, True)
        While Dr.Read()
            StrIns &= ClsB_Base.Global.Conv(Dr.FieldValue("TO_NUMERO"), VariantType.String, "") & " - "
            StrIns &= "Ord.N." & ClsB_Base.Global.Conv(Dr.FieldValue("TO_NUMERO_ES"), VariantType.String, "") & " del "
            StrIns &= ClsB_Base.Global.Conv(Dr.FieldValue("TO_DATAORD"), VariantType.String, "")
            StrIns_DISP &= StrIns & vbCrLf
            StrIns = "" : Num += 1
        End While : Dr.Close() : Dr = Nothing
        ' With no open orders the user is told and nothing is imported or saved.
        If Num = 0 Then
            ClsB_Base.Global.Messaggio("Nessun documento trovato", "", True, False, False)
            Return W_Numero
        End If

        ' StrIns is reused as the error text shown when the answer is neither a listed number nor
        ' T.
        StrIns = Del_Strg & vbCrLf
        StrIns &= "Deve essere selezionato il numero sulla sinistra della riga oppure 'T' per evadere tutti gli ordini"
        Dim Ordine As Long = -1
        ' The suggested answer is "T"; an empty answer returns without importing anything.
        Dim sImp As String = ClsB_Base.GlobalF35.Wpf_InputBox(StrIns_DISP, "Importa Ordini", "T", False)

        If sImp = "" Then
            Return W_Numero
        ElseIf ClsB_Base.Global.Conv(sImp, VariantType.Long, "") > 0 Then
            ' A numeric answer is accepted only if the text "<number> - " occurs in the prompt.
            If InStr(StrIns_DISP, sImp & " - ") = 0 Then
                ClsB_Base.Global.Messaggio(StrIns, "", True, False, False)
                Return W_Numero
            End If
            Ordine = ClsB_Base.Global.Conv(sImp, VariantType.Long, "")

        ElseIf UCase(sImp) <> "T" Then
            ClsB_Base.Global.Messaggio(StrIns, "", True, False, False)
            Return W_Numero
        End If

        ' Ordine stays -1 when T is chosen, so the TO_NUMERO filter is added only for a single
        ' chosen order.
        If Ordine > 0 Then
            SQL &= " AND TO_NUMERO = " & ClsB_Base.DBFunct.CSQL(Ordine, ClsB_Base.ConvSQL.Intero, False)
        End If

        Num = 0
        Dr = New ClsB_Base.DBReader(Nothing, Nothing, SQL, False, Nothing, True)
        While Dr.Read()
            Num += 1
            Dim NumOrdineImportato As Long = ClsB_Base.Global.Conv(Dr.FieldValue("TO_NUMERO"), VariantType.Long, "")
            ' An error on one order skips the rest of that order. Rows already added for it are
            ' removed, its costs are restored, it is listed in the warnings and the next order is
            ' still read.
            Dim NumRigheFattura As Integer = FattureCliente_Righe.Count
            ' These costs are saved before the order because they are both increased by the order
            ' and zeroed when folded into lump-sum rows; the Catch puts them back.
            Dim SpImb_Prec As Double = SpImb
            Dim SpTrasp_Prec As Double = SpTrasp
            Dim SpMontaggio_Prec As Double = SpMontaggio
            Try
                '17.11.11 correzione errore di importazione cliente che non salvava correttamente
                Dim Ordine_Cliente As OrdineClienti = New OrdineClienti(NumOrdineImportato, True, Nothing, Nothing, Nothing, Nothing)
                If Ordine_Cliente.Exist Then
                    ' A payment mismatch only adds a warning; the order is still imported and the
                    ' invoice keeps its own Pagam.
                    If ClsB_Base.Global.Conv(Ordine_Cliente.Pagam, VariantType.String, "") <> ClsB_Base.Global.Conv(Pagam, VariantType.String, "") Then
                        ImportazioneOrdini_Warning &= "Ord.n." & ClsB_Base.Global.Conv(Ordine_Cliente.Num_Es.Numero, VariantType.String, "") & " : Pagamento diverso" & vbCrLf
                    End If

                    'Spese Trasporto e Imballo
                    SpImb += ClsB_Base.Global.Conv(Ordine_Cliente.SpImb, VariantType.Double, "")
                    ' Order costs are added to the invoice totals; in grouped mode they are then
                    ' moved into TotaleAcorpo and zeroed below.
                    SpTrasp += ClsB_Base.Global.Conv(Ordine_Cliente.SpTrasp, VariantType.Double, "")
                    SpMontaggio += ClsB_Base.Global.Conv(Ordine_Cliente.SpMontaggio, VariantType.Double, "")

                    ' In workshop mode plate and km come from the first imported order that has
                    ' them, and only while the invoice's own values are empty or zero.
                    If Gea.GetGBL_AUTOFFICINE() Then
                        If ClsB_Base.Global.Conv(CLERK_TARGA, VariantType.String, "") = "" Then CLERK_TARGA = Ordine_Cliente.CLERK_TARGA
                        If ClsB_Base.Global.Conv(CLERK_KM, VariantType.Long, "") = 0 Then CLERK_KM = Ordine_Cliente.CLERK_KM
                    End If

                    '-- RIGA COMMENTO A PREZZO ZERO CHE RIPORTA IL RIFERIMENTO ALL'ORDINE
                    Riga_Fattura = New FattureCliente_Riga()
                    ' The zero-price reference row is added only when this setting is on;
                    ' Riga_Fattura is created either way, so the steps below always have an
                    ' object.
                    If Gea.GetGBL_DDT_STAMPA_RIGARIFORDINE() Then
                        Riga_Fattura.SetDefault()
                        Riga_Fattura.Prodotto.DescrArt = getDescrizioneRifOrdine(Ordine_Cliente)
                        Riga_Fattura.Prodotto.Qta.UnMis = ""
                        Riga_Fattura.NumOrd = NumOrdineImportato
                        'La copia NON E' A CORPO, serve a dare riferimento
                        FattureCliente_Righe.Add(Riga_Fattura)
                    End If

                    'prepara a contenere il totale a corpo
                    TotaleAcorpo = 0
                    ' These flags record which costs went into the total, so the total row can
                    ' note them as included.
                    Dim RigaCorpo1 As Boolean = False
                    Dim RigaCorpo2 As Boolean = False
                    Dim RigaCorpo3 As Boolean = False

                    Riga_Fattura.SetDefault()
                    ' prima_riga_corpo tells whether a lump-sum row is open in Riga_Fattura;
                    ' OrdineClienti_Righe collects the order's rows to write back after the loop.
                    Dim prima_riga_corpo As Boolean = False
                    Dim OrdineClienti_Righe As Collection = New Collection
                    ClsB_Base.Global.ClearCollection(OrdineClienti_Righe)

                    For Each RigaOrdine As OrdiniCliente_Riga In Ordine_Cliente.OrdiniCliente_Righe
                        ' For such customers each row with remaining quantity becomes one invoice
                        ' row at that quantity, with VAT from CalcolaIVAdaRigaDocImportato; rows
                        ' with nothing left are skipped, and TotaleAcorpo stays 0, so no total row
                        ' is made.
                        If Anagr.MAIRIGHEACORPO Then
                            'solo il prezzo della rigaordine
                            If RigaOrdine.QtaRim.Qta > 0 Then
                                'La riga di ORDINE e quella di FATTURA coincidono
                                Riga_Fattura.Prodotto = RigaOrdine.Prodotto
                                Riga_Fattura.Prodotto.Qta = RigaOrdine.QtaRim
                                Riga_Fattura.NumOrd = NumOrdineImportato
                                Riga_Fattura.Prodotto.Iva = CalcolaIVAdaRigaDocImportato(RigaOrdine.Prodotto, Ordine_Cliente.Iva)
                                FattureCliente_Righe.Add(Riga_Fattura)
                            End If
                        Else
                            ' Otherwise the article record decides grouping: an article with
                            ' RIGHEACORPO opens a new lump-sum row, and any other article is
                            ' folded into the open one.
                            Dim Art As Maga = New Maga(RigaOrdine.Prodotto.Art, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

                            ' The test is also true for the order's first row, whatever its
                            ' article, so that row always opens the first group.
                            If Art.RIGHEACORPO Or prima_riga_corpo = False Then
                                ' Closing the previous group: its amount and the current costs go
                                ' into TotaleAcorpo, and the row is added with zero prices and
                                ' amounts, so its value appears only in the total row. Example:
                                ' SpImb 10, SpTrasp 20 and group amount 100 give 130, and
                                ' RigaCorpo1 and RigaCorpo2 are set.
                                If prima_riga_corpo Then
                                    'chiude la riga a corpo precedente sommando le spese del documento
                                    TotaleAcorpo += SpImb
                                    TotaleAcorpo += SpTrasp
                                    TotaleAcorpo += SpMontaggio

                                    If SpImb > 0 Then RigaCorpo1 = True
                                    If SpTrasp > 0 Then RigaCorpo2 = True
                                    If SpMontaggio > 0 Then RigaCorpo3 = True

                                    ' Zeroing makes each cost count once per order; later groups
                                    ' add nothing more for it.
                                    SpImb = 0
                                    SpTrasp = 0
                                    SpMontaggio = 0

                                    TotaleAcorpo += Riga_Fattura.Prodotto.Importo

                                    Riga_Fattura.Prodotto.Pre.Prezzo = 0
                                    Riga_Fattura.Prodotto.Pre.Sc1 = 0
                                    Riga_Fattura.Prodotto.Pre.Sc2 = 0
                                    Riga_Fattura.Prodotto.Pre.Sc3 = 0
                                    Riga_Fattura.Prodotto.Importo = 0
                                    Riga_Fattura.Prodotto.Importo_InEuro = 0

                                    Riga_Fattura.NumOrd = NumOrdineImportato '16062010  messo per evitare il raggruppamento su GROUP OrdineCliente.Numero
                                    FattureCliente_Righe.Add(Riga_Fattura)
                                End If

                                prima_riga_corpo = True
                                ' The new group starts from the order row at its remaining
                                ' quantity.
                                Riga_Fattura.SetDefault()
                                Riga_Fattura.Prodotto = RigaOrdine.Prodotto
                                Riga_Fattura.Prodotto.Qta = RigaOrdine.QtaRim

                            Else
                                'la riga di ordine non e` a corpo: somma l'importo alla riga a corpo corrente
                                Dim Spo As Double
                                ' Folding a row: the open row's amount and the new row's amount at
                                ' remaining quantity are summed, and the open row's unit price
                                ' becomes sum divided by its quantity. Example: quantity 2 with
                                ' amount 100, plus 50, gives A10 150 and price 75.
                                Spo = Gea.CalcolaImporto(Riga_Fattura.Prodotto.Pre, Riga_Fattura.Prodotto.Qta.Qta, 0)
                                Dim Spo_New As Double
                                Spo_New = Gea.CalcolaImporto(RigaOrdine.Prodotto.Pre, RigaOrdine.QtaRim.Qta, 0)

                                'A10 = somma degli importi
                                Dim A10 As Double = ClsB_Base.Global.Conv(Spo, VariantType.Double, "") + ClsB_Base.Global.Conv(Spo_New, VariantType.Double, "")

                                ' This avoids a division by zero; a group row with zero quantity
                                ' is priced as one unit.
                                If Riga_Fattura.Prodotto.Qta.Qta = 0 Then Riga_Fattura.Prodotto.Qta.Qta = 1

                                'prezzo unitario ricavato dalla quantita` della riga a corpo
                                A10 = ClsB_Base.Global.Arrotonda(ClsB_Base.Global.Conv(A10, VariantType.Double, "") / ClsB_Base.Global.Conv(Riga_Fattura.Prodotto.Qta.Qta, VariantType.Single, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
                                Riga_Fattura.Prodotto.Pre.Prezzo = ClsB_Base.Global.Conv(A10, VariantType.Double, "")
                                Riga_Fattura.Prodotto.Iva = Ordine_Cliente.Iva
                                Riga_Fattura.Prodotto.Pre.Sc1 = 0
                                Riga_Fattura.Prodotto.Pre.Sc2 = 0
                                Riga_Fattura.Prodotto.Pre.Sc3 = 0
                                Riga_Fattura.Prodotto.Pre.ProvvAg = RigaOrdine.Prodotto.Pre.ProvvAg
                                Riga_Fattura.Prodotto.Pre.ProvvSub = RigaOrdine.Prodotto.Pre.ProvvSub

                                ' Commission amounts accumulate across folded rows, while the
                                ' commission rates above take the last folded row's values.
                                Riga_Fattura.Prodotto.Pre.ImpProvvAg += RigaOrdine.Prodotto.Pre.ImpProvvAg
                                Riga_Fattura.Prodotto.Pre.ImpProvvSub += RigaOrdine.Prodotto.Pre.ImpProvvSub
                                Riga_Fattura.Prodotto.Importo = Gea.CalcolaImporto(Riga_Fattura.Prodotto.Pre, Riga_Fattura.Prodotto.Qta.Qta, 0)
                                'aggiorna come valore in euro
                                Riga_Fattura.Prodotto.Importo_InEuro = Gea.ConvertiValutaEuro(Riga_Fattura.Prodotto.Importo, Me.Valuta)

                            End If
                        End If

                        ' Every order row, imported or skipped, gets QtaCons from its Prodotto.Qta
                        ' as it stands after the steps above and is kept for the write-back.
                        RigaOrdine.QtaCons = RigaOrdine.Prodotto.Qta
                        OrdineClienti_Righe.Add(RigaOrdine)
                    Next

                    ' After the loop the last open group is closed in the same way as inside the
                    ' loop.
                    If prima_riga_corpo Then
                        TotaleAcorpo += SpImb
                        TotaleAcorpo += SpTrasp
                        TotaleAcorpo += SpMontaggio
                        If SpImb > 0 Then RigaCorpo1 = True
                        If SpTrasp > 0 Then RigaCorpo2 = True
                        If SpMontaggio > 0 Then RigaCorpo3 = True

                        SpImb = 0
                        SpTrasp = 0
                        SpMontaggio = 0

                        'aggiunge al totale a corpo l'importo della riga fattura
                        TotaleAcorpo += Riga_Fattura.Prodotto.Importo

                        Riga_Fattura.Prodotto.Pre.Prezzo = 0
                        Riga_Fattura.Prodotto.Pre.Sc1 = 0
                        Riga_Fattura.Prodotto.Pre.Sc2 = 0
                        Riga_Fattura.Prodotto.Pre.Sc3 = 0
                        Riga_Fattura.Prodotto.Importo = 0
                        Riga_Fattura.Prodotto.Importo_InEuro = 0

                        Riga_Fattura.NumOrd = NumOrdineImportato '16062010  messo per evitare il raggruppamento su GROUP OrdineCliente.Numero

                        FattureCliente_Righe.Add(Riga_Fattura)

                    End If

                    ' The total row has quantity 1, with price and amount both equal to
                    ' TotaleAcorpo, plus one "compreso" note line per cost included.
                    If TotaleAcorpo > 0 Then
                        Riga_Fattura.SetDefault()
                        Riga_Fattura.Prodotto.DescrArt = "    TOTALE A CORPO "
                        Riga_Fattura.Prodotto.Qta.UnMis = ""
                        Riga_Fattura.Prodotto.Qta.Qta = 1
                        Riga_Fattura.Prodotto.Qta.Qta_TC = "1"
                        Riga_Fattura.Prodotto.Pre.Prezzo = ClsB_Base.Global.Conv(TotaleAcorpo, VariantType.Double, "")
                        Riga_Fattura.Prodotto.Importo = ClsB_Base.Global.Conv(TotaleAcorpo, VariantType.Double, "")
                        Riga_Fattura.Prodotto.Importo_InEuro = Gea.ConvertiValutaEuro(Riga_Fattura.Prodotto.Importo, Me.Valuta)
                        Riga_Fattura.NumOrd = NumOrdineImportato
                        Riga_Fattura.Prodotto.Iva = Ordine_Cliente.Iva
                        Riga_Fattura.Prodotto.Note = ""
                        If RigaCorpo1 Then
                            Riga_Fattura.Prodotto.Note &= "    IMBALLO compreso " & vbCrLf
                        End If
                        If RigaCorpo2 Then
                            Riga_Fattura.Prodotto.Note &= "    TRASPORTO compreso " & vbCrLf
                        End If
                        If RigaCorpo3 Then
                            Riga_Fattura.Prodotto.Note &= "    MONTAGGIO compreso " & vbCrLf
                        End If
                        FattureCliente_Righe.Add(Riga_Fattura)
                    End If
                    ' Replacing the order's rows and saving stores the QtaCons values; a save
                    ' error goes to the Catch like any other.
                    Ordine_Cliente.OrdiniCliente_Righe = OrdineClienti_Righe

                    Ordine_Cliente.Salva(True, Nothing, Nothing, 0, True)

                End If
            Catch EX As Exception
                ' VB Collections are 1-based, so removing index Count drops the last row until
                ' only those present before this order remain.
                While FattureCliente_Righe.Count > NumRigheFattura
                    FattureCliente_Righe.Remove(FattureCliente_Righe.Count)
                End While
                SpImb = SpImb_Prec : SpTrasp = SpTrasp_Prec : SpMontaggio = SpMontaggio_Prec
                ImportazioneOrdini_Warning &= "Ord.n." & ClsB_Base.Global.Conv(NumOrdineImportato, VariantType.String, "") & " : non importato - " & EX.Message & vbCrLf
            End Try
        End While : Dr.Close() : Dr = Nothing


        ' After all orders, the order references are set and the invoice is saved once.
        SetRiferimentoOrdineAcquisto()

        If Salva(True, Nothing, Nothing, 0, True, 0, True) > 0 Then
            Return 0
        Else
            Return W_Numero
        End If
    End Function


    ''' <summary>
    ''' Each line of the GBL_CASSAPROF_DESCRI memo is a ';'-separated record: column 1 description,
    ''' column 2 percentage and column 4 row type.
    ''' </summary>
    Public Function ImportaRigheCasseProf() As Long
        Dim NumRighe As Integer = ClsB_Base.Global.NRigheCampoMemo(Gea.GetGBL_CASSAPROF_DESCRI())
        For i As Integer = 1 To NumRighe
            Dim Descrizione As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Gea.GetGBL_CASSAPROF_DESCRI(), i, 1, ";"), VariantType.String, "")
            Dim Percentuale As Single = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Gea.GetGBL_CASSAPROF_DESCRI(), i, 2, ";"), VariantType.Single, "")
            Dim TipoRiga As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Gea.GetGBL_CASSAPROF_DESCRI(), i, 4, ";"), VariantType.String, "")
            ' "R" is normalized to "RIT", and any description containing "RITENUT" in any case is
            ' also treated as a withholding, whatever column 4 says.
            If TipoRiga = "R" Then TipoRiga = "RIT"
            If InStr(UCase(Descrizione), "RITENUT") > 0 Then TipoRiga = "RIT"

            ' Amount = base from GetTotXCalcoloRitenute times the percentage / 100, rounded with
            ' sValuta_Arrotondamento. Example: base 1000 at 4 gives 40, or -40 for a withholding.
            Dim ImportoRiga As Double = GetTotXCalcoloRitenute()
            ImportoRiga = ClsB_Base.Global.Arrotonda(ImportoRiga * ClsB_Base.Global.Conv(Percentuale, VariantType.Single, "") / 100, sValuta_Arrotondamento, False)
            Try
                Dim Riga_Fattura As New FattureCliente_Riga
                Riga_Fattura.SetDefault()
                Riga_Fattura.Prodotto.Art = ""
                Riga_Fattura.Prodotto.DescrArt = Descrizione
                Riga_Fattura.Prodotto.Qta.Qta = 1
                Riga_Fattura.Prodotto.Qta.Qta_TC = "1"
                'la ritenuta e` fuori campo IVA e va in detrazione
                If UCase(TipoRiga) = "RIT" Then
                    ' A withholding row keeps a marker and the full memo line in Matr, is out of
                    ' VAT scope and has its amount made negative.
                    Riga_Fattura.Prodotto.Matr = "RITCP;" & ClsB_Base.Global.RigaCampoMemo(Gea.GetGBL_CASSAPROF_DESCRI(), i)
                    Riga_Fattura.Prodotto.Iva.Esenz = Gea.GBL_ESENZ_FUORICAMPO
                    ImportoRiga *= -1
                End If
                ' A contribution row stores its marker, the memo line and the base amount used in
                ' Matr.
                If UCase(TipoRiga) = "CON" Then Riga_Fattura.Prodotto.Matr = "CONCP;" & ClsB_Base.Global.RigaCampoMemo(Gea.GetGBL_CASSAPROF_DESCRI(), i) & ";" & ClsB_Base.Global.Conv(GetTotXCalcoloRitenute(), VariantType.String, "")
                Riga_Fattura.Prodotto.Pre.Prezzo = ClsB_Base.Global.Conv(ImportoRiga, VariantType.Double, "")
                Riga_Fattura.Prodotto.Importo = ClsB_Base.Global.Conv(ImportoRiga, VariantType.Double, "")
                Riga_Fattura.Prodotto.Importo_InEuro = Gea.ConvertiValutaEuro(Riga_Fattura.Prodotto.Importo, Me.Valuta)
                FattureCliente_Righe.Add(Riga_Fattura)
            Catch ex As Exception
            End Try
        Next

        ' As for order import, 0 means the invoice was saved and W_Numero means it was not.
        If Salva(True, Nothing, Nothing, 0, True, 0, True) > 0 Then
            Return 0
        Else
            Return W_Numero
        End If
    End Function


    ''' <summary>
    ''' Rebuilds the row collection in order: rows whose article is in CodiciDaEsplodere and whose
    ''' quantity is positive are replaced by their components, and all others are kept as they are.
    ''' </summary>
    Public Sub EsplodiDistintaBase(ByVal CodiciDaEsplodere As ArrayList)
        Try
            Dim Righe As New Collection
            ClsB_Base.Global.ClearCollection(Righe)
            For Each R As FattureCliente_Riga In FattureCliente_Righe
                Dim ListaCod As String

                Dim Esplodi As Boolean = False
                If R.Prodotto.Qta.Qta > 0 Then
                    For Each ListaCod In CodiciDaEsplodere
                        ' Codes are compared as strings, exactly, and the first match stops the
                        ' search.
                        If ClsB_Base.Global.Conv(ListaCod, VariantType.String, "") = ClsB_Base.Global.Conv(R.Prodotto.Art, VariantType.String, "") Then
                            Esplodi = True : Exit For
                        End If
                    Next
                End If
                'le righe con quantita` zero non vengono esplose
                If Esplodi = False Then
                    Righe.Add(R)
                Else
                    ' If the bill of materials yields no rows, the original row is kept.
                    Dim rd As Collection = Gea.Documenti_EsplodiDistintaBase(R.Prodotto, True)
                    'se la distinta base non esiste aggiunge la riga normale
                    If rd.Count < 1 Then
                        Righe.Add(R)
                    Else
                        'ogni componente viene accodato con il prezzo letto dal listino
                        For Each r2 As Documenti_Riga In rd
                            Dim Riga_Fattura As New FattureCliente_Riga
                            Riga_Fattura.SetDefault()
                            Riga_Fattura.Prodotto = r2
                            ' Each component's price comes from LeggiListinoCompleto for its
                            ' article, variant and quantity, replacing whatever price the
                            ' expansion returned.
                            Riga_Fattura.Prodotto.Pre = LeggiListinoCompleto(r2.Art, r2.Var, r2.Qta.Qta, Nothing)
                            Righe.Add(Riga_Fattura)
                        Next
                    End If
                End If
            Next
            ' The collection is replaced only after the whole loop, so an exception leaves the
            ' original rows untouched and is ignored.
            FattureCliente_Righe = Righe
            LoadListView_RowManagement_Accesso_Avvenuto = True
        Catch ex As Exception
        End Try
    End Sub


End Class
