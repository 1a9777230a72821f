' Handles part of the supplier-invoice logic: reverse-charge exclusions, building an assembly from
' the rows, deletion, switching document type and recomputing values. Elimina first runs
' IsUpdatable against the accounting lock dates. It then removes the linked accounting, warehouse
' and archive records through DeleteLinkMov, and optionally the detail rows. Totals and due dates
' are refreshed only when no error has accumulated. CambioTipoDocumento sets the bMovMag,
' bMovCont, bNoteCredito and bNonScrivereScadenze flags, which MagazzinoDaMovimentare exposes in
' part. Valorizza recomputes each row amount before calling ValorizzaFattura and then adds the
' document-type description to the print values.
Imports ClsB_Base

Partial Public Class FatturaFornitore
    Inherits Documenti

    'SOTTO******************************************************************************************

    Public Function EscludiDaReverseCharge_GetValue(ByVal wIVAVer As GEA_IVA, Optional ByVal ValOut As String = "IVA") As Double
        Dim riga As FattureFornitore_Riga
        Dim Imp As Double = 0
        Dim Iva As Double = 0
        Try
            For Each riga In Me.FattureFornitore_Righe
                Dim wPercIVA As Single = CSng(Conv(riga.Prodotto.Iva.PercIVA, VariantType.Single))
                ' A row with a zero rate and no exemption code is treated as carrying the ordinary
                ' rate from Gea.GetGBL_IVAORD, so it can match a VAT code set at that ordinary
                ' percentage.
                If wPercIVA = 0 And Conv(riga.Prodotto.Iva.Esenz, VariantType.String) = "" Then wPercIVA = Gea.GetGBL_IVAORD()
                ' A row counts only when its rate, non-deductible percentage and exemption code
                ' all equal those of wIVAVer.
                If Conv(wPercIVA, VariantType.Single) = Conv(wIVAVer.PercIVA, VariantType.Single) Then
                    If Conv(riga.Prodotto.Iva.PercINDED, VariantType.Single) = Conv(wIVAVer.PercINDED, VariantType.Single) Then
                        If Conv(riga.Prodotto.Iva.Esenz, VariantType.String) = Conv(wIVAVer.Esenz, VariantType.String) Then
                            If riga.EscludiDaReverseCharge Then
                                Dim ImpR As Double = riga.Prodotto.Importo
                                ' The document's additional discount is applied to each row before
                                ' summing and rounded to the euro precision; for example, an
                                ' amount of 200 with ScontoAgg 10 gives 180.
                                If Me.ScontoAgg > 0 Then ImpR = Arrotonda(ImpR - (ImpR * Me.ScontoAgg / 100), Gea.GBL_ARROTONDAMENTO_EURO)
                                Imp += ImpR
                            End If
                        End If
                    End If
                End If
            Next
            ' Tax is computed once on the summed taxable amount rather than per row, so rounding
            ' happens a single time.
            If Imp > 0 Then
                Dim wPercIVA As Single = Gea.GetGBL_IVAORD()
                ' The rate comes from the VAT code's own percentage if it is nonzero. Otherwise it
                ' comes from the exemption's percentage when an exemption code is set, and
                ' otherwise from the ordinary rate. For example, a taxable amount of 180 at 22
                ' gives 39.6.
                If wIVAVer.PercIVA <> 0 Then
                    wPercIVA = CSng(Conv(wIVAVer.PercIVA, VariantType.Single))
                ElseIf Conv(wIVAVer.Esenz, VariantType.String) <> "" Then
                    wPercIVA = 0
                    Dim ESENZ As Esenzione = Gea.GetEsenz(CStr(Conv(wIVAVer.Esenz, VariantType.String)))
                    wPercIVA = ESENZ.PercIVA
                End If
                Iva += Arrotonda((Imp * wPercIVA / 100), Gea.GBL_ARROTONDAMENTO_EURO)
            End If

            ' Any ValOut other than "IVA" returns the taxable amount instead of the tax.
            If ValOut = "IVA" Then
                EscludiDaReverseCharge_GetValue = Iva
            Else
                EscludiDaReverseCharge_GetValue = Imp
            End If

        Catch ex As Exception
            ' Any exception in the loop or in the rate lookup makes the function return 0 for
            ' either output.
            EscludiDaReverseCharge_GetValue = 0
        End Try
    End Function

    ''' <summary>
    ''' Passes every row's product to Documenti_CreaAssemblaggio. The description joins series and
    ''' number with no separator, followed by " del " and the document date.
    ''' </summary>
    Public Function CreaAssemblaggioLivello1() As Long
        Dim PRODOTTI As New Collection
        ClearCollection(PRODOTTI)
        Dim Riga_Movimento As FattureFornitore_Riga
        For Each Riga_Movimento In Me.FattureFornitore_Righe
            PRODOTTI.Add(Riga_Movimento.Prodotto)
        Next
        Dim Descrizione As String
        Descrizione = "Rif.Doc.N." + Conv(Me.Num_Es.Serie, VariantType.String) + Conv(Me.Num_Es.Numero, VariantType.String) + " del " + Conv(Me.Num_Es.Data, VariantType.String)

        CreaAssemblaggioLivello1 = Documenti_CreaAssemblaggio(Me, CDate(Conv(Me.Num_Es.Data, VariantType.Date)), Me.CliForFat, Descrizione, Me.Progetto, PRODOTTI)
    End Function

