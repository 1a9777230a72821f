''' <summary>
''' Recipient and message data for sending a print by fax or e-mail.
''' </summary>
Public Structure GestForm_Print_Special
    Dim FaxNumber As String
    Dim EMailAddress As String
    Dim CliFor As String
    Dim Destination As String
    Dim Subject As String           ' Mittente/Destinatario/Oggetto della mail
    Dim Body As String              ' Corpo della mail o  messaggio della fax
End Structure
