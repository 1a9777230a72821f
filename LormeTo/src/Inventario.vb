' Holds one inventory record, with its header row in MM_INVENTARIO_T and its counted lines in
' MM_INVENTARIO_D. Reading and writing go through the DBClass field-mapping overrides:
' TrattaListaChiavi, TrattaListaCampi and TrattaDettagliListaCampi. The constructor reads the
' header. It can then load the lines and bind them to a WPF list view. GeneraMovMag turns the
' lines into one stock movement. It merges lines per article and variant, and in difference mode
' it subtracts the current stock and adds uncounted articles from the listed departments. It then
' saves the number of that movement in RifMovMag, which Salva uses to set Definitivo.
Option Explicit On

Imports System.Data.SqlClient
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_BaseUC

Public Class Inventario
    Inherits ClsB_Base.DBClass
    ''' <summary>
    ''' Name of the detail table. It serves as the selector in the CurrentTableDatails switches and
    ''' as the prefix in the detail WHERE and JOIN clauses.
    ''' </summary>
    Dim Table_Details_Inventario_Riga As String = "MM_INVENTARIO_D"
#Region "Dichiarazioni Classe - Generali"
    ''' <summary>
    ''' Primary key MM_COD. Salva, Elimina and each detail method replace it when given a non-empty
    ''' code, and WhereInventario_Riga filters lines by it.
    ''' </summary>
    Dim _Codice As String = ""
    Public DataInv As Date
    Public Magaz As String
    Public Magaz_Desc As String
    Public Note As String
    Public DiffInv As Boolean
    ''' <summary>
    ''' Number of the stock movement generated from this inventory, with 0 meaning none. Salva sets
    ''' Definitivo to True exactly when this is non-zero.
    ''' </summary>
    Public RifMovMag As Long = 0
    Public Definitivo As Boolean = False

#End Region
#Region "Dichiarazioni Classe - Dettagli/Tabelle Collegate"
    ''' <summary>
    ''' Department codes persisted in MM_LISTA_GD_DIPARTIMENTI. In difference mode GeneraMovMag
    ''' reads every article of each non-empty code.
    ''' </summary>
    Public cGD_LISTA_DIPARTIMENTI As New Collection

    ''' <summary>
    ''' Inventory lines as Inventario_Riga objects, loaded in MM_PROGR order.
    ''' Salva_ValidaClasseDettagli indexes it by row number, and the Collection's indexes start at
    ''' 1.
    ''' </summary>
    Public Inventario_Rigas As New Collection
    Public Inventario_Riga_Current As Inventario_Riga
    ''' <summary>
    ''' Late-bound reference to the list view passed to the constructor. While it is Nothing,
    ''' RefreshListView_Righe does nothing.
    ''' </summary>
    Dim Inventario_Righe_LV = Nothing
    ''' <summary>
    ''' Columns shown in the list view. Nothing means every column of the result.
    ''' </summary>
    Public Inventario_Righe_LV_SoloCampi() As String = Nothing

#End Region