#Region "ELIMINA"
    Public Function Elimina(ByVal NumInp As Long, Optional ByVal NoVerify As Boolean = False, _
                            Optional ByVal DeleteDetails As Boolean = True, _
                            Optional ByVal LabelValidate As Object = Nothing) As Integer
        ' Resets the validation state so messages from an earlier call are not carried into this
        ' one.
        Me.ValidateOnError = False
        Me.ValidateError = ""
        ' Returns 213 when the registration date falls in a locked or already printed period;
        ' nothing is deleted in that case.
        If Me.IsUpdatable(NoVerify) = False Then Return 213

        Me.Elimina_Start(LabelValidate)

        ' Setting W_Numero also changes what the Numero property returns.
        W_Numero = NumInp

        '---------------------------------------------------
        '******* elimino le righe del dettaglio ************
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteLinkMov(NoVerify))
        '******* elimino le righe del dettaglio ************
        '---------------------------------------------------
        If DeleteDetails = True Then
            ' Detail rows are removed only when DeleteDetails is True; each error code is merged
            ' into DBCLASS_ULTERR through SommaErrore.
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteFattureFornitore_Righe(W_Numero))
        End If

        ' Elimina_Stop receives the accumulated error, and its result becomes the final return
        ' code.
        DBCLASS_ULTERR = Elimina_Stop(DBCLASS_ULTERR)

        ' Totals and due dates are recalculated only after a deletion with no error.
        If DBCLASS_ULTERR = 0 Then Set_TotaliScadenze(False, Me.W_Numero)

        Return DBCLASS_ULTERR
    End Function
