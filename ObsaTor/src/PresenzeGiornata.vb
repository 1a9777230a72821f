''' <summary>
''' Keeps one employee's attendance day, identified by employee code and date, as in-memory row
''' lists for clocking segments, work-time segments, absences, compensations and planned times, each
''' tied to its own detail table. Load methods fill the lists with SELECTs built from a per-table
''' FROM/join and WHERE pair. Save methods write the lists back under that same filter, the clocking
''' and work-time ones after normalising times, and Delete methods remove them.
''' TrattaDettagliListaCampi is the override that maps each row type to its columns for the base
''' class. Import routines turn clock-reader files and CSV sheets into these rows.
''' </summary>
Public Class PresenzeGiornata
    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' One parsed day from a CSV sheet, held in memory until every line has been read. Each of the
    ''' two segments (suffix _1 and _2) has an entry, an exit and a shift code. The three flags
    ''' decide whether a segment becomes a clocking row, a work-time row or both. The absence and
    ''' compensation fields each produce at most one extra row for the day.
    ''' </summary>
    Public Structure PresenzeGiornata_RigaAcquisizioneDaCSV
        Dim CodDipe As String
        Dim DataGG As Date
        ''' <summary>
        ''' Entry and exit text pass through AcquisizioneDaCSV_FormatOrario, so each holds either
        ''' HH.MM or an empty string. A segment produces rows only when both its entry and exit are
        ''' five characters long.
        ''' </summary>
        Dim Ent_S_1 As String
        Dim Usc_S_1 As String
        ''' <summary>
        ''' Copied into TurnoForz on the clocking row. When it is non-empty, SaveCartellino leaves
        ''' MinCalc uncalculated for that row, because it calculates only rows with both shift codes
        ''' empty.
        ''' </summary>
        Dim Turno_1 As String
        Dim Ent_S_2 As String
        Dim Usc_S_2 As String
        Dim Turno_2 As String
        ''' <summary>
        ''' Starts True for every CSV line. The sheet's shift type L clears it and LC keeps it.
        ''' </summary>
        Dim IsCartel As Boolean
        Dim IsReper As Boolean
        ''' <summary>
        ''' Set by shift type L or LC, and also by a non-empty project or activity description, so
        ''' any line naming a project yields work-time rows.
        ''' </summary>
        Dim IsLavoraz As Boolean
        Dim Progetto As String
        Dim DescrAtt As String
        Dim Assenza As String
        ''' <summary>
        ''' Filled from the sheet, or from the employee's due minutes for the day when an absence
        ''' code is given with no minutes.
        ''' </summary>
        Dim MinutiAssenza As Integer
        Dim MinutiCompensazione As Integer
        Dim NoteCompensazione As String
    End Structure


    ''' <summary>
    ''' Employee code used by every WHERE builder and every key list. Any Load, Save or Delete call
    ''' given a non-empty code overwrites it, so later calls on the same instance then target that
    ''' employee.
    ''' </summary>
    Private _Codice As String
    ''' <summary>
    ''' The attendance day with its time part removed in the constructor. Nothing in this class
    ''' assigns it again, so an instance stays bound to one day.
    ''' </summary>
    Private DataPr As Date

    ''''''''''''''''''''''''''''''''''''''''
    '' TABELLE RIPETUTE DELLA GIORNATA    '
    ''''''''''''''''''''''''''''''''''''''''
    Private Table_Details_Cartellini As String = "CA_CARTEL"
    ''' <summary>
    ''' These names serve both as SQL table names and as the values of CurrentTableDatails that
    ''' TrattaDettagliListaCampi switches on to decide which row type to create.
    ''' </summary>
    Private Table_Details_TempiLav As String = "CA_TEMPILAV"
    Private Table_Details_Assenze As String = "ST_ASSENZE"
    Private Table_Details_Compens As String = "CA_COMPENS"
    Private Table_Details_TempiPian As String = "CA_TEMPIPIAN"
    Private Table_Details_Reper As String = "CA_REPER"


    ' DENOMINAZIONE TURNO
    Public Descri As String

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' TABELLA CARTELLINI
    Public Cartellino_Righe As New Collection
    ''' <summary>
    ''' Template row passed with Cartellino_Righe to the base read, write and list-view helpers.
    ''' LoadCartellino sizes its MinCalc_P array before each read.
    ''' </summary>
    Public Cartellino_Current As PresenzeGiornata_Cartellino
    '''''''''''''''''''''
    ' FOR CONTROL WPF LISTVIEW
    Private PresG_Cartellino_LV As Object = Nothing
    ''' <summary>
    ''' Columns shown in the bound list view. Nothing means every column, which is what a refresh
    ''' asking for all fields sets.
    ''' </summary>
    Public PresG_Cartellino_LV_SoloCampi As String() = Nothing
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' TABELLA TEMPI DI LAVORAZIONE
    Public TempiLav_Righe As New Collection
    ''' <summary>
    ''' Template row for work-time reads and writes, paired with TempiLav_Righe in every base call.
    ''' </summary>
    Public TempiLav_Current As PresenzeGiornata_TempiLav
    '''''''''''''''''''''
    ' FOR CONTROL WPF LISTVIEW
    Private PresG_TempiLav_LV As Object = Nothing
    Public PresG_TempiLav_LV_SoloCampi As String() = Nothing
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' TABELLA ASSENZE
    Public Assenze_Righe As New Collection
    Public Assenze_Current As PresenzeGiornata_Assenze
    '''''''''''''''''''''
    ' FOR CONTROL WPF LISTVIEW
    Private PresG_Assenze_LV As Object = Nothing
    Public PresG_Assenze_LV_SoloCampi As String() = Nothing
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' TABELLA COMPENSAZIONI
    Public Compens_Righe As New Collection
    Public Compens_Current As PresenzeGiornata_Compens
    '''''''''''''''''''''
    ' FOR CONTROL WPF LISTVIEW
    Private PresG_Compens_LV As Object = Nothing
    Public PresG_Compens_LV_SoloCampi As String() = Nothing
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' TABELLA TEMPI DI PIANIFICAZIONE
    Public TempiPian_Righe As New Collection
    Public TempiPian_Current As PresenzeGiornata_TempiPian
    '''''''''''''''''''''
    ' FOR CONTROL WPF LISTVIEW
    Private PresG_TempiPian_LV As Object = Nothing
    Public PresG_TempiPian_LV_SoloCampi As String() = Nothing
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' TABELLA Reperibilita'
    Public Reper_Righe As New Collection
    Public Reper_Current As PresenzeGiornata_Cartellino
    '''''''''''''''''''''
    ' FOR CONTROL WPF LISTVIEW
    Private PresG_Reper_LV_LV As Object = Nothing
    Public PresG_Reper_LV_SoloCampi As String() = Nothing
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''



    Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal DataPresenza As Date = #1/1/2000#, Optional ByVal LoadDetails As Boolean = True, Optional ByVal DG_Cartellino As Object = Nothing, Optional ByVal DG_TempiLav As Object = Nothing, Optional ByVal DG_Assenze As Object = Nothing, Optional ByVal DG_Compens As Object = Nothing, Optional ByVal DG_tempipian As Object = Nothing, Optional ByVal ListViewWpf_PresG_Cartellino As Object = Nothing, Optional ByVal ListViewWpf_PresG_TempiLav As Object = Nothing, Optional ByVal ListViewWpf_PresG_Assenze As Object = Nothing, Optional ByVal ListViewWpf_PresG_Compens As Object = Nothing, Optional ByVal ListViewWpf_PresG_TempiPian As Object = Nothing)
        ' The DG_ arguments are accepted but only the five list views are passed on to
        ' Load_Details.
        MyBase.SetPropertiesDefault()

        ' With Table empty, Salva ends in the base stop step without writing a master row of its
        ' own; all data lives in the detail tables.
        Table = "" ' A VUOTO PER GESTIRE QUESTA TABELLA A DETTAGLI

        _Codice = CodInput
        ' Only the calendar date is kept, so a time passed with DataPresenza never reaches the
        ' WHERE clauses or the key lists built later.
        DataPr = DataPresenza.Date

        DescrizioneOggettoDBClass = "Giornata Presenze Codice " + _Codice + " Del " + ClsB_Base.Global.Conv(DataPr, VariantType.String)

        Dim DatiIN As New LormeTo.Dipendente(_Codice, False)

        ' Details are read only when the employee lookup returns a non-empty DatiAnag.RagSoc. An
        ' unknown code leaves every list empty, and so does LoadDetails set to False until
        ' Load_Details or a Load method is called.
        If DatiIN.DatiAnag.RagSoc <> "" Then
            '''''''''''''''''''''''''''
            ' Leggo tutte le righe delle tabelle dettagliate in base al codice e alla data

            If LoadDetails Then
                Load_Details(ListViewWpf_PresG_Cartellino, ListViewWpf_PresG_TempiLav, ListViewWpf_PresG_Assenze, ListViewWpf_PresG_Compens, ListViewWpf_PresG_TempiPian)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the clocking, work-time, absence and compensation tables with all columns, then binds
    ''' each list view that was supplied. Planned times are not read here.
    ''' </summary>
    Public Sub Load_Details(Optional ByVal ListViewWpf_PresG_Cartellino As Object = Nothing, Optional ByVal ListViewWpf_PresG_TempiLav As Object = Nothing, Optional ByVal ListViewWpf_PresG_Assenze As Object = Nothing, Optional ByVal ListViewWpf_PresG_Compens As Object = Nothing, Optional ByVal ListViewWpf_PresG_TempiPian As Object = Nothing)
        ''''''''''''''''''''''''''
        ' TABELLA CARTELLINI
        LoadCartellino()

        ''''''''''''''''''''''''''
        ' TABELLA TEMPI DI LAVORAZIONE
        LoadTempiLav()

        ''''''''''''''''''''''''''
        ' TABELLA ASSENZE
        LoadAssenze()

        ''''''''''''''''''''''''''
        ' TABELLA COMPENSAZIONE
        LoadCompens()

        '''''''''''''''''''''''''''''''
        ' IMPOSTA 
        If ListViewWpf_PresG_Cartellino IsNot Nothing Then
            ' Passing False for ReloadDataSetOnly makes the refresh query its table again with the
            ' display column list. The rows just loaded are replaced by that second read.
            PresG_Cartellino_LV = ListViewWpf_PresG_Cartellino
            RefreshListView_Cartellino(False, False)
        End If

        If ListViewWpf_PresG_TempiLav IsNot Nothing Then
            PresG_TempiLav_LV = ListViewWpf_PresG_TempiLav
            RefreshListView_TempiLav(False, False)
        End If

        If ListViewWpf_PresG_Assenze IsNot Nothing Then
            PresG_Assenze_LV = ListViewWpf_PresG_Assenze
            RefreshListView_Assenze(False, False)
        End If

        If ListViewWpf_PresG_Compens IsNot Nothing Then
            PresG_Compens_LV = ListViewWpf_PresG_Compens
            RefreshListView_Compens(False, False)
        End If

        ' No read of the planned-times table happens in this method, so this view shows whatever
        ' LoadTempiPian last put into TempiPian_Righe, which is empty for a fresh instance.
        If ListViewWpf_PresG_TempiPian IsNot Nothing Then
            PresG_TempiPian_LV = ListViewWpf_PresG_TempiPian
            RefreshListView_TempiPian(False, False)
        End If
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' -------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Questa procedura ricarica le righe della tabella dettagli e aggiorna i dati in Listview WPF
    ''' se non specificato diversamente in Listview_SoloCampi le colonne sono quelle dichiarate
    ''' </summary>
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub RefreshListView_Cartellino(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        ' With TuttiICampi the select list stays * and SoloCampi is cleared so the view shows
        ' everything. Otherwise the view shows only the listed columns, and the SELECT asks for
        ' all clocking columns plus TU_TURNI.TU_DESCRI from the joined shift table.
        Dim EleCampi As String = "*"

        If PresG_Cartellino_LV IsNot Nothing Then    ' !!!!!! LISTVIEW WPF !!!!!!!!!!!!
            If TuttiICampi Then
                PresG_Cartellino_LV_SoloCampi = Nothing
            Else
                Dim ArrayCampi As String() = _
                {"CA_ENT_STRING" _
                    , "CA_USC_STRING" _
                    , "CA_TURNO" _
                    , "TU_DESCRI" _
                    , "CA_MINCALC" _
                    , "CA_TAGLIOENT_FORZ_STRING" _
                    , "CA_TAGLIOUSC_FORZ_STRING" _
                    , "CA_TURNO_FORZ" _
        }
                ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                EleCampi = Table_Details_Cartellini & ".*, TU_TURNI.TU_DESCRI"
                ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                PresG_Cartellino_LV_SoloCampi = ArrayCampi
            End If

            ' True only re-binds the rows already in memory. False queries the table first, and
            ' any in-memory edits not yet saved are lost.
            If ReloadDataSetOnly = False Then
                ' PRELEVA DAL DB
                IgnoreLinkTableDetails = False ' VOGLIO CHE VENGANO LETTE ANCHE LE TABELLE DI LINK 
                ' The empty code keeps _Codice. Because LoadCartellino can call SaveCartellino
                ' when time text needed reformatting, a refresh can also write to the database.
                LoadCartellino("", EleCampi)
            End If

            ' CARICA SU DATAGRID WFP
            LoadWPFListView_Details(PresG_Cartellino_LV, Cartellino_Righe, Cartellino_Current, PresG_Cartellino_LV_SoloCampi, ReloadDataSetOnly)
        End If

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' -------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Questa procedura ricarica le righe della tabella dettagli e aggiorna i dati in Listview WPF
    ''' se non specificato diversamente in Listview_SoloCampi le colonne sono quelle dichiarate
    ''' </summary>
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub RefreshListView_TempiLav(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        ' Same pattern as the clocking refresh, with the project description as the extra joined
        ' column.
        Dim EleCampi As String = "*"

        If PresG_TempiLav_LV IsNot Nothing Then    ' !!!!!! LISTVIEW WPF !!!!!!!!!!!!
            If TuttiICampi Then
                PresG_TempiLav_LV_SoloCampi = Nothing
            Else
                ' TA_DESCRI here is the project description from TA_PROGETTI, supplied by the join
                ' built in ComponiFromJoinTempiLav.
                Dim ArrayCampi As String() = _
                {"TL_ENT_STRING" _
                    , "TL_USC_STRING" _
                    , "TL_MINCALC" _
                    , "TL_PROGETTO" _
                    , "TA_DESCRI" _
                    , "TL_DESCRATT" _
        }
                ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                EleCampi = Table_Details_TempiLav & ".*, TA_DESCRI"
                ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                PresG_TempiLav_LV_SoloCampi = ArrayCampi
            End If

            If ReloadDataSetOnly = False Then
                ' PRELEVA DAL DB
                IgnoreLinkTableDetails = False ' VOGLIO CHE VENGANO LETTE ANCHE LE TABELLE DI LINK 
                ' A reload can trigger SaveTempiLav, which recalculates MinCalc for every row
                ' before writing.
                LoadTempiLav("", EleCampi)
            End If

            ' CARICA SU DATAGRID WFP
            LoadWPFListView_Details(PresG_TempiLav_LV, TempiLav_Righe, TempiLav_Current, PresG_TempiLav_LV_SoloCampi, ReloadDataSetOnly, "SHIFT")
        End If

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' -------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Questa procedura ricarica le righe della tabella dettagli e aggiorna i dati in Listview WPF
    ''' se non specificato diversamente in Listview_SoloCampi le colonne sono quelle dichiarate
    ''' </summary>
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub RefreshListView_Assenze(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        ' Same pattern again, with the absence description as the extra joined column.
        Dim EleCampi As String = "*"

        If PresG_Assenze_LV IsNot Nothing Then    ' !!!!!! LISTVIEW WPF !!!!!!!!!!!!
            If TuttiICampi Then
                PresG_Assenze_LV_SoloCampi = Nothing
            Else
                ' TA_DESCRI here comes from TA_ASSENZE, not from the project table used by the
                ' work-time view, even though the column name is the same.
                Dim ArrayCampi As String() = {"AS_ASSENZA" _
                    , "TA_DESCRI" _
                    , "AS_MINUTI" _
                    }
                ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                EleCampi = Table_Details_Assenze & ".*, TA_DESCRI"
                ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                PresG_Assenze_LV_SoloCampi = ArrayCampi
            End If

            If ReloadDataSetOnly = False Then
                ' PRELEVA DAL DB
                IgnoreLinkTableDetails = False ' VOGLIO CHE VENGANO LETTE ANCHE LE TABELLE DI LINK 
                ' Absences are read without any reformat step, so this reload never writes.
                LoadAssenze("", EleCampi)
            End If

            ' CARICA SU DATAGRID WFP
            LoadWPFListView_Details(PresG_Assenze_LV, Assenze_Righe, Assenze_Current, PresG_Assenze_LV_SoloCampi, ReloadDataSetOnly, "CTRL")
        End If
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' -------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Questa procedura ricarica le righe della tabella dettagli e aggiorna i dati in Listview WPF
    ''' se non specificato diversamente in Listview_SoloCampi le colonne sono quelle dichiarate
    ''' </summary>
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub RefreshListView_Compens(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        ' This refresh never queries the database, whatever ReloadDataSetOnly says. It only
        ' rebuilds the column list and binds the rows LoadCompens last read.
        Dim EleCampi As String = "*"

        If PresG_Compens_LV IsNot Nothing Then    ' !!!!!! LISTVIEW WPF !!!!!!!!!!!!
            If TuttiICampi Then
                PresG_Compens_LV_SoloCampi = Nothing
            Else
                Dim ArrayCampi As String() = {"CO_NOTE" _
                    , "CO_MINUTI" _
                    }
                ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                EleCampi = Table_Details_Compens & ".*"
                ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                PresG_Compens_LV_SoloCampi = ArrayCampi
            End If

            ' CARICA SU DATAGRID WFP
            LoadWPFListView_Details(PresG_Compens_LV, Compens_Righe, Compens_Current, PresG_Compens_LV_SoloCampi, ReloadDataSetOnly, "ALT")
        End If
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' -------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Questa procedura ricarica le righe della tabella dettagli e aggiorna i dati in Listview WPF
    ''' se non specificato diversamente in Listview_SoloCampi le colonne sono quelle dichiarate
    ''' </summary>
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub RefreshListView_TempiPian(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim EleCampi As String = "*"

        ' Like the compensation refresh, this one only binds rows already in TempiPian_Righe and
        ' never queries the table.
        If PresG_TempiPian_LV IsNot Nothing Then    ' !!!!!! LISTVIEW WPF !!!!!!!!!!!!
            If TuttiICampi Then
                PresG_TempiPian_LV_SoloCampi = Nothing
            Else
                Dim ArrayCampi As String() = { _
                    "TP_ORAINIZ_S" _
                    , "TP_MINUTI" _
                    , "TP_PROGETTO" _
                    , "TP_ATTIVITA" _
                    , "TP_NOTE" _
                }
                ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                EleCampi = Table_Details_TempiPian & ".*"
                ' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                PresG_TempiPian_LV_SoloCampi = ArrayCampi
            End If

            ' CARICA SU DATAGRID WFP
            LoadWPFListView_Details(PresG_TempiPian_LV, TempiPian_Righe, TempiPian_Current, PresG_TempiPian_LV_SoloCampi, ReloadDataSetOnly)
        End If
    End Sub


    ''' <summary>
    ''' Read by every WHERE builder and key list, so they always use the latest value of _Codice.
    ''' </summary>
    Public ReadOnly Property Codice As String
        Get
            Return _Codice
        End Get
    End Property

    ''' <summary>
    ''' Nothing is written unless SaveDetails is True. With the default only the base stop step runs
    ''' with the current error value.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "", Optional ByVal SaveDetails As Boolean = False) As Integer

        ' if = "" ESEGUE DEFAULT
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        ' Each save's result is combined into DBCLASS_ULTERR through SommaErrore, so a failure in
        ' one table does not stop the later saves. Each Save method keeps _Codice when given an
        ' empty code, so passing CodInput again is harmless.
        If SaveDetails Then
            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, SaveCartellino(CodInput))
            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, SaveTempiLav(CodInput))
            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, SaveAssenze(CodInput))
            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, SaveCompens(CodInput))
        End If

        '''''''''''''''''''''''''''''''''
        ' NON SALVO UNA TABELLA DB

        Return MyBase.Salva_Stop(DBCLASS_ULTERR)

    End Function

    ''' <summary>
    ''' Maps _Codice to the TU_COD key field, length 3, for the base class's key handling.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        MyBase.TrattaCampi(TIPO, ListPrimaryKeys _
                           , "TU_COD", _Codice, "", 3, "Codice" _
                           )

    End Sub

    ''' <summary>
    ''' Maps Descri to TU_DESCRI, length 30, for the base class's field handling.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        MyBase.TrattaCampi(TIPO, ListFields _
                           , "TU_DESCRI", Descri, "", 30, "Descrizione Turno" _
                           )
    End Sub

    ''' <summary>
    ''' Clears the validation state and returns 0 on every call, because ValidateOnError is set to
    ''' False just before it is tested.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If ValidateOnError Then
            Return ClsB_Base.ErrInt.NoValidate
        End If
        Return 0
    End Function

    ''' <summary>
    ''' An empty employee code makes the save fail with DbCommandFailed; any other code passes this
    ''' step.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If _Codice = "" Then
            Return ClsB_Base.ErrInt.DbCommandFailed
        End If
        Return 0
    End Function

    ' 907 24/11/2015
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        ' Without a ValueType the row object decides the mapping. A missing object is first
        ' created according to CurrentTableDatails, then its runtime type name is used.
        If ValueType = "" Then

            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Cartellini
                        CurrentObject = New PresenzeGiornata_Cartellino
                    Case Table_Details_TempiLav
                        CurrentObject = New PresenzeGiornata_TempiLav
                    Case Table_Details_Assenze
                        CurrentObject = New PresenzeGiornata_Assenze
                    Case Table_Details_Compens
                        CurrentObject = New PresenzeGiornata_Compens
                    Case Table_Details_TempiPian
                        CurrentObject = New PresenzeGiornata_TempiPian
                    Case Else
                        ' An unknown table is reported as a developer error and CurrentObject
                        ' stays Nothing. ValueType then stays empty and the call ends in Case
                        ' Else.
                        ClsB_Base.Global.ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ClsB_Base.ErrInt.Developer, "Tabella dettagli non definita (" + ClsB_Base.Global.Conv(CurrentTableDatails, VariantType.String) + ")")
                End Select
            End If

            If CurrentObject IsNot Nothing Then
                ValueType = CurrentObject.GetType.ToString
            End If
        End If

        ' Only the text after the first dot is compared. For example, Ns.PresenzeGiornata_Assenze
        ' becomes PresenzeGiornata_Assenze. A name without a dot is used whole, and a name with
        ' two or more dots keeps part of its prefix and so falls to Case Else.
        Dim Pos As Integer = InStr(ValueType, ".")
        Dim ValueTypeN = ValueType
        If Pos > 0 Then
            ValueTypeN = Mid(ValueType, Pos + 1)
        End If
        Select Case ValueTypeN
            Case "PresenzeGiornata_Cartellino"
                ' -------------
                Dim Current As PresenzeGiornata_Cartellino = CurrentObject
                ' Setting CurrentTableDatails here keeps the base helpers pointed at this row's
                ' table, even when the caller passed an explicit ValueType.
                CurrentTableDatails = Table_Details_Cartellini

                ''''''''''' FORZATURA MINUTI CALCOLATI PER = 0
                ReDim Preserve Current.MinCalc_P(5)
                ''''''''''''''''''''''''''''''''''''''''''''''''

                ' --- INSERISCO COME CHIAVE ANCHE IL CAMPO CODDIP. SERVE PER LA LETTURA DELLA TABELLA DI LINK
                If TIPO = ClsB_Base.DBClass.TipoTrattaCampi.CopyFromDB Then
                    ' Rows carry no employee or date of their own. On writing, those values come
                    ' from the key lists built in the Save methods, so these two fields are listed
                    ' only when copying from the database.
                    Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                           , "CA_CODDIP", Nothing, Nothing, 10, "?" _
                           )
                    Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                           , "CA_DATA", Nothing, Nothing, 10, "?" _
                           )
                End If


                ' Each time is mapped twice, as the time value (CA_ENT) and as its HH.MM text
                ' (CA_ENT_STRING). LoadCartellino and SaveCartellino keep the two in step.
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_ENT", Current.Ent, ClsB_Base.Global.ConvSO("00.00"), 32000, "" _
                        )

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_ENT_STRING", Current.Ent_S, "00.00", 7, "Ora Entrata" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_ENT_MODMAN", Current.Ent_ModMan, True, 32000, "" _
                        )

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_USC", Current.Usc, ClsB_Base.Global.ConvSO("00.00"), 32000, "" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_USC_STRING", Current.Usc_S, "00.00", 7, "Ora Uscita" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_USC_MODMAN", Current.Usc_ModMan, True, 32000, "" _
                        )

                ' The calculated shift code. Its description TU_DESCRI, mapped next with TU_TURNI
                ' as its source, is filled only when the read included that joined table.
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_TURNO", Current.Turno, "", 3, "Cod.Turno Calcolato" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TU_DESCRI", Current.Turno_Desc, "", 25, "Turno Calcolato", "TU_TURNI" _
                        , , True _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_MINCALC", Current.MinCalc, 0, 5, "Minuti Lavorati" _
                        )
                ' After the ReDim Preserve above, MinCalc_P has indices 0 to 5, so indices 1 to 4
                ' map to the P1 to P4 columns without going out of range.
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_MINCALC_P1", Current.MinCalc_P(1), 0, 32000, "" _
                        )

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_MINCALC_P2", Current.MinCalc_P(2), 0, 32000, "" _
                        )
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_MINCALC_P3", Current.MinCalc_P(3), 0, 32000, "" _
                        )
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_MINCALC_P4", Current.MinCalc_P(4), 0, 32000, "" _
                        )
                ' The P5 column carries the on-call flag from IsReper, with False as default, not
                ' a minute value. This matches what AcquisizioneTimbrature_InsertCartel writes
                ' into that column.
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_MINCALC_P5", Current.IsReper, False, 32000, "Reperibilità" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_TAGLIOENT_FORZ", Current.TaglioEnt_Forz, ClsB_Base.Global.ConvSO("00.00"), 32000, "" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_TAGLIOENT_FORZ_STRING", Current.TaglioEnt_Forz_S, "00.00", 7, "Taglio Entrata" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_TAGLIOUSC_FORZ", Current.TaglioUsc_Forz, ClsB_Base.Global.ConvSO("00.00"), 32000, "" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_TAGLIOUSC_FORZ_STRING", Current.TaglioUsc_Forz_S, "00.00", 7, "Taglio Uscita" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CA_TURNO_FORZ", Current.TurnoForz, "", 3, "Cod.Turno Forzato" _
                        )

                ' Assigned back through the ByRef parameter, so the caller receives the filled or
                ' newly created row.
                CurrentObject = Current
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Case "PresenzeGiornata_TempiLav"
                ' -------------
                Dim Current As PresenzeGiornata_TempiLav = CurrentObject
                ' Work-time rows are mapped the same way as clocking rows, without shift fields
                ' but with project, activity, clock and cause.
                CurrentTableDatails = Table_Details_TempiLav
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' --- INSERISCO COME CHIAVE ANCHE IL CAMPO CODDIP. SERVE PER LA LETTURA DELLA TABELLA DI LINK

                If TIPO = ClsB_Base.DBClass.TipoTrattaCampi.CopyFromDB Then
                    Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                           , "TL_CODDIP", Nothing, Nothing, 10, "?" _
                           )
                    Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                           , "TL_DATA", Nothing, Nothing, 10, "?" _
                           )
                End If

                ' Times are again paired as value and HH.MM text. SaveTempiLav rebuilds the value
                ' from the text before writing.
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_ENT", Current.Ent, ClsB_Base.Global.ConvSO("00.00"), 32000, "" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_ENT_STRING", Current.Ent_S, "00.00", 7, "Ora Inizio" _
                        )

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_ENT_MODMAN", Current.Ent_ModMan, True, 32000, "" _
                        )
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_USC", Current.Usc, ClsB_Base.Global.ConvSO("00.00"), 32000, "" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_USC_STRING", Current.Usc_S, "00.00", 7, "Ora Fine" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_USC_MODMAN", Current.Usc_ModMan, True, 32000, "" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_MINCALC", Current.MinCalc, 0, 5, "Minuti Lavorati" _
                        )
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_PROGETTO", Current.Progetto, "", 10, "Cod.Progetto" _
                        )
                ' The project description from TA_PROGETTI, supplied by the join in
                ' ComponiFromJoinTempiLav, follows the project code.
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TA_DESCRI", Current.Progetto_Desc, "", 15, "Progetto", "TA_PROGETTI", , True _
                        )
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_DESCRATT", Current.DescrAtt, "", 50, "Descrizione Attività" _
                        )

                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_OROLOGIO", Current.Orologio, "", 32000, "" _
                        )
                '
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TL_CAUSALE", Current.Causale, "", 32000, "" _
                        )

                CurrentObject = Current
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Case "PresenzeGiornata_Assenze"
                ' -------------
                Dim Current As PresenzeGiornata_Assenze = CurrentObject
                CurrentTableDatails = Table_Details_Assenze
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' --- INSERISCO COME CHIAVE ANCHE IL CAMPO CODDIP. SERVE PER LA LETTURA DELLA TABELLA DI LINK

                If TIPO = ClsB_Base.DBClass.TipoTrattaCampi.CopyFromDB Then
                    Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                           , "AS_CODDIP", Nothing, Nothing, 10, "?" _
                           )
                    Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                           , "AS_DATA", Nothing, Nothing, 10, "?" _
                           )
                End If

                ' AS_ASSENZA is the absence code. The TA_DESCRI mapped after it comes from
                ' TA_ASSENZE through the join in ComponiFromJoinAssenze.
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "AS_ASSENZA", Current.Assenza, "", 4, "Cod.Assenza" _
                        )
                ''''''''''''''''''''''
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TA_DESCRI", Current.Assenza_Desc, "", 15, "Assenza", "TA_ASSENZE", , True _
                        )

                ''''''''''''''''''''''

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                            , "AS_MINUTI", Current.Minuti, 0, 10, "Minuti Assenza" _
                            )

                CurrentObject = Current
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Case "PresenzeGiornata_Compens"
                ' -------------
                Dim Current As PresenzeGiornata_Compens = CurrentObject
                CurrentTableDatails = Table_Details_Compens
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' --- INSERISCO COME CHIAVE ANCHE IL CAMPO CODDIP. SERVE PER LA LETTURA DELLA TABELLA DI LINK

                If TIPO = ClsB_Base.DBClass.TipoTrattaCampi.CopyFromDB Then
                    Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                           , "CO_CODDIP", Nothing, Nothing, 10, "?" _
                           )
                    Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                           , "CO_DATA", Nothing, Nothing, 10, "?" _
                           )
                End If

                ' Compensations have only a note and a minute count besides the keys; no joined
                ' column is mapped.
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "CO_NOTE", Current.Note, "", 32000, "Note" _
                        )
                ''''''''''''''''''''''

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                            , "CO_MINUTI", Current.Minuti, 0, 10, "Minuti Compensazione" _
                            )

                CurrentObject = Current
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Case "PresenzeGiornata_TempiPian"
                ' -------------
                Dim Current As PresenzeGiornata_TempiPian = CurrentObject
                CurrentTableDatails = Table_Details_TempiPian
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' --- INSERISCO COME CHIAVE ANCHE IL CAMPO CODDIP. SERVE PER LA LETTURA DELLA TABELLA DI LINK

                If TIPO = ClsB_Base.DBClass.TipoTrattaCampi.CopyFromDB Then
                    Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                           , "TP_CODDIP", Nothing, Nothing, 10, "?" _
                           )
                    Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                           , "TP_DATA", Nothing, Nothing, 10, "?" _
                           )
                End If

                ' The start is stored only as text here, with no paired time value and no
                ' normalisation step.
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_ORAINIZ_S", Current.OraIniz_S, "", 32000, "Ora Inizio" _
                        )

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_MINUTI", Current.Minuti, 0, 10, "Minuti Tempi Pianazione" _
                        )

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_CAUSALE", Current.Causale, "", 4, "Causale" _
                        )

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_PROGETTO", Current.Progetto, "", 10, "Progetto" _
                        )

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_ATTIVITA", Current.Attivita, "", 100, "Attività" _
                        )
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_NOTE", Current.Note, "", 32000, "Note" _
                        )
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_CODCLI", Current.CodCli, "", 5, "Cod.Cliente" _
                        )
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_CODATT", Current.CodAtt, "", 2, "Cod.Attività" _
                        )

                ' New rows default to confirmed.
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_CONFERMATO", Current.Confermato, True, 10, "Confermato" _
                        )


                ' Default start and end are built by appending 08.00 and 18.00 to DataPr's string
                ' form and converting back. A planned row without its own values therefore
                ' defaults to that day from 08.00 to 18.00.
                Dim DataDaInit As Date = ClsB_Base.Global.Conv(ClsB_Base.Global.Conv(DataPr, VariantType.String) + " 08.00", VariantType.Date)
                Dim DataAFin As Date = ClsB_Base.Global.Conv(ClsB_Base.Global.Conv(DataPr, VariantType.String) + " 18.00", VariantType.Date)

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_DATAORA_INIZ", Current.DataIniz, DataDaInit, 10, "Data Inizio" _
                        )

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_DATAORA_FINE", Current.DataFine, DataAFin, 10, "Data Fine" _
                        )

                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_TARGA", Current.Targa, "", 15, "Targa" _
                        )
                Me.TrattaDettagliCampi(TIPO, ListFields_Details _
                        , "TP_SEDE", Current.Sede, "", 32000, "Sede del corso" _
                        )

                CurrentObject = Current
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Case Else
                ' Any unmatched type name, including the empty one left when no object could be
                ' created, falls back to the base mapping.
                MyBase.TrattaDettagliListaCampi_TabellaBase(TIPO)
        End Select

    End Sub

    ''' <summary>
    ''' Export is not supported for this class. The call only shows a message and leaves DS
    ''' untouched.
    ''' </summary>
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As System.Data.DataSet)
        ClsB_Base.Global.Messaggio("Esportazione Presenze non gestito", "", True, False, False)  ' 1047 08/02/2016
    End Sub

    Public Function Elimina(ByVal CodInput As String, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer

        MyBase.Elimina_Start(LabelValidate)

        ' Unlike the Load, Save and Delete methods, the code is assigned here even when empty.
        _Codice = CodInput

        Dim Commitinmio As Boolean = True

        ' All five tables are deleted in turn, even after one fails, because each result is only
        ' added into DBCLASS_ULTERR.
        DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, DeleteCartellino(_Codice))
        DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, DeleteTempiLav(_Codice))
        DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, DeleteAssenze(_Codice))
        DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, DeleteCompens(_Codice))
        DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, DeleteTempiPian(_Codice))


        ' A positive total rolls the deletes back and returns the base error. Otherwise they are
        ' committed together.
        If DBCLASS_ULTERR > 0 Then
            MyBase.Rollback()
            Return MyBase.DBClassErrore(DBCLASS_ULTERR)
        End If

        MyBase.Commit()

        Return DBCLASS_ULTERR

    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   CARTELLINI
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub LoadCartellino(Optional ByVal CodInput As String = "", Optional ByVal EleCampi As String = "*")
        ' Reads the day's clocking rows in CA_PROGR order. It then rebuilds each row's HH.MM text
        ' from its time values and, if any text changed, saves the rows straight back.
        Try
            If CodInput <> "" Then
                _Codice = CodInput
            End If

            ' The template row gets MinCalc_P sized to indices 0 to 5 before the read, matching
            ' the slots the field map uses.
            ReDim Cartellino_Current.MinCalc_P(5)

            Dim SQLSel As String = ""
            ' With the default list this produces SELECT * FROM followed by the table or join,
            ' then the WHERE on CA_CODDIP and CA_DATA, ordered by CA_PROGR.
            SQLSel = SQLSel & "SELECT " & EleCampi & " " & ComponiFromJoinCartellino() & WhereCartellino() & " ORDER BY CA_PROGR"

            MyBase.ReadTableDetails(SQLSel, Cartellino_Righe, Cartellino_Current, Table_Details_Cartellini)

            Dim AggiornaFormatoOrario As Boolean = False
            Dim TmpColl As New Collection
            ' The rows are gathered into a new collection that then replaces Cartellino_Righe, so
            ' the list keeps the rebuilt text.
            For Each rowTMPColl As PresenzeGiornata_Cartellino In Cartellino_Righe

                Dim RigaLetta As PresenzeGiornata_Cartellino = rowTMPColl

                rowTMPColl.Ent_S = ClsB_Base.Global.ConvOS(rowTMPColl.Ent)
                rowTMPColl.TaglioEnt_Forz_S = ClsB_Base.Global.ConvOS(rowTMPColl.TaglioEnt_Forz)
                ' The text as read is compared with the text rebuilt from the time value. A single
                ' difference anywhere sets the flag, and then the whole day is rewritten.
                If RigaLetta.Ent_S <> rowTMPColl.Ent_S Or RigaLetta.TaglioEnt_Forz_S <> rowTMPColl.TaglioEnt_Forz_S Then
                    AggiornaFormatoOrario = True
                End If

                rowTMPColl.Usc_S = ClsB_Base.Global.ConvOS(rowTMPColl.Usc)
                rowTMPColl.TaglioUsc_Forz_S = ClsB_Base.Global.ConvOS(rowTMPColl.TaglioUsc_Forz)
                If RigaLetta.Usc_S <> rowTMPColl.Usc_S Or RigaLetta.TaglioUsc_Forz_S <> rowTMPColl.TaglioUsc_Forz_S Then
                    AggiornaFormatoOrario = True
                End If

                TmpColl.Add(rowTMPColl)
            Next
            Cartellino_Righe = TmpColl

            ' SaveCartellino also recalculates MinCalc for rows without shift codes, so a plain
            ' load can change stored minute counts as well as text.
            If AggiornaFormatoOrario Then
                SaveCartellino()
            End If
        Catch ex As Exception
            Dim NewErr As New ClsB_Base.Errore

            ' Read errors are reported, not rethrown. The list keeps whatever state it had when
            ' the exception occurred.
            NewErr.ManagedInternalError("", Me.GetType.ToString, ClsB_Base.ErrInt.DbSelectFailed, "Errore sulla lettura del cartellino. " & DescrizioneOggettoDBClass)
        End Try
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ComponiFromJoinCartellino() As String
        ' The base helper decides whether to add the TU_TURNI join on CA_TURNO = TU_COD. Whatever
        ' table text it returns is placed after FROM.
        Dim T1 As String = Table_Details_Cartellini
        T1 = MyBase.ComponiFromJoin_TestLinkTable_Details(Table_Details_Cartellini, T1, "TU_TURNI", Table_Details_Cartellini & ".CA_TURNO = TU_TURNI.TU_COD", True)
        Dim Cmd As String = "FROM " & T1

        Return Cmd
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function WhereCartellino() As String
        ' Starts with a space so it can be appended straight after the FROM text, and values pass
        ' through CSQL for SQL formatting. Save and Delete use the same builder, so read, write
        ' and delete cover the same rows.
        Return " WHERE " & Table_Details_Cartellini & ".CA_CODDIP = " & ClsB_Base.DBFunct.CSQL(Codice, ClsB_Base.ConvSQL.Stringa) & " AND " & Table_Details_Cartellini & ".CA_DATA = " & ClsB_Base.DBFunct.CSQL(DataPr.Date, ClsB_Base.ConvSQL.Data)
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function DeleteCartellino(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        Dim Wh As String = WhereCartellino()

        ' Removes every clocking row of this employee and day, with the message text handed to the
        ' base delete.
        Return MyBase.DeleteRecordsDetails(Table_Details_Cartellini, Wh, "Dettagli non eliminati")
    End Function

    '################################################
    '### Verifica se il dipendente è in servizio
    '################################################
    Public Function IsInServizio() As Boolean
        ' Starts True. The day counts as in service unless the employee is unknown, was hired
        ' after DataPr, or left before it.
        Dim Ok As Boolean = True
        Try
            Dim DipeX As New LormeTo.Dipendente(_Codice, False)

            If DipeX.DatiAnag.RagSoc <> "" Then
                ' In Servizio
                Dim dInServ = DipeX.DataAss

                Dim dFineServ = DipeX.DataDim

                ' Both bounds are inclusive, so a hire or leaving date equal to DataPr keeps Ok
                ' True.
                If dInServ > DataPr Then
                    Ok = False
                End If

                If dFineServ < DataPr Then
                    Ok = False
                End If
            Else
                Ok = False
            End If

        Catch ex As Exception

        End Try

        ' If the lookup throws, whatever Ok held is returned, which is True unless a check had
        ' already failed.
        Return Ok
    End Function
    '################################################
    '### Torna la stringa della Giornata formattata
    '################################################
    Public Function GetPresenzePerRegistro() As String
        ' Builds one string of worked minutes, absence minutes and a note listing clocking
        ' segments and absence descriptions.
        Dim ValRit As String = ""

        Dim TotCalc As Integer = 0
        Dim TotAss As Integer = 0
        ' The note starts with two spaces, and each item appends a three-character separator that
        ' is trimmed off at the end.
        Dim NoteAssenze As String = "  "

        Try


            ' CARTELLINI
            Dim RigaCartellino As PresenzeGiornata_Cartellino
            Dim RigaReper As PresenzeGiornata_Reper
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            For Each RigaCartellino In Cartellino_Righe
                ' Each segment adds its entry-exit pair, so one segment from 08.00 to 12.00 gives
                ' two spaces, 08.00-12.00 and the separator before trimming.
                NoteAssenze &= ClsB_Base.Global.ConvOS(RigaCartellino.Ent) & "-" & ClsB_Base.Global.ConvOS(RigaCartellino.Usc) & " / "

                TotCalc += RigaCartellino.MinCalc
            Next
            ' On-call rows add their pair and minutes exactly as clocking rows do.
            For Each RigaReper In Reper_Righe
                NoteAssenze &= ClsB_Base.Global.ConvOS(RigaReper.Ent) & "-" & ClsB_Base.Global.ConvOS(RigaReper.Usc) & " / "

                TotCalc += RigaReper.MinCalc
            Next

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim RigaAssenza As PresenzeGiornata_Assenze
            For Each RigaAssenza In Assenze_Righe
                ' The absence description is looked up by code through LormeTo.Gea.GetAssenze,
                ' once per absence row.
                Dim RecAssX As LormeTo.Assenze = LormeTo.Gea.GetAssenze(RigaAssenza.Assenza)

                NoteAssenze &= RecAssX.Descri & " / "

                TotAss += RigaAssenza.Minuti
            Next

            ' The two totals are formatted by ConvMinutiS and placed before the note with nothing
            ' between them.
            ValRit &= ClsB_Base.Global.ConvMinutiS(TotCalc) 'Lavorato
            ValRit &= ClsB_Base.Global.ConvMinutiS(TotAss) 'Assenza

            ' With no items the note is just the two spaces, length 2, so nothing is appended.
            ' Otherwise the last three characters, the final separator, are dropped.
            If Len(NoteAssenze) > 3 Then
                ValRit &= Mid(NoteAssenze, 1, Len(NoteAssenze) - 3)
            End If

        Catch ex As Exception

        End Try

        ' An exception returns whatever had been built before it.
        Return ValRit

    End Function


    ''' <summary>
    ''' Adds or updates one absence for the day, then rewrites the whole absence list.
    ''' </summary>
    Public Sub InserisciAssenza(ByVal CodAssenza As String, Optional ByVal MinutiAssenza As Integer = 0)
        Try
            ' An empty code does nothing.
            If ClsB_Base.Global.Conv(CodAssenza, VariantType.String) = "" Then Exit Sub

            Dim DipeX As New LormeTo.Dipendente(_Codice, False)

            ' With no minutes given, the employee's due minutes for DataPr are used. For example,
            ' a due day of 480 minutes gives a 480-minute absence. If both are zero nothing is
            ' recorded.
            Dim MinDaFare As Integer = DipeX.MinutiDaFare(DataPr)
            If MinutiAssenza = 0 And MinDaFare > 0 Then
                MinutiAssenza = MinDaFare
            End If

            If MinutiAssenza = 0 Then Exit Sub

            Dim TmpColl As New Collection

            Dim EseguiIns As Boolean = False

            Dim RigaAssenza As PresenzeGiornata_Assenze
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            For Each RigaAssenza In Assenze_Righe

                ' Every row with the same code gets the new minutes, instead of a second row being
                ' added. Codes are compared as strings.
                If ClsB_Base.Global.Conv(RigaAssenza.Assenza, VariantType.String) = ClsB_Base.Global.Conv(CodAssenza, VariantType.String) Then
                    ' AGGIORNO CON I MINUTI NEI DATI
                    RigaAssenza.Minuti = MinutiAssenza
                    EseguiIns = True
                End If

                TmpColl.Add(RigaAssenza, , , )
            Next

            If EseguiIns = False Then
                ' INSERISCO 
                Dim RigaAssenzaNEW As New PresenzeGiornata_Assenze
                RigaAssenzaNEW.Assenza = CodAssenza
                RigaAssenzaNEW.Minuti = MinutiAssenza

                TmpColl.Add(RigaAssenzaNEW, , , )
            End If

            ' The rebuilt collection replaces the list, and SaveAssenze then writes every absence
            ' of the day, not only the changed one.
            Assenze_Righe = TmpColl

            ' AGGIORNO
            SaveAssenze()

        Catch ex As Exception

        End Try

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' 940718
    Public Function SaveCartellino(Optional ByVal CodInput As String = "") As Integer
        ' Rewrites the day's clocking rows. Each row is normalised first, then the list is written
        ' with employee, date and a generated progressive as keys.
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        Dim TmpColl As New Collection

        Dim RowDati As PresenzeGiornata_Cartellino
        For Each RowDati In Cartellino_Righe
            ' The text is the source here. The time value is rebuilt from the HH.MM text and the
            ' text regenerated from it, so changes made to the text take effect on save.
            RowDati.Ent = ClsB_Base.Global.ConvSO(RowDati.Ent_S)
            RowDati.Ent_S = ClsB_Base.Global.ConvOS(RowDati.Ent)

            RowDati.TaglioEnt_Forz = ClsB_Base.Global.ConvSO(RowDati.TaglioEnt_Forz_S)
            RowDati.TaglioEnt_Forz_S = ClsB_Base.Global.ConvOS(RowDati.TaglioEnt_Forz)

            RowDati.Usc = ClsB_Base.Global.ConvSO(RowDati.Usc_S)
            RowDati.Usc_S = ClsB_Base.Global.ConvOS(RowDati.Usc)

            RowDati.TaglioUsc_Forz = ClsB_Base.Global.ConvSO(RowDati.TaglioUsc_Forz_S)
            RowDati.TaglioUsc_Forz_S = ClsB_Base.Global.ConvOS(RowDati.TaglioUsc_Forz)

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' SENZA TURNO IL CALCOLO RESTA SEMPRE NELLA CLASSE
            Try
                ' Rows with neither a calculated nor a forced shift get MinCalc as whole minutes
                ' from entry to exit, so 08.00 to 12.30 gives 270. An exit earlier than the entry
                ' gives a negative count. Rows with either shift code keep their MinCalc, and a
                ' failed calculation leaves the old value.
                If (ClsB_Base.Global.Conv(RowDati.Turno, VariantType.String) = "" And ClsB_Base.Global.Conv(RowDati.TurnoForz, VariantType.String) = "") Then
                    ' ATTENZIONE!!!!! FISSO LO STESSO SISTEMA DI CALCOLO PER TUTTI (CON IL TAGLIO FORZATO)
                    RowDati.MinCalc = DateDiff(DateInterval.Minute, RowDati.Ent, RowDati.Usc)
                End If
            Catch
            End Try
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            TmpColl.Add(RowDati, , , )
        Next
        ' The normalised rows replace the list before it is written.
        Cartellino_Righe = TmpColl

        Dim WhereDett As String = WhereCartellino()

        Dim TableKeys As New Collection
        Dim WriteField As ClsB_Base.Cls_ListFields

        ' Key order is employee, date, progressive. The one WriteField variable is refilled for
        ' each key before it is added.
        WriteField.FieldName = "CA_CODDIP"
        WriteField.FieldObject = Codice
        TableKeys.Add(WriteField, , , )

        WriteField.FieldName = "CA_DATA"
        WriteField.FieldObject = DataPr
        TableKeys.Add(WriteField, , , )

        ' IMPOSTO IL PROGRESSIVO IN AUMENTO (IL PRIMO VALORE SARÀ A 1
        WriteField.FieldName = "CA_PROGR"
        WriteField.FieldObject = "*PROGR*"
        TableKeys.Add(WriteField, , , )

        ' The rows and template go to the base writer together with the same WHERE used for
        ' reading and deleting.
        Return MyBase.WriteRecordsDetails(Cartellino_Righe, Cartellino_Current, TableKeys, Table_Details_Cartellini, WhereDett, Nothing)

    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   TEMPI DI LAVORO
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub LoadTempiLav(Optional ByVal CodInput As String = "", Optional ByVal EleCampi As String = "*")
        ' Reads the day's work-time rows in TL_PROGR order, then rebuilds their time text exactly
        ' as LoadCartellino does.
        Try
            If CodInput <> "" Then
                _Codice = CodInput
            End If

            Dim SQLSel As String = ""
            SQLSel = SQLSel & "SELECT " & EleCampi & " " & ComponiFromJoinTempiLav() & WhereTempiLav() & " ORDER BY TL_PROGR"


            MyBase.ReadTableDetails(SQLSel, TempiLav_Righe, TempiLav_Current, Table_Details_TempiLav)

            Dim AggiornaFormatoOrario As Boolean = False
            Dim TmpColl As New Collection
            For Each rowTMPColl As PresenzeGiornata_TempiLav In TempiLav_Righe

                ' OraINI keeps the text as read, so the rebuilt text can be compared with it. The
                ' same variable is reused for the exit.
                Dim OraINI As String = rowTMPColl.Ent_S

                rowTMPColl.Ent_S = ClsB_Base.Global.ConvOS(rowTMPColl.Ent)
                If OraINI <> rowTMPColl.Ent_S Then
                    AggiornaFormatoOrario = True
                End If

                OraINI = rowTMPColl.Usc_S
                rowTMPColl.Usc_S = ClsB_Base.Global.ConvOS(rowTMPColl.Usc)
                If OraINI <> rowTMPColl.Usc_S Then
                    AggiornaFormatoOrario = True
                End If

                TmpColl.Add(rowTMPColl)
            Next
            TempiLav_Righe = TmpColl

            ' A reformat triggers SaveTempiLav, which also recalculates MinCalc for every row.
            If AggiornaFormatoOrario Then
                SaveTempiLav()
            End If

        Catch ex As Exception
            Dim NewErr As New ClsB_Base.Errore

            NewErr.ManagedInternalError("", Me.GetType.ToString, ClsB_Base.ErrInt.DbSelectFailed, "Errore sulla lettura del Tempi di Lavorazione. " & DescrizioneOggettoDBClass)
        End Try
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ComponiFromJoinTempiLav() As String
        ' The base helper decides whether to add the TA_PROGETTI join on TL_PROGETTO = TA_COD.
        Dim T1 As String = Table_Details_TempiLav
        T1 = MyBase.ComponiFromJoin_TestLinkTable_Details(Table_Details_TempiLav, T1, "TA_PROGETTI", Table_Details_TempiLav & ".TL_PROGETTO = TA_PROGETTI.TA_COD", True)
        Dim Cmd As String = "FROM " & T1

        Return Cmd
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function WhereTempiLav() As String
        ' The same builder serves read, save and delete, so all three cover this employee and day
        ' only.
        Return " WHERE " & Table_Details_TempiLav & ".TL_CODDIP = " & ClsB_Base.DBFunct.CSQL(Codice, ClsB_Base.ConvSQL.Stringa) & " AND " & Table_Details_TempiLav & ".TL_DATA = " & ClsB_Base.DBFunct.CSQL(DataPr.Date, ClsB_Base.ConvSQL.Data)
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function DeleteTempiLav(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        Dim Wh As String = WhereTempiLav()

        Return MyBase.DeleteRecordsDetails(Table_Details_TempiLav, Wh, "Dettagli non eliminati")
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function SaveTempiLav(Optional ByVal CodInput As String = "") As Integer
        ' Rewrites the day's work-time rows after the same text-to-value normalisation used for
        ' clocking rows.
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        Dim TmpColl As New Collection
        Dim RowDati As PresenzeGiornata_TempiLav
        For Each RowDati In TempiLav_Righe
            RowDati.Ent = ClsB_Base.Global.ConvSO(RowDati.Ent_S)
            RowDati.Ent_S = ClsB_Base.Global.ConvOS(RowDati.Ent)

            RowDati.Usc = ClsB_Base.Global.ConvSO(RowDati.Usc_S)
            RowDati.Usc_S = ClsB_Base.Global.ConvOS(RowDati.Usc)

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Try
                ' Unlike clocking rows, MinCalc is always recalculated here from entry and exit,
                ' so 14.00 to 17.45 gives 225. A failed calculation leaves the old value.
                RowDati.MinCalc = DateDiff(DateInterval.Minute, RowDati.Ent, RowDati.Usc)
            Catch
            End Try
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            TmpColl.Add(RowDati, , , )
        Next
        TempiLav_Righe = TmpColl

        '
        Dim WhereDett As String = WhereTempiLav()

        Dim TableKeys As New Collection
        Dim WriteField As ClsB_Base.Cls_ListFields

        WriteField.FieldName = "TL_CODDIP"
        WriteField.FieldObject = Codice
        TableKeys.Add(WriteField, , , )

        WriteField.FieldName = "TL_DATA"
        WriteField.FieldObject = DataPr
        TableKeys.Add(WriteField, , , )

        ' IMPOSTO IL PROGRESSIVO IN AUMENTO (IL PRIMO VALORE SARÀ A 1
        WriteField.FieldName = "TL_PROGR"
        WriteField.FieldObject = "*PROGR*"
        TableKeys.Add(WriteField, , , )

        ' Keys are employee, date and generated progressive, as for the clocking table.
        Return MyBase.WriteRecordsDetails(TempiLav_Righe, TempiLav_Current, TableKeys, Table_Details_TempiLav, WhereDett, Nothing)

    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   ASSENZE
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub LoadAssenze(Optional ByVal CodInput As String = "", Optional ByVal EleCampi As String = "*")
        ' A plain read in AS_PROGR order; no reformat or save follows.
        Try
            If CodInput <> "" Then
                _Codice = CodInput
            End If

            Dim SQLSel As String = ""
            SQLSel = SQLSel & "SELECT " & EleCampi & " " & ComponiFromJoinAssenze() & WhereAssenze() & " ORDER BY AS_PROGR"

            MyBase.ReadTableDetails(SQLSel, Assenze_Righe, Assenze_Current, Table_Details_Assenze)
        Catch ex As Exception
            Dim NewErr As New ClsB_Base.Errore

            NewErr.ManagedInternalError("", Me.GetType.ToString, ClsB_Base.ErrInt.DbSelectFailed, "Errore sulla lettura dele assenze. " & DescrizioneOggettoDBClass)
        End Try
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ComponiFromJoinAssenze() As String
        Dim T1 As String = Table_Details_Assenze
        ' The base helper decides whether to add the TA_ASSENZE join on AS_ASSENZA = TA_COD.
        T1 = MyBase.ComponiFromJoin_TestLinkTable_Details(Table_Details_Assenze, T1, "TA_ASSENZE", Table_Details_Assenze & ".AS_ASSENZA = TA_ASSENZE.TA_COD", True)
        Dim Cmd As String = "FROM " & T1

        Return Cmd
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function WhereAssenze() As String
        Return " WHERE " & Table_Details_Assenze & ".AS_CODDIP = " & ClsB_Base.DBFunct.CSQL(Codice, ClsB_Base.ConvSQL.Stringa) & " AND " & Table_Details_Assenze & ".AS_DATA = " & ClsB_Base.DBFunct.CSQL(DataPr.Date, ClsB_Base.ConvSQL.Data)
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function DeleteAssenze(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        Dim Wh As String = WhereAssenze()

        Return MyBase.DeleteRecordsDetails(Table_Details_Assenze, Wh, "Dettagli non eliminati")
    End Function

    Public Function SaveAssenze(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        ' Absence rows are written as they stand, with no normalisation step before the keys are
        ' built.
        Dim WhereDett As String = WhereAssenze()

        Dim TableKeys As New Collection
        Dim WriteField As ClsB_Base.Cls_ListFields

        WriteField.FieldName = "AS_CODDIP"
        WriteField.FieldObject = Codice
        TableKeys.Add(WriteField, , , )

        WriteField.FieldName = "AS_DATA"
        WriteField.FieldObject = DataPr
        TableKeys.Add(WriteField, , , )

        ' IMPOSTO IL PROGRESSIVO IN AUMENTO (IL PRIMO VALORE SARÀ A 1
        WriteField.FieldName = "AS_PROGR"
        WriteField.FieldObject = "*PROGR*"
        TableKeys.Add(WriteField, , , )

        Return MyBase.WriteRecordsDetails(Assenze_Righe, Assenze_Current, TableKeys, Table_Details_Assenze, WhereDett, Nothing)

    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   COMPENSAZIONI
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub LoadCompens(Optional ByVal CodInput As String = "", Optional ByVal EleCampi As String = "*")
        ' A plain read in CO_PROGR order. The FROM has no join, so only CO_ columns come back.
        Try
            If CodInput <> "" Then
                _Codice = CodInput
            End If

            Dim SQLSel As String = ""
            SQLSel = SQLSel & "SELECT " & EleCampi & " " & ComponiFromJoinCompens() & WhereCompens() & " ORDER BY CO_PROGR"

            MyBase.ReadTableDetails(SQLSel, Compens_Righe, Compens_Current, Table_Details_Compens)
        Catch ex As Exception
            Dim NewErr As New ClsB_Base.Errore

            NewErr.ManagedInternalError("", Me.GetType.ToString, ClsB_Base.ErrInt.DbSelectFailed, "Errore sulla lettura delle compensazioni. " & DescrizioneOggettoDBClass)
        End Try
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ComponiFromJoinCompens() As String
        ' No joined table is used for compensations.
        Dim T1 As String = Table_Details_Compens
        Dim Cmd As String = "FROM " & T1

        Return Cmd
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function WhereCompens() As String
        Return " WHERE " & Table_Details_Compens & ".CO_CODDIP = " & ClsB_Base.DBFunct.CSQL(Codice, ClsB_Base.ConvSQL.Stringa) & " AND " & Table_Details_Compens & ".CO_DATA = " & ClsB_Base.DBFunct.CSQL(DataPr.Date, ClsB_Base.ConvSQL.Data)
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function DeleteCompens(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        Dim Wh As String = WhereCompens()

        Return MyBase.DeleteRecordsDetails(Table_Details_Compens, Wh, "Dettagli non eliminati")
    End Function

    Public Function SaveCompens(Optional ByVal CodInput As String = "") As Integer
        ' Compensation rows are written as they stand, under employee, date and generated
        ' progressive.
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        Dim WhereDett As String = WhereCompens()

        Dim TableKeys As New Collection
        Dim WriteField As ClsB_Base.Cls_ListFields

        WriteField.FieldName = "CO_CODDIP"
        WriteField.FieldObject = Codice
        TableKeys.Add(WriteField, , , )

        WriteField.FieldName = "CO_DATA"
        WriteField.FieldObject = DataPr
        TableKeys.Add(WriteField, , , )

        ' IMPOSTO IL PROGRESSIVO IN AUMENTO (IL PRIMO VALORE SARÀ A 1
        WriteField.FieldName = "CO_PROGR"
        WriteField.FieldObject = "*PROGR*"
        TableKeys.Add(WriteField, , , )

        Return MyBase.WriteRecordsDetails(Compens_Righe, Compens_Current, TableKeys, Table_Details_Compens, WhereDett, Nothing)

    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 
    '   TEMPI DI PIANIFICAZIONE
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub LoadTempiPian(Optional ByVal CodInput As String = "", Optional ByVal EleCampi As String = "*")
        ' A plain read in TP_PROGR order. This method is not called by Load_Details, so planned
        ' times are read only when it is called directly.
        Try
            If CodInput <> "" Then
                _Codice = CodInput
            End If

            Dim SQLSel As String = ""
            SQLSel = SQLSel & "SELECT " & EleCampi & " " & ComponiFromJoinTempiPian() & WhereTempiPian() & " ORDER BY TP_PROGR"

            MyBase.ReadTableDetails(SQLSel, TempiPian_Righe, TempiPian_Current, Table_Details_TempiPian)
        Catch ex As Exception
            Dim NewErr As New ClsB_Base.Errore

            NewErr.ManagedInternalError("", Me.GetType.ToString, ClsB_Base.ErrInt.DbSelectFailed, "Errore sulla lettura delle TempiPianazioni. " & DescrizioneOggettoDBClass)
        End Try
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ComponiFromJoinTempiPian() As String
        ' No joined table is used for planned times.
        Dim T1 As String = Table_Details_TempiPian
        Dim Cmd As String = "FROM " & T1

        Return Cmd
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function WhereTempiPian() As String
        Return " WHERE " & Table_Details_TempiPian & ".TP_CODDIP = " & ClsB_Base.DBFunct.CSQL(Codice, ClsB_Base.ConvSQL.Stringa) & " AND " & Table_Details_TempiPian & ".TP_DATA = " & ClsB_Base.DBFunct.CSQL(DataPr.Date, ClsB_Base.ConvSQL.Data)
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function DeleteTempiPian(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        Dim Wh As String = WhereTempiPian()

        Return MyBase.DeleteRecordsDetails(Table_Details_TempiPian, Wh, "Dettagli non eliminati")
    End Function

    ''' <summary>
    ''' Planned rows are written as they stand. Salva does not call this method, so it runs only
    ''' when called directly.
    ''' </summary>
    Public Function SaveTempiPian(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        Dim WhereDett As String = WhereTempiPian()

        Dim TableKeys As New Collection
        Dim WriteField As ClsB_Base.Cls_ListFields

        WriteField.FieldName = "TP_CODDIP"
        WriteField.FieldObject = Codice
        TableKeys.Add(WriteField, , , )

        WriteField.FieldName = "TP_DATA"
        WriteField.FieldObject = DataPr
        TableKeys.Add(WriteField, , , )

        ' IMPOSTO IL PROGRESSIVO IN AUMENTO (IL PRIMO VALORE SARÀ A 1
        WriteField.FieldName = "TP_PROGR"
        WriteField.FieldObject = "*PROGR*"
        TableKeys.Add(WriteField, , , )

        Return MyBase.WriteRecordsDetails(TempiPian_Righe, TempiPian_Current, TableKeys, Table_Details_TempiPian, WhereDett, Nothing)

    End Function


    ''' <summary>
    ''' Imports a clock-reader file. Each line is converted to a fixed 26-character record, the
    ''' records are sorted, and each reading is then applied to the clocking or work-time tables.
    ''' Finally the file is moved into the archive. An empty string means completion or a caught
    ''' exception; any other text says why the import stopped.
    ''' </summary>
    Public Function AcquisizioneTimbrature(Optional ByVal FileName As String = "", Optional ByVal FileType As String = "", Optional ByVal ProgressBar1 As Object = Nothing) As String
        Try
            Dim ReturnMSG As String

            ' A missing file returns its name with the translated message; nothing else happens.
            If ClsB_Base.IO.IOExist(ClsB_Base.Global.Conv(FileName, VariantType.String)) = False Then
                ReturnMSG = ClsB_Base.Global.Conv(FileName, VariantType.String) + ", " + ClsB_Base.Global.Traduci("File non trovato", ClsB_Base.Global.GlobalLanguage.vbItaliano, True, True, False)
                Return ReturnMSG
            End If

            ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, 0)

            ' Fl_Stamp collects the normalised records. Anag_Badge is used below as a cache of
            ' clock kinds, keyed by clock code.
            Dim Fl_Stamp As New Collection
            ClsB_Base.Global.ClearCollection(Fl_Stamp)

            Dim Anag_Badge As New Collection
            ClsB_Base.Global.ClearCollection(Anag_Badge)

            '*************************************************************************************'
            '*** ACQUISIZIONE RECORD SINGOLI DA STAMPARE **********'
            '*************************************************************************************'

            Select Case FileType
                ' Both file types share the same layouts. The layout is chosen by line length, not
                ' by file type.
                Case "STD", "RAGNI"
                    ' VERIFICA MISURA RECORD TRACCIATO
                    Dim RowsFlX As New ArrayList
                    RowsFlX = ClsB_Base.IO.IOReadBinaryFile_ArrayList(FileName)

                    Dim LenDatiTracciato As Integer = 0

                    If RowsFlX.Count > 0 Then

                        ' The first line's length fixes the layout for the whole file, and only
                        ' lengths 21, 23, 27 and 28 are accepted. An empty file skips this check,
                        ' and the later steps then run with no readings.
                        LenDatiTracciato = RowsFlX(0).ToString.Length()
                        Select Case LenDatiTracciato
                            Case 21, 23, 27, 28
                                ' OK
                            Case Else
                                Return "Formato " + ClsB_Base.Global.Conv(FileType, VariantType.String) + " non riconusciuto."
                        End Select
                    End If

                    For x As Integer = 0 To RowsFlX.Count - 1
                        Dim Riga As String = RowsFlX(x).ToString

                        ' Every line must have that same length, so one odd line rejects the file.
                        ' Nothing has been written to the database at this point.
                        If Riga.Length <> LenDatiTracciato Then
                            Return "Il formato " + ClsB_Base.Global.Conv(FileType, VariantType.String) + " non è valido."
                        End If

                        Dim Riga_Stamp As String

                        ' Every layout becomes the same record. Characters 1 to 8 hold the date as
                        ' year, month and day, 9 to 12 hold hour and minute, and 13 to 19 hold the
                        ' badge. Characters 20 and 21 hold the raw line's first two characters, 22
                        ' holds E or U, and 23 to 26 hold four more characters. The reading loop
                        ' takes 20 and 21 as the clock code and 23 to 26 as the cause.
                        Select Case LenDatiTracciato
                            Case 28
                                Riga_Stamp = ""
                                ' The century comes from the current year, and the two-digit year
                                ' from positions 23 and 24. Day and month are reordered into
                                ' year-month-day.
                                Riga_Stamp &= Mid(ClsB_Base.Global.Conv(Year(Now), VariantType.String), 1, 2) ' Anno secolo
                                Riga_Stamp &= Mid(Riga, 23, 2) ' Anno
                                Riga_Stamp &= Mid(Riga, 21, 2) ' Mese
                                Riga_Stamp &= Mid(Riga, 19, 2) ' Giorno
                                Riga_Stamp &= Mid(Riga, 25, 2) ' Ora
                                Riga_Stamp &= Mid(Riga, 27, 2) ' Minuti
                                ' The badge is the seven characters from position 7.
                                Riga_Stamp &= Mid(Riga, 7, 7) ' Badge

                                ' Verso Uscita (U invece di E)
                                Riga_Stamp &= Mid(Riga, 1, 2)

                                ' A 0 at position 14 gives E, anything else gives U. The four
                                ' characters from position 15 then fill the 23 to 26 slot.
                                If Mid(Riga, 14, 1) = "0" Then
                                    Riga_Stamp &= "E"
                                Else
                                    Riga_Stamp &= "U"
                                End If

                                ' Orologio
                                Riga_Stamp &= Mid(Riga, 15, 4)
                            Case 27
                                ' GESTISCE IL FORMATO DOPO LA MODIFICA DEL CAMPO PROGR (segmento fisso di 1 byte in meno)

                                Riga_Stamp = ""
                                ' DATA
                                Riga_Stamp &= Mid(Riga, 6, 4)
                                ' The full year comes from positions 6 to 9, followed by month and
                                ' day. The badge slot becomes three zeros plus four characters
                                ' from position 21, the direction comes from position 20, and the
                                ' 23 to 26 slot is left blank.
                                Riga_Stamp &= Mid(Riga, 10, 2)
                                Riga_Stamp &= Mid(Riga, 12, 2)

                                ' ORA
                                Riga_Stamp &= Mid(Riga, 14, 2)
                                Riga_Stamp &= Mid(Riga, 16, 2)

                                ' BADGE + PROGR ORDINAMENTO
                                Riga_Stamp &= "000" & Mid(Riga, 21, 4)

                                ' Verso Uscita
                                Riga_Stamp &= Mid(Riga, 1, 2)

                                If Mid(Riga, 20, 1) = "0" Then
                                    Riga_Stamp &= "E"
                                Else
                                    Riga_Stamp &= "U"
                                End If
                                ' Orologio
                                Riga_Stamp &= "    "

                            ' Only one year digit is in the line, at position 6, after the first
                            ' three digits of the current year. Length 23 takes the badge from
                            ' positions 20 to 23 and puts two characters from position 18 at the
                            ' start of the 23 to 26 slot. Length 21 takes the badge from positions
                            ' 18 to 21 and leaves that slot blank. The direction is position 17 in
                            ' both.
                            Case 23, 24, 21, 22
                                Riga_Stamp = ""
                                ' DATA
                                Riga_Stamp &= Mid(ClsB_Base.Global.Conv(Year(Now), VariantType.String), 1, 3)
                                Riga_Stamp &= Mid(Riga, 6, 1)
                                Riga_Stamp &= Mid(Riga, 7, 2) ' MESE
                                Riga_Stamp &= Mid(Riga, 9, 2) ' GIORNO

                                ' ORA
                                Riga_Stamp &= Mid(Riga, 11, 2)
                                Riga_Stamp &= Mid(Riga, 13, 2)

                                If LenDatiTracciato > 22 Then
                                    Riga_Stamp &= "000" & Mid(Riga, 20, 4) ' BADGE + PROGR ORDINAMENTO
                                Else
                                    Riga_Stamp &= "000" & Mid(Riga, 18, 4) ' BADGE + PROGR ORDINAMENTO
                                End If

                                ' Verso Uscita
                                Riga_Stamp &= Mid(Riga, 1, 2)
                                If Mid(Riga, 17, 1) = "0" Then
                                    Riga_Stamp &= "E"
                                Else
                                    Riga_Stamp &= "U"
                                End If

                                ' Orologio
                                If LenDatiTracciato > 22 Then
                                    Riga_Stamp &= Mid(Riga, 18, 2) & "  "
                                Else
                                    Riga_Stamp &= "    "
                                End If
                            Case Else
                                Return "Formato " + ClsB_Base.Global.Conv(FileType, VariantType.String) + " non riconusciuto."

                        End Select
                        ' AGGIUNGE LA RIGA AL FLUSSO DI LETTURA

                        Fl_Stamp.Add(Riga_Stamp, , , )
                    Next ' FINE CICLO SUL FLUSSO DI STAMPA

                Case Else
                    Return "Tipo Flusso non gestito"

            End Select

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, (14))
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' ORDINAMENTO DEI RECORDS
            ClsB_Base.Global.Collection_SortXString(Fl_Stamp)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, (15))

            ' The records were sorted as strings just above. With date and time leading, readings
            ' are visited in time order with the badge breaking ties, and the day-change handling
            ' below depends on that order.
            For Each rowFLO As String In Fl_Stamp
                Dim Riga_Stamp As String
                Riga_Stamp = rowFLO

                ' Date and time are parsed back from the fixed positions of the normalised record.
                Dim DataLettura As Date = ClsB_Base.Global.ConvAAAAMMGG_D(Mid(Riga_Stamp, 1, 8))
                Dim OraLettura As Date = ClsB_Base.Global.ConvSO(Mid(Riga_Stamp, 9, 2) & "." & Mid(Riga_Stamp, 11, 2))

                ' Badge, clock, direction and cause are cut from the positions set up when the
                ' records were built.
                Dim BadgeLetto As String = ClsB_Base.Global.Conv(Mid(Riga_Stamp, 13, 7), VariantType.Empty)
                Dim OrologioLetto As String = ClsB_Base.Global.Conv(Mid(Riga_Stamp, 20, 2), VariantType.Empty)
                Dim SensoLetto As String = ClsB_Base.Global.Conv(Mid(Riga_Stamp, 22, 1), VariantType.Empty)
                Dim CausaleRitard As String = ClsB_Base.Global.Conv(Mid(Riga_Stamp, 23, 4), VariantType.Empty)

                Dim RespReper As Boolean = False

                ' A cause equal to LormeTo.Gea.GBL_CAUSALEREPER marks the reading as on-call. The
                ' flag is stored only when a new clocking row is inserted for it.
                Select Case CausaleRitard
                    Case LormeTo.Gea.GBL_CAUSALEREPER
                        ' RESP REPER
                        RespReper = True
                End Select

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Verifico se è una timbratura della mensa o del server
                ' Rilevata una timbratura giornaliera, il codice dipendente PRESENZE è presente nel testo del file

                Dim CodDipe As String = ClsB_Base.Global.Conv(ClsB_Base.DBFunct.LeggiTabella("CA_ANAG", "WHERE AN_BADGE = " & ClsB_Base.DBFunct.CSQL(BadgeLetto, ClsB_Base.ConvSQL.Stringa), "AN_COD"), VariantType.String)
                ' The employee was looked up by badge in CA_ANAG on the line above; an unknown
                ' badge leaves CodDipe empty.
                Dim IsTimbMens As Boolean = False
                Dim IstimbLavoraz As Boolean = False

                ' Looking up a missing key in a VB Collection throws, so the Catch is the
                ' cache-miss path. There the clock is read once through Orologi and its letters
                ' are cached: M for canteen, L for work-time. If that also fails nothing is
                ' cached, the reading is handled as ordinary attendance, and the next reading from
                ' that clock tries again.
                Dim VerificaOrologio As String = ""
                Try
                    VerificaOrologio = Anag_Badge(OrologioLetto)
                Catch ex As Exception
                    Try
                        Dim ckOrologio As New Orologi(OrologioLetto)
                        VerificaOrologio = ""
                        If ckOrologio.IsMensa Then
                            VerificaOrologio &= "M"
                        End If
                        If ckOrologio.IsTempi Then
                            VerificaOrologio &= "L"
                        End If
                        Anag_Badge.Add(VerificaOrologio, OrologioLetto, , )
                    Catch
                    End Try
                End Try

                If InStr(VerificaOrologio, "M") > 0 Then
                    IsTimbMens = True
                End If

                If InStr(VerificaOrologio, "L") > 0 Then
                    IstimbLavoraz = True
                End If

                ' For an unknown badge, an error is logged under ? followed by the badge from its
                ' second character, so badge 0001234 gives ?001234. No attendance row is touched,
                ' and the last-acquisition date does not advance.
                If CodDipe = "" Then
                    Dim CodiceComuneX As String = "?" & Mid(BadgeLetto, 2)

                    Dim ErrPres As New PresenzeErrori(CodiceComuneX, DataLettura, OraLettura)
                    ErrPres.Descri = "Manca Anagrafica badge " + ClsB_Base.Global.Conv(BadgeLetto, VariantType.String)
                    '''''''''''''''''''
                    ErrPres.Orol = OrologioLetto
                    ErrPres.Senso = SensoLetto
                    ErrPres.Salva()
                Else
                    Dim BBSX As String = ""
                    Dim ResultUpdate As Integer = 0
                    Dim ResultIns As Integer = 0

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' AGGIORNAMENTO DEL CARTELLINO AL CAMBIO DI DATA
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                    If DataLettura > LormeTo.Gea.GBL_DATAULTACQ Then

                        ' Runs on the first reading of a day later than the last acquired one.
                        ' Each clocking row of that earlier day that still has no exit is either
                        ' closed or logged. Because the readings are sorted and the global date is
                        ' moved forward below, this happens once per new day.
                        Dim SqlOrd As ClsB_Base.DBReader = New ClsB_Base.DBReader
                        BBSX = ""

                        BBSX &= "SELECT * FROM CA_CARTEL "
                        BBSX &= " WHERE CA_DATA = " & ClsB_Base.DBFunct.CSQL(LormeTo.Gea.GBL_DATAULTACQ, ClsB_Base.ConvSQL.Data)
                        BBSX &= " ORDER BY CA_CODDIP, CA_DATA, CA_PROGR"

                        SqlOrd.Open("", Nothing, BBSX)

                        Do While SqlOrd.Read()
                            ' An exit of 00.00 marks a clocking row as still open. Only clocking
                            ' rows are checked here, not work-time rows.
                            If ClsB_Base.Global.ConvOS(ClsB_Base.Global.Conv(SqlOrd.FieldValue("CA_USC"), VariantType.Date)) = "00.00" Then
                                Dim CodicePres As String = ClsB_Base.Global.Conv(SqlOrd.FieldValue("CA_CODDIP"), VariantType.String)
                                Dim ProgrPres As Integer = ClsB_Base.Global.Conv(SqlOrd.FieldValue("CA_PROGR"), VariantType.String)

                                ' AGGIORNARE USCITA DEL CARTELLINO APERTO

                                ' VERIFICO IL CODICE DIPENDENTE, SE DIPENDE DA UN TURNO RESPONSABILE A CAVALLO POSSO AGGIORNARE L'USCITA
                                Dim Dipex As New LormeTo.Dipendente(CodicePres, False)
                                ' An employee flagged TURNNOT, with the new reading on the very
                                ' next day, has the open row closed at 23.59 and gets a
                                ' continuation row on that next day. The new row keeps the same
                                ' progressive and has entry 00.00. A gap of two or more days, or
                                ' an employee without the flag, logs an open-day error instead.
                                If Dipex.TURNNOT = True And DataLettura = LormeTo.Gea.GBL_DATAULTACQ.AddDays(1) Then

                                    ResultUpdate = 0

                                    Dim UpdatePresG As String = ""
                                    UpdatePresG = "UPDATE CA_CARTEL SET "
                                    UpdatePresG = UpdatePresG & " CA_USC = " & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.Conv(ClsB_Base.Global.ConvSO("23.59"), VariantType.Date), ClsB_Base.ConvSQL.Data) & ", "
                                    UpdatePresG = UpdatePresG & " CA_USC_STRING = " & ClsB_Base.DBFunct.CSQL("23.59", ClsB_Base.ConvSQL.Stringa) & " "

                                    UpdatePresG = UpdatePresG & " WHERE CA_CODDIP = " & ClsB_Base.DBFunct.CSQL(CodicePres, ClsB_Base.ConvSQL.Stringa)
                                    UpdatePresG = UpdatePresG & " AND CA_DATA = " & ClsB_Base.DBFunct.CSQL(LormeTo.Gea.GBL_DATAULTACQ, ClsB_Base.ConvSQL.Data)
                                    UpdatePresG = UpdatePresG & " AND CA_PROGR = " & ClsB_Base.DBFunct.CSQL(ProgrPres, ClsB_Base.ConvSQL.Numero)

                                    ClsB_Base.DBFunct.ExecuteSQL(UpdatePresG, Nothing,, Nothing,,, ResultUpdate)

                                    AcquisizioneTimbrature_InsertCartel(CodicePres, LormeTo.Gea.GBL_DATAULTACQ.AddDays(1), ProgrPres, ClsB_Base.Global.ConvSO("00.00"), RespReper)
                                Else
                                    Dim ErrPres As New PresenzeErrori(CodicePres, LormeTo.Gea.GBL_DATAULTACQ, ClsB_Base.Global.ConvSO("00.00"))
                                    ErrPres.Descri = "Posizione Giornaliera Aperta"
                                    ErrPres.Orol = ""
                                    ErrPres.Senso = ""

                                    ErrPres.Salva()
                                End If
                            End If
                        Loop

                        ' The new date is then stored in the global and saved through
                        ' SalvaDataUltAcqTimb, so later readings of the same day skip this block.
                        SqlOrd.Close()
                        SqlOrd = Nothing

                        ''''''''''''''''''''''''''''''''''''''''''''''''''''
                        LormeTo.Gea.GBL_DATAULTACQ = DataLettura

                        ''''''''''''''''''''''''''''''''''''''''''''''
                        ' 10-09-2008 MEMORIZZO DATA 
                        SalvaDataUltAcqTimb()
                        ''''''''''''''''''''''''''''''''''''''''''''''''
                    End If

                    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' INSERISCO TIMBRATURA DEL CARTELLINO

                    If IsTimbMens Then
                        ' NON VIENE GESTITA LA TIMBRATURA DELLA MENSA
                    ElseIf IstimbLavoraz Then    ' Timbratura Lavoraz
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        ' TIMBRATURA DI LAVORO
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        ' VERIFICA SULLA PRESENZA DI TIMBRATURE DI LAVORO GIà INSERITE

                        Dim KM As Integer = 0


                        ' Work-time readings: the day's TL rows are scanned in progressive order.
                        ' KM ends as the last progressive seen, and TempiLavOk means the reading
                        ' needs no new row.
                        Dim TempiLavOk As Boolean = False
                        Dim ErroreSuTimbrature As Boolean = False

                        Dim SqlOrd As New ClsB_Base.DBReader

                        BBSX = ""

                        BBSX &= "SELECT * FROM CA_TEMPILAV "
                        BBSX &= " WHERE TL_CODDIP = " & ClsB_Base.DBFunct.CSQL(CodDipe, ClsB_Base.ConvSQL.Stringa)
                        BBSX &= " AND TL_DATA = " & ClsB_Base.DBFunct.CSQL(DataLettura, ClsB_Base.ConvSQL.Data)

                        BBSX &= " ORDER BY TL_CODDIP, TL_DATA, TL_PROGR"

                        SqlOrd.Open("", Nothing, BBSX)

                        Do While SqlOrd.Read()
                            ' Esiste un solo cartellino per giorno e dipendente

                            If ClsB_Base.Global.Conv(SqlOrd.FieldValue("TL_CODDIP"), VariantType.String) <> ClsB_Base.Global.Conv(CodDipe, VariantType.String) Then
                                ' The WHERE already limits code and date. These checks only stop
                                ' the scan with KM reset to 0.
                                KM = 0
                                Exit Do
                            End If

                            If ClsB_Base.Global.Conv(SqlOrd.FieldValue("TL_DATA"), VariantType.Date) <> ClsB_Base.Global.Conv(DataLettura, VariantType.Date) Then
                                KM = 0
                                Exit Do
                            End If

                            ' 2012 Ho trovato la data, l'ultimo record viene allungato (se aveva orario Ent = Usc)
                            KM = ClsB_Base.Global.Conv(SqlOrd.FieldValue("TL_PROGR"), VariantType.Integer)

                            ' VERIFICO CHE NON CI SIA OVERLAPPING DEGLI ORARI
                            If ClsB_Base.Global.ConvOS(ClsB_Base.Global.Conv(SqlOrd.FieldValue("TL_ENT"), VariantType.Date)) >= ClsB_Base.Global.ConvOS(OraLettura) Then
                                ' Times are compared as HH.MM text. For a row from 08.00 to 12.00
                                ' and a reading at 10.30, the exit 12.00 is not below 10.30, so
                                ' the reading counts as covered and is dropped. Once set, the flag
                                ' stays on for the rest of the scan, and no later row is updated.
                                TempiLavOk = True
                            End If

                            If ClsB_Base.Global.ConvOS(ClsB_Base.Global.Conv(SqlOrd.FieldValue("TL_USC"), VariantType.Date)) >= ClsB_Base.Global.ConvOS(OraLettura) Then
                                TempiLavOk = True
                            End If

                            If TempiLavOk = False Then
                                ' A reading not covered closes the first open row it meets. For
                                ' example, a row with entry 08.00 and exit 00.00 gets exit 12.15
                                ' from a reading at 12.15. An entry-direction reading used as an
                                ' exit is logged as a wrong direction.
                                If ClsB_Base.Global.ConvOS(ClsB_Base.Global.Conv(SqlOrd.FieldValue("TL_USC"), VariantType.Date)) = "00.00" Then

                                    ' AGGIORNARE USCITA DELL'ULTIMO RECORD DI TEMPILAV

                                    ResultUpdate = 0

                                    Dim UpdatePresG As String = ""
                                    UpdatePresG = "UPDATE CA_TEMPILAV SET "
                                    UpdatePresG = UpdatePresG & " TL_USC = " & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.Conv(OraLettura, VariantType.Date), ClsB_Base.ConvSQL.Data) & ", "
                                    UpdatePresG = UpdatePresG & " TL_USC_STRING = " & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.ConvOS(OraLettura), ClsB_Base.ConvSQL.Stringa) & " "

                                    UpdatePresG = UpdatePresG & " WHERE TL_CODDIP = " & ClsB_Base.DBFunct.CSQL(CodDipe, ClsB_Base.ConvSQL.Stringa)
                                    UpdatePresG = UpdatePresG & " AND TL_DATA = " & ClsB_Base.DBFunct.CSQL(DataLettura, ClsB_Base.ConvSQL.Data)

                                    UpdatePresG = UpdatePresG & " AND TL_PROGR = " & ClsB_Base.DBFunct.CSQL(KM, ClsB_Base.ConvSQL.Numero)

                                    ClsB_Base.DBFunct.ExecuteSQL(UpdatePresG, Nothing,, Nothing,,, ResultUpdate)

                                    TempiLavOk = True

                                    If SensoLetto = "E" Then
                                        ErroreSuTimbrature = True
                                    End If

                                    Exit Do
                                End If
                            End If
                        Loop

                        SqlOrd.Close()
                        SqlOrd = Nothing

                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        ' INSERISCO NUOVO RECORD SU TEMPILAV
                        If TempiLavOk = False Then
                            ' When no row took the reading, a new open row is added after the last
                            ' progressive, so a day with no rows gets progressive 1. An
                            ' exit-direction reading that opens a row is logged as a wrong
                            ' direction.
                            KM = KM + 1

                            Dim CommsqlI As String = "INSERT INTO CA_TEMPILAV ("

                            CommsqlI = CommsqlI & "TL_CODDIP, "
                            CommsqlI = CommsqlI & "TL_DATA, "
                            CommsqlI = CommsqlI & "TL_PROGR, "

                            CommsqlI = CommsqlI & "TL_ENT, "
                            CommsqlI = CommsqlI & "TL_ENT_STRING, "
                            CommsqlI = CommsqlI & "TL_ENT_MODMAN, "

                            CommsqlI = CommsqlI & "TL_USC, "
                            CommsqlI = CommsqlI & "TL_USC_STRING, "
                            CommsqlI = CommsqlI & "TL_USC_MODMAN, "

                            CommsqlI = CommsqlI & "TL_MINCALC, "

                            CommsqlI = CommsqlI & "TL_OROLOGIO, "
                            CommsqlI = CommsqlI & "TL_CAUSALE, "

                            CommsqlI = CommsqlI & "TL_PROGETTO, "
                            CommsqlI = CommsqlI & "TL_DESCRATT) "

                            CommsqlI = CommsqlI & " VALUES ("

                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(CodDipe, ClsB_Base.ConvSQL.Stringa) & ", "
                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(DataLettura, ClsB_Base.ConvSQL.Data) & ", "
                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(KM, ClsB_Base.ConvSQL.Numero) & ", "

                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.Conv(OraLettura, VariantType.Date), ClsB_Base.ConvSQL.Data) & ", "
                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.ConvOS(OraLettura), ClsB_Base.ConvSQL.Stringa) & ", "
                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(False, ClsB_Base.ConvSQL.Logico) & ", "

                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.ConvSO("00.00"), ClsB_Base.ConvSQL.Data) & ", "
                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL("00.00", ClsB_Base.ConvSQL.Stringa) & ", "
                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(False, ClsB_Base.ConvSQL.Logico) & ", "

                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(0, ClsB_Base.ConvSQL.Numero) & ", "

                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(OrologioLetto, ClsB_Base.ConvSQL.Stringa) & ", "
                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL(CausaleRitard, ClsB_Base.ConvSQL.Stringa) & ", "

                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL("", ClsB_Base.ConvSQL.Stringa) & ", "

                            CommsqlI = CommsqlI & ClsB_Base.DBFunct.CSQL("", ClsB_Base.ConvSQL.Stringa) & ") "
                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                            ResultIns = 0
                            ClsB_Base.DBFunct.ExecuteSQL(CommsqlI, Nothing,, Nothing,,, ResultIns)

                            If SensoLetto = "U" Then
                                ErroreSuTimbrature = True
                            End If
                        End If

                        ' The error record carries the reading's clock and direction, so the
                        ' reading can be traced afterwards.
                        If ErroreSuTimbrature Then
                            Dim ErrPres As New PresenzeErrori(CodDipe, DataLettura, OraLettura)
                            ErrPres.Descri = "Senso di Timbratura errato"
                            '''''''''''''''''''
                            ErrPres.Orol = OrologioLetto
                            ErrPres.Senso = SensoLetto
                            ErrPres.Salva()
                        End If

                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                    Else
                        ' VERIFICA SULLA PRESENZA DI TIMBRATURE GIà INSERITE SUL CARTELLINO
                        ' 20140929 GESTISCE ANCHE ERRORE

                        Dim KM As Integer = 0
                        ' Clocking readings use the same scan over CA_CARTEL. Here an open slot
                        ' can be filled at either end: an entry of 00.00 takes the reading as
                        ' entry, and otherwise an exit of 00.00 takes it as exit.
                        Dim CartelOK As Boolean = False
                        Dim ErroreSuTimbrature As Boolean = False

                        Dim SqlOrd As New ClsB_Base.DBReader
                        BBSX = ""

                        BBSX &= "SELECT * FROM CA_CARTEL "
                        BBSX &= " WHERE CA_CODDIP = " & ClsB_Base.DBFunct.CSQL(CodDipe, ClsB_Base.ConvSQL.Stringa)
                        BBSX &= " AND CA_DATA = " & ClsB_Base.DBFunct.CSQL(DataLettura, ClsB_Base.ConvSQL.Data)
                        BBSX &= " ORDER BY CA_CODDIP, CA_DATA, CA_PROGR"

                        SqlOrd.Open("", Nothing, BBSX)

                        Do While SqlOrd.Read()
                            ' Esiste un solo cartellino per giorno e dipendente

                            If ClsB_Base.Global.Conv(SqlOrd.FieldValue("CA_CODDIP"), VariantType.String) <> ClsB_Base.Global.Conv(CodDipe, VariantType.String) Then
                                KM = 0
                                Exit Do
                            End If

                            If ClsB_Base.Global.Conv(SqlOrd.FieldValue("CA_DATA"), VariantType.Date) <> ClsB_Base.Global.Conv(DataLettura, VariantType.Date) Then
                                KM = 0
                                Exit Do
                            End If

                            ' KM follows the rows as they are read, so after the loop it is the
                            ' last progressive of the day, or the one where the scan stopped.
                            KM = ClsB_Base.Global.Conv(SqlOrd.FieldValue("CA_PROGR"), VariantType.Integer)

                            ' VERIFICO CHE NON CI SIA OVERLAPPING DEGLI ORARI
                            If ClsB_Base.Global.ConvOS(ClsB_Base.Global.Conv(SqlOrd.FieldValue("CA_ENT"), VariantType.Date)) >= ClsB_Base.Global.ConvOS(OraLettura) Then
                                CartelOK = True
                            End If

                            If ClsB_Base.Global.ConvOS(ClsB_Base.Global.Conv(SqlOrd.FieldValue("CA_USC"), VariantType.Date)) >= ClsB_Base.Global.ConvOS(OraLettura) Then
                                CartelOK = True
                            End If

                            If CartelOK = False Then

                                ' The entry slot is filled first. An exit-direction reading placed
                                ' there is logged as a wrong direction.
                                If ClsB_Base.Global.ConvOS(ClsB_Base.Global.Conv(SqlOrd.FieldValue("CA_ENT"), VariantType.Date)) = "00.00" Then

                                    ' AGGIORNARE Entrata del PRIMO CARTELLINO
                                    ResultUpdate = 0

                                    Dim UpdatePresG As String = ""
                                    UpdatePresG = "UPDATE CA_CARTEL SET "
                                    UpdatePresG = UpdatePresG & " CA_ENT = " & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.Conv(OraLettura, VariantType.Date), ClsB_Base.ConvSQL.Data) & ", "
                                    UpdatePresG = UpdatePresG & " CA_ENT_STRING = " & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.ConvOS(OraLettura), ClsB_Base.ConvSQL.Stringa) & " "

                                    UpdatePresG = UpdatePresG & " WHERE CA_CODDIP = " & ClsB_Base.DBFunct.CSQL(CodDipe, ClsB_Base.ConvSQL.Stringa)
                                    UpdatePresG = UpdatePresG & " AND CA_DATA = " & ClsB_Base.DBFunct.CSQL(DataLettura, ClsB_Base.ConvSQL.Data)
                                    UpdatePresG = UpdatePresG & " AND CA_PROGR = " & ClsB_Base.DBFunct.CSQL(KM, ClsB_Base.ConvSQL.Numero)

                                    ClsB_Base.DBFunct.ExecuteSQL(UpdatePresG, Nothing,, Nothing,,, ResultUpdate)

                                    CartelOK = True

                                    ' ''''''''''''''''''''''''''''''
                                    ' EVITO SALVATAGGIO SUCC.
                                    If SensoLetto = "U" Then
                                        ErroreSuTimbrature = True
                                    End If
                                    ' ''''''''''''''''''''''''''''''
                                    Exit Do

                                ElseIf ClsB_Base.Global.ConvOS(ClsB_Base.Global.Conv(SqlOrd.FieldValue("CA_USC"), VariantType.Date)) = "00.00" Then
                                    ' AGGIORNARE Uscita del CARTELLINO
                                    ResultUpdate = 0

                                    ' The exit slot of the first row without an exit is filled
                                    ' next. An entry-direction reading placed there is logged as a
                                    ' wrong direction.
                                    Dim UpdatePresG As String = ""
                                    UpdatePresG = "UPDATE CA_CARTEL SET "
                                    UpdatePresG = UpdatePresG & " CA_USC = " & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.Conv(OraLettura, VariantType.Date), ClsB_Base.ConvSQL.Data) & ", "
                                    UpdatePresG = UpdatePresG & " CA_USC_STRING = " & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.ConvOS(OraLettura), ClsB_Base.ConvSQL.Stringa) & " "

                                    UpdatePresG = UpdatePresG & " WHERE CA_CODDIP = " & ClsB_Base.DBFunct.CSQL(CodDipe, ClsB_Base.ConvSQL.Stringa)
                                    UpdatePresG = UpdatePresG & " AND CA_DATA = " & ClsB_Base.DBFunct.CSQL(DataLettura, ClsB_Base.ConvSQL.Data)
                                    UpdatePresG = UpdatePresG & " AND CA_PROGR = " & ClsB_Base.DBFunct.CSQL(KM, ClsB_Base.ConvSQL.Numero)

                                    ClsB_Base.DBFunct.ExecuteSQL(UpdatePresG, Nothing,, Nothing,,, ResultUpdate)

                                    CartelOK = True

                                    ' ''''''''''''''''''''''''''''''
                                    ' EVITO SALVATAGGIO SUCC.
                                    If SensoLetto = "E" Then
                                        ErroreSuTimbrature = True
                                    End If
                                    ' ''''''''''''''''''''''''''''''
                                    Exit Do
                                End If
                            End If ' OVERLAPPING
                        Loop

                        SqlOrd.Close()
                        SqlOrd = Nothing

                        ' Nothing took the reading, so a new row follows the last one: a day with
                        ' rows 1 and 2, both closed earlier, gets row 3. The on-call flag goes
                        ' with this insert only.
                        If CartelOK = False Then
                            KM = KM + 1

                            AcquisizioneTimbrature_InsertCartel(CodDipe, DataLettura, KM, OraLettura, RespReper)

                            If SensoLetto = "U" Then
                                ErroreSuTimbrature = True
                            End If
                            '
                            '''''''''''''''''''''''''''''''''''''''''''''''''
                        End If

                        If ErroreSuTimbrature Then
                            Dim ErrPres As New PresenzeErrori(CodDipe, DataLettura, OraLettura)
                            ErrPres.Descri = "Senso di Timbratura errato"
                            ErrPres.Orol = OrologioLetto
                            ErrPres.Senso = SensoLetto

                            ErrPres.Salva()
                        End If
                    End If
                End If
            Next

            ' All readings have now been applied, whatever happens to the file afterwards.
            ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, (16))

            '*************************************************************************************'
            ' ESPORTARE IL FLUSSO PER ARCHIVIAZIONE
            '*************************************************************************************'
            Dim wFileToElimina As String = ClsB_Base.Global.GetPath_Archivio("PRESENZE") & "\" & LormeTo.Gea.GED_AddPref2FileName() & "TIMB" _
                                & "_" & ClsB_Base.Global.ConvD_AAAAMMGG(Now(), False) _
                                & "_" & ClsB_Base.Global.ConvNSConZero(Now().Hour, 2) _
                                & ClsB_Base.Global.ConvNSConZero(Now().Minute, 2) _
                                & ClsB_Base.Global.ConvNSConZero(Now().Second, 2) _
                                & ".TXT"

            ' The archive name is the PRESENZE archive path, a prefix from GED_AddPref2FileName,
            ' TIMB, today's date and the current hour, minute and second, ending in .TXT. If that
            ' name already exists the file stays in place and a message is returned, although
            ' every reading has already been applied.
            If ClsB_Base.IO.IOExist(wFileToElimina) = False Then
                ClsB_Base.IO.IOFileRename(FileName, wFileToElimina)
            Else
                Return "File timbrature non copiato in " + ClsB_Base.Global.Conv(wFileToElimina, VariantType.String)
            End If

            ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, (0), False)

        Catch

        End Try

        ' Reached both after completion and after any caught exception.
        Return ""
    End Function
    ''' <summary>
    ''' Saves the last acquisition date under GBL_DATAULTACQ through InsertTACONFIG. In web builds
    ''' it also copies the date into the current session, so the session matches the global value.
    ''' </summary>
    Private Sub SalvaDataUltAcqTimb()
        Dim ConfigKey As String = "GBL_DATAULTACQ"
        If ClsB_Base.Global.IsWebProject Then
            ' USO DI HTTPCONTEXT PER NON USARE DIRETTAMENTE WEB
            System.Web.HttpContext.Current.Session(ConfigKey) = LormeTo.Gea.GBL_DATAULTACQ
        End If
        LormeTo.Gea.InsertTACONFIG(ConfigKey, LormeTo.Gea.GBL_DATAULTACQ)
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub AcquisizioneTimbrature_InsertCartel(ByVal CodDipe As String, ByVal DataTimbratura As Date, ByVal PROGR As Integer, ByVal OraTimbratura As Date, ByVal IsReper As Boolean)
        ' Inserts a clocking row that is open at the exit. It gets the given entry, exit 00.00,
        ' empty shift codes, zero minutes, forced cut times of 00.00 and the on-call flag in
        ' CA_MINCALC_P5. The column list and the VALUES list must stay in the same order, 21 items
        ' each.
        Dim CommsqlI_Cartel As String = "INSERT INTO CA_CARTEL ("

        CommsqlI_Cartel = CommsqlI_Cartel & "CA_CODDIP, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_DATA, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_PROGR, "

        CommsqlI_Cartel = CommsqlI_Cartel & "CA_ENT, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_ENT_STRING, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_ENT_MODMAN, "

        CommsqlI_Cartel = CommsqlI_Cartel & "CA_USC, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_USC_STRING, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_USC_MODMAN, "

        CommsqlI_Cartel = CommsqlI_Cartel & "CA_TURNO, "

        CommsqlI_Cartel = CommsqlI_Cartel & "CA_MINCALC, "

        CommsqlI_Cartel = CommsqlI_Cartel & "CA_MINCALC_P1, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_MINCALC_P2, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_MINCALC_P3, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_MINCALC_P4, "
        ' Gestione reperibilita' 20151023
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_MINCALC_P5, "

        CommsqlI_Cartel = CommsqlI_Cartel & "CA_TAGLIOENT_FORZ, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_TAGLIOENT_FORZ_STRING, "

        CommsqlI_Cartel = CommsqlI_Cartel & "CA_TAGLIOUSC_FORZ, "
        CommsqlI_Cartel = CommsqlI_Cartel & "CA_TAGLIOUSC_FORZ_STRING, "

        CommsqlI_Cartel = CommsqlI_Cartel & "CA_TURNO_FORZ) "

        CommsqlI_Cartel = CommsqlI_Cartel & " VALUES ("

        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(CodDipe, ClsB_Base.ConvSQL.Stringa) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(DataTimbratura, ClsB_Base.ConvSQL.Data) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(PROGR, ClsB_Base.ConvSQL.Numero) & ", "

        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.Conv(OraTimbratura, VariantType.Date), ClsB_Base.ConvSQL.Data) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.ConvOS(OraTimbratura), ClsB_Base.ConvSQL.Stringa) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(False, ClsB_Base.ConvSQL.Logico) & ", "

        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.ConvSO("00.00"), ClsB_Base.ConvSQL.Data) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL("00.00", ClsB_Base.ConvSQL.Stringa) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(False, ClsB_Base.ConvSQL.Logico) & ", "

        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL("", ClsB_Base.ConvSQL.Stringa) & ", "

        ' Five zeros in turn: CA_MINCALC, then CA_MINCALC_P1 to CA_MINCALC_P4.
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(0, ClsB_Base.ConvSQL.Numero) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(0, ClsB_Base.ConvSQL.Numero) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(0, ClsB_Base.ConvSQL.Numero) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(0, ClsB_Base.ConvSQL.Numero) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(0, ClsB_Base.ConvSQL.Numero) & ", "
        ' 20151023 Servizio di reperibilita'
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(IsReper, ClsB_Base.ConvSQL.Logico) & ", "


        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.ConvSO("00.00"), ClsB_Base.ConvSQL.Data) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL("00.00", ClsB_Base.ConvSQL.Stringa) & ", "

        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.ConvSO("00.00"), ClsB_Base.ConvSQL.Data) & ", "
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL("00.00", ClsB_Base.ConvSQL.Stringa) & ", "

        ' TURNOFORZ
        CommsqlI_Cartel = CommsqlI_Cartel & ClsB_Base.DBFunct.CSQL("", ClsB_Base.ConvSQL.Stringa) & ") "


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        ClsB_Base.DBFunct.ExecuteSQL(CommsqlI_Cartel)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    End Sub

    ' ELABORAZIONE FLUSSO PER LA GESTIONE DEL CARTELLINO AGGREGATO
    Public Function AcquisizioneDaCSV(ByVal FileCSV As String, ByVal wInputMese As Integer, ByVal wInputAnno As Integer, Optional ByVal ProgressBar1 As Object = Nothing) As String
        ' Imports a monthly CSV sheet in two passes. First every line is parsed into a
        ' PresenzeGiornata_RigaAcquisizioneDaCSV value, then each value is saved as a fresh day.
        ' Lines starting with CODICE switch the current employee, and lines whose first column is
        ' a day number from 1 to 31 become days of that employee. The empty string is returned
        ' both on completion and after any caught exception.
        Try

            If ClsB_Base.IO.IOExist(ClsB_Base.Global.Conv(FileCSV, VariantType.String)) = False Then
                Return ClsB_Base.Global.Traduci("File non trovato", ClsB_Base.Global.GlobalLanguage.vbItaliano, True, True, False) + vbCrLf + ClsB_Base.Global.Conv(FileCSV, VariantType.String)
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''''' CONTROLLO DATA
            If wInputMese >= 1 And wInputMese <= 12 Then
                ' OK
            Else
                Return "Mese non valido"
            End If

            If wInputAnno >= 2000 And wInputAnno <= 2100 Then
                ' OK
            Else
                Return "Anno non valido"
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, (0), True)

            Dim RigaCartelDaCSV As PresenzeGiornata_RigaAcquisizioneDaCSV

            Dim ColRighiecartellino As New Collection
            ClsB_Base.Global.ClearCollection(ColRighiecartellino)

            Dim RigheCSV As New ArrayList
            RigheCSV = ClsB_Base.IO.IOReadBinaryFile_ArrayList(FileCSV)

            Dim CurrentCodDipePRES As String = ""
            Dim CurrentDatagPRES As String = ""

            Dim DipeX As LormeTo.Dipendente = Nothing

            Dim TestoR As String
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            For Each TestoR In RigheCSV
                ' The first column decides the line's role: a header, a day, or neither.
                Dim Col As String = ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 1, ";")
                If Mid(UCase(ClsB_Base.Global.Conv(Col, VariantType.String)), 1, 6) = "CODICE" Then
                    ' INTESTAZIONE DEL DIPENDENTE: CODICE, MESE E ANNO
                    Dim CodiceCol As String = ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 2, ";")
                    ' In a header, column 2 is the employee code, and columns 7 and 8 are read as
                    ' month and year.
                    Dim RigaOR As Integer = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 7, ";"), VariantType.Integer)
                    Dim ColOR As Integer = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 8, ";"), VariantType.Integer)

                    ' Reset first so that day lines after a header for an unknown employee are
                    ' skipped, not credited to the previous employee.
                    CurrentCodDipePRES = ""
                    CurrentDatagPRES = ""
                    '''''''''''''''''''''''''''''''''''''''''''''''''''


                    DipeX = New LormeTo.Dipendente(ClsB_Base.Global.Conv(CodiceCol, VariantType.String), False)

                    ' DipeX stays on this header's employee. Later absence lines without minutes
                    ' therefore use this employee's due minutes.
                    If DipeX.Exist Then
                        CurrentCodDipePRES = ClsB_Base.Global.Conv(CodiceCol, VariantType.String)

                        If (RigaOR >= 1 And RigaOR <= 12) Then
                            ' ok
                        Else
                            RigaOR = ClsB_Base.Global.Conv(wInputMese, VariantType.Integer)
                        End If

                        If (ColOR >= 2000 And ColOR <= 2100) Then
                            ' ok
                        Else
                            ColOR = ClsB_Base.Global.Conv(wInputAnno, VariantType.Integer)
                        End If


                        ' Stored as MMYYYY: month 3 becomes 03 followed by the four-digit year,
                        ' ready to have the day put in front.
                        CurrentDatagPRES = ClsB_Base.Global.ConvNSConZero(RigaOR, 2) & ClsB_Base.Global.ConvNSConZero(ColOR, 4)
                    End If
                End If

                If ClsB_Base.Global.Conv(Col, VariantType.Integer) >= 1 And ClsB_Base.Global.Conv(Col, VariantType.Integer) <= 31 Then
                    ' Setting the structure to Nothing below clears every field, so nothing
                    ' carries over from the previous day line.
                    If CurrentCodDipePRES <> "" Then
                        ' RIGA DA TRASFERIRE
                        RigaCartelDaCSV = Nothing

                        ' ASSEGNO AD OGNI RIGA LA CHIAVE PER FARE READ/WRITE
                        RigaCartelDaCSV.CodDipe = CurrentCodDipePRES

                        ' The day plus the stored MMYYYY gives DDMMYYYY, so day 7 becomes 07
                        ' followed by month and year.
                        RigaCartelDaCSV.DataGG = ClsB_Base.Global.ConvGGMMAAAA_D(ClsB_Base.Global.ConvNSConZero(CLng(Col), 2) & CurrentDatagPRES)

                        ' Columns 4 to 6 hold the first segment and columns 7 to 9 the second,
                        ' each as entry, exit and shift code.
                        Dim TipoTurnoLinea1 As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 3, ";"), VariantType.String)

                        RigaCartelDaCSV.Ent_S_1 = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 4, ";"), VariantType.String)
                        RigaCartelDaCSV.Usc_S_1 = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 5, ";"), VariantType.String)
                        RigaCartelDaCSV.Turno_1 = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 6, ";"), VariantType.String)


                        RigaCartelDaCSV.Ent_S_2 = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 7, ";"), VariantType.String)
                        RigaCartelDaCSV.Usc_S_2 = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 8, ";"), VariantType.String)
                        RigaCartelDaCSV.Turno_2 = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 9, ";"), VariantType.String)

                        ' FORMATO ORARIO
                        RigaCartelDaCSV.Ent_S_1 = AcquisizioneDaCSV_FormatOrario(RigaCartelDaCSV.Ent_S_1)
                        ' Invalid or empty times become empty strings here, which later disables
                        ' that segment.
                        RigaCartelDaCSV.Usc_S_1 = AcquisizioneDaCSV_FormatOrario(RigaCartelDaCSV.Usc_S_1)
                        RigaCartelDaCSV.Ent_S_2 = AcquisizioneDaCSV_FormatOrario(RigaCartelDaCSV.Ent_S_2)
                        RigaCartelDaCSV.Usc_S_2 = AcquisizioneDaCSV_FormatOrario(RigaCartelDaCSV.Usc_S_2)


                        RigaCartelDaCSV.IsCartel = True
                        RigaCartelDaCSV.IsReper = False
                        ' An R in column 10 marks the day as on-call on its clocking rows.
                        If ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 10, ";"), VariantType.String) = "R" Then
                            RigaCartelDaCSV.IsReper = True
                        End If

                        RigaCartelDaCSV.IsLavoraz = False

                        ' Column 3 picks the tables: L for work-time only, LC for both, and
                        ' anything else for clocking only.
                        Select Case TipoTurnoLinea1
                            Case "L"
                                RigaCartelDaCSV.IsCartel = False
                                RigaCartelDaCSV.IsLavoraz = True
                            Case "LC"
                                RigaCartelDaCSV.IsCartel = True
                                RigaCartelDaCSV.IsLavoraz = True
                        End Select

                        'TL_PROGETTO
                        RigaCartelDaCSV.Progetto = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 12, ";"), VariantType.String)
                        ' A project or activity description forces work-time rows even when column
                        ' 3 asked for clocking only.
                        If RigaCartelDaCSV.Progetto <> "" Then RigaCartelDaCSV.IsLavoraz = True

                        'TL_DESCRATT
                        RigaCartelDaCSV.DescrAtt = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 13, ";"), VariantType.String)
                        If RigaCartelDaCSV.DescrAtt <> "" Then RigaCartelDaCSV.IsLavoraz = True

                        'AS_ASSENZA
                        RigaCartelDaCSV.Assenza = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 15, ";"), VariantType.String)
                        'AS_MINUTI
                        Dim MinAssCSV As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 16, ";"), VariantType.String)
                        ' Absence minutes are written in column 16 as a time and converted to a
                        ' minute count.
                        RigaCartelDaCSV.MinutiAssenza = ClsB_Base.Global.ConvOMinuti(ClsB_Base.Global.ConvSO(MinAssCSV))

                        ' An absence with no minutes gets the employee's due minutes for that day
                        ' when they are positive; otherwise it stays 0.
                        If RigaCartelDaCSV.Assenza <> "" And RigaCartelDaCSV.MinutiAssenza = 0 Then
                            Dim MinDaFare As Integer = DipeX.MinutiDaFare(RigaCartelDaCSV.DataGG)
                            If MinDaFare > 0 Then
                                RigaCartelDaCSV.MinutiAssenza = MinDaFare
                            End If
                        End If
                        'CO_NOTE
                        RigaCartelDaCSV.NoteCompensazione = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 17, ";"), VariantType.String)
                        'CO_MINUTI
                        Dim MinCompCSV As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 18, ";"), VariantType.String)
                        RigaCartelDaCSV.MinutiCompensazione = ClsB_Base.Global.ConvOMinuti(ClsB_Base.Global.ConvSO(MinCompCSV))


                        ColRighiecartellino.Add(RigaCartelDaCSV)
                    End If
                End If
            Next

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


            ''''''''''''''''''''''''''''''''''''''''''''+
            ' SALVATAGGIO ROWS
            Dim ContatoreRec As Integer = 0

            ' Second pass: each parsed day is saved on its own.
            For Each rowCol As PresenzeGiornata_RigaAcquisizioneDaCSV In ColRighiecartellino

                Dim RowRV As PresenzeGiornata_RigaAcquisizioneDaCSV
                RowRV = rowCol

                Try
                    ContatoreRec = ContatoreRec + 1

                    Dim Val_ProgressBar As Single
                    ' The truncated percentage of days handled: 3 of 8 gives Int(37.5) = 37.
                    Val_ProgressBar = CType(Int((ContatoreRec / ColRighiecartellino.Count) * 100), Single)
                    ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, (Val_ProgressBar), True)
                Catch

                End Try

                ' The new instance loads the stored day, since LoadDetails defaults to True, and
                ' the four lists are then cleared. Only this line's content is therefore handed to
                ' the save.
                Dim CartelX As New PresenzeGiornata(RowRV.CodDipe, RowRV.DataGG)
                CartelX.Cartellino_Righe.Clear()
                CartelX.TempiLav_Righe.Clear()
                CartelX.Assenze_Righe.Clear()
                CartelX.Compens_Righe.Clear()


                ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' GESTISCO ASS, COMPENS 

                For S As Integer = 1 To 2
                    Dim CurEnt As String = ClsB_Base.Global.Conv(RowRV.Ent_S_1, VariantType.String)
                    Dim CurUsc As String = ClsB_Base.Global.Conv(RowRV.Usc_S_1, VariantType.String)

                    Dim CurTurno As String = ClsB_Base.Global.Conv(RowRV.Turno_1, VariantType.String)
                    If S = 2 Then
                        CurEnt = ClsB_Base.Global.Conv(RowRV.Ent_S_2, VariantType.String)
                        CurUsc = ClsB_Base.Global.Conv(RowRV.Usc_S_2, VariantType.String)

                        CurTurno = ClsB_Base.Global.Conv(RowRV.Turno_2, VariantType.String)
                    End If

                    ' A segment is used only when both times survived
                    ' AcquisizioneDaCSV_FormatOrario. An entry of 08.00 with an empty exit yields
                    ' no row for that segment.
                    If Len(CurEnt) = 5 And Len(CurUsc) = 5 Then

                        Dim wEnt As Date = ClsB_Base.Global.ConvSO(CurEnt)
                        Dim wUsc As Date = ClsB_Base.Global.ConvSO(CurUsc)

                        ' The clocking row gets the sheet's shift code as forced shift and the
                        ' day's on-call flag.
                        If RowRV.IsCartel Then
                            Dim RowCartel As PresenzeGiornata_Cartellino

                            RowCartel = Nothing

                            RowCartel.Ent = wEnt
                            RowCartel.Ent_S = CurEnt

                            RowCartel.Usc = wUsc
                            RowCartel.Usc_S = CurUsc

                            'CA_TURNOFORZ
                            RowCartel.TurnoForz = CurTurno

                            ' REPER
                            RowCartel.IsReper = RowRV.IsReper

                            CartelX.Cartellino_Righe.Add(RowCartel)

                        End If

                        ' The same segment can also become a work-time row carrying the day's
                        ' project and description.
                        If RowRV.IsLavoraz Then
                            Dim RowTempiLav As PresenzeGiornata_TempiLav
                            RowTempiLav = Nothing

                            RowTempiLav.Ent = wEnt
                            RowTempiLav.Ent_S = CurEnt

                            RowTempiLav.Usc = wUsc
                            RowTempiLav.Usc_S = CurUsc

                            'TL_PROGETTO
                            RowTempiLav.Progetto = ClsB_Base.Global.Conv(RowRV.Progetto, VariantType.String)

                            'TL_DESCRATT
                            RowTempiLav.DescrAtt = ClsB_Base.Global.Conv(RowRV.DescrAtt, VariantType.String)

                            CartelX.TempiLav_Righe.Add(RowTempiLav)

                        End If
                    End If
                Next


                ' At most one absence row per day, using the code and minutes already resolved in
                ' the first pass.
                If ClsB_Base.Global.Conv(RowRV.Assenza, VariantType.String) <> "" Then
                    Dim RowAssen As New PresenzeGiornata_Assenze

                    RowAssen.Assenza = ClsB_Base.Global.Conv(RowRV.Assenza, VariantType.String)
                    RowAssen.Minuti = ClsB_Base.Global.Conv(RowRV.MinutiAssenza, VariantType.Integer)

                    CartelX.Assenze_Righe.Add(RowAssen)

                End If

                ' A compensation row is added when either the note or the minutes is set.
                If (ClsB_Base.Global.Conv(RowRV.NoteCompensazione, VariantType.String) <> "" Or ClsB_Base.Global.Conv(RowRV.MinutiCompensazione, VariantType.Integer) <> 0) Then
                    Dim RowCompen As New PresenzeGiornata_Compens

                    RowCompen.Note = ClsB_Base.Global.Conv(RowRV.NoteCompensazione, VariantType.String)
                    RowCompen.Minuti = ClsB_Base.Global.Conv(RowRV.MinutiCompensazione, VariantType.Integer)

                    CartelX.Compens_Righe.Add(RowCompen)

                End If


                ' With SaveDetails True this writes the clocking, work-time, absence and
                ' compensation rows for this employee and day. MinCalc is then calculated only for
                ' clocking rows whose forced shift, taken from the sheet, is empty.
                CartelX.Salva(True, Nothing, Nothing, RowRV.CodDipe, True)

            Next

            ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, (0), False)

        Catch
        End Try

        Return ""
    End Function
    ''' <summary>
    ''' Accepts only five-character text with hour 0 to 23 and minutes 0 to 59, and returns it as
    ''' HH.MM; anything else becomes empty. The third character is not checked, so 08:30 becomes
    ''' 08.30, while 8.30 and 24.00 become empty.
    ''' </summary>
    Private Function AcquisizioneDaCSV_FormatOrario(ByVal wOraIN As String) As String
        Dim RVX As String = wOraIN
        Try


            If Not Len(RVX) = 5 Then Return ""
            Dim oraX As Integer = ClsB_Base.Global.Conv(Mid(RVX, 1, 2), VariantType.Integer)
            Dim MinutiX As Integer = ClsB_Base.Global.Conv(Mid(RVX, 4, 2), VariantType.Integer)

            ' A zero hour is accepted only when its text is exactly 00.
            If oraX = 0 Then
                If Mid(RVX, 1, 2) <> "00" Then Return ""
            End If

            If oraX > 23 Then Return ""
            If MinutiX > 59 Then Return ""

            RVX = ClsB_Base.Global.ConvNSConZero(oraX, 2) & "." & ClsB_Base.Global.ConvNSConZero(MinutiX, 2)

        Catch
        End Try

        ' If a conversion throws, RVX still holds the input, so the original text is returned
        ' unchanged.
        Return RVX

    End Function

    ' ELABORAZIONE FLUSSO PER LA GESTIONE DEL CARTELLINO AGGREGATO
    Public Function AcquisizioneDaCSV_SIT(ByVal FileCSV As String, Optional ByVal ProgressBar1 As Object = Nothing) As String
        Try


            If ClsB_Base.IO.IOExist(ClsB_Base.Global.Conv(FileCSV, VariantType.String)) = False Then
                Return ClsB_Base.Global.Traduci("File non trovato", ClsB_Base.Global.GlobalLanguage.vbItaliano, True, True, False) + vbCrLf + ClsB_Base.Global.Conv(FileCSV, VariantType.String)
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, (0), True)

            ' CARICO LA COLLECTION DI RICERCA PER NOME COGNOME
            Dim CodPerNome As New Collection

            ' Each employee is indexed twice: surname then name, and name then surname, in upper
            ' case and trimmed. A key already present makes Add throw, and the Catch skips it.
            ' When two people share a name, the first one read keeps it. If the first Add throws,
            ' the second is skipped as well.
            Dim DBRead As New ClsB_Base.DBReader
            DBRead.Open("", Nothing, "SELECT * FROM CA_ANAG")
            Do While DBRead.Read()

                Dim CurCOD As String = DBRead.FieldValue("AN_COD").ToString
                Dim CurNOMECOGNOME As String = DBRead.FieldValue("AN_COGNOME").ToString & " " & DBRead.FieldValue("AN_NOME").ToString
                Dim CurCOGNOMENOME As String = DBRead.FieldValue("AN_NOME").ToString & " " & DBRead.FieldValue("AN_COGNOME").ToString

                Try
                    CodPerNome.Add(CurCOD, Trim(UCase(CurNOMECOGNOME)))
                    CodPerNome.Add(CurCOD, Trim(UCase(CurCOGNOMENOME)))
                Catch
                End Try
            Loop
            DBRead.Close()
            DBRead = Nothing


            Dim RigaCartelDaCSV As PresenzeGiornata_RigaAcquisizioneDaCSV

            Dim ColRighiecartellino As New Collection
            ClsB_Base.Global.ClearCollection(ColRighiecartellino)

            ' Stays today's date if the file has fewer than two lines.
            Dim CurrentDATA As Date = Now.Date

            Dim RigaFLX As Integer = 0

            Dim Sep_col As String = ";"

            Dim RigheCSV As New ArrayList
            RigheCSV = ClsB_Base.IO.IOReadBinaryFile_ArrayList(FileCSV)


            Dim DipeX As LormeTo.Dipendente = Nothing

            Dim TestoR As String
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            For Each TestoR In RigheCSV
                RigaFLX = RigaFLX + 1
                If RigaFLX = 2 Then
                    ' LEGGO LA DATA DALL'INTESTAZIONE
                    CurrentDATA = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 3, Sep_col), VariantType.Date)

                    ' A date before the fixed cutoff in the code is taken as a wrong separator or
                    ' format. Returning here leaves the database untouched, since saving happens
                    ' only in the second pass.
                    If CurrentDATA.Date < New Date(2018, 1, 1) Then
                        Return "Errore riconoscimento della data" & vbCrLf & "Il separatore di colonne potrebbe non essere ';' oppure " & vbCrLf & "la data presente nella riga2-col.3 non è nel nel formato GG/MM/AA"
                    End If
                ElseIf RigaFLX >= 4 Then

                    ' An empty name in column 3 ends the data; any later lines are ignored.
                    Dim Cognome As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 3, Sep_col), VariantType.String)
                    If Cognome = "" Then
                        Exit For
                    End If

                    Dim OrarioLEGGE As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(TestoR, 1, 5, Sep_col), VariantType.String)

                    ' Column 5 holds the schedule, and its first and last five characters are
                    ' entry and exit, so 08.00-12.00 gives 08.00 and 12.00.
                    Dim ORAE As String = Mid(OrarioLEGGE, 1, 5)
                    Dim ORAU As String = Right(OrarioLEGGE, 5)

                    Dim CodDipe As String = ""


                    Try
                        ' Collection keys compare without regard to case, but the cell text is not
                        ' trimmed, so extra spaces make the lookup fail.
                        CodDipe = CodPerNome(Cognome)
                    Catch ex As Exception
                        CodDipe = ""
                    End Try

                    If CodDipe = "" Then
                        ' An unmatched name shows a message and only that line is skipped; the
                        ' import goes on.
                        ClsB_Base.Global.Messaggio(Cognome & " non riconosciuto" & vbCrLf & "Il codice non è stato trovato e il cartellino non sarà caricato")
                    Else

                        ' Setting the structure to Nothing clears every field, so nothing carries
                        ' over from the previous line.
                        RigaCartelDaCSV = Nothing

                        RigaCartelDaCSV.CodDipe = CodDipe
                        RigaCartelDaCSV.DataGG = CurrentDATA

                        RigaCartelDaCSV.Ent_S_1 = ClsB_Base.Global.Conv(ORAE, VariantType.String)
                        RigaCartelDaCSV.Usc_S_1 = ClsB_Base.Global.Conv(ORAU, VariantType.String)
                        RigaCartelDaCSV.Turno_1 = ""

                        RigaCartelDaCSV.Ent_S_2 = ""
                        RigaCartelDaCSV.Usc_S_2 = ""
                        RigaCartelDaCSV.Turno_2 = ""

                        ' FORMATO ORARIO
                        RigaCartelDaCSV.Ent_S_1 = AcquisizioneDaCSV_FormatOrario(RigaCartelDaCSV.Ent_S_1)
                        RigaCartelDaCSV.Usc_S_1 = AcquisizioneDaCSV_FormatOrario(RigaCartelDaCSV.Usc_S_1)

                        ' Both flags are set, so the one segment becomes a clocking row and a
                        ' work-time row.
                        RigaCartelDaCSV.IsCartel = True
                        RigaCartelDaCSV.IsLavoraz = True

                        RigaCartelDaCSV.IsReper = False

                        RigaCartelDaCSV.Assenza = ""
                        RigaCartelDaCSV.MinutiAssenza = 0

                        RigaCartelDaCSV.NoteCompensazione = ""
                        RigaCartelDaCSV.MinutiCompensazione = 0

                        ColRighiecartellino.Add(RigaCartelDaCSV)
                    End If
                End If
            Next

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


            ''''''''''''''''''''''''''''''''''''''''''''+
            ' SALVATAGGIO ROWS
            Dim ContatoreRec As Integer = 0

            For Each rowCol As PresenzeGiornata_RigaAcquisizioneDaCSV In ColRighiecartellino

                Dim RowRV As PresenzeGiornata_RigaAcquisizioneDaCSV
                RowRV = rowCol

                Try
                    ContatoreRec = ContatoreRec + 1

                    Dim Val_ProgressBar As Single
                    Val_ProgressBar = CType(Int((ContatoreRec / ColRighiecartellino.Count) * 100), Single)
                    ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, (Val_ProgressBar), True)
                Catch

                End Try

                ' As in AcquisizioneDaCSV, the stored day is loaded and then cleared, so the save
                ' receives only this line's rows.
                Dim CartelX As New PresenzeGiornata(RowRV.CodDipe, RowRV.DataGG)
                CartelX.Cartellino_Righe.Clear()
                CartelX.TempiLav_Righe.Clear()
                CartelX.Assenze_Righe.Clear()
                CartelX.Compens_Righe.Clear()


                ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                For S As Integer = 1 To 2
                    Dim CurEnt As String = ClsB_Base.Global.Conv(RowRV.Ent_S_1, VariantType.String)
                    Dim CurUsc As String = ClsB_Base.Global.Conv(RowRV.Usc_S_1, VariantType.String)

                    Dim CurTurno As String = ClsB_Base.Global.Conv(RowRV.Turno_1, VariantType.String)
                    If S = 2 Then
                        CurEnt = ClsB_Base.Global.Conv(RowRV.Ent_S_2, VariantType.String)
                        CurUsc = ClsB_Base.Global.Conv(RowRV.Usc_S_2, VariantType.String)

                        CurTurno = ClsB_Base.Global.Conv(RowRV.Turno_2, VariantType.String)
                    End If

                    ' Only the first segment can pass this test, because the second segment's
                    ' times are always empty here.
                    If Len(CurEnt) = 5 And Len(CurUsc) = 5 Then

                        Dim wEnt As Date = ClsB_Base.Global.ConvSO(CurEnt)
                        Dim wUsc As Date = ClsB_Base.Global.ConvSO(CurUsc)

                        If RowRV.IsCartel Then
                            Dim RowCartel As PresenzeGiornata_Cartellino

                            RowCartel = Nothing

                            RowCartel.Ent = wEnt
                            RowCartel.Ent_S = CurEnt

                            RowCartel.Usc = wUsc
                            RowCartel.Usc_S = CurUsc

                            'CA_TURNOFORZ
                            RowCartel.TurnoForz = CurTurno

                            ' REPER
                            RowCartel.IsReper = RowRV.IsReper

                            CartelX.Cartellino_Righe.Add(RowCartel)

                        End If

                        If RowRV.IsLavoraz Then
                            Dim RowTempiLav As PresenzeGiornata_TempiLav
                            RowTempiLav = Nothing
                            RowTempiLav.Ent = wEnt
                            RowTempiLav.Ent_S = CurEnt

                            RowTempiLav.Usc = wUsc
                            RowTempiLav.Usc_S = CurUsc

                            'TL_PROGETTO
                            RowTempiLav.Progetto = ClsB_Base.Global.Conv(RowRV.Progetto, VariantType.String)

                            'TL_DESCRATT
                            RowTempiLav.DescrAtt = ClsB_Base.Global.Conv(RowRV.DescrAtt, VariantType.String)

                            CartelX.TempiLav_Righe.Add(RowTempiLav)

                        End If
                    End If
                Next


                ' Each recognised line is saved on its own. SaveDetails True also passes the
                ' cleared absence and compensation lists to their saves.
                CartelX.Salva(True, Nothing, Nothing, RowRV.CodDipe, True)

            Next

            ClsB_Base.Global.ProgressBar_SetValue(ProgressBar1, (0), False)

            ' ContatoreRec counts the days saved, that is the recognised names. Unmatched names
            ' are not counted.
            Return "Righe timbrature importate : " & ContatoreRec

        Catch

            ' Any exception from the reads or saves ends the import with this message. Days saved
            ' before the failure stay saved.
            Return "Operazione fallita"
        End Try
    End Function

End Class
