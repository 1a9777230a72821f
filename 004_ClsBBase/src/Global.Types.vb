''' <summary>
''' Enums, structures and interfaces of the Global module that the files use and nothing declared.
''' </summary>
Partial Public Module [Global]

    Public Enum GlobalLanguage
        Unknown = 0
        Automatic = Unknown
        Italian = 1
        English = 2
        Franch = 3
        German = 4
        Spanish = 5
        Portuguese = 6
        Greek = 7
    End Enum

    Public Const GBL_LAN_ITALIAN As GlobalLanguage = GlobalLanguage.Italian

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
        MF_Insert = Insert
        MF_Delete = Delete
        MF_Modify = Modify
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
        Public Sub SetDefault()
            RagSoc = "" : RagSoc2 = "" : Indi = "" : Indi2 = "" : CAP = 0 : Zip = "" : Com = "" : Prov = "" : Naz = ""
            Telefono = "" : Fax = "" : Cell = "" : EMail = "" : Web = ""
        End Sub
    End Class

    ''' <summary>
    ''' What the program passes to an add-in module.
    ''' </summary>
    Public Class Global_AddInModule_Marshall
    End Class

    ''' <summary>
    ''' An add-in module: the program asks it for its menu and starts its forms by name.
    ''' </summary>
    Public Interface iBF_AddInModule
        Function GetMenu_Wpf(ByVal Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command()
        Sub SetMenu(ByVal Menu As System.Windows.Forms.MenuItem, ByVal Treeview1 As System.Windows.Forms.TreeView, ByVal Mashall As Global_AddInModule_Marshall)
        Function SetSearch(ByVal FormName As String, ByVal ExternalWhere As String, ByVal Mashall As Global_AddInModule_Marshall) As String
        Function StartForm(ByVal FormName As String, ByVal Parameters As String, ByVal Mashall As Global_AddInModule_Marshall) As String
        Function DoSomething(ByVal ActionName As String, ByVal ActionObject As Object, ByVal Mashall As Global_AddInModule_Marshall) As String
    End Interface

    ''' <summary>
    ''' Appends a menu entry; entry 0 stays empty, the list starts at 1.
    ''' </summary>
    Public Sub Add_DRATAVIO_Command(ByRef Commands() As Global_AddInModule_Command, ByVal Description As String, ByVal Command As String, ByVal Level As Integer, Optional ByVal NotAllowed As Boolean = False)
        Dim N As Integer = 1
        If Not Commands Is Nothing Then N = UBound(Commands) + 1
        ReDim Preserve Commands(N)
        Commands(N).Description = Description
        Commands(N).Command = Command
        Commands(N).Level = Level
        Commands(N).NotAllowed = NotAllowed
    End Sub

    ''' <summary>
    ''' Marks NotAllowed the entries whose form the user may not enter.
    ''' </summary>
    Public Sub VerPermit_DRATAVIO_Command(ByRef Commands() As Global_AddInModule_Command)
        If Commands Is Nothing Then Exit Sub
        For i As Integer = 1 To UBound(Commands)
            If Conv(Commands(i).Command, VariantType.String, "") <> "" AndAlso Not Form.IsFormPermit(Commands(i).Command) Then Commands(i).NotAllowed = True
        Next
    End Sub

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

    ''' <summary>
    ''' Shows a progress text in a label (Content) or a text box / text block (Text); nothing when
    ''' there is no label.
    ''' </summary>
    Public Sub LabelEstr_SetText(ByVal Label As Object, ByVal Text As String, Optional ByVal NOT_USED As Boolean = False)
        If Label Is Nothing Then Exit Sub
        If TypeOf Label Is System.Windows.Controls.ContentControl Then
            Label.Content = Text
        Else
            Label.Text = Text
        End If
    End Sub

    ''' <summary>
    ''' The control drawn as a PNG image, scaled down so its longer side is at most MaxDimension
    ''' pixels (0 keeps its size).
    ''' </summary>
    Public Function ConvControlToByteArray(ByVal Control As FrameworkElement, Optional ByVal MaxDimension As Long = 0) As Byte()
        Dim Lato As Double = Math.Max(Math.Max(Control.ActualWidth, Control.ActualHeight), 1)
        Dim Scala As Double = 1
        If MaxDimension > 0 AndAlso Lato > MaxDimension Then Scala = MaxDimension / Lato
        Dim RTB As New RenderTargetBitmap(CInt(Math.Max(1, Control.ActualWidth * Scala)), CInt(Math.Max(1, Control.ActualHeight * Scala)), 96 * Scala, 96 * Scala, PixelFormats.Pbgra32)
        RTB.Render(Control)
        Dim Enc As New PngBitmapEncoder
        Enc.Frames.Add(BitmapFrame.Create(RTB))
        Using MS As New System.IO.MemoryStream
            Enc.Save(MS)
            Return MS.ToArray
        End Using
    End Function

End Module
