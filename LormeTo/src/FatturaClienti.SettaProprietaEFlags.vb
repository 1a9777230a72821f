' Prepares a customer invoice for saving, runs the actions that depend on its printed flag, and
' checks whether its date may still be changed. Salva_SettaProprietaClasse assigns the number and
' counter references, recomputes totals through Valorizza, derives installment dates from
' CollScadenze and may add a stamp cost. Salva_EseguiMetodiClasse calls RendiTemporanea when an
' invoice goes from printed to not printed, which deletes the linked movements, due dates and GED
' documents. IsUpdatable compares the document date with the global accounting cut-off dates.
Imports DorroVo
Imports ClsB_Base
Partial Public Class FatturaClienti
    Inherits Documenti
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' If AssegnaProgr also returns 0, the method stops before touching any other field;
        ' reaching the end returns 0, the Integer default.
        If W_Numero = 0 Then W_Numero = AssegnaProgr()
        If W_Numero = 0 Then Return ErrInt.DbCommandFailed
        'NON SERVE MA LO METTO PER CHIAREZZA
        CLERK_TARGA = UCase(CLERK_TARGA)
        CLERK_TARGA = CLERK_TARGA.Replace(" ", "")

        AllineamentoCapZIP()
        ' Keeps the year consistent with the document date.
        Num_Es.Anno = Num_Es.Data.Year

        If Magaz = "" Then Magaz = Gea.GetGBL_MAGAZ()
        ' When the global flag is False, the VAT settlement date follows the document date;
        ' otherwise the user's value stays.
        If Gea.GetGBL_LIQIVAxDATADOC_DATAUTENTE() = False Then DataLiqIVA = Num_Es.Data
        ' Only Nessuno moves to Stampata; any other state is left as it is.
        If StatoFattura = GEA_StatoFatturaClienti.Nessuno Then
            If Stampata Then StatoFattura = GEA_StatoFatturaClienti.Stampata
        End If
        Me.CambioTipoDocumento(TipoDocumento)
        If bMovCont Then
            ' Both references come from the same counter, so the loop below asks again until
            ' RifMovCont2 differs from RifMovCont, pausing between calls; two equal non-zero
            ' values also trigger a new second one.
            If RifMovCont = 0 Then RifMovCont = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True, 0, 0)
            Form.DoEvents() : Wait(1)
            If RifMovCont2 = 0 Then RifMovCont2 = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True, 0, 0)
            Do
                Form.DoEvents()
                If RifMovCont2 = RifMovCont Then
                    Wait(1)
                    RifMovCont2 = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True, 0, 0)
                Else
                    Exit Do
                End If
            Loop
        End If
        ' A reference that is already set is kept.
        If bMovMag Then If RifMovMag = 0 Then RifMovMag = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MM", True, 0, 0)
        ' Totals must be current before TotFat is read below.
        Me.Valorizza()
        Dim X As TipoFatture = Gea.GetTipoFat(Me.TipoDocumento)
        ' Corrispettivi types and the two global payment codes count the whole total as already
        ' paid.
        If X.CORRISPETTIVI Then AnticipoPagato = TotFat
        If Pagam = Gea.GetGBL_PAGAM_PAGATO() Or Pagam = Gea.GetGBL_PAGAM_ACOMPENSAZIONE() Then AnticipoPagato = TotFat
        ' l'anticipo pagato è in Doc e non in orig che andrebbe bene solo in inserimento 
        'sul ricaricamento dal db si perderebbe se non ci fosse anche in Doc
        If Me.TipoDocumento = Gea.GetGBL_TIPOFATTURA_RICEVUTAFISCALE_SEGUEFATTURA Then
            DaFatturare = True
            Dim Ao As Anag = Gea.GetAnag(Conv(Me.CliForFat, vbString))
            Me.RAGGRBOLLE = Ao.RAGGRBOLLE
        Else
            DaFatturare = False
        End If
        ' se non è cambiata la scadenza allora la mette in carico
        Dim Prima As Boolean = True
        ' Dates before the document date are raised to it.
        If Conv(DataPrimaRata, vbDate) < Conv(Num_Es.Data, vbDate) Then DataPrimaRata = Conv(Num_Es.Data, vbDate)
        If Conv(DataUltimaRata, vbDate) < Conv(Num_Es.Data, vbDate) Then DataUltimaRata = Conv(Num_Es.Data, vbDate)
        If Conv(DataLiqProvv, vbDate) < Conv(Num_Es.Data, vbDate) Then DataLiqProvv = Conv(Num_Es.Data, vbDate)
        Dim bCancol As Boolean = False
        ' An empty collection is built temporarily with 0.1 and reloaded with 0 at the end, so the
        ' dates can still be read from it.
        If CollScadenze.Count < 1 Then
            Me.CaricaCollScadenze(0.1)
            bCancol = True
        End If
        Dim S As Scadenze
        ' First and last installment follow collection order; an empty collection leaves the
        ' clamped dates.
        For Each S In Me.CollScadenze
            If Prima Then
                DataPrimaRata = S.DataScad
                Prima = False
            End If
            DataUltimaRata = S.DataScad
        Next
        ' Example: document 10 March, DataLiqProvv 1 March becomes 10 March above, then takes the
        ' last due date, such as 30 April.
        If Conv(DataLiqProvv, vbDate) <= Conv(Num_Es.Data, vbDate) Then DataLiqProvv = Conv(DataUltimaRata, vbDate)
        If bCancol Then CaricaCollScadenze(0)
        ' A stamp cost already set is never recalculated.
        If Me.SpBolli = 0 Then
            Dim Tot_Imp_Cod_AssBolliva As Single = 0
            For Each Ax As FattureCliente_Riga In Me.FattureCliente_Righe
                Ax.Prodotto.Importo = Gea.CalcolaImporto(Ax.Prodotto.Pre, Ax.Prodotto.Qta.Qta, 0)
                Dim CodEs As String = Conv(Ax.Prodotto.Iva.Esenz, vbString)
                ' A line with no exemption code uses the header code.
                If CodEs = "" Then CodEs = Conv(Iva.Esenz, vbString)
                If IsEsenzioneReale(CodEs) Then Tot_Imp_Cod_AssBolliva += Conv(Ax.Prodotto.Importo, vbDouble)
            Next
            ' The cost is added only when the global flag or the customer allows it, then dropped
            ' again if the recomputed virtual-stamp total is still below the threshold.
            If Tot_Imp_Cod_AssBolliva >= Gea.GetGBL_IMPOFATT_X_BOLLI() Then
                Dim A As Anag = Gea.GetAnag(Conv(Me.CliForFat, vbString))
                If Gea.GetGBL_FATT_INSERTBOLLO() Or A.BolloInFattura Then
                    Me.SpBolli = Gea.GetGBL_COSTO_BOLLO()
                    Me.Valorizza()
                    If Me.TotCodiciEsenzioni_xBolloVirtuale < Gea.GetGBL_IMPOFATT_X_BOLLI() Then
                        Me.SpBolli = 0 : Me.Valorizza()
                    End If
                End If
            End If
        End If


        Me.Operatore = GetSiglaOperatore()
        Me.DataUltMod = Now

    End Function
    Protected Overrides Function Salva_EseguiMetodiClasse() As Integer
        ' A printed invoice only recomputes totals; a new unprinted one does nothing here.
        If Stampata Then
            Valorizza()
        Else
            If OldStampata Then 'vecchio stampata (cambiato da stampato a non stampata)
                'cancella senza controllo di abilitazione.
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, RendiTemporanea())
            End If
        End If

        Return DBCLASS_ULTERR

    End Function
