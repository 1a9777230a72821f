Imports ClsB_Base

Partial Public Class Documenti
    Inherits DBClass

    'recordset collegati

    'corrispondenza pannello dpcsco1

    ''' <summary>
    ''' Genera i movimenti contabili (2 righe) per compensare un credito - debito
    ''' nei confronti di un fornitore
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GirocontoCliForPerCompensazioni(ByVal ImportoDaCompensare As Double)
        Dim MovContDaGenerare As MovimentoContabilita
        Dim AnagDaCollegare As Anag
        Dim MovContRiga As MovimentiContabilita_Riga

        ' Both accounts come from the invoiced party, so its customer and supplier accounts are
        ' offset against each other.
        AnagDaCollegare = GetAnag(CStr(Conv(CliForFat, VariantType.String)))
        ' primo movimento contab. (da cli a for)
        MovContDaGenerare = New MovimentoContabilita
        MovContDaGenerare.DataComp = DataComp
        MovContDaGenerare.DataReg = DataReg
        MovContDaGenerare.NumDoc = Num_Es
        MovContDaGenerare.NumProt = Num_Es
        MovContDaGenerare.Causale = GetGBL_CAUSCONT_GIROCONTO()
        MovContDaGenerare.Descri = "Compensazione Crediti/Debiti"
        MovContRiga.SetDefault()
        MovContRiga.CodPC = AnagDaCollegare.ContoCliente
        ' The two rows mirror each other with the same amount and swapped accounts, one in Avere
        ' and one in Dare, so the entry balances.
        MovContRiga.Controp = AnagDaCollegare.ContoFornitore
        MovContRiga.ImpAvere = ImportoDaCompensare
        MovContDaGenerare.MovimentiContabilita_Righe.Add(MovContRiga)
        MovContRiga.SetDefault()
        MovContRiga.CodPC = AnagDaCollegare.ContoFornitore
        MovContRiga.Controp = AnagDaCollegare.ContoCliente
        MovContRiga.ImpDare = ImportoDaCompensare
        MovContDaGenerare.MovimentiContabilita_Righe.Add(MovContRiga)

        ' secondo movimento contab. (da for a cli)

        'scrittura movimento contabilita
        MovContDaGenerare.Salva(True, Nothing, Nothing, 0, True)
    End Sub

    ''' <summary>
    ''' Imposta l'aspetto dei beni dal numero dei contenitori (su scarico tempi) proveniente
    ''' dal raggruppamento che aveva generato il ddt (chiamata preferibilmente dopo AddScaricoTempi)
    ''' </summary>
    ''' <param name="RigheDoc">la collection delle righe del ddt</param>
    ''' <remarks></remarks>
    Public Sub SetAspettoBeniDDT(ByVal RigheDoc As Collection)
        Dim RigaDoc As DDTCliente_Riga ' righe documento di carico 
        ' Weight accumulates as Double across rows and is narrowed to Single only when passed on.
        Dim TotPeso As Double
        '
        TotPeso = 0
        '
        ' svuota tot
        SetAspettoBeni_ResetTotCont()
        ' read righe documento di carico
        For Each RigaDoc In RigheDoc
            ' calcolo tot cont.
            AspettoBeni_totCont(1) += Conv(RigaDoc.Prodotto.QtaContenitore1, VariantType.Integer)
            ' Each container count adds up over all rows. Container k is shown only if it has a
            ' name for CliForDest and its total is above zero.
            AspettoBeni_totCont(2) += Conv(RigaDoc.Prodotto.QtaContenitore2, VariantType.Integer)
            AspettoBeni_totCont(3) += Conv(RigaDoc.Prodotto.QtaContenitore3, VariantType.Integer)
            AspettoBeni_totCont(4) += Conv(RigaDoc.Prodotto.QtaContenitore4, VariantType.Integer)
            AspettoBeni_totCont(5) += Conv(RigaDoc.Prodotto.QtaContenitore5, VariantType.Integer)

            ' calcola il peso della riga e incrementa il totale 
            TotPeso += RigaDoc.Prodotto.Qta.Qta * New MagaRead(RigaDoc.Prodotto.Art).PESOUNIT
        Next

        ' imposta stringa aspetto beni e qta fisse (colli, peso)
        SetAspettoBeni_PopolaStringa(CType(TotPeso, Single))
    End Sub

    ''' <summary>
    ''' Imposta l'aspetto dei beni dal numero dei contenitori (su magazzino prima dell'acquisizione) proveniente
    ''' dal raggruppamento che aveva generato una fattura (chiamata preferibilmente dopo AcquisisciRigheDocumentoOrigine)
    ''' </summary>
    ''' <param name="RigheDoc">la collection delle righe di fattura</param>
    ''' <remarks></remarks>
    Public Sub SetAspettoBeniFattura(ByVal RigheDoc As Collection)
        Dim RigaDoc As FattureCliente_Riga ' righe documento di carico 
        Dim TotPeso As Double

        TotPeso = 0

        ' svuota tot
        SetAspettoBeni_ResetTotCont()
        ' read righe documento di carico
        For Each RigaDoc In RigheDoc
            ' calcolo tot cont.
            AspettoBeni_totCont(1) += Conv(RigaDoc.Prodotto.QtaContenitore1, VariantType.Integer)
            AspettoBeni_totCont(2) += Conv(RigaDoc.Prodotto.QtaContenitore2, VariantType.Integer)
            AspettoBeni_totCont(3) += Conv(RigaDoc.Prodotto.QtaContenitore3, VariantType.Integer)
            AspettoBeni_totCont(4) += Conv(RigaDoc.Prodotto.QtaContenitore4, VariantType.Integer)
            AspettoBeni_totCont(5) += Conv(RigaDoc.Prodotto.QtaContenitore5, VariantType.Integer)

            ' calcola il peso della riga e incrementa il totale 
            TotPeso += RigaDoc.Prodotto.Qta.Qta * New MagaRead(RigaDoc.Prodotto.Art).PESOUNIT
        Next
        ' imposta stringa aspetto beni e qta fisse (colli, peso)
        SetAspettoBeni_PopolaStringa(CType(TotPeso, Single))
    End Sub

    ''' <summary>
    ''' Azzera il totale colli contenuto in aspettoBeni_totcont
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetAspettoBeni_ResetTotCont()
        Dim i As Integer

        ' Containers are numbered 1 to 5, and index 0 is never used.
        For i = 1 To 5
            AspettoBeni_totCont(i) = 0
        Next
    End Sub

    ''' <summary>
    ''' Popola la stringa dell'aspetto beni e i totali numerici dei contenitori
    ''' </summary>
    ''' <param name="TotPesoCalcolato">Valore totale del peso lordo calcolato (in Kg)</param>
    ''' <remarks></remarks>
    Private Sub SetAspettoBeni_PopolaStringa(ByVal TotPesoCalcolato As Single)
        Dim k As Integer
        Dim StrCont As Boolean
        Dim ICont As Integer
        Dim TotCont As Integer

        '
        ' popola la stringa dell'aspetto beni solo se vuota o già composta tra < >
        Try
            ' Rebuilds only an empty description or one already wrapped in "< >", so text typed by
            ' hand is kept. A bracketed one is rebuilt from scratch.
            If Conv(AspettoBeni, VariantType.String) = "" Or (Left(AspettoBeni, 1) = "<" And Right(AspettoBeni, 1) = ">") Then
                StrCont = False
                ' compila stringa contenitori
                For k = 1 To 5
                    's'è il contenitore e ci sono pezzi
                    If Conv(GetGBL_CONTENITORE(k, CliForDest), VariantType.String) <> "" And AspettoBeni_totCont(k) > 0 Then
                        ' aggiunge simboli
                        If Not StrCont Then AspettoBeni = "< "
                        ' compone la stringa
                        AspettoBeni = AspettoBeni + CStr(AspettoBeni_totCont(k)) + " " + GetGBL_CONTENITORE(k, CliForDest) + ", "
                        ' Marks that at least one container was written, so the opening "< " is
                        ' added once and the closing " >" only when something was written.
                        StrCont = True
                    End If
                Next
                ' aggiunge simboli alla fine della stringa
                If StrCont Then
                    ' Drops the trailing ", " left by the last container and closes the bracket.
                    ' For example, totals 3 and 2 give "< 3 CASSE, 2 PALLET >" when containers 1
                    ' and 2 are named CASSE and PALLET.
                    AspettoBeni = Mid(AspettoBeni, 1, Len(AspettoBeni) - 2) + " >"
                End If
            End If
        Catch ex As Exception

        End Try

        ' rileva dai dati dei contenitori delle righe del documento se riutilizzare il campo NColli
        Try
            TotCont = 0
            For ICont = 1 To 5
                TotCont += AspettoBeni_totCont(ICont)
            Next
            ' se sono stati forniti gli elementi del contenitore li sovrappone
            If TotCont <> 0 Then
                ' A zero total leaves the NColli already on the document as it is.
                NColli = TotCont
            End If
        Catch ex As Exception

        End Try

        ' se c'è il peso calcolato dal magazzino utilizza quello per sovrapporlo
        If TotPesoCalcolato <> 0 Then
            ' legge in gr il peso e trasforma in Kg
            TotPesoCalcolato = Arrotonda(TotPesoCalcolato / 1000, 0.001)
            ' A zero computed weight leaves the existing Peso as it is.
            Peso = TotPesoCalcolato
        End If
    End Sub

