' Represents a customer invoice on top of the shared Documenti base. The constructor sets the
' document type, header table and management window, reads the header when given a non-zero
' number, and applies the document type. It then optionally loads the detail rows, which are kept
' in FattureCliente_Righe and shown through a late-bound list view. The refresh methods build
' SELECT column lists or commands for that view from the detail table joined with TA_ESENZ and
' PC_PIANOCONTI. DocumentoStampato draws an external number from the progressives table on the
' first definitive print, and GetPK maps an external number back to the internal TF_NUMERO.
Imports ClsB_Base
Imports ClsB_Base.DBClass
Imports ClsB_Base.DB
Imports ClsB_Base.Global
Imports DorroVo

Imports System.ServiceModel
Imports ClsB_Base.Interface_myGEESBweb_Custom
Imports System.IO
Imports ClsB_Base.DBSetUpClass
Imports ClsB_BaseUC

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Imports System.Windows.Media.Animation

Partial Public Class FatturaClienti
    Inherits Documenti

    ''' <summary>
    ''' When True, RefreshListView_Righe lifts the column restriction and reloads rows with "*"
    ''' instead of the joined command.
    ''' </summary>
    Private SoloContabilita As Boolean = False

    ''' <summary>
    ''' Detail table name, used as the column prefix in the commands built by RefreshListView_Righe
    ''' and RefreshListView_Righe_FixedColumn.
    ''' </summary>
    Private Table_Details_Righe As String = "FA_DFAT"


    Public StatoFattura As GEA_StatoFatturaClienti
    ''' <summary>
    ''' Snapshot taken at the end of the constructor, after the status has been normalised, not the
    ''' raw value read from the table.
    ''' </summary>
    Private OldStatoFattura As GEA_StatoFatturaClienti
    ''' <summary>
    ''' Backing field of DocumentoStampato; OldStampata keeps its value as it was at construction.
    ''' </summary>
    Private Stampata As Boolean
    Private OldStampata As Boolean
    Public DaFatturare As Boolean
    Public Fatturata As Boolean
    Public RifMovMag As Long = 0
    Public RifMovCont As Long = 0
    Public RifMovCont2 As Long = 0

    Public StampaDiProva As Boolean = False 'per INDAGINI di MERCATO

    Public DataPrimaRata As DateTime
    Public DataUltimaRata As DateTime
    Public DataLiqProvv As DateTime


    'STAMPA VALORI GEA_ADDPARAM_PRT DEL CAMPO GEA_ADDPARAM_TABLE PER INSERIMENTO SUI REPORT TRAMITE ODG DI PRINTRUN
    'busta porta
    Public Num_Partita As GEA_Numero_Esterno

    Public CLERK_TARGA As String
    Public Clerk_Marca As String
    Public Clerk_Modello As String
    Public Clerk_Telaio As String
    Public CLERK_KM As Long


    'MAGAZZINO_ELETTRONICO 
    Public FPA_OrdAcq_Num As String
    Public FPA_OrdAcq_Data As DateTime
    Public FPA_NumItem As String


    'MAGAZZINO_ELETTRONICO 
    Public FPA_CodiceCommessaConvenzione As String 'Il codice commessa o convenzione è composto da: pathfile. Non è obbligatorio. (file 1) 
    Public FPA_CodiceCUP As String 'Se presente deve avere la forma del Codice Unitario Progetto CUP, “XXXAAA0000000X XXXAAA0000000X”Non è obbligatorio. (file 1)   
    Public FPA_CodiceCIG As String
    Public FPA_CodiceContratto As String

    'ALLEGATO A - FATTURA
    Public FattureCollegate_Numero As String = ""
    Public FattureCollegate_Data As Date = #1/1/1900#


    Private OldTipoDocumento As String = ""
    Private bNoteCredito As Boolean = False
    Private bMovMag As Boolean = False
    Private bMovCont As Boolean = True
    Private bNonScrivereScadenze As Boolean = False


    Private sModuloStampa As String = ""
    ''' <summary>
    ''' Both are filled right after ReadTable in the constructor and stay Nothing when the object is
    ''' built with Numero 0.
    ''' </summary>
    Private SalvaTipoDocumentoDaReadTable As String = Nothing
    Private SalvaSerieDaReadTable As String = Nothing

    Public NomeFileAllegato1_XmlEFatt As String = ""

    Private RegistraContabilita As Boolean = True

#Region " Fatture Cliente Righe "
    ''' <summary>
    ''' Held as Object and used late-bound; it is set only by Load_Details when a list view is
    ''' passed, and RefreshListView_Righe does nothing while it is Nothing.
    ''' </summary>
    Private FattureCliente_Riga_LV As Object = Nothing
    Public FattureCliente_Riga_LV_SoloCampi() As String = Nothing


    ''' <summary>
    ''' Detail rows of the invoice, emptied and refilled by Load_Details.
    ''' </summary>
    Public FattureCliente_Righe As New Collection
    Public FattureCliente_Riga_Current As FattureCliente_Riga


