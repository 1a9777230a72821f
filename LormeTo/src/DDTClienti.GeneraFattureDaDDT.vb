' Turns pending customer delivery notes into sales invoices. GeneraFattureDaDDT first logs
' unprinted notes that would otherwise be billable, and on the desktop it lets the user cancel. It
' then reads printed, unbilled notes in a fixed sort order and collects consecutive ones into a
' group until a key field changes. Each closed group goes to
' GeneraFattureDaDDT_Veloce_CreaNewFatt, which builds one FatturaClienti from the group's notes,
' saves it and calls GeneraFatture_MarcaDDTComeFatturato for each note. Problems are written to a
' shared log file rather than raised, and on the desktop that log is opened when anything failed.
Imports ClsB_Base
Imports ClsB_Base.Global

Partial Public Class DDTClienti
    Inherits LormeTo.Documenti

#Region "Members"

#End Region

    ''' <summary>
    ''' Success or failure shows only through the log file and, on the desktop, the opened log. An
    ''' empty TipoFatturaGenerata falls back to the global invoice type, and an empty FileLogDDT
    ''' falls back to a dated file in the log folder. CliFat and SoloCausale, when not empty,
    ''' restrict both queries to one billed customer and one causal code.
    ''' </summary>
    Sub GeneraFattureDaDDT(ByVal TipoFatturaGenerata As String, ByVal ADataDDT As DateTime, ByVal DataFattura As DateTime,
                           Optional ByVal SoloCausale As String = "", Optional ByVal CliFat As String = "", Optional ByVal FileLogDDT As String = "", _
                           Optional ByVal ProgressBar As Object = Nothing, Optional ByVal SetTransaction As Boolean = True)
        Dim Cmq As String, Cliente As String

        If TipoFatturaGenerata = "" Then
            TipoFatturaGenerata = Gea.GetGBL_TIPOFATTURA_FATTURA
        End If

        ' The default log file name carries today's date as yyyymmdd, and any existing file of
        ' that name is deleted, so a second run on the same day replaces the first run's log. A
        ' log path given by the caller is not deleted.
        If FileLogDDT = "" Then
            FileLogDDT = ClsB_Base.Global.GetPath_Log & "\" & "GeneraFatture_" & ClsB_Base.Global.ConvD_AAAAMMGG(Now) & ".txt"
            ClsB_Base.IO.IOKill(FileLogDDT, True)
        End If

        Dim Cmq_Errori As String = ""
        Dim ClientiErratoRecupero As String = ""
        Dim FatturaTerminataConErrori As Boolean = False
        Dim Contatore As Integer = 0

        ' The join to AN_ANAG on the billed customer code is what lets both queries skip customers
        ' flagged for manual invoicing through AN_FATTMANUALE.
        Dim stringa_join As String = Table
        stringa_join = DBFunct.DBCreaJoin(stringa_join, "AN_ANAG", Table & ".TB_CLIFAT = AN_ANAG.AN_COD")

        Try

            Cmq_Errori = ""
            Cmq_Errori = Cmq_Errori & "SELECT BO_TESTATA.*, AN_FATTMANUALE FROM " & stringa_join
            ' The check only looks back to 1 January of the cutoff's year. A cutoff in mid-March
            ' examines notes dated from 1 January up to that cutoff, whereas the main query below
            ' has no lower bound.
            Cmq_Errori = Cmq_Errori & " WHERE TB_DATABOL_ES >= " & DBFunct.CSQL(ClsB_Base.Global.Conv("01/01/" & Year(ADataDDT), VariantType.Date), ConvSQL.Data)
            Cmq_Errori = Cmq_Errori & " AND TB_DATABOL_ES <= " & DBFunct.CSQL(ClsB_Base.Global.Conv(ADataDDT, VariantType.Date), ConvSQL.Data)
            Cmq_Errori = Cmq_Errori & " AND TB_STAMPATA = " & ClsB_Base.DBFunct.CSQL(False, ConvSQL.Booleano)
            Cmq_Errori = Cmq_Errori & " AND TB_DAFATTURARE = " & ClsB_Base.DBFunct.CSQL(True, ConvSQL.Booleano)
            Cmq_Errori = Cmq_Errori & " AND TB_FATTURATA = " & ClsB_Base.DBFunct.CSQL(False, ConvSQL.Booleano)
            Cmq_Errori = Cmq_Errori & " AND AN_FATTMANUALE = " & ClsB_Base.DBFunct.CSQL(False, ConvSQL.Booleano)

            ' Cliente is reused as a scratch variable for both optional filters. The same two
            ' filters are repeated in the main query, so the check and the billing cover the same
            ' notes.
            Cliente = CliFat
            If Cliente <> "" Then Cmq_Errori = Cmq_Errori & " AND TB_CLIFAT = " & ClsB_Base.DBFunct.CSQL(Cliente, ConvSQL.Stringa)
            Cliente = SoloCausale
            If Cliente <> "" Then Cmq_Errori = Cmq_Errori & " AND TB_CAUSALE = " & ClsB_Base.DBFunct.CSQL(Cliente, ConvSQL.Stringa)
            Cmq_Errori = Cmq_Errori & " ORDER BY TB_CLIFAT, TB_PAGAM, TB_RAGGRBOLLE, TB_CLISPED, TB_PROGETTO, TB_DATABOL_ES, TB_NUMERO_ES"

            Dim MyDBReader As ClsB_Base.DBReader
            MyDBReader = New ClsB_Base.DBReader(Nothing, Nothing, Cmq_Errori, False)
            ' Each returned row is an unprinted note that would otherwise qualify. It is only
            ' logged, never billed, because the main query requires TB_STAMPATA to be true.
            Do While MyDBReader.Read
                Dim Stringa As String = ""
                Stringa = "Data:" + Conv(MyDBReader.FieldValue("TB_DATABOL_ES"), VariantType.String) + _
                      ", Numero:" + Conv(MyDBReader.FieldValue("TB_TIPO_ES"), VariantType.String) + Conv(MyDBReader.FieldValue("TB_NUMERO_ES"), VariantType.String) + _
                      ", Cod.Cliente:" + Conv(MyDBReader.FieldValue("TB_CLIFAT"), VariantType.String) + _
                      ", Errore: "
                ClientiErratoRecupero = Stringa & Traduci("Il documento non è stato stampato")
                Dim AA As New ClsB_Base.Log(ClientiErratoRecupero, ClsB_Base.Log.LogType.Errore, FileLogDDT)
                FatturaTerminataConErrori = True
            Loop
            MyDBReader.Close()
            MyDBReader = Nothing

            ' Web projects get no prompt and always continue. On the desktop, answering No opens
            ' the log and leaves before the progress bar is touched and before any invoice is
            ' made.
            If IsWebProject() Then
            Else
                If FatturaTerminataConErrori Then
                    Dim strMsg As String = ""
                    strMsg = strMsg & Traduci("Alcuni DDT non risultano stampati") & vbNewLine
                    strMsg = strMsg & Traduci("Procedere comunque alla fatturazione ?") & vbNewLine
                    If ClsB_Base.GlobalF35.Wpf_MessageBox(strMsg, Traduci("DDT non stampati"), Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        ClsB_Base.Global.ExecuteWinCmd(FileLogDDT)
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        ' Any exception during the check is swallowed, so billing then goes ahead as if no
        ' unprinted notes had been found.
        ProgressBar_SetValue(ProgressBar, 1)

        '--------------------------------------------
        Cmq = "SELECT BO_TESTATA.*, AN_FATTMANUALE FROM " & stringa_join
        ' The sort order is what makes the grouping work: notes sharing billed customer, payment,
        ' grouping mode, ship-to customer and project arrive consecutively, so a group can be
        ' closed the moment any of these changes.
        Cmq = Cmq & " WHERE TB_DATABOL_ES <= " & DBFunct.CSQL(ClsB_Base.Global.Conv(ADataDDT, VariantType.Date), ConvSQL.Data)
        Cmq = Cmq & " AND TB_STAMPATA = " & ClsB_Base.DBFunct.CSQL(True, ConvSQL.Booleano)
        Cmq = Cmq & " AND TB_DAFATTURARE = " & ClsB_Base.DBFunct.CSQL(True, ConvSQL.Booleano)
        Cmq = Cmq & " AND TB_FATTURATA = " & ClsB_Base.DBFunct.CSQL(False, ConvSQL.Booleano)
        Cmq = Cmq & " AND AN_FATTMANUALE = " & ClsB_Base.DBFunct.CSQL(False, ConvSQL.Booleano)

        Cliente = CliFat
        If Cliente <> "" Then Cmq = Cmq & " AND TB_CLIFAT = " & ClsB_Base.DBFunct.CSQL(Cliente, ConvSQL.Stringa)
        Cliente = SoloCausale
        If Cliente <> "" Then Cmq = Cmq & " AND TB_CAUSALE = " & ClsB_Base.DBFunct.CSQL(Cliente, ConvSQL.Stringa)
        Cmq = Cmq & " ORDER BY TB_CLIFAT, TB_PAGAM, TB_RAGGRBOLLE, TB_CLISPED, TB_PROGETTO, TB_DATABOL_ES, TB_NUMERO_ES"

        ' These Scorrimento values hold the key fields of the previous row. They start empty, so
        ' the first row normally triggers a flush, and that flush sends an empty collection, which
        ' GeneraFattureDaDDT_Veloce_CreaNewFatt returns from at once.
        Dim ClieFatt_Scorrimento As String
        Dim ClieSped_Scorrimento As String
        Dim ProgettoCommessa_Scorrimento As String
        Dim CodPagam_Scorrimento As String
        Dim RaggruppaDDT_Scorrimento As GEA_TipoRaggruppamentoDDT

        ClieFatt_Scorrimento = ""
        ClieSped_Scorrimento = ""
        ProgettoCommessa_Scorrimento = ""
        CodPagam_Scorrimento = ""
        RaggruppaDDT_Scorrimento = GEA_TipoRaggruppamentoDDT.UnaFatturaPerUnDDT

        Dim NInteFatt_Scorrimento As Long = 0

        ' Holds the TB_NUMERO values of the notes that will go into the invoice currently being
        ' assembled.
        Dim ElencoDocumenti_DDTDaFatturareInStessaFattura As Collection = New Collection
        ClearCollection(ElencoDocumenti_DDTDaFatturareInStessaFattura)

        Dim MyProvvDBMaster As ClsB_Base.DBMaster
        MyProvvDBMaster = New ClsB_Base.DBMaster(Nothing, Nothing, Cmq, False)
        Contatore = 0
        Dim i As Integer
        For i = 1 To MyProvvDBMaster.MaxRows

            Contatore = Contatore + 1

            Try
                Dim ValInt As Integer
                ' The value is the percentage of rows processed, truncated: row 3 of 12 gives 25,
                ' and row 1 of 3 gives 33. Any failure in setting the progress bar is ignored.
                ValInt = Int(Contatore / MyProvvDBMaster.MaxRows * 100)
                ProgressBar_SetValue(ProgressBar, ValInt)
            Catch ex As Exception

            End Try

            Dim Stringa As String = ""
            Try
                ' Any exception within this block drops only the current row. The previous-row
                ' values are not updated, and the loop still moves to the next row.
                Dim E1_TB_NUMERO As Long = ClsB_Base.Global.Conv(MyProvvDBMaster.FieldValue("TB_NUMERO"), VariantType.Long)
                Dim E1_TB_CLIFAT As String = ClsB_Base.Global.Conv(MyProvvDBMaster.FieldValue("TB_CLIFAT"), VariantType.String)
                Dim E1_TB_PAGAM As String = ClsB_Base.Global.Conv(MyProvvDBMaster.FieldValue("TB_PAGAM"), VariantType.String)
                Dim E1_TB_RAGGRBOLLE As Integer = ClsB_Base.Global.Conv(MyProvvDBMaster.FieldValue("TB_RAGGRBOLLE"), VariantType.Integer)
                Dim E1_TB_CLISPED As String = ClsB_Base.Global.Conv(MyProvvDBMaster.FieldValue("TB_CLISPED"), VariantType.String)
                Dim E1_TB_PROGETTO As String = ClsB_Base.Global.Conv(MyProvvDBMaster.FieldValue("TB_PROGETTO"), VariantType.String)

                Dim ProssimaFattura As Boolean = True
                Dim RicalcolaLeggendoRiga As Boolean = False

                ' Comparisons are made on upper-cased values, so codes differing only in case stay
                ' in one group.
                If ClsB_Base.Global.Conv(E1_TB_CLIFAT, VariantType.String, "UCASE") <> ClsB_Base.Global.Conv(ClieFatt_Scorrimento, VariantType.String, "UCASE") Then
                    RicalcolaLeggendoRiga = True
                    ' In head-company mode a customer change does not split the invoice when the
                    ' first four characters match. For example, AB12X followed by AB12Y stay
                    ' together, and GeneraFattureDaDDT_Veloce_CreaNewFatt bills them to AB120.
                    If E1_TB_RAGGRBOLLE = GEA_TipoRaggruppamentoDDT.FatturaAdAziendaCapofila Then
                        If Mid(ClsB_Base.Global.Conv(E1_TB_CLIFAT, VariantType.String, "UCASE"), 1, 4) = Mid(ClsB_Base.Global.Conv(ClieFatt_Scorrimento, VariantType.String, "UCASE"), 1, 4) Then
                            RicalcolaLeggendoRiga = False
                        End If
                    End If
                End If


                ' A change of payment code always starts a new invoice, whatever the grouping
                ' mode.
                If ClsB_Base.Global.Conv(E1_TB_PAGAM, VariantType.String, "UCASE") <> ClsB_Base.Global.Conv(CodPagam_Scorrimento, VariantType.String, "UCASE") Then
                    RicalcolaLeggendoRiga = True
                End If
                If ClsB_Base.Global.Conv(E1_TB_RAGGRBOLLE <> RaggruppaDDT_Scorrimento, VariantType.Empty) Then
                    RicalcolaLeggendoRiga = True
                End If

                ' Mode 0 forces a split on every row, so each such note gets its own invoice.
                If E1_TB_RAGGRBOLLE = 0 Then
                    'sempre su una fattura sola
                    RicalcolaLeggendoRiga = True
                End If

                ' Per-destination mode also splits when the ship-to customer changes; per-project
                ' mode, just below, splits when the project changes.
                If E1_TB_RAGGRBOLLE = GEA_TipoRaggruppamentoDDT.UnaFatturaPerCliDest Then
                    Dim ClieSped_Nuovo As String = ClsB_Base.Global.Conv(E1_TB_CLISPED, VariantType.String, "UCASE")
                    Dim ClieSped_Precedente As String = ClsB_Base.Global.Conv(ClieSped_Scorrimento, VariantType.String, "UCASE")
                    If ClieSped_Nuovo <> ClieSped_Precedente Then
                        RicalcolaLeggendoRiga = True
                    End If
                End If

                If E1_TB_RAGGRBOLLE = GEA_TipoRaggruppamentoDDT.UnaFatturaPerProgetto And ClsB_Base.Global.Conv(E1_TB_PROGETTO, VariantType.String, "UCASE") <> ClsB_Base.Global.Conv(ProgettoCommessa_Scorrimento, VariantType.String, "UCASE") Then
                    RicalcolaLeggendoRiga = True
                End If


                If RicalcolaLeggendoRiga = True Then

                    ' The collected group is invoiced before the current row is added. An ERROR
                    ' result only marks the run as failed, and the loop carries on with the next
                    ' group.
                    If GeneraFattureDaDDT_Veloce_CreaNewFatt(ElencoDocumenti_DDTDaFatturareInStessaFattura, TipoFatturaGenerata, DataFattura, FileLogDDT, SetTransaction) = "ERROR" Then
                        FatturaTerminataConErrori = True
                    End If

                    ClsB_Base.Global.ClearCollection(ElencoDocumenti_DDTDaFatturareInStessaFattura)
                    ElencoDocumenti_DDTDaFatturareInStessaFattura.Add(E1_TB_NUMERO)

                Else
                    'aggiorno
                    ElencoDocumenti_DDTDaFatturareInStessaFattura.Add(E1_TB_NUMERO)
                End If

                ' The previous-row values are updated even when the row was simply appended, so
                ' each comparison is against the immediately preceding note.
                ClieFatt_Scorrimento = E1_TB_CLIFAT
                ClieSped_Scorrimento = E1_TB_CLISPED
                ProgettoCommessa_Scorrimento = E1_TB_PROGETTO
                CodPagam_Scorrimento = E1_TB_PAGAM

                RaggruppaDDT_Scorrimento = CType(E1_TB_RAGGRBOLLE, GEA_TipoRaggruppamentoDDT)

            Catch ex As Exception
            End Try

            MyProvvDBMaster.MoveNextRow()
        Next

        ' The last group is never closed inside the loop, so it is invoiced here. With no rows at
        ' all the collection is empty and nothing is created.
        If GeneraFattureDaDDT_Veloce_CreaNewFatt(ElencoDocumenti_DDTDaFatturareInStessaFattura, TipoFatturaGenerata, DataFattura, FileLogDDT, SetTransaction) = "ERROR" Then
            FatturaTerminataConErrori = True
        End If

        MyProvvDBMaster.Close()
        MyProvvDBMaster = Nothing

        '--------------------------------------------


        If IsWebProject() Then
        Else
            If FatturaTerminataConErrori Then
                ClsB_Base.Global.ExecuteWinCmd(FileLogDDT)
            End If
        End If


        ' Resets the progress bar once a run that was not cancelled has finished.
        ProgressBar_SetValue(ProgressBar, 0, False)
    End Sub

    ''' <summary>
    ''' Builds and saves one invoice for the notes listed in ElencoPK_DDT. It returns ERROR if
    ''' anything went wrong, and an empty string otherwise, including for an empty list. With
    ''' SetTransaction, the invoice, the notes it reads and the save share one DBClass transaction,
    ''' which is committed only when no error was logged. Without it, DBPar is Nothing for all these
    ''' objects.
    ''' </summary>
    Function GeneraFattureDaDDT_Veloce_CreaNewFatt(ByVal ElencoPK_DDT As Collection, ByVal TipoFatturaGenerata As String, ByVal DataFattura As DateTime, _
                                                   Optional ByVal FileLogDDT As String = "", Optional ByVal SetTransaction As Boolean = True) As String

        Dim FatturaTerminataConErrori As Boolean
        Dim FatturaNonSalvata As Boolean = False

        FatturaTerminataConErrori = False

        If ElencoPK_DDT.Count < 1 Then
            Return ""
        End If

        Dim DBPar As ClsB_Base.DBClass = New ClsB_Base.DBClass()
        If SetTransaction Then
            DBPar.BeginTrans()
        Else
            DBPar = Nothing
        End If


        Dim CodiceArticoloDaInserire As String = ""
        Dim NumDocTitle As String = ""

        Dim NewFatt As Boolean = True
        Try
            Dim RigaDDTRif As DDTCliente_Riga
            Dim NInte_DDT As Long
            Dim FatturaGenerata As FatturaClienti

            FatturaGenerata = New FatturaClienti(0, False, Nothing, DBPar, False)

            NInte_DDT = 0
            With FatturaGenerata
                ' Header fields are taken from the first note only. Later notes add only their
                ' footer charges and their lines, so the caller's grouping must ensure they share
                ' the relevant keys.
                For Each NInte_DDT In ElencoPK_DDT
                    Dim MyDDT As DDTClienti
                    MyDDT = Nothing
                    MyDDT = New DDTClienti(NInte_DDT, True, Nothing, DBPar, Nothing, Nothing)
                    NumDocTitle = "DDT N.Int." + ClsB_Base.Global.Conv(NInte_DDT, VariantType.String)
                    If NewFatt Then
                        '--------------------------------------------------
                        'MODIFICA : posso inizializzare la fattura perchè
                        'tutte le fatture provengono da DDT di vendita cliente
                        .TipoDocumento = TipoFatturaGenerata
                        .Num_Es.Data = DataFattura
                        .DataReg = DataFattura
                        .DataComp = DataFattura
                        .DataLiqIVA = DataFattura

                        .CliForFat = MyDDT.CliForFat

                        'Fattura ad Azienda Legame ----------- INIZIO
                        If ClsB_Base.Global.Conv(MyDDT.RAGGRBOLLE, VariantType.Integer) = GEA_TipoRaggruppamentoDDT.FatturaAdAziendaCapofila Then
                            ' Head-company billing goes to the code made of the first four
                            ' upper-cased characters plus 0. The customer master data read next
                            ' (VAT, bank account, fixed article) is that of this code.
                            .CliForFat = Mid(ClsB_Base.Global.Conv(MyDDT.CliForFat, VariantType.String, "UCASE"), 1, 4) & "0"
                        End If
                        'Fattura ad Azienda Legame ----------- FINE

                        Dim MyConto As Anag
                        MyConto = Gea.GetAnag(.CliForFat)
                        .CambioCliForFat(.CliForFat)

                        .DatiAnagSped = MyDDT.DatiAnagSped
                        .CliForDest = MyDDT.CliForDest 'altrimenti S.P.
                        .CambioCliForDest(MyDDT.CliForDest)

                        ' For the all-notes and head-company modes, the destination is reset to
                        ' the billed customer instead of the note's ship-to customer.
                        If MyDDT.RAGGRBOLLE = GEA_TipoRaggruppamentoDDT.UnaFatturaPerTuttiDDT Or MyDDT.RAGGRBOLLE = GEA_TipoRaggruppamentoDDT.FatturaAdAziendaCapofila Then
                            .CliForDest = .CliForFat
                            .CambioCliForDest(.CliForFat)
                        End If


                        .Pagam = MyDDT.Pagam
                        CodiceArticoloDaInserire = MyConto.ArticoloSempreInFattura
                        .ContoCorrente = MyConto.ContoCorrente

                        .BancaAppoggio = Gea.CaricaBancaAppoggio(.CliForFat, .Pagam, .ContoCorrente)

                        .Iva.PercIVA = MyConto.PercIva
                        .Iva.Esenz = MyConto.Esenz
                        .Lingua = MyDDT.Lingua
                        .ScontoAgg = MyDDT.ScontoAgg
                        .SpIncasso = MyDDT.SpIncasso

                        ' Only when the note carries neither a discount nor collection charges are
                        ' both taken from the payment terms record.
                        If .SpIncasso = 0 And .ScontoAgg = 0 Then
                            Dim RecPagam As Pagamento
                            RecPagam = Gea.GetPagam(ClsB_Base.Global.Conv(.Pagam, VariantType.String))
                            .ScontoAgg = ClsB_Base.Global.Conv(RecPagam.ScontoCassa, VariantType.String)
                            .SpIncasso = ClsB_Base.Global.Conv(RecPagam.SpIncasso, VariantType.String)
                        End If

                        .Magaz = MyDDT.Magaz
                        .Valuta = MyDDT.Valuta
                        .Agente = MyDDT.Agente
                        .SubAgente = MyDDT.SubAgente
                        .Progetto = MyDDT.Progetto
                        .SplitPayment = MyConto.SplitPayment

                        .AnticipoPagato = MyDDT.AnticipoPagato
                        .SpImb = MyDDT.SpImb
                        .SpTrasp = MyDDT.SpTrasp
                        .SpMontaggio = MyDDT.SpMontaggio

                        '--------------------------------------------------
                        NewFatt = False
                    Else
                        'vado ad aggiungere le spese a piede fattura

                        .AnticipoPagato = .AnticipoPagato + MyDDT.AnticipoPagato
                        ' Footer charges of later notes are summed onto the invoice. For example,
                        ' packing of 10 on one note and 5 on another gives 15; the advance paid is
                        ' summed the same way.
                        .SpImb = .SpImb + MyDDT.SpImb
                        .SpTrasp = .SpTrasp + MyDDT.SpTrasp
                        .SpMontaggio = .SpMontaggio + MyDDT.SpMontaggio

                    End If


                    Dim IncrementoSaldo As Boolean


                    IncrementoSaldo = True

                    ' A note without lines is logged and marks the invoice as failed. This later
                    ' blocks marking the group as billed and, with a transaction, rolls the group
                    ' back.
                    If MyDDT.DDTCliente_Righe.Count = 0 Then
                        Dim MiaStringa As String = ""
                        MiaStringa = NumDocTitle & " : Non sono presenti righe sul Documento di Trasporto."
                        Dim MyLog As New ClsB_Base.Log(MiaStringa, ClsB_Base.Log.LogType.Errore, FileLogDDT)
                        FatturaTerminataConErrori = True
                    End If

                    For Each RigaDDTRif In MyDDT.DDTCliente_Righe


                        ' A positive return from AggiungiRigaDaRigaDDT is treated as a line not
                        ' carried over, and the product code and description go to the log.
                        If .AggiungiRigaDaRigaDDT(MyDDT, RigaDDTRif) > 0 Then
                            Dim MiaStringa As String = ""
                            MiaStringa = NumDocTitle + " : Non è stato fatturato il prodotto codice " + _
                                    ClsB_Base.Global.Conv(RigaDDTRif.Prodotto.Art, VariantType.String) + "(" + _
                                    ClsB_Base.Global.Conv(RigaDDTRif.Prodotto.DescrArt, VariantType.String) + ")"
                            Dim MyLog As New ClsB_Base.Log(MiaStringa, ClsB_Base.Log.LogType.Errore, FileLogDDT)
                            FatturaTerminataConErrori = True
                        End If

                    Next

                Next

                ' This article is added once per invoice, after all notes, using the article code
                ' from the billed customer's master record read for the first note.
                .AggiungiRiga_ArticoloSempreInFattura(CodiceArticoloDaInserire)
                .SetRiferimentoOrdineAcquisto()

                ' A return value of 0 from Salva means the invoice was saved, and its number is
                ' kept in GeneraFattureDaDDT_Veloce_CreaNewFatt_UltimoNumero. On failure, the log
                ' message names the last note processed.
                If .Salva(True, Nothing, Nothing, 0, True) = 0 Then
                    GeneraFattureDaDDT_Veloce_CreaNewFatt_UltimoNumero = .Numero
                Else
                    Dim MiaStringa As String = ""
                    MiaStringa = NumDocTitle & " : " & ClsB_Base.Global.Traduci("Non è stata generata la fattura")
                    Dim MyLog As New ClsB_Base.Log(MiaStringa, ClsB_Base.Log.LogType.Errore, FileLogDDT)
                    FatturaTerminataConErrori = True
                    FatturaNonSalvata = True
                End If

                ' Notes are marked as billed only after the save. With a transaction, any error
                ' rolls back the whole invoice and leaves every note of the group unbilled.
                ' Without one, the notes are marked anyway when the invoice was saved, and the log
                ' asks for the missing lines to be added.
                If Not FatturaTerminataConErrori Then
                    For Each NInte_DDT In ElencoPK_DDT
                        GeneraFatture_MarcaDDTComeFatturato(NInte_DDT)
                    Next
                    If SetTransaction Then
                        DBPar.Commit()
                    End If
                Else
                    If SetTransaction Then
                        DBPar.Rollback()
                    Else
                        Dim miaStringaLog As String = ""
                        miaStringaLog = "Le fatture sono state generate ugualmente ma occorre integrare le righe dei DDT oggetto di notifca precedente."

                        Dim MyLog As New ClsB_Base.Log(miaStringaLog, ClsB_Base.Log.LogType.Errore, FileLogDDT)
                        If Not FatturaNonSalvata Then
                            For Each NInte_DDT In ElencoPK_DDT
                                GeneraFatture_MarcaDDTComeFatturato(NInte_DDT)
                            Next
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' Any exception aborts the whole group: no further note is marked as billed, the error
            ' names the note being handled, and a transaction is rolled back.
            Dim Err As New ClsB_Base.Errore
            Err.UnExpectedError(ErrInt.ERR_DDTGIARICHIESTO_FATTURATO, NumDocTitle & " : DDT non fatturato.")
            FatturaTerminataConErrori = True

            If SetTransaction Then
                DBPar.Rollback()
            End If
        End Try
        ' The connection is closed only when SetTransaction is true, the case in which this method
        ' began the transaction.
        If SetTransaction Then
            DBPar.Close()
        End If

        If FatturaTerminataConErrori Then
            GeneraFattureDaDDT_Veloce_CreaNewFatt = "ERROR"
        Else
            GeneraFattureDaDDT_Veloce_CreaNewFatt = ""
        End If

    End Function

    ''' <summary>
    ''' Sets TB_FATTURATA to true for one note, found by its TB_NUMERO. This keeps the note out of
    ''' later runs, since both queries require TB_FATTURATA to be false.
    ''' </summary>
    Sub GeneraFatture_MarcaDDTComeFatturato(ByVal NumInt As Long)
        Dim Cmq As String = ""
        Cmq = "UPDATE " & Me.Table & " SET TB_FATTURATA = " & DBFunct.CSQL(True, ConvSQL.Booleano)
        Cmq = Cmq & " WHERE TB_NUMERO = " & DBFunct.CSQL(NumInt, ConvSQL.Numero)

        Dim RigheAggiornate As Integer = 0
        Dim Messaggio As String = "Fallita chiusura DDT n. " + Conv(NumInt, VariantType.String) + " come fatturato"
        DBFunct.ExecuteSQL(Cmq, Nothing, Messaggio, Nothing, False, False, RigheAggiornate, -1, False, Nothing, "", True, False)
        ' Only an update count above one is logged, using the message built above and an empty log
        ' path rather than FileLogDDT.
        If RigheAggiornate > 1 Then
            Dim MyLog As New ClsB_Base.Log(Messaggio, ClsB_Base.Log.LogType.Errore, "")
        End If
    End Sub

End Class
