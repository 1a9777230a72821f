Imports ClsB_Base

'******************************************************************************************
'*  Classe per l'inserimento di una nazione
'*
'******************************************************************************************
Public Class Nazioni
    Inherits DBClass

    Private _Codice As String
    Public Sigla_Int As String
    Public Sigla_Int2 As String
    Public Sigla_Int3 As String
    Public Sigla As String
    Public BlackList As Boolean

    '/// <summary>
    '/// Costruttore della Classe Nazioni
    '/// </summary>
    '/// <para>Nessuno</para>
    '/// </returns>
    '/// <remarks>
    '/// </remarks>
    '/// <example>
    '/// Dim VrblNazioni As New Nazioni(CodInput) 
    '/// </example>
    Public Sub New(Optional ByVal CodInput As String = "")

        MyBase.SetPropertiesDefault()

        ' The management-window grid is configured only when GBL_TABE00_GESTWND is set. The grid
        ' field names must match the ones used in TrattaListaCampi.
        If Gea.GBL_TABE00_GESTWND Then
            Me.WindowGestione_DLL = "RentaRen.dll"
            Me.WindowGestione_Nome = "TABE08NA_WPF"
            Me.WindowGestione_SoloCampiInGriglia = {"TA_DESCRI", "TA_SIGLA", "TA_SIGLA_INT", "TA_SIGLA_ISO3166", "TA_SIGLA_INT3", "TA_BLACKLIST"}
            Me.WindowGestione_OrderByGriglia = "TA_DESCRI"
        End If

        Me.Table = "TA_NAZIONI"

        Me._Codice = CodInput
        Me.DescrizioneOggettoDBClass = "Nazione " & Me._Codice
        ' An empty CodInput gives a blank record without reading the table.
        If Me._Codice <> "" Then Call Me.ReadTable()
    End Sub

    '/// <summary>
    '/// Tratta Lista Chiavi
    '/// </summary>
    '/// <param name="TIPO" type="TipoTrattaCampi">
    '/// <para>
    '/// Parametro: tipo di smistamento del campo da trattare
    '/// </para>
    '/// </param>
    '/// <returns>
    '/// <para>
    '/// Nessuno
    '/// </para>
    '/// </returns>
    '/// <remarks>
    '/// </remarks>
    '/// <example>
    '/// </example>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)

        ' The primary key is the description TA_DESCRI, up to 20 characters, held in _Codice.
        ' Renaming a country therefore changes its key.
        MyBase.TrattaCampi(TIPO, ListPrimaryKeys, "TA_DESCRI", Me._Codice, "", 20, "Nazione" & vbCrLf & _
                    "La descrizione indicata può comparire sulla stampa dei documenti")
        ' The grid key is kept equal to the record key every time the keys are processed.
        Me.WindowGestione_PKey = Me._Codice

    End Sub


    '/// <summary>
    '/// Tratta Lista Campi
    '/// </summary>
    '/// <param name="TIPO" type="TipoTrattaCampi">
    '/// <para>
    '/// Parametro: tipo di smistamento del campo da trattare
    '/// </para>
    '/// </param>
    '/// <returns>
    '/// <para>
    '/// Nessuno
    '/// </para>
    '/// </returns>
    '/// <remarks>
    '/// </remarks>
    '/// <example>
    '/// </example>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        MyBase.TrattaCampi(TIPO, ListFields, "TA_SIGLA_INT", Me.Sigla_Int, "", 3, "Sigla Auto" & vbCrLf & _
                    "Sigla Automobilistica dello Stato")
        ' The member names do not follow the column names: Sigla_Int2 is stored in
        ' TA_SIGLA_ISO3166 (alpha-2) and Sigla_Int3 in TA_SIGLA_INT3.
        MyBase.TrattaCampi(TIPO, ListFields, "TA_SIGLA_ISO3166", Me.Sigla_Int2, "", 3, "Sigla ISO 2 caratteri" & vbCrLf & _
                    "Sigla ISO 3166-1 alpha2" & vbCrLf & _
                    "Usata nella comunicazione verso AE (Spesometro,E-Fattura,ecc.)")
        MyBase.TrattaCampi(TIPO, ListFields, "TA_SIGLA_INT3", Me.Sigla_Int3, "", 3, "Sigla ISO 3 caratteri" & vbCrLf & _
                    "Sigla ISO 3166-1 alpha3")
        MyBase.TrattaCampi(TIPO, ListFields, "TA_SIGLA", Me.Sigla, "", 3, "Sigla Mod.Unico" & vbCrLf & _
                    "Sigla Numerica come definita nel modello UNICO")

        MyBase.TrattaCampi(TIPO, ListFields, "TA_BLACKLIST", Me.BlackList, False, 10, "BlackList" & vbCrLf & _
                    "Indica che lo Stato è inserito nella Black List")

    End Sub

    '/// <summary>
    '/// Elimina Classe da DataBase
    '/// </summary>
    '/// <param name="CodInput" type="string">
    '/// <para>
    '/// </para>
    '/// </param>
    '/// <returns>
    '/// <para>
    '/// </para>
    '/// </returns>
    '/// <remarks>
    '/// </remarks>
    '/// <example>
    '/// </example>
    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True _
                , Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer

        Call Me.Elimina_Start(LabelValidate)

        ' The key is set after Elimina_Start, so the deletion targets CodInput rather than the
        ' record loaded by the constructor.
        Me._Codice = CodInput
        If DeleteDetails = True Then
        End If

        Return Me.Elimina_Stop(DBCLASS_ULTERR)

    End Function

    '/// <summary>
    '/// Salva Classe su DataBase
    '/// </summary>
    '/// <param name="NoVerify" type="boolean">
    '/// <para>
    '/// Non Usato
    '/// </para>
    '/// </param>
    '/// <param name="DBM" type="DBMaster">
    '/// <para>
    '/// Non Usato
    '/// </para>
    '/// </param>
    '/// <param name="LabelValidate" type="Label">
    '/// <para>
    '/// Non Usato
    '/// </para>
    '/// </param>
    '/// <returns>
    '/// <para>
    '/// </para>
    '/// </returns>
    '/// <remarks>
    '/// </remarks>
    '/// <example>
    '/// </example>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True _
                , Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing _
                , Optional ByVal CodInput As String = "") As Integer

        ' An empty CodInput keeps the current key. NoVerify, DBM and LabelValidate are passed on
        ' to Salva_Start.
        If CodInput <> "" Then Me._Codice = CodInput

        Call Me.Salva_Start(NoVerify, DBM, LabelValidate)

        Return Me.Salva_Stop(DBCLASS_ULTERR)

    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer
        Me.ValidateOnError = False
        Me.ValidateError = ""

        If Me.ValidateOnError = True Then Return ErrInt.NoValidate

    End Function

    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        ' An empty key makes saving fail with 210. Otherwise the Integer default of 0 is returned.
        If Me._Codice = "" Then Return ErrInt.DbCommandFailed

    End Function


End Class
