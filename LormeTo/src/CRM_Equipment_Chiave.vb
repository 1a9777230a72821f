Imports ClsB_Base.Global

''' <summary>
''' Struttura CRM_Equipment_Chiave
''' </summary>
Public Structure CRM_Equipment_Chiave
    Public CliFor As String
    Public Matricola As String

    ''' <summary>
    ''' Metodo per la definizione dei valori di default di una struttura
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetKeyDefaultValue() As CRM_Equipment_Chiave
        ' Both fields are empty strings, not Nothing, and this instance itself is left unchanged.
        Return New CRM_Equipment_Chiave With {.CliFor = "", .Matricola = ""}
    End Function

End Structure
