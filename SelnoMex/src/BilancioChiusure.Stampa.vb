' Prints a closing balance sheet from the MC_BILANCIO rows, joined to the chart of accounts, as
' fixed-width text lines. EstraiBilancio_Stampa makes five passes over the same ordered rows, one
' per section letter in StaBil_TIPOSTA (A, P, C, R, O). On each pass it keeps only the accounts
' that belong to that section and adds their balances to running sub-totals.
' EstraiBilancio_Stampa_TotMastro prints the sub-totals whenever the four-character or
' two-character code prefix changes, and prints the section total at the end of each pass. All
' sub-totals, previous codes, "has content" flags and section totals live in StaBil_* fields
' shared by the two methods. The passes must run in order, because the balancing line and the
' profit or loss line read totals left by earlier passes.
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports LormeTo
Imports ClsB_BaseUC

Partial Public Class BilancioChiusure
    Inherits DBClass

#Region "ESTRAZIONE BILANCIO"
    ''' <summary>
    ''' Only the first two arguments are required. TipoStampaConti chooses the detail level: "S"
    ''' prints totals only, and "NOC" hides detail rows for the client and supplier ledgers. The
    ''' print job is executed only after all five passes finish without an error being caught.
    ''' </summary>
    Public Sub EstraiBilancio_Stampa(ByVal DaData As Date, ByVal AData As Date, Optional ByVal DALRIVIK As String = "", Optional ByVal TipoStampaConti As String = "", Optional ByVal Preview As Boolean = False, Optional ByVal PDF As Boolean = False, Optional ByVal bSezioniContrapposte As Boolean = False, Optional ByVal ValoriSemprePositivi As Boolean = False, Optional ByVal NonStampaSaldiZero As Boolean = False, Optional ByVal ProgressBar As Object = Nothing)
        ' Resets every piece of shared state so that section totals from a previous run cannot
        ' carry over into this one. Year and page counter are taken from the end date.
        Me.StaBil_DaData = DaData
        Me.StaBil_AData = AData
        Me.StaBil_Anno = AData.Year
        Me.StaBil_Pag = 0
        Me.StaBil_Totali_ATT = 0
        Me.StaBil_Totali_PASS = 0
        Me.StaBil_Totali_COSTI = 0
        Me.StaBil_Totali_RICAVI = 0
        Me.StaBil_Totali_ORDINE = 0
        Me.StaBil_TipoStampaConti = TipoStampaConti
        Me.StaBil_AL_Attivita.Clear()
        Me.StaBil_AL_Passivita.Clear()
        Me.StaBil_AL_Costi.Clear()
        Me.StaBil_AL_Ricavi.Clear()
        '-------------------------------------------------------------------------
        'ATTIVAZIONE PRINTER
        '-------------------------------------------------------------------------
        Dim Printer As Object = Me.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Text, PDF, "", True, "ASK", "", False)
        ' Without a printer object the method stops before any query runs, and no progress or log
        ' is produced.
        If Printer Is Nothing Then Exit Sub
        '-------------------------------------------------------------------------
        Printer.PDoc.DocumentName = "Stampa Bilancio"
        '-------------------------------------------------------------------------
        Call ProgressBar_SetValue(ProgressBar, 0, True)

        ' Phase n picks section n. The progress bar gives each phase an equal share of 100, which
        ' is 20 points per phase.
        Const TotFasi As Integer = 5
        For FaseProgressBar As Integer = 1 To TotFasi
            '----------------------------------------------------------------------
            'TIPOSTA
            'A=ATTIVITA
            'P=PASSIVITA'
            'C=COSTO
            'R=RICAVO
            'O=CONTI D'ORDINE
            '----------------------------------------------------------------------
            Me.StaBil_TIPOSTA = ""
            Select Case FaseProgressBar
                Case 1
                    Me.StaBil_TIPOSTA = "A"
                Case 2
                    Me.StaBil_TIPOSTA = "P"
                Case 3
                    Me.StaBil_TIPOSTA = "C"
                Case 4
                    Me.StaBil_TIPOSTA = "R"
                Case 5
                    Me.StaBil_TIPOSTA = "O"
                    ' bSezioniContrapposte is passed ByVal, so forcing it False only affects the
                    ' rest of this call. Because order accounts are the last phase, that means
                    ' phase 5 alone is printed in the standard layout.
                    bSezioniContrapposte = False 'false se conti d'ordine
            End Select
            '----------------------------------------------------------------------
            Me.StaBil_RIGA = 0
            Me.StaBil_OldMastro = ""
            Me.StaBil_OldSottoMastro = ""
            Me.StaBil_TotMastro = 0
            Me.StaBil_TotSottoMastro = 0
            Me.StaBil_SM_EsisteMovCont = False
            Me.StaBil_M_EsisteMovCont = False
            '-------------------------------------------------------------------------
            'TESTATA 1
            '-------------------------------------------------------------------------
            If bSezioniContrapposte = False Then
                ' In the standard layout each section starts with its own header. With opposed
                ' sections, no header is printed here.
                Call EstraiBilancio_Stampa_TestataStandard(Printer, DALRIVIK)
            End If
            '-------------------------------------------------------------------------
            '-------------------------------------------------------------------------
            'QUERY DI PERCORRIMENTO DELLE RIGHE DEL BILANCIO DI CHIUSURA
            '-------------------------------------------------------------------------
            'conto il totale delle righe da esaminare
            Dim TOT As Integer = 100
            Try
                Dim DBRT As New DBReader(Nothing, Nothing, "SELECT COUNT(*) AS TOTROWS FROM MC_BILANCIO", False, Nothing, True)
                If DBRT.Read() Then
                    TOT = Conv(DBRT.FieldValue("TOTROWS"), VariantType.String, "")
                End If
                DBRT.Close()
                DBRT = Nothing
            Catch ex As Exception
            End Try
            '---------------------------------------------------
            'fine conteggio totale delle righe
            '---------------------------------------------------
            'primo ciclo
            Dim strSql1 As String = "SELECT * FROM MC_BILANCIO "
            ' The LEFT JOIN keeps balance rows that have no chart-of-accounts entry. For those
            ' rows the PC_* fields come back empty.
            strSql1 += " LEFT JOIN PC_PIANOCONTI ON MC_BILANCIO.BI_CODPC = PC_PIANOCONTI.PC_COD"
            ' Ordering by code keeps every account that shares a 2- or 4-character prefix
            ' together. The control-break logic for the mastro and sottomastro totals depends on
            ' this.
            strSql1 += " ORDER BY BI_CODPC"
            Dim DBR1 As New DBReader(Nothing, Nothing, strSql1, False, Nothing, True)
            Dim cont As Integer = 0 'registra "il processore" dove sono arrivato
            Do While DBR1.Read()
                'inizio try per tutto il ciclo
                Try

                    '------------------------------------------------------------------------
                    'CALCOLO COMPETENZA DELLE RIGHE
                    '------------------------------------------------------------------------
                    Dim CodPC As String = Conv(DBR1.FieldValue("BI_CODPC"), VariantType.String, "")
                    Dim DescrPC As String = Conv(DBR1.FieldValue("PC_DESCR"), VariantType.String, "")
                    ' Example: code "01020003" gives mastro "01" and sottomastro "0102".
                    Dim Mastro As String = Mid(CodPC, 1, 2) '* sono figlio 'gerarchicamente di MC_Mastri, qua prendo la chiave di quella tabella
                    Dim SottoMastro As String = Mid(CodPC, 1, 4) '* sono figlio 'gerarchicamente di MC_SottoMastri, qua prendo la chiave di quella tabella
                    'DefProv 'COS SE PC_ATTIVITA DEL PIANO CONTI PER IL CODPC DI RIGA è true alora è attività, caso contrario passività, ricavo o costo
                    Dim PC_ATTIVITA As String = Conv(DBR1.FieldValue("PC_ATTIVITA"), VariantType.Boolean, "")
                    Dim PC_PASSIVITA As String = Conv(DBR1.FieldValue("PC_PASSIVITA"), VariantType.Boolean, "")
                    Dim PC_COSTO As String = Conv(DBR1.FieldValue("PC_COSTO"), VariantType.Boolean, "")
                    Dim PC_RICAVO As String = Conv(DBR1.FieldValue("PC_RICAVO"), VariantType.Boolean, "")
                    'tipo del conto tradotto in lettera: A, P, C, R, O
                    Dim ESCON As String = Gea.PianoConti_GetAPCR(CodPC, SottoMastro, PC_ATTIVITA, PC_PASSIVITA, PC_COSTO, PC_RICAVO)
                    '------------------------------------------------------------------------

                    cont += 1
                    '------------------------------------------------------------------------
                    'PROCESSAMENTO DELLA STAMPA
                    '------------------------------------------------------------------------
                    'gestione totali mancanti sulla sintesi di bilancio
                    Dim StaBil_ValoriSemprePositivi As Boolean = ValoriSemprePositivi
                    ' When the sottomastro equals the client or supplier ledger code returned by
                    ' Gea, the sign-based placement is switched off for that row. The row is then
                    ' kept only when ESCON matches the phase.
                    If Conv(SottoMastro, VariantType.String, "") = Gea.GetGBL_MASTROCLIENTE() Then StaBil_ValoriSemprePositivi = False 'su partitari clienti lascio la contabilità coi segni algebrici
                    If Conv(SottoMastro, VariantType.String, "") = Gea.GetGBL_MASTROFORNITORE() Then StaBil_ValoriSemprePositivi = False 'su partitari fornitori lascio la contabilità coi segni algebrici
                    '------------------------------------------------------------------------
                    If SottoMastro <> Me.StaBil_OldSottoMastro Then
                        Call EstraiBilancio_Stampa_TotMastro(Printer, "SM", bSezioniContrapposte)
                        Me.StaBil_OldSottoMastro = SottoMastro
                        Me.StaBil_TotSottoMastro = 0
                        Me.StaBil_SM_EsisteMovCont = False
                    End If
                    '------------------------------------------------------------------------
                    If Mastro <> Me.StaBil_OldMastro Then
                        Call EstraiBilancio_Stampa_TotMastro(Printer, "M", bSezioniContrapposte)
                        Me.StaBil_OldMastro = Mastro
                        Me.StaBil_TotMastro = 0
                        Me.StaBil_M_EsisteMovCont = False
                    End If
                    '------------------------------------------------------------------------
                    If ESCON = Me.StaBil_TIPOSTA Or StaBil_ValoriSemprePositivi = True Then
                        'su PN_TIPOCONTO=ESCON o StaBil_ValoriSemprePositivi=true,
                        '------------------------------------------------------------------------
                        Dim ImpDare As Double = Conv(DBR1.FieldValue("BI_IMPDARE"), VariantType.Double, "")
                        Dim ImpAvere As Double = Conv(DBR1.FieldValue("BI_IMPAVERE"), VariantType.Double, "")
                        Dim importo As Double = 0
                        ' Liabilities and revenues are shown as credit minus debit, and all other
                        ' sections as debit minus credit. Example: in the P phase, dare 100 and
                        ' avere 250 give 150.
                        If Me.StaBil_TIPOSTA = "P" Or Me.StaBil_TIPOSTA = "R" Then
                            importo = ImpAvere - ImpDare
                        Else
                            importo = ImpDare - ImpAvere
                        End If
                        '------------------------------------------------------------------------
                        Dim ConTipo As Boolean = True
                        '------------------------------------------------------------------------
                        If StaBil_ValoriSemprePositivi = True Then
                            Select Case Me.StaBil_TIPOSTA
                                Case "A"
                                    If (importo >= 0) Then
                                        If ESCON = "A" OrElse ESCON = "P" Then
                                            ConTipo = True
                                        Else
                                            ConTipo = False
                                        End If
                                    Else
                                        ConTipo = False
                                    End If
                                Case "P"
                                    If (importo > 0) Then
                                        If ESCON = "A" OrElse ESCON = "P" Then
                                            ConTipo = True
                                        Else
                                            ConTipo = False
                                        End If
                                    Else
                                        ConTipo = False
                                    End If
                                ' Costs and revenues are never moved by sign. They stay in their
                                ' own section even when sign-based placement is on.
                                Case "C", "R"
                                    If ESCON = StaBil_TIPOSTA Then
                                        ConTipo = True
                                    Else
                                        ConTipo = False
                                    End If
                            End Select
                        End If
                        ' Order accounts are kept only when their letter matches, whatever
                        ' sign-based placement decided. The Select above has no "O" case.
                        If StaBil_TIPOSTA = "O" Then ' se conti d'ordine, stampo aree dare e avere, nulla di più!
                            ConTipo = False
                            If ESCON = StaBil_TIPOSTA Then
                                ConTipo = True
                            End If
                        End If
                        If ConTipo Then
                            '------------------------------------------------------------------------
                            Me.StaBil_TotMastro += importo
                            Me.StaBil_TotSottoMastro += importo
                            '------------------------------------------------------------------------
                            Dim PrintDetRiga As Boolean = True
                            ' In summary mode the flags are still set, so the sottomastro and
                            ' mastro totals print without their detail rows.
                            If TipoStampaConti = "S" Then
                                PrintDetRiga = False
                                Me.StaBil_SM_EsisteMovCont = True
                                Me.StaBil_M_EsisteMovCont = True
                            End If
                            '------------------------------------------------------------------------
                            'GESTIONE PARTITARI CLIENTI, CE LA DIVERTIAMO 8)
                            '------------------------------------------------------------------------
                            If TipoStampaConti = "NOC" Then
                                If SottoMastro = Gea.GetGBL_MASTROCLIENTE() Then
                                    PrintDetRiga = False
                                    Me.StaBil_SM_EsisteMovCont = True
                                    Me.StaBil_M_EsisteMovCont = True
                                End If
                                If SottoMastro = Gea.GetGBL_MASTROFORNITORE() Then
                                    PrintDetRiga = False
                                    Me.StaBil_SM_EsisteMovCont = True
                                    Me.StaBil_M_EsisteMovCont = True
                                End If
                            End If
                            ' A suppressed zero row does not set the content flags. A sottomastro
                            ' or mastro whose included rows are all zero therefore prints no total
                            ' line, unless "S" or "NOC" already set the flags.
                            If NonStampaSaldiZero = True And importo = 0 Then
                                PrintDetRiga = False
                            End If
                            '------------------------------------------------------------------------
                            If PrintDetRiga = True Then
                                'DefProv
                                Me.StaBil_SM_EsisteMovCont = True
                                Me.StaBil_M_EsisteMovCont = True

                                'riga dettaglio della stampa del bilancio
                                Dim StaBil_DescrConto As String = Conv(DescrPC, VariantType.String, "")
                                ' The detail amount goes in the third column, which is width 15
                                ' and aligned with the True flag. The fourth column is left blank
                                ' here; TotMastro uses it for the sottomastro total.
                                Dim StaBil_TotMastro As String = Conv(ConvNSFormat(importo, 2, 0, True, True, False, False), VariantType.String, "")
                                Dim StaBil_StringaStampa As String = ""
                                StaBil_StringaStampa += ConvSSFixedLength(Conv(CodPC, VariantType.String, ""), 9, False) + " "
                                StaBil_StringaStampa += ConvSSFixedLength(Conv(StaBil_DescrConto, VariantType.String, ""), 30, False) + " "
                                StaBil_StringaStampa += ConvSSFixedLength(Conv(StaBil_TotMastro, VariantType.String, ""), 15, True) + " "
                                StaBil_StringaStampa += ConvSSFixedLength(Conv("", VariantType.String, ""), 15, False) + " "
                                Call EstraiBilancio_Stampa_RigaStandard(Printer, StaBil_StringaStampa, bSezioniContrapposte)
                            End If
                            '------------------------------------------------------------------------
                        End If
                    End If
                Catch ex As Exception
                    ' Any error in a row closes the reader, clears the progress bar and shows the
                    ' message. The method then returns before Stampa_DbClassEseguiStampa, so this
                    ' method never executes the print job.
                    DBR1.Close()
                    Call ProgressBar_SetValue(ProgressBar, 0, False)
                    Messaggio(ex.Message)
                    Exit Sub
                End Try
                '------------------------------------------------------------------------
                'TESTATA RIGA RESTANTI
                '------------------------------------------------------------------------
                If StaBil_RIGA > 90 Then
                    If bSezioniContrapposte = False Then
                        Call EstraiBilancio_Stampa_TestataStandard(Printer, DALRIVIK)
                    End If
                End If
                '------------------------------------------------------------------
                'FINE Processamento della stampa
                '------------------------------------------------------------------
                '--------------------------------------------------
                'progressBar
                '--------------------------------------------------
                Try
                    ' Progress is the completed phases times 20, plus this phase's share. Example:
                    ' phase 3 with cont 50 of TOT 200 gives 40 + 50/200 × 20 = 45.
                    Call ProgressBar_SetValue(ProgressBar, ((FaseProgressBar - 1) * (100 \ TotFasi)) + (CDbl(cont) / CDbl(TOT) * (100 / TotFasi)), True)
                Catch ex As Exception
                End Try
            Loop
            ' After the last row, the still-open sottomastro and mastro are flushed, followed by
            ' the section total. The order matters because "M" is what adds the mastro into the
            ' section total that "TT" prints.
            DBR1.Close()
            DBR1 = Nothing
            '=============================================================================
            Call EstraiBilancio_Stampa_TotMastro(Printer, "SM", bSezioniContrapposte)
            Call EstraiBilancio_Stampa_TotMastro(Printer, "M", bSezioniContrapposte)
            Call EstraiBilancio_Stampa_TotMastro(Printer, "TT", bSezioniContrapposte)
            'aggiunta manuale dell'utile/perdita perchè così non me lo segna
            If bSezioniContrapposte = True Then
                ' After phase 4, all four totals (activities, liabilities, costs and revenues) are
                ' complete. This is the only point where the opposed-sections layout can be built
                ' from them.
                If FaseProgressBar = 4 Then
                    Call EstraiBilancio_Stampa_SezioniContrapposte(Printer, DALRIVIK)
                End If
            End If
            '=============================================================================
        Next
        ' Print errors reset the progress bar and are shown, and the print run is not logged.
        Try
            ' All lines gathered across the five phases are sent out in a single job.
            Call Me.Stampa_DbClassEseguiStampa(Printer, False, True, False, True)
        Catch ex As Exception
            Dim Fake As String = ""
            Call ProgressBar_SetValue(ProgressBar, 0, False)
            Messaggio(ex.Message)
            Exit Sub
        End Try
        '--------------------------------------------------
        'progressBar
        '--------------------------------------------------
        Call ProgressBar_SetValue(ProgressBar, 0, False)
        '--------------------------------------------------
        'LOG INSERT
        '--------------------------------------------------
        Dim LogStampa As New Log("Stampa Bilancio", Log.LogType.LTInfo, "", #1/1/1900#, "")
        '--------------------------------------------------
    End Sub
    '
    '*******************************************
    '*   ROUTINE TOTALE MASTRO/SOTTOMASTRO     *
    '*******************************************
    '
    Private Sub EstraiBilancio_Stampa_TotMastro(ByRef Printer As Object, ByVal TipoTot As String, ByVal bSezioniContrapposte As Boolean)
        'DefProv
        Dim Stringona As String = ""
        ' Prints one level of total, chosen by TipoTot. "SM" prints the sottomastro total in the
        ' fourth column, "M" prints the mastro total in the fifth column and adds it to the
        ' section total, and "TT" prints the section total. The 100-character blank from
        ' ConvSSFixedLength has its spaces turned into dashes to make the separator line.
        Dim Progressivo As String = ConvSSFixedLength("", 100, False)
        Progressivo = Progressivo.Replace(" ", "-")
        '-------------------------------------------------------------------------
        If TipoTot = "SM" Then 'sto sulla sottosomma
            ' The flag is False when nothing was kept in this sottomastro, or when every kept
            ' amount was zero and hidden. Returning here prints nothing and loses no amount.
            If Not Me.StaBil_SM_EsisteMovCont Then Exit Sub  'STAMPA SOTTOSOMMA
            Dim StaBil_TotSottoMastro As String = Conv(ConvNSFormat(Me.StaBil_TotSottoMastro, 2, 0, True, True, False, False), VariantType.String, "")
            ' The description is looked up from the code that has just closed, not from the code
            ' of the current row.
            Dim SottoMastro As New LormeTo.Conti(Me.StaBil_OldSottoMastro, Nothing, False, Nothing, Nothing)
            Dim StaBil_DescrSottoMastro As String = Conv(SottoMastro.Descr, VariantType.String, "")
            '
            Stringona += ConvSSFixedLength(Conv(Me.StaBil_OldSottoMastro, VariantType.String, ""), 9, False) + " "
            Stringona += ConvSSFixedLength(Conv(StaBil_DescrSottoMastro, VariantType.String, ""), 30, False) + " "
            Stringona += ConvSSFixedLength(Conv("", VariantType.String, ""), 15, False) + " "
            Stringona += ConvSSFixedLength(Conv(StaBil_TotSottoMastro, VariantType.String, ""), 15, True) + " "
        ElseIf TipoTot = "M" Then 'sto sulla somma del mastro
            ' Exiting early here also skips adding to the section totals. This is harmless,
            ' because the flag is False only when the mastro's running total is zero.
            If Not Me.StaBil_M_EsisteMovCont Then Exit Sub   'STAMPA SOMMA MASTRO
            Dim StaBil_TotMastro As String = Conv(ConvNSFormat(Me.StaBil_TotMastro, 2, 0, True, True, False, False), VariantType.String, "")
            Dim Mastro As New LormeTo.Conti(Me.StaBil_OldMastro, Nothing, False, Nothing, Nothing)
            Dim StaBil_DescrMastro As String = Conv(Mastro.Descr, VariantType.String, "")
            '
            Stringona += ConvSSFixedLength(Conv(Me.StaBil_OldMastro, VariantType.String, ""), 9, False) + " "
            Stringona += ConvSSFixedLength(Conv(StaBil_DescrMastro, VariantType.String, ""), 30, False) + " "
            Stringona += ConvSSFixedLength(Conv("", VariantType.String, ""), 15, False) + " "
            Stringona += ConvSSFixedLength(Conv("", VariantType.String, ""), 15, False) + " "
            Stringona += ConvSSFixedLength(Conv(StaBil_TotMastro, VariantType.String, ""), 15, True) + " "
            ' The mastro total is added to whichever section total matches the current phase
            ' letter. "TT" prints these section totals and the balancing lines read them.
            Select Case Me.StaBil_TIPOSTA
                Case "A"
                    Me.StaBil_Totali_ATT += Me.StaBil_TotMastro
                Case "P"
                    Me.StaBil_Totali_PASS += Me.StaBil_TotMastro
                Case "C"
                    Me.StaBil_Totali_COSTI += Me.StaBil_TotMastro
                Case "R"
                    Me.StaBil_Totali_RICAVI += Me.StaBil_TotMastro
                Case "O"
                    Me.StaBil_Totali_ORDINE += Me.StaBil_TotMastro
            End Select
            ' Both values are also reset by the caller on the next mastro change. Clearing them
            ' here means a later "M" call cannot add the same total twice.
            Me.StaBil_OldMastro = ""
            Me.StaBil_TotMastro = 0
        ElseIf TipoTot = "TT" Then 'sto sul totale della sezione
            'PREPARO
            Dim Valore As String = ""
            '
            Stringona += ConvSSFixedLength("", 9, False) + " "
            ' The section label and its accumulated total are chosen by phase letter. A dashed
            ' line is printed above the total line.
            Select Case Me.StaBil_TIPOSTA
                Case "A"
                    Stringona += ConvSSFixedLength("Totale Attività", 30, False) + " "
                    Valore = Conv(ConvNSFormat(Me.StaBil_Totali_ATT, 2, 0, True, True, False, False), VariantType.String, "")
                Case "P"
                    Stringona += ConvSSFixedLength("Totale Passività", 30, False) + " "
                    Valore = Conv(ConvNSFormat(Me.StaBil_Totali_PASS, 2, 0, True, True, False, False), VariantType.String, "")
                Case "C"
                    Stringona += ConvSSFixedLength("Totale Costi", 30, False) + " "
                    Valore = Conv(ConvNSFormat(Me.StaBil_Totali_COSTI, 2, 0, True, True, False, False), VariantType.String, "")
                Case "R"
                    Stringona += ConvSSFixedLength("Totale Ricavi", 30, False) + " "
                    Valore = Conv(ConvNSFormat(Me.StaBil_Totali_RICAVI, 2, 0, True, True, False, False), VariantType.String, "")
                Case "O"
                    Stringona += ConvSSFixedLength("Totale Conti d'ordine", 30, False) + " "
                    Valore = Conv(ConvNSFormat(Me.StaBil_Totali_ORDINE, 2, 0, True, True, False, False), VariantType.String, "")
            End Select
            Stringona += ConvSSFixedLength(Conv("", VariantType.String, ""), 15, False) + " "
            Stringona += ConvSSFixedLength(Conv("", VariantType.String, ""), 15, False) + " "
            Stringona += ConvSSFixedLength(Conv(Valore, VariantType.String, ""), 15, True) + " "
            Call EstraiBilancio_Stampa_RigaStandard(Printer, Progressivo, bSezioniContrapposte)
        End If
        '-------------------------------------------------------------------------
        Call EstraiBilancio_Stampa_RigaStandard(Printer, Stringona, bSezioniContrapposte)
        ' After a sottomastro total, a blank line follows unless the mode is summary. In summary
        ' mode the totals are printed back to back.
        If TipoTot = "SM" Then
            If Me.StaBil_TipoStampaConti = "S" Then
            Else
                Call EstraiBilancio_Stampa_RigaStandard(Printer, "", bSezioniContrapposte)
            End If
        ElseIf TipoTot = "M" Then
            ' After a mastro total, summary mode prints a blank line. The other modes print a
            ' dashed separator instead.
            If Me.StaBil_TipoStampaConti = "S" Then
                Call EstraiBilancio_Stampa_RigaStandard(Printer, "", bSezioniContrapposte)
            Else
                Call EstraiBilancio_Stampa_RigaStandard(Printer, Progressivo, bSezioniContrapposte)
            End If
        ElseIf TipoTot = "TT" Then
            Call EstraiBilancio_Stampa_RigaStandard(Printer, Progressivo, bSezioniContrapposte)
            'AGGIUNTA DELLA LINEA TOTALE PASSIVITA A PAREGGIO, O PERDITA/UTILE D'ESERCIZIO
            Dim ValoreGuadagno As String = ""
            Stringona = ""
            Stringona += ConvSSFixedLength("", 9, False) + " "
            Select Case Me.StaBil_TIPOSTA
                Case "P"
                    ' The balancing figure is the absolute gap between activities and liabilities.
                    ' It depends on the A phase having already filled StaBil_Totali_ATT. Example:
                    ' activities 1000 and liabilities 1200 give 200.
                    Dim Parig As Double = Me.StaBil_Totali_ATT - Me.StaBil_Totali_PASS
                    If Parig < 0 Then
                        Parig = Parig * -1
                    End If
                    Stringona += ConvSSFixedLength("Totale a Pareggio", 30, False) + " "
                    ValoreGuadagno = Conv(ConvNSFormat(Parig, 2, 0, True, True, False, False), VariantType.String, "")
                Case "R"
                    'INIZIO AGGIUNTA PERDITA/UTILE D'ESERCIZIO
                    Dim ValoreRealeRC As Double = Me.StaBil_Totali_COSTI - Me.StaBil_Totali_RICAVI
                    Dim DescrGuadagno As String = "Perdita d'esercizio"
                    If ValoreRealeRC < 0 Then
                        DescrGuadagno = "Utile d'esercizio"
                        ValoreRealeRC = ValoreRealeRC * -1
                    End If
                    Stringona += ConvSSFixedLength(DescrGuadagno, 30, False) + " "
                    ValoreGuadagno = Conv(ConvNSFormat(ValoreRealeRC, 2, 0, True, True, False, False), VariantType.String, "")
                    'FINE AGGIUNTA PERDITA/UTILE D'ESERCIZIO
            End Select
            Stringona += ConvSSFixedLength(Conv("", VariantType.String, ""), 15, False) + " "
            Stringona += ConvSSFixedLength(Conv("", VariantType.String, ""), 15, False) + " "
            Stringona += ConvSSFixedLength(Conv(ValoreGuadagno, VariantType.String, ""), 15, True) + " "
            ' In the A, C and O phases no value is assigned, so the extra line and its separator
            ' are skipped.
            If Not ValoreGuadagno = "" Then
                Call EstraiBilancio_Stampa_RigaStandard(Printer, Stringona, bSezioniContrapposte)
                Call EstraiBilancio_Stampa_RigaStandard(Printer, Progressivo, bSezioniContrapposte)
            End If
        End If
    End Sub
#End Region

End Class
