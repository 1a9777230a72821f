' Manages one fixed asset stored in CE_CESPITI, along with two detail lists: depreciation rows in
' CE_AMMORTAM and value changes in CE_VARIAZ. It sits on the DBClass read/save machinery, which
' calls back into the Tratta* and Salva_* overrides to map columns and validate. The amounts come
' from the loaded collections: CalcolaValoreCespite nets the purchase, sale, changes and past
' depreciation, and CalcolaAmmortamento turns the category percentages into one year's ordinary
' and accelerated amounts. Salva refreshes the category data and the stored totals before writing,
' then sets the fully-depreciated flag with its own UPDATE. The batch routines build one Cespite
' per asset, with details loaded, to run the yearly depreciation, create the accounting entries
' and print the asset register.
Imports ClsB_Base

Public Class Cespite
    Inherits DBClass


    ''' <summary>
    ''' Read-only from outside. _Codice is changed by the constructor, AssegnaProgr,
    ''' Salva_SettaProprietaClasse, Elimina, Salva and the Load/Save/Delete detail helpers whenever
    ''' they receive a non-empty code.
    ''' </summary>
    Public ReadOnly Property Codice As String
        Get
            Return _Codice
        End Get
    End Property
    Private _Codice As String
    Public Descrizione As String 'Descrizione

    ''' <summary>
    ''' Drives CalcolaAmmortamento: in this year the rates are halved, and from this year plus 3 the
    ''' accelerated rate drops to zero. EseguiAmmortamentoAnnuale only picks assets whose AnnoIns is
    ''' not later than the depreciation year.
    ''' </summary>
    Public AnnoIns As Integer 'Anno Di Inserimento dell'ammortamento

    Public Fornitore As String
    ''' <summary>
    ''' Read through the AN_ANAG join that ComponiFromJoin builds on CE_FORN; it is declared with
    ''' its table in TrattaListaCampi.
    ''' </summary>
    Public Fornitore_Desc As String

    Public Descri_Acq As String
    Public Descri_Ven As String
    ''' <summary>
    ''' Serie, Numero and Data of each invoice map to the CE_TIPODOC/CE_NUMDOC/CE_DATADOC columns.
    ''' Fatt_Ven.Data is also the disposal date used by InsertNewAmmortamento and StampaRegistro.
    ''' </summary>
    Public Fatt_Acq As GEA_Numero_Esterno
    Public Fatt_Ven As GEA_Numero_Esterno

    Public Importo_Acq As Double
    ''' <summary>
    ''' Subtracted from the asset value in CalcolaValoreCespite. Any positive amount makes
    ''' BeneDismesso true.
    ''' </summary>
    Public Importo_Ven As Double

    ''' <summary>
    ''' Intangible assets keep the full ordinary rate in their first year; other assets get half of
    ''' it.
    ''' </summary>
    Public BeneImmateriale As Boolean
    Public ContoCesp As String
    Public CespRif As String

    Public Categoria As String
    ''' <summary>
    ''' Copies of the category record, refreshed by LeggiCategoria. The percentages are yearly
    ''' rates. CreaScrittureDiAmmortamento debits the Conto accounts and credits the Fondo accounts.
    ''' </summary>
    Public Categoria_Desc As String = ""
    Public Categoria_PercAO As Single = 0
    Public Categoria_PercAA As Single = 0
    Public Categoria_ContoAO As String = ""
    Public Categoria_ContoAA As String = ""
    Public Categoria_FondoAO As String = ""
    Public Categoria_FondoAA As String = ""

    Public Note As String
    Public RIFMOVCONT_ACQ As String
    Public RIFMOVCONT_VEN As String
    ''' <summary>
    ''' Recomputed at the end of every Salva. EseguiAmmortamentoAnnuale and
    ''' StampaSimulataInfrannuale select only assets where it is false.
    ''' </summary>
    Public Ammortizzato As Boolean

    ''' <summary>
    ''' Snapshots written by Salva. The calculations in this class do not read them back; they
    ''' always recompute from Importo_Acq, Importo_Ven and the two detail collections.
    ''' </summary>
    Public ValoreDaAmmortizzare As Double
    Public ValoreAncoraDaAmmortizzare As Double

    ''' <summary>
    ''' Besides naming the table, this string is compared with CurrentTableDatails to tell which
    ''' detail list the base class is handling.
    ''' </summary>
    Public Table_Details_Ammortamenti As String = "CE_AMMORTAM"
    ''' <summary>
    ''' Filled in CE_PROGR order by LoadAmmortamenti. InsertNewAmmortamento and SaveAmmortamenti
    ''' replace the whole collection with a rebuilt one instead of editing items in place.
    ''' </summary>
    Public Ammortamentis As New Collection
    Public Ammortamenti_Current As Cespite_Ammortamento

    Public Table_Details_Variazioni As String = "CE_VARIAZ"
    Public Variazionis As New Collection
    Public Variazioni_Current As Cespite_Variazione

    ''' <summary>
    ''' Bound by Load_Details_ListView. While it is Nothing, RefreshListView_Ammortamenti does
    ''' nothing, so a Cespite with no view never touches the grid code.
    ''' </summary>
    Private Anag_Ammortamenti_LV As Object = Nothing
    Public Anag_Ammortamenti_LV_SoloCampi() As String = Nothing

    Private Anag_Variazioni_LV As Object = Nothing
    Public Anag_Variazioni_LV_SoloCampi() As String = Nothing

    ''' <summary>
    ''' Sets Table before ReadTable so the base reads CE_CESPITI. It reads a record only for a
    ''' non-empty code. Details are loaded only when LoadDetails is True, and views are bound only
    ''' when at least one of them is given.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub New(Optional ByVal CodInput As String = "",
                   Optional ByVal LoadDetails As Boolean = False,
                   Optional NOTUSED_1 As Boolean = False,
                   Optional ByVal NOTUSED_2 As Object = Nothing,
                   Optional ByVal NOTUSED_3 As Object = Nothing,
                   Optional ByVal ListViewWpf_Anag_Ammortamenti As ClsB_BaseUC.UCWPF_SuperListView = Nothing,
                   Optional ByVal ListViewWpf_Anag_Variazioni As Object = Nothing)
        ' Base defaults come first so the window settings and table name below override them.
        MyBase.SetPropertiesDefault()
        ' With the global GBL_TABE00_GESTWND set, the management grid shows only code and
        ' description, ordered by code.
        If GBL_TABE00_GESTWND = True Then
            WindowGestione_DLL = "SelnoMex.DLL"
            WindowGestione_Nome = "CESP01"
            WindowGestione_SoloCampiInGriglia = New String() {"CE_COD", "CE_DESCRI"}
            WindowGestione_OrderByGriglia = "CE_COD"
        End If

        Me.Table = "CE_CESPITI"

        Me._Codice = CodInput
        Me.DescrizioneOggettoDBClass = "Cespite Codice " + Me._Codice
        ' ReadTable is skipped for an empty code, so a new asset is not read. LeggiCategoria still
        ' runs, and it runs after ReadTable so the Categoria_* fields reflect the stored category.
        ' This replaces the TA_DESCRI value read through the join.
        If Me._Codice <> "" Then Me.ReadTable()
        LeggiCategoria()

        ' The batch routines pass True here because every calculation walks Ammortamentis and
        ' Variazionis; without details those are empty and all depreciation sums are zero.
        If LoadDetails = True Then
            Me.LoadAmmortamenti()
            Me.LoadVariazioni()
            If ListViewWpf_Anag_Ammortamenti IsNot Nothing Or ListViewWpf_Anag_Variazioni IsNot Nothing Then Load_Details_ListView(ListViewWpf_Anag_Ammortamenti, ListViewWpf_Anag_Variazioni)
        End If
    End Sub
    ''' <summary>
    ''' For an object built without details: both lists are reloaded from the database first. Each
    ''' view is then bound only if it is not Nothing.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub Load_Details(Optional ByVal ListViewWpf_Anag_Ammortamenti As ClsB_BaseUC.UCWPF_SuperListView = Nothing,
                            Optional ByVal ListViewWpf_Anag_Variazioni As Object = Nothing)
        Me.LoadAmmortamenti()
        Me.LoadVariazioni()
        Load_Details_ListView(ListViewWpf_Anag_Ammortamenti, ListViewWpf_Anag_Variazioni)
    End Sub
    ''' <summary>Shows the loaded rows in the list views given (apart, so that loading without a view needs no WPF type).</summary>
    Private Sub Load_Details_ListView(ByVal ListViewWpf_Anag_Ammortamenti As ClsB_BaseUC.UCWPF_SuperListView, ByVal ListViewWpf_Anag_Variazioni As Object)
        If ListViewWpf_Anag_Ammortamenti Is Nothing = False Then
            Me.Anag_Ammortamenti_LV = ListViewWpf_Anag_Ammortamenti
            Me.RefreshListView_Ammortamenti(False, False)
        End If
        If ListViewWpf_Anag_Variazioni Is Nothing = False Then
            Me.Anag_Variazioni_LV = ListViewWpf_Anag_Variazioni
            Me.RefreshListView_Variazioni(False, False)
        End If
    End Sub
    ''' <summary>
    ''' With TuttiICampi True the column list is cleared, so the base loader gets Nothing instead of
    ''' a column list. Otherwise six fixed columns are shown. ReloadDataSetOnly is passed straight
    ''' to the base loader.
    ''' </summary>
    Public Sub RefreshListView_Ammortamenti(Optional ByVal ReloadDataSetOnly As Boolean = True,
                                            Optional ByVal TuttiICampi As Boolean = False)
        Dim stringacampi As String = "*"
        If Me.Anag_Ammortamenti_LV Is Nothing = False Then

            If TuttiICampi = True Then
                Me.Anag_Ammortamenti_LV_SoloCampi = Nothing
            Else
                ' A VB array declared with upper bound 5 has six slots, indexes 0 to 5.
                Dim obj(5) As String
                obj(0) = "CE_DATA"
                obj(1) = "CE_PERC_AO"
                obj(2) = "CE_VALORE_AO"
                obj(3) = "CE_PERC_AA"
                obj(4) = "CE_VALORE_AA"
                obj(5) = "CE_RIFMOVCONT"
                stringacampi = Me.Table_Details_Ammortamenti + ".*"
                Me.Anag_Ammortamenti_LV_SoloCampi = obj
            End If


            MyBase.LoadWPFListView_Details(Me.Anag_Ammortamenti_LV, Me.Ammortamentis, Me.Ammortamenti_Current, Me.Anag_Ammortamenti_LV_SoloCampi, ReloadDataSetOnly, "CTRL", False)
        End If
    End Sub
    Public Sub RefreshListView_Variazioni(Optional ByVal ReloadDataSetOnly As Boolean = True,
                                          Optional ByVal TuttiICampi As Boolean = False)
        Dim stringacampi As String = "*"
        If Me.Anag_Variazioni_LV Is Nothing = False Then

            If TuttiICampi = True Then
                Me.Anag_Variazioni_LV_SoloCampi = Nothing
            Else
                ' Upper bound 2 gives the three columns date, amount and description.
                Dim obj(2) As String
                obj(0) = "CE_DATA"
                obj(1) = "CE_VARIAZ"
                obj(2) = "CE_DESCRI"
                stringacampi = Me.Table_Details_Variazioni + ".* "
                Me.Anag_Variazioni_LV_SoloCampi = obj
            End If


            MyBase.LoadWPFListView_Details(Me.Anag_Variazioni_LV, Me.Variazionis, Me.Variazioni_Current, Me.Anag_Variazioni_LV_SoloCampi, ReloadDataSetOnly, "", False)
        End If
    End Sub
    ''' <summary>
    ''' Builds a CategoriaCespiti from the current Categoria code and copies its fields. Salva calls
    ''' it again, so a category changed after loading is used with its own rates and accounts.
    ''' </summary>
    Public Sub LeggiCategoria()
        Dim curCatCespiti As New CategoriaCespiti(Me.Categoria)
        Me.Categoria_Desc = curCatCespiti.Descrizione
        Me.Categoria_PercAO = curCatCespiti.PercAO
        Me.Categoria_PercAA = curCatCespiti.PercAA
        Me.Categoria_ContoAO = curCatCespiti.ContoAO
        Me.Categoria_ContoAA = curCatCespiti.ContoAA
        Me.Categoria_FondoAO = curCatCespiti.FondoAO
        Me.Categoria_FondoAA = curCatCespiti.FondoAA
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)

        ' The primary key is CE_COD, bound to _Codice with width 5. New codes come from
        ' AssegnaProgr.
        TrattaCampi(TIPO, ListPrimaryKeys, "CE_COD", Me._Codice, "", 5, "Codice")
    End Sub
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi)
        ' Each call binds one column to one member for the direction TIPO, with a default value, a
        ' width and a label. The base decides whether values are read or written.
        TrattaCampi(TIPO, ListFields, "CE_DESCRI", Me.Descrizione, "", 40, "Descrizione")
        ' A new asset defaults to the current year as its insertion year.
        TrattaCampi(TIPO, ListFields, "CE_ANNOINS", Me.AnnoIns, Year(Now), 10, "Anno Inserimento")

        TrattaCampi(TIPO, ListFields, "CE_FORN", Me.Fornitore, "", 5, "Cod.Fornitore")
        ' Columns given with a table and True, here AN_RAGSOC from AN_ANAG and below TA_DESCRI
        ' from TA_CATEGCESP, come from the joins in ComponiFromJoin.
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", Me.Fornitore_Desc, "", 30, "Fornitore", "AN_ANAG", "", True)
        TrattaCampi(TIPO, ListFields, "CE_DESCRI_ACQ", Me.Descri_Acq, "", 50, "Descrizione Acquisto")
        TrattaCampi(TIPO, ListFields, "CE_IMPORTO_ACQ", Me.Importo_Acq, 0, 10, "Importo Acquisto", , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "CE_TIPODOC_ACQ", Me.Fatt_Acq.Serie, "", 1, "Serie Fatt.Acq.")
        TrattaCampi(TIPO, ListFields, "CE_NUMDOC_ACQ", Me.Fatt_Acq.Numero, 0, 10, "Numero Fatt.Acq.")
        TrattaCampi(TIPO, ListFields, "CE_DATADOC_ACQ", Me.Fatt_Acq.Data, Now, 10, "Data Fatt.Acq.")
        TrattaCampi(TIPO, ListFields, "CE_BENE_IMMATERALE", Me.BeneImmateriale, False, 10, "Bene Immateriale")

        TrattaCampi(TIPO, ListFields, "CE_CONTOCESP", Me.ContoCesp, "", 9, "Conto Cespite")
        TrattaCampi(TIPO, ListFields, "CE_CESPRIF", Me.CespRif, "", 5, "Cod.Cespite Riferimento")

        TrattaCampi(TIPO, ListFields, "CE_CATEGORIA", Me.Categoria, "", 3, "Cod.Categoria")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Me.Categoria_Desc, "", 30, "Categoria", "TA_CATEGCESP", "", True)
        ' The same column is also written by the explicit UPDATE at the end of Salva.
        TrattaCampi(TIPO, ListFields, "CE_AMMORTIZZATO", Me.Ammortizzato, False, 18, "Ammortizzato/Dismesso")
        TrattaCampi(TIPO, ListFields, "CE_VALOREDAAMMORTIZZARE", Me.ValoreDaAmmortizzare, 0, 10, "Val.Tot.Ammortamento", , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "CE_VALOREANCORADAAMMORTIZZARE", Me.ValoreAncoraDaAmmortizzare, 0, 10, "Da Amm./Non Amm.", , , , , "{0:n2}")


        TrattaCampi(TIPO, ListFields, "CE_DESCRI_VEN", Me.Descri_Ven, "", 50, "Descrizione Vendita")
        TrattaCampi(TIPO, ListFields, "CE_IMPORTO_VEN", Me.Importo_Ven, 0, 10, "Importo Vendita", , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "CE_TIPODOC_VEN", Me.Fatt_Ven.Serie, "", 1, "Serie Fatt.Ven.")
        TrattaCampi(TIPO, ListFields, "CE_NUMDOC_VEN", Me.Fatt_Ven.Numero, 0, 10, "Numero Fatt.Ven.")
        ' The sale invoice date defaults to 31/12/2100, while the purchase date defaults to Now.
        TrattaCampi(TIPO, ListFields, "CE_DATADOC_VEN", Me.Fatt_Ven.Data, #12/31/2100#, 10, "Data Fatt.Ven.")

        TrattaCampi(TIPO, ListFields, "CE_NOTE", Me.Note, "", 32000, "Note")
        TrattaCampi(TIPO, ListFields, "CE_RIFMOVCONT_ACQ", Me.RIFMOVCONT_ACQ, 0, 32000)
        TrattaCampi(TIPO, ListFields, "CE_RIFMOVCONT_VEN", Me.RIFMOVCONT_VEN, 0, 32000)

    End Sub

    ''' <summary>
    ''' Every check runs, and each failure goes through ErroreValidazione. The result is NoValidate
    ''' when ValidateOnError ended up set; otherwise it is the function's default of 0. For example,
    ''' AnnoIns 1949 or Importo_Acq 0 fails. Only an amount of exactly zero is rejected.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        Me.ValidateOnError = False : Me.ValidateError = ""

        If Me.ContoCesp = "" Then
            ErroreValidazione("Conto Cespite mancante")
        End If
        If Me.Categoria = "" Then
            ErroreValidazione("Categoria mancante")
        End If

        If Me.AnnoIns < 1950 Then
            ErroreValidazione("Anno Inizio Ammortamento non valido")
        End If

        ' The purchase date is converted to Date first; a year before 1950 is rejected.
        If Year(Conv(Me.Fatt_Acq.Data, VariantType.Date)) < 1950 Then
            ErroreValidazione("Data Acquisto non valida")
        End If
        If Me.Importo_Acq = 0 Then
            ErroreValidazione("Inserire il valore di acquisto")
        End If

        If Me.ValidateOnError Then Return ErrInt.NoValidate
    End Function
    ''' <summary>
    ''' Takes the next "AE" counter from TA_PRGEST, stores it as the asset code and returns it.
    ''' </summary>
    Public Function AssegnaProgr() As String
        Me._Codice = LeggiScriviTabellaProgressivi("TA_PRGEST", "AE", True)
        Return Me._Codice
    End Function
    ''' <summary>
    ''' Both an empty code and "*INS*" mean a new asset that needs a code. If the counter still
    ''' yields an empty string, DbCommandFailed stops the save.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If Me._Codice = "" Or Me._Codice = "*INS*" Then
            Me._Codice = AssegnaProgr()
        End If

        If Me._Codice = "" Then
            Return ErrInt.DbCommandFailed
        End If

    End Function

    ''' <summary>
    ''' Calls CalcolaValoreCespite without a date, which becomes 31/12/2099. The result is the
    ''' purchase amount minus the sale amount plus every change, with no depreciation subtracted.
    ''' </summary>
    Public ReadOnly Property CalcolaValoreDaAmmortizzare() As Double
        Get
            Return CalcolaValoreCespite(True)
        End Get
    End Property
    ''' <summary>
    ''' The same value minus the AO and AA amounts of every depreciation row up to 31/12/2099,
    ''' meaning all loaded rows with normal dates.
    ''' </summary>
    Public ReadOnly Property CalcolaValoreAncoraDaAmmortizzare() As Double
        Get
            Return CalcolaValoreCespite(False)
        End Get
    End Property
    ''' <summary>
    ''' True when a positive sale amount or a non-empty sale description is present. A disposal with
    ''' no proceeds can therefore be recorded through the description alone.
    ''' </summary>
    Public Function BeneDismesso() As Boolean
        If Importo_Ven > 0 Or Conv(Me.Descri_Ven, VariantType.String) <> "" Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Needs details loaded. A disposed asset gets no row in or after its sale year. For example,
    ''' with a sale on 15/03/2023, a call for 31/12/2023 exits, while a call for 31/12/2022 goes on.
    ''' </summary>
    Public Sub InsertNewAmmortamento(ByVal DataAmm As Date, Optional ByVal bAmmortamentoAnticipato As Boolean = True)
        If Me.BeneDismesso Then
            If Me.Fatt_Ven.Data.Year <= DataAmm.Year Then Exit Sub
        End If

        Dim trov As Boolean = False

        ' The amounts are computed once, from the collections as they are before this call, and
        ' then used for either the update or the insert.
        Dim Calc As Cespite_CalcolaAmmortamento = Me.CalcolaAmmortamento(DataAmm, bAmmortamentoAnticipato)

        ' The rows are rebuilt into a new collection that then replaces Ammortamentis. The
        ' existing order is kept, and a new row goes at the end.
        Dim ColTmp As New Collection : ClearCollection(ColTmp)

        Dim curAmm As Cespite_Ammortamento
        For Each curAmm In Me.Ammortamentis
            ' A row with the same date is overwritten with the new amounts and rates but keeps its
            ' RIFMOVCONT. Running the same date twice updates that row instead of adding a second
            ' one.
            If curAmm.Data = DataAmm Then
                curAmm.Valore_AO = Calc.ValAO
                curAmm.Valore_AA = Calc.ValAA
                curAmm.PERC_AO = Calc.PercAO
                curAmm.PERC_AA = Calc.PercAA
                trov = True
            End If
            ColTmp.Add(curAmm)
        Next
        ' A new row starts with RIFMOVCONT 0, so SaveAmmortamenti or CreaScrittureDiAmmortamento
        ' later gives it an accounting movement number.
        If trov = False Then
            curAmm.Data = DataAmm
            curAmm.Valore_AO = Calc.ValAO
            curAmm.Valore_AA = Calc.ValAA
            curAmm.PERC_AO = Calc.PercAO
            curAmm.PERC_AA = Calc.PercAA
            curAmm.RIFMOVCONT = 0

            ColTmp.Add(curAmm)
        End If
        Me.Ammortamentis = ColTmp
    End Sub

    ''' <summary>
    ''' The base is ValAmm, the value with changes dated before DataAmm. RestoDaAmm is that value
    ''' minus depreciation up to DataAmm. Example: a tangible asset inserted in 2022, DataAmm
    ''' 31/12/2022, category rates AO 20 and AA 10, accelerated True, ValAmm 12000. The rates become
    ''' 10 and 5, giving ValAO 1200 and ValAA 600.
    ''' </summary>
    Public Function CalcolaAmmortamento(ByVal DataAmm As Date, Optional ByVal bAmmortamentoAnticipato As Boolean = True) As Cespite_CalcolaAmmortamento
        Dim ValAmm As Double = Me.CalcolaValoreCespite(True, DataAmm)
        Dim RestoDaAmm As Double = Me.CalcolaValoreCespite(False, DataAmm)
        Dim ValAO As Double = 0
        Dim ValAA As Double = 0
        Dim PercAO As Single = Me.Categoria_PercAO
        Dim PercAA As Single = Me.Categoria_PercAA

        Try
            ' In the insertion year the ordinary rate is halved for tangible assets only. The
            ' accelerated rate is halved only when accelerated depreciation is requested.
            If Me.AnnoIns = Year(DataAmm) Then

                If Me.BeneImmateriale = True Then
                Else
                    PercAO = PercAO / 2
                End If

                If bAmmortamentoAnticipato = True Then PercAA = PercAA / 2
            End If

            ' Accelerated depreciation applies only in the first three years. With AnnoIns 2021 it
            ' is allowed in 2021, 2022 and 2023 and is zero from 2024.
            If (Me.AnnoIns + 3) <= Year(DataAmm) Then
                PercAA = 0
            End If

            ' Without accelerated depreciation the AA rate is always zero, so the first-year
            ' halving above has no effect.
            If bAmmortamentoAnticipato = False Then PercAA = 0

            ' The ordinary amount is computed and capped first, and the remainder shrinks before
            ' the accelerated amount. Example: ValAmm 10000, remainder 1500, rates 20 and 10.
            ' ValAO 2000 is capped to 1500, the remainder drops to 0, and ValAA 1000 is capped to
            ' 0.
            If PercAO <> 0 Then
                ValAO = ValAmm * PercAO / 100
            End If
            ValAO = Arrotonda(ValAO, GBL_ARROTONDAMENTO_EURO)
            If ValAO > RestoDaAmm Then ValAO = RestoDaAmm
            RestoDaAmm = RestoDaAmm - ValAO

            If PercAA <> 0 Then
                ValAA = ValAmm * PercAA / 100
            End If
            ValAA = Arrotonda(ValAA, GBL_ARROTONDAMENTO_EURO)
            If ValAA > RestoDaAmm Then ValAA = RestoDaAmm
            RestoDaAmm = RestoDaAmm - ValAA
        Catch ex As Exception

        End Try
        ' An exception in the block above is swallowed. Whatever rates and amounts were reached so
        ' far are returned.
        Dim curCalc As Cespite_CalcolaAmmortamento

        curCalc.PercAO = PercAO
        curCalc.ValAO = ValAO
        curCalc.PercAA = PercAA
        curCalc.ValAA = ValAA
        Return curCalc
    End Function

    ''' <summary>
    ''' Returns the asset value at DataAmm: purchase minus sale plus changes dated strictly before
    ''' DataAmm. When bValoreIniz is False, it also subtracts AO and AA for rows dated on or before
    ''' DataAmm. Example: purchase 10000, change +2000 on 01/03/2021, depreciation 1500 on
    ''' 31/12/2021, DataAmm 31/12/2022. This gives 12000 with True and 10500 with False.
    ''' </summary>
    Private Function CalcolaValoreCespite(ByVal bValoreIniz As Boolean, Optional ByVal DataAmm As Date = #1/1/1900#) As Double
        Dim ValReturn As Double = 0
        ' The default 1/1/1900 falls below 1901 and becomes 31/12/2099, so an omitted date counts
        ' every row.
        If Year(DataAmm) < 1901 Then DataAmm = #12/31/2099#

        Dim curVar As Cespite_Variazione
        Dim curAmm As Cespite_Ammortamento
        Try
            If ValReturn = 0 Then ValReturn = Conv(Me.Importo_Acq, VariantType.Double)

            'Imporporta Vendita
            ValReturn = ValReturn - Conv(Me.Importo_Ven, VariantType.Double)

            'Importa Variazione
            For Each curVar In Me.Variazionis
                ' Changes use < but depreciation uses <=. A change dated exactly on DataAmm is
                ' left out, while a depreciation row on that day is counted.
                If Conv(curVar.Data, VariantType.Date) < Conv(DataAmm, VariantType.Date) Then
                    ValReturn = ValReturn + curVar.Variazione
                End If
            Next

            'Importa Ammortamento
            If bValoreIniz = False Then
                For Each curAmm In Me.Ammortamentis
                    If Conv(curAmm.Data, VariantType.Date) <= Conv(DataAmm, VariantType.Date) Then
                        ValReturn = ValReturn - curAmm.Valore_AO
                        ValReturn = ValReturn - curAmm.Valore_AA
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        ' Exceptions in the sums are swallowed, so a partial sum is still rounded and returned.
        ValReturn = Arrotonda(ValReturn, GBL_ARROTONDAMENTO_EURO)

        Return ValReturn
    End Function

    ''' <summary>
    ''' The base calls this for each detail row. With no type name and no object, an empty row is
    ''' created for the table in CurrentTableDatails. The row's type name then chooses the column
    ''' mapping and resets CurrentTableDatails. The filled row goes back to the caller through the
    ''' ByRef parameter.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        'Torna nothing se deve trattare una tabella non definita nella classe. (Non la tratta)

        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Ammortamenti
                        Dim curAmmor As Cespite_Ammortamento
                        CurrentObject = curAmmor
                    Case Table_Details_Variazioni
                        Dim curVaria As Cespite_Variazione
                        CurrentObject = curVaria
                    Case Else
                        ' For an unknown table this is reported as a developer error.
                        ' CurrentObject stays Nothing, ValueType stays empty, and the Select below
                        ' falls to the base table handler.
                        ErroreGestito(Me.NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String) + ")")
                End Select
            End If

            If CurrentObject Is Nothing = False Then ValueType = CurrentObject.GetType.ToString
        End If

        ' Drops everything up to the first dot, so "X.Cespite_Variazione" becomes
        ' "Cespite_Variazione". A name with no dot is used unchanged.
        Dim x As Integer = InStr(ValueType, ".")
        Dim ValueType_2 As String = ValueType
        If x > 0 Then
            ValueType_2 = Mid(ValueType, x + 1)
        End If


        Select Case ValueType_2
            Case "Cespite_Ammortamento"
                Dim curAmm As Cespite_Ammortamento : curAmm = CurrentObject
                CurrentTableDatails = Me.Table_Details_Ammortamenti

                ' Defaults for a new depreciation row: the date is 31/12 of the current year, and
                ' the rates and amounts come from CalcolaAmmortamento at that date with
                ' accelerated depreciation on. This is computed on every call, whatever TIPO is.
                Dim ADaData As Date
                ADaData = Conv("31/12/" + CStr(Year(Now)), VariantType.Date)
                Dim AmmProf As Cespite_CalcolaAmmortamento = Me.CalcolaAmmortamento(ADaData)

                Call TrattaDettagliCampi(TIPO, ListFields_Details, "CE_DATA", curAmm.Data, ADaData, 10, "Data Ammortamento")
                Call TrattaDettagliCampi(TIPO, ListFields_Details, "CE_PERC_AO", curAmm.PERC_AO, AmmProf.PercAO, 12, "%Amm.Ord.")
                Call TrattaDettagliCampi(TIPO, ListFields_Details, "CE_VALORE_AO", curAmm.Valore_AO, AmmProf.ValAO, 20, "Valore Amm.Ordinario")
                Call TrattaDettagliCampi(TIPO, ListFields_Details, "CE_PERC_AA", curAmm.PERC_AA, AmmProf.PercAA, 12, "%Amm.Ant.")
                Call TrattaDettagliCampi(TIPO, ListFields_Details, "CE_VALORE_AA", curAmm.Valore_AA, AmmProf.ValAA, 20, "Valore Amm.Anticipato")
                Call TrattaDettagliCampi(TIPO, ListFields_Details, "CE_RIFMOVCONT", curAmm.RIFMOVCONT, 0, 10, "")

                ' The filled row is handed back through the ByRef parameter so the caller sees the
                ' bound values.
                CurrentObject = curAmm
            Case "Cespite_Variazione"
                Dim curVar As Cespite_Variazione : curVar = CurrentObject

                CurrentTableDatails = Me.Table_Details_Variazioni

                ' A new value change also defaults to 31/12 of the current year.
                Call TrattaDettagliCampi(TIPO, ListFields_Details, "CE_DATA", curVar.Data, Conv("31/12/" + CStr(Year(Now)), VariantType.Date), 10, "Data Variazione")
                Call TrattaDettagliCampi(TIPO, ListFields_Details, "CE_VARIAZ", curVar.Variazione, 0, 20, "Variazione Valore")
                Call TrattaDettagliCampi(TIPO, ListFields_Details, "CE_DESCRI", curVar.Descri, "", 40, "Descrizione")


                CurrentObject = curVar
            Case Else
                MyBase.TrattaDettagliListaCampi_TabellaBase(TIPO)
        End Select
    End Sub

    Public Function Elimina(ByVal CodInput As String, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional LabelValidate As Object = Nothing) As Integer
        ' Elimina_Start comes first and Elimina_Stop last. The detail deletions in between add
        ' their results into DBCLASS_ULTERR through SommaErrore, and Elimina_Stop receives that
        ' total.
        Call Me.Elimina_Start(LabelValidate)

        Me._Codice = CodInput

        If DeleteDetails = True Then
            Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, Me.DeleteAmmortamenti(Me._Codice))
            Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, Me.DeleteVariazioni(Me._Codice))
        End If

        Return Me.Elimina_Stop(Me.DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' The order matters. The category is refreshed and the stored totals are recomputed before
    ''' Salva_Start so the header write carries them. Details are written only when SaveDetails is
    ''' True. The depreciated flag is set only after Salva_Stop.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "", Optional ByVal SaveDetails As Boolean = False) As Integer
        If CodInput <> "" Then Me._Codice = CodInput

        Call Me.LeggiCategoria()
        ' Both totals come from the in-memory collections. An object saved without its details
        ' loaded stores values with no changes and no depreciation.
        Me.ValoreDaAmmortizzare = Me.CalcolaValoreDaAmmortizzare
        Me.ValoreAncoraDaAmmortizzare = Me.CalcolaValoreAncoraDaAmmortizzare
        Call Me.Salva_Start(NoVerify, DBM, LabelValidate)

        If SaveDetails = True Then
            ' When CodInput is empty, the Save* helpers keep _Codice, which
            ' Salva_SettaProprietaClasse may just have assigned.
            Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, Me.SaveAmmortamenti(CodInput))
            Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, Me.SaveVariazioni(CodInput))
        End If

        Me.DBCLASS_ULTERR = Me.Salva_Stop(Me.DBCLASS_ULTERR)

        ' The remainder over all rows decides the flag, and a disposal forces it on. For example,
        ' purchase 10000 and depreciation rows summing to 10000 give 0, so Ammortizzato becomes
        ' True.
        Dim ValDaAmm As Double = Me.CalcolaValoreCespite(False, #12/31/2099#)

        If ValDaAmm <= 0 Then
            Me.Ammortizzato = True
        Else
            Me.Ammortizzato = False
        End If
        If Me.BeneDismesso Then Me.Ammortizzato = True

        ' The flag is written with a separate UPDATE on CE_COD after the main save. Any error in
        ' it is reported as a validation message and included in the returned total.
        Dim sSql As String = "UPDATE " + Me.Table + " SET CE_AMMORTIZZATO = " + CSQL(Me.Ammortizzato, ConvSQL.CBoolean)

        sSql = sSql & " WHERE CE_COD = " & CSQL(Me.Codice, ConvSQL.String)


        Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, ExecuteSQL(sSql, Me.DBC_Command, "", Me.DBC_CN, False, False, 0, -1, False, Nothing, "", True, False))
        If Me.DBCLASS_ULTERR > 0 Then ErroreValidazione("Flag Ammortamento Cespite non salvato. Il database può essere danneggiato.")
        Return Me.DBCLASS_ULTERR
    End Function

    Protected Overrides Function Salva_EliminaPrimaDiSalvare() As Integer
        ' The DBClass hook run before saving is answered with the base Elimina.
        Return MyBase.Elimina()
    End Function

    ''' <summary>
    ''' Sets CurrentTableDatails to the table being validated. For depreciation rows it takes the
    ''' passed row, or the Riga-th item of Ammortamentis when none is passed, since Collection items
    ''' start at 1. It returns NoValidate only if a validation error was raised.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        Me.ValidateOnError = False : Me.ValidateError = ""
        Me.CurrentTableDatails = Tabella

        Dim curPren As Cespite_Ammortamento


        Select Case Tabella
            Case Me.Table_Details_Ammortamenti
                curPren = CurrentObject
                If CurrentObject Is Nothing And Riga > 0 Then
                    curPren = Me.Ammortamentis(Riga)
                End If
        End Select


        If Me.ValidateOnError Then Return ErrInt.NoValidate
    End Function
    ''' <summary>
    ''' Joins AN_ANAG on CE_FORN and TA_CATEGCESP on CE_CATEGORIA. This supplies the AN_RAGSOC and
    ''' TA_DESCRI columns that TrattaListaCampi declares with those tables.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim sSql As String = Me.Table
        sSql = Me.ComponiFromJoin_TestLinkTable_Master(sSql, "AN_ANAG", Me.Table + ".CE_FORN = AN_ANAG.AN_COD")
        sSql = Me.ComponiFromJoin_TestLinkTable_Master(sSql, "TA_CATEGCESP", Me.Table + ".CE_CATEGORIA = TA_CATEGCESP.TA_COD")

        Return "FROM " + sSql
    End Function
    ''' <summary>
    ''' A non-empty CodInput replaces the current code first. Rows are read in CE_PROGR order into
    ''' Ammortamentis.
    ''' </summary>
    Public Sub LoadAmmortamenti(Optional ByVal CodInput As String = "")
        If CodInput <> "" Then Me._Codice = CodInput

        Dim sSql As String = ""
        sSql = sSql & "SELECT * FROM " & Me.Table_Details_Ammortamenti & " " & Me.WhereAmmortamenti() & " ORDER BY CE_PROGR"

        Me.ReadTableDetails(sSql, Me.Ammortamentis, Me.Ammortamenti_Current, Table_Details_Ammortamenti)
    End Sub
    ''' <summary>
    ''' Load, delete and save all use this one clause, so they address the same rows. CSQL turns the
    ''' code into a SQL string literal.
    ''' </summary>
    Private Function WhereAmmortamenti() As String
        Dim sSql As String = ""

        sSql = sSql & " WHERE CE_COD = " & CSQL(Me.Codice, ConvSQL.String)
        Return sSql
    End Function
    Public Function DeleteAmmortamenti(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then Me._Codice = CodInput

        Return Me.DeleteRecordsDetails(Me.Table_Details_Ammortamenti, Me.WhereAmmortamenti, "Dettagli non eliminati")
    End Function
    ''' <summary>
    ''' Rows still at RIFMOVCONT 0 get the next "MC" counter from TA_PRGEST. Each row is added to a
    ''' new collection that replaces Ammortamentis, so the assigned numbers are what gets written.
    ''' </summary>
    Public Function SaveAmmortamenti(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then Me._Codice = CodInput

        Dim ColTmp As New Collection : ClsB_Base.ClearCollection(ColTmp)

        Dim curfIva As Cespite_Ammortamento
        For Each curfIva In Me.Ammortamentis
            If curfIva.RIFMOVCONT = 0 Then
                curfIva.RIFMOVCONT = LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True)
            End If

            ColTmp.Add(curfIva)
        Next

        Me.Ammortamentis = ColTmp

        Dim Tab As String = Me.Table_Details_Ammortamenti
        Dim Where As String = Me.WhereAmmortamenti

        Dim FieldsWriteMaster As New Collection
        Dim cls As ClsB_Base.Cls_ListFields

        ' CE_COD links each detail row to the header. CE_PROGR is given as the marker "*PROGR*",
        ' which WriteRecordsDetails handles. The Where clause goes along with the write.
        cls.FieldName = "CE_COD" : cls.FieldObject = Me.Codice : FieldsWriteMaster.Add(cls)
        cls.FieldName = "CE_PROGR" : cls.FieldObject = "*PROGR*" : FieldsWriteMaster.Add(cls)

        Return Me.WriteRecordsDetails(Me.Ammortamentis, Me.Ammortamenti_Current, FieldsWriteMaster, Tab, Where)
    End Function

    Public Sub LoadVariazioni(Optional ByVal CodInput As String = "")
        If CodInput <> "" Then Me._Codice = CodInput

        Dim sSql As String = ""
        sSql = sSql & "SELECT * FROM " & Me.Table_Details_Variazioni & " " & Me.WhereVariazioni() & " ORDER BY CE_PROGR"

        Me.ReadTableDetails(sSql, Me.Variazionis, Me.Variazioni_Current, Table_Details_Variazioni)
    End Sub
    Private Function WhereVariazioni() As String
        Dim sSql As String = ""

        sSql = sSql & " WHERE CE_COD = " & CSQL(Me.Codice, ConvSQL.String)
        Return sSql
    End Function
    Public Function DeleteVariazioni(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then Me._Codice = CodInput

        Return Me.DeleteRecordsDetails(Me.Table_Details_Variazioni, Me.WhereVariazioni, "Dettagli non eliminati")
    End Function
    ''' <summary>
    ''' Unlike depreciation rows, value changes get no accounting movement number before writing.
    ''' </summary>
    Public Function SaveVariazioni(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then Me._Codice = CodInput

        Dim Tab As String = Me.Table_Details_Variazioni
        Dim Where As String = Me.WhereVariazioni
        Dim FieldsWriteMaster As New Collection
        Dim cls As ClsB_Base.Cls_ListFields

        cls.FieldName = "CE_COD" : cls.FieldObject = Me.Codice : FieldsWriteMaster.Add(cls)
        cls.FieldName = "CE_PROGR" : cls.FieldObject = "*PROGR*" : FieldsWriteMaster.Add(cls)

        Return Me.WriteRecordsDetails(Me.Variazionis, Me.Variazioni_Current, FieldsWriteMaster, Tab, Where)
    End Function

    ''' <summary>
    ''' "{0:n2}" prints two decimals with the group separators of the current culture. Both amounts
    ''' and percentages use it.
    ''' </summary>
    Private ReadOnly StampaRegistro_FORMAT_Importi As String = "{0:n2}"
    Private ReadOnly StampaRegistro_FORMAT_Percent As String = "{0:n2}"
    ''' <summary>
    ''' Column strings shared by StampaRegistro and its two totals helpers. Each routine sets every
    ''' column it uses before joining them into WS_RIGASTA.
    ''' </summary>
    Dim WS_RIGASTA As String
    Dim WS_SPAZI_CESP As String
    Dim WS_CODCESP As String
    Dim WS_DESCCESP As String
    Dim WS_DESC_AV As String
    Dim WS_VAL_AV As String
    Dim WS_VAR_A_MP_V As String

    Dim WS_SPAZI As String
    Dim WS_DATA As String
    Dim WS_DESCRIZIONE As String
    Dim WS_PERCAMMORD As String
    Dim WS_VALAMMORD As String
    Dim WS_PERCAMMANT As String
    Dim WS_VALAMMANT As String
    Dim WS_TOTAMM As String
    Dim WS_RESDAAMM As String
    ''' <summary>
    ''' WTC_* holds per-category totals, and names ending in _P count only rows dated from
    ''' WTC_DaData to WTC_AData. StampaRegistro resets them on a category change, and
    ''' StampaRegistro_TotaliCategoria adds them into WTD_*.
    ''' </summary>
    Dim WTC_TOTAMMORD_P As Double = 0
    Dim WTC_TOTAMMANT_P As Double = 0
    Dim WTC_TOTAMM_P As Double = 0
    Dim WTC_TOTAMMORD As Double = 0
    Dim WTC_TOTAMMANT As Double = 0
    Dim WTC_TOTAMM As Double = 0
    Dim WTC_VALDAAMM As Double = 0
    Dim WTC_VALOREBENE As Double = 0
    Dim WTC_OLDCAT As String = ""
    Dim WTC_DaData As Date = Now
    Dim WTC_AData As Date = Now
    ''' <summary>
    ''' Company totals. They are reset at the start of StampaRegistro and printed by
    ''' StampaRegistro_TotaliDitta.
    ''' </summary>
    Dim WTD_TOTAMMORD_P As Double = 0
    Dim WTD_TOTAMMANT_P As Double = 0
    Dim WTD_TOTAMM_P As Double = 0
    Dim WTD_TOTAMMORD As Double = 0
    Dim WTD_TOTAMMANT As Double = 0
    Dim WTD_TOTAMM As Double = 0
    Dim WTD_VALDAAMM As Double = 0
    Dim WTD_VALOREBENE As Double = 0


    ''' <summary>
    ''' Prints the register for one year. Each asset gets its purchase line, then its changes and
    ''' depreciation rows up to ANNO in date order, then either a sale line or its remaining value.
    ''' Category and company totals are printed at the end.
    ''' </summary>
    Public Sub StampaRegistro(ByVal WhereClause As String, Optional ByVal ANNO As Integer = 0, Optional PDF As Boolean = False)
        Dim Printer As Object
        ' ANNO 0 means the previous calendar year.
        If ANNO = 0 Then ANNO = Year(Now) - 1

        WTC_DaData = Conv("01/01/" & ANNO, VariantType.Date)
        WTC_AData = Conv("31/12/" & ANNO, VariantType.Date)

        Printer = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.BODYPrint, PDF)
        ' Without a printer nothing is printed and no totals are touched.
        If Printer Is Nothing Then Exit Sub

        Printer.PDoc.DocumentName = "Stampa Libro Cespiti - Civile - Anno " & ANNO

        Printer.SbarraUltimoFoglio = True
        Printer.StampaDataPiePagina = False
        Printer.PageNumber = 0

        ' The fixed footer text is "/" followed by the year, for example "/2023".
        Printer.StampaStrFissaPiePagina = "/" & ANNO
        Dim nomeditta_pivaditta As String = GetCOMPANY_NAME() + " - P.IVA " + GetCOMPANY_PIVA()
        Dim indir_cap_citta_prov As String = GetCOMPANY_ADDRESS() + " - " + GetCOMPANY_CAP + " " + GetCOMPANY_CITY() + " " + GetCOMPANY_PROV()
        Printer.AddRow(nomeditta_pivaditta, ClsB_Base.Printer.TypeOfRow.HeadTable)
        Printer.AddRow(indir_cap_citta_prov, ClsB_Base.Printer.TypeOfRow.HeadTable)

        ' LSet and RSet pad or cut a string to the given width, on the left or right side. The
        ' heading columns line up with the data rows built the same way below.
        WS_SPAZI_CESP = LSet("", 5)
        WS_CODCESP = LSet("COD.", 5)
        WS_DESCCESP = LSet("CESPITE", 30)
        WS_RIGASTA = WS_SPAZI_CESP + " " + WS_CODCESP + " " + WS_DESCCESP

        Printer.AddRow(WS_RIGASTA, ClsB_Base.Printer.TypeOfRow.HeadTable)

        WS_SPAZI = LSet("", 22)
        WS_DATA = LSet("Data", 10)
        WS_DESCRIZIONE = LSet("Descrizione", 21)
        WS_PERCAMMORD = RSet("%A.O.", 5)
        WS_VALAMMORD = RSet("Val.Amm.Ord.", 15)
        WS_PERCAMMANT = RSet("%A.A.", 5)
        WS_VALAMMANT = RSet("Val.Amm.Ant.", 15)
        WS_TOTAMM = RSet("Importo", 15)
        WS_RESDAAMM = RSet("Residuo da Amm.", 15)
        WS_RIGASTA = WS_SPAZI + " " + WS_DATA + " " + WS_DESCRIZIONE + " " + WS_PERCAMMORD + " " + WS_VALAMMORD + " " + WS_PERCAMMANT + " " + WS_VALAMMANT + " " + WS_TOTAMM + " " + WS_RESDAAMM

        Printer.AddRow(WS_RIGASTA, ClsB_Base.Printer.TypeOfRow.HeadTable)

        ' The third heading describes the layout of the category total lines.
        WS_SPAZI = LSet("TOTALI CATEGORIA", 44)
        WS_DATA = LSet("", 10)
        WS_PERCAMMORD = RSet("", 5)
        WS_VALAMMORD = RSet("Val.Amm.Ord.", 15)
        WS_PERCAMMANT = RSet("", 5)
        WS_VALAMMANT = RSet("Val.Amm.Ant.", 15)
        WS_TOTAMM = RSet("Tot.Ammortam.", 15)
        WS_RESDAAMM = RSet("Residuo da Amm.", 15)
        WS_RIGASTA = WS_SPAZI + " " + WS_DATA + " " + WS_PERCAMMORD + " " + WS_VALAMMORD + " " + WS_PERCAMMANT + " " + WS_VALAMMANT + " " + WS_TOTAMM + " " + WS_RESDAAMM

        Printer.AddRow(WS_RIGASTA, ClsB_Base.Printer.TypeOfRow.HeadTable)

        ' Only company totals and the last category are reset here. The category accumulators are
        ' reset at the first category break.
        WTD_TOTAMMORD_P = 0
        WTD_TOTAMMANT_P = 0
        WTD_TOTAMM_P = 0
        WTD_TOTAMMORD = 0
        WTD_TOTAMMANT = 0
        WTD_TOTAMM = 0
        WTD_VALDAAMM = 0
        WTD_VALOREBENE = 0
        WTC_OLDCAT = ""

        Dim myReader As New DBReader()
        Try

            ' WhereClause is appended right after the table name, so it must be empty or start
            ' with WHERE. Totals break on each change of category between consecutive rows, so
            ' ordering by category gives one block per category.
            myReader.Open("", Nothing, "SELECT * FROM CE_CESPITI " + WhereClause)

            While myReader.Read
                Dim CodCespite As String = Conv(myReader.FieldValue("CE_COD"), VariantType.String)

                ' Details are loaded because the register walks both the change and the
                ' depreciation lists.
                Dim Cespite As New Cespite(CodCespite, True)

                Dim Stampa As Boolean = True

                ' Assets sold before ANNO or bought after ANNO are skipped. With ANNO 2023, an
                ' asset sold in 2022 is not printed, while one sold in 2023 is printed with its
                ' sale line.
                Dim BeneDismesso As Boolean = Cespite.BeneDismesso
                If BeneDismesso = True Then
                    If Cespite.Fatt_Ven.Data.Year < ANNO Then
                        Stampa = False
                    End If
                End If

                If Cespite.Fatt_Acq.Data.Year > ANNO Then Stampa = False

                If Stampa = True Then
                    ' On a new category, the previous category's totals are printed and the
                    ' category accumulators are cleared.
                    If Cespite.Categoria <> WTC_OLDCAT Then
                        Me.StampaRegistro_TotaliCategoria(Printer)
                        WTC_TOTAMMORD_P = 0
                        WTC_TOTAMMANT_P = 0
                        WTC_TOTAMM_P = 0
                        WTC_TOTAMMORD = 0
                        WTC_TOTAMMANT = 0
                        WTC_TOTAMM = 0
                        WTC_VALDAAMM = 0
                        WTC_VALOREBENE = 0
                        WTC_OLDCAT = Cespite.Categoria
                    End If
                    Printer.AddRow("")

                    Dim ValoreIniz As Double = Conv(Cespite.Importo_Acq, VariantType.Double)
                    WS_SPAZI_CESP = LSet("", 5)
                    WS_CODCESP = LSet(Cespite._Codice, 5)
                    WS_DESCCESP = LSet(Cespite.Descrizione, 30)
                    WS_RIGASTA = WS_SPAZI_CESP + " " + WS_CODCESP + " " + WS_DESCCESP
                    Printer.AddRow(WS_RIGASTA)

                    Dim Prima As Boolean = True

                    WS_SPAZI = LSet("", 22)
                    ' The purchase line shows the invoice date, "ACQUISTO", a 54-character
                    ' description, and the purchase amount in both 15-character columns.
                    WS_DATA = LSet(Conv(Cespite.Fatt_Acq.Data, VariantType.Date), 10)
                    WS_DESCRIZIONE = LSet("ACQUISTO", 10)
                    WS_DESC_AV = LSet(Cespite.Descri_Acq, 54)
                    ' With a positive invoice number, the description becomes the series and
                    ' number, the date, the supplier code and name from Anag, and the purchase
                    ' description, cut to 54 characters.
                    If Conv(Cespite.Fatt_Acq.Numero, VariantType.Long) > 0 Then
                        Dim curanag As New Anag(Cespite.Fornitore)
                        WS_DESC_AV = LSet("Ft.N. " + Conv(Cespite.Fatt_Acq.Serie, VariantType.String) + Conv(Cespite.Fatt_Acq.Numero, VariantType.String) + " del " + Conv(CStr(Cespite.Fatt_Acq.Data) + " di " + Conv(Cespite.Fornitore, VariantType.String) + " " + Conv(curanag.DatiAnag.RagSoc, VariantType.String) + " " + Cespite.Descri_Acq, VariantType.String), 54)
                    End If

                    WS_VAL_AV = RSet(String.Format(StampaRegistro_FORMAT_Importi, Cespite.Importo_Acq), 15)
                    WS_VAR_A_MP_V = RSet(String.Format(StampaRegistro_FORMAT_Importi, Cespite.Importo_Acq), 15)
                    WS_RIGASTA = WS_SPAZI + " " + WS_DATA + " " + WS_DESCRIZIONE + " " + WS_DESC_AV + " " + WS_VAL_AV + " " + WS_VAR_A_MP_V
                    Printer.AddRow(WS_RIGASTA)

                    Dim curVar As Cespite_Variazione
                    ' The sum covers every change regardless of year. VAL_PREC_FILE feeds only the
                    ' sale gain or loss.
                    Dim Var As Double = 0
                    For Each curVar In Cespite.Variazionis
                        Var = Var + curVar.Variazione
                    Next
                    Dim VAL_PREC_FILE As Double = ValoreIniz + Var
                    ' VAL_DA_AMM is the running remainder starting at the purchase amount.
                    ' VALOREBENE adds changes only. VALOREAMM accumulates depreciation.
                    ' DATAULT_AMM marks the previous depreciation date for placing changes.
                    Dim VAL_DA_AMM As Double = ValoreIniz
                    Dim VALOREBENE As Double = Cespite.Importo_Acq
                    Dim VALOREAMM As Double = 0
                    Dim DATAULT_AMM As Date = #1/1/1900#
                    Dim curAmm As Cespite_Ammortamento

                    ' Rows are taken in collection order, which is CE_PROGR order, and the loop
                    ' stops at the first row dated after ANNO.
                    For Each curAmm In Cespite.Ammortamentis
                        If curAmm.Data.Year <= ANNO Then
                            ' Before each depreciation row, prints the changes dated after the
                            ' previous depreciation and on or before this one. It stops at the
                            ' first change dated after ANNO.
                            For Each curVar In Cespite.Variazionis
                                If curVar.Data.Year <= ANNO Then
                                    If curVar.Data > DATAULT_AMM And curVar.Data <= curAmm.Data Then
                                        WS_SPAZI = LSet("", 22)
                                        WS_DATA = LSet(Conv(curVar.Data, VariantType.Date), 10)
                                        WS_DESCRIZIONE = LSet("Variazione", 65)
                                        If Conv(curVar.Descri, VariantType.String) <> "" Then
                                            WS_DESCRIZIONE = LSet(Conv(curVar.Descri, VariantType.String), 65)
                                        End If
                                        VAL_DA_AMM = VAL_DA_AMM + curVar.Variazione
                                        VALOREBENE = VALOREBENE + curVar.Variazione
                                        Dim WS_IMP As String = RSet(String.Format(StampaRegistro_FORMAT_Importi, curVar.Variazione), 15)
                                        WS_RESDAAMM = RSet(String.Format(StampaRegistro_FORMAT_Importi, VAL_DA_AMM), 15)
                                        WS_RIGASTA = WS_SPAZI + " " + WS_DATA + " " + WS_DESCRIZIONE + " " + WS_IMP + " " + WS_RESDAAMM
                                        Printer.AddRow(WS_RIGASTA)
                                    End If
                                Else
                                    Exit For
                                End If
                            Next
                            DATAULT_AMM = curAmm.Data

                            VALOREAMM = VALOREAMM + curAmm.Valore_AO + curAmm.Valore_AA
                            VAL_DA_AMM = VAL_DA_AMM - curAmm.Valore_AO - curAmm.Valore_AA

                            ' Historical category totals take every depreciation row up to ANNO.
                            ' The period totals below take only rows dated within ANNO.
                            WTC_TOTAMMORD = WTC_TOTAMMORD + curAmm.Valore_AO
                            WTC_TOTAMMANT = WTC_TOTAMMANT + curAmm.Valore_AA
                            WTC_TOTAMM = WTC_TOTAMM + curAmm.Valore_AO + curAmm.Valore_AA

                            If curAmm.Data >= WTC_DaData And curAmm.Data <= WTC_AData Then
                                WTC_TOTAMMORD_P = WTC_TOTAMMORD_P + curAmm.Valore_AO
                                WTC_TOTAMMANT_P = WTC_TOTAMMANT_P + curAmm.Valore_AA
                                WTC_TOTAMM_P = WTC_TOTAMM_P + curAmm.Valore_AO + curAmm.Valore_AA

                            End If

                            WS_SPAZI = LSet("", 22)
                            WS_DATA = LSet(Conv(curAmm.Data, VariantType.Date), 10)
                            WS_DESCRIZIONE = LSet("Ammortamento", 21)
                            WS_PERCAMMORD = RSet(String.Format(StampaRegistro_FORMAT_Percent, curAmm.PERC_AO), 5)
                            WS_VALAMMORD = RSet(String.Format(StampaRegistro_FORMAT_Importi, curAmm.Valore_AO), 15)

                            WS_PERCAMMANT = RSet(String.Format(StampaRegistro_FORMAT_Percent, curAmm.PERC_AA), 5)
                            WS_VALAMMANT = RSet(String.Format(StampaRegistro_FORMAT_Importi, curAmm.Valore_AA), 15)
                            WS_TOTAMM = RSet(String.Format(StampaRegistro_FORMAT_Importi, VALOREAMM), 15)
                            WS_RESDAAMM = RSet(String.Format(StampaRegistro_FORMAT_Importi, VAL_DA_AMM), 15)
                            ' A "%" follows each percentage column in place of the separating
                            ' space.
                            WS_RIGASTA = WS_SPAZI + " " + WS_DATA + " " + WS_DESCRIZIONE + " " + WS_PERCAMMORD + "%" + WS_VALAMMORD + " " + WS_PERCAMMANT + "%" + WS_VALAMMANT + " " + WS_TOTAMM + " " + WS_RESDAAMM
                            Printer.AddRow(WS_RIGASTA)
                        Else
                            Exit For
                        End If
                    Next
                    ' Changes after the last printed depreciation row, up to ANNO, are printed at
                    ' the end.
                    For Each curVar In Cespite.Variazionis
                        If curVar.Data.Year > ANNO Then Exit For
                        If curVar.Data > DATAULT_AMM Then
                            WS_SPAZI = LSet("", 22)
                            WS_DATA = LSet(Conv(curVar.Data, VariantType.Date), 10)
                            WS_DESCRIZIONE = LSet("Variazione", 65)
                            If Conv(curVar.Descri, VariantType.String) <> "" Then
                                WS_DESCRIZIONE = LSet(Conv(curVar.Descri, VariantType.String), 65)
                            End If
                            VAL_DA_AMM = VAL_DA_AMM + curVar.Variazione
                            VALOREBENE = VALOREBENE + curVar.Variazione
                            Dim WS_IMP As String = RSet(String.Format(StampaRegistro_FORMAT_Importi, curVar.Variazione), 15)
                            WS_RESDAAMM = RSet(String.Format(StampaRegistro_FORMAT_Importi, VAL_DA_AMM), 15)
                            WS_RIGASTA = WS_SPAZI + " " + WS_DATA + " " + WS_DESCRIZIONE + " " + WS_IMP + " " + WS_RESDAAMM
                            Printer.AddRow(WS_RIGASTA)
                        End If
                    Next
                    ' Gain or loss equals sale amount plus accumulated depreciation minus purchase
                    ' with all changes. Example: purchase 10000, depreciation 7000, sale 4000
                    ' gives +1000, printed as PLUS. A sale of 2000 gives -1000, printed as MINUS.
                    If Cespite.BeneDismesso = True And Cespite.Fatt_Ven.Data.Year <= ANNO Then
                        Dim VarVendita As Double = Cespite.Importo_Ven + VALOREAMM - VAL_PREC_FILE

                        WS_SPAZI = RSet("--> ", 22)
                        WS_DATA = LSet(Conv(Cespite.Fatt_Ven.Data, VariantType.Date), 10)
                        WS_DESCRIZIONE = LSet("VENDITA", 10)
                        If Cespite.Importo_Ven = 0 Then WS_DESCRIZIONE = LSet("DISMESSO", 10)

                        WS_DESC_AV = LSet(Cespite.Descri_Ven, 54)
                        If Conv(Cespite.Fatt_Ven.Numero, VariantType.Long) > 0 Then
                            WS_DESC_AV = LSet("Ft.N. " + Conv(Cespite.Fatt_Ven.Serie, VariantType.String) + Conv(Cespite.Fatt_Ven.Numero, VariantType.String) + " del " + Conv(Cespite.Fatt_Ven.Data, VariantType.String) + " " + Cespite.Descri_Ven, 54)
                        End If

                        WS_VAL_AV = RSet(String.Format(StampaRegistro_FORMAT_Importi, Cespite.Importo_Ven), 15)
                        ' A result of exactly 0 is printed under MINUS.
                        If VarVendita > 0 Then
                            WS_VAR_A_MP_V = "PLUS " + RSet(String.Format(StampaRegistro_FORMAT_Importi, VarVendita), 10)
                        Else
                            WS_VAR_A_MP_V = "MINUS" + RSet(String.Format(StampaRegistro_FORMAT_Importi, VarVendita), 10)
                        End If

                        WS_RIGASTA = WS_SPAZI + " " + WS_DATA + " " + WS_DESCRIZIONE + " " + WS_DESC_AV + " " + WS_VAL_AV + " " + WS_VAR_A_MP_V
                        Printer.AddRow(WS_RIGASTA)

                    Else
                        ' Only assets not sold by ANNO add their remainder and value to the
                        ' category totals. Sold assets still count in the depreciation totals
                        ' above.
                        WTC_VALDAAMM = WTC_VALDAAMM + VAL_DA_AMM
                        WTC_VALOREBENE = WTC_VALOREBENE + VALOREBENE
                        WS_SPAZI = RSet("--> ", 22)
                        WS_DATA = RSet("", 10)
                        WS_DESCRIZIONE = "Valore del bene : " + String.Format(StampaRegistro_FORMAT_Importi, VALOREBENE)
                        WS_RIGASTA = WS_SPAZI + " " + WS_DATA + " " + WS_DESCRIZIONE
                        Printer.AddRow(WS_RIGASTA)
                    End If
                End If

            End While
            myReader.Close()
            myReader = Nothing
            ' After the last asset, the final category block and the company block are printed.
            Me.StampaRegistro_TotaliCategoria(Printer)
            Me.StampaRegistro_TotaliDitta(Printer)


        Catch ex As Exception
            ' On error the reader is closed and the failure reported. Printing below still runs
            ' with the rows added so far.
            Dim curerr As New Errore()
            If myReader Is Nothing = False Then myReader.Close()
            curerr.ManagedInternalError("", "StampaRegistro", 1, "Fallita Stampa Registro Cespiti", Nothing, False)
        End Try
        Me.Stampa_DbClassEseguiStampa(Printer)

    End Sub
    ''' <summary>
    ''' Prints nothing until a category has been seen. It prints a period line and a historical line
    ''' between two 132-character "=" rules, then adds the category totals into the company totals.
    ''' </summary>
    Public Sub StampaRegistro_TotaliCategoria(ByVal Printer As ClsB_Base.Printer)
        If WTC_OLDCAT = "" Then Exit Sub
        Printer.AddRow("")

        WS_RIGASTA = ""
        WS_RIGASTA = WS_RIGASTA.PadLeft(132, "="c)
        Printer.AddRow(WS_RIGASTA)

        Dim curCat As New CategoriaCespiti(WTC_OLDCAT)
        ' The heading shows the two global classification values, the first 20 characters of the
        ' category description, and the code.
        WS_RIGASTA = "Classificazione/Categoria : " + Conv(GBL_CESPITI_CLASSIFICAZIONE, VariantType.String) + " " + Conv(GBL_CESPITI_CLASSIFICAZIONE_2, VariantType.String) + " " + Mid(curCat.Descrizione, 1, 20) + " (" + WTC_OLDCAT + ") "
        Printer.AddRow(WS_RIGASTA)

        WS_SPAZI = "    - Totali nel periodo " + Conv(WTC_DaData, VariantType.String) + " - " + Conv(WTC_AData, VariantType.String)
        WS_SPAZI = LSet(WS_SPAZI, 55)
        WS_PERCAMMORD = RSet("", 5)
        WS_VALAMMORD = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTC_TOTAMMORD_P), 15)
        WS_PERCAMMANT = RSet("", 5)
        WS_VALAMMANT = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTC_TOTAMMANT_P), 15)
        WS_TOTAMM = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTC_TOTAMM_P), 15)
        WS_RESDAAMM = RSet("", 15)

        WS_RIGASTA = WS_SPAZI + " " + WS_PERCAMMORD + " " + WS_VALAMMORD + " " + WS_PERCAMMANT + " " + WS_VALAMMANT + " " + WS_TOTAMM + " " + WS_RESDAAMM
        Printer.AddRow(WS_RIGASTA)

        WS_SPAZI = "    - Totali storici (Valore dei Beni " + String.Format(StampaRegistro_FORMAT_Importi, WTC_VALOREBENE) + ")"
        WS_SPAZI = LSet(WS_SPAZI, 55)

        WS_PERCAMMORD = RSet("", 5)
        WS_VALAMMORD = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTC_TOTAMMORD), 15)
        WS_PERCAMMANT = RSet("", 5)
        WS_VALAMMANT = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTC_TOTAMMANT), 15)
        WS_TOTAMM = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTC_TOTAMM), 15)
        WS_RESDAAMM = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTC_VALDAAMM), 15)
        WS_RIGASTA = WS_SPAZI + " " + WS_PERCAMMORD + " " + WS_VALAMMORD + " " + WS_PERCAMMANT + " " + WS_VALAMMANT + " " + WS_TOTAMM + " " + WS_RESDAAMM
        Printer.AddRow(WS_RIGASTA)

        WS_RIGASTA = ""
        WS_RIGASTA = WS_RIGASTA.PadLeft(132, "="c)
        Printer.AddRow(WS_RIGASTA)

        WTD_TOTAMMORD_P = WTD_TOTAMMORD_P + WTC_TOTAMMORD_P
        WTD_TOTAMMANT_P = WTD_TOTAMMANT_P + WTC_TOTAMMANT_P
        WTD_TOTAMM_P = WTD_TOTAMM_P + WTC_TOTAMM_P
        WTD_TOTAMMORD = WTD_TOTAMMORD + WTC_TOTAMMORD
        WTD_TOTAMMANT = WTD_TOTAMMANT + WTC_TOTAMMANT
        WTD_TOTAMM = WTD_TOTAMM + WTC_TOTAMM
        WTD_VALDAAMM = WTD_VALDAAMM + WTC_VALDAAMM
        WTD_VALOREBENE = WTD_VALOREBENE + WTC_VALOREBENE
    End Sub
    Public Sub StampaRegistro_TotaliDitta(ByVal Printer As ClsB_Base.Printer)
        ' WTC_OLDCAT stays empty when no asset was printed, and then the company block is skipped
        ' too.
        If WTC_OLDCAT = "" Then Exit Sub
        Printer.AddRow("")
        WS_RIGASTA = ""
        WS_RIGASTA = WS_RIGASTA.PadLeft(132, "="c)
        Printer.AddRow(WS_RIGASTA)

        WS_RIGASTA = "TOTALI DITTA "
        Printer.AddRow(WS_RIGASTA)

        WS_SPAZI = "    - Totali nel periodo " + Conv(WTC_DaData, VariantType.String) + " - " + Conv(WTC_AData, VariantType.String)
        WS_SPAZI = LSet(WS_SPAZI, 55)
        WS_PERCAMMORD = RSet("", 5)
        WS_VALAMMORD = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTD_TOTAMMORD_P), 15)
        WS_PERCAMMANT = RSet("", 5)
        WS_VALAMMANT = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTD_TOTAMMANT_P), 15)
        WS_TOTAMM = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTD_TOTAMM_P), 15)
        WS_RESDAAMM = RSet("", 15)
        WS_RIGASTA = WS_SPAZI + " " + WS_PERCAMMORD + " " + WS_VALAMMORD + " " + WS_PERCAMMANT + " " + WS_VALAMMANT + " " + WS_TOTAMM + " " + WS_RESDAAMM
        Printer.AddRow(WS_RIGASTA)

        WS_SPAZI = "    - Totali storici (Valore dei Beni " + String.Format(StampaRegistro_FORMAT_Importi, WTD_VALOREBENE) + ")"
        WS_SPAZI = LSet(WS_SPAZI, 55)

        WS_PERCAMMORD = RSet("", 5)
        WS_VALAMMORD = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTD_TOTAMMORD), 15)
        WS_PERCAMMANT = RSet("", 5)
        WS_VALAMMANT = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTD_TOTAMMANT), 15)
        WS_TOTAMM = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTD_TOTAMM), 15)
        WS_RESDAAMM = RSet(String.Format(StampaRegistro_FORMAT_Importi, WTD_VALDAAMM), 15)
        WS_RIGASTA = WS_SPAZI + " " + WS_PERCAMMORD + " " + WS_VALAMMORD + " " + WS_PERCAMMANT + " " + WS_VALAMMANT + " " + WS_TOTAMM + " " + WS_RESDAAMM
        Printer.AddRow(WS_RIGASTA)

        WS_RIGASTA = ""
        WS_RIGASTA = WS_RIGASTA.PadLeft(132, "="c)
        Printer.AddRow(WS_RIGASTA)

    End Sub

    ''' <summary>
    ''' For every asset not yet fully depreciated and inserted by DataAmm's year, it adds or updates
    ''' the row for DataAmm and saves with details. The save writes the rows, assigns movement
    ''' numbers and recomputes the flag.
    ''' </summary>
    Public Sub EseguiAmmortamentoAnnuale(ByVal DataAmm As Date, ByVal bAmmortamentoAnticipato As Boolean, Optional ByVal LabelEstr As Object = Nothing)
        Dim myReader As New DBReader()
        ' Assets already flagged as fully depreciated or sold are left out. So are those with
        ' AnnoIns later than the year of DataAmm.
        Dim sSql As String = "SELECT * FROM CE_CESPITI WHERE CE_AMMORTIZZATO = " + CSQL(False, ClsB_Base.ConvSQL.CBoolean) + " AND CE_ANNOINS <= " + CSQL(DataAmm.Year, ClsB_Base.ConvSQL.CLong) + " ORDER BY CE_COD"
        myReader.Open("", Nothing, sSql)
        While myReader.Read
            Dim CodCespite As String = Conv(myReader.FieldValue("CE_COD"), VariantType.String)
            Dim Cespite As New Cespite(CodCespite, True)
            ClsB_Base.LabelEstr_SetText(LabelEstr, "Ammortamento in corso : " + Cespite.Descrizione + " (" + CodCespite + ")")
            ' DoEvents lets the progress label repaint during the loop.
            DoEvents()
            Cespite.InsertNewAmmortamento(Conv(DataAmm, VariantType.Date), bAmmortamentoAnticipato)
            ' A failed save shows a message and the loop goes on with the next asset.
            If Cespite.Salva(, , , , True) <> 0 Then
                Messaggio("Ammortamento non eseguito : codice " + CodCespite)
            End If
        End While
        myReader.Close()
        myReader = Nothing
        ClsB_Base.LabelEstr_SetText(LabelEstr, "")
    End Sub

    ''' <summary>
    ''' Builds one accounting movement for each depreciation row dated exactly DataAmm. It reuses
    ''' the row's movement number when present, or takes and stores a new one.
    ''' </summary>
    Public Sub CreaScrittureDiAmmortamento(ByVal DataAmm As Date, Optional ByVal LabelEstr As Object = Nothing)

        Dim myReader As New DBReader()
        myReader.Open("", Nothing, "SELECT * FROM CE_AMMORTAM WHERE CE_DATA = " + CSQL(DataAmm, ConvSQL.CDate) + " ORDER BY CE_COD")

        While myReader.Read
            Dim CodCespite As String = Conv(myReader.FieldValue("CE_COD"), VariantType.String)
            Dim ProgCespite As Integer = Conv(myReader.FieldValue("CE_PROGR"), VariantType.Integer)
            Dim CodMov As Long = Conv(myReader.FieldValue("CE_RIFMOVCONT"), VariantType.Long)

            ' A row with no number gets the next "MC" counter, written into the row by CE_COD and
            ' CE_PROGR. A row that already has a number has its old movement deleted, so running
            ' again rebuilds it.
            If CodMov = 0 Then
                CodMov = LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True)
                Dim sSQL As String = "UPDATE CE_AMMORTAM SET CE_RIFMOVCONT = " + CSQL(CodMov, ConvSQL.CLong)
                sSQL = sSQL + " WHERE CE_COD = " + CSQL(CodCespite, ConvSQL.String)
                sSQL = sSQL + " AND CE_PROGR = " + CSQL(ProgCespite, ConvSQL.CLong)

                Dim Locerr As Integer = ExecuteSQL(sSQL, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", True, False)
            Else
                Dim objMC As New MovimentoContabilita(CodMov, True, Nothing, Me, Nothing, Nothing, Nothing)
                objMC.Elimina(CodMov, False, True, Nothing, True)
            End If

            ClsB_Base.LabelEstr_SetText(LabelEstr, "Cespite : " + Conv(myReader.FieldValue("CE_COD"), VariantType.String))
            Dim ValoriAm As Cespite_CalcolaAmmortamento
            ' The asset is loaded without details, only to read its category accounts. These are
            ' copied into this instance's Categoria_* fields, which the rows below read.
            Dim Cespite As New Cespite(CodCespite)

            Me.Categoria_ContoAO = Cespite.Categoria_ContoAO
            Me.Categoria_FondoAO = Cespite.Categoria_FondoAO
            Me.Categoria_ContoAA = Cespite.Categoria_ContoAA
            Me.Categoria_FondoAA = Cespite.Categoria_FondoAA

            ' Causale, competence date, registration date and both document dates are all set to
            ' DataAmm.
            Dim MC As New MovimentoContabilita(CodMov)
            MC.Causale = GBL_CAUSCONT_AMMORTAMENTO

            MC.DataComp = DataAmm
            MC.DataReg = DataAmm
            MC.NumDoc.Data = DataAmm
            MC.NumProt.Data = DataAmm

            MC.Descri = "Ammortamento Cespite cod." + Conv(myReader.FieldValue("CE_COD"), VariantType.String)

            ' The amounts come from the stored depreciation row and are not recomputed.
            ValoriAm.ValAO = Conv(myReader.FieldValue("CE_VALORE_AO"), VariantType.Double)
            ValoriAm.ValAA = Conv(myReader.FieldValue("CE_VALORE_AA"), VariantType.Double)

            ClearCollection(MC.MovimentiContabilita_Righe)
            Dim cRow As MovimentiContabilita_Riga = Nothing

            ' Each positive component adds two balancing rows: a debit on the cost account and a
            ' credit on the fund account. For example, ValAO 1200 with ValAA 0 gives two rows of
            ' 1200 each. SetDefault clears the reused row before each use.
            If ValoriAm.ValAO > 0 Then
                cRow.SetDefault()
                cRow.CodPC = Categoria_ContoAO
                cRow.ImpDare = ValoriAm.ValAO
                MC.MovimentiContabilita_Righe.Add(cRow)
                cRow.SetDefault()
                cRow.CodPC = Categoria_FondoAO
                cRow.ImpAvere = ValoriAm.ValAO
                MC.MovimentiContabilita_Righe.Add(cRow)
            End If

            If ValoriAm.ValAA > 0 Then
                cRow.SetDefault()
                cRow.CodPC = Categoria_ContoAA
                cRow.ImpDare = ValoriAm.ValAA
                MC.MovimentiContabilita_Righe.Add(cRow)
                cRow.SetDefault()
                cRow.CodPC = Categoria_FondoAA
                cRow.ImpAvere = ValoriAm.ValAA
                MC.MovimentiContabilita_Righe.Add(cRow)
            End If
            MC.Salva(True, Nothing, Nothing, 0, True)
        End While
        myReader.Close()
        myReader = Nothing
    End Sub

    ''' <summary>
    ''' A preview for part of a year: for each asset not yet fully depreciated it prints the
    ''' ordinary rate, the full-year ordinary amount, and that amount pro-rated by month. Nothing is
    ''' stored.
    ''' </summary>
    Public Sub StampaSimulataInfrannuale(ByVal DataAmm As Date, Optional ByVal LabelEstr As Object = Nothing, Optional ByVal PDF As Boolean = False)
        Dim Printer As Object

        Printer = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.BODYPrint, PDF, "", True, "ASK", "", False)
        If Printer Is Nothing Then Exit Sub

        Printer.PDoc.DocumentName = "Stampa Simulata Ammortamenti Cespiti - Data " + ConvDS(DataAmm)

        Dim Row As String = ""

        ' ConvSSFixedLength pads each heading to a fixed width so the columns line up with the
        ' data rows below.
        Row = Row + ConvSSFixedLength("Cod.", 6, False)
        Row = Row + ConvSSFixedLength("Cespite", 31, False)
        Row = Row + ConvSSFixedLength("% Amm.Ord.", 11, False)
        Row = Row + ConvSSFixedLength("   Val.Amm.Anno", 16, False)
        Row = Row + ConvSSFixedLength("Val.Amm.Periodo", 16, False)
        Printer.AddRow(Row)

        Row = ""

        Row = Row.PadLeft(132, "="c)
        Printer.AddRow(Row)

        Dim myReader As New DBReader()
        myReader.Open("", Nothing, "SELECT * FROM CE_CESPITI WHERE CE_AMMORTIZZATO = " + CSQL(False, ClsB_Base.ConvSQL.CBoolean) + " ORDER BY CE_COD")

        While myReader.Read
            Dim CodCespite As String = Conv(myReader.FieldValue("CE_COD"), VariantType.String)

            Dim Cespite As New Cespite(CodCespite, True)

            DoEvents()

            Dim ADaData As Date = Conv("31/12/" + CStr(DataAmm.Year), VariantType.Date)
            ' Computed at DataAmm itself with accelerated depreciation off, so only the ordinary
            ' part is shown. The first-year halving applies when the asset's insertion year equals
            ' DataAmm's year.
            Dim AmmProf As Cespite_CalcolaAmmortamento = Cespite.CalcolaAmmortamento(Conv(DataAmm, VariantType.Date), False)

            Dim ImpAmm As Double = AmmProf.ValAO
            ' Pro-rated by month number. For example, ValAO 1200 with DataAmm 30/09 gives 1200 × 9
            ' / 12 = 900.
            ImpAmm = ImpAmm * Month(DataAmm) / 12
            ImpAmm = Arrotonda(ImpAmm, GBL_ARROTONDAMENTO_EURO)

            Row = ""
            Row = Row + ConvSSFixedLength(Conv(myReader.FieldValue("CE_COD"), VariantType.String), 5, False) + " "
            Row = Row + ConvSSFixedLength(Conv(myReader.FieldValue("CE_DESCRI"), VariantType.String), 30, False) + " "
            Row = Row + RSet(String.Format("{0:n2}", AmmProf.PercAO), 10) + "%"
            Row = Row + RSet(String.Format("{0:n2}", AmmProf.ValAO), 15) + " "
            Row = Row + RSet(String.Format("{0:n2}", ImpAmm), 15) + " "
            Printer.AddRow(Row)

        End While
        myReader.Close()
        myReader = Nothing

        Row = ""
        Row = Row.PadLeft(132, "="c)
        Printer.AddRow(Row)

        Me.Stampa_DbClassEseguiStampa(Printer, False, True, False, True)
    End Sub

End Class
