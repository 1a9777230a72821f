' Holds two database record classes built on DBClass: a user profile whose window permission rows
' live in a separate detail table, and a packaging entry with a cost per tonne and an article
' code. Each class declares its key and columns in TrattaListaChiavi and TrattaListaCampi
' overrides, which run with a TipoTrattaCampi mode. Saves and deletes are bracketed by the base's
' Salva_Start/Salva_Stop and Elimina_Start/Elimina_Stop calls. For profiles, several settings are
' packed into the single AN_BLOB column. Detail rows are kept in ProfiliUtente_Rigas, loaded by
' profile code and written back together with the header when asked.
Imports ClsB_Base
Imports DorroVo.B_Sistema
#Disable Warning BC42105 ' La funzione non restituisce un valore in tutti i percorsi del codice
''' <summary>
''' Header record in AN_PROFILOUTENTI keyed by AN_PROFILO; _Codice is both the key and the filter of
''' every detail query, so a non-empty CodInput on any method redirects all later loads, saves and
''' deletes to that code.
''' </summary>
Public Class ProfiliUtente : Inherits ClsB_Base.DBClass


    Private _Codice As String

    ''' <summary>
    ''' Mapped to its own column AN_VISUAPREZZI; the fields from VisuaPrezziAcquisto down have no
    ''' column and travel only inside AN_BLOB.
    ''' </summary>
    Public VISUAPREZZI As Boolean = True

    Public VisuaPrezziAcquisto As Boolean = True

    Public MagazzinoDiRiferimento As String = ""

    Public ClienteDiRiferimento As String = ""
    Public DALRIVIKDiRiferimento As String = ""
    Public ProgettoDiRiferimento As String = ""
    Public FamigliaDiRiferimento As String = ""

    ''' <summary>
    ''' The detail table is itself named AN_PROFILO, like the key column, so SQL text such as
    ''' "AN_PROFILO.AN_PROFILO" means table.column.
    ''' </summary>
    Private Table_Details_ProfiliUtente_Riga As String = "AN_PROFILO"
    ''' <summary>
    ''' Filled by ReadTableDetails and written by WriteRecordsDetails; validation and duplication
    ''' only see what is loaded here.
    ''' </summary>
    Public ProfiliUtente_Rigas As New Collection
    Public ProfiliUtente_Riga_Current As ProfiliUtente_Riga

    ''' <summary>
    ''' Nothing means no list view is attached, and RefreshListView_Righe then does nothing at all.
    ''' </summary>
    Private ProfiliUtente_Righe_LV As Object = Nothing
    Public ProfiliUtente_Righe_LV_SoloCampi() As String = Nothing

    <CLSCompliant(False)>
    Public Sub New(Optional ByVal CodInput As String = "",
                    Optional ByVal LoadDetails As Boolean = False,
                    Optional ByVal NOTUSED_1 As Object = Nothing,
                    Optional ByVal iProfiliUtente_Righe_LV As ClsB_BaseUC.UCWPF_SuperListView = Nothing)

        MyBase.SetPropertiesDefault()
        Table = "AN_PROFILOUTENTI"

        _Codice = CodInput

        DescrizioneOggettoDBClass = ("Profili Codice " & _Codice)

        ' An empty code skips the read and leaves a new, unsaved profile.
        If _Codice <> "" Then ReadTable()

        If LoadDetails Then
            LoadProfiliUtente_Riga()
        End If

        ' With a list view, the refresh below queries the rows again with the reduced column set,
        ' so LoadDetails True plus a view reads the details twice.
        ProfiliUtente_Righe_LV = iProfiliUtente_Righe_LV
        If Not (ProfiliUtente_Righe_LV Is Nothing) Then
            Me.RefreshListView_Righe(False, False)
        End If

    End Sub

    ''' <summary>
    ''' ReloadDataSetOnly True only rebinds the rows already in the collection; False re-runs the
    ''' SQL first. TuttiICampi picks between all columns and the six listed ones.
    ''' </summary>
    Public Sub RefreshListView_Righe(Optional ByVal ReloadDataSetOnly As Boolean = True,
                                        Optional ByVal TuttiICampi As Boolean = False)
        Dim EleCampi As String = "*"
        If Not (ProfiliUtente_Righe_LV Is Nothing) Then
            If TuttiICampi Then
                ProfiliUtente_Righe_LV_SoloCampi = Nothing
            Else
                Dim SoloCampi() As String = {"AN_PROFILO", "AN_FORMNAME",
                      "AN_FORMMOD", "AN_LETTURA", "AN_SCRITTURA", "AN_LOG"}
                ' For example, with TuttiICampi False the query starts "SELECT AN_PROFILO.* " and
                ' returns only detail columns; with True it stays "SELECT *" and the joined header
                ' columns come back too.
                EleCampi = Table_Details_ProfiliUtente_Riga & ".* "
                ProfiliUtente_Righe_LV_SoloCampi = SoloCampi
            End If
            If Not ReloadDataSetOnly Then
                Me.IgnoreLinkTableDetails = False
                LoadProfiliUtente_Riga(, EleCampi)
            End If
            LoadWPFListView_Details(ProfiliUtente_Righe_LV, ProfiliUtente_Rigas, ProfiliUtente_Riga_Current, _
                                        ProfiliUtente_Righe_LV_SoloCampi, ReloadDataSetOnly)
        End If
    End Sub


