' Builds a month-by-month revenue, cost and percentage report per project from issued and received
' invoices, and keeps the three transport-document signatures held by a Documenti object in step
' with storage and printing. The report method first lays out matching column groups on an
' optional list view and an optional DataTable. It then reads issued invoices as revenue and
' received invoices as costs. Each amount is folded into a per-project array kept in a keyed
' Collection by UCWPF_SLV_RedditivitaProgetto_ScriviColl, and only after both reads does each
' array become one row. The signature methods save incoming signature bytes through Firme, load
' the stored ones once, guarded by Signature_LoadFromDatabase, and mirror the held arrays into
' PrintCollectionValue under fixed keys.
Imports ClsB_Base

Partial Public Class Documenti : Inherits DBClass

#Region "Dichiarazione variabili"
    '--------------------------------------------
    '------------- VARIABILI PUBBLICHE ----------
    '--------------------------------------------
    'Definisco variabili
#End Region

#Region "Redditività Progetto"
    ''' <summary>
    ''' Fills UC_ListWiew and/or DT with one row per project, plus a revenue, cost and percentage
    ''' column for each month group from DaData to AData; either target may be Nothing and is then
    ''' skipped. Window is used late-bound only for its ProcessNumber, which lets a newer load on
    ''' the same window cancel this one.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub UCWPF_SLV_RedditivitaProgetto(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByRef DT As DataTable,
                                             ByVal TipoEstr As String, ByVal DaData As Date, ByVal AData As Date,
                                             Optional ByVal CodProgetto As String = "",
                                             Optional ByVal Window As Object = Nothing)
        Const NomeFunction As String = "UCWPF_SLV_RedditivitaProgetto"
        Try
            ' ProcessNumber stays 0 when Window is Nothing or has no such member, because the
            ' error is swallowed; the per-row checks below then never cancel the load.
            Dim ProcessNumber As Integer = 0
            Try
                'Salvo ProcessNumber passato per function async
                If Window IsNot Nothing Then ProcessNumber = Window.ProcessNumber
            Catch ex As Exception
            End Try

            Dim NomeTabella As String = "Redditività per Progetto"
            Dim wID As Integer = 0
            ' The loops run 0 To wDifM, so there are wDifM + 1 month groups: a difference of 2
            ' gives groups 0, 1 and 2.
            Dim wDifM As Long = [Global].Date_DiffMesi(DaData, AData)
            Dim WPrj_List As New Collection
            Dim wW_CodPrg As Integer = 100
            Dim wW_DescrPrg As Integer = 150
            Dim wW_Ricavi As Integer = 110
            Dim wW_Costi As Integer = 110
            Dim wW_Perc As Integer = 80
            Dim wDescrR As String = "Ricavi"
            Dim wDescrC As String = "Costi"
            Dim wDescrP As String = "%"

            'Imposta Column
            Select Case TipoEstr
                ' TipoEstr "0" collapses the period into a single group with no month label, and
                ' ScriviColl then puts every invoice in index 0.
                Case "0" : wDifM = 0
                ' Types 2, 3 and 4 each keep one measure: its header loses the word, and the other
                ' two list columns get width 0. DT still gets all three columns, and any other
                ' TipoEstr value shows all three.
                Case "2" : wDescrR = "" : wW_Costi = 0 : wW_Perc = 0
                Case "3" : wDescrC = "" : wW_Ricavi = 0 : wW_Perc = 0
                Case "4" : wDescrP = "" : wW_Ricavi = 0 : wW_Costi = 0
            End Select

            'Popola List
            If UC_ListWiew IsNot Nothing Then
                'Setup listview
                UC_ListWiew.SetControl(Nothing, False, False, "", "", Nothing, 24)
                'Setup list
                UC_ListWiew.AddColumn("CODPRJ", wW_CodPrg, "Codice", GetType(String), True)
                UC_ListWiew.AddColumn("DESCRPRJ", wW_DescrPrg, "Progetto", GetType(String), True)
                For i As Integer = 0 To wDifM
                    Const IsVisible As Boolean = True
                    ' The header is the first three characters of the month name plus the year,
                    ' taken from DaData shifted by i months. In single-group mode it is cleared,
                    ' so the header is only the measure word.
                    Dim wDesrMese As String = Mid([Global].GetDescrizioneMese(DateAdd(DateInterval.Month, i, DaData).Month), 1, 3) & " " & DateAdd(DateInterval.Month, i, DaData).Year
                    If wDifM = 0 Then wDesrMese = ""
                    ' The list view uses keys R, C and P plus the index, while DT uses RICAVI_M,
                    ' COSTI_M and MARGINE_M. The row-filling loops below must use the same names.
                    UC_ListWiew.AddColumn("R" & i.ToString, wW_Ricavi, wDescrR & " " & wDesrMese, GetType(Double), IsVisible, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("C" & i.ToString, wW_Costi, wDescrC & " " & wDesrMese, GetType(Double), IsVisible, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("P" & i.ToString, wW_Perc, wDescrP & " " & wDesrMese, GetType(Single), IsVisible, , , , "{0:n2}")
                Next
            End If

            'Imposta DataTable
            If (DT IsNot Nothing) Then
                DT.Columns.Add(New DataColumn("CODPRJ", GetType(String)))
                DT.Columns.Add(New DataColumn("DESCRPRJ", GetType(String)))
                For i As Integer = 0 To wDifM
                    Const IsVisible As Boolean = True
                    DT.Columns.Add(New DataColumn("RICAVI_M" & i.ToString, GetType(Double)))
                    DT.Columns.Add(New DataColumn("COSTI_M" & i.ToString, GetType(Double)))
                    DT.Columns.Add(New DataColumn("MARGINE_M" & i.ToString, GetType(Single)))
                Next
            End If

            'Fatture Attive
            Dim WSQL As String

            WSQL = "SELECT * "
            WSQL &= "FROM FA_TFAT"
            ' BETWEEN includes both bounds, so invoices dated exactly on DaData or AData count.
            WSQL &= " WHERE (TF_DATAFAT_ES BETWEEN " & CSQL([Global].Conv(DaData, VariantType.Date, ""), ConvSQL.Date)
            WSQL &= " AND " & CSQL([Global].Conv(AData, VariantType.Date, ""), ConvSQL.Date) & ")"
            If CodProgetto <> "" Then
                WSQL &= " AND FA_TFAT.TF_PROGETTO = " & CSQL(CodProgetto, ConvSQL.Text)
            Else
                ' Without a project filter, invoices with an empty project code are excluded, so
                ' only invoices assigned to a project are counted.
                WSQL &= " AND FA_TFAT.TF_PROGETTO <> " & CSQL("", ConvSQL.Text)
            End If
            WSQL &= " ORDER BY TF_DATAFAT_ES"
            Dim RlPrj As New DBReader(, , WSQL)
            ' Each row yields to the UI, then compares ProcessNumber with the window's current
            ' one. A mismatch closes the reader and leaves before any row reaches the list or DT,
            ' and it also skips the log entry at the end.
            Do While RlPrj.Read
                Try
                    ClsB_Base.Form.DoEvents() 'For user interface responsive
                    Try
                        If Window IsNot Nothing Then 'find conducted window for validate loading
                            If ProcessNumber <> Window.ProcessNumber Then 'comparo processnumber per sapere se finestra è cambiata
                                RlPrj.Close()
                                Exit Sub
                            End If
                        End If
                    Catch ex As Exception
                        'eventuale errore = finestra chiusa! 
                        Dim w_InterruptLoading As String = ""    'Considero finestra chiusa se arrivo qui con errore
                    End Try

                    Dim wPrj As String = [Global].Conv(RlPrj.FieldValue("TF_PROGETTO"), VariantType.String, "")
                    Dim wImpo As Double = [Global].Conv(RlPrj.FieldValue("TF_IMPONLIRE"), VariantType.Double, "")
                    Dim wDataF As Date = [Global].Conv(RlPrj.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                    ' The month index is counted from DaData, so an invoice two months after
                    ' DaData lands in group 2. An error on a single row skips only that row.
                    Dim wIdMese As Long = [Global].Date_DiffMesi(DaData, wDataF)

                    ' False marks the amount as revenue.
                    UCWPF_SLV_RedditivitaProgetto_ScriviColl(WPrj_List, wDifM, wPrj, wIdMese, wImpo, False)
                Catch ex As Exception
                End Try
            Loop
            RlPrj.Close()
            RlPrj = Nothing

            'Fatture Passive
            Dim FromTbl As String
            ' Received invoices are joined with their invoice type, and only types whose
            ' TA_MOVCONT is true count as costs.
            FromTbl = "FF_TFAT" : FromTbl = DBCreaJoin(FromTbl, "TA_TIPOFATTURA", "FF_TFAT.TF_TIPO = TA_TIPOFATTURA.TA_COD")
            WSQL = "SELECT FF_TFAT.* "
            WSQL &= "FROM " & FromTbl
            WSQL &= " WHERE (TF_DATAFAT_ES BETWEEN " & CSQL([Global].Conv(DaData, VariantType.Date, ""), ConvSQL.Date)
            WSQL &= " AND " & CSQL([Global].Conv(AData, VariantType.Date, ""), ConvSQL.Date) & ")"
            WSQL &= " AND TA_TIPOFATTURA.TA_MOVCONT = " & CSQL(True, ConvSQL.Bool)
            If CodProgetto <> "" Then
                WSQL &= " AND FF_TFAT.TF_PROGETTO = " & CSQL(CodProgetto, ConvSQL.Text)
            Else
                WSQL &= " AND FF_TFAT.TF_PROGETTO <> " & CSQL("", ConvSQL.Text)
            End If
            WSQL &= " ORDER BY TF_DATAFAT_ES"
            RlPrj = New DBReader(, , WSQL)
            Do While RlPrj.Read
                Try
                    ClsB_Base.Form.DoEvents() 'For user interface responsive
                    Try
                        If Window IsNot Nothing Then 'find conducted window for validate loading
                            If ProcessNumber <> Window.ProcessNumber Then 'comparo processnumber per sapere se finestra è cambiata
                                RlPrj.Close()
                                Exit Sub
                            End If
                        End If
                    Catch ex As Exception
                        'eventuale errore = finestra chiusa! 
                        Dim w_InterruptLoading As String = ""    'Considero finestra chiusa se arrivo qui con errore
                    End Try

                    Dim wPrj As String = [Global].Conv(RlPrj.FieldValue("TF_PROGETTO"), VariantType.String, "")
                    Dim wImpo As Double = [Global].Conv(RlPrj.FieldValue("TF_IMPONLIRE"), VariantType.Double, "")
                    ' When TF_IMPONLIRE is zero, the amount in TF_IMPONVAL is converted with
                    ' ConvertiValutaEuro, using the invoice's TF_VALUTA, before it is added as a
                    ' cost.
                    If wImpo = 0 Then 'verifico impo in valuta
                        wImpo = [Global].Conv(RlPrj.FieldValue("TF_IMPONVAL"), VariantType.Double, "")
                        wImpo = ConvertiValutaEuro(wImpo, [Global].Conv(RlPrj.FieldValue("TF_VALUTA"), VariantType.String, ""))
                    End If
                    Dim wDataF As Date = [Global].Conv(RlPrj.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                    Dim wIdMese As Long = [Global].Date_DiffMesi(DaData, wDataF)

                    UCWPF_SLV_RedditivitaProgetto_ScriviColl(WPrj_List, wDifM, wPrj, wIdMese, wImpo, True)
                Catch ex As Exception
                End Try
            Loop
            RlPrj.Close()
            RlPrj = Nothing

            'Popola List
            Dim Mat(wDifM + 1) As String
            ' Each item is the array built by ScriviColl. ScriviColl removes and re-adds a project
            ' on every update, so rows come out in the order projects were last touched: projects
            ' with any counted cost follow those with only revenue.
            For Each Mat In WPrj_List 'For avoid cyclical
                ' The last slot of the array holds the project code; the slots before it hold the
                ' monthly values.
                Dim wCodProgetto As String = Mat(wDifM + 1)
                ' The description is looked up through Progetti once per project row.
                Dim wPrg As New Progetti(wCodProgetto)
                Dim wDescrProgetto As String = [Global].Conv(wPrg.Descri, VariantType.Empty)
                'Inserisce nel'ultima colonna di array creato la Descrizione per avere poi libero accesso al progetto dalla coll

                'Diclara variabili utilizzabili x listview
                Dim RowSL As DataRow = Nothing
                'Diclara variabili utilizzabili x datatable
                Dim RowDT As DataRow = Nothing

                'PopolaListView
                If UC_ListWiew IsNot Nothing Then
                    RowSL = UC_ListWiew.table.NewRow
                    RowSL("CODPRJ") = [Global].Conv(wCodProgetto, VariantType.String, "")
                    RowSL("DESCRPRJ") = [Global].Conv(wDescrProgetto, VariantType.String, "")
                    For i As Integer = 0 To wDifM
                        Dim wValRicavi As Double = [Global].Conv(CampoMemoRigaColonna(Mat(i), 1, 1, ";"), VariantType.Double, "")
                        Dim wValCosti As Double = [Global].Conv(CampoMemoRigaColonna(Mat(i), 1, 2, ";"), VariantType.Double, "")
                        Dim wPercen As Single = 0
                        ' The percentage is revenue's markup over cost. Revenue 1500 and cost 1200
                        ' give (1.25 - 1) * 100 = 25, and revenue 900 gives -25. With a cost of 0
                        ' or below it stays 0.
                        If wValCosti > 0 Then wPercen = ((wValRicavi / wValCosti) - 1) * 100
                        RowSL("R" & i.ToString) = [Global].Conv(wValRicavi, VariantType.Double, "")
                        RowSL("C" & i.ToString) = [Global].Conv(wValCosti, VariantType.Double, "")
                        RowSL("P" & i.ToString) = [Global].Conv(wPercen, VariantType.Double, "")
                    Next

                    UC_ListWiew.table.Rows.Add(RowSL)
                End If

                If (DT IsNot Nothing) Then
                    'Scrive Riga con Valori Sottotot
                    RowDT = DT.NewRow
                    RowDT("CODPRJ") = [Global].Conv(wCodProgetto, VariantType.String, "")
                    RowDT("DESCRPRJ") = [Global].Conv(wDescrProgetto, VariantType.String, "")
                    ' These values are recomputed separately from the list view ones, so a change
                    ' to the formula must be made in both loops.
                    For i As Integer = 0 To wDifM
                        Dim wValRicavi As Double = [Global].Conv(CampoMemoRigaColonna(Mat(i), 1, 1, ";"), VariantType.Double, "")
                        Dim wValCosti As Double = [Global].Conv(CampoMemoRigaColonna(Mat(i), 1, 2, ";"), VariantType.Double, "")
                        Dim wPercen As Single = 0
                        If wValCosti > 0 Then wPercen = ((wValRicavi / wValCosti) - 1) * 100
                        RowDT("RICAVI_M" & i.ToString) = [Global].Conv(wValRicavi, VariantType.Double, "")
                        RowDT("COSTI_M" & i.ToString) = [Global].Conv(wValCosti, VariantType.Double, "")
                        RowDT("MARGINE_M" & i.ToString) = [Global].Conv(wPercen, VariantType.Single, "")
                    Next
                    DT.Rows.Add(RowDT)
                End If
            Next
        Catch ex As Exception
        End Try

        ' The entry is written after normal completion or a swallowed error, but not after
        ' cancellation, which exits earlier.
        Dim wLog As New Log("Caricata ListView Redditività Progetto", Log.LogType.Verbose_only, , #1/1/1900#)

    End Sub

    'Scrive coll di varchar passata per ref
    '0 = Impo ricavi, 1 = impo costi
    Private Sub UCWPF_SLV_RedditivitaProgetto_ScriviColl(ByRef WPrj_List As Collection, ByVal DifM As Integer,
                                                            ByVal wPrj As String, ByVal indiceMese As Integer,
                                                            ByVal wImpoFatt As Double, ByVal wIsPassiva As Boolean)
        ' Adds one invoice amount to the project's array in WPrj_List, keyed by project code. The
        ' array has DifM + 2 slots: 0 to DifM hold "revenue;cost" text for each month, and the
        ' last holds the code.
        If DifM = 0 Then indiceMese = 0
        Dim Mat(DifM + 1) As String 'con ulteriore 1 x aggiungere codice progetto x descrizione
        'Setta condito vuoto
        For i = 0 To UBound(Mat)
            Mat(i) = "0;0"   '0 = ricavi, 1 = costi
        Next
        'Read valore e ri setto valore nel mese passato
        Mat(UBound(Mat)) = wPrj
        ' An existing array is taken out and re-added after the update, because Collection.Add
        ' rejects a key already present. A new project starts with "0;0" in every month slot.
        If WPrj_List.Contains(wPrj) Then
            Mat = WPrj_List(wPrj)
            WPrj_List.Remove(wPrj)
        Else
            'Non esiste ancora
        End If
        ' As a trace, a slot holding "100;40" becomes "100;50" after a cost of 10, while a revenue
        ' of 10 would make it "110;40".
        Dim wValProdRicavi As Double = [Global].Conv(CampoMemoRigaColonna(Mat(indiceMese), 1, 1, ";"), VariantType.Double, "")
        Dim wValProdCosti As Double = [Global].Conv(CampoMemoRigaColonna(Mat(indiceMese), 1, 2, ";"), VariantType.Double, "")
        If wIsPassiva = False Then
            wValProdRicavi += wImpoFatt
        Else
            wValProdCosti += wImpoFatt
        End If
        Mat(indiceMese) = [Global].Conv(wValProdRicavi, VariantType.String, "") + ";" + [Global].Conv(wValProdCosti, VariantType.String, "")
        WPrj_List.Add(Mat, wPrj)
    End Sub
#End Region

#Region "Gestione Firma su Documenti di Trasporto"
    ''' <summary>
    ''' Salva i dati nella collection 'PrintCollection, eventualmente sovrascrivendoli
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Signature_AddPrintCollectionValues()
        ' The three held signatures reach PrintCollectionValue under these keys, and a held
        ' Nothing removes its key.
        Signature_AddPrintCollectionValue(Signature_ByteArrayFirmaCompilatore, "FIRMA_COMPILATORE")
        Signature_AddPrintCollectionValue(Signature_ByteArrayFirmaConducente, "FIRMA_CONDUCENTE")
        Signature_AddPrintCollectionValue(Signature_ByteArrayFirmaDestinatario, "FIRMA_DESTINATARIO")
    End Sub

    ''' <summary>
    ''' Salva array nella Collection, con Chiave specifica, sovrascrivendo eventualmente il precedente valore trovato
    ''' </summary>
    ''' <param name="BA"></param>
    ''' <param name="iKey"></param>
    ''' <remarks></remarks>
    Private Sub Signature_AddPrintCollectionValue(BA As Byte(), iKey As String)
        ' Removing first lets a new value replace the old one, since Collection.Add rejects a
        ' duplicate key. With BA Nothing, the key is only removed.
        If PrintCollectionValue.Contains(iKey) Then
            PrintCollectionValue.Remove(iKey)
        End If
        If BA IsNot Nothing Then
            PrintCollectionValue.Add(BA, iKey)
        End If
    End Sub

    'Carica una firma di un documento di trasporto

    'Consente di caricare una firma su già esistente
    Public Sub Signature_LoadAndSave(Optional ByVal iBA_FirmaCompilatore() As Byte = Nothing,
                                     Optional iBA_FirmaConducente() As Byte = Nothing,
                                     Optional iBA_FirmaDestinatario() As Byte = Nothing,
                                     Optional iScriviSempre As Boolean = False)
        ' Each passed array is saved under its role code COMP, COND or DEST, and Nothing leaves
        ' that signature unchanged. Saving runs before the load, so a first load reads the
        ' database after these writes.
        Signature_Save(iBA_FirmaCompilatore, Signature_ByteArrayFirmaCompilatore, "COMP", iScriviSempre)
        Signature_Save(iBA_FirmaConducente, Signature_ByteArrayFirmaConducente, "COND", iScriviSempre)
        Signature_Save(iBA_FirmaDestinatario, Signature_ByteArrayFirmaDestinatario, "DEST", iScriviSempre)
        ' Stored signatures are read only on the first call, and the flag keeps later calls from
        ' reading the database again.
        If Not Signature_LoadFromDatabase Then
            Dim SignDB As New Firme
            'Carica dal database se serve
            SignDB.LoadDocumenti(Signature_Type, W_Numero, Signature_ByteArrayFirmaCompilatore,
                                 Signature_ByteArrayFirmaConducente, Signature_ByteArrayFirmaDestinatario)
            Signature_LoadFromDatabase = True
        End If
        ' The print collection is refreshed on every call so it matches the held arrays.
        Signature_AddPrintCollectionValues()
    End Sub

    ''' <summary>
    ''' Gives the document type key used for both save and load: the first three characters of
    ''' GetGEDTipoDoc, or the whole value if it is shorter.
    ''' </summary>
    Private Function Signature_Type() As String
        Dim Risp As String = GetGEDTipoDoc()

        Risp = Mid(Risp, 1, 3)

        Return Risp
    End Function

    ''' <summary>
    ''' Writes iBA through Firme, then makes it the held signature; SignBA is ByRef, so the caller's
    ''' field is updated. When iBA is Nothing, nothing is written or changed.
    ''' </summary>
    Private Sub Signature_Save(iBA() As Byte, ByRef SignBA() As Byte, TipoFirma As String, Optional iScriviSempre As Boolean = False)
        If iBA IsNot Nothing Then
            Dim wCon As Long = 0
            If SignBA IsNot Nothing Then
                wCon = SignBA.Count
            End If
            ' A new signature is written only when its bytes differ from the one held, or when
            ' iScriviSempre is set; a held Nothing counts as empty.
            If Not iBA.SequenceEqual(If(SignBA, New Byte() {})) Or iScriviSempre Then
                'scrive il dj 
                Dim SignDB As New Firme
                ' The record is keyed by document type, W_Numero and the role code.
                SignDB.Save(Signature_Type, W_Numero, TipoFirma, iBA)
            End If
            ' The held array takes the new bytes even when nothing was written, so a later call
            ' with the same bytes skips the write.
            SignBA = iBA
        End If
    End Sub
#End Region

End Class
