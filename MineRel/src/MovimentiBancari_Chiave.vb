''' <summary>
''' Key of a bank movement by account, accounting date, amount, sign and description;
''' GetKeyDefaultValue returns a new key filled with defaults and leaves this one unchanged.
''' </summary>
Public Structure MovimentiBancari_Chiave
    Dim Conto As String
    Dim DataCont As Date
    Dim Importo As Double
    Dim Segno As String
    Dim Descri As String
    Public Function GetKeyDefaultValue() As MovimentiBancari_Chiave
        Dim CLSMovimentiBancari_Chiave As New MovimentiBancari_Chiave
        CLSMovimentiBancari_Chiave.Conto = "1501001"
        ' Now.Date drops the time of day, so the default date is today at midnight.
        CLSMovimentiBancari_Chiave.DataCont = Now.Date
        CLSMovimentiBancari_Chiave.Importo = 0
        CLSMovimentiBancari_Chiave.Segno = "C"
        CLSMovimentiBancari_Chiave.Descri = ""
        Return CLSMovimentiBancari_Chiave
    End Function
End Structure