#Region "Inizializza - Construttore"
    <CLSCompliant(False)>
    Public Sub New(Optional ByVal CodInput As String = "", _
                   Optional ByVal LoadDetails As Boolean = False, _
                   Optional ByVal NOTUSED_1 As Object = Nothing, _
                   Optional ByVal iInventario_Righe_LV As UCWPF_SuperListView = Nothing)
        SetPropertiesDefault()
        _Codice = CodInput
        Table = "MM_INVENTARIO_T"
        DescrizioneOggettoDBClass = "Inventario Codice " & _Codice
        ' ReadTable runs only for a non-empty code, so New Inventario() gives an unsaved object
        ' with only the default values.
        If _Codice <> "" Then
            ReadTable()
        End If

        ' When a list view is also passed, the lines are read a second time below with the reduced
        ' column list, so that second read decides what the collection holds.
        If LoadDetails Then LoadInventario_Riga()

        Inventario_Righe_LV = iInventario_Righe_LV
        If Inventario_Righe_LV IsNot Nothing Then
            RefreshListView_Righe(False, False)
        End If
    End Sub
    ''' <summary>
    ''' Rebinds the lines to the list view. With ReloadDataSetOnly True (the default) it reuses the
    ''' loaded collection. With False it first re-queries the database with a column list chosen by
    ''' TuttiICampi.
    ''' </summary>
    Public Sub RefreshListView_Righe(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim strEleCampi As String = "*"
        If Inventario_Righe_LV IsNot Nothing Then
            If TuttiICampi Then
                Inventario_Righe_LV_SoloCampi = Nothing
            Else
                ' ReDim with upper bound 5 gives six slots, indexes 0 to 5, one per column set
                ' below.
                ReDim Inventario_Righe_LV_SoloCampi(5)
                Inventario_Righe_LV_SoloCampi(0) = "MM_CODART"
                Inventario_Righe_LV_SoloCampi(1) = "MA_DESCRI"
                Inventario_Righe_LV_SoloCampi(2) = "MM_VAR"
                Inventario_Righe_LV_SoloCampi(3) = "MM_UNMIS"
                Inventario_Righe_LV_SoloCampi(4) = "MM_QTA"
                Inventario_Righe_LV_SoloCampi(5) = "MM_QTA_TC"
                ' The select list takes every detail column plus the article description from the
                ' MA_ANAG table joined by ComponiFromJoinInventario_Riga.
                strEleCampi = "MM_INVENTARIO_D.*, MA_DESCRI"
            End If
            If Not ReloadDataSetOnly Then
                ' Cleared before loading because the select list above names MA_DESCRI, which
                ' comes only from the joined article table.
                IgnoreLinkTableDetails = False
                LoadInventario_Riga(, strEleCampi)
            End If
            LoadWPFListView_Details(Inventario_Righe_LV, Inventario_Rigas, Inventario_Riga_Current, Inventario_Righe_LV_SoloCampi, ReloadDataSetOnly)
        End If
    End Sub
    ''' <summary>
    ''' Fills the given list view straight from a query instead of from Inventario_Rigas.
    ''' WhereOption is appended verbatim after the FROM/JOIN text, so it must carry its own WHERE
    ''' keyword and any ORDER BY.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub RefreshListView_Righe_FixedColumn(ByVal WPF_SuperListView As UCWPF_SuperListView, _
                                                 ByVal WhereOption As String)
        CurrentWPF_ListView = WPF_SuperListView
        IgnoreLinkTableDetails = False
        Dim strSQL As String
        Dim strEleCampi As String = "SELECT MM_INVENTARIO_D.*, MA_ANAG.MA_DESCRI "
        ' Passing True makes the FROM clause join the header table on MM_COD as well as the
        ' article table on MM_CODART.
        strSQL = strEleCampi & ComponiFromJoinInventario_Riga(True) & " " & WhereOption
        Dim DbMayor As New DBMaster
        DbMayor.Open("", , strSQL)
        CurrentWPF_ListView.SetControl(DbMayor.DS)
        DbMayor.Close()
        DbMayor = Nothing
        ' After binding, the current line object is run through the detail mapping with
        ' SetDataTable.
        TrattaDettagliListaCampi(TipoTrattaCampi.SetDataTable, Inventario_Riga_Current)
    End Sub
#End Region
#Region "Changed"
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        Dim iCollectionFields As Collection = ListPrimaryKeys
        ' The single key column MM_COD is bound to _Codice with length 20.
        TrattaCampi(TIPO, iCollectionFields, "MM_COD", _Codice, "", 20, "Codice")
    End Sub
    ''' <summary>
    ''' One list of column-to-field mappings (column, field, default, length, label) serves every
    ''' operation named by TIPO. AN_RAGSOC comes from AN_ANAG, which ComponiFromJoin joins on the
    ''' warehouse code.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(TIPO As TipoTrattaCampi)
        Dim iCollectionFields As Collection = ListFields

        TrattaCampi(TIPO, iCollectionFields, "MM_DATA", DataInv, Now.Date, 10, "Data Inventario")
        TrattaCampi(TIPO, iCollectionFields, "MM_MAGAZ", Magaz, GetGBL_MAGAZ, 5, "Cod.Mag.")
        TrattaCampi(TIPO, iCollectionFields, "AN_RAGSOC", Magaz_Desc, "", 30, "Magazzino", "AN_ANAG", , True)
        TrattaCampi(TIPO, iCollectionFields, "MM_NOTE", Note, "", 32000, "Note")
        TrattaCampi(TIPO, iCollectionFields, "MM_DIFFERENZA_INVENTARIALE", DiffInv, True, 32000, "Differenza Inventariale")
        TrattaCampi(TIPO, iCollectionFields, "MM_NUM_MM", RifMovMag, 0, 32000, "")
        TrattaCampi(TIPO, iCollectionFields, "MM_DEFINITIVO", Definitivo, False, 32000, "")
        TrattaCampi(TIPO, iCollectionFields, "MM_LISTA_GD_DIPARTIMENTI", cGD_LISTA_DIPARTIMENTI, "", 32000, "Lista Dipartimenti")

        'Campi standard inseriti su tutte le tabelle
        TrattaCampi(TIPO, iCollectionFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")
    End Sub
#End Region
#Region "Custom Overridables"
    ''' <summary>
    ''' Fails only when the warehouse is empty, returning NoValidate. Otherwise it returns the
    ''' default 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        DescrizioneOggettoDBClass = "Inventario Codice " & _Codice

        If Magaz = "" Then
            ErroreValidazione("Magazzino mancante")
        End If

        If ValidateOnError Then Return ErrInt.NoValidate
    End Function
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' Saving is refused with DbCommandFailed while the code is empty or equals "*INS*". Only a
        ' usable code gets its DataUltMod timestamp refreshed.
        If _Codice = "" Or _Codice = "*INS*" Then
            Return ErrInt.DbCommandFailed
        Else
            DataUltMod = Now
        End If
    End Function
    ''' <summary>
    ''' Builds the header FROM clause by joining AN_ANAG on MM_MAGAZ = AN_COD, so the warehouse name
    ''' is read along with the header.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim Join_Str As String = Table

        Join_Str = ComponiFromJoin_TestLinkTable_Master(Join_Str, "AN_ANAG", Table & ".MM_MAGAZ = AN_ANAG.AN_COD")

        Join_Str = "FROM " & Join_Str
        Return Join_Str
    End Function

    Protected Overrides Function SalvaTutto() As Integer
        SalvaTutto = Salva()
    End Function

#End Region
    ''' <summary>
    ''' Builds and saves the stock movement for this inventory. First it collapses the lines into
    ''' one entry per article and variant. In difference mode it turns counts into differences
    ''' against the theoretical stock. Finally it writes one movement row per non-zero entry.
    ''' </summary>
    Public Function GeneraMovMag() As Boolean
        ' A movement already referenced and still present blocks regeneration. If the referenced
        ' number no longer exists, it is reused further down.
        If Me.RifMovMag <> 0 Then
            Dim CheckMovMag As New MovimentoMagazzino(Me.RifMovMag)
            If CheckMovMag.Exist Then
                Messaggio(Traduci("Il movimento") & " " & Me.RifMovMag & " " & Traduci("esiste già") & _
                          ". " & Traduci("Per ricrearlo deve prima essere eliminato."), "", True)
                Return False
            End If
        End If

        Try
            ' Merge buffer keyed by article code, a tab and the variant, so repeated lines for the
            ' same article and variant become one entry.
            Dim cInventario_Rigas As New Collection

            Dim Temp_InventRiga As Inventario_Riga = Nothing
            For Each iInventRiga As Inventario_Riga In Me.Inventario_Rigas
                Temp_InventRiga = iInventRiga

                'Cerca riga esistente
                Dim Key As String = Conv(Temp_InventRiga.CodArt) + vbTab + Conv(Temp_InventRiga.Var)
                ' An empty Inventario_Riga with CodArt Nothing marks "not found", because Item
                ' throws for a missing key and the Catch leaves this value in place.
                Dim Vecchio_InventRiga As New Inventario_Riga
                Try
                    Vecchio_InventRiga = cInventario_Rigas.Item(Key)
                Catch InventErr As Exception
                End Try

                'Cerca giacenza
                If Vecchio_InventRiga.CodArt Is Nothing Then
                    Vecchio_InventRiga = Temp_InventRiga
                    ' The stock is subtracted only when a key first appears, and later duplicates
                    ' add their plain counts. The result is therefore total counted minus stock:
                    ' counts 3 and 2 against stock 4 give 3−4 = −1, then −1+2 = 1.
                    If Me.DiffInv = True Then
                        'Se maior del teorico crea righe di inventario e calcola la giacenza da questa data
                        Dim GiacenteAttuale As GEA_Quantita = GeneraMovMag_GetGiac(Vecchio_InventRiga.CodArt, Vecchio_InventRiga.Var)
                        Vecchio_InventRiga.Qta = Gea.GEAQTA_Sottrae(Vecchio_InventRiga.Qta, GiacenteAttuale)
                    End If
                Else
                    'Riga esistente, somma
                    Vecchio_InventRiga.Qta = Gea.GEAQTA_Somma(Vecchio_InventRiga.Qta, Temp_InventRiga.Qta)

                    ' The VB Collection cannot replace an item under an existing key, so the
                    ' summed entry is removed here and added again just below.
                    cInventario_Rigas.Remove(Key)
                End If

                'Aggiunge riga
                cInventario_Rigas.Add(Vecchio_InventRiga, Key)
            Next

            'Ricava qui le uscite teoriche
            If Me.DiffInv = True Then
                'Per ogni dipartimento
                For Each GD_Dipartimento As String In Me.cGD_LISTA_DIPARTIMENTI
                    ' Empty department codes are skipped. For each other code, every article of
                    ' that department in MA_ANAG is checked against the merge buffer.
                    If Conv(GD_Dipartimento) <> "" Then
                        'per ogni articolo del diaprtimento
                        ' Read data from Table collection.
                        Dim mReader As New DBReader
                        Dim mSQL As String = "SELECT * FROM MA_ANAG WHERE MA_GD_CODDIPARTIMENTO = " & CSQL(GD_Dipartimento)
                        mReader.Open("", , mSQL)
                        While mReader.Read
                            'Colonne
                            Temp_InventRiga.CodArt = Conv(mReader.FieldValue("MA_COD"))
                            Temp_InventRiga.Var = ""
                            Temp_InventRiga.Matricole = ""
                            Temp_InventRiga.Note = ""
                            ' Variant, serials and notes are cleared and the quantity is set to
                            ' zero, so the row stands for an article counted as zero.
                            Temp_InventRiga.Qta = Gea.GEAQTA_SetQta(Temp_InventRiga.Qta, 0, "")

                            'Cerca riga esistente
                            Dim KeyDipart As String = Conv(Temp_InventRiga.CodArt) + vbTab + Conv(Temp_InventRiga.Var)
                            Dim Vecchio_InventRigaDipart As New Inventario_Riga
                            Try
                                Vecchio_InventRigaDipart = cInventario_Rigas.Item(KeyDipart)
                            Catch InventErr As Exception
                            End Try

                            ' Articles already present in the buffer are left untouched, because
                            ' their counts were already turned into differences in the first loop.
                            If Vecchio_InventRigaDipart.CodArt Is Nothing Then
                                'Riga non esistente: genera teorico di magazzino ad oggi, lo mette negativo e lo aggiunge alla lista
                                Vecchio_InventRigaDipart = Temp_InventRiga
                                Dim GiacenteAttuale As GEA_Quantita = GeneraMovMag_GetGiac(Vecchio_InventRigaDipart.CodArt, Vecchio_InventRigaDipart.Var)
                                ' The unit is copied from the stock first, so the subtraction runs
                                ' on the stock's unit of measure.
                                Vecchio_InventRigaDipart.Qta.UnMis = GiacenteAttuale.UnMis
                                Vecchio_InventRigaDipart.Qta = Gea.GEAQTA_Sottrae(Vecchio_InventRigaDipart.Qta, GiacenteAttuale)
                                ' 0 minus stock gives the negative stock, for example stock 6
                                ' gives −6, which later becomes an unload of 6. Articles with zero
                                ' stock add no entry.
                                If Vecchio_InventRigaDipart.Qta.Qta <> 0 Then
                                    cInventario_Rigas.Add(Vecchio_InventRigaDipart, KeyDipart)
                                End If
                            End If
                        End While
                        mReader.Close()
                        mReader = Nothing
                    End If
                Next
            End If

            If Me.RifMovMag = 0 Then
                ' Without a reference, the next progressive number for "MM" is drawn from
                ' TA_PRGEST.
                Me.RifMovMag = LeggiScriviTabellaProgressivi("TA_PRGEST", "MM", True)
            End If
            ' A zero result means no number was available. The error is recorded and no movement
            ' is built.
            If Me.RifMovMag = 0 Then
                ErroreValidazione(Traduci("Non è stato possibile generare il movimento di magazzino") & " (Manca Progressivo di riferimento)")
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
            Else
                Try
                    'Creazione con Class
                    Dim MagaMovMag As New MovimentoMagazzino(Me.RifMovMag, True, Nothing, Me)
                    MagaMovMag.DataMov = Me.DataInv
                    ' The movement reason depends on the mode: inventory difference when DiffInv
                    ' is set, opening stock otherwise.
                    If Me.DiffInv = True Then
                        MagaMovMag.Causale = Gea.GetGBL_CAUSALI_DIFFERENZA_INVENTARIALE()
                    Else
                        MagaMovMag.Causale = Gea.GetGBL_CAUSALI_APERTURA()
                    End If
                    ' The same warehouse is used as source and destination, because every row only
                    ' loads or unloads stock in the inventoried warehouse.
                    MagaMovMag.MagazProv = Me.Magaz
                    MagaMovMag.MagazDest = Me.Magaz
                    ' Any rows the movement already holds are cleared, so it contains only the
                    ' rows built below.
                    ClearCollection(MagaMovMag.MovimentiMagazzino_Righe)


                    Dim Temp_InventRiga_COLLZ As New MovimentiMagazzino_Riga
                    For Each iInventRiga As Inventario_Riga In cInventario_Rigas
                        Temp_InventRiga = iInventRiga

                        ' Entries netting to zero produce no row. A positive quantity becomes a
                        ' load, and a negative one becomes an unload with its sign flipped: −3
                        ' becomes an unload of 3 with the load set to 0.
                        If Temp_InventRiga.Qta.Qta <> 0 Then
                            Temp_InventRiga_COLLZ.Art = Temp_InventRiga.CodArt
                            Temp_InventRiga_COLLZ.Var = Temp_InventRiga.Var
                            Temp_InventRiga_COLLZ.Magaz = Me.Magaz
                            Temp_InventRiga_COLLZ.MagazCon = Temp_InventRiga_COLLZ.Magaz
                            If Temp_InventRiga.Qta.Qta > 0 Then
                                Temp_InventRiga_COLLZ.QtaCar = Temp_InventRiga.Qta
                                Temp_InventRiga_COLLZ.QtaScar = Gea.GEAQTA_SetQta(Temp_InventRiga_COLLZ.QtaScar, 0, "")
                            Else
                                Temp_InventRiga_COLLZ.QtaCar = Gea.GEAQTA_SetQta(Temp_InventRiga_COLLZ.QtaCar, 0, "")
                                Temp_InventRiga_COLLZ.QtaScar = Gea.GEAQTA_Moltiplica(Temp_InventRiga.Qta, -1)
                            End If
                            Temp_InventRiga_COLLZ.Matricole = Temp_InventRiga.Matricole
                            MagaMovMag.MovimentiMagazzino_Righe.Add(Temp_InventRiga_COLLZ)
                        End If
                    Next

                    MagaMovMag.Salva(, , , , True)
                Catch movErr As Exception
                    ErroreValidazione(Traduci("Non è stato possibile generare il movimento di magazzino"))
                    DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
                End Try
            End If
        Catch ex As Exception
            ErroreValidazione(Traduci("Non è stato possibile generare il movimento di magazzino"))
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
            Return False
        End Try
        ' True is returned even when creating or saving the movement itself fails. Those failures
        ' show only through error 212 in DBCLASS_ULTERR. False comes from the existing-movement
        ' check above or from an error while collecting the lines or reading departments.
        Return True
    End Function
    ''' <summary>
    ''' Returns the theoretical stock of an article in this warehouse. It covers the day after
    ''' GetGBL_DATACH_MAGAZ through the day before the inventory date, so an inventory dated the
    ''' 10th counts movements up to the 9th. Any exception yields a zero quantity.
    ''' </summary>
    Private Function GeneraMovMag_GetGiac(ByVal CodArt As String, ByVal Var As String) As GEA_Quantita
        Dim Giacente As New GEA_Quantita
        Giacente = Gea.GEAQTA_SetQta(Giacente, 0, "")
        Try
            ' The inventory date field itself is overwritten with its converted value, not a local
            ' copy.
            DataInv = Conv(DataInv, VariantType.Date)

            Dim VAR_Conv As String = Conv(Var, VariantType.String)
            ' When variants are disabled, "*" is passed as the variant, so stock is taken across
            ' all variants.
            If Gea.GetGBL_VARIANTI() = False Then
                VAR_Conv = "*"
            End If

            Dim MagaCurr As New Maga(Conv(CodArt, VariantType.String))
            ' Only the first element of the returned result is used.
            Giacente = MagaCurr.GetGiacenza_GEAQTA(Gea.GetGBL_DATACH_MAGAZ().Date.AddDays(1), DataInv.Date.AddDays(-1), VAR_Conv, Me.Magaz)(0)

        Catch ex As Exception

        End Try
        Return Giacente
    End Function
    ''' <summary>
    ''' Definitivo is derived from RifMovMag before the base save starts. Lines are written only
    ''' when SaveDetails is True, and their error code is merged into DBCLASS_ULTERR before
    ''' Salva_Stop produces the final result.
    ''' </summary>
    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True, _
                                    Optional ByVal DBM As DBMaster = Nothing, _
                                    Optional ByVal LabelValidate As Object = Nothing, _
                                    Optional ByVal CodInput As String = "", _
                                    Optional ByVal SaveDetails As Boolean = False) As Integer

        If CodInput <> "" Then _Codice = CodInput
        If Me.RifMovMag = 0 Then
            Me.Definitivo = False
        Else
            Me.Definitivo = True
        End If

        Salva_Start(NoVerify, DBM, LabelValidate)

        '-> Salva dettagli
        If SaveDetails Then DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveInventario_Riga(_Codice))

        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)
        Return DBCLASS_ULTERR
    End Function

    Public Overloads Function Elimina(Optional ByVal CodInput As String = "", _
                                      Optional NOT_USED As Object = Nothing, _
                                      Optional ByVal DeleteDetails As Boolean = True, _
                                      Optional ByVal LabelValidate As Object = Nothing) As Integer
        ' The detail lines are deleted by default. Their error code is folded into DBCLASS_ULTERR,
        ' which Elimina_Stop turns into the returned result.
        Elimina_Start(LabelValidate)

        If CodInput <> "" Then _Codice = CodInput
        '-> Elimina dettagli
        If DeleteDetails Then
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteInventario_Riga(_Codice))
        End If

        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    Public ReadOnly Property Codice As String
        Get
            Return _Codice
        End Get
    End Property

