' Manages saving, numbering, deletion and row building for customer delivery notes (DDT). Rows
' come from customer order lines, from a purchased-items list, or from exploding bills of
' materials. When Salva runs, it calls Salva_Start, the base hooks and Salva_Stop, writes the
' header totals with a direct UPDATE and, for printed notes, rebuilds the linked stock movement.
' W_Numero, Stampata/OldStampata and RifMovMag are shared by every path. The document number comes
' from the "BO" progressive, and the stock movement key comes from the "MM" progressive.
Imports ClsB_Base

Partial Public Class DDTClienti
    Inherits Documenti

    'CAMPI SPECIFICI CLIENTI

    Private Sub OLD_AggiungiRigaDaRigaOrdinePerLavorazione_Ricorsivo(ByVal ClsMaga As Maga, ByVal Ordine As OrdineClienti, ByVal RigaOrdine As OrdiniCliente_Riga, ByVal QtaCons As GEA_Quantita, Optional ByVal EsplodiDistinta As Boolean = False, Optional ByVal Livello As Integer = 1)
        'Aggiunge una Riga DDTCliente_Riga a partire da Riga Ordine
        Dim ClsDDTRiga As New DDTCliente_Riga
        ' Indent prefix for descriptions, one space per level above 1: Livello 3 runs the loop for
        ' 2 and 3, giving two spaces.
        Dim Codice As String = ""
        Dim clsDistBase As Maga_DistintaBase
        Dim i As Integer
        Try
            For i = 2 To Livello
                Codice &= " "
            Next

        Catch ex As Exception
        End Try

        ' Each component of the article's bill of materials becomes a row, with its per-unit
        ' quantity multiplied by the delivered quantity.
        For Each clsDistBase In ClsMaga.DistintaBases

            Dim ClsMagaFiglio As New Maga(clsDistBase.CodFiglio, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

            ' A component that has its own bill of materials is only expanded when EsplodiDistinta
            ' is set. Otherwise it is added as a plain row.
            If EsplodiDistinta And ClsMagaFiglio.DistintaBases.Count > 0 Then
                ClsDDTRiga.Prodotto.DescrArt = Codice + "- " + ClsMagaFiglio.Descri + " (" + Conv(clsDistBase.CodFiglio, VariantType.String, "") + ")"
                DDTCliente_Righe.Add(ClsDDTRiga)

                'Per il Prodotto Padre: moltiplico Peso Unitario Netto e Qta
                Dim ClsTmpQta As GEA_Quantita = Gea.GEAQTA_Moltiplica(QtaCons, clsDistBase.Qta)
                ' Recurses one level deeper with the multiplied quantity, so grandchildren get
                ' parent qty × child qty × grandchild qty.
                OLD_AggiungiRigaDaRigaOrdinePerLavorazione_Ricorsivo(ClsMagaFiglio, Ordine, RigaOrdine, ClsTmpQta, EsplodiDistinta, Livello + 1)

                ClsMagaFiglio.IsSottoScorta(ClsTmpQta.Qta,
                                            ClsTmpQta.Qta_TC, "", Magaz, True, True)
            Else

                Dim ClsTmpRigaDDT As New DDTCliente_Riga

                ClsTmpRigaDDT.Prodotto.Art = clsDistBase.CodFiglio
                ClsTmpRigaDDT.Prodotto.DescrArt = Codice & ClsMagaFiglio.Descri
                ClsTmpRigaDDT.Prodotto.Qta = Gea.GEAQTA_Moltiplica(QtaCons, clsDistBase.Qta)
                DDTCliente_Righe.Add(ClsTmpRigaDDT)

                'MAGAZ: SCARICAMENTO QTA dal Magazzino per NO Distinta Base
                ClsMagaFiglio.IsSottoScorta(ClsTmpRigaDDT.Prodotto.Qta.Qta, ClsTmpRigaDDT.Prodotto.Qta.Qta_TC, "", Magaz, True, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies an order line into a new DDT row for the delivered quantity QtaCons and appends it to
    ''' DDTCliente_Righe. Returns 0 on success and 212 if any step throws, in which case no row is
    ''' added.
    ''' </summary>
    Public Function AggiungiRigaDaRigaOrdine(ByVal Ordine As OrdineClienti,
                                             ByVal RigaOrdine As OrdiniCliente_Riga,
                                             ByVal QtaCons As GEA_Quantita) As Long
        Try
            Dim ClsDDTRiga As New DDTCliente_Riga

            ClsDDTRiga.SetDefault()

            ' The product is taken from the order line first and then replaced by a copy whose
            ' quantities and container counts are recalculated for a partial delivery of QtaCons.
            ClsDDTRiga.Prodotto = RigaOrdine.Prodotto
            ClsDDTRiga.Prodotto = Gea.RigaProdotto_CopiaQta_CalcoloQtaContenitoriPerImportParziali(ClsDDTRiga.Prodotto, QtaCons)

            'Riporto i Riferimenti dell'Ordine a DDT
            ClsDDTRiga.Prodotto.Iva = CalcolaIVAdaRigaDocImportato(RigaOrdine.Prodotto, Ordine.Iva)
            ClsDDTRiga.Prodotto.Lotto = RigaOrdine.Prodotto.Lotto
            ' Expiry date is today plus the configured maximum days, not a date taken from the
            ' order line.
            ClsDDTRiga.DataScadenza = Now.Date.AddDays(Gea.GetGBL_MAXGG_DATASCAD())

            ' For a company name containing this text, the note copied from the order is blanked
            ' before the balance text below is appended.
            If InStr(UCase(COMPANY_NAME), "CLIENTE ESEMPIO") > 0 Then
                'il cliente non vuole evidenziare l'ID dell'ordine in questione
                ClsDDTRiga.Prodotto.Note = ""
            End If

            'STAMPA EVASIONE ORDINE
            If Gea.GetGBL_DDT_STAMPA_SALDOORDINE() Then
                Dim TmpString As String = " Posiz.Vs.Ord."
                ' Saldo when the ordered quantity does not exceed the delivered quantity on the
                ' order line, Acconto otherwise: ordered 10 with 10 delivered gives "Saldo
                ' Posiz.Vs.Ord.", and ordered 10 with 4 delivered gives "Acconto Posiz.Vs.Ord.".
                If Conv(RigaOrdine.Prodotto.Qta.Qta, VariantType.Single, "") <= Conv(RigaOrdine.QtaCons.Qta, VariantType.Single, "") Then
                    TmpString = "Saldo" & TmpString
                Else
                    TmpString = "Acconto" & TmpString
                End If
                ' A line break is inserted only when a note already exists, so the balance text
                ' never starts with an empty line.
                If Conv(ClsDDTRiga.Prodotto.Note, VariantType.String, "") <> "" Then
                    ClsDDTRiga.Prodotto.Note &= vbNewLine
                End If
                ClsDDTRiga.Prodotto.Note &= TmpString
            End If

            ClsDDTRiga.NumOrd = Ordine.Numero

            ' The packaging contribution is recalculated on the copied product before the row is
            ' stored.
            CalcolaConai(ClsDDTRiga.Prodotto)

            DDTCliente_Righe.Add(ClsDDTRiga)

        Catch ex As Exception
            Return 212
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Reads the progressive under key "BO" of TA_PRGEST and stores it in W_Numero as well as
    ''' returning it. Salva_SettaProprietaClasse treats a result of 0 as a failed command.
    ''' </summary>
    Private Function AssegnaProgr() As String
        'Recupero numero progressivo da tabella dei progressivi
        W_Numero = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "BO", True, 0, 0)
        Return W_Numero
    End Function

    ''' <summary>
    ''' Builds a viewing DDT from a list of purchased items. A new number is assigned and the rows
    ''' are replaced only if at least one item has a non-zero quantity. Returns the current
    ''' W_Numero, or 0 if anything throws.
    ''' </summary>
    Public Function DDTVisione_Acquistato(ByVal ListaArticoli As Collection) As Long
        'Crea un DDTCliente con Tutti gli acquisti fatti da UN cliente / Totali Filtrati e Dettagliati
        Dim ClsDoc As GEA_ListaArticoli_DaDocumenti
        Dim ClsQta As GEA_Quantita
        Try

            Dim MovimentatoAQta As Boolean = False
            ' Stops at the first item with a non-zero quantity. A list of all zeros leaves the
            ' document untouched.
            For Each ClsDoc In ListaArticoli
                ClsQta = New GEA_Quantita
                ClsQta = ClsDoc.QTA
                If (ClsDoc.QTA.Qta <> 0) Then
                    MovimentatoAQta = True
                    Exit For
                End If
            Next
            If MovimentatoAQta Then
                W_Numero = AssegnaProgr()

                Stampata = False
                OldStampata = False
                ' The document gets the sales causale, and its old rows are cleared before the
                ' import fills them again.
                Causale = Gea.GetGBL_CAUSALI_VENDITA()
                ClearCollection(DDTCliente_Righe)

                DDTVisione_Importa(ListaArticoli)
            End If

        Catch ex As Exception
            Return 0
        End Try

        Return W_Numero

    End Function

    ''' <summary>
    ''' Turns the rows currently loaded into a brand-new document with a fresh number, today's dates
    ''' and no order references, then saves it with details. Returns the new number, or 0 if either
    ''' block throws or Salva reports an error.
    ''' </summary>
    Public Function CreaNuovoDocumento() As Long
        Try
            W_Numero = AssegnaProgr()

            Stampata = False
            OldStampata = False
            Fatturata = False

            ' Series and number start empty, and the base save flow assigns the real numbering.
            Num_Es.Serie = ""
            Num_Es.Numero = 0

            Num_Es.Data = Now.Date
            InizioTrasp = Now
            DataCons = Now

            Dim luogo As String = Gea.GetGBL_LUOGO_CARICO_MERCE()
            ' The loading place falls back to the company city, so the field reads "<place>, "
            ' followed by today's date as text.
            If luogo = "" Then luogo = GetCOMPANY_CITY()
            Trasp_LuogoData_Compilazione = luogo + ", " + Conv(Now.Date, VariantType.String, "")

            ' A zero movement reference makes the next save allocate a fresh stock movement key.
            RifMovMag = 0

        Catch ex As Exception
            Return 0
        End Try

        Try
            Dim i As Integer
            Dim Entry As DDTCliente_Riga
            Dim TmpRighe As New Collection

            ClearCollection(TmpRighe)
            i = 0
            ' Every row loses its order number and gets its packaging contribution recalculated,
            ' because the new document is no longer tied to any order.
            For Each Entry In DDTCliente_Righe
                Entry.NumOrd = 0
                CalcolaConai(Entry.Prodotto)
                i = i + 1
                TmpRighe.Add(Entry)
            Next
            DDTCliente_Righe = TmpRighe

            ' Saves with details and stock movement enabled. Any positive error code makes the
            ' method return 0.
            If Salva(True, Nothing, Nothing, 0, True, True) > 0 Then Return 0
        Catch ex As Exception
            Return 0
        End Try

        Return W_Numero
    End Function

    ''' <summary>
    ''' Save hook that fills derived header fields before the base class writes the record. Without
    ''' an explicit Return, the success path yields 0, the Integer default.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If W_Numero = 0 Then
            W_Numero = AssegnaProgr()
            ' A number still at 0 after reading the progressive aborts the save with
            ' DbCommandFailed.
            If W_Numero = 0 Then Return ErrInt.DbCommandFailed
        End If

        'Allineamento Cap-ZIP
        AllineamentoCapZIP()

        'Sincronizzazione Progressivo Numerazione
        Num_Es.Anno = Num_Es.Data.Year
        Dim Forza As Boolean = True

        Dim Causa As CausaleMagazzino = Gea.GetCausaleMagazzino(Causale)
        ' Only causales flagged as sales mark the note as still to be invoiced. Every other
        ' causale clears the flag.
        If Causa.VENDITA Then
            DaFatturare = True
        Else
            DaFatturare = False
        End If

        'MOVIMENTAZIONE MAGAZZINO all'atto del Salva
        If bMovMag Then
            ' The movement key is allocated once from "MM" and then kept, so later saves update
            ' the same movement instead of creating new ones.
            If RifMovMag = 0 Then
                RifMovMag = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MM", True, 0, 0)
            End If
        End If

        ' For payment types meaning paid or offset, totals are recomputed first so the advance
        ' equals the current invoice total.
        If Pagam = Gea.GetGBL_PAGAM_PAGATO() Or Pagam = Gea.GetGBL_PAGAM_ACOMPENSAZIONE() Then
            Me.Valorizza()
            AnticipoPagato = TotFat 'EURO Acconto Pagato
        End If

        Operatore = GetSiglaOperatore()
        DataUltMod = Now
    End Function

    ''' <summary>
    ''' Post-write hook that runs after the header is saved. A printed note gets its totals
    ''' recomputed. An unprinted note that was printed before has its stock movement and archive
    ''' removed.
    ''' </summary>
    Protected Overrides Function Salva_EseguiMetodiClasse() As Integer

        If Stampata Then
            Valorizza()
        Else
            'rendo temporanea la registrazione di magazzino generata con la fatturazione
            If OldStampata Then
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, RendiTemporanea())
            End If
        End If

        Return DBCLASS_ULTERR
    End Function

    ''' <summary>
    ''' Removes what printing produced: the document archive entry, when that feature is on, and the
    ''' stock movement RifMovMag. Returns the movement deletion result, or 0 when the note is not in
    ''' the "was printed, now unprinted" state.
    ''' </summary>
    Private Function RendiTemporanea() As Integer
        If Stampata = False And OldStampata = True Then

            'CANCELLO GED
            If Gea.GetGBL_GED() Then
                Dim ClsGED As New GED_Documenti(GetGEDKey(""), Me)
                ClsGED.Elimina(GetGEDKey(""), False)
            End If

            'CANCELLO MOV MAG
            Dim ClsMovMag As New MovimentoMagazzino(RifMovMag, True, Nothing, Me, Nothing, Nothing)
            Return ClsMovMag.Elimina(RifMovMag, Nothing, True, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Main save. It checks the feature level, writes the header and optionally the rows, stores
    ''' the VAT totals with a direct UPDATE and, for printed notes, rebuilds the stock movement.
    ''' Returns the accumulated error code from Salva_Stop, or 213 when more than one row is refused
    ''' by the feature check.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NumInp As Long = 0, Optional ByVal SaveDetails As Boolean = False, Optional ByVal MovimentareMagazzino As Boolean = True) As Integer
        If GeaPRM.IsPremiumVersion(False, False, "DDTClienti_Salva") = False Then
            If DDTCliente_Righe.Count > 1 Then
                ValidateOnError = False
                ValidateError = ""
                ErroreValidazione("Funzioni Premium non Attive (max 1 riga)" & vbNewLine & vbNewLine &
                             "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno", "")
                ExecuteWinCmd(VENDOR_SITE_SERVICES & "#ASSANN", "", False, True)
                Return 213
            End If
        End If

        ' A non-zero NumInp forces the document number before the save starts.
        If NumInp <> 0 Then W_Numero = NumInp

        'Aggiorno i Totali Documenti
        If Not Exist Then Gea.GBL_TOTALI_NUMDDT += 1

        ' Salva_Start must come before the rows and totals are written, and each exit below goes
        ' through Salva_Stop with the accumulated error.
        Salva_Start(NoVerify, DBM, LabelValidate)

        If SaveDetails Then
            'Salvo le RIGHE del DDTCliente!
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveDDTCliente_Righe(NumInp))
        End If

        ' A failed row save ends the save here, before totals and stock movement are touched.
        If DBCLASS_ULTERR > 0 Then
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Salva_Stop(DBCLASS_ULTERR))
            Return DBCLASS_ULTERR
        End If

        'Aggiornare i totali su tabella DDT!
        Valorizza()
        'Qui ci sono i totali da salvare a DB aziendale!
        Dim TmpImponibileEuro As Double = Me.TotImpon + Me.TotCodiciEsenzioni
        ' Taxable amount includes exempt-code amounts: TotImpon 100 plus TotCodiciEsenzioni 20
        ' stores 120 in TB_IMPONVAL.
        Dim TmpImpostaEuro As Double = Me.TotImpos
        ' The lira columns hold the same amounts converted from the document currency, and they
        ' are filled in addition to the currency columns.
        Dim TmpImponibileLire As Double = Gea.ConvertiValutaEuro(TmpImponibileEuro, Me.Valuta)
        Dim TmpImpostaLire As Double = Gea.ConvertiValutaEuro(TmpImpostaEuro, Me.Valuta)
        'LEGACY LETTURE Dati TOTALI sono per forza in lire !!!
        Dim Sql As String = "UPDATE " & Me.Table & " SET " &
            "TB_IMPONVAL = " & DBFunct.CSQL(TmpImponibileEuro, ConvSQL.TipoDouble, False) & ", " &
            "TB_IMPOSVAL = " & DBFunct.CSQL(TmpImpostaEuro, ConvSQL.TipoDouble, False) & ", " &
            "TB_IMPONLIRE = " & DBFunct.CSQL(TmpImponibileLire, ConvSQL.TipoDouble, False) & ", " &
            "TB_IMPOSLIRE = " & DBFunct.CSQL(TmpImpostaLire, ConvSQL.TipoDouble, False) &
            " WHERE TB_NUMERO = " & DBFunct.CSQL(Me.W_Numero, ConvSQL.TipoLong, False)
        ' A failed UPDATE only adds to the error code and shows a message. The stock movement step
        ' below still runs.
        Me.DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DBFunct.ExecuteSQL(Sql, DBC_Command, "", DBC_CN, False, False, , , False, , "", True, False))
        If Me.DBCLASS_ULTERR > 0 Then
            Me.ErroreValidazione("Totali DDT non salvati. Il database può essere danneggiato.", "")
        End If

        'NUOVA GESTIONE DELLA MOVIMENTAZIONE DEI DDT
        If Stampata = True Then
            'se presente riferimento al docmento, effettuo variazione movimento magazzino
            If bMovMag And MovimentareMagazzino Then
                ' With no movement key, the user is warned and DbInsertFailed is accumulated, but
                ' the save still ends normally through Salva_Stop.
                If Me.RifMovMag = 0 Then
                    'AVVISO E SALVO LO STESSO
                    ErroreValidazione(Traduci("Non è stato possibile generare il movimento di magazzino", GlobalLanguage.MovMag_NonGenerato, True, True, False), "")
                    DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
                Else

                    Dim CausaleMag As CausaleMagazzino = Gea.GetCausaleMagazzino(Me.Causale)

                    Dim OkMovMag As Boolean = False
                    ' Loads the existing movement for RifMovMag, and its header is overwritten
                    ' from the note's date, number, causale, warehouses and project.
                    Dim ClsMovMag As New MovimentoMagazzino(RifMovMag, False, Nothing, Me, Nothing, Nothing)

                    ClsMovMag.DataMov = Me.Num_Es.Data
                    ClsMovMag.NumDoc = Me.Num_Es
                    ClsMovMag.Causale = Me.Causale

                    ClsMovMag.MagazProv = Me.Magaz
                    ClsMovMag.MagazDest = Me.CliForDest
                    ClsMovMag.Progetto = Me.Progetto

                    ' Movement rows are rebuilt from scratch on every save, so earlier rows never
                    ' accumulate.
                    ClearCollection(ClsMovMag.MovimentiMagazzino_Righe)
                    Dim Riga As New MovimentiMagazzino_Riga
                    Dim ClsDDTCliRiga As DDTCliente_Riga
                    For Each ClsDDTCliRiga In DDTCliente_Righe
                        ' Only rows with an article, a non-zero quantity and no stock-exclusion
                        ' flag move stock. Description-only rows are skipped.
                        If Conv(ClsDDTCliRiga.Prodotto.Art, VariantType.String, "") <> "" And Not ClsDDTCliRiga.Prodotto.Qta.Qta = 0 _
                            And Conv(ClsDDTCliRiga.Prodotto.NoMovMag, VariantType.Boolean, "") = False Then

                            OkMovMag = True

                            Riga.Art = ClsDDTCliRiga.Prodotto.Art
                            Riga.Var = ClsDDTCliRiga.Prodotto.Var

                            Riga.Magaz = Me.Magaz
                            ' The first row unloads the quantity from the note's warehouse, with
                            ' the destination as the counterpart.
                            Riga.MagazCon = Me.CliForDest

                            Riga.QtaCar = Gea.GEAQTA_SetQta(Riga.QtaCar, 0, "")
                            Riga.QtaScar = ClsDDTCliRiga.Prodotto.Qta

                            Riga.NumPP = ClsDDTCliRiga.Prodotto.NumPP
                            Riga.Lotto = ClsDDTCliRiga.Prodotto.Lotto
                            Riga.Matricole = ClsDDTCliRiga.Prodotto.Matr
                            Riga.Note = ClsDDTCliRiga.Prodotto.Note
                            ClsMovMag.MovimentiMagazzino_Righe.Add(Riga)

                            ' For causales that also load stock, a second row loads the same
                            ' quantity into the destination warehouse, with the source as the
                            ' counterpart.
                            If CausaleMag.Carico Then
                                'Accodo doppia riga ?ES: TU>CL>OF con CliForDest=TU>>>>CL
                                'Scarico da TU per mettere a disposizione dei clienti
                                'Carico su CL per scaricarsi al momento della COSTRUZIONE/Produzione
                                Riga.Art = ClsDDTCliRiga.Prodotto.Art
                                Riga.Var = ClsDDTCliRiga.Prodotto.Var
                                Riga.Magaz = Me.CliForDest
                                Riga.MagazCon = Me.Magaz
                                Riga.QtaCar = ClsDDTCliRiga.Prodotto.Qta
                                Riga.QtaScar = Gea.GEAQTA_SetQta(Riga.QtaScar, 0, "")
                                Riga.Lotto = ClsDDTCliRiga.Prodotto.Lotto
                                Riga.Matricole = ClsDDTCliRiga.Prodotto.Matr
                                Riga.Note = ClsDDTCliRiga.Prodotto.Note
                                If Conv(Riga.Art, VariantType.String, "") <> "" Then
                                    ClsMovMag.MovimentiMagazzino_Righe.Add(Riga)
                                End If
                            End If
                        End If
                    Next

                    ' When no row qualified, the existing movement is deleted instead of being
                    ' saved empty.
                    If OkMovMag Then
                        ClsMovMag.Salva(True, Nothing, Nothing, 0, True)
                    Else
                        ClsMovMag = New MovimentoMagazzino(Me.RifMovMag, False, Nothing, Me, Nothing, Nothing)
                        ClsMovMag.Elimina(Me.RifMovMag, Nothing, True, Nothing)
                    End If
                End If
            End If
        End If

        Return Salva_Stop(DBCLASS_ULTERR)

    End Function

    ''' <summary>
    ''' Passes the products of all rows to the assembly creation. The note records the source DDT:
    ''' series "A", number 15 gives "Rif.DDT N.A15 del " followed by the date.
    ''' </summary>
    Public Function CreaAssemblaggioLivello1() As Long
        'Crea le Nuove Righe Documento
        Dim NewCollDocRig As New Collection
        ClearCollection(NewCollDocRig)

        Dim ClsDDTCli_Rig As DDTCliente_Riga
        For Each ClsDDTCli_Rig In DDTCliente_Righe
            Dim Documento_Riga As Documenti_Riga = ClsDDTCli_Rig.Prodotto
            NewCollDocRig.Add(Documento_Riga)
        Next

        Dim NoteCreazione As String = "Rif.DDT N." + Conv(Me.Num_Es.Serie, VariantType.String, "") + Conv(Me.Num_Es.Numero, VariantType.String, "") + " del " + Conv(Me.Num_Es.Data, VariantType.String, "")

        ' The date goes through Conv and CDate so the assembly gets a Date value, dated on the
        ' note's own date.
        Return Gea.Documenti_CreaAssemblaggio(Me, CDate(Conv(Me.Num_Es.Data, VariantType.Date, "")), Magaz, NoteCreazione, Progetto, NewCollDocRig)
    End Function

    ''' <summary>
    ''' Replaces each row whose article is in CodiciDaEsplodere and whose quantity is positive with
    ''' its bill-of-materials components, priced from the price list. Row order is kept, and any
    ''' exception leaves the current rows in place.
    ''' </summary>
    Public Sub EsplodiDistintaBase(ByVal CodiciDaEsplodere As ArrayList)
        Dim ColOldDocumenti As Collection

        Try


            Dim ColNewDocRighe As New Collection
            Dim NewRiga As DDTCliente_Riga
            Dim OldRiga As DDTCliente_Riga
            ClearCollection(ColNewDocRighe)

            Dim EsplodoRiga As Boolean
            For Each OldRiga In Me.DDTCliente_Righe

                EsplodoRiga = False
                ' Rows with zero or negative quantity are never exploded, even when their article
                ' is listed.
                If OldRiga.Prodotto.Qta.Qta > 0 Then
                    For Each CodiceDaEsplodere As String In CodiciDaEsplodere
                        If Conv(CodiceDaEsplodere, VariantType.String, "") = Conv(OldRiga.Prodotto.Art, VariantType.String, "") Then
                            EsplodoRiga = True
                            Exit For
                        End If
                    Next
                End If

                If EsplodoRiga = False Then
                    ColNewDocRighe.Add(OldRiga)
                Else
                    ColOldDocumenti = Gea.Documenti_EsplodiDistintaBase(OldRiga.Prodotto, True)

                    ' If the explosion returns no components, the original row is kept rather than
                    ' dropped.
                    If ColOldDocumenti.Count < 1 Then
                        ColNewDocRighe.Add(OldRiga)
                    Else
                        Dim OldDocImp As Documenti_Riga
                        For Each OldDocImp In ColOldDocumenti

                            NewRiga = New DDTCliente_Riga
                            NewRiga.SetDefault()
                            NewRiga.Prodotto = OldDocImp
                            ' Each component is priced by article, variant and quantity, so
                            ' quantity-based price breaks apply.
                            NewRiga.Prodotto.Pre = LeggiListinoCompleto(OldDocImp.Art, OldDocImp.Var, OldDocImp.Qta.Qta, Nothing)
                            ColNewDocRighe.Add(NewRiga)
                        Next
                    End If
                End If


            Next
            ' The rebuilt collection replaces the rows only after all of them are processed, and
            ' the list view is flagged as touched.
            DDTCliente_Righe = ColNewDocRighe
            LoadListView_RowManagement_Accesso_Avvenuto = True


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the note with its rows, undoing the stock movement and archive entry of a note that
    ''' was printed before. Returns 213 when refused by the feature check, an error when the note is
    ''' currently printed, and otherwise the accumulated error code.
    ''' </summary>
    Public Function Elimina(ByVal NumInp As Long, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        ValidateOnError = False
        ValidateError = ""
        If GeaPRM.IsPremiumVersion(False, False, "DDTClienti_Elimina") = False Then
            ErroreValidazione("Funzioni Premium non Attive" & vbNewLine & vbNewLine &
                             "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno", "")
            ExecuteWinCmd(VENDOR_SITE_SERVICES & "#ASSANN", "", False, True)
            Return 213
        End If

        Elimina_Start(LabelValidate)
        W_Numero = NumInp

        ' A printed note cannot be deleted until printing is cancelled.
        If Stampata Then
            DBCLASS_ULTERR = ErrInt.DbDeleteFailed
            ErroreValidazione("Cancellazione impossibile. Il documento risulta stampato e non sarà possibile eliminarlo se prima non si esegua 'Annulla Stampa'", "")
            Return DBClassErrore(DBCLASS_ULTERR)
        Else
            If OldStampata Then
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, RendiTemporanea())
            End If

            If DeleteDetails Then
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteDDTCliente_Righe(W_Numero))
            End If

            DBCLASS_ULTERR = Elimina_Stop(DBCLASS_ULTERR)
            If DBCLASS_ULTERR = 0 Then
                ' After a successful delete of a note without an extension, the numbering
                ' progressive is rolled back. Series key "BS" is used when there is no series,
                ' otherwise "C" plus the series, so series "A" uses "CA".
                If Num_Es.Ext = "" Then
                    'SE CANCELLO LA RIGA CON NUM PIU ELEVATO, RIPORTO INDIETRO IL PROGRESSIVO
                    Dim Serie As String = "BS"
                    If Num_Es.Serie <> "" Then Serie = "C" & Num_Es.Serie
                    EliminaDoc_RiportaIndietroProgressivo(Serie, Num_Es.Anno, Num_Es.Numero)
                End If
            End If

            Return DBCLASS_ULTERR
        End If
    End Function

    ''' <summary>
    ''' Exposes the internal number W_Numero, set by AssegnaProgr or by NumInp in Salva and Elimina.
    ''' </summary>
    Public ReadOnly Property Numero() As Long
        Get
            Return W_Numero
        End Get

    End Property

End Class
