' Maps two database tables to objects built on DBClass. Quotazioni holds a raw-material quotation
' keyed by material code and date. RateiRisconti holds an accrual or deferral record with
' supplier, purchase invoice, account, amount and a competence date range. In both classes the
' constructor sets Table and reads the row when given a code, TrattaListaChiavi and
' TrattaListaCampi bind members to columns, and Salva runs Salva_Start then Salva_Stop and returns
' the error code left in DBCLASS_ULTERR. RateiRisconti also splits its amount by year through
' CalcolaImportoCompetenza, shows the yearly share in a ListView and posts year-end closing and
' reopening accounting entries.
Imports System.Windows.Forms
Imports ClsB_Base
''' <summary>
''' Row of TA_MATERIEPRIME_QUOTAZIONI, identified by the material code together with the quotation
''' date.
''' </summary>
Public Class Quotazioni : Inherits DBClass

    Private _Codice As String = ""
    Private _Data As DateTime = #1/1/2000#
    Public Quotazione As Double


    ''' <summary>
    ''' The row is read only when a non-empty code is passed, so New() with no arguments gives a
    ''' blank object ready for insertion.
    ''' </summary>
    Sub New(Optional ByVal CodInput As String = "", Optional ByVal DataInput As DateTime = #1/1/2000#)
        SetPropertiesDefault()
        _Codice = CodInput
        _Data = DataInput
        Table = "TA_MATERIEPRIME_QUOTAZIONI"
        DescrizioneOggettoDBClass = "Quotazione Codice " & _Codice
        If _Codice <> "" Then
            ReadTable()
        End If
    End Sub

    ''' <summary>
    ''' The material code is bound to column TA_DESCRI, so the primary key is the pair TA_DESCRI
    ''' plus TA_DATA, and one material can have a different quotation for each date.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_DESCRI", _Codice, "", 18, "Codice Materia Prima" & vbCrLf & "Codice Articolo della materia prima")
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_DATA", _Data, Now.Date, 10, "Data Quotaz." & vbCrLf & "Data di validità della quotazione")
    End Sub
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "TA_QUOTAZIONE", Quotazione, 0, 32000, "Valore o Quotaz." & vbCrLf & "Valore o quotazione giornaliera della materia prima")
    End Sub
    ''' <summary>
    ''' ValidateOnError is reset first so only errors raised in this call lead to NoValidate; a
    ''' missing code or a zero value both fail, and otherwise the function falls through returning
    ''' 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If _Codice = "" Then ErroreValidazione("Codice Materia Prima mancante")
        If Quotazione = 0 Then ErroreValidazione("Valore mancante")
        If ValidateOnError = True Then Return ErrInt.NoValidate
    End Function
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
    End Function
    ''' <summary>
    ''' No related tables are joined, so the FROM clause is just the table name.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim RIT As String = Table
        RIT = "FROM " & RIT
        Return RIT
    End Function
    Protected Overrides Function SalvaTutto() As Integer
        Return Salva()
    End Function
    ''' <summary>
    ''' A non-empty CodInput replaces the key before saving starts, and the result of Salva_Stop is
    ''' kept in DBCLASS_ULTERR as well as returned.
    ''' </summary>
    Overloads Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, _
                             Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Salva_Start(NoVerify, DBM, LabelValidate)
        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)
        Return DBCLASS_ULTERR
    End Function

    ''' <summary>
    ''' CodInput is applied after Elimina_Start and before Elimina_Stop, so the key in effect when
    ''' Elimina_Stop runs is the one passed here.
    ''' </summary>
    Overloads Function Elimina(Optional ByVal CodInput As String = "", Optional ByVal LabelValidate As Object = Nothing) As Integer
        Elimina_Start(LabelValidate)
        If CodInput <> "" Then _Codice = CodInput
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

#Region "Funct.Pers."

    ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property

    ''' <summary>
    ''' Returns the quotation valid on DataInput: the latest row for the code whose date is on or
    ''' before DataInput, or 0 when no such row exists.
    ''' </summary>
    Function CalcolaQuotazione(ByVal CodInput As String, ByVal DataInput As DateTime) As Double
        Dim RIT As Double = 0
        Dim Q As String
        Q = "SELECT * FROM " & Table
        Q = Q & " WHERE TA_DESCRI = " & CSQL(CodInput, ConvSQL.SQLCodice)
        Q = Q & " AND TA_DATA <= " & CSQL(DataInput, ConvSQL.SQLData)
        ' Sorting by date descending puts the most recent eligible quotation first, so only the
        ' first row read is used; for example, with rows dated the 1st and the 10th and DataInput
        ' on the 15th, the 10th wins.
        Q = Q & " ORDER BY TA_DATA DESC "
        Dim MyRis As New DBReader(, , Q)
        If MyRis.Read = True Then
            RIT = Conv(MyRis.FieldValue("TA_QUOTAZIONE"), VariantType.Double)
        End If
        MyRis.Close() : MyRis = Nothing
        Return RIT
    End Function

#End Region


End Class
''' <summary>
''' Row of MC_RATEI_RISCONTI keyed by a five-character code. PagAntPost and CostoRicavo act as flags
''' where 1 selects "Rateo" and the revenue side when posting entries.
''' </summary>
Public Class RateiRisconti : Inherits DBClass
#Region "Primary Key"
    Private _Codice As String
#End Region

#Region "Fields"
    Public Descrizione As String
    Public PagAntPost As Integer
    Public CostoRicavo As Integer
    Public CliFor As String
    Public CliFor_Desc As String
    Public Fatt_Acq As GEA_Numero_Esterno
    Public Conto As String
    Public Conto_Desc As String
    Public Importo As Double
    Public DataComp_In As DateTime
    Public DataComp_Fin As DateTime
    Public Note As String
    Public RIFMOVCONT_ACQ As String
#End Region

    ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property
    Overloads Function Elimina(ByVal CodInput As String, Optional ByVal NOT_USED As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        Elimina_Start(LabelValidate)
        _Codice = CodInput
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function
    ''' <summary>
    ''' As in Quotazioni, the row is read only for a non-empty code.
    ''' </summary>
    Sub New(Optional ByVal CodInput As String = "")
        SetPropertiesDefault()
        Table = "MC_RATEI_RISCONTI"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Rateo/Risconto Codice " & _Codice
        If _Codice <> "" Then
            ReadTable()
        End If
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "MC_COD", _Codice, "", 5, "Codice")
    End Sub
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "MC_DESCRI", Descrizione, "", 40, "Descrizione")
        TrattaCampi(TIPO, ListFields, "MC_PAG_ANT_POST", PagAntPost, 0, 10, "Pag.Ant./Post.")
        TrattaCampi(TIPO, ListFields, "MC_COSTO_RICAVO", CostoRicavo, 0, 10, "Costo/Ricavo")
        TrattaCampi(TIPO, ListFields, "MC_CLIFOR", CliFor, "", 5, "Cod.Fornitore")
        ' AN_RAGSOC and PC_DESCR come from AN_ANAG and PC_PIANOCONTI, which ComponiFromJoin links
        ' through MC_CLIFOR and MC_CONTO.
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", CliFor_Desc, "", 25, "Fornitore", "AN_ANAG", , True)
        TrattaCampi(TIPO, ListFields, "MC_TIPODOC", Fatt_Acq.Serie, "", 1, "Serie Fatt.Acq.")
        TrattaCampi(TIPO, ListFields, "MC_NUMDOC", Fatt_Acq.Numero, 0, 10, "Numero Fatt.Acq.")
        TrattaCampi(TIPO, ListFields, "MC_TIPOEXT", Fatt_Acq.Ext, "", 50, "Estensione Fatt.Acq.")
        TrattaCampi(TIPO, ListFields, "MC_DATADOC", Fatt_Acq.Data, Now, 10, "Data Fatt.Acq.")
        TrattaCampi(TIPO, ListFields, "MC_CONTO", Conto, "", 9, "Conto")
        TrattaCampi(TIPO, ListFields, "PC_DESCR", Conto_Desc, "", 25, "Descrizione Conto", "PC_PIANOCONTI", , True)
        TrattaCampi(TIPO, ListFields, "MC_IMPORTO", Importo, 0, 10, "Importo Acquisto")
        TrattaCampi(TIPO, ListFields, "MC_DATACOMP_INIZ", DataComp_In, Now, 10, "Da Data Comp.")
        TrattaCampi(TIPO, ListFields, "MC_DATACOMP_FIN", DataComp_Fin, Now, 10, "A Data Comp.")
        TrattaCampi(TIPO, ListFields, "MC_NOTE", Note, "", 32000, "Note")
        TrattaCampi(TIPO, ListFields, "MC_RIFMOVCONT_ACQ", RIFMOVCONT_ACQ, 0, 32000, "")
    End Sub

    ''' <summary>
    ''' A record needs an account and a non-zero amount, and returns 0 when both are present.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If Conto = "" Then ErroreValidazione("Conto mancante")
        If Importo = 0 Then ErroreValidazione("Inserire l'importo")
        If ValidateOnError = True Then Return ErrInt.NoValidate
    End Function
    ''' <summary>
    ''' Takes the next value of the "AF" counter in TA_PRGEST and stores it as this record's key.
    ''' </summary>
    Function AssegnaProgr() As String
        _Codice = LeggiScriviTabellaProgressivi("TA_PRGEST", "AF")
        Return _Codice
    End Function
    ''' <summary>
    ''' An empty key or the "*INS*" marker means a new record, which gets a progressive code here;
    ''' if none can be obtained the save is reported as DbCommandFailed.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If _Codice = "" Or _Codice = "*INS*" Then
            _Codice = AssegnaProgr()
        End If
        If _Codice = "" Then
            Return ErrInt.DbCommandFailed
        End If
    End Function

    ''' <summary>
    ''' ritorna codice errore
    ''' </summary>
    ''' <returns>dbclass_ulterr</returns>
    Overloads Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, _
                             Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Salva_Start(NoVerify, DBM, LabelValidate)
        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)

        If DBCLASS_ULTERR = 0 Then
            If RIFMOVCONT_ACQ <> 0 Then

            End If
        End If

        Return DBCLASS_ULTERR
    End Function