#Region "Table - Details"

    ''' <summary>
    ''' Maps line fields to MM_INVENTARIO_D columns. With no ValueType and no object, it creates a
    ''' new Inventario_Riga only if the current detail table is this one, and then dispatches on the
    ''' runtime type name. That means renaming the class or the LormeTo namespace stops the match,
    ''' and the lines fall to the base handling.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Inventario_Riga
                        CurrentObject = New Inventario_Riga
                    Case Else
                        'Tabella dettagli speciali
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails) + ")")
                End Select
            End If
            If CurrentObject IsNot Nothing Then ValueType = CurrentObject.GetType.ToString
        End If

        Select Case ValueType
            Case "LormeTo.Inventario_Riga"
                Dim Temp_InventRiga As Inventario_Riga = CurrentObject

                ' Sets the current detail table so later base calls work against MM_INVENTARIO_D.
                CurrentTableDatails = Table_Details_Inventario_Riga

                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CODART", Temp_InventRiga.CodArt, "", 18, "Cod.Articolo" & vbCrLf & _
                                                                           "Codice e descrizione dell'articolo oggetto della " & _
                                                                           "compravendita e/o del carico/scarico" & vbCrLf & _
                                                                           "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & _
                                                                           "Per rendere più veloce il caricamento, disattivare " & _
                                                                           "Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_DESCRI", Temp_InventRiga.CodArt_Desc, "", 20, "Articolo" & vbCrLf & _
                                                                           "Codice e descrizione dell'articolo oggetto della " & _
                                                                           "compravendita e/o del carico/scarico" & vbCrLf & _
                                                                           "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & _
                                                                           "Per rendere più veloce il caricamento, disattivare " & _
                                                                           "Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi", "MA_ANAG", , True)
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_VAR", Temp_InventRiga.Var, "", 4, "Variante" & vbCrLf & _
                                                                        "Fase o Variante dell'articolo oggetto della " & _
                                                                        "compravendita e/o del carico/scarico" & vbCrLf & _
                                                                        "Se non presente si intende il prodotto finito")
                ' Unit of measure and quantity are both read from and written to the nested Qta
                ' value of the line.
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_UNMIS", Temp_InventRiga.Qta.UnMis, "", 3, "U.M.")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_QTA", Temp_InventRiga.Qta.Qta, 0, 5, "Quantità")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_QTA_TC", Temp_InventRiga.Qta.Qta_TC, "", 32000, "?")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_MATR", Temp_InventRiga.Matricole, "", 32000, "Matricole" & vbCrLf & _
                                                                    "Elenco delle matricole o dei numeri di serie dei prodotti" & vbCrLf & _
                                                                    "Riportare una matricola per ogni riga del campo e non " & _
                                                                    "inserire qui altre informazioni diverse dalla matricola stessa" & vbCrLf & _
                                                                    "Se indicate le matricole, il numero di righe di questo campo deve " & _
                                                                    "corrispondere alla quantità")
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_NOTE", Temp_InventRiga.Note, "", 32000, "Note")


                ' Written back through the ByRef parameter so the caller receives the filled or
                ' newly created line.
                CurrentObject = Temp_InventRiga

            Case Else
                TrattaDettagliListaCampi_TabellaBase(TIPO)
        End Select

    End Sub

    ''' <summary>
    ''' Links the header and its lines in the exported XML DataSet through MM_COD on both sides.
    ''' </summary>
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As DataSet)
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Inventario_Riga, "MM_COD", "MM_COD")
    End Sub
    ''' <summary>
    ''' Requires an article code on every inventory line. When no object is passed and Riga is
    ''' positive, the line is taken from Inventario_Rigas by its 1-based position. Other detail
    ''' tables pass without checks.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(Tabella As String, Riga As Integer, ByVal CurrentObject As Object) As Integer
        ValidateOnError = False
        ValidateError = ""

        CurrentTableDatails = Tabella

        Select Case CurrentTableDatails
            Case Table_Details_Inventario_Riga
                Dim Temp_InventRiga_Det As Inventario_Riga = CurrentObject
                If CurrentObject Is Nothing And Riga > 0 Then Temp_InventRiga_Det = Inventario_Rigas.Item(Riga)
                If Temp_InventRiga_Det.CodArt = "" Then
                    ErroreValidazione("Codice Articolo obbligatorio")
                End If

            Case Else
                'Generico
        End Select
        If ValidateOnError Then Return ErrInt.NoValidate
    End Function