#End Region 'Fatture Cliente Righe

    Private StaConai_OldTipo As String = "???"
    Private StaConai_Tot_PESOTOT As Double = 0
    Private StaConai_Tot_ImpConai As Double = 0
    Private StaConai_Tot_TOTCONTRCONAI As Double = 0


    Public Sub New(Optional ByVal Numero As Long = 0, Optional ByVal LoadDetails As Boolean = False, Optional ByVal NOTUSED_1 As Object = Nothing, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing, Optional ByVal SoloContab As Boolean = False, Optional ByVal NOTUSED_2 As Object = Nothing, Optional ByVal NOTUSED_3 As Object = Nothing, Optional ByVal ListViewWpf_FatturaCliente_Riga As Object = Nothing)

        SoloContabilita = SoloContab
        '-----------------------------------------------------------------------------------------------------
        If ClsFather IsNot Nothing Then SetTransactionObject(ClsFather)
        'imposto il tipo di documento di questa classe
        W_Tipo = GEA_TipoDocumento.FatturaClienti
        'imposto il contratto di default
        ContrDefault_Cod = GetGBL_CONTRVEN()
        ' Defaults are applied before Table and W_Numero are assigned, so ReadTable below
        ' overwrites them with stored values.
        SetPropertiesDefault()


        WindowGestione_DLL = "MelviRo.DLL"
        WindowGestione_Nome = "FATT01_WPF"
        Table = "FA_TFAT"


        W_Numero = Numero
        ' A zero number means a new document: nothing is read and the saved type and series stay
        ' Nothing.
        If W_Numero <> 0 Then
            ReadTable()

            SalvaTipoDocumentoDaReadTable = TipoDocumento
            SalvaSerieDaReadTable = Num_Es.Serie
        End If

        DescrizioneOggettoDBClass = "Fattura Clienti N.Int." & W_Numero

        ' Runs even for a new document with whatever TipoDocumento holds; any exception is
        ' swallowed, so construction goes on.
        Try
            CambioTipoDocumento(TipoDocumento)
        Catch ex As Exception
        End Try

        ' Details are loaded before NomePrefixDettaglio is set below.
        If LoadDetails Then Load_Details(ListViewWpf_FatturaCliente_Riga)

        NomePrefixDettaglio = "DF_"
        AllineamentoCapZIP()


        ' Values above 5 are treated as invalid and reset to Nessuno; an already printed invoice
        ' is then promoted to Stampata. Example: a stored status of 7 with Stampata True ends as
        ' Stampata.
        If StatoFattura > 5 Then StatoFattura = GEA_StatoFatturaClienti.Nessuno
        If StatoFattura = GEA_StatoFatturaClienti.Nessuno Then
            If Stampata Then
                StatoFattura = GEA_StatoFatturaClienti.Stampata
            End If
        End If
        ' Snapshots are taken after normalisation, so a later comparison only sees changes made
        ' after construction.
        OldStampata = Stampata
        OldStatoFattura = StatoFattura

    End Sub

    Public Sub Load_Details(Optional ByVal ListViewWpf_FatturaCliente_Riga As Object = Nothing)

        IgnoreLinkTableDetails = False

        ' Rows and due dates are cleared first, so calling Load_Details again replaces them
        ' instead of appending.
        ClearCollection(FattureCliente_Righe)
        ClearCollection(Documenti_Scadenze)

        LoadFattureCliente_Righe(0, "*")

        ' Reset so that a call without a list view detaches any previous one.
        FattureCliente_Riga_LV = Nothing

        'WPF--------------->
        If ListViewWpf_FatturaCliente_Riga IsNot Nothing Then
            FattureCliente_Riga_LV = ListViewWpf_FatturaCliente_Riga
            LoadWPFListView_Details(FattureCliente_Riga_LV, FattureCliente_Righe, FattureCliente_Riga_Current, GetSoloCampiFATT01_Righe, False, "", True)
        End If
        '<---------------WPF


    End Sub

    ''' <summary>
    ''' Builds the visible detail columns in display order, and global settings decide the optional
    ''' ones. Example: with variants off, all discounts shown and no commissions or lots, the result
    ''' is ART, DESCRART, UNMIS, QTA, PREZZO, SC1, SC2, SC3, IMPORTORIGA, which is nine names before
    ''' any jolly columns.
    ''' </summary>
    Private Function GetSoloCampiFATT01_Righe() As String()
        Dim ListItems As ArrayList
        Dim ReDimArray As Integer = -1


        ListItems = New ArrayList



        ListItems.Clear()
        ListItems.Add("DF_ART")
        ListItems.Add("DF_DESCRART")
        If GetGBL_VARIANTI() Then
            ListItems.Add("DF_VAR")
        End If
        ListItems.Add("DF_UNMIS")
        ListItems.Add("DF_QTA")
        ListItems.Add("DF_PREZZO")
        If Not GetGBL_NASCONDI_SCONTO_1() Then ListItems.Add("DF_SC1")
        If Not GetGBL_NASCONDI_SCONTO_2() Then ListItems.Add("DF_SC2")
        If Not GetGBL_NASCONDI_SCONTO_3() Then ListItems.Add("DF_SC3")
        ListItems.Add("DF_IMPORTORIGA")
        If GetGBL_PROVVIGIONI() Then
            ListItems.Add("DF_PROVVAG")
            ListItems.Add("DF_IMPPROVVAG")
            ListItems.Add("DF_PROVVSUB")
            ListItems.Add("DF_IMPPROVVSUB")
            ListItems.Add("DF_IMPPROVV_SEGNALATORE")
        End If

        If GetGBL_LOTTI() Then
            ListItems.Add("DF_LOTTO1")
        End If


        'Se è stata associata una vista JOLLY tratto anche i campi dell'eventuale vista JOLLY
        GetSoloCampi_Righe_Jolly(ListItems, "DF")


        ' Sized from the final count; ReDimArray starts at -1, so the first name lands at index 0
        ' and order is preserved.
        Dim SoloCampi(ListItems.Count - 1) As String
        For Each Campo As String In ListItems
            ReDimArray = ReDimArray + 1
            SoloCampi(ReDimArray) = Campo
        Next

        Return SoloCampi

    End Function

    ''' <summary>
    ''' Starts from ten fixed names, including variant and all three discounts regardless of
    ''' settings, and extends the array with ReDim Preserve. Errors are swallowed and the array
    ''' built so far is returned.
    ''' </summary>
    Private Function OLD_GetSoloCampiFATT01_Righe() As String()
        Dim SoloCampi() As String = {"DF_ART", "DF_DESCRART", "DF_VAR", "DF_UNMIS", "DF_QTA", "DF_PREZZO", "DF_SC1", "DF_SC2", "DF_SC3", "DF_IMPORTORIGA"}

        Try

            Dim UltimoIndiceDelloSoloCampi As Integer = 0

            If GetGBL_PROVVIGIONI() Then
                ' Example: UBound is 9 at first, so the last index becomes 14 and the five
                ' commission names fill indices 10 to 14; lots then go to 15, or to 10 without
                ' commissions.
                UltimoIndiceDelloSoloCampi = UBound(SoloCampi) + 5
                ReDim Preserve SoloCampi(UltimoIndiceDelloSoloCampi)
                SoloCampi(UltimoIndiceDelloSoloCampi - 4) = "DF_PROVVAG"
                SoloCampi(UltimoIndiceDelloSoloCampi - 3) = "DF_IMPPROVVAG"
                SoloCampi(UltimoIndiceDelloSoloCampi - 2) = "DF_PROVVSUB"
                SoloCampi(UltimoIndiceDelloSoloCampi - 1) = "DF_IMPPROVVSUB"
                SoloCampi(UltimoIndiceDelloSoloCampi) = "DF_IMPPROVV_SEGNALATORE"
            End If

            If GetGBL_LOTTI() Then
                UltimoIndiceDelloSoloCampi = UBound(SoloCampi) + 1
                ReDim Preserve SoloCampi(UltimoIndiceDelloSoloCampi)
                SoloCampi(UltimoIndiceDelloSoloCampi) = "DF_LOTTO1"
            End If
        Catch ex As Exception
        End Try


        Return SoloCampi

    End Function

    ''' <summary>
    ''' Does nothing without a list view. Comando is used only on the WPF path when
    ''' ReloadDataSetOnly is False; otherwise the rows already in the collection are shown. With
    ''' TuttiICampi or SoloContabilita every column is shown and rows load with "*".
    ''' </summary>
    Public Sub RefreshListView_Righe(Optional ByVal IsWpf As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)

        Dim Comando As String = "*"

        If FattureCliente_Riga_LV IsNot Nothing Then

            If TuttiICampi Then
                FattureCliente_Riga_LV_SoloCampi = Nothing
            ElseIf SoloContabilita Then
                FattureCliente_Riga_LV_SoloCampi = Nothing
            Else
                ' The joined command adds the exemption and chart-of-accounts descriptions plus
                ' the amount expression, and the column list limits what is displayed.
                Comando = Table_Details_Righe & ".*, TA_ESENZ.TA_DESCRI, PC_PIANOCONTI.PC_DESCR, " & CreaStringaImporto()
                FattureCliente_Riga_LV_SoloCampi = GetSoloCampiFATT01_Righe()
            End If


            If IsWpf Then
                If ReloadDataSetOnly = False Then
                    IgnoreLinkTableDetails = False

                    LoadFattureCliente_Righe(0, Comando)
                End If
                LoadWPFListView_Details(FattureCliente_Riga_LV, FattureCliente_Righe, FattureCliente_Riga_Current, FattureCliente_Riga_LV_SoloCampi, ReloadDataSetOnly, "", False)
            Else
                SetListView(FattureCliente_Riga_LV)
                LoadListView_Details(FattureCliente_Riga_LV, FattureCliente_Righe, FattureCliente_Riga_Current, FattureCliente_Riga_LV_SoloCampi)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Riga is 1-based, so the item at index Riga - 1 is used. The sub-items are cleared but the
    ''' main text is kept, then TrattaDettagliListaCampi refills LoadGrid_ListViewItem from the
    ''' given row before it is written back.
    ''' </summary>
    Public Sub RefreshListView_RigheFatture_Row(ByVal Riga As Integer, ByVal RigaDiDettaglio As FattureCliente_Riga)
        Dim Text As String

        'Grafica-------------->
        LoadGrid_ListViewItem = FattureCliente_Riga_LV.items(Riga - 1)
        ' The item must be assigned to LoadGrid_ListViewItem before TrattaDettagliListaCampi runs,
        ' since that call fills this shared item.
        Text = LoadGrid_ListViewItem.Text
        LoadGrid_ListViewItem.SubItems.Clear()
        LoadGrid_ListViewItem.Text = Text
        '<--------------Grafica


        TrattaDettagliListaCampi(TipoTrattaCampi.CvsSuGridView, RigaDiDettaglio)

        FattureCliente_Riga_LV.items(Riga - 1) = LoadGrid_ListViewItem
    End Sub

    Private Function RefreshListView_Righe_DatiTestata() As String
        Dim SoloCampi As String

        ' Ends with a comma and space so it can be concatenated straight before the detail columns
        ' in RefreshListView_Righe_FixedColumn.
        SoloCampi = Table & ".TF_NUMERO_ES, " & Table & ".TF_DATAFAT_ES, " & Table & ".TF_CLISPED, " & Table & ".TF_RAGSOC, "

        Return SoloCampi

    End Function


    ''' <summary>
    ''' Shows detail rows together with header number, date and customer through a one-off query.
    ''' WhereOption is appended verbatim after the joins, and FattureCliente_Righe is not touched.
    ''' </summary>
    <CLSCompliant(False)> Public Sub RefreshListView_Righe_FixedColumn(ByVal WPF_SuperListView As ClsB_BaseUC.UCWPF_SuperListView, ByVal WhereOption As String)

        CurrentWPF_ListView = WPF_SuperListView


        IgnoreLinkTableDetails = False


        Dim CampiTestata As String = RefreshListView_Righe_DatiTestata()

        Dim Comando As String = "SELECT " & CampiTestata & Table_Details_Righe & ".*, PC_PIANOCONTI.PC_DESCR, TA_ESENZ.TA_DESCRI, " & CreaStringaImporto() & " " & ComponiFromJoinFattureCliente_Righe(True) & " " & WhereOption


        Dim DB_Generico As New ClsB_Base.DBMaster(Nothing, Nothing, "", False, Nothing, True)
        DB_Generico.Open("", Nothing, Comando, False, Nothing)

        ' The data set is handed to the control before the connection is closed.
        CurrentWPF_ListView.SetControl(DB_Generico.DS)

        DB_Generico.Close()
        DB_Generico = Nothing


        TrattaDettagliListaCampi(TipoTrattaCampi.CvsSuGridView, FattureCliente_Riga_Current)

    End Sub


    Public Function GetNumeroRigheFatture() As Int32
        Return FattureCliente_Righe.Count
    End Function


    ''' <summary>
    ''' Se true vuol dire che il documento è stato stampato e quindi:
    '''                                                                 - non è possibile stamare una copia al posto del documento
    '''                                                                 - non è più possibile modificare i dati (dovrebbero essere tutti bloccati)
    '''                                                                 - i campi della griglia non possono più essere modificati
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DocumentoStampato() As Boolean
        Get
            Return Stampata
        End Get

        Set(ByVal value As Boolean)

            ' On the first print with no external number yet, the next number is taken from
            ' TA_PRGEST under key "FS" for an empty series or "G" plus the series otherwise
            ' (series "A" gives "GA"), for the year of the invoice date. Later prints keep that
            ' number, and setting False never clears it.
            If value Then

                Dim ConNumeroEsterno As Boolean = True

                'Scatto il numeo esterno alla prima stampa definitiva
                If Num_Es.Numero = 0 Then
                    Dim Codice_Serie As String = "FS"
                    If Num_Es.Serie <> "" Then Codice_Serie = "G" & Num_Es.Serie

                    Num_Es.Numero = GEA.LeggiScriviTabellaProgressivi("TA_PRGEST", Codice_Serie, ConNumeroEsterno, Year(Num_Es.Data), 0)
                End If

                ' The gift total is fixed into Omaggi at the moment the invoice is printed.
                Omaggi = TotOmaggi

                Stampata = True
                ' Only Nessuno and Stampata are switched, so any other status is left as it is in
                ' both directions.
                If StatoFattura = GEA_StatoFatturaClienti.Nessuno Then
                    StatoFattura = GEA_StatoFatturaClienti.Stampata
                End If

            Else

                Stampata = False
                If StatoFattura = GEA_StatoFatturaClienti.Stampata Then StatoFattura = GEA_StatoFatturaClienti.Nessuno

            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 when the number is not positive, when no row matches, or on any error. If several
    ''' rows match, the first one read wins.
    ''' </summary>
    Public Overloads Function GetPK(ByVal Num_Es As GEA_Numero_Esterno) As Long
        Dim Sql As String
        Dim Tb As DBReader
        Dim PK As Long

        Try
            PK = 0

            If Num_Es.Numero > 0 Then
                Try
                    ' A missing year comes from the date, and a year before 2000 falls back to the
                    ' current year. Example: a date of 1/1/1900 gives 1900, which is replaced by
                    ' the current year.
                    If Num_Es.Anno = 0 Then
                        Num_Es.Anno = Year(Num_Es.Data)
                        If Num_Es.Anno < 2000 Then Num_Es.Anno = Year(Now)
                    End If
                Catch ex As Exception
                    Num_Es.Anno = Year(Now)
                End Try

                'ToSql---------------------------------------------------------------
                Sql = "SELECT * FROM " & Table
                Sql = Sql & " WHERE TF_NUMERO_ES = " & CSQL(Num_Es.Numero, ConvSQL.Bis, False)
                ' The year is bounded as 01/01 to 31/12 of Anno, so the same number in another
                ' year is not matched.
                Sql = Sql & " AND ( TF_DATAFAT_ES BETWEEN " & CSQL(Conv("01/01/" & Num_Es.Anno, VariantType.Date, ""), ConvSQL.SiData, False)
                Sql = Sql & " AND " & CSQL(Conv("31/12/" & Num_Es.Anno, VariantType.Date, ""), ConvSQL.SiData, False) & " ) "
                Sql = Sql & " AND TF_TIPO_ES = " & CSQL(Num_Es.Serie, ConvSQL.SiTesto, False)
                Sql = Sql & " AND TF_TIPOEXT_ES = " & CSQL(Conv(Num_Es.Ext, VariantType.String, ""), ConvSQL.SiTesto, False)

                Tb = New DBReader(Nothing, Nothing, Sql, False, Nothing, True)
                If Tb.Read Then
                    PK = Tb.FieldValue("TF_NUMERO")
                End If
                Tb.Close()
                Tb = Nothing
                '<--------------------------------------ToSql
            End If
            Return PK

        Catch ex As Exception
            Return 0
        End Try

    End Function


#Region " TrattaListaChiaviCampi"

    ''' <summary>
    ''' TF_NUMERO bound to W_Numero is the only key registered here, and the same value is copied to
    ''' WindowGestione_PKey for the management window.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        'Tabella principale:TF_TFAT                        
        TrattaCampi(TIPO, ListPrimaryKeys, "TF_NUMERO", W_Numero, "", 10, "#ID", "", "", False, False, "")

        WindowGestione_PKey = W_Numero

    End Sub

#End Region


End Class
