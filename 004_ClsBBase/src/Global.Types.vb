''' <summary>
''' Enums, structures and interfaces of the Global module that the files use and nothing declared.
''' </summary>
Partial Public Module [Global]

    Public Enum GlobalLanguage
        Unknown = 0
        Italian = 1
        English = 2
        Franch = 3
        German = 4
        Spanish = 5
        Portuguese = 6
        Greek = 7
    End Enum

    ''' <summary>
    ''' Input copies a variable into its control, Output copies the control back into the variable.
    ''' </summary>
    Public Enum GlobalIOMode
        Input = 1
        Output = 2
    End Enum

    Public Enum GlobalFileType
        None = 0
        Text
        Image
        Exe
        Mdb
        Zip
        XML
        PDF
        HTML
        Doc
        CSV
        Excel
        Gif
        XLSX_or_CSV
        XML_or_P7M
        Folder
    End Enum

    Public Enum GlobalManagementFunction
        Insert = 1
        Delete = 2
        Modify = 3
    End Enum

    Public Enum WEB_CRLF
        Unknown = 0
        WIN_CRLF = 1
        HTML_BR = 2
        HTML_Encode = 3
    End Enum

    ''' <summary>
    ''' One named parameter of a stored procedure; an empty ParName is skipped.
    ''' </summary>
    Public Structure StoredProcedureParameters
        Dim ParName As String
        Dim ParValue As Object
    End Structure

    ''' <summary>
    ''' One row of the Wpf_InputBoxMulti dialog: the label shown and the value typed.
    ''' </summary>
    Public Structure InputBoxMulti
        Dim Description As String
        Dim Value As String
        Public Sub Setdefault()
            Description = ""
            Value = ""
        End Sub
    End Structure

    ''' <summary>
    ''' One menu entry of an add-in module: Level is its depth in the menu tree.
    ''' </summary>
    Public Structure Global_AddInModule_Command
        Dim Command As String
        Dim Description As String
        Dim Level As Integer
        Dim NotAllowed As Boolean
    End Structure

    ''' <summary>
    ''' One event written by Calendar_WriteFileICS.
    ''' </summary>
    Public Structure Calendar_WriteEvent
        Dim TitoloEvento As String
        Dim DescrizioneEvento As String
        Dim LuogoEvento As String
        Dim DateStart As Date
        Dim DateEnd As Date
        Dim GiornataIntera As Boolean
        Dim DurataEventoInMinuti As Integer
        Dim DurataEventoInGiorni As Integer
    End Structure

    Public Class Global_DatiAnag
        Inherits ServiceReference1.Global_DatiAnag
    End Class

    ''' <summary>
    ''' What DBReader (a query) and XMLXPathReader (an XML file) have in common.
    ''' </summary>
    Public Interface iBF_DataReader
        Sub Open(Optional ByVal FileName As String = "", Optional ByVal NOT_USED As Object = Nothing, Optional ByVal QueryString As String = "", Optional ByVal QueryString_Contain_Child As Boolean = False, Optional ByVal NOT_USED2 As StoredProcedureParameters() = Nothing)
        Function Read() As Boolean
        Function FieldValue(ByVal FieldName As Object) As Object
        Function GetFieldValue(ByVal FieldName As Object) As Object
        Sub Close()
    End Interface

End Module