#Region " Scadenze "


    ''' <summary>
    ''' formatta la riga della generazione scadenze
    ''' </summary>
    ''' <param name="eScadenza"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Format_RigaScadenza(ByVal eScadenza As Documenti_Scadenza) As String
        Dim strRiga As String = ""

        strRiga += Conv(eScadenza.ScadRata, VariantType.String) & ";"
        ' The amount is rounded with GBL_ARROTONDAMENTO_EURO, and the line ends with ";" after the
        ' amount.
        strRiga += Conv(Arrotonda(eScadenza.ImpRata, GBL_ARROTONDAMENTO_EURO), VariantType.String) & ";"
        Format_RigaScadenza = strRiga
    End Function


    ''' <summary>
    ''' Carica la collection relativa alle scadenze relative 
    ''' a un ordine o a una fattura
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Scadenze_LeggiDaFA_SCAD()
        Dim AQua As Boolean
        Dim SqlText As String
        Dim RdSELECT As DBReader
        Dim eScadenza As Documenti_Scadenza

        If IsPagamentoComeConvenuto(UCase(Pagam)) Then
            ' NB tabella delle scadenze già gestite, non operare
            If Documenti_Scadenze.Count < 1 Then
                ' Rows are ordered by due date so the collection keeps the instalments in
                ' chronological order.
                SqlText = "SELECT * FROM FA_SCAD WHERE SF_NUMERO = " & CSQL(W_Numero, ConvSQL.Automatico, False) & " ORDER BY SF_DATASCAD"
                '
                AQua = IsCliente()
                If AQua Then
                Else
                    ' Supplier documents keep their schedule in FF_SCAD. The column names do not
                    ' contain "FA_SCAD", so only the table name is replaced.
                    SqlText = SqlText.Replace("FA_SCAD", "FF_SCAD")
                End If
                '
                RdSELECT = New DBReader
                RdSELECT.Open("", Nothing, SqlText)

                While RdSELECT.Read
                    eScadenza.ScadRata = Conv(RdSELECT.FieldValue("SF_DATASCAD"), VariantType.Empty)
                    eScadenza.ImpRata = Conv(RdSELECT.FieldValue("SF_IMPRATA"), VariantType.Empty)
                    Documenti_Scadenze.Add(eScadenza)
                End While

                RdSELECT.Close()
                RdSELECT = Nothing

            End If
        End If
    End Sub

    ''' <summary>
    ''' leggendo dalla proprietà Documenti_Scadenze_RigheSuTesto imposta la collection 
    ''' documenti scadenze
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Scadenze_CopiaDa_RigheSuTesto()
        Dim eScadenza As Documenti_Scadenza
        Dim aCollection As ArrayList
        Dim aStr As String = ""

        ' Clears first, so the text fully replaces the current schedule.
        Documenti_Scadenze.Clear()

        aCollection = ConvMemoToArrayList(Documenti_Scadenze_RigheSuTesto)

        For Each aStr In aCollection
            ' Reading stops at the first blank line. Any lines after it are ignored, including the
            ' empty one left by the final vbCrLf.
            If aStr = "" Then
                Exit For
            End If
            ' Each line is "due date;amount", the layout written by Scadenze_CopiaIn_RigheSuTesto.
            eScadenza.ScadRata = Conv(GetValueFromColumn(aStr, 1, ";"), VariantType.Date)
            eScadenza.ImpRata = Conv(GetValueFromColumn(aStr, 2, ";"), VariantType.Double)
            Documenti_Scadenze.Add(eScadenza)
        Next
    End Sub

    ''' <summary>
    ''' copia collection Documenti_Scadenza in Documenti_Scadenze_RigheSuTesto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Scadenze_CopiaIn_RigheSuTesto()
        Dim eScadenza As Documenti_Scadenza

        Documenti_Scadenze_RigheSuTesto = ""
        For Each eScadenza In Documenti_Scadenze
            ' One instalment per line as "date;amount" followed by vbCrLf. Unlike
            ' Format_RigaScadenza, the amount is not rounded here.
            Documenti_Scadenze_RigheSuTesto += Conv(eScadenza.ScadRata, VariantType.String) & ";"
            Documenti_Scadenze_RigheSuTesto += Conv(eScadenza.ImpRata, VariantType.String) & vbCrLf
        Next

    End Sub

#End Region


End Class
