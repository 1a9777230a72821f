' Saves a production plan and pushes its quantities back onto customer orders. Salva is the entry
' point. When both GetGBL_TAGLIECOLORI and GetGBL_TAGLIECOLORI_COD1044 are on, it may first
' replace rows by their component articles. It then wraps the base class's Salva_Start and
' Salva_Stop around saving the rows and supplier order proposals. Salva_ValidaClasse and
' Salva_ValidaClasseDettagli are the overridden header and row checks; both report through
' MyBase.ErroreValidazione and ValidateOnError. Salva_AggiornaOrdini writes each linked row's
' quantity onto the matching OR_DETTAGLIO line, then re-saves each touched order once.
Imports ClsB_Base.Global
Imports LormeTo
Imports LormeTo.Gea

Partial Public Class PianoProduzione
    Inherits ClsB_Base.DBClass


    ''' <summary>
    ''' Only rows with RifOrd &gt; 0 and AggiornareQtaPronta set touch the database. Rows not
    ''' Eseguito write the in-progress quantity DO_QTALAN, and executed rows write the ready
    ''' quantity DO_QTAPRO. Any exception ends the method through the outer empty Catch, so later
    ''' rows and the order totals are then left unprocessed.
    ''' </summary>
    Public Sub Salva_AggiornaOrdini()
        Dim WNUM As Integer
        Try
            ' Keyed by the order number as text, so each order is re-saved once however many plan
            ' rows point at it; a duplicate Add throws and the empty Catch ignores it.
            Dim ListOrdini As New Collection
            Call ClsB_Base.Global.ClearCollection(ListOrdini)
            If PianiProduzione_Righe.Count > 0 Then
                Dim WRighe As New Collection
                Call ClsB_Base.Global.ClearCollection(WRighe)
                Dim PianiProduzione_Riga As PianiProduzione_Riga
                For Each PianiProduzione_Riga In PianiProduzione_Righe
                    If PianiProduzione_Riga.RifOrd > 0 Then
                        If PianiProduzione_Riga.AggiornareQtaPronta Then
                            ' Every quantity starts from the plan quantity QtaPP. ss_QTA is only
                            ' used to find the order line through DO_QTA, while the others are the
                            ' values written.
                            Dim ss_QTA As Single = CSng(ClsB_Base.Global.Conv(PianiProduzione_Riga.QtaPP.Qta, VariantType.Single, ""))
                            Dim W_QtaImport As Single = CSng(ClsB_Base.Global.Conv(PianiProduzione_Riga.QtaPP.Qta, VariantType.Single, ""))
                            Dim W_QtaImpegnato As Single = CSng(ClsB_Base.Global.Conv(PianiProduzione_Riga.QtaPP.Qta, VariantType.Single, ""))
                            Dim s_QTA_TC As String = CStr(ClsB_Base.Global.Conv(PianiProduzione_Riga.QtaPP.Qta_TC, VariantType.String, ""))
                            Dim W_QtaPronta As Single = CSng(ClsB_Base.Global.Conv(PianiProduzione_Riga.QtaPP.Qta, VariantType.Single, ""))
                            Dim W_QtaPronta_TC As String = CStr(ClsB_Base.Global.Conv(PianiProduzione_Riga.QtaPP.Qta_TC, VariantType.String, ""))
                            Dim weseguito As Boolean = True
                            Dim WQtaPP_GiaInLavorazione As Single = PianiProduzione_Riga.QtaPP_GiaInLavorazione.Qta
                            ' When part of the quantity is already in work, the written
                            ' in-progress and ready quantities, text forms included, become the
                            ' GEAQTA_Somma of QtaPP and QtaPP_GiaInLavorazione. The DO_QTA lookup
                            ' value stays unchanged.
                            If WQtaPP_GiaInLavorazione > 0 Then
                                W_QtaImport = WQtaPP_GiaInLavorazione
                                Dim wqta As GEA_Quantita = Gea.GEAQTA_Somma(PianiProduzione_Riga.QtaPP, PianiProduzione_Riga.QtaPP_GiaInLavorazione)
                                W_QtaImpegnato = wqta.Qta
                                s_QTA_TC = wqta.Qta_TC
                                W_QtaPronta = wqta.Qta
                                W_QtaPronta_TC = wqta.Qta_TC
                            End If

                            ' The order line is matched on the order's total quantity when one is
                            ' known. With QtaPP 10 and QtaPP_TotaleOrdine 25, the WHERE uses
                            ' DO_QTA = 25; with a total of 0 it falls back to 10.
                            If ClsB_Base.Global.Conv(PianiProduzione_Riga.QtaPP_TotaleOrdine.Qta, VariantType.Single, "") > 0 Then
                                ss_QTA = CSng(ClsB_Base.Global.Conv(PianiProduzione_Riga.QtaPP_TotaleOrdine.Qta, VariantType.Single, ""))
                            End If

                            ' The translated warning is built for every row, whether or not it is
                            ' shown.
                            Dim WSegnalAttenzione As String = ""
                            WSegnalAttenzione &= Traduci("L'ordine potrebbe contenere più righe dello stesso articolo con la stessa quantità,lotto e data di consegna", "98", True, True, False) & ControlChars.CrLf
                            WSegnalAttenzione &= Traduci("Occorre riportare manualmente sull'ordine la quantità In Produzione/Pronta", "98", True, True, False) & ControlChars.CrLf
                            WSegnalAttenzione &= Traduci("Per non ricevere più questa segnalazione occorre disabilitare la funzione 'Aggiornare su Stato Ordine' sull'ultima fase del ciclo del piano di produzione", "98", True, True, False) & ControlChars.CrLf

                            ' Eseguito picks the target column, and the two branches below are
                            ' exclusive.
                            If Not PianiProduzione_Riga.Eseguito Then

                                Dim W_Esito As Integer = 0
                                Dim WSQL As String = ""
                                WSQL = WSQL & "UPDATE OR_DETTAGLIO "
                                WSQL = WSQL & " SET DO_QTALAN = " & ClsB_Base.DBFunct.CSQL(W_QtaImpegnato, ClsB_Base.ConvSQL.Table_Decimal, False) & ", "
                                WSQL = WSQL & " DO_QTALAN_TC = " & ClsB_Base.DBFunct.CSQL(s_QTA_TC, ClsB_Base.ConvSQL.Stringa, False) & " "
                                WSQL = WSQL & " WHERE DO_NUMERO = " & ClsB_Base.DBFunct.CSQL(PianiProduzione_Riga.RifOrd, ClsB_Base.ConvSQL.Table_Number, False)
                                WSQL = WSQL & " AND DO_ART = " & ClsB_Base.DBFunct.CSQL(PianiProduzione_Riga.Art, ClsB_Base.ConvSQL.Stringa, False)
                                WSQL = WSQL & " AND DO_QTA = " & ClsB_Base.DBFunct.CSQL(ss_QTA, ClsB_Base.ConvSQL.Table_Decimal, False)

                                ' The order line is updated by its lot and delivery date too; only
                                ' when no line has them is it updated by article and quantity alone.
                                ' An update that reaches more than one line fails (at most 1 row),
                                ' and the user is warned to set the quantity by hand, since the
                                ' order holds several lines that match.
                                Dim WSQL_Lotto As String = WSQL
                                WSQL_Lotto = WSQL_Lotto & " AND DO_LOTTO1 = " & ClsB_Base.DBFunct.CSQL(PianiProduzione_Riga.LottoOrdine, ClsB_Base.ConvSQL.Stringa, False)
                                WSQL_Lotto = WSQL_Lotto & " AND DO_DATAPCONS = " & ClsB_Base.DBFunct.CSQL(PianiProduzione_Riga.DataConsegnaOrdine, ClsB_Base.ConvSQL.Table_Date, False)
                                ' The lot-and-date query runs first. The broader
                                ' article-and-quantity query runs only if the first returned 0 and
                                ' W_Esito is still 0 afterwards.
                                Dim Wrec As Long = CLng(ClsB_Base.DBFunct.ExecuteSQL(WSQL_Lotto, DBC_Command, "", DBC_CN, False, False, W_Esito, 1, False, Nothing, "", False, False))
                                If Wrec = 0 And W_Esito = 0 Then Wrec = CLng(ClsB_Base.DBFunct.ExecuteSQL(WSQL, DBC_Command, "", DBC_CN, False, False, W_Esito, 1, False, Nothing, "", False, False))
                                ' The warning is shown whenever the value returned by the last
                                ' ExecuteSQL call is non-zero.
                                If Wrec Then Call ClsB_Base.Global.Messaggio(WSegnalAttenzione, "", True, False, False)
                                Try
                                    ListOrdini.Add(PianiProduzione_Riga.RifOrd, CStr(PianiProduzione_Riga.RifOrd)) ' carica collezione per aggiornare il totale dell'ordine
                                Catch ex As Exception
                                End Try
                            End If

                            ' Same two-step lookup as the branch above, but the ready quantity
                            ' goes into DO_QTAPRO and DO_QTAPRO_TC.
                            If PianiProduzione_Riga.Eseguito Then

                                Dim W_Esito As Integer = 0
                                Dim WSQL As String = ""
                                WSQL = WSQL & "UPDATE OR_DETTAGLIO "
                                WSQL = WSQL & " SET DO_QTAPRO = " & ClsB_Base.DBFunct.CSQL(W_QtaPronta, ClsB_Base.ConvSQL.Table_Decimal, False) & ", "
                                WSQL = WSQL & " DO_QTAPRO_TC = " & ClsB_Base.DBFunct.CSQL(W_QtaPronta_TC, ClsB_Base.ConvSQL.Stringa, False) & " "
                                WSQL = WSQL & " WHERE DO_NUMERO = " & ClsB_Base.DBFunct.CSQL(PianiProduzione_Riga.RifOrd, ClsB_Base.ConvSQL.Table_Number, False)
                                WSQL = WSQL & " AND DO_ART = " & ClsB_Base.DBFunct.CSQL(PianiProduzione_Riga.Art, ClsB_Base.ConvSQL.Stringa, False)
                                WSQL = WSQL & " AND DO_QTA = " & ClsB_Base.DBFunct.CSQL(ss_QTA, ClsB_Base.ConvSQL.Table_Decimal, False)
                                Dim WSQL_Lotto As String = WSQL
                                WSQL_Lotto = WSQL_Lotto & " AND DO_LOTTO1 = " & ClsB_Base.DBFunct.CSQL(PianiProduzione_Riga.LottoOrdine, ClsB_Base.ConvSQL.Stringa, False)
                                WSQL_Lotto = WSQL_Lotto & " AND DO_DATAPCONS = " & ClsB_Base.DBFunct.CSQL(PianiProduzione_Riga.DataConsegnaOrdine, ClsB_Base.ConvSQL.Table_Date, False)
                                Dim Wrec As Long = CLng(ClsB_Base.DBFunct.ExecuteSQL(WSQL_Lotto, DBC_Command, "", DBC_CN, False, False, W_Esito, 1, False, Nothing, "", False, False))
                                If Wrec = 0 And W_Esito = 0 Then Wrec = CLng(ClsB_Base.DBFunct.ExecuteSQL(WSQL, DBC_Command, "", DBC_CN, False, False, W_Esito, 1, False, Nothing, "", False, False))
                                If Wrec Then Call ClsB_Base.Global.Messaggio(WSegnalAttenzione, "", True, False, False)
                                ' A W_Esito of 1 clears AggiornareQtaPronta, so this row fails the
                                ' check at the top of the loop on any later call.
                                If W_Esito = 1 Then PianiProduzione_Riga.AggiornareQtaPronta = False
                                Try
                                    ListOrdini.Add(PianiProduzione_Riga.RifOrd, CStr(PianiProduzione_Riga.RifOrd)) ' carica collezione per aggiornare il totale dell'ordine
                                Catch ex As Exception
                                End Try
                            End If

                        End If
                    End If
                    ' Every row is kept, whether it was updated or not.
                    WRighe.Add(PianiProduzione_Riga)
                Next
                ' The rebuilt collection holds the same row objects in the same order.
                PianiProduzione_Righe = WRighe
            End If
            ' --- AGGIORNA I TOTALI DEGLI ORDINI
            For Each WNUM In ListOrdini
                ' Each touched order is reloaded by number and saved with DisableTransaction set,
                ' so the order is saved again after its lines have changed.
                Dim ordc As New LormeTo.OrdineClienti(WNUM, True, Nothing, Nothing, Nothing, Nothing)
                ordc.DisableTransaction = True
                Call ordc.Salva(True, Nothing, Nothing, 0, True)
            Next
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' A validation error is added when BErroreSuInsertImpegnato is set or MagazProv is empty. One
    ''' is also added when DataMov is earlier than the warehouse closing date from
    ''' GetGBL_DATACH_MAGAZ, or earlier than the fixed lower bound. The result is
    ''' SalvaValidateResult.ERROR only when ValidateOnError is true at the end; otherwise the
    ''' Integer default 0 is returned.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If BErroreSuInsertImpegnato Then Call MyBase.ErroreValidazione("Impegnato non inserito correttamente", "")
        If DataMov < Gea.GetGBL_DATACH_MAGAZ() Then
            Call MyBase.ErroreValidazione(ClsB_Base.Global.Traduci("Periodo di Magazzino già chiuso", "98", True, True, False) & " (per consentire questa operazione, modificare la data di chiusura nelle impostazioni) ", "")
        End If
        If DataMov < ClsB_Base.Global.Conv("01/01/2001", VariantType.Date, "") Then Call MyBase.ErroreValidazione("Inserire una data valida", "")
        If MagazProv = "" Then Call MyBase.ErroreValidazione("Magazzino mancante", "")

        If ValidateOnError Then
            Salva_ValidaClasse = SalvaValidateResult.ERROR
        End If
    End Function

    ''' <summary>
    ''' Only the Table_Details_Righe table is checked, so any other Tabella passes. The row comes
    ''' from CurrentObject, or else from PianiProduzione_Righe at the 1-based index Riga. Callers
    ''' must pass one of the two, because a Nothing k_Riga fails on reading CAUSALE_LAVORAZIONE.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        ValidateOnError = False
        ValidateError = ""
        CurrentTableDatails = Tabella
        Select Case CurrentTableDatails
            Case Table_Details_Righe
                Dim k_Riga As PianiProduzione_Riga = CurrentObject
                If CurrentObject Is Nothing And Riga > 0 Then
                    k_Riga = PianiProduzione_Righe.Item(Riga)
                End If
                Dim si As String = " (riga n. " & Riga & ")"
                ' CAUSALE_LAVORAZIONE "A" needs nothing more and "C" needs a non-empty
                ' TIPO_LAVORAZIONE. Any other value, empty included, is an error tagged with the
                ' row number.
                Select Case k_Riga.CAUSALE_LAVORAZIONE
                    Case "A"
                    Case "C"
                        If Conv(k_Riga.TIPO_LAVORAZIONE, VariantType.String, "") = "" Then Call MyBase.ErroreValidazione("Lavorazione mancante" & si, "")

                    Case Else
                        Call MyBase.ErroreValidazione("Tipo Lavorazione non valida" & si, "")
                End Select
        End Select

        If ValidateOnError Then
            Salva_ValidaClasseDettagli = SalvaValidateResult.ERROR
        End If
    End Function

    ''' <summary>
    ''' Takes the "PP" number from TA_PRGEST through Gea.LeggiScriviTabellaProgressivi, keeps it in
    ''' W_Numero and returns it as text.
    ''' </summary>
    Private Function AssegnaProgr() As String
        W_Numero = CLng(Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "PP", True, 0, 0))
        Return CStr(W_Numero)
    End Function

    ''' <summary>
    ''' A non-zero NumInp fixes the plan number, and DataMov is cut to its date part before saving.
    ''' Rows are saved only when SaveDetails is True, and their error code is added into
    ''' DBCLASS_ULTERR, which Salva_Stop turns into the return value. DB_USETRANSACTION is held
    ''' False between Salva_Start and Salva_Stop and then restored.
    ''' </summary>
    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True, _
         Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, _
         Optional ByVal LabelValidate As Object = Nothing, _
         Optional ByVal NumInp As Long = 0, _
         Optional ByVal SaveDetails As Boolean = False _
) As Integer
        If NumInp Then W_Numero = NumInp
        DataMov = CDate(DataMov.Date())

        ' Each row whose article yields a list from GEAQTA_GetQta1044 is replaced by one entry per
        ' list line. Rows with an empty result are kept unchanged.
        If Gea.GetGBL_TAGLIECOLORI() And Gea.GetGBL_TAGLIECOLORI_COD1044() Then
            Dim PianiProduzione_RighiNEW As New Collection
            Dim PianiProduzione_Riga As PianiProduzione_Riga
            For Each PianiProduzione_Riga In PianiProduzione_Righe
                Dim W_ArtComposto As String = Gea.GEAQTA_GetQta1044(PianiProduzione_Riga.Art, PianiProduzione_Riga.QtaPP, Nothing, Nothing)
                If Conv(W_ArtComposto, VariantType.String, "") = "" Then
                    PianiProduzione_RighiNEW.Add(PianiProduzione_Riga)
                Else
                    Dim NR As Integer = ClsB_Base.Global.NRigheCampoMemo(W_ArtComposto)
                    Dim i As Integer
                    For i = 1 To NR
                        ' A list line that fails to read is skipped, and the other lines are still
                        ' added.
                        Try
                            Dim RIGA As String = ClsB_Base.Global.RigaCampoMemo(W_ArtComposto, i)
                            Dim Wart1044 As String = ""
                            ' Each line holds the article in column 1 and the quantity in column
                            ' 2, separated by ";". For example, "X;3" sets Art to X, QtaPP.Qta to
                            ' 3 and Qta_TC to "3".
                            PianiProduzione_Riga.Art = CStr(Conv(ClsB_Base.Global.CampoMemoRigaColonna(RIGA, 1, 1, ";"), VariantType.String, ""))
                            PianiProduzione_Riga.QtaPP.Qta = CSng(Conv(ClsB_Base.Global.CampoMemoRigaColonna(RIGA, 1, 2, ";"), VariantType.Single, ""))
                            PianiProduzione_Riga.QtaPP.Qta_TC = CStr(Conv(PianiProduzione_Riga.QtaPP.Qta, VariantType.String, ""))
                            ' The quality-check quantities CQ_QtaOK and CQ_QtaScartata are zeroed
                            ' for each component entry.
                            PianiProduzione_Riga.CQ_QtaOK.Qta = 0
                            PianiProduzione_Riga.CQ_QtaOK.Qta_TC = "0"
                            PianiProduzione_Riga.CQ_QtaScartata.Qta = 0
                            PianiProduzione_Riga.CQ_QtaScartata.Qta_TC = "0"
                            PianiProduzione_RighiNEW.Add(PianiProduzione_Riga)
                        Catch ex As Exception
                        End Try
                    Next i
                End If
            Next
            PianiProduzione_Righe = PianiProduzione_RighiNEW
        End If


        ' The caller's DB_USETRANSACTION value is kept here so it can be put back after
        ' Salva_Stop.
        Dim blocco As Boolean = DB_USETRANSACTION
        DB_USETRANSACTION = False

        MyBase.Salva_Start(NoVerify, DBM, LabelValidate)


        If SaveDetails Then
            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, SavePianiProduzione_Righe(NumInp))
            Try
                ' Supplier order proposals are saved only when the simulation produced rows to
                ' order. Any exception there is ignored and the save continues to Salva_Stop.
                If PianiProduzione_Simula_RigheDaOrdinare.Count > 0 Then
                    Call Salva_ProposteDOrdineAFornitore()
                End If
            Catch ex As Exception
            End Try
        End If
        Salva = MyBase.Salva_Stop(DBCLASS_ULTERR)

        DB_USETRANSACTION = blocco



    End Function


End Class