#End Region

    Public ReadOnly Property Numero() As Long
        Get
            Return W_Numero
        End Get
    End Property

    ''' <summary>
    ''' When accounting is enabled, four date limits are checked. A registration date equal to a
    ''' limit is rejected as well. Each failure records a validation message and returns False. With
    ''' accounting disabled, the result is always True.
    ''' </summary>
    Public Function IsUpdatable(Optional ByVal NoVerify As Boolean = False) As Boolean
        '------------------------------------------------------------------------------
        'VERIFICA DATA DI BLOCCO E CONTABILITA'
        If GetGBL_CONTABILITA() = True Then
            If Conv(GetGBL_DATABLOCCO_CONTAB(), VariantType.Date) >= Conv(Me.DataReg.Date, VariantType.Date) Then
                ErroreValidazione("Periodo fiscale bloccato dall'amministratore", "")
                Return False
            End If
            If Conv(GetGBL_DATACH_CONTAB(), VariantType.Date) >= Conv(Me.DataReg.Date, VariantType.Date) Then
                ErroreValidazione("Periodo fiscale già chiuso", "")
                Return False
            End If
            If Me.DataReg.Date <= GetGBL_CONTAB_ULTDATA_REGIVA() Then
                ErroreValidazione("Data precedente a ultima stampa sul Registro IVA", "")
                Return False
            End If
            If Me.DataReg.Date <= GetGBL_CONTAB_ULTDATA_GIORNALE() Then
                ErroreValidazione("Data precedente a ultima stampa sul Giornale", "")
                Return False
            End If
        End If
        Return True
    End Function

    Private Function DeleteLinkMov(Optional ByVal NoVerify As Boolean = False) As Integer
        ' Each linked record is deleted only when its reference is nonzero. The Integer return
        ' starts at 0, and each deletion's error code is combined into it.
        If Conv(Me.RifMovCont, VariantType.Long) <> 0 Then
            Dim Mov As New MovimentoContabilita(Me.RifMovCont, False, Nothing, Me, Nothing, Nothing, Nothing)
            DeleteLinkMov = SommaErrore(DeleteLinkMov, Mov.Elimina(Me.RifMovCont, NoVerify, True, Nothing, True))
        End If

        If Conv(Me.RifMovMag, VariantType.Long) <> 0 Then
            Dim MovimentoMagazzino As New MovimentoMagazzino(Me.RifMovMag, False, Nothing, Me, Nothing, Nothing)
            DeleteLinkMov = SommaErrore(DeleteLinkMov, MovimentoMagazzino.Elimina(Me.RifMovMag, Nothing, True, Nothing))
        End If

        If GetGBL_GED() Then
            ' The archive document is located by a key built from the file name part of
            ' NomeFileCliFor.
            Dim Documento As New GED_Documenti(Me.GetGEDKey(IOFileProperty_Name(Me.NomeFileCliFor)), Me)
            DeleteLinkMov = SommaErrore(DeleteLinkMov, Documento.Elimina(Me.GetGEDKey(IOFileProperty_Name(Me.NomeFileCliFor)), False))
        End If

    End Function

    Public ReadOnly Property MagazzinoDaMovimentare() As Boolean
        Get
            Return bMovMag
        End Get
    End Property

    Public Sub CambioTipoDocumento(ByVal CodTipoDoc As String)
        ' The DDT type enables the warehouse movement and disables accounting and the credit-note
        ' flag.
        If CodTipoDoc = GetGBL_TIPOFATTURA_DDTFORN() Then
            Me.TipoDocumento = Conv(CodTipoDoc, VariantType.String)
            Me.TipoDocumento_Desc = "DDT"
            bNoteCredito = False
            bMovMag = True
            bMovCont = False
            bNonScrivereScadenze = False
            OldTipoDocumento = Me.TipoDocumento
        Else
            Dim TIpoFat As TipoFatture = GetTipoFat(CodTipoDoc)
            Me.TipoDocumento = Conv(CodTipoDoc, VariantType.String)
            Me.TipoDocumento_Desc = Conv(TIpoFat.Descri, VariantType.String)
            bNoteCredito = Conv(TIpoFat.NOTACREDITO, VariantType.Boolean)
            bMovMag = Conv(TIpoFat.MOVMAG, VariantType.Boolean)
            ' A credit note never moves the warehouse, whatever its type record says.
            If IsNotaDiCredito(Me.TipoDocumento) = True Then bMovMag = False
            bMovCont = Conv(TIpoFat.MOVCONT, VariantType.Boolean)
            bNonScrivereScadenze = Conv(TIpoFat.NO_SCADENZE, VariantType.Boolean)
            ' The type just applied is kept in OldTipoDocumento.
            OldTipoDocumento = Me.TipoDocumento
        End If
    End Sub

    Public Sub Valorizza(Optional ByVal ValorizzaDettagli As Boolean = False)
        ' Rows are loaded on demand when the collection is empty.
        If Me.FattureFornitore_Righe.Count = 0 Then Me.LoadFattureFornitore_Righe(0, "*")

        ' Righe_Prodotto is cleared first so that repeated calls do not add duplicate products.
        ClearCollection(Me.Righe_Prodotto)

        Dim Riga As FattureFornitore_Riga
        For Each Riga In Me.FattureFornitore_Righe
            With Riga
                ' Importo is recomputed from price and quantity, with 0 passed as the third
                ' argument.
                Riga.Prodotto.Importo = CalcolaImporto(Riga.Prodotto.Pre, Riga.Prodotto.Qta.Qta, 0)
            End With
            Me.Righe_Prodotto.Add(Riga.Prodotto)
        Next

        ' ValorizzaFattura runs after the rows are recomputed, so it works on the updated amounts.
        ValorizzaFattura(False)

        ValorizzaCollectionValue_Private()
    End Sub
    Private Sub ValorizzaCollectionValue_Private()
        Try
            ' Add throws if the key is already present; the catch reports it through Errore with
            ' code 99, and Valorizza continues.
            Me.PrintCollectionValue.Add(Me.TipoDocumento_Desc, "TIPODOCUMENTO")
        Catch ex As Exception
            With New Errore
                .ManagedInternalError("", Me.GetType.ToString, 99, "Valorizzazione CollectionValue fallita ", Nothing, False)
            End With
        End Try
    End Sub
End Class
