''' <summary>
''' Holds a budget key of project, account, description and due date; GetKeyDefaultValue builds a
''' fresh key with empty strings and leaves the instance it is called on unchanged.
''' </summary>
Public Structure Budget_Chiave
    Dim Progetto As String
    Dim Conto As String
    Dim Descri As String
    Dim DataScad As Date

    Function GetKeyDefaultValue() As Budget_Chiave
        Dim res As Budget_Chiave
        res.Progetto = ""
        res.Conto = ""
        res.Descri = ""
        ' Now keeps the current time of day, not midnight.
        res.DataScad = Now

        Return res
    End Function
End Structure