#Region " OGGETTO "

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)

        ' Single primary key AN_PROFILO, length 10.
        TrattaCampi(TIPO, ListPrimaryKeys, "AN_PROFILO", _Codice, "", 10,
                    "Profilo")

    End Sub


    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        TrattaCampi(TIPO, ListFields, "AN_VISUAPREZZI", VISUAPREZZI, True, 15,
                    "Visualizza prezzi vendita" & ControlChars.NewLine & _
                    "Visualizza i prezzi di vendita nelle pagine" & ControlChars.NewLine _
                    & "Disattivarlo solo per profili esterni all'azienda o che non devono poter accedere a questa informazione")

        ' Blob is emptied before copying so a value dropped from the list cannot survive; this
        ' must happen before the AN_BLOB column is handled so the written column holds the fresh
        ' text.
        If TIPO = TipoTrattaCampi.InizializzaInBlob Then

            Blob = ""
            Me.CopiaInBlob("VisuaPrezziAcquisto", VisuaPrezziAcquisto)
            Me.CopiaInBlob("MagazzinoDiRiferimento", MagazzinoDiRiferimento)
            Me.CopiaInBlob("ClienteDiRiferimento", ClienteDiRiferimento)
            Me.CopiaInBlob("DALRIVIKDiRiferimento", DALRIVIKDiRiferimento)
            Me.CopiaInBlob("ProgettoDiRiferimento", ProgettoDiRiferimento)
            Me.CopiaInBlob("FamigliaDiRiferimento", FamigliaDiRiferimento)
        End If

        TrattaCampi(TIPO, ListFields, "AN_BLOB", Blob, "", 32000 _
                    , "Varie")

        ' Unpacking runs after the AN_BLOB call, so Blob already holds the column value read from
        ' the row.
        If TIPO = TipoTrattaCampi.LeggiDaBlob Then
            VisuaPrezziAcquisto = Conv(Me.CopiaDaBlob("VisuaPrezziAcquisto"), VariantType.Boolean)
            MagazzinoDiRiferimento = Conv(Me.CopiaDaBlob("MagazzinoDiRiferimento"), VariantType.String)
            ClienteDiRiferimento = Conv(Me.CopiaDaBlob("ClienteDiRiferimento"), VariantType.String)
            DALRIVIKDiRiferimento = Conv(Me.CopiaDaBlob("DALRIVIKDiRiferimento"), VariantType.String)
            ProgettoDiRiferimento = Conv(Me.CopiaDaBlob("ProgettoDiRiferimento"), VariantType.String)
            FamigliaDiRiferimento = Conv(Me.CopiaDaBlob("FamigliaDiRiferimento"), VariantType.String)
        End If

    End Sub

    Protected Overrides Function Salva_ValidaClasse() As Integer

        ValidateOnError = False
        ValidateError = ""

        ' The built-in codes ADMIN, USER and GUEST may be saved without rows; any other code needs
        ' at least one row in the in-memory collection, so details must be loaded before saving or
        ' validation fails.
        Select Case _Codice

            Case "ADMIN", "USER", "GUEST"

            Case Else

                If ProfiliUtente_Rigas.Count < 1 Then
                    ErroreValidazione("Se non si inserisce almeno una funzione gli utenti con questo profilo non saranno abilitati a fare alcuna operazione")
                End If

        End Select

        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If


    End Function


    ''' <summary>
    ''' The header is saved between Salva_Start and Salva_Stop; detail rows are written only with
    ''' SaveDetails, and SommaErrore merges their error into the result so a detail failure is not
    ''' lost.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True,
                            Optional ByVal DBM As DBMaster = Nothing,
                            Optional ByVal LabelValidate As Object = Nothing,
                            Optional ByVal CodInput As String = "",
                            Optional ByVal SaveDetails As Boolean = False) As Integer

        If CodInput <> "" Then _Codice = CodInput

        Salva_Start(NoVerify, DBM, LabelValidate)
        If SaveDetails Then
            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, SaveProfiliUtente_Riga(_Codice))
        End If
        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)
        Return DBCLASS_ULTERR

    End Function


    Public Function Elimina(Optional ByVal CodInput As String = "",
                            Optional ByVal NOT_USED As Object = Nothing,
                            Optional ByVal DeleteDetails As Boolean = True,
                            Optional ByVal LabelValidate As Object = Nothing) As Integer

        ' Elimina_Start runs before _Codice takes CodInput; the detail rows are then deleted by
        ' the updated code, and DeleteDetails defaults to True.
        Elimina_Start(LabelValidate)

        If CodInput <> "" Then _Codice = CodInput

        If DeleteDetails Then
            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, DeleteProfiliUtente_Riga(_Codice))
        End If

        Return Elimina_Stop(DBCLASS_ULTERR)

    End Function


    ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property

    ''' <summary>
    ''' Optionally saves the original under its old code, then switches the key and saves header
    ''' plus the loaded rows under NuovoCodice. A positive Salva result or any exception returns "",
    ''' and the object may by then already carry the new code; success returns the new code.
    ''' </summary>
    Public Function DuplicaProfilo(ByVal NuovoCodice As String, Optional ByVal SalvaOrig As Boolean = False) As String

        Try

            If SalvaOrig Then
                If Salva() > 0 Then
                    Return ""
                End If
            End If

            _Codice = NuovoCodice
            If Salva(, , , , True) > 0 Then
                Return ""
            End If

        Catch ex As Exception
            Return ""
        End Try

        Return _Codice

    End Function

#End Region

#Region " DETTAGLI "

    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, _
                                ByRef CurrentObject As Object, _
                                Optional ByVal ValueType As String = "")

        ' With no ValueType, a missing object is created only when CurrentTableDatails is the
        ' detail table, then the type name chooses the case; a renamed class or namespace would
        ' fall to TrattaDettagliListaCampi_TabellaBase.
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                If CurrentTableDatails = Table_Details_ProfiliUtente_Riga Then
                    CurrentObject = New ProfiliUtente_Riga
                Else
                    ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" & Conv(CurrentTableDatails, VariantType.String) & ")")
                End If
            End If

            If Not (CurrentObject Is Nothing) Then
                ValueType = CurrentObject.GetType.ToString
            End If

        End If

        Select Case ValueType

            Case "LormeTo.ProfiliUtente_Riga"
                Dim MyObject As ProfiliUtente_Riga = CurrentObject

                ' Keeps the base's current-table marker in step with the row kind being processed.
                CurrentTableDatails = Table_Details_ProfiliUtente_Riga

                TrattaDettagliCampi(TIPO, ListFields_Details, "AN_FORMNAME", MyObject.AN_FORMNAME, "", 10, "Nome Window" & ControlChars.NewLine & "Nome della pagina di AlriNo. " & ControlChars.NewLine & "Il mome della pagina è sempre indicata tra parentesi sulla barra delle applicazioni.")
                TrattaDettagliCampi(TIPO, ListFields_Details, "AN_FORMMOD", MyObject.AN_FORMMOD, "", 3, "Modalità Window" & ControlChars.NewLine & "Modalità di definizione della pagina di AlriNo. " & ControlChars.NewLine & "Inserire solo per gestioni personalizzate solo dopo consultazione con i tecnici.")
                TrattaDettagliCampi(TIPO, ListFields_Details, "AN_LETTURA", MyObject.AN_LETTURA, False, 10, "Lettura" & ControlChars.NewLine & "E' permesso l'accesso alla pagina e la lettura dei dati presenti")
                TrattaDettagliCampi(TIPO, ListFields_Details, "AN_SCRITTURA", MyObject.AN_SCRITTURA, False, 10, "Scrittura" & ControlChars.NewLine & "E' consentita la modifica dei dati presenti sulla pagina")
                TrattaDettagliCampi(TIPO, ListFields_Details, "AN_LOG", MyObject.AN_LOG, False, 10, "Log" & ControlChars.NewLine & "L'accesso o il tentato accesso alla pagina da parte dell'operatore traccia un log consultabile dall'amministratore")

                ' CurrentObject is ByRef, so a row created above is handed back to the caller.
                CurrentObject = MyObject

            Case Else
                TrattaDettagliListaCampi_TabellaBase(TIPO)

        End Select

    End Sub


    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As System.Data.DataSet)

        ' Links header and detail tables on AN_PROFILO in the exported DataSet.
        EsportaXML_SetRelation_TabDetail(DS,
                    Table_Details_ProfiliUtente_Riga,
                    "AN_PROFILO",
                    "AN_PROFILO")

    End Sub

    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer

        ValidateOnError = False
        ValidateError = ""

        CurrentTableDatails = Tabella

        Select Case CurrentTableDatails

            Case Table_Details_ProfiliUtente_Riga

                Dim MyObject As ProfiliUtente_Riga = CurrentObject

                ' With no object passed, Riga selects the row from the Collection, whose indexes
                ' start at 1.
                If CurrentObject Is Nothing And Riga > 0 Then
                    MyObject = ProfiliUtente_Rigas.Item(Riga)
                End If

                If MyObject.AN_FORMNAME = "" Then
                    ErroreValidazione("Nome Window obbligatorio")
                End If

        End Select

        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If

    End Function

    Public Sub LoadProfiliUtente_Riga(Optional ByVal CodInput As String = "",
                                        Optional ByVal EleCampi As String = "*")
        If CodInput <> "" Then _Codice = CodInput

        Dim L_SQL As String = ""

        ' For code X with "*" this gives SELECT * FROM the DBCreaJoin join of AN_PROFILO and
        ' AN_PROFILOUTENTI, WHERE AN_PROFILO.AN_PROFILO equals X formatted by ConvertSQL, ORDER BY
        ' AN_FUNZIONE.
        L_SQL &= "SELECT " & EleCampi & " " & ComponiFromJoinProfiliUtente_Riga(True) & " " & WhereProfiliUtente_Riga() & " ORDER BY AN_FUNZIONE"
        ReadTableDetails(L_SQL, ProfiliUtente_Rigas, _
                            ProfiliUtente_Riga_Current, Table_Details_ProfiliUtente_Riga)

    End Sub

    Private Function WhereProfiliUtente_Riga() As String
        ' Reads Me.Codice, so it reflects the last CodInput given to any method.
        Return " WHERE " & Table_Details_ProfiliUtente_Riga & ".AN_PROFILO = " & _
                    ClsB_Base.DBFunct.ConvertSQL(Me.Codice, "System.String")
    End Function


    Public Function DeleteProfiliUtente_Riga(Optional ByVal CodInput As String = "") As Integer

        If CodInput <> "" Then _Codice = CodInput

        Dim Where As String = WhereProfiliUtente_Riga()

        ' Removes every detail row of the profile in one statement.
        Return DeleteRecordsDetails(Table_Details_ProfiliUtente_Riga, Where, "Dettagli non eliminati")
    End Function

    Public Function SaveProfiliUtente_Riga(Optional ByVal CodInput As String = "") As Integer

        If CodInput <> "" Then _Codice = CodInput

        Dim TableDetails As String = Me.Table_Details_ProfiliUtente_Riga
        Dim where As String = WhereProfiliUtente_Riga()

        Dim ListFieldsDetails As New Collection
        Dim field As Cls_ListFields

        ' Every written row gets AN_PROFILO set to the current code and AN_FUNZIONE set to the
        ' "*PROGR*" marker, the column rows are ordered by on load.
        field.FieldName = "AN_PROFILO"
        field.FieldObject = Me.Codice
        ListFieldsDetails.Add(field)
        field.FieldName = "AN_FUNZIONE"
        field.FieldObject = "*PROGR*"
        ListFieldsDetails.Add(field)

        Return WriteRecordsDetails(ProfiliUtente_Rigas, ProfiliUtente_Riga_Current, ListFieldsDetails, TableDetails, where, )

    End Function

    Function ComponiFromJoinProfiliUtente_Riga(Optional ByVal IsDetails As Boolean = False) As String
        ' Without IsDetails only the detail table is used; with it the header table is joined on
        ' AN_PROFILO.
        Dim FromJ As String = Table_Details_ProfiliUtente_Riga
        If IsDetails Then
            FromJ = ClsB_Base.DBFunct.DBCreaJoin(FromJ, Table, Table_Details_ProfiliUtente_Riga & ".AN_PROFILO = " & _
            Table & ".AN_PROFILO")
        End If

        FromJ = "FROM " & FromJ

        Return FromJ

    End Function

#End Region

End Class

''' <summary>
''' Packaging record in TA_IMBALLI keyed by TA_COD, with no detail tables.
''' </summary>
Public Class ImballoTab : Inherits ClsB_Base.DBClass

    Private _Codice As String

    Public COSTOXTONN As Double

    Public CodArt As String


    Public Sub New(Optional ByVal CodInput As String = "")

        MyBase.SetPropertiesDefault()

        ' When the global flag is on, names the management window's DLL, window, grid columns and
        ' grid order.
        If Gea.GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08IMB_WPF"
            WindowGestione_SoloCampiInGriglia = {"TA_COD", "TA_COSTOXTONN", "TA_CODART"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If

        Table = "TA_IMBALLI"

        _Codice = CodInput

        DescrizioneOggettoDBClass = ("Imballo Codice " & _Codice)

        If _Codice <> "" Then ReadTable()

    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)

        TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 20, _
                        "Imballo" & ControlChars.NewLine & "Il codice identifica in modo univoco una registrazione" & _
                        ControlChars.NewLine & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")

        ' WindowGestione_PKey is refreshed each time the key is processed, so it follows _Codice.
        WindowGestione_PKey = _Codice

    End Sub


    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        ' Cost per tonne with default 0 and no length given.
        TrattaCampi(TIPO, ListFields, "TA_COSTOXTONN", COSTOXTONN, 0, _
                , "Costo x Tonnellata" & ControlChars.NewLine & "Il costo per Tonnellata serve a determinare l'importo da pagare per lo smaltimento dei rifiuti")

        TrattaCampi(TIPO, ListFields, "TA_CODART", CodArt, "", 18, _
                    "Cod.Articolo" & ControlChars.NewLine & "L'articolo a cui è destinato l'imballo")

    End Sub

    ''' <summary>
    ''' Unlike the profile class, the code is required here and always replaces _Codice, after
    ''' Elimina_Start.
    ''' </summary>
    Public Function Elimina(ByVal CodInput As String, _
                            Optional ByVal DeleteDetails As Boolean = True,
                            Optional ByVal LabelValidate As Object = Nothing, _
                            Optional ByVal NoVerify As Boolean = True) As Integer

        Elimina_Start(LabelValidate)

        _Codice = CodInput

        If DeleteDetails Then

        End If

        Return (Elimina_Stop(DBCLASS_ULTERR))

    End Function

    ''' <summary>
    ''' Saves the header only; there are no detail rows to write.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True,
                            Optional ByVal DBM As DBMaster = Nothing,
                            Optional ByVal LabelValidate As Object = Nothing,
                            Optional ByVal CodInput As String = "") As Integer

        If CodInput <> "" Then _Codice = CodInput

        Salva_Start(NoVerify, DBM, LabelValidate)

        Return Salva_Stop(DBCLASS_ULTERR)

    End Function

    ''' <summary>
    ''' No class-level checks, only the reset of the validation state.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer

        ValidateOnError = False
        ValidateError = ""


        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If

    End Function

End Class
