Imports ClsB_Base
Imports ClsB_Base.Global


''' <summary>
''' Maps one CA_ERRORI row keyed by employee code, error date and punch time, with the surname and
''' first name taken from CA_ANAG through the join.
''' </summary>
Public Class PresenzeErrori
    Inherits DBClass

    ''' <summary>
    ''' Employee code, the first key column; when it is empty, nothing is read and saving is
    ''' refused.
    ''' </summary>
    Private _Codice As String

    Private DataErr As Date
    Private Timb As Date
    ''' <summary>
    ''' Text form of Timb, stored in ER_TIMB_STRING and kept in step with Timb after a read and
    ''' before a save.
    ''' </summary>
    Private Timb_S As String
    Public CognomeDip As String
    Public NomeDip As String

    Public Senso As String

    Public Orol As String

    Public Descri As String

    Public FlagAT As Integer

    Public Sub New(ByVal CodInput As String, ByVal DataE As Date, ByVal OraTimb As Date)
        MyBase.SetPropertiesDefault()

        Table = "CA_ERRORI"

        _Codice = CodInput
        DataErr = DataE
        Timb = OraTimb

        DescrizioneOggettoDBClass = "Collaboratore Codice " & _Codice

        ' With an empty code the object keeps its defaults and the table is not read.
        If _Codice <> "" Then
            ReadTable()
        End If
    End Sub

    Public Overrides Function ReadTable_CaricaProprieta() As Boolean
        ' Rebuilds the text time from the key value read, so ER_TIMB_STRING mirrors ER_TIMB.
        Timb_S = ConvOS(Timb)

        Return True
    End Function

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)

        TrattaCampi(TIPO, ListPrimaryKeys, "ER_CODDIP", _Codice, "", 7, "Collaboratore", "", "", False, False, "")

        TrattaCampi(TIPO, ListPrimaryKeys, "ER_DATA", DataErr, Now, 10, "Data", "", "", False, False, "")

        TrattaCampi(TIPO, ListPrimaryKeys, "ER_TIMB", Timb, ConvSO("00.00"), 32000, "", "", "", False, False, "")

    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        TrattaCampi(TIPO, ListFields, "ER_TIMB_STRING", Timb_S, "00.00", 10, "Ora", "", "", False, False, "")
        ' These two fields name CA_ANAG as their table, matching the CA_ANAG join in
        ' ComponiFromJoin.
        TrattaCampi(TIPO, ListFields, "AN_COGNOME", CognomeDip, "", 20, "Cognome", "CA_ANAG", "", True, False, "")
        TrattaCampi(TIPO, ListFields, "AN_NOME", NomeDip, "", 20, "Nome", "CA_ANAG", "", True, False, "")

        TrattaCampi(TIPO, ListFields, "ER_SENSO", Senso, "E", 1, "Senso", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "ER_OROL", Orol, "", 2, "Orologio", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "ER_DESCRI", Descri, "", 50, "Descrizione", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "ER_FLAGAT", FlagAT, 0, 32000, "", "", "", False, False, "")
    End Sub

    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""

        ' Raising the validation error sets ValidateOnError, which the check below turns into
        ' NoValidate.
        If _Codice = "" Then ErroreValidazione("Codice non assegnato", "")

        If ValidateOnError = True Then
            Return ErrInt.NoValidate
        End If
        Return ErrInt.NoErr
    End Function

    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If _Codice = "" Then
            Return ErrInt.DbCommandFailed
        End If


        ' The text form is parsed first, so an edited Timb_S overrides Timb; then it is
        ' reformatted, so both columns hold the same value when saved.
        Timb = ConvSO(Timb_S)
        Timb_S = ConvOS(Timb)

        Return ErrInt.NoErr
    End Function

    Public Function Elimina(Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        Elimina_Start(LabelValidate)

        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    Public Overrides Function ComponiFromJoin() As String
        Dim aw As String

        aw = Table
        ' Links CA_ANAG on ER_CODDIP = AN_COD, which supplies the surname and first name fields.
        aw = ComponiFromJoin_TestLinkTable_Master(aw, "CA_ANAG", Table & ".ER_CODDIP = CA_ANAG.AN_COD")

        aw = "FROM " & aw

        Return aw
    End Function
End Class
