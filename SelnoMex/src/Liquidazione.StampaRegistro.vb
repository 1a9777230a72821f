' Prints one VAT register (sales, purchases or corrispettivi) for the period Sta_DaData to
' Sta_AData, and optionally checks that protocol numbers run without gaps. It builds a single
' WHERE clause on MC_TMOV and reuses it three times: to count rows for the progress bar, to read
' the movements, and at the end to flag them with TM_REGISTRO_IVA. Movements are read in
' protocol-series order, and each change of TM_TIPOPROT closes the previous block with
' StampaRegistro_Totali and opens a new one with StampaRegistro_Testata. The class fields
' SEZIONALE, OLDNUMPROT, TOTIMPON and TOTIMPOSTA carry the state of the current block between
' those calls. Autofattura movement numbers are collected into the TABAUTOFATTURA_* arrays during
' the loop and printed only after it, followed by the summary and RegistraLiquidazione.
Imports ClsB_Base
Imports LormeTo

Partial Public Class Liquidazione
    Inherits DBClass

    ''' <summary>
    ''' ControlloProgressivoProtocollo turns on the gap warnings. ProgressBar is only handed on to
    ''' ProgressBar_SetValue. PerPrec_IVAACred is printed as an annotation line only for the
    ''' purchases register, and only when it is greater than zero.
    ''' </summary>
    Private Sub StampaRegistro(ByVal ControlloProgressivoProtocollo As Boolean, Optional ByVal ProgressBar As Object = Nothing, Optional ByVal PerPrec_IVAACred As Double = 0)
        Try
            ' These accumulators are zeroed at the start, so totals from an earlier call on the
            ' same instance do not carry over into this print.
            W_IMPON_SOLO_IVASOSP = 0
            W_IVA_SOLO_IVASOSP = 0
            W_IMPON_SOLO_IVASOSP_4 = 0
            W_IVA_SOLO_IVASOSP_4 = 0
            W_IMPON_SOLO_IVASOSP_10 = 0
            W_IVA_SOLO_IVASOSP_10 = 0

            ' SEZIONALE starts empty, so the first qualifying row with a non-empty TM_TIPOPROT
            ' counts as a series change. SEZIONALE_PREC is used only by the purchases gap check.
            SEZIONALE = ""
            Dim SEZIONALE_PREC As String = ""

            OLDNUMPROT = 0
            TOTIMPON = 0
            TOTIMPOSTA = 0
            ' A fresh collection replaces whatever totals an earlier run left in CollTotLiq.
            CollTotLiq = New Collection

            ' ReDim (0) leaves one default slot at index 0, and every append goes to UBound+1, so
            ' real movement numbers start at index 1. For example, after two appends BI has
            ' indices 0 to 2, with the numbers at 1 and 2.
            ReDim TABAUTOFATTURA_BI(0)
            ReDim TABAUTOFATTURA_SI(0)
            ReDim TABAUTOFATTURA_SE(0)
            ReDim TABAUTOFATTURA_RC(0)
            ReDim TABAUTOFATTURA_ALTRE(0)

            ' Each register fills its own 30-point band of the progress bar: sales starts at 0,
            ' purchases at 30 and corrispettivi at 60.
            Dim Perc_iniz As Single = 0

            ' A header is printed before any row, so a block exists even if the first series
            ' matches the empty SEZIONALE.
            StampaRegistro_Testata()

            If Me.TipoRegistro = TipoRegistroIVA.Acquisti Then
                If PerPrec_IVAACred > 0 Then
                    Dim W_Annotazione As String = ""
                    W_Annotazione = "Annotaz.ai sensi dell'art.30, comma 2 del DPR n.ro 633/72: credito IVA compensabile :"
                    W_Annotazione = W_Annotazione & ConvNSFormat(PerPrec_IVAACred, 2, 15, True, True, False, False)
                    PrinterRegistri.AddRow(W_Annotazione)
                    PrinterRegistri.AddRow("")
                    ' The counter is raised by two to match the two rows just added, so later page
                    ' handling sees the correct line count.
                    RigheStampate += 2
                End If
            End If

            Dim DataDa, DataA As DateTime
            DataDa = Me.Sta_DaData
            DataA = Me.Sta_AData

            Dim W_STRWHERE As String

            ' Without the autotrasportatori option the clause reads WHERE ( ( (date range) ) ) AND
            ' (causale filter). The parentheses opened here are closed by the ") ) " appended
            ' further down.
            W_STRWHERE = "WHERE ( "

            W_STRWHERE = W_STRWHERE & " ( (TM_DATAREG Between " & CSQL(DataDa, ConvSQL.Data, False) & " And " & CSQL(DataA, ConvSQL.Data, False) & ") "

            Dim DataDa_Originaria As DateTime
            Dim DataA_Originaria As DateTime
            DataDa_Originaria = Me.Sta_DaData
            DataA_Originaria = Me.Sta_AData
            If Me.TipoRegistro = TipoRegistroIVA.Vendite Then
                If Gea.GBL_GESTIONE_IVAXAUTOTRASPORTATORI Then
                    W_STRWHERE = W_STRWHERE & " AND (TM_FA_NON_POSTICIPARE_SUREGIVA = " & CSQL(True, ConvSQL.Booleano, False) & ") "
                    W_STRWHERE = W_STRWHERE & ") "
                    ' The earlier window runs from DataDa minus three months to UltimoDelMese of
                    ' the month before DataDa. For example, with DataDa on 1 April it starts on 1
                    ' January and ends with UltimoDelMese(3, same year).
                    DataDa_Originaria = DataDa.AddMonths(-3)
                    DataA_Originaria = UltimoDelMese(DataDa.AddMonths(-1).Month, DataDa.AddMonths(-1).Year)
                    W_STRWHERE = W_STRWHERE & " OR ( (TM_DATAREG Between " & CSQL(DataDa_Originaria, ConvSQL.Data, False) & " And " & CSQL(DataA_Originaria, ConvSQL.Data, False) & ") "
                    W_STRWHERE = W_STRWHERE & " AND (TM_FA_NON_POSTICIPARE_SUREGIVA = " & CSQL(False, ConvSQL.Booleano, False) & ") "
                End If
            End If
            W_STRWHERE = W_STRWHERE & ") ) "

            W_STRWHERE = W_STRWHERE & " AND "

            ' Causale bounds are compared as strings. Sales accept the customer-invoice range plus
            ' the autofattura causale, purchases accept the supplier range, and corrispettivi need
            ' an exact match.
            If Me.TipoRegistro = TipoRegistroIVA.Vendite Then
                W_STRWHERE = W_STRWHERE & "(" & _
                                          "(TM_CAUSALE >= " & CSQL(Gea.GetGBL_PRIMACAUSCONTFATTCLI, ConvSQL.CHAR_CV, False) & " AND " & _
                                          "TM_CAUSALE <= " & CSQL(Gea.GetGBL_ULTIMACAUSCONTFATTCLI, ConvSQL.CHAR_CV, False) & ") or " & _
                                          "TM_CAUSALE = " & CSQL(Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR, ConvSQL.CHAR_CV, False) & ")"
            End If
            If Me.TipoRegistro = TipoRegistroIVA.Acquisti Then
                W_STRWHERE = W_STRWHERE & "(" & _
                                          "TM_CAUSALE >= " & CSQL(Gea.GetGBL_PRIMACAUSCONTFATTFOR, ConvSQL.CHAR_CV, False) & " AND " & _
                                          "TM_CAUSALE <= " & CSQL(Gea.GetGBL_ULTIMACAUSCONTFATTFOR, ConvSQL.CHAR_CV, False) & ")"
                Perc_iniz = 30
            End If
            If Me.TipoRegistro = TipoRegistroIVA.Corrispettivi Then
                W_STRWHERE = W_STRWHERE & "(" & _
                                          "TM_CAUSALE = " & CSQL(Gea.GetGBL_CAUSCONT_CORRISPETTIVI, ConvSQL.CHAR_CV, False) & ")"
                Perc_iniz = 60
            End If

            Dim RS_TEMP As DBReader
            ' If the count query fails, its error is swallowed and TotRows stays at 100, so only
            ' the progress value is affected.
            Dim TotRows As Integer = 100

            Try
                'CALCOLO NUMERO TOTALI RECORD
                RS_TEMP = New DBReader(Nothing, Nothing, "SELECT COUNT(*) AS TOTROWS FROM MC_TMOV " & W_STRWHERE & " ", False, Nothing, True)
                If RS_TEMP.Read Then
                    TotRows = CInt(Conv(RS_TEMP.FieldValue("TOTROWS"), VariantType.String, ""))
                End If
                RS_TEMP.Close()
                RS_TEMP = Nothing
            Catch ex As Exception
            End Try

            Dim StrSQL As String
            StrSQL = "SELECT * FROM MC_TMOV " & W_STRWHERE & " "
            ' Sorting by TM_TIPOPROT first keeps each series contiguous. Without it, one series
            ' would be split into several blocks, each with its own header and totals.
            StrSQL = StrSQL & " ORDER BY TM_TIPOPROT,TM_DATAREG,TM_NUMPROT"
            RS_TEMP = New DBReader(Nothing, Nothing, StrSQL, False, Nothing, True)
            Dim Contatore As Integer = 0
            While RS_TEMP.Read

                ' Outside web projects, DoEvents lets the UI repaint and handle input during a
                ' long read.
                If Not IsWebProject() Then
                    Form.DoEvents()
                End If

                ' Contatore counts every row read, including rows that print nothing, so that
                ' progress matches TotRows.
                Contatore += 1
                Dim W_LIQIVA As Boolean
                If Me.TipoRegistro = TipoRegistroIVA.Vendite Then

                    'LIQUIDAZIONE IVA
                    If Conv(RS_TEMP.FieldValue("TM_CAUSALE"), VariantType.String, "") >= Conv(Gea.GetGBL_PRIMACAUSCONTFATTCLI, VariantType.String, "") And Conv(RS_TEMP.FieldValue("TM_CAUSALE"), VariantType.String, "") <= Conv(Gea.GetGBL_ULTIMACAUSCONTFATTCLI, VariantType.String, "") Then
                        W_LIQIVA = True
                        ' A row with the corrispettivi causale is skipped from the sales detail
                        ' even when it falls inside the customer range.
                        If Conv(RS_TEMP.FieldValue("TM_CAUSALE"), VariantType.String, "") = Gea.GetGBL_CAUSCONT_CORRISPETTIVI Then W_LIQIVA = False
                        ' On a series change, the previous block's totals are printed, then the
                        ' running totals are reset and a new header is printed. On the first row
                        ' this closes the block opened by the initial header.
                        If W_LIQIVA And Conv(RS_TEMP.FieldValue("TM_TIPOPROT"), VariantType.String, "") <> Conv(SEZIONALE, VariantType.String, "") Then
                            StampaRegistro_Totali()
                            SEZIONALE = Conv(RS_TEMP.FieldValue("TM_TIPOPROT"), VariantType.String, "")
                            OLDNUMPROT = 0
                            TOTIMPON = 0
                            TOTIMPOSTA = 0
                            StampaRegistro_Testata()
                        End If
                        If W_LIQIVA Then
                            ' The row is printed before the gap check, so a warning never stops it
                            ' from appearing.
                            StampaDettaglio(Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, ""))

                            If ControlloProgressivoProtocollo Then
                                ' An OLDNUMPROT of 0 means no earlier row in this series, so the
                                ' first row of each series is not checked. For example, going from
                                ' 41 to 43 warns "da 41 a 43", and a repeated 41 also warns.
                                If OLDNUMPROT <> 0 Then
                                    If Conv(RS_TEMP.FieldValue("TM_NUMPROT"), VariantType.Long, "") <> OLDNUMPROT + 1 Then
                                        Dim MSG As String = Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) & vbNewLine & Traduci("Il numero protocollo non è progressivo", GlobalLanguage.Corrente, True, True, False) & " (da " & OLDNUMPROT & " a " & Conv(RS_TEMP.FieldValue("TM_NUMPROT"), VariantType.Long, "") & ")."
                                        Messaggio(MSG, "", True, False, False)
                                    End If
                                End If
                                OLDNUMPROT = Conv(RS_TEMP.FieldValue("TM_NUMPROT"), VariantType.Long, "")
                            End If
                        End If
                    End If
                    ' For autofattura rows only TM_NUMERO is stored, in the array chosen by the
                    ' protocol series. Any series not listed goes to TABAUTOFATTURA_ALTRE.
                    If Conv(RS_TEMP.FieldValue("TM_CAUSALE"), VariantType.String, "") = Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR Then
                        Select Case CStr(Conv(RS_TEMP.FieldValue("TM_TIPOPROT"), VariantType.String, ""))
                            Case Gea.GBL_SERIEPROTACQINTRA_BENI
                                ReDim Preserve TABAUTOFATTURA_BI(UBound(TABAUTOFATTURA_BI) + 1)
                                TABAUTOFATTURA_BI(UBound(TABAUTOFATTURA_BI)) = Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, "")
                            Case Gea.GBL_SERIEPROTACQINTRA_SERVIZI
                                ReDim Preserve TABAUTOFATTURA_SI(UBound(TABAUTOFATTURA_SI) + 1)
                                TABAUTOFATTURA_SI(UBound(TABAUTOFATTURA_SI)) = Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, "")
                            Case Gea.GBL_SERIEPROTACQEXTRA_SERVIZI
                                ReDim Preserve TABAUTOFATTURA_SE(UBound(TABAUTOFATTURA_SE) + 1)
                                TABAUTOFATTURA_SE(UBound(TABAUTOFATTURA_SE)) = Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, "")
                            Case Gea.GBL_SERIEPROT_REVERSE_CHARGE
                                ReDim Preserve TABAUTOFATTURA_RC(UBound(TABAUTOFATTURA_RC) + 1)
                                TABAUTOFATTURA_RC(UBound(TABAUTOFATTURA_RC)) = Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, "")
                            Case Else
                                ReDim Preserve TABAUTOFATTURA_ALTRE(UBound(TABAUTOFATTURA_ALTRE) + 1)
                                TABAUTOFATTURA_ALTRE(UBound(TABAUTOFATTURA_ALTRE)) = Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, "")
                        End Select
                    End If
                End If

                If Me.TipoRegistro = TipoRegistroIVA.Acquisti Then

                    'LIQUIDAZIONE IVA
                    If Conv(RS_TEMP.FieldValue("TM_CAUSALE"), VariantType.String, "") >= Gea.GetGBL_PRIMACAUSCONTFATTFOR And Conv(RS_TEMP.FieldValue("TM_CAUSALE"), VariantType.String, "") <= Gea.GetGBL_ULTIMACAUSCONTFATTFOR Then
                        W_LIQIVA = True
                        ' Autofattura rows inside the supplier range are excluded from the detail
                        ' here and are only collected below.
                        If Conv(RS_TEMP.FieldValue("TM_CAUSALE"), VariantType.String, "") = Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR Then W_LIQIVA = False
                        If W_LIQIVA And Conv(RS_TEMP.FieldValue("TM_TIPOPROT"), VariantType.String, "") <> Conv(SEZIONALE, VariantType.String, "") Then
                            StampaRegistro_Totali()
                            SEZIONALE = Conv(RS_TEMP.FieldValue("TM_TIPOPROT"), VariantType.String, "")
                            OLDNUMPROT = 0
                            TOTIMPON = 0
                            TOTIMPOSTA = 0
                            StampaRegistro_Testata()
                        End If
                        If W_LIQIVA Then
                            StampaDettaglio(Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, ""))

                            If ControlloProgressivoProtocollo Then
                                ' The purchases check also requires the previous checked row to be
                                ' in the same series as this one.
                                If SEZIONALE_PREC = Conv(RS_TEMP.FieldValue("TM_TIPOPROT"), VariantType.String, "") Then
                                    If OLDNUMPROT <> 0 Then
                                        If Conv(RS_TEMP.FieldValue("TM_NUMPROT"), VariantType.Long, "") <> OLDNUMPROT + 1 Then
                                            Messaggio(Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) & vbNewLine & Traduci("Il numero protocollo non è progressivo", GlobalLanguage.Corrente, True, True, False) & " (da " & OLDNUMPROT & " a " & Conv(RS_TEMP.FieldValue("TM_NUMPROT"), VariantType.Long, "") & ").", "", True, False, False)
                                        End If
                                    End If
                                End If
                                SEZIONALE_PREC = Conv(RS_TEMP.FieldValue("TM_TIPOPROT"), VariantType.String, "")
                                OLDNUMPROT = Conv(RS_TEMP.FieldValue("TM_NUMPROT"), VariantType.Long, "")
                            End If
                        End If
                    End If
                    If Conv(RS_TEMP.FieldValue("TM_CAUSALE"), VariantType.String, "") = Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR Then
                        Select Case CStr(Conv(RS_TEMP.FieldValue("TM_TIPOPROT"), VariantType.String, ""))
                            Case Gea.GBL_SERIEPROTACQINTRA_BENI
                                ReDim Preserve TABAUTOFATTURA_BI(UBound(TABAUTOFATTURA_BI) + 1)
                                TABAUTOFATTURA_BI(UBound(TABAUTOFATTURA_BI)) = Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, "")
                            Case Gea.GBL_SERIEPROTACQINTRA_SERVIZI
                                ReDim Preserve TABAUTOFATTURA_SI(UBound(TABAUTOFATTURA_SI) + 1)
                                TABAUTOFATTURA_SI(UBound(TABAUTOFATTURA_SI)) = Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, "")
                            Case Gea.GBL_SERIEPROTACQEXTRA_SERVIZI
                                ReDim Preserve TABAUTOFATTURA_SE(UBound(TABAUTOFATTURA_SE) + 1)
                                TABAUTOFATTURA_SE(UBound(TABAUTOFATTURA_SE)) = Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, "")
                            Case Gea.GBL_SERIEPROT_REVERSE_CHARGE
                                ReDim Preserve TABAUTOFATTURA_RC(UBound(TABAUTOFATTURA_RC) + 1)
                                TABAUTOFATTURA_RC(UBound(TABAUTOFATTURA_RC)) = Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, "")
                            Case Else
                                ReDim Preserve TABAUTOFATTURA_ALTRE(UBound(TABAUTOFATTURA_ALTRE) + 1)
                                TABAUTOFATTURA_ALTRE(UBound(TABAUTOFATTURA_ALTRE)) = Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, "")
                        End Select
                    End If
                End If

                If Me.TipoRegistro = TipoRegistroIVA.Corrispettivi Then
                    'LIQUIDAZIONE IVA
                    If Conv(RS_TEMP.FieldValue("TM_CAUSALE"), VariantType.String, "") = Gea.GetGBL_CAUSCONT_CORRISPETTIVI Then
                        W_LIQIVA = True
                        If W_LIQIVA And Conv(RS_TEMP.FieldValue("TM_TIPOPROT"), VariantType.String, "") <> Conv(SEZIONALE, VariantType.String, "") Then
                            StampaRegistro_Totali()
                            SEZIONALE = Conv(RS_TEMP.FieldValue("TM_TIPOPROT"), VariantType.String, "")
                            OLDNUMPROT = 0
                            TOTIMPON = 0
                            TOTIMPOSTA = 0
                            StampaRegistro_Testata()
                        End If
                        If W_LIQIVA Then
                            StampaDettaglio(Conv(RS_TEMP.FieldValue("TM_NUMERO"), VariantType.Long, ""))

                            If ControlloProgressivoProtocollo Then
                                If OLDNUMPROT <> 0 Then
                                    If Conv(RS_TEMP.FieldValue("TM_NUMPROT"), VariantType.Long, "") <> OLDNUMPROT + 1 Then
                                        Messaggio(Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) & vbNewLine & Traduci("Il numero protocollo non è progressivo", GlobalLanguage.Corrente, True, True, False) & " (da " & OLDNUMPROT & " a " & Conv(RS_TEMP.FieldValue("TM_NUMPROT"), VariantType.Long, "") & ").", "", True, False, False)
                                    End If
                                End If
                                OLDNUMPROT = Conv(RS_TEMP.FieldValue("TM_NUMPROT"), VariantType.Long, "")
                            End If
                        End If

                    End If
                End If


                Try
                    Dim W_ValPerc As Single
                    ' For example, on the purchases register at row 50 of 200 the value is 30 +
                    ' Int(0.25 * 30) = 37. Any error while setting the bar is ignored.
                    W_ValPerc = Perc_iniz + Int(Contatore / TotRows * 30)
                    ProgressBar_SetValue(ProgressBar, W_ValPerc, True)
                Catch ex As Exception
                End Try
            End While
            RS_TEMP.Close()
            RS_TEMP = Nothing

            'STAMPIAMO TOTALI LIQUIDAZIONE
            StampaRegistro_Totali()

            ' The autofattura sections are printed in this fixed order. "ALTRE" is the key passed
            ' for the catch-all array.
            StampaRegistro_AutoFattura(Gea.GBL_SERIEPROTACQINTRA_BENI)
            StampaRegistro_AutoFattura(Gea.GBL_SERIEPROTACQINTRA_SERVIZI)
            StampaRegistro_AutoFattura(Gea.GBL_SERIEPROTACQEXTRA_SERVIZI)
            StampaRegistro_AutoFattura(Gea.GBL_SERIEPROT_REVERSE_CHARGE)
            StampaRegistro_AutoFattura("ALTRE")

            ' The summary and RegistraLiquidazione run only after every block and autofattura
            ' section has been printed.
            StampaRegistro_Riepilogo()

            'INFORMAZIONI x Tabella Storico liquidazioni IVA
            RegistraLiquidazione()

            ' Only a definitive print flags the movements. Reusing W_STRWHERE marks exactly the
            ' rows selected above, including earlier-period rows under the autotrasportatori
            ' option.
            If StampaDiProva = False Then
                Dim strModify As String
                strModify = "UPDATE MC_TMOV SET TM_REGISTRO_IVA = " & CSQL(True, ConvSQL.Booleano, False)
                strModify = strModify & " " & W_STRWHERE
                ExecuteSQL(strModify, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", True, False)
            End If

            Exit Sub
        Catch ex As Exception
            ' Any exception outside the inner Try blocks ends the print here. If it happens before
            ' the update, the movements are not flagged.
            ErroreGestito("Liquidazione", "Stampa Registro", 1, "Operazione fallita", Nothing)
            Exit Sub
        End Try
    End Sub

End Class
