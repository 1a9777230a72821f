' Posts daily receipt-type sales (corrispettivi) to accounting, and sets up an agent commission
' list view for customer invoices. RegistraCorrispettivi walks each day of a date range and reads
' that day's invoices whose type is flagged for corrispettivi. It reloads each invoice through
' FatturaClienti and sums its VAT and exemption amounts into one keyed collection per day, while
' building a text of fiscal receipt number ranges. For a day with totals, it either replaces an
' earlier movement for that date and keeps its protocol number, or draws a new number for the
' year, and then hands the totals to Corrispettivi_Inser. UCWPF_SLV_ProvvigioniAgente runs a
' commission query, binds it to a list view and then adds the columns chosen by its flags and
' grouping mode.
Imports System.Math
Imports System.Web

Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports ClsB_Base
Imports DorroVo
Imports ClsB_BaseUC

Partial Public Class FatturaClienti
    Inherits Documenti

#Region "  PUBLIC METHOD  "

    ''' <summary>
    ''' Dates equal to #1/1/1900# count as not given; each day from DataIn to DataOut becomes at
    ''' most one corrispettivi movement.
    ''' </summary>
    Public Sub RegistraCorrispettivi(DataIn As Date, DataOut As Date)

        'inizializzziamo le date se vuote
        If DataIn = #1/1/1900# Then
            ' An empty start date becomes the first day of the current month. For example, a run
            ' on any day of March sets DataIn to March 1 of the current year.
            DataIn = New Date(Year(Now), Month(Now), 1)
        End If
        If DataOut = #1/1/1900# Then
            ' An empty end date becomes the last day of the current month. The two defaults are
            ' set independently, so a range that starts after it ends makes the day loop run zero
            ' times.
            DataOut = UltimoDelMese(Month(Now), Year(Now))
        End If

        Dim DataInSelezionataInteroMese As Boolean = False
        If DataIn.Day = 1 And DataOut.Date = UltimoDelMese(DataIn.Month, DataIn.Year) Then DataInSelezionataInteroMese = True
        'recuperiamo tutte le fatture proforma  non ancora a saldo, in un periodo selezionao

        Dim [SELECT] As String = ""
        ' Base query used for every day: invoices joined to their type and kept only when that
        ' type is marked for corrispettivi. The per-day date filter and the ordering are appended
        ' inside the loop.
        [SELECT] = "SELECT * "
        [SELECT] += " FROM FA_TFAT INNER JOIN TA_TIPOFATTURA ON FA_TFAT.TF_TIPO = TA_TIPOFATTURA.TA_COD "
        [SELECT] += " WHERE TA_TIPOFATTURA.TA_CORRISPETTIVI = " & CSQL(True, ConvSQL.Numero)
        WhereClause = " "
        WhereClause += " AND (TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DataIn, VariantType.Date), ConvSQL.Data)
        WhereClause += " AND " & CSQL(Conv(DataOut, VariantType.Date), ConvSQL.Data)
        WhereClause += ") "

        ' NumProtIni is set only by the first day with totals, while NumProtFin is overwritten by
        ' every such day, so together they bracket the numbers used in date order.
        Dim NumProtIni As Long = 0
        Dim NumProtFin As Long = 0

        ' An error on any day ends the loop for the remaining days and is shown to the user.
        ' The summary below is logged only when every day completes, and shows "0-0" when no day had data.
        Try
            'per ogni data di registrazione è necessario un unico cliente fittizio e n note credito se necessario(raggruppando per protocollo) 
            Dim ind As Integer = 0
            Dim DataRegi As Date = DataIn

            ' One pass per calendar day, including DataOut; comparing .Date ignores any time part.
            While DataRegi.Date <= DataOut

                ' For this day only, FatRapp holds one GEA_ALIQUOTA per counterpart, VAT rate and
                ' exemption key, summed across all of the day's invoices.
                Dim FatRapp As New Collection
                ClearCollection(FatRapp)

                ' Ricevute is the growing range text. RicevPrec and RicevCorr hold the first and
                ' the latest receipt of the open range, each as a series character followed by a
                ' zero-padded number.
                Dim Ricevute As String = ""
                Dim RicevPrec As String = ""
                Dim RicevCorr As String = ""

                WhereClause = " "
                ' Ordering by series and then by number keeps each series' receipts together,
                ' which the range logic below needs in order to spot a series change.
                WhereClause += " AND TF_DATAFAT_ES = " & CSQL(Conv(DataRegi, VariantType.Date), ConvSQL.Data)
                WhereClause += " ORDER BY TF_TIPO_ES, TF_NUMERO_ES"

                Dim ord As String = [SELECT] + WhereClause
                Dim DBRd As New DBReader(Nothing, Nothing, ord, False, Nothing, True)

                Try
                Do Until DBRd.Read = False

                    Dim NumeroFattura As Long = Conv(DBRd.FieldValue("TF_NUMERO"), VariantType.Long)

                    If Conv(DBRd.FieldValue("TF_TIPO"), VariantType.String) = GetGBL_TIPOFATTURA_RICEVUTAFISCALE() Then
                        ' The receipt key is the series followed by the number padded to 7 digits,
                        ' so series A number 42 gives A0000042. The padding is removed again when
                        ' the text is written.
                        Dim NumfatturaCorr As String = Conv(DBRd.FieldValue("TF_TIPO_ES"), VariantType.String) + ConvNSConZero(Conv(DBRd.FieldValue("TF_NUMERO_ES"), VariantType.Long), 7)
                        ' Receipts without an external number are left out of the range text, but
                        ' their amounts still count below.
                        If Conv(DBRd.FieldValue("TF_NUMERO_ES"), VariantType.Long) <> 0 Then
                            If RicevPrec <> "" Then
                                ' ControllaRange se è uno nuovo aggiungiamolo a quelli esistenti 
                                If Mid(NumfatturaCorr, 1, 1) <> Mid(RicevPrec, 1, 1) Then
                                    ' A series change closes the open range. For example, A5..A7
                                    ' followed by B1 appends A5-A7, and opens a new range at B1.
                                    ' Only the first character is compared and written.
                                    Ricevute += Mid(RicevPrec, 1, 1) + Conv(Conv(Mid(RicevPrec, 2), VariantType.Long), VariantType.String)
                                    Ricevute += "-" + Mid(RicevCorr, 1, 1) + Conv(Conv(Mid(RicevCorr, 2), VariantType.Long), VariantType.String) + ","
                                    RicevPrec = ""
                                    RicevCorr = ""
                                End If
                            End If

                            If RicevPrec = "" Then
                                ' The label prefix is written once per day, when the first range
                                ' opens.
                                If Ricevute = "" Then Ricevute = "Ric.Fisc. "
                                RicevPrec = NumfatturaCorr
                                RicevCorr = NumfatturaCorr
                            End If

                            ' Each further receipt of the same series extends the range. Gaps are
                            ' not checked, so A5 followed by A9 still yields A5-A9.
                            RicevCorr = NumfatturaCorr
                        End If
                    End If

                    '_______________________
                    '_______________________
                    '***********************
                    ' Carichiamo i dati articolo

                    Dim FCliFatt As New FatturaClienti(NumeroFattura, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
                    FCliFatt.Valorizza(False)  ' => qui si lopo le liste con i valori dei vettori 

                    '----------------------------------------------------------------------------------
                    Dim Controp As String = GetGBL_CONTRVEN()
                    ' The default sales counterpart is replaced by the invoice's first counterpart
                    ' entry, since VB collections start at 1. Any error here, such as an empty
                    ' list, is swallowed and the default is kept.
                    Try
                        Controp = FCliFatt.Valorizza_Controp(1).Controp
                    Catch ex As Exception

                    End Try
                    '_____________________________________________________________________
                    '***********************
                    Dim GIva As Documenti_Valorizza_IVA
                    For Each GIva In FCliFatt.Valorizza_IVA

                        Dim A As GEA_ALIQUOTA


                        A.Controp = Conv(Controp, VariantType.String)
                        A.Impon = GIva.Impon
                        A.IVA.PercIVA = GIva.PercIVA
                        A.IVA.PercINDED = 0
                        A.IVA.Esenz = ""
                        A.IVA.Esenz_Desc = ""
                        A.IVA.Omaggio = False

                        ' Zero-rate lines get the global exemption code, so they fall under a
                        ' different key from any taxable line with the same counterpart.
                        If GIva.PercIVA = 0 Then  ' => se al % iva è zero
                            A.IVA.Esenz = GetGBL_ESENZ_OMAGGI()  ' => mettiamo il codice dell'esenzione per le corrispindenze
                        End If
                        A.Impos = GIva.Impos

                        ' The key is the counterpart padded to 9 characters, then the rate as 2
                        ' zero-padded digits, then the exemption padded to 2. Two invoices on the
                        ' same counterpart at 22% with no exemption share one key, so taxable
                        ' amounts of 100 and 50 become a single entry of 150.
                        Dim ChiaveDiRicerca As String = ConvSSFixedLength(A.Controp, 9) + ConvNSConZero(A.IVA.PercIVA, 2) + ConvSSFixedLength(A.IVA.Esenz, 2)
                        Try
                            ' Looking up a missing key in a Collection raises an exception, and
                            ' the empty Catch turns that into the first-insert case. An existing
                            ' entry is added into A and removed, because Collection items can't be
                            ' replaced by key, and then A is added back.
                            Dim B As GEA_ALIQUOTA = FatRapp(ChiaveDiRicerca)

                            If B.Controp IsNot Nothing Then
                                A.Impon += B.Impon
                                A.Impos += B.Impos
                            End If
                            FatRapp.Remove(ChiaveDiRicerca)
                        Catch ex As Exception

                        End Try
                        FatRapp.Add(A, ChiaveDiRicerca)

                    Next
                    '------------------------------------
                    Dim GEsen As Documenti_Valorizza_Esenz
                    For Each GEsen In FCliFatt.Valorizza_Esenz

                        Dim A As GEA_ALIQUOTA

                        ' Exemption lines always use rate 0 and keep their own code and
                        ' description, so they merge with zero-rate VAT lines only when the
                        ' exemption codes match.
                        A.Controp = Conv(Controp, VariantType.String)
                        A.Impon = GEsen.Impon
                        A.IVA.PercIVA = 0
                        A.IVA.PercINDED = 0
                        A.IVA.Esenz = GEsen.Esenz
                        A.IVA.Esenz_Desc = GEsen.Esenz_Desc
                        A.IVA.Omaggio = False
                        A.Impos = GEsen.Impos


                        ' Same key layout and merge rule as in the VAT loop above.
                        Dim ChiaveDiRicerca As String = ConvSSFixedLength(A.Controp, 9) + ConvNSConZero(A.IVA.PercIVA, 2) + ConvSSFixedLength(A.IVA.Esenz, 2)

                        Try
                            Dim B As GEA_ALIQUOTA = FatRapp(ChiaveDiRicerca)

                            If B.Controp IsNot Nothing Then
                                A.Impon += B.Impon
                                A.Impos += B.Impos
                            End If
                            FatRapp.Remove(ChiaveDiRicerca)
                        Catch ex As Exception

                        End Try
                        FatRapp.Add(A, ChiaveDiRicerca)

                    Next

                Loop
                Finally
                ' Finally releases the reader even when loading an invoice fails; the exception
                ' then still reaches the outer handler.
                DBRd.Close()
                DBRd = Nothing
                End Try

                ' A day with a single range is written as "da N a M" without series letters, while
                ' several ranges are written as series-plus-number pairs with no trailing comma on
                ' the last one. For example, A5..A7 alone gives "Ric.Fisc. da 5 a 7", and A5..A7
                ' followed by B1..B2 gives "Ric.Fisc. A5-A7,B1-B2".
                If Ricevute <> "" Then
                    ' termino l'ultimo controllo come per ogni fattura in fase di assegnazione stringa rice fisc.
                    If Ricevute = "Ric.Fisc. " Then
                        Ricevute += "da " + Conv(Conv(Mid(RicevPrec, 2), VariantType.Long), VariantType.String)
                        Ricevute += " a " + Conv(Conv(Mid(RicevCorr, 2), VariantType.Long), VariantType.String)
                    Else

                        Ricevute += Mid(RicevPrec, 1, 1) + Conv(Conv(Mid(RicevPrec, 2), VariantType.Long), VariantType.String)
                        Ricevute += "-" + Mid(RicevCorr, 1, 1) + Conv(Conv(Mid(RicevCorr, 2), VariantType.Long), VariantType.String)

                    End If
                End If

                ' verifichiamo che ci siano dati prima di generare una fattura
                If FatRapp.Count > 0 Then
                    ' Looks for a corrispettivi movement already posted for this date with an
                    ' empty protocol type, so rerunning the same days replaces that movement
                    ' instead of adding a second one.
                    Dim Selects As String = "SELECT * FROM MC_TMOV "
                    Selects += " WHERE TM_CAUSALE = " & CSQL(GetGBL_CAUSCONT_CORRISPETTIVI(), ConvSQL.Stringa)
                    Selects += " AND TM_DATAREG = " & CSQL(DataRegi, ConvSQL.Data)
                    Selects += " AND TM_TIPOPROT = " & CSQL("", ConvSQL.Stringa)

                    Dim NumProtEsistente As Long = 0

                    Dim DBRdMov As New DBReader(Nothing, Nothing, Selects, False, Nothing, True)
                    If DBRdMov.Read Then
                        ' Only the first matching movement is read.
                        NumProtEsistente = Conv(DBRdMov.FieldValue("TM_NUMERO"), VariantType.Long)
                    End If
                    DBRdMov.Close()
                    DBRdMov = Nothing

                    '*******************************************
                    ' Numeri protocollo sono annuali per il Centro di costo definito 

                    Dim NumeroProtocollo As Long = 0

                    ' A nonzero Long converts to True here. An existing movement's protocol number
                    ' is kept and the movement is deleted before the new insert, so a rerun day
                    ' keeps its number. Otherwise the next ZC progressive for the registration
                    ' year is read and saved.
                    If NumProtEsistente Then
                        ' cancelliamo movimento senza sceg Num.prot.
                        Dim Mov1 As New MovimentoContabilita(NumProtEsistente, False, Nothing, Nothing, Nothing, Nothing, Nothing)

                        NumeroProtocollo = Mov1.NumProt.Numero

                        Mov1.Elimina(NumProtEsistente, False, True, Nothing, True)
                    Else
                        ' se non esiste già il movimento chiamiamo il progressivo generale e lo salviamo
                        NumeroProtocollo = LeggiScriviTabellaProgressivi("TA_PRGEST", "ZC", True, Year(DataRegi), 0)

                    End If

                    ' Salviamo gli estremi della serie di numeri di protocollap
                    If NumProtIni = 0 Then
                        NumProtIni = NumeroProtocollo
                    End If
                    NumProtFin = NumeroProtocollo

                    'Lancio la procedura in Facde Sorgente 
                    NumProtEsistente = Corrispettivi_Inser(Conv(DataRegi, VariantType.Date), FatRapp, NumeroProtocollo, Ricevute, "")

                End If

                ' A day with no matching invoice creates no movement and uses no protocol number.
                DataRegi = DataRegi.AddDays(1)
            End While

        Catch ex As Exception
            ' The error is reported under the page name and the method returns. Movements already
            ' inserted for earlier days stay in place, and no summary is logged.
            ErroreGestito(NomePagina, "Registrazione Corrispettivi", 0, ex.Message, Nothing)
            Exit Sub
        End Try

        Dim Msg As String = "Registrati i Corrispettivi dal " & DataIn & " al " & DataOut & ". (Num.Prot. " & NumProtIni & "-" & NumProtFin & ")"

        Dim MyLog As New ClsB_Base.Log(Msg, ClsB_Base.Log.LogType.Corrispettivi, "", #1/1/1900#, "")


        Messaggio(Msg, "", True, False, False)

    End Sub
    ''' ************************************************************
    '''  Provvigioni della fattura Cliente
    ''' ************************************************************

    <CLSCompliant(False)>
    Public Sub UCWPF_SLV_ProvvigioniAgente(UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, SELEZ As String, TipoRappr As Integer, VisuaAgente As Boolean, VisuaSubAgente As Boolean, VisuaColSubAgente As Boolean, CalcoloProvvSulMargine As Boolean)

        ' SELEZ is replaced by the query that Provvigioni_ComponiFROMAgenti builds from it,
        ' TipoRappr and the margin flag; the column names below must match that query's result.
        SELEZ = Provvigioni_ComponiFROMAgenti(SELEZ, TipoRappr, True, CalcoloProvvSulMargine)

        ' facciamo la Select a video
        Dim DbMast As New DBMaster(Nothing, Nothing, "", False, Nothing, True)
        DbMast.Open("", Nothing, SELEZ, False, Nothing)

        ' The list is bound to the query's DataSet before any column is declared; each AddColumn
        ' then refers to a result field by name.
        UC_ListWiew.SetControl(DbMast.DS, False, False, "", "", Nothing, 24)
        DbMast.Close()
        DbMast = Nothing

        ' titolazione COLUMMNS
        If VisuaAgente Then

            UC_ListWiew.AddColumn("TF_AGENTE", 60, "Cod.Agente", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("AN_ANAG_AG_AN_RAGSOC", 100, "Agente", GetType(String), True, "", Nothing, Nothing, "", True)

        End If

        If VisuaSubAgente Then

            UC_ListWiew.AddColumn("TF_SUBAGENTE", 60, "Cod.SubAg.", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("AN_ANAG_SUB_AN_RAGSOC", 100, "SubAgente", GetType(String), True, "", Nothing, Nothing, "", True)

        End If

        ' TipoRappr picks the grouping columns: 1 adds the commission percentage, 2 the customer,
        ' 3 the article, 4 the family, and 5 the single invoice with its customer. Any other value
        ' adds no grouping column.
        Select Case TipoRappr

            Case 1
                UC_ListWiew.AddColumn("DF_PROVVAG", 50, "% Provvigione", GetType(Single), True, "", Nothing, Nothing, "", True)
            Case 2
                UC_ListWiew.AddColumn("TF_CLIFAT", 60, "Cod.Cliente", GetType(String), True, "", Nothing, Nothing, "", True)
                UC_ListWiew.AddColumn("TF_RAGSOC", 140, "Cliente", GetType(String), True, "", Nothing, Nothing, "", True)
            Case 3
                UC_ListWiew.AddColumn("DF_ART", 100, "Cod.Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
                UC_ListWiew.AddColumn("MA_DESCRI", 100, "Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
            Case 4
                UC_ListWiew.AddColumn("MA_FAMIGLIA", 200, "Famiglia", GetType(String), True, "", Nothing, Nothing, "", True)
            Case 5
                UC_ListWiew.AddColumn("TF_TIPO_ES", 40, "Tipo Fattura", GetType(String), True, "", Nothing, Nothing, "", True)
                UC_ListWiew.AddColumn("TF_NUMERO_ES", 60, "Numero Fattura", GetType(Long), True, "", Nothing, Nothing, "", True)
                UC_ListWiew.AddColumn("TF_DATAFAT_ES", 100, "Data Fattura", GetType(Date), True, "", Nothing, Nothing, "", True)
                UC_ListWiew.AddColumn("TF_CLIFAT", 60, "Cod.Cliente", GetType(String), True, "", Nothing, Nothing, "", True)
                UC_ListWiew.AddColumn("TF_RAGSOC", 140, "Cliente", GetType(String), True, "", Nothing, Nothing, "", True)
        End Select

        Dim Testo As String = "Importo Venduto"
        ' In margin mode, revenue and cost columns are added first and IMPORTO is labelled as the
        ' margin; otherwise it is labelled as the amount sold.
        If CalcoloProvvSulMargine Then
            UC_ListWiew.AddColumn("TOTRICAVI", 130, "Ricavi", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S(), True)
            UC_ListWiew.AddColumn("TOTCOSTI", 130, "Costi", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S(), True)
            Testo = "Margine"
        End If
        UC_ListWiew.AddColumn("IMPORTO", 130, Testo, GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S(), True)

        ' The agent's percentage-based commission, fixed commission and total columns are always
        ' shown.
        UC_ListWiew.AddColumn("PA", 110, "Provv.In % Ag.", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S(), True)
        UC_ListWiew.AddColumn("IPA", 110, "Provv.Fisse Ag.", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S(), True)

        UC_ListWiew.AddColumn("TOTPA", 130, "Tot.Agente", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S(), True)

        ' The sub-agent commission and grand total columns depend on VisuaColSubAgente, separately
        ' from VisuaSubAgente, which only controls the sub-agent code and name columns.
        If VisuaColSubAgente Then
            UC_ListWiew.AddColumn("PS", 110, "Provv.In % SubAg.", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S(), True)
            UC_ListWiew.AddColumn("IPS", 110, "Provv.Fisse SubAg.", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S(), True)
            UC_ListWiew.AddColumn("TOTPS", 130, "Tot.SubAgente", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S(), True)
            UC_ListWiew.AddColumn("TOTPROVV", 130, "Tot.Provvigioni", GetType(Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S(), True)

        End If

    End Sub


#End Region

End Class
