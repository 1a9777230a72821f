' Builds a customer-order document from the OR_TESTATA header table and its OR_DETTAGLIO rows, and
' puts those rows into list views. The constructor reads the header by internal number and, unless
' the order is a proposal, gives an order with no external number its internal one. It can then
' load the rows and bind them to a WPF list view. That list view is kept in a field, and
' RefreshListView_Righe does nothing until Load_Details has set it. Column lists depend on global
' settings for variants, discounts, commissions and lots. GetPK and GetPK_FromVSRIF find an
' internal number from the external number or from the customer reference.
Imports System.Runtime.InteropServices.Marshal
Imports ClsB_Base
Imports ClsB_BaseUC
Imports DorroVo
Imports DorroVo.SysFunct
Imports DorroVo.SysData
Imports System.Linq


Partial Public Class OrdineClienti
    Inherits Documenti

#Region "Variabili dati Anagrafiche"
    Public NomeFileCliFor As String
    Public DataRCons As Date ' Data Consegna Richiesta
#End Region
#Region "Variabili di gestione"
    Public Evaso As Boolean ' Se c'è il campo
    Public DataEvasione As Date ' Data Presumibile Evasione
#End Region
#Region "Totali"
    Private TotOrd As Double = 0
    Private TotOrd_Impon As Double = 0
    Private TotOrd_IVA As Double = 0
    Private TotOrd_PiuSpese As Double = 0
    Private TotOrd_ImponLordo As Double = 0
#End Region

#Region "Campi Clerk"
     Public CLERK_TARGA As String
     Public Clerk_Marca As String
     Public Clerk_Modello As String
     Public Clerk_Telaio As String
     Public CLERK_KM As Long
#End Region
#Region "Campi FatturaPA"
    Public FPA_OrdAcq_Num As String
    Public FPA_OrdAcq_Data As Date
    Public FPA_NumItem As String
    Public FPA_CodiceCommessaConvenzione As String
    Public FPA_CodiceCUP As String
    Public FPA_CodiceCIG As String
    Public FPA_CodiceContratto As String
#End Region
#Region "Details"
    ''' <summary>
    ''' Detail table name, used as the table prefix when RefreshListView_Righe builds its
    ''' "OR_DETTAGLIO.*" select list.
    ''' </summary>
    Private Table_Details_Righe As String = "OR_DETTAGLIO"
    Public OrdiniCliente_Righe As New Collection()
    Public OrdiniCliente_Riga_Current As OrdiniCliente_Riga
