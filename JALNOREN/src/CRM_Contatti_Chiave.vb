Imports ClsB_Base
Imports ClsB_BaseUC
Imports ClsB_BaseUC.Key
Imports ClsB_BaseUC_Gruppi
Imports System.Windows.Forms

''' <summary>
''' A contact is keyed by client and contact name. Data and Ora default to today's date at
''' midnight and the current time converted by ConvOS.
''' </summary>
Public Structure CRM_Contatti_Chiave
    Public CliFor As String
    Public NomeContatto As String
    Public Data As Date 'Serve solo per le liste
    Public Ora As String ' solo per le liste

    ''' <summary>
    ''' Restituisce i valori di default delle variabili del chiave
    ''' </summary>
    Public Function GetKeyDefaultValue() As CRM_Contatti_Chiave
        GetKeyDefaultValue.CliFor = ""
        GetKeyDefaultValue.NomeContatto = ""
        GetKeyDefaultValue.Data = Now.Date
        GetKeyDefaultValue.Ora = ConvOS(Now)
    End Function


End Structure
