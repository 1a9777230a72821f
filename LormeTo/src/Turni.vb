' Maps one row of TU_TURNI, a shift keyed by a code of up to three characters, to public fields.
' Each time of day is held twice, as a Date and as a text, and each form goes to its own column;
' this covers entry, exit and their cutoff and tolerance bounds. ReadTable_CaricaProprieta
' rebuilds the texts from the dates after a read. Salva_SettaProprietaClasse rebuilds the dates
' from the texts before a write, so edits made on the text fields are the ones saved. Salva and
' Elimina also refresh the shift list kept in Gea.
Imports ClsB_Base.Global

Public Class Turni
    Inherits ClsB_Base.DBClass

#Region "Proprieta' della classe"

    Private _Codice As String
    Public Descri As String

    ''' <summary>
    ''' Each Date field pairs with a _S text. TU_ENT_STRING and TU_USC_STRING are the grid columns,
    ''' and a save reads the texts to set the dates.
    ''' </summary>
    Public Ent As Date
    Public Ent_S As String
    Public Ent_Taglio As Date
    Public Ent_Taglio_S As String

    Public Ent_TollDa As Date
    Public Ent_TollDa_S As String
    Public Ent_TollA As Date
    Public Ent_TollA_S As String

    Public Usc As Date
    Public Usc_S As String
    Public Usc_Taglio As Date
    Public Usc_Taglio_S As String

    Public Usc_TollDa As Date
    Public Usc_TollDa_S As String
    Public Usc_TollA As Date
    Public Usc_TollA_S As String

    Public TettoMax As Integer

    Public Note As String

    Public TipoOrario As String
    Public ArrotInf As Integer

    Public Compens_Ent_Usc As Boolean

    Public Sub New(Optional ByVal CodInput As String = "")
        MyBase.SetPropertiesDefault()

        If GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08TUR_WPF"
            WindowGestione_SoloCampiInGriglia = {"TU_COD", "TU_DESCRI", "TU_ENT_STRING", "TU_USC_STRING"}
            WindowGestione_OrderByGriglia = "TU_COD"
        End If


        Table = "TU_TURNI"
        '
        ' Gestione codice e descrizione dell'oggetto DBCLASS
        '
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Turni Codice " & _Codice
        If _Codice <> "" Then
            ReadTable()
        End If
    End Sub


    Public Overrides Function ReadTable_CaricaProprieta() As Boolean
        ' Runs after a read. Each text is rebuilt from its Date with ConvOS, so the stored text
        ' columns are replaced by the form derived from the dates.
        Ent_S = ConvOS(Ent)
        Ent_Taglio_S = ConvOS(Ent_Taglio)
        Ent_TollDa_S = ConvOS(Ent_TollDa)
        Ent_TollA_S = ConvOS(Ent_TollA)

        Usc_S = ConvOS(Usc)
        Usc_Taglio_S = ConvOS(Usc_Taglio)
        Usc_TollDa_S = ConvOS(Usc_TollDa)
        Usc_TollA_S = ConvOS(Usc_TollA)

        Return True
    End Function

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "TU_COD", _Codice, "", 3, "Codice")
        WindowGestione_PKey = _Codice
    End Sub


    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        TrattaCampi(TIPO, ListFields, "TU_DESCRI", Descri, "", 30, "Descrizione Turno")

        ' Date columns get ConvSO of "00.00" as default and the text columns the literal "00.00".
        ' The two cutoff pairs use an empty string instead.
        TrattaCampi(TIPO, ListFields, "TU_ENT", Ent, ConvSO("00.00"), 32000, "")
        TrattaCampi(TIPO, ListFields, "TU_ENT_STRING", Ent_S, "00.00", 5, "Ora Entrata")
        TrattaCampi(TIPO, ListFields, "TU_ENT_TAGLIO", Ent_Taglio, ConvSO(""), 32000, "")
        TrattaCampi(TIPO, ListFields, "TU_ENT_TAGLIO_STRING", Ent_Taglio_S, "", 5, "Taglio Entrata")


        TrattaCampi(TIPO, ListFields, "TU_ENT_TOLLDA", Ent_TollDa, ConvSO("00.00"), 32000, "")
        TrattaCampi(TIPO, ListFields, "TU_ENT_TOLLDA_STRING", Ent_TollDa_S, "00.00", 5, "Entr.Dalle")

        TrattaCampi(TIPO, ListFields, "TU_ENT_TOLLA", Ent_TollA, ConvSO("00.00"), 32000, "")
        TrattaCampi(TIPO, ListFields, "TU_ENT_TOLLA_STRING", Ent_TollA_S, "00.00", 5, "Entr.Alle")


        TrattaCampi(TIPO, ListFields, "TU_USC", Usc, ConvSO("00.00"), 32000, "")
        TrattaCampi(TIPO, ListFields, "TU_USC_STRING", Usc_S, "00.00", 5, "Ora Uscita")
        TrattaCampi(TIPO, ListFields, "TU_USC_TAGLIO", Usc_Taglio, ConvSO(""), 32000, "")
        TrattaCampi(TIPO, ListFields, "TU_USC_TAGLIO_STRING", Usc_Taglio_S, "", 5, "Taglio Uscita")


        TrattaCampi(TIPO, ListFields, "TU_USC_TOLLDA", Usc_TollDa, ConvSO("00.00"), 32000, "")
        TrattaCampi(TIPO, ListFields, "TU_USC_TOLLDA_STRING", Usc_TollDa_S, "00.00", 5, "Usc.Dalle")

        TrattaCampi(TIPO, ListFields, "TU_USC_TOLLA", Usc_TollA, ConvSO("00.00"), 32000, "")
        TrattaCampi(TIPO, ListFields, "TU_USC_TOLLA_STRING", Usc_TollA_S, "00.00", 5, "Usc.Alle")

        ' TettoMax and ArrotInf are counts of minutes, as their labels state.
        TrattaCampi(TIPO, ListFields, "TU_TETTOMAX", TettoMax, 0, 5, "Max.Minuti Lavorabili")

        TrattaCampi(TIPO, ListFields, "TU_NOTE", Note, "", 32000, "Note")

        TrattaCampi(TIPO, ListFields, "TU_TIPOORARIO", TipoOrario, "D", 32000, "")
        TrattaCampi(TIPO, ListFields, "TU_ARROTINF", ArrotInf, 0, 5, "Arrotondamento Inferiore (minuti)")

        TrattaCampi(TIPO, ListFields, "TU_COMPENS_ENT_USC", Compens_Ent_Usc, False, 10, "Compensazione Entrata/Uscita")
    End Sub

    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        Call MyBase.Elimina_Start(LabelValidate)
        _Codice = CodInput

        If DeleteDetails = True Then
        End If

        ' Runs between Elimina_Start and Elimina_Stop with _Codice already set to the deleted
        ' code. With False it only removes the list entry.
        AggiornaGetClsList(False)

        Return MyBase.Elimina_Stop(DBCLASS_ULTERR)
    End Function

    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, _
    Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Call MyBase.Salva_Start(NoVerify, DBM, LabelValidate)

        ' With True the entry is replaced by this object, so later lookups of this code see the
        ' saved values.
        AggiornaGetClsList(True)

        Return MyBase.Salva_Stop(DBCLASS_ULTERR)
    End Function

    Private Sub AggiornaGetClsList(ByVal bIns As Boolean)
        '
        ' Aggiorno le classi Liste gestite da getclslist per velocizzare le routine di conversione codice->descrizione
        ' 30-06-2011
        '
        Try
            Dim KeyAgg As String = GetKeyForClsList(_Codice)
            ' The list is touched only when the base recorded no error; a failed save or delete
            ' leaves it as it was.
            If MyBase.DBCLASS_ULTERR = 0 Then
                ' Removing before adding keeps the key present at most once when the same code is
                ' saved again.
                If Gea.GetTurno_List.Contains(KeyAgg) Then Gea.GetTurno_List.Remove(KeyAgg)
                If bIns = True Then Gea.GetTurno_List.Add(Me, KeyAgg)
            End If
        Catch ex As Exception
            Dim NotUsed = ""
        End Try
    End Sub

    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""

        If ValidateOnError = True Then Return ErrInt.NoValidate

        Return 0
    End Function

    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' A shift without a code is refused with DbCommandFailed before any conversion.
        If _Codice = "" Then Return ErrInt.DbCommandFailed

        ' Each text goes to its Date with ConvSO and straight back with ConvOS. After a save, the
        ' text holds the form produced from the Date, the same form ReadTable_CaricaProprieta
        ' gives.
        Ent = ConvSO(Ent_S)
        Ent_S = ConvOS(Ent)
        Ent_Taglio = ConvSO(Ent_Taglio_S)
        Ent_Taglio_S = ConvOS(Ent_Taglio)
        Ent_TollDa = ConvSO(Ent_TollDa_S)
        Ent_TollDa_S = ConvOS(Ent_TollDa)
        Ent_TollA = ConvSO(Ent_TollA_S)
        Ent_TollA_S = ConvOS(Ent_TollA)

        Usc = ConvSO(Usc_S)
        Usc_S = ConvOS(Usc)
        Usc_Taglio = ConvSO(Usc_Taglio_S)
        Usc_Taglio_S = ConvOS(Usc_Taglio)
        Usc_TollDa = ConvSO(Usc_TollDa_S)
        Usc_TollDa_S = ConvOS(Usc_TollDa)
        Usc_TollA = ConvSO(Usc_TollA_S)
        Usc_TollA_S = ConvOS(Usc_TollA)

        Return 0
    End Function

#End Region

End Class
