' Represents a supplier invoice on top of Documenti: the constructor sets the document type,
' header table and management window, reads the header when a number is given, and can load the
' detail rows into a WPF list view. Rows are held in FattureFornitore_Righe and shown through the
' list view stored by Load_Details. The refresh methods do nothing until that list view is stored.
' The visible row columns depend on global switches for accounting, variants, discounts and lots.
' GetPK finds the internal key of an invoice from its external number, year, series and supplier.
Imports ClsB_Base
Imports ClsB_Base.Global

Partial Public Class FatturaFornitore
    Inherits Documenti

    ''' <summary>
    ''' Set only by the constructor; when True, RefreshListView_Righe drops the column filter and
    ''' keeps the plain "*" select.
    ''' </summary>
    Private SoloContabilita As Boolean = False

#Region "Tabelle correlate"
    ''' <summary>
    ''' Detail table name, used as the column prefix in the SELECT lists built by the refresh
    ''' methods.
    ''' </summary>
    Private Table_Details_Righe As String = "FF_DFAT"
#End Region

    Public Num_Prot As GEA_Numero_Esterno
    Public RagSocForn As String
    Public NomeFileCliFor As String
    Public NomeFileCliFor2 As String
    Public Num_Partita As GEA_Numero_Esterno
    Public Fatturata As Boolean
    Public RifMovMag As Long = 0
    Public RifMovCont As Long = 0
    Private OldTipoDocumento As String = ""
    Private bNoteCredito As Boolean = False
    Private bMovMag As Boolean = False
    Private bMovCont As Boolean = True
    Private bNonScrivereScadenze As Boolean = False


    <CLSCompliant(False)> Public Sub New( _
        Optional ByVal Numero As Long = 0, _
        Optional ByVal LoadDetails As Boolean = False, _
        Optional ByVal NOTUSED_1 As Object = Nothing, _
        Optional ByVal ClsFather As DBClass = Nothing, _
        Optional ByVal SoloContab As Boolean = False, _
        Optional ByVal NOTUSED_2 As Object = Nothing, _
        Optional ByVal NOTUSED_3 As Object = Nothing, _
        Optional ByVal ListViewWpf_FatturaFornitore_Riga As ClsB_BaseUC.UCWPF_SuperListView = Nothing _
        )

        SoloContabilita = SoloContab

        ' Attached before ReadTable, so it is already in place when the header is read.
        If Not (ClsFather Is Nothing) Then Me.SetTransactionObject(ClsFather)

        W_Tipo = GEA_TipoDocumento.FatturaFornitori

        Me.SetPropertiesDefault()

        Me.WindowGestione_DLL = "BelneNor.DLL"
        Me.WindowGestione_Nome = "FORN01_WPF"
        Table = "FF_TFAT"

        W_Numero = Numero
        ' A zero number means a new document, so nothing is read.
        If W_Numero <> 0 Then
            Me.ReadTable()
        End If

        ' A new document gets "Fattura Fornitori N.Int.0".
        DescrizioneOggettoDBClass = "Fattura Fornitori N.Int." & W_Numero

        ' Runs after the read, so it sees the stored document type rather than the default.
        CambioTipoDocumento(TipoDocumento)

        ' A payment text such as "Scadenza dd/mm/yyyy" holds its due date after the eight-letter
        ' word and one separator, hence the ten characters taken from position 10.
        If Mid(PagamConv, 1, 8) = "Scadenza" Then
            DataScadenza = CDate(Conv(Mid(PagamConv, 10, 10), VariantType.Date, ""))
        End If

        ' Rows are loaded only on request, so RefreshListView_Righe stays inert unless a list view
        ' was passed here.
        If LoadDetails Then
            Me.Load_Details(ListViewWpf_FatturaFornitore_Riga)
        End If

        NomePrefixDettaglio = "DF_"


    End Sub

