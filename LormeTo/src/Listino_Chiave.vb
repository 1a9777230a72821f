''' <summary>
''' Holds the fields of a lookup key, with a function that builds a fresh key filled with default
''' values.
''' </summary>
Public Structure Listino_Chiave
    Dim Tipo As GEA_TipoListino
    Dim CodArt As String
    Dim CliFor As String
    Dim Var As String
    Dim Valuta As String
    Dim ForceTableName As String
    Dim SaltaLettura As Boolean

    ''' <summary>
    ''' Reads no field of the instance it is called on and returns a new value, so the caller's own
    ''' key stays unchanged.
    ''' </summary>
    Public Function GetKeyDefaultValue() As Listino_Chiave

        GetKeyDefaultValue = New Listino_Chiave

        GetKeyDefaultValue.Tipo = GEA_TipoListino.Vendite
        GetKeyDefaultValue.CodArt = ""
        GetKeyDefaultValue.CliFor = ""
        GetKeyDefaultValue.Var = ""
        GetKeyDefaultValue.Valuta = GetGBL_EURO()
        GetKeyDefaultValue.ForceTableName = ""
        GetKeyDefaultValue.SaltaLettura = False

    End Function

End Structure