#Region "Funct.Pers."
    ''' <summary>
    ''' Builds one text line per calendar year of the competence range, in the form date;;amount.
    ''' Non-final years show their start date and the final year shows the competence end date.
    ''' </summary>
    Public Function CONT02DT_TestoRipartizione() As String
        Dim Testo As String = ""
        Dim Imp As Double = 0
        Dim AnnoInCorso As Long = 0

        ' A range inside a single year gives exactly one line, and an end year before the start
        ' year gives an empty string.
        For AnnoInCorso = DataComp_In.Year To DataComp_Fin.Year

            Dim DataCompInit As Date
            If AnnoInCorso = DataComp_In.Year Then
                DataCompInit = Conv(DataComp_In, VariantType.Date)
            Else
                DataCompInit = Conv("01/01/" & AnnoInCorso, VariantType.Date)
            End If
            Dim DataCompFine As Date

            If AnnoInCorso = DataComp_Fin.Year Then
                DataCompFine = Conv(DataComp_Fin, VariantType.Date)
            Else
                DataCompFine = Conv("31/12/" & AnnoInCorso, VariantType.Date)
            End If

            ' Each year's share is computed from the whole range and amount, with only the target
            ' year changing.
            Dim ImpAnnoCorrente As Double = CalcolaImportoCompetenza(Conv(Importo, VariantType.Double), Conv(DataComp_In, VariantType.Date), Conv(DataComp_Fin, VariantType.Date), Conv(DataCompFine.Year, VariantType.Long))

            ' The last year takes whatever is left of Importo after the earlier years, so the
            ' lines always add up to Importo. For example, with Importo 1000 over two years and a
            ' first-year share of 333.33, the last line gets 666.67.
            If AnnoInCorso = DataComp_Fin.Year Then
                ImpAnnoCorrente = Importo - Imp
            Else
                Imp = Imp + ImpAnnoCorrente
            End If

            ' DataCompInit is used only for the label of non-final years, and the middle column is
            ' always left empty.
            If AnnoInCorso = DataComp_Fin.Year Then
                Testo = Testo + Conv(DataCompFine, VariantType.String)
            Else
                Testo = Testo + Conv(DataCompInit, VariantType.String)
            End If

            Testo = Testo & ";"
            Testo = Testo + Conv("", VariantType.String)
            Testo = Testo & ";"
            Testo = Testo + Conv(ImpAnnoCorrente, VariantType.String)
            Testo = Testo + vbCrLf
        Next

        Return Testo
    End Function
    Overrides Function ComponiFromJoin() As String
        Dim RIT As String = Table
        RIT = ComponiFromJoin_TestLinkTable_Master(RIT, "AN_ANAG", Table & ".MC_CLIFOR = AN_ANAG.AN_COD")
        RIT = ComponiFromJoin_TestLinkTable_Master(RIT, "PC_PIANOCONTI", Table & ".MC_CONTO = PC_PIANOCONTI.PC_COD")
        RIT = "FROM " & RIT
        Return RIT
    End Function
    ''' <summary>
    ''' Each item's Text must be a RateiRisconti code, because every row loads its own record from
    ''' the database to fill the new "Val.Annuale" column.
    ''' </summary>
    Sub ListView_AggiungiColonne(ByVal ListView1 As ListView, ByVal DataChiusura As DateTime)
        Try
            ListView1.Columns.Add("Val.Annuale", 80, HorizontalAlignment.Right)
            Dim Item As ListViewItem
            For Each Item In ListView1.Items
                Dim Cod As String = ""
                Cod = Item.Text
                Dim R As New RateiRisconti(Cod)
                Item.SubItems.Add(String.Format(GetGBL_FORMAT_DOUBLE_S, R.ImportoAnno(DataChiusura)))
            Next
            Dim myLog As New Log("Caricata ListView Ratei/Risconti. Oggetto " & Me.GetType.ToString, Log.LogType.Usage)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Share of Importo that falls in the year of DataChiusura.
    ''' </summary>
    Public Function ImportoAnno(ByVal DataChiusura As Date) As Double
        Return CalcolaImportoCompetenza(Conv(Importo, VariantType.Double), Conv(DataComp_In, VariantType.Date), Conv(DataComp_Fin, VariantType.Date), Conv(DataChiusura.Year, VariantType.Long))
    End Function
    ''' <summary>
    ''' Posts a pair of entries for the part of Importo not belonging to the closing year: one entry
    ''' on the closing date and a reversing one on the next day with debit and credit swapped.
    ''' </summary>
    Overloads Sub InsertMovContChiusuraAnno(ByVal DataChiusura As Date)
        Dim ImpAnnoCorrente As Double = CalcolaImportoCompetenza(Conv(Importo, VariantType.Double), Conv(DataComp_In, VariantType.Date), Conv(DataComp_Fin, VariantType.Date), Conv(DataChiusura.Year, VariantType.Long))
        ' The remainder is rounded to GBL_ARROTONDAMENTO_EURO, and nothing is posted unless it is
        ' positive. For example, with Importo 1000 and 400 of competence in the year, 600 is
        ' posted on both dates.
        Dim ImpDiff As Double = Arrotonda(Importo - ImpAnnoCorrente, GBL_ARROTONDAMENTO_EURO)
        If ImpDiff > 0 Then
            Dim CaArea As String = GBL_CAUSCONT_RATEI_PASSIVI
            ' CostoRicavo = 1 selects the active causal, while any other value keeps the passive
            ' one.
            If CostoRicavo = 1 Then
                CaArea = GBL_CAUSCONT_RATEI_ATTIVI
            End If
            Dim DCRai As String = "Risconto"
            If PagAntPost = 1 Then
                DCRai = "Rateo"
            End If

            ' Conto stays on the credit side when CostoRicavo = 1, with a passive rateo or
            ' risconto account as debit counterpart. Otherwise Conto stays on the debit side, with
            ' an active rateo or risconto account on the credit side; PagAntPost picks rateo
            ' versus risconto.
            Dim ContoErogaz_o_Incasso As String = Conto
            Dim ContoFinanz As String = Conto
            If CostoRicavo = 1 Then
                If PagAntPost = 1 Then
                    ContoFinanz = GBL_CONTORATEI_PASSIVI
                Else
                    ContoFinanz = GBL_CONTORISCONTI_PASSIVI
                End If
            Else
                If PagAntPost = 1 Then
                    ContoErogaz_o_Incasso = GBL_CONTORATEI_ATTIVI
                Else
                    ContoErogaz_o_Incasso = GBL_CONTORISCONTI_ATTIVI
                End If
            End If

            Dim Riga As New MovimentiContabilita_Riga
            ' Each entry draws its own number from the "MC" counter, so two progressives are
            ' consumed per call.
            Dim Progr As Integer = LeggiScriviTabellaProgressivi("TA_PRGEST", "MC")
            Dim M As New MovimentoContabilita(Progr, True, Nothing, Me)
            '------------------RIGHE-------------------
            M.Causale = CaArea
            M.Descri = DCRai & " " & Descrizione
            M.DataComp = DataChiusura
            M.DataReg = DataChiusura
            ClearCollection(M.MovimentiContabilita_Righe)
            Riga.SetDefault()
            Riga.CodPC = ContoErogaz_o_Incasso
            Riga.ImpDare = ImpDiff
            M.MovimentiContabilita_Righe.Add(Riga)
            Riga.SetDefault()
            Riga.CodPC = ContoFinanz
            Riga.ImpAvere = ImpDiff
            M.MovimentiContabilita_Righe.Add(Riga)
            M.Salva(True, Nothing, Nothing, 0, True)

            Progr = LeggiScriviTabellaProgressivi("TA_PRGEST", "MC")
            M = New MovimentoContabilita(Progr, True, Nothing, Me)
            '------------------RIGHE-------------------
            M.Causale = CaArea
            M.Descri = DCRai & " " & Descrizione
            ' The reversing entry is dated the day after closing so that the amount returns to
            ' Conto in the following period.
            M.DataComp = DataChiusura.AddDays(1)
            M.DataReg = DataChiusura.AddDays(1)
            ClearCollection(M.MovimentiContabilita_Righe)
            Riga.SetDefault()
            Riga.CodPC = ContoFinanz
            Riga.ImpDare = ImpDiff
            M.MovimentiContabilita_Righe.Add(Riga)
            Riga.SetDefault()
            Riga.CodPC = ContoErogaz_o_Incasso
            Riga.ImpAvere = ImpDiff
            M.MovimentiContabilita_Righe.Add(Riga)
            M.Salva(True, Nothing, Nothing, 0, True)
        End If
    End Sub

#End Region
End Class