#Region "Table: MM_INVENTARIO_D"
    Public Sub LoadInventario_Riga(Optional ByVal CodInput As String = "", _
                                   Optional EleCampi As String = "*")
        If CodInput <> "" Then _Codice = CodInput
        'Carica elenco dettagli
        Dim mSQL As String = ""
        ' The select list defaults to "*". Ordering by MM_PROGR keeps the lines in the order they
        ' were written.
        mSQL = mSQL & "SELECT " & EleCampi & " " & ComponiFromJoinInventario_Riga(True) & " " & WhereInventario_Riga() & " ORDER BY MM_PROGR"
        ' Read data from Table collection.
        ReadTableDetails(mSQL, Inventario_Rigas, Inventario_Riga_Current, Table_Details_Inventario_Riga)

    End Sub
    Private Function WhereInventario_Riga() As String
        ' The code is converted to an SQL string literal through the Codice property, so it
        ' reflects any CodInput applied just before.
        WhereInventario_Riga = " WHERE " & Table_Details_Inventario_Riga & ".MM_COD = " & ConvertSQL(Codice, "System.String", False)
    End Function
    Public Function DeleteInventario_Riga(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput

        Dim WhereDeleteDetails As String = WhereInventario_Riga()
        ' Removes every detail row of the current code in a single call.
        DeleteInventario_Riga = DeleteRecordsDetails(Table_Details_Inventario_Riga, WhereDeleteDetails)
    End Function
    ''' <summary>
    ''' Writes the whole line collection for the current code. It supplies the header code as MM_COD
    ''' and the "*PROGR*" marker for MM_PROGR to WriteRecordsDetails, together with the WHERE clause
    ''' that selects this code's existing rows.
    ''' </summary>
    Public Function SaveInventario_Riga(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput

        Dim TableDetails As String = Table_Details_Inventario_Riga
        Dim WhereSaveDetails As String = WhereInventario_Riga()

        Dim cCampiModifyDetails As Collection = New Collection
        Dim tmpCampo As Cls_ListFields

        'Chiave Primaria
        tmpCampo.FieldName = "MM_COD" : tmpCampo.FieldObject = Codice : cCampiModifyDetails.Add(tmpCampo)
        'sempre in incremento
        tmpCampo.FieldName = "MM_PROGR" : tmpCampo.FieldObject = "*PROGR*" : cCampiModifyDetails.Add(tmpCampo)

        SaveInventario_Riga = WriteRecordsDetails(Inventario_Rigas, _
                                                  Inventario_Riga_Current, _
                                                  cCampiModifyDetails, _
                                                  TableDetails, _
                                                  WhereSaveDetails)
    End Function
    ''' <summary>
    ''' Builds the detail FROM clause. The header table is joined on MM_COD only when IsDetails is
    ''' True, and the article table MA_ANAG is joined on MM_CODART so MA_DESCRI is available.
    ''' </summary>
    Public Function ComponiFromJoinInventario_Riga(Optional ByVal IsDetails As Boolean = False) As String
        Dim Join_Str As String = Table_Details_Inventario_Riga

        If IsDetails Then
            Join_Str = DBCreaJoin(Join_Str, Table, Table_Details_Inventario_Riga & ".MM_COD = " & Table & ".MM_COD")
        End If
        Join_Str = ComponiFromJoin_TestLinkTable_Details(Table_Details_Inventario_Riga, Join_Str, "MA_ANAG", Table_Details_Inventario_Riga & ".MM_CODART = MA_ANAG.MA_COD")

        Join_Str = "FROM " & Join_Str
        Return Join_Str
    End Function

#End Region

#End Region
End Class
