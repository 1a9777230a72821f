Imports ClsB_Base

Partial Public Class FatturaClienti
    Inherits Documenti


    Public Sub Valorizza(Optional ByVal ValorizzaDettagli As Boolean = False)

        'carico tutte le righe relativa alla fattura
        If FattureCliente_Righe.Count = 0 Then
            ' Lines are loaded only when none exist, so lines already present are reused.
            LoadFattureCliente_Righe(0, "*")
        End If

        'Ciclo per trovare tutte gli importi delle singole righe e calcolare 
        'SE ho le CSC attive vado a totalizzare i contributi ambientali
        'del dettaglio Prodotti
        TotContrConai = 0
        ImpConai = 0

        ' Cleared first so that calling Valorizza again does not add the same products twice.
        ClearCollection(Righe_Prodotto)
        For Each FTC_riga As FattureCliente_Riga In FattureCliente_Righe

            'ricalcolo l'importo della riga con una funzione generica
            FTC_riga.Prodotto.Importo = Gea.CalcolaImporto(FTC_riga.Prodotto.Pre, FTC_riga.Prodotto.Qta.Qta, 0)

            Righe_Prodotto.Add(FTC_riga.Prodotto)

            If Gea.GetGBL_IMBALLI Then
                TotContrConai += FTC_riga.Prodotto.TotContrConai
                ImpConai += FTC_riga.Prodotto.ImpConai
            End If

        Next

        ValorizzaFattura(True)

        ValorizzaCollectionValue_Private()
    End Sub

    Private Sub ValorizzaCollectionValue_Private()
        ' Errors are reported through Errore and never reach the caller.
        Try

            PrintCollectionValue.Add(TipoDocumento_Desc, "TIPODOCUMENTO")

            Signature_AddPrintCollectionValues()

        Catch ex As Exception
            Dim err As New Errore
            err.ManagedInternalError("", Me.GetType.ToString, 99, "Valorizzazione CollectionValue fallita ", Nothing, False)
        End Try
    End Sub

End Class