#Region "Flags"
    Public Function IsUpdatable(Optional ByVal NoVerify As Boolean = False) As Boolean
        ' With accounting off, every date is accepted.
        If Gea.GetGBL_CONTABILITA() Then
            ' The checks use >= and <=, so a date equal to the cut-off is also refused; the first
            ' failing check reports its message and returns False.
            If Conv(Gea.GetGBL_DATABLOCCO_CONTAB(), vbDate) >= Conv(Num_Es.Data.Date, vbDate) Then
                MyBase.ErroreValidazione("Periodo fiscale bloccato dall'amministratore", "")
                Return False
            End If
            If Conv(Gea.GetGBL_DATACH_CONTAB(), vbDate) >= Conv(Num_Es.Data.Date, vbDate) Then
                MyBase.ErroreValidazione("Periodo fiscale già chiuso", "")
                Return False
            End If

            If Num_Es.Data.Date <= Gea.GetGBL_CONTAB_ULTDATA_REGIVA() Then
                MyBase.ErroreValidazione("Data precedente a ultima stampa sul Registro IVA", "")
                Return False
            End If
            If Num_Es.Data.Date <= Gea.GetGBL_CONTAB_ULTDATA_GIORNALE() Then
                MyBase.ErroreValidazione("Data precedente a ultima stampa sul Giornale", "")
                Return False
            End If
        End If
        Return True
    End Function
    '*************************************************************************************************************
    'RendiTemporanea
    '*************************************************************************************************************
    Private Function RendiTemporanea() As Integer
        ' Outside the printed-to-unprinted change the function exits returning 0.
        If Stampata = False And OldStampata = True Then
            StatoFattura = GEA_StatoFatturaClienti.Nessuno
        Else
            Exit Function
        End If
        Dim ErrElimina As Integer = 0
        ' Each linked movement with a non-zero reference is deleted and its error added to the
        ' result; the references themselves stay.
        If Conv(RifMovCont, vbLong) <> 0 Then
            Dim M As New MovimentoContabilita(RifMovCont, False, , Me)
            ErrElimina = SommaErrore(ErrElimina, M.Elimina(RifMovCont, False, True, , True))
        End If
        If Conv(RifMovCont2, vbLong) <> 0 Then
            Dim M2 As New MovimentoContabilita(RifMovCont2, False, , Me)
            ErrElimina = SommaErrore(ErrElimina, M2.Elimina(RifMovCont2, False, True, , True))
        End If
        If Conv(RifMovMag, vbLong) <> 0 Then
            Dim Mag As New MovimentoMagazzino(RifMovMag, False, , Me)
            ErrElimina = SommaErrore(ErrElimina, Mag.Elimina(RifMovMag, , True))
        End If
        ' This local collection hides the member of the same name; its result and that of the GED
        ' deletion are not added to ErrElimina.
        Dim CollScadenze As New Scadenzario(Nothing, Me)
        CollScadenze.EliminaScadenzeFattura(W_Tipo, W_Numero)
        If Gea.GetGBL_GED() Then
            Dim D As New GED_Documenti(Me.GetGEDKey(""), Me)
            D.Elimina(Me.GetGEDKey(""), False)
        End If
        Return ErrElimina
    End Function

#End Region

End Class