#Region "Dettagli Righe Carico/Scarico"
    ''' <summary>
    ''' Held as Object so that both the WPF call and the items/SubItems access in
    ''' RefreshListView_RigheFatture_Row go through late binding.
    ''' </summary>
    Private FattureFornitore_Riga_LV As Object = Nothing
    ''' <summary>
    ''' Nothing means every field is shown.
    ''' </summary>
    Public FattureFornitore_Riga_LV_SoloCampi() As String = Nothing
    Public FattureFornitore_Righe As New Collection
    Public FattureFornitore_Riga_Current As FattureFornitore_Riga


    ''' <summary>
    ''' Empties both the rows and the due dates, reloads every row, then binds the list view with
    ''' the column subset for WPF.
    ''' </summary>
    <CLSCompliant(False)> Private Sub Load_Details(Optional ByVal ListViewWpf_FatturaFornitore_Riga As ClsB_BaseUC.UCWPF_SuperListView = Nothing)

        Me.IgnoreLinkTableDetails = False

        ClearCollection(FattureFornitore_Righe)
        ClearCollection(Documenti_Scadenze)

        Me.LoadFattureFornitore_Righe(0, "*")

        If Not (ListViewWpf_FatturaFornitore_Riga Is Nothing) Then
            Me.FattureFornitore_Riga_LV = ListViewWpf_FatturaFornitore_Riga
            Me.LoadWPFListView_Details(Me.FattureFornitore_Riga_LV, _
                                       Me.FattureFornitore_Righe, _
                                       Me.FattureFornitore_Riga_Current, _
                                       GetSoloCampiFORN01_Righe(True), _
                                       False, _
                                       "", _
                                       True)
        End If
    End Sub

    ''' <summary>
    ''' Accounting columns come first when accounting is on, and the account description is
    ''' table-qualified for the non-WPF grid. Optional columns follow the global switches, and extra
    ''' columns are appended by GetSoloCampi_Righe_Jolly before the list is copied into an array.
    ''' </summary>
    Private Function GetSoloCampiFORN01_Righe(Optional ByVal IsWpf As Boolean = True) As String()
        Dim TmpArray As New ArrayList

        TmpArray.Clear()
        If GetGBL_CONTABILITA() = True Then
            TmpArray.Add("DF_CONTRACQ")
            If IsWpf = False Then
                TmpArray.Add("PC_PIANOCONTI.PC_DESCR")
            Else
                TmpArray.Add("PC_DESCR")
            End If
        End If

        TmpArray.Add("DF_ART")
        TmpArray.Add("DF_DESCRART")
        If GetGBL_VARIANTI() = True Then
            TmpArray.Add("DF_VAR")
        End If
        TmpArray.Add("DF_UNMIS")
        TmpArray.Add("DF_QTA")
        TmpArray.Add("DF_PREZZO")
        If GetGBL_NASCONDI_SCONTO_1() = False Then
            TmpArray.Add("DF_SC1")
        End If
        If GetGBL_NASCONDI_SCONTO_2() = False Then
            TmpArray.Add("DF_SC2")
        End If
        If GetGBL_NASCONDI_SCONTO_3() = False Then
            TmpArray.Add("DF_SC3")
        End If
        TmpArray.Add("DF_IMPORTORIGA")
        If GetGBL_LOTTI() = True Then
            TmpArray.Add("DF_LOTTO1")
        End If

        Me.GetSoloCampi_Righe_Jolly(TmpArray, "DF")

        Dim StrReturn As String
        ' Six names are always added, so Count - 1 is at least 5 and the array is never empty.
        Dim Arr(TmpArray.Count - 1) As String
        Dim K As Integer = -1
        For Each StrReturn In TmpArray
            K = K + 1
            Arr(K) = StrReturn
        Next

        GetSoloCampiFORN01_Righe = Arr
        Exit Function

    End Function
    ''' <summary>
    ''' Starts from a fixed 12-name list and ignores the variant and discount switches.
    ''' </summary>
    Private Function OLD_GetSoloCampiFORN01_Righe(Optional ByVal IsWpf As Boolean = True) As String()
        Dim SoloCampiDaVisualizzare() As String = { _
                                                                    "DF_CONTRACQ" _
                                                                    , "PC_DESCR" _
                                                                    , "DF_ART" _
                                                                    , "DF_DESCRART" _
                                                                    , "DF_VAR" _
                                                                    , "DF_UNMIS" _
                                                                    , "DF_QTA" _
                                                                    , "DF_PREZZO" _
                                                                    , "DF_SC1" _
                                                                    , "DF_SC2" _
                                                                    , "DF_SC3" _
                                                                    , "DF_IMPORTORIGA" _
                                                                    }
        If IsWpf = False Then
            SoloCampiDaVisualizzare(1) = "PC_PIANOCONTI.PC_DESCR"
        End If

        Try
            If GetGBL_CONTABILITA() = False Then
                ' Accounting columns are blanked, not removed, so the array keeps its length.
                SoloCampiDaVisualizzare(0) = ""
                SoloCampiDaVisualizzare(1) = ""
            End If

            Dim Indice As Integer = 0
            If GetGBL_LOTTI() = True Then
                ' With 12 names, UBound is 11, so the array grows to 13 and the lot column goes
                ' last.
                Indice = UBound(SoloCampiDaVisualizzare) + 1
                ReDim Preserve SoloCampiDaVisualizzare(Indice)
                SoloCampiDaVisualizzare(Indice) = "DF_LOTTO1"
            End If

        Catch ex As Exception

        End Try

        OLD_GetSoloCampiFORN01_Righe = SoloCampiDaVisualizzare
    End Function

    ''' <summary>
    ''' Three column modes: TuttiICampi or SoloContabilita show every field, and otherwise a
    ''' filtered column list with an extended select is used. When ReloadDataSetOnly is True, the
    ''' rows already in memory are rebound without a new read.
    ''' </summary>
    Public Sub RefreshListView_Righe(Optional ByVal IsWpf As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim WhereOption As String = "*"
        Dim bCarica As Boolean

        bCarica = Not (FattureFornitore_Riga_LV Is Nothing)

        If bCarica = True Then
            If TuttiICampi Then
                FattureFornitore_Riga_LV_SoloCampi = Nothing
            Else
                If SoloContabilita Then
                    FattureFornitore_Riga_LV_SoloCampi = Nothing
                Else
                    ' Adds the exemption and account descriptions plus the amount expression to
                    ' all detail columns.
                    WhereOption = Table_Details_Righe _
                                & ".*, TA_ESENZ.TA_DESCRI, PC_PIANOCONTI.PC_DESCR, " _
                                & CreaStringaImporto()
                    FattureFornitore_Riga_LV_SoloCampi = GetSoloCampiFORN01_Righe(IsWpf)
                End If
            End If

            If IsWpf Then
                If ReloadDataSetOnly = False Then
                    Me.IgnoreLinkTableDetails = False
                    ' Reads the rows again with the select list chosen above.
                    Me.LoadFattureFornitore_Righe(0, WhereOption)
                End If
                Me.LoadWPFListView_Details(Me.FattureFornitore_Riga_LV, _
                        Me.FattureFornitore_Righe, _
                        Me.FattureFornitore_Riga_Current, _
                        Me.FattureFornitore_Riga_LV_SoloCampi, _
                        ReloadDataSetOnly, _
                        "", False)
            Else
                ' The non-WPF path never reloads the rows; it only redraws them.
                Me.SetListView(Me.FattureFornitore_Riga_LV)
                Me.LoadListView_Details(Me.FattureFornitore_Riga_LV, _
                        Me.FattureFornitore_Righe, _
                        Me.FattureFornitore_Riga_Current, _
                        Me.FattureFornitore_Riga_LV_SoloCampi)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Riga is 1-based. The item is placed in LoadGrid_ListViewItem before the fill and written
    ''' back after it, and only its text survives the cleared subitems.
    ''' </summary>
    Public Sub RefreshListView_RigheFatture_Row(ByVal Riga As Integer, ByVal RigaDiDettaglio As FattureFornitore_Riga)
        Dim OldText As String
        LoadGrid_ListViewItem = Me.FattureFornitore_Riga_LV.items(Riga - 1)
        OldText = LoadGrid_ListViewItem.Text
        LoadGrid_ListViewItem.SubItems.Clear()
        LoadGrid_ListViewItem.Text = OldText
        Me.TrattaDettagliListaCampi(DBClass.TipoTrattaCampi.CaricaGrigliaRow, RigaDiDettaglio, "")
        Me.FattureFornitore_Riga_LV.items(Riga - 1) = LoadGrid_ListViewItem
    End Sub

    Private Function RefreshListView_Righe_DatiTestata() As String
        Dim WhereOption As String = ""
        ' Every column carries a trailing ", " so that the result can be placed in front of
        ' another column list.
        WhereOption = Me.Table & ".TF_NUMERO_ES, " & Me.Table & ".TF_DATAFAT_ES, " & Me.Table & ".TF_FORN, " & Me.Table & ".TF_RAGSOCFORN, "
        RefreshListView_Righe_DatiTestata = WhereOption
    End Function


    ''' <summary>
    ''' Builds a full SELECT from the detail columns, the descriptions, the amount and the joins. It
    ''' then appends the caller's text unchanged, so the caller supplies any WHERE or ORDER clause.
    ''' </summary>
    <CLSCompliant(False)> Public Sub RefreshListView_Righe_FixedColumn(WPF_SuperListView As ClsB_BaseUC.UCWPF_SuperListView, ByVal WhereOption As String)

        CurrentWPF_ListView = WPF_SuperListView

        IgnoreLinkTableDetails = False
        WhereOption = "SELECT " & Me.Table_Details_Righe _
         & ".*, PC_PIANOCONTI.PC_DESCR, TA_ESENZ.TA_DESCRI, " & CreaStringaImporto() _
         & " " & Me.ComponiFromJoinFattureFornitore_Righe(True) & " " & WhereOption

        Dim d As New DBMaster(Nothing, Nothing, "", False, Nothing, True)
        ' The DataSet is bound to the control before the reader is closed.
        d.Open("", Nothing, WhereOption, False, Nothing)
        CurrentWPF_ListView.SetControl(d.DS)
        d.Close()
        d = Nothing

        ' Runs after binding, with the current row, so the controls are set against the loaded
        ' data.
        Me.TrattaDettagliListaCampi(DBClass.TipoTrattaCampi.SetControls, Me.FattureFornitore_Riga_Current, "")
    End Sub

#End Region

    ''' <summary>
    ''' Returns 0 when the number is not positive, when nothing matches, or when any exception
    ''' occurs; when several rows match, the first row read wins.
    ''' </summary>
    Public Function GetPK(ByVal Num_Es As GEA_Numero_Esterno, Optional ByVal CodFornIn As String = "") As Long
        Try
            Dim SQL As String
            Dim rec As DBReader
            Dim PK As Long = 0

            If Num_Es.Numero > 0 Then

                Try
                    ' The year falls back to the year of Data, and to the current year if that
                    ' fails.
                    If Num_Es.Anno = 0 Then Num_Es.Anno = Year(Num_Es.Data)
                Catch ex As Exception
                    Num_Es.Anno = Year(Now)
                End Try

                SQL = "SELECT * FROM " & Me.Table
                SQL = SQL & " WHERE TF_NUMERO_ES = " & CSQL(Num_Es.Numero, ConvSQL.Number, False)
                ' Year Y gives the range 01/01/Y to 31/12/Y, both converted to dates before
                ' quoting.
                SQL = SQL & " AND ( TF_DATAFAT_ES BETWEEN " & CSQL(Conv("01/01/" & Num_Es.Anno, VariantType.Date, ""), ConvSQL.Data, False)
                SQL = SQL & " AND " & CSQL(Conv("31/12/" & Num_Es.Anno, VariantType.Date, ""), ConvSQL.Data, False) & " ) "

                ' The series "*" matches every series.
                If Num_Es.Serie <> "*" Then
                    SQL = SQL & " AND TF_TIPO_ES = " & CSQL(Num_Es.Serie, ConvSQL.Text, False)
                End If

                ' An empty supplier code searches across all suppliers.
                If CodFornIn <> "" Then
                    SQL = SQL & " And TF_FORN = " & CSQL(CodFornIn, ConvSQL.Text, False)
                End If

                rec = New DBReader(Nothing, Nothing, SQL, False, Nothing, True)
                If rec.Read() Then
                    PK = rec.FieldValue("TF_NUMERO")     'Lettura chiave
                End If
                rec.Close()
                rec = Nothing
            End If

            GetPK = PK

        Catch ex As Exception
            GetPK = 0
        End Try

    End Function

    ''' <summary>
    ''' Binds the single key TF_NUMERO to W_Numero, shown as "#ID".
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' ----------
        ' LISTA CHIAVI
        ' ----------
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "TF_NUMERO", Me.W_Numero, "", 10, "#ID", "", "", False, False, "")
        ' Copied so that the management window opens this record.
        WindowGestione_PKey = W_Numero
    End Sub

End Class
