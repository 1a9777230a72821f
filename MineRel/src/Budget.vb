' Keeps one row of BU_BUDGET, identified by project, account, activity description and end date,
' and compares its planned figures with actual ones. The actual figures are totalled from orders,
' customer and supplier invoices and recorded working times. The constructor builds the
' computed-column expressions and, when the key carries a project, reads the row with the base
' class's ReadTable, which uses the columns and joins declared by TrattaListaChiavi,
' TrattaListaCampi and ComponiFromJoin. The Get methods use the loaded key, DataIn and the
' customer or supplier to total documents in the budget period, and can fill a late-bound grid
' with the detail rows. EstraiControlloGestione recalculates and saves many rows at once, and
' EstraiControlloGestione2ListView_Wpf lists invoice lines for a date range.
#Region "Imports"

Imports System.Data.OleDb
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.DBFunct
Imports GarroNor
Imports LormeTo
Imports LormeTo.Gea


#End Region

''' <summary>
''' Reading, saving and deleting go through the DBClass members ReadTable, Salva and
''' Elimina_Start/Elimina_Stop, working on the table named in the constructor with the columns this
''' class declares.
''' </summary>
Public Class Budget

    Inherits ClsB_Base.DBClass

#Region "Variabili oggetto"
    '**************************************************************************
    'VARIABILI INTERNE DELLA CLASSE
    Private _Chiave As Budget_Chiave
    '**************************************************************************

    'VARIABILI PUBBLICHE VISIBILI VIA DB
    Private Progetto_Desc As String
    ''' <summary>
    ''' The description fields are declared with their source tables (TA_PROGETTI, PC_PIANOCONTI,
    ''' AN_ANAG, the AN_ANAG_FO alias, AN_DALRIVIK), which are the tables linked in ComponiFromJoin.
    ''' </summary>
    Private Conto_Desc As String
    Private Cli_Desc As String
    Private Forn_Desc As String
    Private DALRIVIK_Desc As String
    ''' <summary>
    ''' DataIn and the key's DataScad bound the period that every Get method totals over, and both
    ''' ends are inclusive in the BETWEEN filters.
    ''' </summary>
    Public DataIn As Date
    ''' <summary>
    ''' Cli filters customer documents and Forn filters supplier ones. An empty code drops that
    ''' filter, so the totals then cover every counterpart of the project.
    ''' </summary>
    Public Cli As String
    Public Forn As String
    Public DALRIVIK As String
    Public Dipendente As String
    Public Ricavo_Prev As Double
    Public Ricavo_Cons As Double
    ''' <summary>
    ''' The _Diff fields and MargineSuCons are not stored columns. TrattaListaCampi binds them to
    ''' the expressions built by SetQS, so the query computes them.
    ''' </summary>
    Public Ricavo_Diff As Double
    Public Costo_Prev As Double
    Public Costo_Cons As Double
    Public Costo_Diff As Double
    Public MargineSuCons As Double
    Public OreLav_Prev As Double
    Public OreLav_Cons As Double
    Public OreLav_Diff As Double
    Public Note As String

    ''' <summary>
    ''' EstraiControlloGestione selects only rows with BU_CHIUSO false, so a closed budget is no
    ''' longer recalculated.
    ''' </summary>
    Public Chiuso As Boolean
    '**************************************************************************

    Public VisuaRicavi As Boolean = True
    ''' <summary>
    ''' These flags decide which groups of fields TrattaListaCampi declares. A group whose flag is
    ''' false is left out of that field list.
    ''' </summary>
    Public VisuaCosti As Boolean = True
    Public VisuaLavorazioni As Boolean = True
    ''' <summary>
    ''' SetQS fills these with a SELECT expression plus an alias, and TrattaListaCampi uses them in
    ''' place of column names.
    ''' </summary>
    Public QS_Ricavo_Diff As String = ""
    Public QS_Costi_Diff As String = ""
    Public QS_Lav_Diff As String = ""
    Public QS_MargineSuCons As String = ""
    '**************************************************************************

#End Region

#Region "Init"
    '*************************************************************************************************************
    'Inizializzazione della classe - (.Caricamento = False) in modo sicuro
    '*************************************************************************************************************
    Public Sub New(ByVal Key As Budget_Chiave, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing)
        ' The parent's transaction object is set before any read, so the read in LeggiBudget
        ' already uses it.
        If ClsFather IsNot Nothing Then Me.SetTransactionObject(ClsFather)

        'Settaggio del nome della tabella associata alla classe
        Me.Table = "BU_BUDGET"
        Me.DescrizioneOggettoDBClass = "Budget"

        'Settaggio delle proprietà della classe di default
        MyBase.SetPropertiesDefault()

        ' SetQS comes before LeggiBudget so the computed columns hold their expressions, not empty
        ' strings, when the row is read.
        SetQS()

        'Carico dati se è stata richiesta la chiave
        If Key.Progetto IsNot Nothing Then
            ' A key whose Progetto is Nothing gives an object without a read. An empty string is
            ' not Nothing and still triggers a read.
            LeggiBudget(Key)
        End If

    End Sub

    ''' <summary>
    ''' Each computed column first gets a plain difference in parentheses, and for Access-like or
    ''' SQL Server-like databases it is rebuilt with Round(..., 2). Revenue is actual minus planned,
    ''' while costs and hours are planned minus actual, so a positive cost or hour figure means less
    ''' was spent than planned.
    ''' </summary>
    Private Sub SetQS()

        Dim Formula As String = ""

        Formula = "BU_RICAVO_CONS - BU_RICAVO_PREV"
        QS_Ricavo_Diff = "(" & Formula & ")" & " AS SALDORIC"
        If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
            Formula = "(Round(BU_RICAVO_CONS - BU_RICAVO_PREV, 2))"
            QS_Ricavo_Diff = Formula & " AS SALDORIC"
        End If


        Formula = "BU_COSTO_PREV - BU_COSTO_CONS"
        QS_Costi_Diff = "(" & Formula & ")" & " AS SALDOCOSTI"
        If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
            Formula = "(Round(BU_COSTO_PREV - BU_COSTO_CONS, 2))"
            QS_Costi_Diff = Formula & " AS SALDOCOSTI"
        End If

        Formula = "BU_ORELAV_PREV - BU_ORELAV_CONS"
        QS_Lav_Diff = "(" & Formula & ")" & " AS SALDOLAV"
        If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
            Formula = "(Round(BU_ORELAV_PREV - BU_ORELAV_CONS, 2))"
            QS_Lav_Diff = Formula & " AS SALDOLAV"
        End If

        ' On other databases the margin is the absolute difference between revenue and cost. On
        ' Access or SQL Server it becomes a percentage over cost instead, so the column's meaning
        ' depends on the database type.
        Formula = "BU_RICAVO_CONS - BU_COSTO_CONS"
        QS_MargineSuCons = "( " & Formula & " )" & " AS MARGINECONS"
        If GetTipo_IsAccessLike() Then
            ' The percentage is (revenue / cost - 1) * 100, and it is 0 when cost is not positive
            ' so nothing is divided by zero. For example, revenue 150 and cost 100 give (1.5 - 1)
            ' * 100 = 50.00.
            Formula = "iIf(BU_COSTO_CONS > 0, (((BU_RICAVO_CONS / BU_COSTO_CONS) - 1) * 100), 0)"
            QS_MargineSuCons = "(Round(" & Formula & ", 2))" & " AS MARGINECONS"
        End If
        If GetTipo_IsSQLServerLike() Then
            ' Same formula as the Access branch, written with CASE WHEN instead of iIf.
            Formula = "CASE WHEN (BU_COSTO_CONS > 0) THEN (((BU_RICAVO_CONS / BU_COSTO_CONS) - 1) * 100) ELSE 0 END"
            QS_MargineSuCons = "(Round(" & Formula & ", 2))" & " AS MARGINECONS"
        End If
    End Sub

    ''' <summary>
    ''' Moves the end date of the current row to NewDate by matching all four values of _Chiave, so
    ''' the key must be loaded first. Returns ExecuteSQL's result, or 3 if building or running the
    ''' statement throws. _Chiave still holds the old DataScad afterwards, so read the row again
    ''' with the new date before making further key-based calls.
    ''' </summary>
    Public Function CambioDataFine(ByVal NewDate As Date) As Long
        Dim Risultato As Long = 3

        Try

            Dim QS_U As String = "UPDATE " & Me.Table & " " & _
                                 "SET " & _
                                 "BU_DATASC" & " = " & CSQL(NewDate, ConvSQL.Data, False) & " "
            ' DataScad is compared through its .Date part, the same form used as the key default
            ' in TrattaListaChiavi.
            QS_U = QS_U & _
                   " WHERE BU_PROGETTO = " & CSQL(_Chiave.Progetto, ConvSQL.Stringa, False) & " " & _
                   " AND BU_CONTO = " & CSQL(_Chiave.Conto, ConvSQL.Stringa, False) & " " & _
                   " AND BU_DESCRI = " & CSQL(_Chiave.Descri, ConvSQL.Stringa, False) & " " & _
                   " AND BU_DATASC = " & CSQL(_Chiave.DataScad.Date, ConvSQL.Data, False) & " "
            Risultato = ExecuteSQL(QS_U)

        Catch ex As Exception
        End Try

        Return Risultato
    End Function

#End Region

#Region "Gestione informazioni della classe"
    '*************************************************************************************************************
    'Information della tabella
    '*************************************************************************************************************
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' Declares the four columns that form the key of BU_BUDGET, each bound to a part of
        ' _Chiave. The project and account descriptions from TA_PROGETTI and PC_PIANOCONTI sit
        ' next to their codes.
        TrattaCampi(TIPO, ListPrimaryKeys, "BU_PROGETTO", _Chiave.Progetto, _Chiave.Progetto, 10, "Progetto" & vbNewLine & "Progetto di Riferimento dell'attività svolta")
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_DESCRI", Progetto_Desc, "", 32000, "Desc.Progetto", "TA_PROGETTI", , True)
        TrattaCampi(TIPO, ListPrimaryKeys, "BU_CONTO", _Chiave.Conto, _Chiave.Conto, 9, "Cod.Conto" & vbNewLine & "Codice Contropartita oggetto dell'attività svolta")
        TrattaCampi(TIPO, ListPrimaryKeys, "PC_DESCR", Conto_Desc, "", 20, "Conto", "PC_PIANOCONTI", , True)
        TrattaCampi(TIPO, ListPrimaryKeys, "BU_DESCRI", _Chiave.Descri, _Chiave.Descri, 50, "Descrizione Attività" & vbNewLine & "Descrizione del tipo di attività svolta")
        TrattaCampi(TIPO, ListPrimaryKeys, "BU_DATASC", _Chiave.DataScad, _Chiave.DataScad.Date, 10, "Data Fine Attività" & vbNewLine & "Data di fine progetto o data di riferimento per il calcolo")
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        ' DataIn defaults to today. The groups below follow the Visua flags, while the start date,
        ' closing flag, notes and audit fields are declared in every case.
        TrattaCampi(TIPO, ListFields, "BU_DATAIN", DataIn, Now.Date, 10, "Data Inizio Attività" & vbNewLine & "Data di inizio progetto o data di riferimento per il calcolo")
        If VisuaRicavi Then
            TrattaCampi(TIPO, ListFields, "BU_CLI", Cli, "", 5, "Cod.Cliente" & vbNewLine & "Cliente di riferimento")
            ' AN_RAGSOC appears twice in this method: once from AN_ANAG for the customer and once
            ' from the AN_ANAG_FO alias for the supplier. The table argument keeps the two apart
            ' and matches the alias in ComponiFromJoin.
            TrattaCampi(TIPO, ListFields, "AN_RAGSOC", Cli_Desc, "", 32000, "Cliente", "AN_ANAG", , True)
            'RICAVI PREVENTIVI
            TrattaCampi(TIPO, ListFields, "BU_RICAVO_PREV", Ricavo_Prev, 0, 11, "Ricavo Preventivo" & vbNewLine & "Importo derivato dai documenti di offerta", , , , , "{0:n2}")
            'RICAVI CONSUNTIVI
            TrattaCampi(TIPO, ListFields, "BU_RICAVO_CONS", Ricavo_Cons, 0, 11, "Ricavo Consuntivo" & vbNewLine & "Importo derivato dai documenti di vendita", , , , , "{0:n2}")
            ' The column here is the whole SetQS expression rather than a BU_ column, so
            ' Ricavo_Diff is calculated by the database and shown with two decimals.
            TrattaCampi(TIPO, ListFields, QS_Ricavo_Diff, Ricavo_Diff, 0, 11, "Ricavo Maggiore (Cons.-Prev.)" & vbNewLine & "Differenza valori tra Preventivo e Consuntivo", , , True, , "{0:n2}")
        End If

        If VisuaCosti Then
            TrattaCampi(TIPO, ListFields, "BU_FORN", Forn, "", 5, "Cod.Fornitore" & vbNewLine & "Fornitore di riferimento")
            TrattaCampi(TIPO, ListFields, "AN_RAGSOC", Forn_Desc, "", 32000, "Fornitore", "AN_ANAG_FO", , True)
            'PARTE costi PREVENTIVI
            TrattaCampi(TIPO, ListFields, "BU_COSTO_PREV", Costo_Prev, 0, 11, "Costo Preventivo" & vbNewLine & "Importo derivato dai documenti di offerte/ordini", , , , , "{0:n2}")
            'PARTE costi CONSUNTIVI
            TrattaCampi(TIPO, ListFields, "BU_COSTO_CONS", Costo_Cons, 0, 11, "Costo Consuntivo" & vbNewLine & "Importo derivato dai documenti di acquisto", , , , , "{0:n2}")
            'PARTE DIFFERENZA
            TrattaCampi(TIPO, ListFields, QS_Costi_Diff, Costo_Diff, 0, 11, "Costi Maggiori (Cons.-Prev.)" & vbNewLine & "Differenza valori tra Preventivo e Consuntivo", , , True, , "{0:n2}")
            'PARTE MARGINE
            TrattaCampi(TIPO, ListFields, QS_MargineSuCons, MargineSuCons, 0, 11, "Margine su Consuntivo" & vbNewLine & "Margine in percentuale tra Preventivo e Consuntivo", , , True, , "{0:n2}")
        End If

        If VisuaLavorazioni Then
            'PARTE LAVORAZIONI
            TrattaCampi(TIPO, ListFields, "BU_DALRIVIK", DALRIVIK, "", 5, "DALRIVIK" & vbNewLine & "Centro di Costo che ha svolto la lavorazione")
            ' The cost-centre description is linked from AN_DALRIVIK through BU_DALRIVIK in
            ' ComponiFromJoin.
            TrattaCampi(TIPO, ListFields, "AN_DESCRI", DALRIVIK_Desc, "", 32000, "Centro di Costo", "AN_DALRIVIK", , True)
            TrattaCampi(TIPO, ListFields, "BU_DIPENDENTE", Dipendente, "", 20, "Addetto Lavorazione" & vbNewLine & "Addetto che ha svolto la lavorazione")
            TrattaCampi(TIPO, ListFields, "BU_ORELAV_PREV", OreLav_Prev, 0, 7, "Ore Da Lavorare" & vbNewLine & "Ore di lavoro previste in sede di offerte/ordini", , , , , "{0:n2}")
            ' EstraiControlloGestione refreshes this value from GetLavorazioniConsuntivo, which
            ' turns the minutes in CA_TEMPILAV into hours.
            TrattaCampi(TIPO, ListFields, "BU_ORELAV_CONS", OreLav_Cons, 0, 7, "Ore Lavorate" & vbNewLine & "Ore di lavoro calcolate dai Tempi di Lavorazione inseriti nel modulo Presenze", , , , , "{0:n2}")
            TrattaCampi(TIPO, ListFields, QS_Lav_Diff, OreLav_Diff, 0, 11, "Risp.Lav" & vbNewLine & "Differenza ore lavorate tra Preventivo e Consuntivo", , , True, , "{0:n2}")
        End If

        TrattaCampi(TIPO, ListFields, "BU_CHIUSO", Chiuso, False, 10, "Chiusa" & vbNewLine & "Indica se il progetto è terminato")
        TrattaCampi(TIPO, ListFields, "BU_NOTE", Note, "", 32000, "Note" & vbNewLine & "Note relative al progetto")

        ' Operatore and DataUltMod belong to the base class, and Salva_SettaProprietaClasse sets
        ' DataUltMod to Now.
        TrattaCampi(TIPO, ListFields, "BU_OPERATORE", Operatore, "", 2, "")
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")
    End Sub
#End Region

#Region "Creazione della query di join"
    '*************************************************************************************************************
    'Componi FROM della join
    '*************************************************************************************************************
    Public Overrides Function ComponiFromJoin() As String
        ' Starts from BU_BUDGET and adds one link per lookup. The supplier link joins AN_ANAG
        ' under the alias AN_ANAG_FO so it does not clash with the customer link on the same
        ' table. FROM is prefixed only after all links are added.
        Dim Join As String = Table


        Join = ComponiFromJoin_TestLinkTable_Master(Join, "TA_PROGETTI", Table & ".BU_PROGETTO = TA_PROGETTI.TA_COD")
        Join = ComponiFromJoin_TestLinkTable_Master(Join, "PC_PIANOCONTI", Table & ".BU_CONTO = PC_PIANOCONTI.PC_COD")
        Join = ComponiFromJoin_TestLinkTable_Master(Join, "AN_ANAG", Table & ".BU_CLI = AN_ANAG.AN_COD")
        Join = ComponiFromJoin_TestLinkTable_Master(Join, "AN_ANAG AS AN_ANAG_FO", Table & ".BU_FORN = AN_ANAG_FO.AN_COD")
        Join = ComponiFromJoin_TestLinkTable_Master(Join, "AN_DALRIVIK", Table & ".BU_DALRIVIK = AN_DALRIVIK.AN_COD")

        Join = "FROM " & Join
        Return Join
    End Function

#End Region

#Region "Standard Function"
    '*************************************************************************************************************
    'Elimina - public
    '*************************************************************************************************************
    Public Function Elimina(Optional ByVal LabelValidate As Object = Nothing) As Integer
        ' Elimina_Start deletes the current row, and the result of Elimina_Stop, given the last
        ' error code DBCLASS_ULTERR, is returned.
        Elimina_Start(LabelValidate)
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    '*************************************************************************************************************
    'LEGGI x chiave
    '*************************************************************************************************************
    Public Sub LeggiBudget(ByVal Key As Budget_Chiave)

        ' The key is stored first and each part is then passed through Conv to its type. ReadTable
        ' then finds the row through _Chiave.
        _Chiave = Key

        'Carico le chiavi
        _Chiave.Progetto = Conv(Key.Progetto, VariantType.String)
        _Chiave.Conto = Conv(Key.Conto, VariantType.String)
        _Chiave.Descri = Conv(Key.Descri, VariantType.String)
        _Chiave.DataScad = Conv(Key.DataScad, VariantType.Date)

        ReadTable()


    End Sub

    '*************************************************************************************************************
    'SETTA PROPRIETA' CLASSE
    '*************************************************************************************************************
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        'Impostazione proprietà classe
        DataUltMod = Now

    End Function

    '*************************************************************************************************************
    'VALIDA
    '*************************************************************************************************************
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If ValidateOnError = True Then
            Return ErrInt.NoValidate
        End If

    End Function

#End Region

#Region "Controllo del cambio 1 per gli Euro"
    ''' <summary>
    ''' Every total multiplies document amounts by TA_CAMBIO, so the euro currency must have rate 1,
    ''' which makes a 100 EUR invoice count as 100. The rate is set back to 1 when it differs, and
    ''' the record is saved with rate 1 when it does not exist. Each Get method calls this first,
    ''' except the hours one.
    ''' </summary>
    Public Sub SetCambioEUR()
        Dim EUR As New Valuta(Gea.GetGBL_EURO)
        If EUR.Cambio <> 1 Then
            EUR.Cambio = 1
            EUR.Salva(True)
        End If
        If Not EUR.Exist Then
            EUR.Cambio = 1
            EUR.Salva(True)
        End If
    End Sub
#End Region

#Region "Calcolo del valore delle offerte"
    '*************************************************************************************************************
    'Calcolo dell'imponibile di Offerte attive
    '*************************************************************************************************************
    Public Function GetOfferteAttive(Optional ByVal ListViewWpf As Object = Nothing, Optional ByVal iIncludiPrev As Boolean = True, Optional ByVal iIncludiOfferte As Boolean = True) As Double
        ' Active cycle: sums the project's customer quotes and orders for Cli within
        ' DataIn..DataScad. iIncludiPrev selects the quote type and iIncludiOfferte the order
        ' type.
        SetCambioEUR()

        Return UCWPF_SLV_GetOfferte("A", _
                                    _Chiave.Progetto, _
                                    _Chiave.Conto, _
                                    Cli, DataIn, _Chiave.DataScad, ListViewWpf, iIncludiPrev, iIncludiOfferte)
    End Function
    '*************************************************************************************************************
    'Calcolo dell'imponibile di Offerte Passive
    '*************************************************************************************************************
    Public Function GetOffertePassive(Optional ByVal ListViewWpf As Object = Nothing, Optional ByVal iIncludiPrev As Boolean = True, Optional ByVal iIncludiOfferte As Boolean = True) As Double
        ' Passive cycle: the same query with the supplier document types, with Forn compared
        ' against TO_CLIFAT.
        SetCambioEUR()

        Return UCWPF_SLV_GetOfferte("P", _
                                    _Chiave.Progetto, _
                                    _Chiave.Conto, _
                                    Forn, DataIn, _Chiave.DataScad, ListViewWpf, iIncludiPrev, iIncludiOfferte)
    End Function

    ''' <summary>
    ''' Actual revenue from the project's customer invoices for Cli, dated within DataIn..DataScad.
    ''' </summary>
    Public Function GetRicavoConsuntivo(Optional ByVal ListViewWpf As Object = Nothing) As Double
        SetCambioEUR()

        Return UCWPF_SLV_GetRicavoConsuntivo(_Chiave.Progetto, _Chiave.Conto, Cli, DataIn, _Chiave.DataScad, ListViewWpf)
    End Function

    ''' <summary>
    ''' Actual cost from supplier invoices. Forn goes into the parameter named Cli, which the callee
    ''' compares with TF_FORN.
    ''' </summary>
    Public Function GetCostoConsuntivo(Optional ByVal ListViewWpf As Object = Nothing) As Double
        SetCambioEUR()


        Dim RR As Double = UCWPF_SLV_GetCostoConsuntivo(_Chiave.Progetto, _Chiave.Conto, Forn, DataIn, _Chiave.DataScad, ListViewWpf)

        Return RR
    End Function

    ''' <summary>
    ''' Returns hours, not money. It skips SetCambioEUR because no currency is involved.
    ''' </summary>
    Public Function GetLavorazioniConsuntivo(Optional ByVal ListViewWpf As Object = Nothing) As Double
        Return UCWPF_SLV_GetCostoConsuntivo_Lavorazione(_Chiave.Progetto, _Chiave.Conto, Cli, DataIn, _Chiave.DataScad, ListViewWpf)
    End Function

    ''' <summary>
    ''' Builds one WHERE clause and uses it twice: for the converted sum, with TA_VALUTA joined,
    ''' and, when a grid is given, for a detail query on OR_TESTATA alone. So the clause may only
    ''' refer to OR_TESTATA columns.
    ''' </summary>
    Public Function UCWPF_SLV_GetOfferte(ByVal CICLO_ATT_PASS As String, _
                                                                ByVal Progetto As String, _
                                                                ByVal Conto As String, _
                                                                ByVal Cli As String, _
                                                                ByVal DataIn As Date, _
                                                                ByVal DataFin As Date, _
                                                                Optional ByVal ListView1 As Object = Nothing, _
                                                                Optional ByVal iIncludiPrev As Boolean = True, _
                                                                Optional ByVal iIncludiOfferte As Boolean = True) As Double

        Dim Risultato As Double = 0

        Try

            'OFFERTE
            Dim QS_OR As String = "SELECT sum(TO_IMPONVAL * TA_CAMBIO)" & " as TOTRICAVO" & " FROM OR_TESTATA"
            ' The inner join drops orders whose TO_VALUTA has no TA_VALUTA row, so such orders
            ' appear in the grid but not in the total.
            QS_OR = QS_OR & " INNER JOIN TA_VALUTA ON OR_TESTATA.TO_VALUTA = TA_VALUTA.TA_COD"

            Dim QSWHR As String = ""

            ' WHERE 0 = 0 is always true, so each optional condition can be appended starting with
            ' AND. The other query builders below use the same pattern.
            QSWHR &= "WHERE 0 = 0 "

            ' An empty project or customer code drops that condition, which widens the sum to
            ' every project or counterpart.
            If Progetto <> "" Then
                QSWHR &= "AND TO_PROGETTO = " & CSQL(Progetto, ConvSQL.Stringa, False)
            End If

            If Cli <> "" Then
                QSWHR &= "AND TO_CLIFAT = " & CSQL(Cli, ConvSQL.Stringa, False)
            End If


            ' BETWEEN includes both ends. For example, DataIn 1 Jan and DataFin 31 Mar take orders
            ' dated on either of those days.
            QSWHR &= " AND TO_DATAORD BETWEEN " & CSQL(DataIn, ConvSQL.Data, False)
            QSWHR &= " AND " & CSQL(DataFin, ConvSQL.Data, False)


            ' Any value other than "A" is treated as the passive cycle. With both flags set,
            ' either document type matches; with one flag, only its type; with neither, 0=1 is
            ' appended and no row matches.
            If CICLO_ATT_PASS = "A" Then
                If iIncludiPrev And iIncludiOfferte Then
                    QSWHR = QSWHR & " AND (TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_PREVENTIVOCLIENTI, ConvSQL.Stringa, False)
                    QSWHR = QSWHR & " OR TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDINE, ConvSQL.Stringa, False) & ") "
                ElseIf iIncludiPrev And Not iIncludiOfferte Then
                    QSWHR = QSWHR & " AND TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_PREVENTIVOCLIENTI, ConvSQL.Stringa, False)
                ElseIf Not iIncludiPrev And iIncludiOfferte Then
                    QSWHR = QSWHR & " AND TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDINE, ConvSQL.Stringa, False)
                ElseIf Not iIncludiPrev And Not iIncludiOfferte Then
                    QSWHR = QSWHR & " AND 0=1 "
                End If
            Else
                If iIncludiPrev And iIncludiOfferte Then
                    QSWHR = QSWHR & " AND (TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_PREVENTIVOFORNITORI, ConvSQL.Stringa, False)
                    QSWHR = QSWHR & " OR TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDFOR, ConvSQL.Stringa, False) & ") "
                ElseIf iIncludiPrev And Not iIncludiOfferte Then
                    QSWHR = QSWHR & " AND TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_PREVENTIVOFORNITORI, ConvSQL.Stringa, False)
                ElseIf Not iIncludiPrev And iIncludiOfferte Then
                    QSWHR = QSWHR & " AND TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDFOR, ConvSQL.Stringa, False)
                ElseIf Not iIncludiPrev And Not iIncludiOfferte Then
                    QSWHR = QSWHR & " AND 0=1 "
                End If
            End If

            'CICLO ATT
            Dim QS_Att_Off As String = QS_OR & " " & QSWHR

            'LOOP OFFERTE
            Dim RR_Att_Off As DBReader = New DBReader(Nothing, Nothing, QS_Att_Off, False, Nothing, True)
            ' Adds each TOTRICAVO the aggregate returns, converted to Double.
            Do While RR_Att_Off.Read
                Risultato += Conv(RR_Att_Off.FieldValue("TOTRICAVO"), VariantType.Double)
            Loop
            RR_Att_Off.Close()
            RR_Att_Off = Nothing

            '-----------------------------GRIGLIA--------------------------------
            If ListView1 IsNot Nothing Then
                ' The grid is late-bound: SetControl prepares it, AddColumn defines the columns,
                ' and rows go into its table, whose column names must match the RowX keys below.
                ListView1.SetControl()
                ListView1.AddColumn("TO_TIPO_ES", 60, "Tipo", GetType(String))
                ListView1.AddColumn("TO_NUMERO_ES", 70, "Num.Documento", GetType(Long))
                ListView1.AddColumn("TO_DATAORD", 90, "Data", GetType(Date))
                Dim TPF As String = "Cliente"
                If CICLO_ATT_PASS = "P" Then
                    TPF = "Fornitore"
                End If
                ListView1.AddColumn("TO_CLIFAT", 70, "Cod." & TPF, GetType(String))
                ListView1.AddColumn("TO_RAGSOC", 100, TPF, GetType(String))
                ListView1.AddColumn("TO_VALUTA", 40, "Divisa", GetType(String))
                ListView1.AddColumn("TO_IMPONVAL", 110, "Imponibile", GetType(Double), , , , , "{0:n2}")
                ListView1.AddColumn("TO_IMPOSVAL", 110, "Imposta", GetType(Double), , , , , "{0:n2}")
                ListView1.AddColumn("TOTALE", 110, "Totale", GetType(Double), , , , , "{0:n2}")

                ' Grid amounts stay in the document currency, while the returned total is
                ' converted with TA_CAMBIO.
                Dim QSSE As String = "SELECT * FROM OR_TESTATA " & QSWHR
                Dim RRSE As DBReader = New DBReader(Nothing, Nothing, QSSE, False, Nothing, True)
                ' Finally closes the reader even when filling a row throws.
                Try
                Do While RRSE.Read

                    Dim RowX As DataRow = ListView1.table.NewRow
                    RowX("TO_TIPO_ES") = Conv(RRSE.FieldValue("TO_TIPO_ES"), VariantType.String)
                    RowX("TO_NUMERO_ES") = Conv(RRSE.FieldValue("TO_NUMERO_ES"), VariantType.Long)
                    RowX("TO_DATAORD") = Conv(RRSE.FieldValue("TO_DATAORD"), VariantType.Date)
                    RowX("TO_CLIFAT") = Conv(RRSE.FieldValue("TO_CLIFAT"), VariantType.String)
                    RowX("TO_RAGSOC") = Conv(RRSE.FieldValue("TO_RAGSOC"), VariantType.String)

                    ' For suppliers, the name stored on the order is replaced by the registry name
                    ' that GetAnagRead finds for the code in TO_CLIFAT.
                    If CICLO_ATT_PASS = "P" Then
                        Dim CF As AnagRead = GetAnagRead(Conv(RRSE.FieldValue("TO_CLIFAT"), VariantType.String))
                        RowX("TO_RAGSOC") = Conv(CF.DatiAnag.RagSoc, VariantType.String)
                    End If

                    RowX("TO_VALUTA") = Conv(RRSE.FieldValue("TO_VALUTA"), VariantType.String)
                    RowX("TO_IMPONVAL") = Conv(RRSE.FieldValue("TO_IMPONVAL"), VariantType.Double)
                    RowX("TO_IMPOSVAL") = Conv(RRSE.FieldValue("TO_IMPOSVAL"), VariantType.Double)
                    ' The grid total is taxable amount plus tax, rounded by Arrotonda, while the
                    ' returned sum uses only the taxable amount.
                    Dim TOTX As Double = Arrotonda(Conv(RRSE.FieldValue("TO_IMPONVAL"), VariantType.Double) + Conv(RRSE.FieldValue("TO_IMPOSVAL"), VariantType.Double))
                    RowX("TOTALE") = Conv(TOTX, VariantType.Double)

                    ListView1.table.Rows.Add(RowX)

                Loop
                Finally
                    RRSE.Close()
                End Try
                RRSE = Nothing
            End If

        Catch Generic As Exception
        End Try

        ' Exceptions are caught without a message, and the sum reached so far is returned.
        Return Risultato

    End Function

    ''' <summary>
    ''' Same structure as UCWPF_SLV_GetOfferte, but on FA_TFAT and summed row by row, so each
    ''' invoice can choose its own amount.
    ''' </summary>
    Public Function UCWPF_SLV_GetRicavoConsuntivo(ByVal Progetto As String, _
                                                                    ByVal Conto As String, _
                                                                    ByVal Cli As String, _
                                                                    ByVal DataIn As Date, _
                                                                    ByVal DataFin As Date, _
                                                                    Optional ByVal ListView1 As Object = Nothing) As Double

        Dim Risultato As Double = 0

        Try

            'FATTURE
            Dim QS_FA As String = "SELECT TF_IMPONLIRE as TOTRICAVOEURO, (TF_IMPONVAL * TA_CAMBIO)" & " as TOTRICAVO" & " FROM FA_TFAT"
            ' The inner join on TA_VALUTA again limits the total to invoices whose currency exists
            ' in TA_VALUTA.
            QS_FA = QS_FA & " INNER JOIN TA_VALUTA ON FA_TFAT.TF_VALUTA = TA_VALUTA.TA_COD"

            Dim QSWHR As String = ""

            QSWHR &= "WHERE 0 = 0 "

            If Progetto <> "" Then
                QSWHR &= "AND TF_PROGETTO = " & CSQL(Progetto, ConvSQL.Stringa, False)
            End If

            If Cli <> "" Then
                QSWHR &= "AND TF_CLIFAT = " & CSQL(Cli, ConvSQL.Stringa, False)
            End If


            ' Invoices are placed in the period by TF_DATAFAT_ES.
            QSWHR &= " AND TF_DATAFAT_ES BETWEEN " & CSQL(DataIn, ConvSQL.Data, False)
            QSWHR &= " AND " & CSQL(DataFin, ConvSQL.Data, False)


            'CICLO ATT
            Dim QS_Att_Off As String = QS_FA & " " & QSWHR

            'LOOP FATTURE
            Dim RR_Att_Off As DBReader = New DBReader(Nothing, Nothing, QS_Att_Off, False, Nothing, True)
            Do While RR_Att_Off.Read
                ' The choice is made per invoice. An invoice with TF_IMPONLIRE counts that amount,
                ' one without it counts TF_IMPONVAL * TA_CAMBIO. For example, invoices of 100
                ' (TF_IMPONLIRE 100) and 50 (TF_IMPONLIRE 0, rate 1) give 150.
                If Conv(RR_Att_Off.FieldValue("TOTRICAVOEURO"), VariantType.Double) <> 0 Then
                    Risultato += Conv(RR_Att_Off.FieldValue("TOTRICAVOEURO"), VariantType.Double)
                Else
                    Risultato += Conv(RR_Att_Off.FieldValue("TOTRICAVO"), VariantType.Double)
                End If
            Loop
            RR_Att_Off.Close()
            RR_Att_Off = Nothing


            '-----------------------------GRIGLIA--------------------------------
            If ListView1 IsNot Nothing Then
                ListView1.SetControl()
                ListView1.AddColumn("TF_TIPO_ES", 60, "Tipo", GetType(String))
                ListView1.AddColumn("TF_NUMERO_ES", 70, "Num.Documento", GetType(Long))
                ListView1.AddColumn("TF_DATAFAT_ES", 90, "Data", GetType(Date))
                ListView1.AddColumn("TF_CLIFAT", 70, "Cod.Cliente", GetType(String))
                ListView1.AddColumn("TF_RAGSOC", 100, "Cliente", GetType(String))
                ListView1.AddColumn("TF_VALUTA", 40, "Divisa", GetType(String))
                ListView1.AddColumn("TF_IMPONVAL", 110, "Imponibile", GetType(Double), , , , , "{0:n2}")
                ListView1.AddColumn("TF_IMPOSVAL", 110, "Imposta", GetType(Double), , , , , "{0:n2}")
                ListView1.AddColumn("TOTFAT", 110, "Totale", GetType(Double), , , , , "{0:n2}")

                Dim QSSE As String = "SELECT * FROM FA_TFAT " & QSWHR
                Dim RRSE As DBReader = New DBReader(Nothing, Nothing, QSSE, False, Nothing, True)
                Do While RRSE.Read

                    Dim RowX As DataRow = ListView1.table.NewRow
                    RowX("TF_TIPO_ES") = Conv(RRSE.FieldValue("TF_TIPO_ES"), VariantType.String)
                    RowX("TF_NUMERO_ES") = Conv(RRSE.FieldValue("TF_NUMERO_ES"), VariantType.Long)
                    RowX("TF_DATAFAT_ES") = Conv(RRSE.FieldValue("TF_DATAFAT_ES"), VariantType.Date)
                    RowX("TF_CLIFAT") = Conv(RRSE.FieldValue("TF_CLIFAT"), VariantType.String)
                    RowX("TF_RAGSOC") = Conv(RRSE.FieldValue("TF_RAGSOC"), VariantType.String)
                    RowX("TF_VALUTA") = Conv(RRSE.FieldValue("TF_VALUTA"), VariantType.String)
                    RowX("TF_IMPONVAL") = Conv(RRSE.FieldValue("TF_IMPONVAL"), VariantType.Double)
                    RowX("TF_IMPOSVAL") = Conv(RRSE.FieldValue("TF_IMPOSVAL"), VariantType.Double)
                    Dim TOTX As Double = Arrotonda(Conv(RRSE.FieldValue("TF_IMPONVAL"), VariantType.Double) + Conv(RRSE.FieldValue("TF_IMPOSVAL"), VariantType.Double))
                    RowX("TOTFAT") = Conv(TOTX, VariantType.Double)

                    ListView1.table.Rows.Add(RowX)
                Loop
                RRSE.Close()
                RRSE = Nothing
            End If


        Catch Generic As Exception
            ' Errors are shown through Messaggio, and the partial total is still returned.
            Messaggio(Generic.Message)
        End Try

        Return Risultato

    End Function

    ''' <summary>
    ''' Reads supplier invoices from FF_TFAT. The parameter named Cli holds a supplier code and is
    ''' compared with TF_FORN.
    ''' </summary>
    Public Function UCWPF_SLV_GetCostoConsuntivo(ByVal Progetto As String, _
                                                                    ByVal Conto As String, _
                                                                    ByVal Cli As String, _
                                                                    ByVal DataIn As Date, _
                                                                    ByVal DataFin As Date, _
                                                                    Optional ByVal ListView1 As Object = Nothing) As Double

        Dim Risultato As Double = 0

        Try

            Dim FF As String = "FF_TFAT"
            ' DBCreaJoin adds the currency table, needed for TA_CAMBIO, and the invoice-type
            ' table, needed for the TA_MOVCONT filter.
            FF = DBCreaJoin(FF, "TA_VALUTA", "FF_TFAT.TF_VALUTA = TA_VALUTA.TA_COD")
            FF = DBCreaJoin(FF, "TA_TIPOFATTURA", "FF_TFAT.TF_TIPO = TA_TIPOFATTURA.TA_COD")
            Dim QS_FF As String = "SELECT TF_IMPONLIRE as TOTCOSTOEURO, (TF_IMPONVAL * TA_CAMBIO)" & " as TOTCOSTO" & " FROM " & FF

            Dim QSWHR As String = ""

            QSWHR &= "WHERE 0 = 0 "

            ' Only invoices whose type has TA_MOVCONT set count toward the cost.
            QSWHR &= " AND TA_TIPOFATTURA.TA_MOVCONT = " & CSQL(True, ConvSQL.Booleano, False)

            If Progetto <> "" Then
                QSWHR &= " AND TF_PROGETTO = " & CSQL(Progetto, ConvSQL.Stringa, False)
            End If

            If Cli <> "" Then
                QSWHR &= " AND TF_FORN = " & CSQL(Cli, ConvSQL.Stringa, False)
            End If


            QSWHR &= " AND TF_DATAFAT_ES BETWEEN " & CSQL(DataIn, ConvSQL.Data, False)
            QSWHR &= " AND " & CSQL(DataFin, ConvSQL.Data, False)


            Dim QS_Att_Off As String = QS_FF & " " & QSWHR

            'LOOP DOCUMENTI COSTO
            Dim RR_Att_Off As DBReader = New DBReader(Nothing, Nothing, QS_Att_Off, False, Nothing, True)
            Do While RR_Att_Off.Read
                ' The same rule applies as for revenue: per invoice, a nonzero TF_IMPONLIRE wins
                ' over the converted TF_IMPONVAL * TA_CAMBIO.
                If Conv(RR_Att_Off.FieldValue("TOTCOSTOEURO"), VariantType.Double) <> 0 Then
                    Risultato += Conv(RR_Att_Off.FieldValue("TOTCOSTOEURO"), VariantType.Double)
                Else
                    Risultato += Conv(RR_Att_Off.FieldValue("TOTCOSTO"), VariantType.Double)
                End If
            Loop
            RR_Att_Off.Close()
            RR_Att_Off = Nothing

            '-----------------------------GRIGLIA--------------------------------

            Dim CheckMov As Boolean = True

            If ListView1 IsNot Nothing Then
                Dim RisultatoEuro As Double = 0
                ListView1.SetControl()
                ListView1.AddColumn("TF_TIPO", 30, "Tipo", GetType(String))
                ListView1.AddColumn("TF_TIPO_ES", 30, "Serie", GetType(String))
                ListView1.AddColumn("TF_NUMERO_ES", 70, "Num.Documento", GetType(Long))
                ListView1.AddColumn("TF_DATAFAT_ES", 90, "Data", GetType(Date))
                ListView1.AddColumn("TF_FORN", 50, "Cod.Fornitore", GetType(String))
                ListView1.AddColumn("TF_RAGSOC", 120, "Fornitore", GetType(String))
                ListView1.AddColumn("TF_NOTE", 120, "Note", GetType(String))
                ListView1.AddColumn("TF_VALUTA", 40, "Divisa", GetType(String))
                ListView1.AddColumn("TF_IMPONVAL", 90, "Imponibile", GetType(Double), , , , , "{0:n2}")
                ListView1.AddColumn("TF_IMPOSVAL", 90, "Imposta", GetType(Double), , , , , "{0:n2}")
                ListView1.AddColumn("TOTFAT", 90, "Totale", GetType(Double), , , , , "{0:n2}")

                Dim XX As String = "FF_TFAT"
                XX = DBCreaJoin(XX, "AN_ANAG", "FF_TFAT.TF_FORN = AN_ANAG.AN_COD")
                ' TA_TIPOFATTURA is joined again here because the shared WHERE clause refers to
                ' TA_TIPOFATTURA.TA_MOVCONT, and AN_ANAG supplies the supplier name.
                XX = DBCreaJoin(XX, "TA_TIPOFATTURA", "FF_TFAT.TF_TIPO = TA_TIPOFATTURA.TA_COD")

                Dim QSSE As String = "SELECT FF_TFAT.*, AN_ANAG.AN_RAGSOC FROM " & XX & " " & QSWHR
                Dim RRSE As DBReader = New DBReader(Nothing, Nothing, QSSE, False, Nothing, True)
                Do While RRSE.Read

                    Dim RowX As DataRow = ListView1.table.NewRow
                    RowX("TF_TIPO") = Conv(RRSE.FieldValue("TF_TIPO"), VariantType.String)
                    RowX("TF_TIPO_ES") = Conv(RRSE.FieldValue("TF_TIPO_ES"), VariantType.String)
                    RowX("TF_NUMERO_ES") = Conv(RRSE.FieldValue("TF_NUMERO_ES"), VariantType.Long)
                    RowX("TF_DATAFAT_ES") = Conv(RRSE.FieldValue("TF_DATAFAT_ES"), VariantType.Date)
                    RowX("TF_FORN") = Conv(RRSE.FieldValue("TF_FORN"), VariantType.String)
                    ' The name is read by its qualified name, AN_ANAG.AN_RAGSOC, as selected in
                    ' QSSE.
                    RowX("TF_RAGSOC") = Conv(RRSE.FieldValue("AN_ANAG.AN_RAGSOC"), VariantType.String)
                    RowX("TF_VALUTA") = Conv(RRSE.FieldValue("TF_VALUTA"), VariantType.String)
                    RowX("TF_NOTE") = Conv(RRSE.FieldValue("TF_NOTE"), VariantType.String)
                    RowX("TF_IMPONVAL") = Conv(RRSE.FieldValue("TF_IMPONVAL"), VariantType.Double)
                    RowX("TF_IMPOSVAL") = Conv(RRSE.FieldValue("TF_IMPOSVAL"), VariantType.Double)
                    Dim TOTX As Double = Arrotonda(Conv(RRSE.FieldValue("TF_IMPONVAL"), VariantType.Double) + Conv(RRSE.FieldValue("TF_IMPOSVAL"), VariantType.Double))
                    RowX("TOTFAT") = Conv(TOTX, VariantType.Double)
                    ListView1.table.Rows.Add(RowX)

                    If Conv(RRSE.FieldValue("TF_IMPONLIRE"), VariantType.Double) > 0 Then
                        RisultatoEuro += Conv(RRSE.FieldValue("TF_IMPONLIRE"), VariantType.Double)
                    Else
                        If Conv(RRSE.FieldValue("TF_VALUTA"), VariantType.String) = GetGBL_EURO Then
                            RisultatoEuro += Conv(RRSE.FieldValue("TF_IMPONVAL"), VariantType.Double)
                        Else
                            RisultatoEuro += ConvertiValutaEuro(Conv(RRSE.FieldValue("TF_IMPONVAL"), VariantType.Double), Conv(RRSE.FieldValue("TF_VALUTA"), VariantType.String))
                        End If
                    End If

                Loop
                RRSE.Close()
                RRSE = Nothing
                ' With a grid passed, the returned total is replaced by this per-row sum. Each
                ' invoice uses TF_IMPONLIRE when positive, the taxable amount itself when in euro,
                ' and ConvertiValutaEuro otherwise. Without a grid, the total from the first
                ' query is returned instead, so the two paths can give different totals.
                Risultato = RisultatoEuro

            End If

        Catch Generic As Exception
            Messaggio(Generic.Message)
        End Try

        Return Risultato

    End Function

    ''' <summary>
    ''' Sums the TL_MINCALC minutes of the project's time entries in the period and returns them as
    ''' hours. Only the project and the dates filter the entries.
    ''' </summary>
    Public Function UCWPF_SLV_GetCostoConsuntivo_Lavorazione(ByVal Progetto As String, _
                                                                    ByVal Conto As String, _
                                                                    ByVal Cli As String, _
                                                                    ByVal DataIn As Date, _
                                                                    ByVal DataFin As Date, _
                                                                    Optional ByVal ListView1 As Object = Nothing) As Double
        Dim Risultato As Double = 0

        Try
            Dim QS_FF As String = "SELECT sum(TL_MINCALC) as TOTCOSTO" & " FROM  "
            Dim CATL As String = "CA_TEMPILAV"
            QS_FF &= CATL

            Dim QSWHR As String = ""

            QSWHR &= "WHERE 0 = 0 "

            If Progetto <> "" Then
                QSWHR &= "AND TL_PROGETTO = " & CSQL(Progetto, ConvSQL.Stringa, False)
            End If

            QSWHR &= " AND TL_DATA BETWEEN " & CSQL(DataIn, ConvSQL.Data, False)
            QSWHR &= " AND " & CSQL(DataFin, ConvSQL.Data, False)


            Dim QS_Att_Off As String = QS_FF & " " & QSWHR

            'LOOP TEMPI DI LAVORAZIONE
            Dim RR_Att_Off As DBReader = New DBReader(Nothing, Nothing, QS_Att_Off, False, Nothing, True)
            Do While RR_Att_Off.Read()
                ' Minutes become hours by dividing by 60, so 150 minutes give 2.5.
                Risultato += Conv(RR_Att_Off.FieldValue("TOTCOSTO"), VariantType.Double) / 60
            Loop
            RR_Att_Off.Close()
            RR_Att_Off = Nothing

            '-----------------------------GRIGLIA--------------------------------
            If ListView1 IsNot Nothing Then
                ListView1.SetControl()
                ListView1.AddColumn("TL_DATA", 90, "Data", GetType(Date))
                ListView1.AddColumn("TL_CODDIP", 70, "Cod.", GetType(String))
                ListView1.AddColumn("COLLABORATORE", 200, "Collaboratore", GetType(String))
                ListView1.AddColumn("CDL", 100, "CDL", GetType(String))
                ListView1.AddColumn("TEMPOLAV_N", 60, "Ore", GetType(Double), , , , , "{0:n2}")
                ListView1.AddColumn("COSTO", 90, "Costo", GetType(Double), , , , , "{0:n2}")

                ' CA_ANAG supplies each entry's employee surname, first name and cost centre.
                Dim CA As String = CATL
                CA = DBCreaJoin(CA, "CA_ANAG", CATL & ".TL_CODDIP = CA_ANAG.AN_COD")

                Dim QSSE As String = "SELECT " & CATL & ".*, CA_ANAG.AN_COGNOME, CA_ANAG.AN_NOME, CA_ANAG.AN_DALRIVIK FROM " & CA & " " & QSWHR
                Dim RRSE As DBReader = New DBReader(Nothing, Nothing, QSSE, False, Nothing, True)
                Do While RRSE.Read
                    Dim RowX As DataRow = ListView1.table.NewRow
                    RowX("TL_DATA") = Conv(RRSE.FieldValue("TL_DATA"), VariantType.Date)
                    RowX("TL_CODDIP") = Conv(RRSE.FieldValue("TL_CODDIP"), VariantType.String)
                    RowX("COLLABORATORE") = Conv(RRSE.FieldValue("CA_ANAG.AN_COGNOME"), VariantType.String) + " " + Conv(RRSE.FieldValue("CA_ANAG.AN_NOME"), VariantType.String)

                    Dim DALRIVIK As String = Conv(RRSE.FieldValue("CA_ANAG.AN_DALRIVIK"), VariantType.String)

                    ' The cost centre comes from the employee record (CA_ANAG.AN_DALRIVIK), not from
                    ' the budget row.
                    Dim TCDC As LormeTo.DALRIVIK = GetDALRIVIK(DALRIVIK)
                    RowX("CDL") = Conv(TCDC.Descri, VariantType.String)

                    Dim Minuti As Long = Conv(RRSE.FieldValue("TL_MINCALC"), VariantType.Long)
                    ' Hours per entry are rounded to 0.01, so 50 minutes (0.8333 hours) show as
                    ' 0.83.
                    Dim OreLav As Double = Arrotonda(Conv(RRSE.FieldValue("TL_MINCALC"), VariantType.Integer) / 60, 0.01)
                    RowX("TEMPOLAV_N") = Conv(OreLav, VariantType.Double)

                    ' Cost multiplies the unrounded minutes by the cost centre's CostoMinuto and
                    ' then rounds to 0.01, so 90 minutes at 0.5 give 45.00. These costs appear
                    ' only in the grid, and the method still returns hours.
                    Dim ImpCosto As Double = Arrotonda(Conv(Minuti, VariantType.Double) * Conv(TCDC.CostoMinuto, VariantType.Double), 0.01)
                    RowX("COSTO") = Conv(ImpCosto, VariantType.Double)

                    ListView1.table.Rows.Add(RowX)
                Loop
                RRSE.Close()
                RRSE = Nothing
            End If

        Catch Generic As Exception
        End Try

        Return Risultato

    End Function
