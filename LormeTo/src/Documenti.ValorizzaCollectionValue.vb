' Fills the Documenti print-value collection with the values a print layout looks up by key: party
' details, document totals, VAT and due-date lists, and the general conditions for the document
' type. The collection is emptied first and then filled in a fixed order, and any failure is
' reported through Errore, leaving the collection only partly filled.
Imports ClsB_Base

Partial Public Class Documenti
    Inherits ClsB_Base.DBClass



#Region "Event Handlers"

#End Region


#Region "ELEMENTI DI STAMPA PER DESCRIZIONE COLONNE VALORI"


#End Region

    Private Sub ValorizzaCollectionValue()
        Try

            ' Emptying first means each key is added once per run, so calling this method again
            ' does not meet keys left from an earlier run.
            ClearCollection(PrintCollectionValue)

            PrintCollectionValue.Add(sAnag_Mittente, "ANAG_MITTENTE")

            PrintCollectionValue.Add(sAnag_DestMerce, "ANAG_DESTMERCE")
            PrintCollectionValue.Add(sAnag_DestMerce_SoloRagSocSeDiversa, "ANAG_DESTMERCE_SOLORAGSOCSEDIVERSA")
            PrintCollectionValue.Add(sAnag_IntFatturaFattAcc, "ANAG_INTFATTURAFATTACC")
            PrintCollectionValue.Add(sAnag_IntFattura, "ANAG_INTFATTURA")
            PrintCollectionValue.Add(sAnag_SedeLegale, "ANAG_SEDELEGALE")
            PrintCollectionValue.Add(sAnag_PartitaIVA, "ANAG_PARTITAIVA")
            PrintCollectionValue.Add(sAnag_CodFiscale, "ANAG_CODFISCALE")
            PrintCollectionValue.Add(sAnag_Vettore, "ANAG_VETTORE")
            PrintCollectionValue.Add(sAnag_Agente, "ANAG_AGENTE")
            PrintCollectionValue.Add(sAnag_Subagente, "ANAG_SUBAGENTE")
            PrintCollectionValue.Add(sAnag_Tel, "ANAG_TEL")
            PrintCollectionValue.Add(sAnag_Fax, "ANAG_FAX")
            PrintCollectionValue.Add(sAnag_EMail, "ANAG_EMAIL")
            PrintCollectionValue.Add(sAnag_PEC, "ANAG_PEC")
            PrintCollectionValue.Add(sAnag_CodSDI, "ANAG_SDI")

            ' Totals are stored as they stand in their fields and none are computed here.
            PrintCollectionValue.Add(SpBolli, "SPBOLLI")
            PrintCollectionValue.Add(TotFat, "TOTFAT")
            PrintCollectionValue.Add(TotMerce, "TOTMERCE")
            PrintCollectionValue.Add(TotImpon, "TOTIMPON")
            PrintCollectionValue.Add(TotImpos, "TOTIMPOS")
            PrintCollectionValue.Add(TotCodiciEsenzioni, "TOTESENZ")
            PrintCollectionValue.Add(TotOmaggi, "TOTOMAGGI")
            PrintCollectionValue.Add(TotDaPagare, "TOTDAPAGARE")

            PrintCollectionValue.Add(sELENCOIVA, "ELENCOIVA")
            PrintCollectionValue.Add(sELENCOSCADENZE, "ELENCOSCADENZE")
            ' NOTEPROVA holds fixed three-line sample text joined by CR/LF and is not taken from
            ' the document.
            PrintCollectionValue.Add("R1" & vbCrLf & "R2" & vbCrLf & "R3", "NOTEPROVA")
            ' CONDIZIONI_GENERALI is always added: quotes and orders share the orders text, and
            ' any other type gets an empty string, so a lookup of the key still finds an entry.
            Select Case W_Tipo
                Case GEA_TipoDocumento.FatturaClienti
                    PrintCollectionValue.Add(GetGBL_STAMPA_CONDIZIONI_GENERALI_FATTURA, "CONDIZIONI_GENERALI")
                Case GEA_TipoDocumento.DDTClienti
                    PrintCollectionValue.Add(GetGBL_STAMPA_CONDIZIONI_GENERALI_DDT, "CONDIZIONI_GENERALI")
                Case GEA_TipoDocumento.PreventivoClienti, GEA_TipoDocumento.OrdineClienti
                    PrintCollectionValue.Add(GetGBL_STAMPA_CONDIZIONI_GENERALI_ORDINI, "CONDIZIONI_GENERALI")
                Case Else
                    PrintCollectionValue.Add("", "CONDIZIONI_GENERALI")
            End Select


        Catch ex As Exception
            Dim myError As New Errore
            ' The error is not rethrown, so the caller goes on with whatever entries were added
            ' before the failure.
            myError.ManagedInternalError("", Me.GetType.ToString, 99, "Valorizzazione CollectionValue fallita ", Nothing, False)
        End Try
    End Sub


End Class


#Region "Classi Specializzate"


#End Region
