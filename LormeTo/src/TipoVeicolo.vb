' Maps one row of TA_AUTO_TIPO, keyed by its TA_DESCRI column, to six year counts: first and later
' revisione, bollino blu and tachigrafo checks. The constructor sets the table and, when given a
' code, loads the row at once. The base class pairs columns with fields through TrattaListaChiavi
' and TrattaListaCampi. Salva and Elimina wrap the base start/stop calls, with _Codice as the row
' key.
Imports ClsB_Base.Global

Public Class TipoVeicolo
    Inherits ClsB_Base.DBClass

#Region "Proprieta' della classe"

    Private _Codice As String
    ''' <summary>
    ''' Each year count starts at 1. The literals passed after these fields to TrattaCampi below (4,
    ''' 2, 4, 1, 4, 1) are separate values.
    ''' </summary>
    Public ANNI_PRIMA_REVISIONE As Integer = 1
    Public ANNI_ALTRE_REVISIONI As Integer = 1
    Public ANNI_PRIMA_BOLLINOBLU As Integer = 1
    Public ANNI_ALTRE_BOLLINOBLU As Integer = 1
    Public ANNI_PRIMA_TACHIGRAFO As Integer = 1
    Public ANNI_ALTRE_TACHIGRAFO As Integer = 1

    Public Sub New(Optional ByVal CodInput As String = "")
        MyBase.SetPropertiesDefault()
        ' Grid window settings are set only when GBL_TABE00_GESTWND is on; otherwise whatever
        ' SetPropertiesDefault left stays.
        If GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08VEICOLO_WPF"
            WindowGestione_SoloCampiInGriglia = {"TA_DESCRI"}
            WindowGestione_OrderByGriglia = "TA_DESCRI"
        End If

        Table = "TA_AUTO_TIPO"

        _Codice = CodInput
        DescrizioneOggettoDBClass = "Tipo Veicolo Codice " & _Codice
        ' With an empty code nothing is read and the fields keep their initial values. The
        ' description above still embeds the code as passed.
        If _Codice <> "" Then ReadTable()
    End Sub


    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' The key column is TA_DESCRI, a description text of up to 70 characters, not a separate
        ' code. WindowGestione_PKey follows _Codice each time the keys are handled.
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_DESCRI", _Codice, "", 70, "Tipo Automezzo")
        WindowGestione_PKey = _Codice
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        Dim strInfoGenerica As String = "Indicare il numero di anni in cui diventa obbligatoria la prima revisione e quelle successive"
        TrattaCampi(TIPO, ListFields, "TA_ANNI_PRIMA_REVISIONE", ANNI_PRIMA_REVISIONE, 4, 10, "Anni 1' Revisione" & vbNewLine & strInfoGenerica)
        TrattaCampi(TIPO, ListFields, "TA_ANNI_ALTRE_REVISIONI", ANNI_ALTRE_REVISIONI, 2, 10, "Anni Revisioni successive" & vbNewLine & strInfoGenerica)
        TrattaCampi(TIPO, ListFields, "TA_ANNI_PRIMA_BOLLINOBLU", ANNI_PRIMA_BOLLINOBLU, 4, 10, "Anni 1' Bollino Blu" & vbNewLine & strInfoGenerica)
        TrattaCampi(TIPO, ListFields, "TA_ANNI_ALTRE_BOLLINOBLU", ANNI_ALTRE_BOLLINOBLU, 1, 10, "Anni Bollino Blu successivi" & vbNewLine & strInfoGenerica)

        TrattaCampi(TIPO, ListFields, "TA_ANNI_PRIMA_TACHIGRAFO", ANNI_PRIMA_TACHIGRAFO, 4, 10, "Anni 1' Rev.Tachigrafo" & vbNewLine & strInfoGenerica)
        TrattaCampi(TIPO, ListFields, "TA_ANNI_ALTRE_TACHIGRAFO", ANNI_ALTRE_TACHIGRAFO, 1, 10, "Anni Rev.Tachigrafo successive" & vbNewLine & strInfoGenerica)
    End Sub

    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        Call MyBase.Elimina_Start(LabelValidate)
        _Codice = CodInput
        If DeleteDetails = True Then
        End If
        Return MyBase.Elimina_Stop(DBCLASS_ULTERR)
    End Function


    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer
        ' An empty CodInput keeps the code from construction or a previous call. A non-empty one
        ' replaces it before the save begins.
        If CodInput <> "" Then _Codice = CodInput
        Call MyBase.Salva_Start(NoVerify, DBM, LabelValidate)
        Return MyBase.Salva_Stop(DBCLASS_ULTERR)
    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ' The flag is reset before the test below, so a flag left by an earlier save does not
        ' block this one. No checks run in between, so the result is 0.
        ValidateError = ""

        If ValidateOnError = True Then Return ErrInt.NoValidate

        Return 0
    End Function
#End Region

End Class
