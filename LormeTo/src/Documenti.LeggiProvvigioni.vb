' Works out the agent and sub-agent commission text for a document line, and values the whole
' document. The commission lookup tries three sources in order: blocked commissions by article,
' variant and total discount; per-agent conditions keyed by article classification and payment
' code; then the price list. Each of agent and sub-agent stops at the first source that yields a
' value. Price-list reads are cached per invoice customer, article and variant in a session or
' form collection, so the list is not reloaded for every line. Valuation reads registry and
' currency data, adds the expenses to the rows, computes VAT and stores the taxable and tax
' totals.
Imports System.Windows
Imports System.Web
Imports ClsB_Base
Imports System.Data.SqlClient

Partial Public Class Documenti
    Inherits DBClass

    ' Esegue la lettura delle provvigioni del prodotto.  Il flusso e':
    '
    '   0) Legge eventuali provvigioni bloccate per articolo e variante
    '
    '   1) Se non ci sono provvigioni bloccate, legge la definizione delle provvigioni per agente e sottoagente
    '
    '   2) Se non ha ancora trovato provvigioni, legge il listino prezzi
    '
    Public Function LeggiProvvigioni(ByRef TextProvvAg As String, ByRef TextProvvSub As String, _
                                     ByVal wCodArt As String, ByVal wVar As String, ByVal wScontoTot As Single, _
                                     ByVal wCodAgente As String, ByVal wCodSubAgente As String, _
                                     ByVal wCodPagam As String) As Boolean
        ' Provvigioni Bloccate
        Dim WProvvAgBloccato As Boolean = False
        Dim WProvvSubBloccato As Boolean = False

        ' Lettura Condizioni di Vendita Clienti
        Dim SC As New Listino_ProvvXSconti(wCodArt, wVar)

        ' Provvigioni Agente 
        Dim WTmpProvvAg As Single = SC.GetProvvAg(wScontoTot)
        ' A negative result means no blocked commission exists, and zero or more is accepted, so a
        ' blocked 0 is a valid value. The flag makes the later sources skip the agent.
        If WTmpProvvAg >= 0 Then
            TextProvvAg = [Global].Conv(WTmpProvvAg, VariantType.String, "")
            WProvvAgBloccato = True
        End If

        ' The sub-agent is resolved independently, so one side can be blocked while the other
        ' falls through to the next source.
        Dim WTmpProvvSub As Single = SC.GetProvvSub(wScontoTot)
        If WTmpProvvSub >= 0 Then
            TextProvvSub = [Global].Conv(WTmpProvvSub, VariantType.String, "")
            WProvvSubBloccato = True
        End If

        ' Se non ho trovato sconti, li cerco nella condizione agente
        If Not WProvvAgBloccato And ([Global].Conv(wCodAgente, VariantType.String, "") <> "") Then

            Dim CodCatArt As String = ""
            Dim CodFamiglia As String = ""
            ' The article record supplies the two classification codes passed to the condition
            ' lookup. They are passed in the order they are assigned here.
            Dim MRead As MagaRead = Gea.GetMagaRead(wCodArt)
            CodCatArt = MRead.Famiglia
            CodFamiglia = MRead.Categ

            Dim bb As New Listino_ProvvAgente_XSconto(New Listino_ProvvAgente_XSconto_Chiave)
            Dim WTmpSingle As Single = bb.GetProvvigione(wCodAgente, CodCatArt, CodFamiglia, wCodPagam, wScontoTot)
            If WTmpSingle >= 0 Then
                TextProvvAg = [Global].Conv(WTmpSingle, VariantType.String, "")
                WProvvAgBloccato = True
            End If

        End If

        ' Se non ho trovato sconti, li cerco nella condizione Subagente
        If Not WProvvSubBloccato And ([Global].Conv(wCodSubAgente, VariantType.String, "") <> "") Then

            ' Same lookup as for the agent, using the sub-agent code; the article record is read
            ' again for this branch.
            Dim CodCatArt As String = ""
            Dim CodFamiglia As String = ""
            Dim MRead As MagaRead = Gea.GetMagaRead(wCodArt)
            CodCatArt = MRead.Famiglia
            CodFamiglia = MRead.Categ

            Dim bb As New Listino_ProvvAgente_XSconto(New Listino_ProvvAgente_XSconto_Chiave)
            Dim WTmpSingle As Single = bb.GetProvvigione(wCodSubAgente, CodCatArt, CodFamiglia, wCodPagam, wScontoTot)
            If WTmpSingle >= 0 Then
                TextProvvSub = [Global].Conv(WTmpSingle, VariantType.String, "")
                WProvvSubBloccato = True
            End If

        End If


        ' Se non ho trovato provvigioni bloccate, cerco il listino 
        If Not WProvvAgBloccato And Not WProvvSubBloccato Then
            ' The price list is read only when neither side found a value. If just one side did,
            ' the other keeps whatever text the caller passed in.
            Dim WDatiPrezzi As GEA_Prezzi = Nothing
            ' The cache key joins customer, article and variant; for example, customer C01,
            ' article A100 and an empty variant give PROVVIGIONI_C01_A100_.
            Dim TmpCollectionKey As String = "PROVVIGIONI_" & [Global].Conv(CliForFat, VariantType.String, "") & "_" & [Global].Conv(wCodArt, VariantType.String, "") & "_" & [Global].Conv(wVar, VariantType.String, "")

            ' Leggo I prezzi solo una volta ( sintassi che evita il ricaricamento del listino ad ogni riga )
            Try
                ' Any lookup error is swallowed so that reading the cache never stops the method.
                ' A web service has no cache branch.
                Try
                    If [Global].IsWebProject Then
                        WDatiPrezzi = CType(HttpContext.Current.Session("GBL_LEGGITABELLA_COLLECTION")(TmpCollectionKey), GEA_Prezzi)
                    ElseIf [Global].IsWebService Then

                    Else
                        WDatiPrezzi = CType(FORM.GBL_LEGGITABELLA_COLLECTION(TmpCollectionKey), GEA_Prezzi)
                    End If
                Catch ex As Exception

                End Try

                ' A cached entry whose agent commission is zero is treated as absent, so the full
                ' list is reread and stored under the key.
                If WDatiPrezzi.ProvvAg = 0 Then
                    WDatiPrezzi = LeggiListinoCompleto([Global].Conv(wCodArt, VariantType.String, ""), [Global].Conv(wVar, VariantType.String, ""), 1, Nothing)
                    Try
                        If [Global].IsWebProject Then
                            ' A Visual Basic Collection rejects a duplicate key with an error, and
                            ' that error is ignored here, so the earlier entry is kept.
                            HttpContext.Current.Session("GBL_LEGGITABELLA_COLLECTION").Add(WDatiPrezzi, TmpCollectionKey)
                        ElseIf [Global].IsWebService Then

                        Else
                            FORM.GBL_LEGGITABELLA_COLLECTION.Add(WDatiPrezzi, TmpCollectionKey)
                        End If
                    Catch ex As Exception

                    End Try
                End If

            Catch ex As Exception

            End Try

            ' The list applies only when the blocked read returned exactly -1, and only a positive
            ' list value replaces the text.
            If WTmpProvvAg = -1 Then
                ' Provvigione di Agente
                If [Global].Conv(WDatiPrezzi.ProvvAg, VariantType.Single, "") > 0 Then
                    TextProvvAg = [Global].Conv(WDatiPrezzi.ProvvAg, VariantType.String, "")
                End If
            End If

            If WTmpProvvSub = -1 Then
                ' Provvigione di Sub-Agente
                If [Global].Conv(WDatiPrezzi.ProvvSub, VariantType.Single, "") > 0 Then
                    TextProvvSub = [Global].Conv(WDatiPrezzi.ProvvSub, VariantType.String, "")
                End If
            End If
        End If

        ' The result is always True; the outcome is carried in the two ByRef strings.
        Return True
    End Function


    ''' <summary>
    ''' Only empty names are filled, so names set earlier are kept. With a prefix of RD, the article
    ''' field becomes RDART.
    ''' </summary>
    Private Sub CaricaNomiCampoDettaglio()
        If NomeCampoDettaglio_CodArt = "" Then NomeCampoDettaglio_CodArt = NomePrefixDettaglio & "ART"
        If NomeCampoDettaglio_Variante = "" Then NomeCampoDettaglio_Variante = NomePrefixDettaglio & "VAR"
        If NomeCampoDettaglio_Prezzo = "" Then NomeCampoDettaglio_Prezzo = NomePrefixDettaglio & "PREZZO"
        If NomeCampoDettaglio_Sc1 = "" Then NomeCampoDettaglio_Sc1 = NomePrefixDettaglio & "SC1"
        If NomeCampoDettaglio_Sc2 = "" Then NomeCampoDettaglio_Sc2 = NomePrefixDettaglio & "SC2"
        If NomeCampoDettaglio_Sc3 = "" Then NomeCampoDettaglio_Sc3 = NomePrefixDettaglio & "SC3"
        If NomeCampoDettaglio_ProvvAg = "" Then NomeCampoDettaglio_ProvvAg = NomePrefixDettaglio & "PROVVAG"
        If NomeCampoDettaglio_ProvvSub = "" Then NomeCampoDettaglio_ProvvSub = NomePrefixDettaglio & "PROVVSUB"
    End Sub


    Protected Sub ValorizzaDocumento(ByVal Righe_CalcoloIVA As Collection)
        Try
            Dim W_Anag As Anag = GetAnag(CliForFat)

            ' --- Aggiorna la valorizzazione del documento leggendo i dati dalle Anagrafiche
            Valorizza_LeggiDatiAnag(W_Anag)

            ' Valorizzazione Valuta
            Valorizza_LeggiDatiValuta()

            ' Scorre le righe del documento per verificarne l'effettivo importo (totale)
            Try

                ' The transport, assembly, collection and packing expenses are summed and passed
                ' to the VAT calculation together with the rows.
                Dim ImportoConSpese As Double = 0
                ImportoConSpese += Conv(SpTrasp, VariantType.Double, "")
                ImportoConSpese += Conv(SpMontaggio, VariantType.Double, "")
                ImportoConSpese += Conv(SpIncasso, VariantType.Double, "")
                ImportoConSpese += Conv(SpImb, VariantType.Double, "")

                ' Only supplier quotes and supplier orders use false; every other document type
                ' uses true.
                Dim WFattEu As Boolean = True
                Select Case W_Tipo
                    Case GEA_TipoDocumento.PreventivoFornitori, GEA_TipoDocumento.OrdineFornitori
                        WFattEu = False
                End Select

                Dim DatiIva As String = CalcolaIva(WFattEu, CliForFat, ImportoConSpese, Righe_CalcoloIVA, "IMPORTI", Conv(Iva.Esenz, VariantType.String, ""), W_Anag, True, Conv(Iva.PercIVA, VariantType.Single, ""))
                TotImpon = Conv(RigaCampoMemo(DatiIva, 1), VariantType.Double, "")
                TotImpos = Conv(RigaCampoMemo(DatiIva, 2), VariantType.Double, "")

            Catch ex As Exception

            End Try

            ' This still runs when the VAT block fails, and in that case the totals keep their
            ' previous values.
            ValorizzaCollectionValue()
        Catch ex As Exception
            ' Any other failure is reported through Errore with code 99 and is not rethrown.
            Dim Err As New Errore
            Err.ManagedInternalError("", Me.GetType.ToString, 99, "Valorizzazione Fattura fallita (4)", Nothing, False)
        End Try
    End Sub

End Class
