Imports ClsB_Base

''' <summary>
''' One row per number of days, keyed on GIORNI. New(0) reads nothing and leaves Sconto at 0.
''' </summary>
Public Class NoleggioSconti
    Inherits DBClass

    Private _NGiorni As Integer = 0
    Public Sconto As Double = 0

    '/// <summary>
    '/// Costruttore della Classe NoleggioSconti
    '/// </summary>
    '/// <param name="GGInput" type="integer">
    '/// <para>
    '/// Parametro di input: Chiave Primaria della Classe
    '/// </para>
    '/// </param>
    '/// <returns>
    '/// <para>
    '/// </para>
    '/// </returns>
    '/// <remarks>
    '/// </remarks>
    '/// <example>
    '/// Dim VrblNoleggioSconti As New NoleggioSconti(GGInput As Integer)
    '/// </example>
    Public Sub New(Optional ByVal GGInput As Integer = 0)

        MyBase.SetPropertiesDefault()

        Me.Table = "NO_SCONTOGIORNI"

        Me._NGiorni = GGInput
        Me.DescrizioneOggettoDBClass = "Optional Codice " & Me._NGiorni

        If Me._NGiorni <> 0 Then Call Me.ReadTable()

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
        MyBase.TrattaCampi(TIPO, ListPrimaryKeys, "GIORNI", Me._NGiorni, 0, 10, "Giorni")
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        MyBase.TrattaCampi(TIPO, ListFields, "SCONTO", Me.Sconto, 0, 10, "% Sconto")

    End Sub

    ''' <summary>
    ''' This accepts every record. The flag is cleared just before it is tested, so the function
    ''' ends with the Integer default of 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        Me.ValidateOnError = False
        Me.ValidateError = ""

        If Me.ValidateOnError = True Then Return ErrInt.NoValidate

    End Function

End Class
