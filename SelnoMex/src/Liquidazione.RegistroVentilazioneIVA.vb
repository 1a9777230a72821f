' Prints the VAT ventilation register for a settlement. A total of takings is split across VAT
' rates by the ventilation percentages read from a tab-separated multi-line text, and each share's
' taxable amount and tax are printed as one register row. The method works through shared class
' state. It clears the running totals, the per-rate total collection and the autofattura tables,
' then prints the header, the rows, the totals, the autofattura sections for five series and the
' summary, and finally records the settlement. An exception outside the per-rate totals block is
' logged through ErroreGestito and ends the remaining steps.
Imports ClsB_Base.Global
Imports LormeTo.Gea


Partial Public Class Liquidazione
    Inherits ClsB_Base.DBClass


#Region " Funzioni di CREAZIONE Registro di VENTILAZIONE IVA "

    ' ============================================================================================= '

    'CONTROLLI PER AUTOFATTURA


    Private Sub Stampa_Registro_VentilazioneIVA(VentIVA_TotCorrispettivi As Double, _
                                                VentIVA_EleAliqIVA As String)
        Try

            ' Clears the suspended-VAT accumulators and the running totals, so values left by an
            ' earlier run on the same instance do not carry into this register.
            W_IMPON_SOLO_IVASOSP = 0
            W_IVA_SOLO_IVASOSP = 0

            W_IMPON_SOLO_IVASOSP_4 = 0
            W_IVA_SOLO_IVASOSP_4 = 0

            W_IMPON_SOLO_IVASOSP_10 = 0
            W_IVA_SOLO_IVASOSP_10 = 0

            SEZIONALE = ""
            OLDNUMPROT = 0

            TOTIMPON = 0
            TOTIMPOSTA = 0

            CollTotLiq = New Collection

            ' Each autofattura table is cut back to a single slot before the autofattura sections
            ' that are printed after the loop.
            ReDim TABAUTOFATTURA_BI(0)
            ReDim TABAUTOFATTURA_SI(0)
            ReDim TABAUTOFATTURA_SE(0)
            ReDim TABAUTOFATTURA_RC(0)
            ReDim TABAUTOFATTURA_ALTRE(0)


            Dim W_TOTIMPOSTA As Single = 0
            ' Testata
            StampaRegistro_Testata()

            ' Dettaglio
            Dim I As Integer
            Dim E As String

            ' Each line of VentIVA_EleAliqIVA is one rate: column 1 holds the VAT percent and
            ' column 2 the ventilation percent. With no lines, the loop is skipped and only the
            ' header, totals, autofattura and summary sections are printed.
            Dim NRigheCampoMemo As Integer = ClsB_Base.Global.NRigheCampoMemo(VentIVA_EleAliqIVA)
            Dim W_Totale_Arrotondato_Calcolato As Double = 0
            For I = 1 To NRigheCampoMemo

                Dim VentIVA_PercIVA As Single = ClsB_Base.Global.Conv(CampoMemoRigaColonna(VentIVA_EleAliqIVA, I, 1, vbTab), VariantType.Single)
                Dim VentIVA_PercVent As Single = ClsB_Base.Global.Conv(CampoMemoRigaColonna(VentIVA_EleAliqIVA, I, 2, vbTab), VariantType.Single)

                Dim R_IMPONIBILE As Double = Arrotonda(ClsB_Base.Global.Conv(VentIVA_TotCorrispettivi * VentIVA_PercVent / 100, VariantType.Double), GBL_ARROTONDAMENTO_EURO, False)

                ' The last line takes whatever is left of the total instead of applying its own
                ' percentage. This keeps the printed taxable amounts adding up to
                ' VentIVA_TotCorrispettivi despite rounding, and any shortfall or excess in the
                ' percentages also lands here. Example, with rounding to cents: 100.00 over three
                ' lines of 33.33% gives 33.33, then 33.33, then 100.00 - 66.66 = 33.34.
                If I = NRigheCampoMemo Then R_IMPONIBILE = Arrotonda(ClsB_Base.Global.Conv(VentIVA_TotCorrispettivi - W_Totale_Arrotondato_Calcolato, VariantType.Double), GBL_ARROTONDAMENTO_EURO, False)
                W_Totale_Arrotondato_Calcolato = W_Totale_Arrotondato_Calcolato + R_IMPONIBILE

                ' Tax is computed from the already rounded taxable amount. For example, 33.33 at
                ' 22% is 7.3326, which becomes 7.33 after rounding to cents.
                Dim R_IMPOSTA As Double = Arrotonda(ClsB_Base.Global.Conv(R_IMPONIBILE * VentIVA_PercIVA / 100, VariantType.Double), GBL_ARROTONDAMENTO_EURO, False)

                TOTIMPON = TOTIMPON + R_IMPONIBILE
                TOTIMPOSTA = TOTIMPOSTA + R_IMPOSTA


                ' *******************************************************
                '  INTESTAZIONE/INTESTAZIONE
                ' *******************************************************
                Dim W_VALORE_TOTALE As String
                Dim W_VALORE_NOME As String
                Dim VVVV_PercIVA As String
                Dim VVVV_PercInded As String
                Dim VVVV_SCARICATA As String
                Dim W_VALORE_RIGA As String


                Try
                    ' Totale x Stampa Senza Intestazioni
                    W_VALORE_TOTALE = ""
                    ' The key combines the VAT rate, a zero deductible percent and an empty
                    ' exemption code, the same three values written into a new entry. As a result,
                    ' lines that share a VAT rate are merged into one total.
                    W_VALORE_TOTALE = W_VALORE_TOTALE + ClsB_Base.Global.Conv(VentIVA_PercIVA, VariantType.String)
                    W_VALORE_TOTALE = W_VALORE_TOTALE + ClsB_Base.Global.Conv(0, VariantType.String)
                    W_VALORE_TOTALE = W_VALORE_TOTALE + ClsB_Base.Global.Conv("", VariantType.String)


                    Dim Val_TotLiq As New Liquidazione_Totali
                    Dim TrovatoTot As Boolean = True
                    ' TrovatoTot stays True when the key is missing, because Collection.Item
                    ' throws for an unknown key and skips the assignment to False.
                    Try
                        Dim TROVATO_TOT As Liquidazione_Totali = CollTotLiq.Item(W_VALORE_TOTALE)
                        Val_TotLiq = TROVATO_TOT
                        TrovatoTot = False
                    Catch ex As Exception
                        Dim chiave As String = "22"
                    End Try

                    If TrovatoTot Then
                        Val_TotLiq.SetDefault()
                        Val_TotLiq.TABPERCIVA = ClsB_Base.Global.Conv(VentIVA_PercIVA, VariantType.Single)
                        Val_TotLiq.TABPERCINDED = ClsB_Base.Global.Conv(0, VariantType.Single)
                        Val_TotLiq.TABESENZ = UCase(ClsB_Base.Global.Conv("", VariantType.String))
                    Else
                        ' A Collection item cannot be replaced in place. The existing entry is
                        ' therefore taken out here and added back under the same key after its
                        ' amounts are increased.
                        Dim TROVATO_TOT As Liquidazione_Totali = CollTotLiq.Item(W_VALORE_TOTALE)
                        Val_TotLiq = TROVATO_TOT
                        CollTotLiq.Remove(W_VALORE_TOTALE)
                    End If

                    Val_TotLiq.TABTOTIMPON = Val_TotLiq.TABTOTIMPON + R_IMPONIBILE
                    Val_TotLiq.TABTOTIMPOSTA = Val_TotLiq.TABTOTIMPOSTA + R_IMPOSTA

                    CollTotLiq.Add(Val_TotLiq, W_VALORE_TOTALE)
                Catch ex As Exception
                    ' A failure in the per-rate totals is logged and the row is still printed, so
                    ' that row can be missing from those totals.
                    ErroreGestito("Liquidazione", "Stampa Dettaglio", 1, "Calcolo Totali non riuscito")
                End Try

                ' Stringhe di Stampa
                Dim VVVVStr As String = "" ' NOME
                Dim WWWWStr As String = "" ' PERC.IVA/INDED.
                Dim YYYYStr As String = "" ' IMPORTO
                Dim ZZZZStr As String = "" ' IMPOSTA

                ' VentIVA_PercVent is printed as given, even on the last line, whose amount came
                ' from the remainder.
                VVVVStr = "Ventilazione : " & VentIVA_PercVent & " %"
                YYYYStr = ClsB_Base.Global.ConvNSFormat(R_IMPONIBILE, 2, 14, True, True, False, False)
                WWWWStr = ClsB_Base.Global.Conv(VentIVA_PercIVA, VariantType.String)
                ZZZZStr = ClsB_Base.Global.ConvNSFormat(R_IMPOSTA, 2, 14, True, True, False, False)

                ' Five blank fields fill the first 35 characters. They are followed by the
                ' description (32), taxable amount (14 plus a space), VAT rate (4), tax (14 plus a
                ' space) and two trailing blank fields.
                W_VALORE_RIGA = ""
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength("", 7)
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength("", 10)
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength("", 7)
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength("", 10)
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength("", 1)
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength(VVVVStr, 32)
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength(YYYYStr, 14) & " "
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength(WWWWStr, 4)
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength(ZZZZStr, 14) & " "
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength("", 4)
                W_VALORE_RIGA = W_VALORE_RIGA & ClsB_Base.Global.ConvSSFixedLength("", 20)

                PrinterRegistri.AddRow(W_VALORE_RIGA)


                ' *******************************************************
                '  FINE INTESTAZIONE/INTESTAZIONE
                ' *******************************************************

                RigheStampate = RigheStampate + 1
            Next


            ' Totale
            StampaRegistro_Totali()

            ' AutoFattura
            StampaRegistro_AutoFattura(GBL_SERIEPROTACQINTRA_BENI)
            ' Each series gets its own autofattura section, always printed in this order; the last
            ' call uses the literal "ALTRE".
            StampaRegistro_AutoFattura(GBL_SERIEPROTACQINTRA_SERVIZI)
            StampaRegistro_AutoFattura(GBL_SERIEPROTACQEXTRA_SERVIZI)
            StampaRegistro_AutoFattura(GBL_SERIEPROT_REVERSE_CHARGE)
            StampaRegistro_AutoFattura("ALTRE")

            ' riepilogo
            StampaRegistro_Riepilogo()

            ' The outer Catch logs every error, so if an earlier step throws, the settlement
            ' is not recorded.
            RegistraLiquidazione()

        Catch ex As Exception
            ErroreGestito("Liquidazione", "Stampa_Registro_VentilazioneIVA", 1, "Stampa Registro Ventilazione IVA non riuscita: " & ex.Message)
        End Try

    End Sub
#End Region


End Class