#End Region

#Region "Controllo di gestione"
    ''' <summary>
    ''' Recomputes the actual values of the open budget rows whose period meets DaData..AData (and
    ''' whose customer or supplier is CliFor, when given): revenue when Attivi, cost when Passivi,
    ''' hours always, each saved on its row. CodArt has no bearing on budget rows. Returns the rows
    ''' saved.
    ''' </summary>
    Public Function EstraiControlloGestione(ByVal Attivi As Boolean, ByVal Passivi As Boolean, ByVal DaData As Date, ByVal AData As Date, ByVal CliFor As String, ByVal CodArt As String, Optional ByVal ProgressBar1 As Object = Nothing) As Integer
        ' Keys are collected first, and the connection is closed before any Budget is built. Each
        ' budget's own reads and saves therefore run after this reader is finished.
        Dim Chiavi As New List(Of Budget_Chiave)
        Dim CN As Object = ApriConnection("")
        Try
            ' A row is taken when its period overlaps DaData..AData, that is, it ends on or after
            ' DaData and starts on or before AData. A budget running 1 Mar to 30 Jun is taken for
            ' the range 1 Jun to 31 Dec, but not for 1 Jul to 31 Dec.
            Dim QS As String = "SELECT BU_PROGETTO, BU_CONTO, BU_DESCRI, BU_DATASC FROM BU_BUDGET WHERE BU_CHIUSO = @p0 AND BU_DATASC >= @p1 AND BU_DATAIN <= @p2"
            If CliFor <> "" Then QS &= " AND (BU_CLI = @p3 OR BU_FORN = @p3)"
            Dim CMD As Object = ApriCommand(QS, CN)
            AddParametro(CMD, "@p0", False)
            AddParametro(CMD, "@p1", DaData.Date)
            AddParametro(CMD, "@p2", AData.Date)
            If CliFor <> "" Then AddParametro(CMD, "@p3", CliFor)
            Dim R As Object = CMD.ExecuteReader()
            While R.Read()
                Dim K As Budget_Chiave
                K.Progetto = Conv(R("BU_PROGETTO"), VariantType.String)
                K.Conto = Conv(R("BU_CONTO"), VariantType.String)
                K.Descri = Conv(R("BU_DESCRI"), VariantType.String)
                K.DataScad = Conv(R("BU_DATASC"), VariantType.Date)
                Chiavi.Add(K)
            End While
            R.Close()
        Finally
            ' Finally closes the connection even if the query or the read fails.
            ChiudiConnection(CN)
        End Try

        If ProgressBar1 IsNot Nothing Then
            ' The maximum is at least 1, so a run with no rows still gives the progress bar a
            ' positive range.
            ProgressBar1.Maximum = Math.Max(Chiavi.Count, 1)
            ProgressBar1.Value = 0
        End If
        Dim Salvati As Integer = 0
        For Each K As Budget_Chiave In Chiavi
            ' Building a Budget from the key reads its row, so Cli, Forn and DataIn are loaded
            ' before the Get methods use them.
            Dim B As New Budget(K)
            If Attivi Then B.Ricavo_Cons = B.GetRicavoConsuntivo()
            If Passivi Then B.Costo_Cons = B.GetCostoConsuntivo()
            B.OreLav_Cons = B.GetLavorazioniConsuntivo()
            ' Only a Salva(True) result of 0 counts as saved. Any other result is not counted and
            ' the loop carries on with the next key.
            If B.Salva(True) = 0 Then Salvati += 1
            If ProgressBar1 IsNot Nothing Then ProgressBar1.Value += 1
        Next
        Return Salvati
    End Function

    ''' <summary>
    ''' Fills ListView1 with the invoice rows of DaData..AData (customer invoices when Attivi,
    ''' supplier invoices when Passivi), filtered by CliFor and CodArt when given. CICLO is "Attivo"
    ''' or "Passivo"; RIFORD, RIFDDT and RIFFATT describe the order, delivery note and invoice
    ''' behind the row and end with the key of the document to open, in brackets. With VerifPagam
    ''' the column RESIDUO gives what is still to be paid on the invoice's schedule. Returns the rows.
    ''' </summary>
    Public Function EstraiControlloGestione2ListView_Wpf(ByVal ListView1 As Object, ByVal Attivi As Boolean, ByVal Passivi As Boolean, ByVal DaData As Date, ByVal AData As Date, ByVal CliFor As String, ByVal CodArt As String, ByVal VerifPagam As Boolean, Optional ByVal Finestra As Object = Nothing) As Integer
        ' The grid columns are defined before any reading. RESIDUO exists only with VerifPagam,
        ' and the row code writes it only in that case.
        ListView1.SetControl()
        ListView1.AddColumn("CICLO", 60, "Ciclo", GetType(String))
        ListView1.AddColumn("DATA", 90, "Data", GetType(Date))
        ListView1.AddColumn("CLIFOR", 60, "Cod.Cli/For", GetType(String))
        ListView1.AddColumn("RAGSOC", 150, "Cliente/Fornitore", GetType(String))
        ListView1.AddColumn("ART", 90, "Articolo", GetType(String))
        ListView1.AddColumn("DESCRART", 150, "Descrizione", GetType(String))
        ListView1.AddColumn("QTA", 70, "Quantità", GetType(Double), , , , , "{0:n2}")
        ListView1.AddColumn("IMPORTO", 90, "Importo", GetType(Double), , , , , "{0:n2}")
        ListView1.AddColumn("RIFORD", 120, "Ordine", GetType(String))
        ListView1.AddColumn("RIFDDT", 120, "Documento di Trasporto", GetType(String))
        ListView1.AddColumn("RIFFATT", 150, "Fattura", GetType(String))
        If VerifPagam Then ListView1.AddColumn("RESIDUO", 90, "Da Pagare", GetType(Double), , , , , "{0:n2}")

        Dim N As Integer = 0
        Dim CN As Object = ApriConnection("")
        Try
            For Each Ciclo As String In New String() {"Attivo", "Passivo"}
                If Ciclo = "Attivo" And Not Attivi Then Continue For
                If Ciclo = "Passivo" And Not Passivi Then Continue For
                ' T is FA or FF, which selects FA_TFAT/FA_DFAT or FF_TFAT/FF_DFAT. The counterpart
                ' and schedule columns switch with it.
                Dim T As String = If(Ciclo = "Attivo", "FA", "FF")
                Dim CampoCF As String = If(Ciclo = "Attivo", "TF_CLIFAT", "TF_FORN")
                Dim CampoSC As String = If(Ciclo = "Attivo", "SC_RIFFATT", "SC_RIFFATTFORN")
                ' Customer names come from the invoice header, while supplier names come from
                ' AN_ANAG through the LEFT JOIN, which keeps invoices that have no registry row.
                ' The delivery-note columns differ per cycle and are aliased TIPOBOL and NUMBOL so
                ' the reading code stays the same. RESIDUO sums SC_IMPORTO - SC_IMPPAGATO over the
                ' invoice's schedule rows.
                Dim QS As String = "SELECT T.TF_NUMERO, T.TF_TIPO_ES, T.TF_NUMERO_ES, T.TF_DATAFAT_ES, T." & CampoCF & " AS CLIFOR, " & If(Ciclo = "Attivo", "T.TF_RAGSOC", "A.AN_RAGSOC") & " AS RAGSOC, " &
                                   "D.DF_ART, D.DF_DESCRART, D.DF_QTA, D.DF_IMPORTORIGA, D.DF_NUMORD, " &
                                   If(Ciclo = "Attivo", "D.DF_TIPOBOL AS TIPOBOL, D.DF_NUMBOL AS NUMBOL", "D.DF_TIPOBOL_ES AS TIPOBOL, D.DF_NUMBOL_ES AS NUMBOL") &
                                   If(VerifPagam, ", (SELECT SUM(SC_IMPORTO - SC_IMPPAGATO) FROM SC_SCADENZIARIO WHERE " & CampoSC & " = T.TF_NUMERO) AS RESIDUO", "") &
                                   " FROM (" & T & "_TFAT T INNER JOIN " & T & "_DFAT D ON T.TF_NUMERO = D.DF_NUMERO) LEFT JOIN AN_ANAG A ON T." & CampoCF & " = A.AN_COD" &
                                   " WHERE T.TF_DATAFAT_ES >= @p0 AND T.TF_DATAFAT_ES < @p1"
                ' Conditions are appended only for non-empty filters, and their parameters are
                ' added below under the same conditions.
                If CliFor <> "" Then QS &= " AND T." & CampoCF & " = @p2"
                If CodArt <> "" Then QS &= " AND D.DF_ART = @p3"
                ' Rows are ordered by date, invoice and line number, so the lines of one invoice
                ' stay together and in sequence.
                QS &= " ORDER BY T.TF_DATAFAT_ES, T.TF_NUMERO, D.DF_PROGR"
                Dim CMD As Object = ApriCommand(QS, CN)
                ' Parameters are added in the same order as they appear in the SQL text.
                AddParametro(CMD, "@p0", DaData.Date)
                ' The upper bound is the day after AData, compared with <, so all of AData counts
                ' whatever its time part. For example, AData 31 Dec gives < 1 Jan.
                AddParametro(CMD, "@p1", AData.Date.AddDays(1))
                If CliFor <> "" Then AddParametro(CMD, "@p2", CliFor)
                If CodArt <> "" Then AddParametro(CMD, "@p3", CodArt)
                Dim R As Object = CMD.ExecuteReader()
                While R.Read()
                    Dim RowX As DataRow = ListView1.table.NewRow
                    Dim DataFat As Date = Conv(R("TF_DATAFAT_ES"), VariantType.Date)
                    Dim Fatt As Long = Conv(R("TF_NUMERO"), VariantType.Long)
                    Dim NumOrd As Long = Conv(R("DF_NUMORD"), VariantType.Long)
                    Dim NumBol As Long = Conv(R("NUMBOL"), VariantType.Long)
                    RowX("CICLO") = Ciclo
                    RowX("DATA") = DataFat
                    RowX("CLIFOR") = Conv(R("CLIFOR"), VariantType.String)
                    RowX("RAGSOC") = Conv(R("RAGSOC"), VariantType.String)
                    RowX("ART") = Conv(R("DF_ART"), VariantType.String)
                    RowX("DESCRART") = Conv(R("DF_DESCRART"), VariantType.String)
                    RowX("QTA") = Conv(R("DF_QTA"), VariantType.Double)
                    RowX("IMPORTO") = Conv(R("DF_IMPORTORIGA"), VariantType.Double)
                    ' A zero order number means there is no linked order, so the cell stays empty
                    ' instead of showing a reference.
                    RowX("RIFORD") = If(NumOrd > 0, "Ordine (" & NumOrd & ")", "")
                    ' A customer delivery note opens by its own number; a supplier's is kept in its invoice.
                    RowX("RIFDDT") = If(NumBol > 0, "DDT " & Conv(R("TIPOBOL"), VariantType.String) & "/" & NumBol & " (" & If(Ciclo = "Attivo", NumBol, Fatt) & ")", "")
                    RowX("RIFFATT") = "Fatt. " & Conv(R("TF_TIPO_ES"), VariantType.String) & "/" & Conv(R("TF_NUMERO_ES"), VariantType.Long) & " del " & Format(DataFat, "dd/MM/yyyy") & " (" & Fatt & ")"
                    ' The amount still to pay is rounded to 0.01.
                    If VerifPagam Then RowX("RESIDUO") = Arrotonda(Conv(R("RESIDUO"), VariantType.Double), 0.01)
                    ListView1.table.Rows.Add(RowX)
                    N += 1
                End While
                R.Close()
            Next
        Finally
            ' The connection opened once serves both cycles and is closed here even on error. Each
            ' reader is closed before the next cycle's command runs.
            ChiudiConnection(CN)
        End Try
        Return N
    End Function

    ''' <summary>
    ''' Creates the parameter through the late-bound command itself, so the caller does not depend
    ''' on a specific provider type.
    ''' </summary>
    Private Sub AddParametro(ByVal CMD As Object, ByVal Nome As String, ByVal Valore As Object)
        Dim P As Object = CMD.CreateParameter()
        P.ParameterName = Nome
        P.Value = Valore
        CMD.Parameters.Add(P)
    End Sub
#End Region

End Class
