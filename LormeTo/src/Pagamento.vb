' Holds one payment-terms row of table TA_PAGAM and turns it into a schedule of dated instalments.
' The constructor sets the table name and, given a code, loads the row through the base class,
' then fills blank e-invoice codes. TrattaListaChiavi and TrattaListaCampi bind each column to a
' field, and the base class drives them with a TipoTrattaCampi mode. Salva and Elimina wrap the
' base class start/stop calls and, on success, keep the shared list Gea.GetPagam_List in step with
' the table. CalcolaScadenze reads GGScad and GGPag to build up to 18 due dates and splits an
' amount across them.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports DorroVo
Imports System.Data.SqlClient


Public Class Pagamento
    Inherits DBClass

    ''' <summary>
    ''' Key value for TA_COD; set by the constructor, Elimina and Salva, and also used to build the
    ''' key of this object's entry in the shared list.
    ''' </summary>
    Private _Codice As String
    Public Descrizione As String             'TA_DESCRI C(50)
    ''' <summary>
    ''' CalcolaScadenze never reads this field; the constructor uses it only to choose a default
    ''' FPA_Modalita.
    ''' </summary>
    Public Modalita As String                'TA_MODALITA C(2) 'RB, BO, RD da vedere : AB=Assegno/Bon.Bancario
    ''' <summary>
    ''' Slots 1 to 18 are used and slot 0 is never read; each value is days from the start date, and
    ''' 0 in slots 2-18 means no instalment.
    ''' </summary>
    Public GGScad(18) As Integer             'TA_GGSCAD1 N(3,0), TA_GGSCAD2 N(3,0), TA_GGSCAD3 N(3,0)
    ''' <summary>
    ''' Rules in CalcolaScadenze: 1-29 moves each date to that day of the month, 30 or more moves it
    ''' to month end, and 31-59 adds GGPag-30 days after that month end.
    ''' </summary>
    Public GGPag As Integer                  'TA_GGPAG N(3,0) 0-30
    Public ScontoCassa As Single             'TA_SCCASSA N(5,2)
    Public SpIncasso As Double               'TA_SPINCASSO N(5,2)
    ''' <summary>
    ''' These initial codes are applied again by the constructor after the read, so a blank stored
    ''' value never stays blank.
    ''' </summary>
    Public FPA_Tipo As String = "TP01"       'TA_FPA_TIPO C(10)
    Public FPA_Modalita As String = "MP05"   'TA_FPA_MODALITA C(10)

    '----------------------------------------------------------------------------------------------
    '                                PAGAMENTO
    '----------------------------------------------------------------------------------------------
    Public Sub New(Optional ByVal CodInput As String = "")
        Call SetPropertiesDefault()

        'Sistema Gestione Finestre	
        If GBL_TABE00_GESTWND = True Then
            ' Runs only when the global window-management flag is on; it names the grid window and
            ' its columns, ordered by code.
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08PA_WPF"
            WindowGestione_SoloCampiInGriglia = New String() {"TA_COD", "TA_DESCRI", "TA_MODALITA", "TA_GGSCAD_1", "TA_GGSCAD_2", "TA_GGSCAD_3", "TA_GGPAG", "TA_SCCASSA", "TA_SPINCASSO", "TA_FPA_TIPO", "TA_FPA_MODALITA"}
            WindowGestione_OrderByGriglia = "TA_COD" 'ORDER BY
        End If

        Table = "TA_PAGAM"

        _Codice = CodInput

        DescrizioneOggettoDBClass = "Pagamento Codice " & CodInput
        ' With an empty code nothing is read and every field keeps its initial value.
        If _Codice <> "" Then
            Call ReadTable()
        End If
        If Conv(FPA_Tipo) = "" Then FPA_Tipo = "TP01"
        If Conv(FPA_Modalita) = "" Then
            ' A blank mode code is derived from Modalita: RB gives MP12, BO gives MP05, and
            ' anything else, including empty, gives MP02.
            If Modalita = "RB" Then FPA_Modalita = "MP12" Else If Modalita = "BO" Then FPA_Modalita = "MP05" Else FPA_Modalita = "MP02"
        End If
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' WindowGestione_PKey is refreshed after every pass, whatever the mode, so it always holds
        ' the current code.
        Call TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 3, "Codice" & vbCrLf & "Il codice identifica in modo univoco una registrazione" & vbCrLf & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")
        '--------
        WindowGestione_PKey = _Codice
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        Dim xApp As String
        '----
        Call TrattaCampi(TIPO, ListFields, "TA_DESCRI", Descrizione, "", 30, "Descrizione" & vbCrLf & "La descrizione indicata può comparire sulla stampa dei documenti")
        '---
        xApp = "Modalità (RB=Riba/BO=Bonifico)" & vbCrLf & "'RB' per i pagamenti con Ricevuta Bancaria" & vbCrLf & "'BO' per i pagamenti con Bonifico" & vbCrLf & "'RD' per tutte le altre modalità, non gestite in automatico"
        Call TrattaCampi(TIPO, ListFields, "TA_MODALITA", Modalita, "RD", 2, xApp)
        '--------

        xApp = "Indicare i giorni di scadenza che saranno calcolati dalla data di emissione del documento"
        ' Slots 1-12 carry a help label, and slots 13-18 are bound with a different size argument
        ' and no label, yet CalcolaScadenze treats all 18 alike.
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_1", GGScad(1), 0, 5, "GG 1^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_2", GGScad(2), 0, 5, "GG 2^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_3", GGScad(3), 0, 5, "GG 3^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_4", GGScad(4), 0, 5, "GG 4^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_5", GGScad(5), 0, 5, "GG 5^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_6", GGScad(6), 0, 5, "GG 6^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_7", GGScad(7), 0, 5, "GG 7^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_8", GGScad(8), 0, 5, "GG 8^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_9", GGScad(9), 0, 5, "GG 9^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_10", GGScad(10), 0, 5, "GG 10^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_11", GGScad(11), 0, 5, "GG 11^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_12", GGScad(12), 0, 5, "GG 12^Scadenza" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_13", GGScad(13), 0, 32000)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_14", GGScad(14), 0, 32000)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_15", GGScad(15), 0, 32000)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_16", GGScad(16), 0, 32000)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_17", GGScad(17), 0, 32000)
        Call TrattaCampi(TIPO, ListFields, "TA_GGSCAD_18", GGScad(18), 0, 32000)

        xApp = "Indicare il giorno di pagamento del mese dopo aver sommato il numero di giorni previsti dalla rata" & vbCrLf & _
        "  0 = Indica il che il pagamento deve sempre avvenire lo stesso giorno dell'amissione del documento" & vbCrLf & _
        "  30 = Indica il fine mese, ovvero la scadenza viene sempre spostata all'ultimo giorno del mese" & vbCrLf & _
        "  < 30 = Indica che il pagamento deve avvenire il primo giorno del mese successivo alla scadenza" & vbCrLf & _
        "      ad es. se si inserisce '10' e la scadenza cade il 30 Gennaio, sarebbe spostata al 10 Febbraio" & vbCrLf & _
        "  > 30 = Indica che il pagamento deve avvenire il primo giorno di due mesi successivo alla scadenza" & vbCrLf & _
        "      ad es. se si inserisce '40' e la scadenza cade il 30 Gennaio, sarebbe spostata al 10 Marzo" & vbCrLf & _
        "Attenzione. Lo spostamento delle scadenze delle Ri.Ba. al 10 Gennaio o al 10 Settembre " & vbCrLf & _
        "che normalmente si usa fare quando la rata cade a fine Agosto/Dicembre" & vbCrLf & _
        "viene gestita nella scheda dell'anagrafica cliente"
        Call TrattaCampi(TIPO, ListFields, "TA_GGPAG", GGPag, 0, 5, "GG Pagamento (30=Fine mese / >30=FM+GG))" & vbCrLf & xApp)

        Call TrattaCampi(TIPO, ListFields, "TA_SCCASSA", ScontoCassa, 0, 5, "% Sconto" & vbCrLf & "Applica una percentuale di sconto sulla rata calcolata" & vbCrLf & "Usato solitamente per i pagamenti cash o con scadenze molto brevi")
        Call TrattaCampi(TIPO, ListFields, "TA_SPINCASSO", SpIncasso, 0, 5, "Spese Incasso" & vbCrLf & "Addebita l'importo indicato come spesa di incasso")

        xApp = "Identifica il pagamento nella fattura elettronica" & vbCrLf & "I valori dei codici sono definiti dal Sistema Di Interscambio" & vbCrLf & _
            "Per maggiori informazioni si consulti" & vbCrLf & _
            "http://fatturapa.gov.it/export/fatturazione/it/index.htm"
        Call TrattaCampi(TIPO, ListFields, "TA_FPA_TIPO", FPA_Tipo, "TP01", 10, "Condizioni su Efattura" & vbCrLf & xApp)
        Call TrattaCampi(TIPO, ListFields, "TA_FPA_MODALITA", FPA_Modalita, "MP05", 10, "Modalità su Efattura" & vbCrLf & xApp)
    End Sub

    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        ' Elimina_Start and Elimina_Stop frame the delete, and the result is whatever Elimina_Stop
        ' reports from DBCLASS_ULTERR.
        Call Elimina_Start(LabelValidate)
        '---------
        _Codice = CodInput
        '---
        If DeleteDetails = True Then
        End If
        ' Passing False only removes this code's entry from Gea.GetPagam_List, and only when
        ' DBCLASS_ULTERR is 0.
        Call AggiornaGetClsList(False)
        '---
        Elimina = Elimina_Stop(DBCLASS_ULTERR)
    End Function

    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer
        ' A non-empty CodInput replaces the key before saving; an empty one keeps the current
        ' code.
        If CodInput <> "" Then _Codice = CodInput
        '---------
        Call Salva_Start(NoVerify, DBM, LabelValidate)
        '----
        Call AggiornaGetClsList(True)
        'finita la sessione di persistenza riallineo la collezione secondo le indicazioni non rispettate 
        Salva = Salva_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Keeps Gea.GetPagam_List in step after a save or delete. The entry is keyed by
    ''' Gea.GetKeyForClsList(_Codice) and is touched only when DBCLASS_ULTERR is 0. Any exception is
    ''' swallowed, so the save or delete result is not changed.
    ''' </summary>
    Private Sub AggiornaGetClsList(ByVal bIns As Boolean)
        Dim xApp As String, e As Exception
        Try
            xApp = LormeTo.Gea.GetKeyForClsList(_Codice)
            If DBCLASS_ULTERR = 0 Then
                ' The old entry is removed first because a Collection rejects a duplicate key on
                ' Add; after a save the list holds this very object.
                If Gea.GetPagam_List.Contains(xApp) = True Then Gea.GetPagam_List.Remove(xApp)
                If bIns = True Then Gea.GetPagam_List.Add(Me, xApp)
            End If
        Catch e
            xApp = ""
        End Try
    End Sub

    ''' <summary>
    ''' Resets ValidateOnError and ValidateError and returns ErrInt.NoValidate only if
    ''' ValidateOnError is True; otherwise the Integer result stays 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        'INIZIALIZZAZIONI	
        ValidateOnError = False
        ValidateError = ""
        '---------
        If ValidateOnError = True Then
            'EVENTO DI VALIDAZIONE NON SUPERATO
            Salva_ValidaClasse = ErrInt.NoValidate
        End If
    End Function

    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' Caps GGPag so CalcolaScadenze sees at most month end plus 29 days; for example, 75 is
        ' stored as 30.
        If GGPag > 59 Then GGPag = 30  'Non si possono indicare più d 30 + 1 mese
        ' An empty key makes this step return ErrInt.DbCommandFailed; otherwise it returns 0.
        If _Codice = "" Then
            Salva_SettaProprietaClasse = ErrInt.DbCommandFailed
        Else
        End If
    End Function

    '----------------------------------------------------------------------------------------------
    '                                CALCOLA SCADENZE
    'In input     :
    '               Impotot:    Importo totale da ripartire sulle rate
    '               DataInizio: Data da cui calcolare le scadenze
    '               sAnag_SpScadAgo e sAnag_SpScadDic: spostamento delle scadenze di fine Agosto/Dicembre
    ' - 4/12/2013 : Nuovo parametro bAncheNegative per gestire anche scadenze negative (usato per i resi)
    '----------------------------------------------------------------------------------------------

    Public Function CalcolaScadenze(ByVal Impotot As Double, ByVal DataInizio As DateTime, Optional ByVal sAnag_SpScadAgo As String = "", Optional ByVal sAnag_SpScadDic As String = "", Optional ByVal bAncheNegative As Boolean = False) As Collection
        ' v holds dates and sr holds amounts, indexed 1 to 18 like GGScad; index 0 is unused.
        Dim v(18) As DateTime, sr(18) As Double, TotImp As Double
        Dim xAppo As Integer, xApp As Integer, xApp2 As Integer, xApp3 As Integer, MM As Integer, GG As Integer, AA As Integer
        Dim xArr As Single = 1
        Dim xNScad As Integer = 0
        Dim NR As Integer = 0

        Try
            ' The placeholder '__/__' counts as no August or December shift.
            If sAnag_SpScadAgo = "__/__" Then sAnag_SpScadAgo = ""
            If sAnag_SpScadDic = "__/__" Then sAnag_SpScadDic = ""

            'SCADENZE ----------
            For xApp3 = 1 To 18
                xApp = GGScad(xApp3)
                ' Slot 1 is always used, even at 0 days, so NR ends at least 1 and the split below
                ' never divides by zero; later slots count only when positive.
                If xApp > 0 Or xApp3 = 1 Then
                    ' Days split into years of 360, months of 30 via CInt, which rounds to nearest
                    ' with halves to even, and a leftover that can be negative: 45 days gives 0
                    ' years, CInt(1.5)=2 months and -15 days.
                    xAppo = Int(xApp / 360)    'Se >360 rappresenta gli anni
                    xApp -= xAppo * 360
                    MM = CInt(xApp / 30)
                    xApp -= MM * 30
                    GG = DateAndTime.Day(DataInizio)
                    MM = DateAndTime.Month(DataInizio) + MM
                    AA = DateAndTime.Year(DataInizio) + xAppo
                    ' Months left after removing years are 0-12, so one wrap suffices: November
                    ' plus 3 gives MM 14, which becomes February of the next year.
                    If MM > 12 Then
                        MM = MM - 12   'Se MM è maggiore di 12, deve trasformarlo in Anno
                        AA = AA + 1    ' e sommarlo all'anno
                    End If
                    ' The start day is capped to the target month's length; for example, 31 March
                    ' plus 1 month becomes 30 April, and February gets 29 only when Bisestile(AA)
                    ' is true.
                    Select Case MM
                        Case 1, 3, 5, 7, 8, 10, 12
                            If GG > 31 Then GG = 31
                        Case 2
                            If GG > 28 Then If Bisestile(AA) Then GG = 29 Else GG = 28
                        Case 4, 6, 9, 11
                            If GG > 30 Then GG = 30
                    End Select
                    ' The date text is built day/month/year and parsed by Conv, then the leftover
                    ' days are added: 15/03/2024 with 45 days gives 15/05/2024, minus 15 days, so
                    ' 30/04/2024.
                    v(xApp3) = Conv(GG.ToString + "/" + MM.ToString + "/" & AA, vbDate)
                    v(xApp3) = v(xApp3).AddDays(xApp)
                    '-----
                    'GG fisso ---> 28
                    If GGPag >= 1 And GGPag <= 29 Then
                        ' For a fixed day 1-29, a date past that day moves to that day of the next
                        ' month, otherwise to that day of the same month; with GGPag 10,
                        ' 30/04/2024 becomes 10/05/2024 and 05/04/2024 becomes 10/04/2024.
                        If v(xApp3).Day > GGPag Then  'Se il giorno della rata è maggiore del giorno di pagamento fisso mandalo avanti di un mese
                            v(xApp3) = Conv(GGPag.ToString + "/" + v(xApp3).Month.ToString + "/" + v(xApp3).Year.ToString, vbDate)
                            v(xApp3) = v(xApp3).AddMonths(1)
                        Else
                            v(xApp3) = Conv(GGPag.ToString + "/" + v(xApp3).Month.ToString + "/" + v(xApp3).Year.ToString, vbDate)
                        End If
                    End If
                    'Funzionalità Ri.Ba 
                    If GGPag >= 30 Then 'Va messa la GG al 30 o 31, gestione Fine Mese
                        ' For GGPag 30 or more, the date moves to the last day of its own month,
                        ' which is kept in dataoriginale before any August or December shift.
                        AA = DateAndTime.Year(v(xApp3))
                        MM = DateAndTime.Month(v(xApp3))
                        Select Case MM
                            Case 1, 3, 5, 7, 8, 10, 12
                                GG = 31
                            Case 2
                                If Bisestile(AA) Then GG = 29 Else GG = 28
                            Case 4, 6, 9, 11
                                GG = 30
                        End Select
                        v(xApp3) = Conv(GG.ToString + "/" + MM.ToString + "/" + AA.ToString, vbDate)
                        Dim dataoriginale As Date = v(xApp3)
                        '---------------------------------------------------------------------------------------------------------------
                        '---Rata CADE ad AGOSTO, ha il giorno 15 come spesa al 10 di Luglio,  quindi deve essere spostata al 10 LUGLIO
                        '---------------------------------------------------------------------------------------------------------------
                        If sAnag_SpScadAgo <> "" And GG = 31 And MM = 8 Then
                            Try
                                v(xApp3) = Conv(sAnag_SpScadAgo + "/" + v(xApp3).Year.ToString, vbDate)
                            Catch exp As Exception
                                v(xApp3) = Conv("31/08" + "/" + v(xApp3).Year.ToString, vbDate)
                            End Try
                        End If
                        '-----------------------------------------------------------------------------------------------------------------
                        '---Rata CADE a DICEMBRE , ha il giorno 15 come spesa di Gennaio, quindi deve essere spostata al 10 GENNAIO
                        '------------------------------------------------------------------------------------------------------------
                        If sAnag_SpScadDic <> "" And GG = 31 And MM = 12 Then
                            Try
                                ' Characters 4-5 of sAnag_SpScadDic are the month. A month below
                                ' 12, such as '10/01', puts the date in the following year, while
                                ' '20/12' stays in the same year; on an exception the date stays
                                ' 31 December.
                                If Conv(Mid(sAnag_SpScadDic, 4, 2), vbInteger) < 12 Then  'Nel caso segua la scadenza di Agosto ha anno+1
                                    v(xApp3) = Conv(sAnag_SpScadDic + "/" + (v(xApp3).Year + 1).ToString, vbDate)
                                Else
                                    v(xApp3) = Conv(sAnag_SpScadDic + "/" + v(xApp3).Year.ToString, vbDate)
                                End If
                            Catch exp As Exception
                                v(xApp3) = Conv("31/12" + "/" + v(xApp3).Year.ToString, vbDate)
                            End Try
                        End If

                        ' For 31-59, the date is pushed to month end plus GGPag-30 days unless a
                        ' shift already put it later; GGPag 40 with month end 31/01 gives 10/02,
                        ' and an August shift to '05/09' still ends at 10/09.
                        If GGPag >= 31 And GGPag <= 59 Then
                            xApp = GGPag - 30  'xApp è il numero di giorni di differenza rispetto al 30
                            If dataoriginale.AddDays(xApp) > v(xApp3) Then v(xApp3) = dataoriginale.AddDays(xApp) 'GGPag va inteso come nr di GG rispetto a fine mese/prossimo mese
                        End If
                    End If
                    ' Used dates are packed to the front of v; NR never exceeds xApp3, so this
                    ' never overwrites a slot not yet processed.
                    NR += 1
                    v(NR) = v(xApp3)
                End If
            Next
            '----------------------------------------------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------------------
            TotImp = 0 'Calcola gli importi di ogni scadenza dividendo l'importo tot Vplist/Nr. Scad
            ' Each instalment is the total over NR, rounded by Arrotonda with
            ' GBL_ARROTONDAMENTO_EURO. The residue goes into the first one so the sum matches
            ' Impotot; if rounding is to cents, 100 over 3 gives 33.34, 33.33 and 33.33.
            For xAppo = 1 To NR
                sr(xAppo) = Impotot / NR
                sr(xAppo) = Arrotonda(sr(xAppo), GBL_ARROTONDAMENTO_EURO)
                TotImp += sr(xAppo)
            Next
            sr(1) += Impotot - TotImp
            sr(1) = Arrotonda(sr(1), GBL_ARROTONDAMENTO_EURO)
        
            Dim Scadenzetempo As New Collection
            ClearCollection(Scadenzetempo)
            ' Only non-zero amounts are returned: positive ones always, negative ones only when
            ' bAncheNegative is True, so a zero total, or a negative one without the flag, yields
            ' an empty collection.
            For xAppo = 1 To NR
                If sr(xAppo) > 0 Then
                    Dim Scaden As Scadenze
                    Scaden.ImpRata = sr(xAppo)
                    Scaden.DataScad = v(xAppo)
                    Call Scadenzetempo.Add(Scaden)
                End If
                If bAncheNegative = True And sr(xAppo) < 0 Then   '---Righe di sconto scadenza
                    Dim Scaden As Scadenze
                    Scaden.ImpRata = sr(xAppo)
                    Scaden.DataScad = v(xAppo)
                    Call Scadenzetempo.Add(Scaden)
                End If                
            Next
            CalcolaScadenze = Scadenzetempo
        Catch exp As Exception
            CalcolaScadenze = Nothing
        End Try
    End Function
End Class
