' Handles a customer delivery note whose header is in BO_TESTATA and whose rows are in
' BO_DETTAGLIO, building on the Documenti base. The constructor sets the document kind and
' defaults, reads the header when given a non-zero internal number, and can load the detail rows
' and bind them to a list view passed in. That list view is stored in a field, so the row refresh
' methods only act once Load_Details has stored one. Setting DocumentoStampato to True assigns the
' external number on first print, while GetPK maps an external number, year and series back to the
' internal key.
Imports System.Windows.Forms
Imports ClsB_Base
Imports ClsB_BaseUC
Imports DorroVo

Partial Public Class DDTClienti
    Inherits Documenti

    ''' <summary>
    ''' Detail table name, also used as the column prefix in the row SELECT lists.
    ''' </summary>
    Private Table_Details_Righe As String = "BO_DETTAGLIO"

    Public Dipendente As String
    Public DurataIntervento As Integer
    Public DaFatturare As Boolean
    Private Stampata As Boolean
    ''' <summary>
    ''' Captures Stampata at the end of the constructor, after any header read.
    ''' </summary>
    Private OldStampata As Boolean
    Public Fatturata As Boolean
    Public RifMovMag As Long = 0
    Private OldTipoDocumento As String = ""
    Private bNoteCredito As Boolean = False
    Private bMovMag As Boolean = True

    Private sModuloStampa As String = "DDT"

    ''' <summary>
    ''' Filled only when the constructor reads an existing header; they stay Nothing for a new
    ''' document created with number 0.
    ''' </summary>
    Private SalvaTipoDocumentoDaReadTable As String = Nothing
    ' Gestito per il momento solo Stampa DDT con scelta TipoDocumento
    Private SalvaSerieDaReadTable As String = Nothing

    Public sIntestazioneGriglie As String = ""

    ''' <summary>
    ''' Bound by Load_Details; while it is Nothing, RefreshListView_Righe does nothing.
    ''' </summary>
    Private DDTCliente_Riga_LV As Object = Nothing
    Public DDTCliente_Riga_LV_SoloCampi() As String = Nothing

    Public DDTCliente_Righe As New Collection
    Public DDTCliente_Riga_Current As DDTCliente_Riga

    Public GeneraFattureDaDDT_Veloce_CreaNewFatt_UltimoNumero As Long = 0

    Public Sub New(Optional ByVal Numero As Long = 0,
                    Optional ByVal LoadDetails As Boolean = False,
                    Optional ByVal NOTUSED_1 As Object = Nothing,
                    Optional ByVal ClsFather As DBClass = Nothing,
                    Optional ByVal NOTUSED_2 As Object = Nothing,
                    Optional ByVal ListViewWpf_DDTCliente_Riga As Object = Nothing)

        'si posiziona sul documento se numero diverso da zero.
        'in caso contrario commuta in inserimento

        If ClsFather IsNot Nothing Then
            ' Set first, before any read the constructor performs.
            SetTransactionObject(ClsFather)
        End If

        ' Type and defaults are applied before ReadTable, so a read at a non-zero number runs
        ' after them.
        W_Tipo = GEA_TipoDocumento.DDTClienti
        ContrDefault_Cod = GetGBL_CONTRVEN()
        SetPropertiesDefault()

        WindowGestione_DLL = "MelviRo.DLL"
        WindowGestione_Nome = "DDT01_WPF"

        Table = "BO_TESTATA"

        W_Numero = Numero

        ' Zero means a new document, so nothing is read.
        If W_Numero <> 0 Then

            ReadTable()

            ' Gestito per il momento solo Stampa DDT con scelta TipoDocumento
            SalvaTipoDocumentoDaReadTable = TipoDocumento
            SalvaSerieDaReadTable = Num_Es.Serie
        End If

        ' E.g. number 125 gives "DDT Clienti N.Int.125".
        DescrizioneOggettoDBClass = "DDT Clienti N.Int." & W_Numero

        If LoadDetails Then
            Load_Details(ListViewWpf_DDTCliente_Riga)
        End If

        NomePrefixDettaglio = "DB_"

        AllineamentoCapZIP()

        OldStampata = Stampata

    End Sub

    ''' <summary> Procedura di caricamento delle righe dei dettagli </summary>
    Public Sub Load_Details(Optional ByVal ListViewWpf_DDTCliente_Riga As Object = Nothing)

        IgnoreLinkTableDetails = False
        ' Loads every column of the rows, while the grid below shows only the computed column
        ' list.
        LoadDDTCliente_Righe(0, "*")

        DDTCliente_Riga_LV = Nothing
        If ListViewWpf_DDTCliente_Riga IsNot Nothing Then
            DDTCliente_Riga_LV = ListViewWpf_DDTCliente_Riga
            LoadWPFListView_Details(DDTCliente_Riga_LV, DDTCliente_Righe, DDTCliente_Riga_Current, GetSoloCampiDDT01_Righe(), False, "", True)
        End If

    End Sub

    ''' <summary> Costruzione dei campi da visualizzare nella griglia dei dettagli </summary>
    Private Function GetSoloCampiDDT01_Righe() As String()

        ' Add order is the grid's column order, and each optional column depends on a global
        ' setting.
        Dim Lista As New ArrayList
        Lista.Clear()

        Lista.Add("DB_ART")
        Lista.Add("DB_DESCRART")
        If GetGBL_VARIANTI() Then
            Lista.Add("DB_VAR")
        End If
        Lista.Add("DB_UNMIS")
        Lista.Add("DB_QTA")
        Lista.Add("DB_PREZZO")
        If Not GetGBL_NASCONDI_SCONTO_1() Then
            Lista.Add("DB_SC1")
        End If
        If Not GetGBL_NASCONDI_SCONTO_2() Then
            Lista.Add("DB_SC2")
        End If
        If Not GetGBL_NASCONDI_SCONTO_3() Then
            Lista.Add("DB_SC3")
        End If
        Lista.Add("DB_IMPORTORIGA")

        If GetGBL_PROVVIGIONI() Then
            Lista.Add("DB_PROVVAG")
            Lista.Add("DB_IMPPROVVAG")
            Lista.Add("DB_PROVVSUB")
            Lista.Add("DB_IMPPROVVSUB")
            Lista.Add("DB_IMPPROVV_SEGNALATORE")
        End If

        If GetGBL_LOTTI() Then
            Lista.Add("DB_LOTTO1")
        End If

        ' Custom columns come after lots, and DB_ARTICOLI_ACCESSORI is added after them, so it is
        ' always last.
        GetSoloCampi_Righe_Jolly(Lista, "DB")

        Lista.Add("DB_ARTICOLI_ACCESSORI")

        Dim n As Integer = -1
        Dim Campo As String

        ' Upper bound is Count - 1. With variants off, all discounts shown, no commissions, no
        ' lots and no custom columns, the list has 10 names, giving indexes 0 to 9.
        Dim SoloCampi() As String = New String(Lista.Count - 1) {}

        For Each Campo In Lista
            n += 1
            SoloCampi(n) = Campo
        Next

        Return SoloCampi

    End Function

    Private Function OLD_GetSoloCampiDDT01_Righe() As String()

        Dim SoloCampi() As String = {"DB_ART", "DB_DESCRART", "DB_VAR", "DB_UNMIS", "DB_QTA", "DB_PREZZO", "DB_SC1", "DB_SC2", "DB_SC3", "DB_IMPORTORIGA"}

        Try

            Dim idx As Integer = 0

            If GetGBL_PROVVIGIONI() Then
                ' With the 10-name base array (0 to 9), idx becomes 14 and the five new slots 10
                ' to 14 are filled from idx - 4 upward.
                idx = UBound(SoloCampi) + 5
                ReDim Preserve SoloCampi(idx)
                SoloCampi(idx - 4) = "DB_PROVVAG"
                SoloCampi(idx - 3) = "DB_IMPPROVVAG"
                SoloCampi(idx - 2) = "DB_PROVVSUB"
                SoloCampi(idx - 1) = "DB_IMPPROVVSUB"
                SoloCampi(idx) = "DB_IMPPROVV_SEGNALATORE"
            End If

            If GetGBL_LOTTI() Then
                idx = UBound(SoloCampi) + 1
                ReDim Preserve SoloCampi(idx)
                SoloCampi(idx) = "DB_LOTTO1"
            End If

            idx = UBound(SoloCampi) + 1
            ReDim Preserve SoloCampi(idx)
            SoloCampi(idx) = "DB_ARTICOLI_ACCESSORI"

        Catch ex As Exception

        End Try

        Return SoloCampi

    End Function

    Public Sub RefreshListView_Righe(Optional ByVal IsWpf As Boolean = True,
                                     Optional ByVal ReloadDataSetOnly As Boolean = True,
                                     Optional ByVal TuttiICampi As Boolean = False)

        Dim Selects As String = "*"

        If DDTCliente_Riga_LV IsNot Nothing Then

            ' All columns clears the column filter and keeps Selects as "*".
            If TuttiICampi = True Then
                DDTCliente_Riga_LV_SoloCampi = Nothing
            Else
                ' The PC_PIANOCONTI join supplies PC_DESCR. This select list is used only when
                ' rows are reloaded below.
                Selects = Table_Details_Righe & ".*, PC_PIANOCONTI.PC_DESCR, " & CreaStringaImporto()
                DDTCliente_Riga_LV_SoloCampi = GetSoloCampiDDT01_Righe()
            End If

            If IsWpf Then

                ' With ReloadDataSetOnly True, the rows already held in DDTCliente_Righe are shown
                ' again without a new query.
                If Not ReloadDataSetOnly Then
                    IgnoreLinkTableDetails = False
                    LoadDDTCliente_Righe(0, Selects)
                End If

                LoadWPFListView_Details(DDTCliente_Riga_LV, DDTCliente_Righe, DDTCliente_Riga_Current, DDTCliente_Riga_LV_SoloCampi, ReloadDataSetOnly, "", False)
            Else
                ' The non-WPF path never reloads rows from the database.
                SetListView(DDTCliente_Riga_LV)
                LoadListView_Details(DDTCliente_Riga_LV, DDTCliente_Righe, DDTCliente_Riga_Current, DDTCliente_Riga_LV_SoloCampi)
            End If

        End If

    End Sub

    Public Sub RefreshListView_RigheDocumento_Row(Riga As Integer, RigaDiDettaglio As DDTCliente_Riga)

        ' Riga is 1-based while items are 0-based, so Riga 1 is item 0. The item text is kept and
        ' only its subitems are rebuilt from the row.
        LoadGrid_ListViewItem = DDTCliente_Riga_LV.items(Riga - 1)
        Dim Testo As String = LoadGrid_ListViewItem.Text
        LoadGrid_ListViewItem.SubItems.Clear()
        LoadGrid_ListViewItem.Text = Testo

        TrattaDettagliListaCampi(TipoTrattaCampi.TrattaDati_da_DB_al_ListView, RigaDiDettaglio, "")
        DDTCliente_Riga_LV.items(Riga - 1) = LoadGrid_ListViewItem

    End Sub

    Private Function RefreshListView_Righe_DatiTestata() As String

        Dim SQLQueryString As String
        ' Ends with a comma and space because the caller appends the detail columns right after
        ' it.
        SQLQueryString = Table & ".TB_NUMERO_ES, " & Table & ".TB_DATABOL_ES, " & Table & ".TB_CLISPED, " &
                   Table & ".TB_RAGSOC, "

        Return SQLQueryString

    End Function


    <CLSCompliant(False)>
    Public Sub RefreshListView_Righe_FixedColumn(ByVal WPF_SuperListView As UCWPF_SuperListView, ByVal WhereOption As String)

        CurrentWPF_ListView = WPF_SuperListView

        Dim SQLQueryString As String

        IgnoreLinkTableDetails = False

        ' Header columns come first so each row carries its delivery-note number, date and
        ' customer. WhereOption is appended unchanged after the join, so it must include its own
        ' keyword.
        SQLQueryString = "SELECT " &
                        RefreshListView_Righe_DatiTestata() &
                        Table_Details_Righe & ".*, PC_PIANOCONTI.PC_DESCR, " & CreaStringaImporto() & " " & ComponiFromJoinDDTCliente_Righe(True) &
                        " " & WhereOption

        Dim ClsDb As New DBMaster(Nothing, Nothing, "", False, Nothing, True)

        'Carica le righe nel dataset
        DirectCast(ClsDb, DBReader).Open("", Nothing, SQLQueryString, False, Nothing)

        ' The dataset is handed to the list view before the reader is closed.
        CurrentWPF_ListView.SetControl(ClsDb.DS)

        ClsDb.Close()
        ClsDb = Nothing

        TrattaDettagliListaCampi(TipoTrattaCampi.TrattaDati_DataSet_SqlServer, DDTCliente_Riga_Current, "")

    End Sub

    Public Property DocumentoStampato As Boolean
        Get
            Return Stampata
        End Get
        Set(value As Boolean)
            If value Then

                ' A number is drawn only when none exists yet, so a reprint keeps it. With an
                ' empty series the counter key is "BS"; with series "X" it is "CX". The year comes
                ' from the document date.
                If Num_Es.Numero = 0 Then
                    Dim Serie As String = "BS"
                    If Num_Es.Serie <> "" Then
                        Serie = "C" & Num_Es.Serie
                    End If
                    Num_Es.Numero = CInt(LeggiScriviTabellaProgressivi("TA_PRGEST", Serie, True, Year(Num_Es.Data), 0))
                End If

                ' Gift total is refreshed on every print, not only the first.
                Omaggi = TotOmaggi
                Stampata = True
            Else
                Stampata = False
            End If
        End Set
    End Property

    Public Function GetPK(Num_Es As GEA_Numero_Esterno) As Long
        Try
            Dim Ris As Long = 0
            ' A non-positive number returns 0 without any query. Any exception also returns 0, so
            ' 0 covers both "not found" and failure.
            If Num_Es.Numero > 0 Then

                ' A missing year defaults to the current year.
                If Num_Es.Anno = 0 Then
                    Num_Es.Anno = Year(Now)
                End If

                Dim sSQL As String = "SELECT * FROM " & Table
                sSQL = sSQL & " WHERE TB_NUMERO_ES = " & CSQL(Num_Es.Numero, ConvSQL.NumeroLong, False)
                ' Restricts the search to 1 January through 31 December of that year, since
                ' external numbers are matched together with year, series and extension.
                sSQL = sSQL & " AND ( TB_DATABOL_ES BETWEEN " & CSQL(Conv("01/01/" & Num_Es.Anno, VariantType.Date, ""), ConvSQL.Data, False) & " AND " & CSQL(Conv("31/12/" & Num_Es.Anno, VariantType.Date, ""), ConvSQL.Data, False) & " ) "
                sSQL = sSQL & " AND TB_TIPO_ES = " & CSQL(Num_Es.Serie, ConvSQL.Testo, False)
                sSQL = sSQL & " AND TB_TIPOEXT_ES = " & CSQL(Conv(Num_Es.Ext, VariantType.String, ""), ConvSQL.Testo, False)
                Dim C As New DBReader(Nothing, Nothing, sSQL, False, Nothing, True)
                ' Only the first matching row is used.
                If ( _
                C.Read() _
                ) Then
                    Ris = CLng(C.FieldValue("TB_NUMERO"))
                End If
                C.Close()
                C = Nothing
            End If
            Return Ris
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)
        ' Binds TB_NUMERO to W_Numero as the key and mirrors the same value into
        ' WindowGestione_PKey.
        TrattaCampi(TIPO, ListPrimaryKeys, "TB_NUMERO", W_Numero, "", 10, "#ID", "", "", False, False, "")
        WindowGestione_PKey = W_Numero
    End Sub

End Class