#End Region
#Region "GUI"
    ''' <summary>
    ''' Holds the list view passed to Load_Details; RefreshListView_Righe skips all work while it is
    ''' Nothing.
    ''' </summary>
    Private OrdineCliente_Riga_LV As Object = Nothing
    ''' <summary>
    ''' Display column list for the rows; it is set to Nothing when all columns are requested.
    ''' </summary>
    Public OrdineCliente_Riga_LV_SoloCampi() As String = Nothing

#End Region

#Region "Stampe"
    Dim sModuloStampa As String = "Ordine"
#End Region

    Private ProgrRiga_Commesse As Long = 0


#Region "NON UTILIZZATI"
    Private bVisuaDoppio_KARTQTA As Boolean = False
    Private cKARTQTA As New Collection()
    Private StampaOrdiniPerTaglie_OldArt As String = "???"
    Private StampaOrdiniPerTaglie_Totali As GEA_Quantita
#End Region

    ''' <summary>
    ''' Numero 0 gives an order that is not read from the table; ClsFather, when given, supplies the
    ''' transaction object before any read or update below.
    ''' </summary>
    Public Sub New(Optional ByVal Numero As Long = 0, Optional ByVal LoadDetails As Boolean = False, Optional ByVal NOTUSED_1 As Object = Nothing, Optional ByVal ClsFather As DBClass = Nothing, Optional ByVal ListViewSuForm_OrdineCliente_Riga As Object = Nothing, Optional ByVal ListViewWpf_OrdineCliente_Riga As Object = Nothing)
        If Not (ClsFather Is Nothing) Then
            Me.SetTransactionObject(ClsFather)
        End If
        W_Tipo = GEA_TipoDocumento.OrdineClienti
        ' Contratto Default x lista IVA
        ContrDefault_Cod = Gea.GetGBL_CONTRVEN()
        Call SetPropertiesDefault()


        WindowGestione_DLL = "MelviRo.DLL"

        WindowGestione_Nome = "ORDI01_WPF"

        Table = "OR_TESTATA"

        ' Read
        W_Numero = Numero
        ' Descrizione oggetto
        Me.DescrizioneOggettoDBClass = "Ordine Clienti N.Int." & W_Numero
        ' A nonzero Long converts to True, so only Numero <> 0 triggers a read.
        If W_Numero Then
            Call Me.ReadTable()
            ' The external-number fix runs only for an order that exists and whose external number
            ' read back as 0.
            If MyBase.Exist And Me.Num_Es.Numero = 0 Then
                'Patch aggiornamento dati in tavola per il problema della eliminazione ordine
                'aggiorno i dati solo se non è una proposta ordine
                Select Case TipoDocumento
                    ' Purchase and sales order proposals are left with external number 0.
                    Case Gea.GetGBL_TIPOORDINE_PROPOSTAORDINEACQUISTO(), Gea.GetGBL_TIPOORDINE_PROPOSTAORDINEVENDITA()
                        'non aggiorno
                    Case Else
                        ' This UPDATE is limited to the order being read: when its external
                        ' number is 0 or NULL it gets its internal number as external number,
                        ' with blank series codes.
                        Dim STRTMP As String = "UPDATE " & Me.Table & " SET TO_NUMERO_ES = TO_NUMERO, TO_TIPO_ES = ' ', TO_TIPOEXT_ES = ' ' "
                        STRTMP &= " WHERE (TO_NUMERO_ES = 0 OR TO_NUMERO_ES IS NULL) AND TO_NUMERO = " & CSQL(W_Numero)
                        ' The second ReadTable that follows loads the number just written into
                        ' Num_Es.
                        Call DBFunct.ExecuteSQL(STRTMP, Nothing, "")
                        ' reread
                        Call Me.ReadTable()
                End Select
            End If
        End If

        ' Runs even when nothing was read, after which the year is taken from the external-number
        ' date.
        Call Me.GetTipoDocumento_Desc()
        ' Compongo anno
        Me.Num_Es.Anno = Year(Me.Num_Es.Data)


        ' Rows are loaded only on request; without a list view argument they are loaded but
        ' nothing is displayed.
        If LoadDetails Then
            'BD#103
            Call Me.Load_Details(ListViewWpf_OrdineCliente_Riga)

        End If

        ' Allineamento CAP/ZIP
        Call AllineamentoCapZIP()

    End Sub

    Public Sub Load_Details(Optional ByVal ListViewWpf_OrdineCliente_Riga As Object = Nothing)
        ' Cleared before loading rows, in the same way RefreshListView_Righe does before
        ' reloading.
        IgnoreLinkTableDetails = False
        ' 0 and "*" request every column of every row of this order.
        Call LoadOrdiniCliente_Righe(0, "*")

        OrdineCliente_Riga_LV = Nothing
        If Not ListViewWpf_OrdineCliente_Riga Is Nothing Then
            OrdineCliente_Riga_LV = ListViewWpf_OrdineCliente_Riga
            ' Carica list view
            Call LoadWPFListView_Details(OrdineCliente_Riga_LV, OrdiniCliente_Righe, OrdiniCliente_Riga_Current, GetSoloCampiORDI01_Righe(), False, "", True)
        End If
    End Sub
    ''' <summary>
    ''' Builds the row display columns in a fixed order, adding optional ones only when their global
    ''' setting is on, then copies the ArrayList into a String array.
    ''' </summary>
    Private Function GetSoloCampiORDI01_Righe() As String()
        Dim CampiTMP As New ArrayList
        CampiTMP.Clear()
        CampiTMP.Add("DO_ART")
        CampiTMP.Add("DO_DESCRART")
        If Gea.GetGBL_VARIANTI() Then
            CampiTMP.Add("DO_VAR")
        End If
        CampiTMP.Add("DO_UNMIS")

        CampiTMP.Add("DO_QTA")
        ' The remaining-quantity expression from CreaStringaQtaRim is shown as its own column
        ' right after the ordered quantity.
        CampiTMP.Add(CreaStringaQtaRim())

        CampiTMP.Add("DO_PREZZO")
        If Not Gea.GetGBL_NASCONDI_SCONTO_1() Then
            CampiTMP.Add("DO_SC1")
        End If
        If Not Gea.GetGBL_NASCONDI_SCONTO_2() Then
            CampiTMP.Add("DO_SC2")
        End If
        If Not Gea.GetGBL_NASCONDI_SCONTO_3() Then
            CampiTMP.Add("DO_SC3")
        End If

        CampiTMP.Add("DO_IMPORTORIGA")
        CampiTMP.Add("DO_DATAPCONS")
        CampiTMP.Add("DO_QTALAN")
        CampiTMP.Add("DO_QTAPRO")
        If Gea.GetGBL_PROVVIGIONI Then
            CampiTMP.Add("DO_PROVVAG")
            CampiTMP.Add("DO_IMPPROVVAG")
            CampiTMP.Add("DO_PROVVSUB")
            CampiTMP.Add("DO_IMPPROVVSUB")
            CampiTMP.Add("DO_IMPPROVV_SEGNALATORE")
        End If
        If Gea.GetGBL_LOTTI() Then
            CampiTMP.Add("DO_LOTTO1")
        End If


        ' Extra "DO" fields are appended here, so they come after lots and before DO_RIFPIANOPROD.
        Call GetSoloCampi_Righe_Jolly(CampiTMP, "DO")

        CampiTMP.Add("DO_RIFPIANOPROD")

        CampiTMP.Add("DO_ARTICOLI_ACCESSORI")

        ' i starts at -1 and is incremented before use, so the first field lands at index 0 and
        ' the last at Count - 1.
        Dim i As Integer = -1
        Dim Campi(CampiTMP.Count - 1) As String
        For Each sTMP As String In CampiTMP
            i += 1
            Campi(i) = sTMP
        Next
        Return Campi
    End Function
    ''' <summary>
    ''' Builds a similar list by growing a fixed 14-item array (UBound 13): with commissions on,
    ''' UBound becomes 18 and indices 14 to 18 take the five commission fields. On any error, the
    ''' array built so far is returned.
    ''' </summary>
    Public Function OLD_GetSoloCampiORDI01_Righe() As String()
        Dim SoloCampi() As String = {"DO_ART", "DO_DESCRART", "DO_VAR", "DO_UNMIS", "DO_QTA", CreaStringaQtaRim(), "DO_QTALAN", "DO_QTAPRO", "DO_PREZZO", "DO_SC1", "DO_SC2", "DO_SC3", "DO_IMPORTORIGA", "DO_DATAPCONS"}
        Try
            Dim iUbound As Integer = 0
            If Gea.GetGBL_PROVVIGIONI() Then
                iUbound = UBound(SoloCampi) + 5
                ReDim Preserve SoloCampi(iUbound)
                SoloCampi(iUbound - 4) = "DO_PROVVAG"
                SoloCampi(iUbound - 3) = "DO_IMPPROVVAG"
                SoloCampi(iUbound - 2) = "DO_PROVVSUB"
                SoloCampi(iUbound - 1) = "DO_IMPPROVVSUB"
                SoloCampi(iUbound) = "DO_IMPPROVV_SEGNALATORE"
            End If
            If Gea.GetGBL_LOTTI Then
                iUbound = UBound(SoloCampi) + 1
                ReDim Preserve SoloCampi(iUbound)
                SoloCampi(iUbound) = "DO_LOTTO1"
            End If
            iUbound = UBound(SoloCampi) + 2
            ReDim Preserve SoloCampi(iUbound)
            SoloCampi(iUbound - 1) = "DO_RIFPIANOPROD"
            SoloCampi(iUbound) = "DO_ARTICOLI_ACCESSORI"
        Catch ErrTmp As Exception

        End Try
        Return SoloCampi

    End Function
    ''' <summary>
    ''' IsWpf picks the WPF or WinForms loader. ReloadDataSetOnly, when False, first reloads the
    ''' rows from the table.
    ''' </summary>
    Public Sub RefreshListView_Righe(Optional ByVal IsWpf As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim SoloCampiTMP As String = "*"
        If Not OrdineCliente_Riga_LV Is Nothing Then

            If TuttiICampi Then
                OrdineCliente_Riga_LV_SoloCampi = Nothing
            Else
                ' Preparazione per l'importo: tutti i campi della tabella di dettaglio + una stringa create a posta per l'importo + stringa create a posta x la Qta rimanente
                SoloCampiTMP = Table_Details_Righe & ".*, " & CreaStringaImporto() & ", " & CreaStringaQtaRim()
                OrdineCliente_Riga_LV_SoloCampi = GetSoloCampiORDI01_Righe()
            End If

            If IsWpf Then
                ' Rows are re-read only when the caller asks for more than a dataset reload.
                If ReloadDataSetOnly = False Then
                    ' Consento il permessere della tavola
                    IgnoreLinkTableDetails = False

                    Call LoadOrdiniCliente_Righe(0, SoloCampiTMP)
                End If
                Call LoadWPFListView_Details(OrdineCliente_Riga_LV, OrdiniCliente_Righe, OrdiniCliente_Riga_Current, OrdineCliente_Riga_LV_SoloCampi, ReloadDataSetOnly)
            Else
                Call SetListView(OrdineCliente_Riga_LV)
                Call LoadListView_Details(OrdineCliente_Riga_LV, OrdiniCliente_Righe, OrdiniCliente_Riga_Current, OrdineCliente_Riga_LV_SoloCampi)
            End If
        End If
    End Sub
    Public Sub RefreshListView_RigheDocumento_Row(ByVal Riga As Integer, ByVal RigaDiDettaglio As OrdiniCliente_Riga)
        ' Riga is 1-based, so row 1 is item index 0.
        LoadGrid_ListViewItem = OrdineCliente_Riga_LV.items(Riga - 1)
        ' The item's first-column text is saved and restored around the clear, so only its
        ' subitems are rebuilt.
        Dim sTMP As String = LoadGrid_ListViewItem.Text
        LoadGrid_ListViewItem.SubItems.Clear()
        LoadGrid_ListViewItem.Text = sTMP

        ' Fills the shared LoadGrid_ListViewItem from the given row, which is then written back to
        ' the same index.
        Call Me.TrattaDettagliListaCampi(DBClass.TipoTrattaCampi.SetControl_ListView_Row, RigaDiDettaglio)
        ' Carico correttamente
        OrdineCliente_Riga_LV.items(Riga - 1) = LoadGrid_ListViewItem
    End Sub
    Private Function RefreshListView_Righe_DatiTestata() As String
        Dim TMPStr As String
        ' Ends with ", " so the caller can append the detail columns directly.
        TMPStr = Me.Table & ".TO_NUMERO_ES, " & Me.Table & ".TO_DATAORD, " & Me.Table & ".TO_CLISPED, " & Me.Table & ".TO_RAGSOC, " & Me.Table & ".TO_VSRIF, "

        Return TMPStr
    End Function
    <CLSCompliant(False)>
    Public Sub RefreshListView_Righe_FixedColumn(ByVal WPF_SuperListView As UCWPF_SuperListView, ByVal WhereOption As String)
        ' Ricarico il current
        CurrentWPF_ListView = WPF_SuperListView
        IgnoreLinkTableDetails = False
        ' Selects header fields, all detail columns, remaining quantity and amount over the
        ' header/detail join, filtered by the caller's WhereOption.
        Dim SQLTMP As String = "Select " & RefreshListView_Righe_DatiTestata() & Table_Details_Righe & ".*, " & CreaStringaQtaRim() & ", " & CreaStringaImporto() & " " & ComponiFromJoinOrdiniCliente_Righe(True) & " " & WhereOption
        Dim DBMasterTMP As New DBMaster(Nothing, Nothing, "")
        CType(DBMasterTMP, DBReader).Open("", Nothing, SQLTMP, False, Nothing)
        ' Carica list view
        CurrentWPF_ListView.SetControl(DBMasterTMP.DS)

        ' Close
        DBMasterTMP.Close()
        DBMasterTMP = Nothing


        ' After binding, the current row's fields are applied to the list view row.
        Call Me.TrattaDettagliListaCampi(DBClass.TipoTrattaCampi.SetControl_ListView_Row, OrdiniCliente_Riga_Current)
    End Sub
    Public Function GetPK(ByVal Num_Es As GEA_Numero_Esterno) As Long
        Try
            Dim LocPK As Long = 0
            If Num_Es.Numero > 0 Then
                ' An external number with year 0 is searched in the current year.
                If Num_Es.Anno = 0 Then Num_Es.Anno = Year(Now)
                Dim SQLTMP As String = "Select * FROM " & Me.Table
                SQLTMP &= " WHERE TO_NUMERO_ES = " & CSQL(Num_Es.Numero)
                ' Matches the external number within 1 January to 31 December of that year; a
                ' series of "*" matches any series. For example, number 15 with year 0 searches
                ' the current year's orders numbered 15.
                SQLTMP &= " And ( TO_DATAORD BETWEEN " & CSQL(Conv("01/01/" & CStr(Num_Es.Anno), VariantType.Date)) & " And " & CSQL(Conv("31/12/" & CStr(Num_Es.Anno), VariantType.Date)) & " ) "
                ' Solo se scelto il tipo
                If Num_Es.Serie <> "*" Then SQLTMP &= " And TO_TIPO_ES = " & CSQL(Num_Es.Serie)

                Dim DBRTmp As New DBReader(Nothing, Nothing, SQLTMP, False)
                ' Only the first matching row is used; no match or any exception yields 0.
                If DBRTmp.Read() Then
                    LocPK = CType(DBRTmp.FieldValue("TO_NUMERO"), Long)
                End If
                DBRTmp.Close()
            End If
            Return LocPK
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function GetPK_FromVSRIF(ByVal VsRifIn As String, ByVal CodCliIn As String) As Long
        Try
            Dim LocPK As Long = 0

            Dim SQLTMP As String = "Select * FROM " & Me.Table
            SQLTMP &= " WHERE TO_VSRIF = " & CSQL(VsRifIn)
            ' An empty customer code leaves the customer filter out, so the reference alone
            ' selects the order.
            If CodCliIn <> "" Then SQLTMP &= " And TO_CLIFAT = " & CSQL(CodCliIn)

            Dim DBRTmp As New DBReader(Nothing, Nothing, SQLTMP, False)
            If DBRTmp.Read() Then
                LocPK = CType(DBRTmp.FieldValue("TO_NUMERO"), Long)
            End If
            DBRTmp.Close()

            Return LocPK
        Catch ex As Exception
            Return 0
        End Try
    End Function

#Region "Override"
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)
        ' TESTATA
        Call Me.TrattaCampi(TIPO, ListPrimaryKeys, "TO_NUMERO", W_Numero)
        ' The same internal number is kept as a string for the management window.
        WindowGestione_PKey = CStr(W_Numero)
    End Sub

#End Region 'OVERRIDE

End Class
