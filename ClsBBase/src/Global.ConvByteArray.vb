Imports System.Data
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.Security.Cryptography
Imports System.Web
Imports ClsB_Base.ClsSecurity

Partial Public Module [Global]


#Region "OBJ"

    ''' <summary>
    ''' Bind Textbox
    ''' </summary>
    ''' <param name="Control">Controllo oggetto</param>
    ''' <param name="MaxLength">(Opzionale) Numero max caratteri</param>
    ''' <param name="Param">(Opzionale) Parametro passato</param>
    Private Sub BindControl_TextBox_CopyControlToVar(ByRef Variable As Object, ByRef Control As TextBox, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "")
        ' Any conversion error is swallowed, so Variable keeps its previous value.
        Try

            'VARIABILE
            Dim strTypeVariable As String
            ' A Nothing Variable throws here, so its runtime type must already be set before
            ' binding.
            strTypeVariable = Variable.GetType.ToString

            'Conversione
            Variable = ConvertStringToObject(Control.Text, strTypeVariable)

            'MAXLENGTH
            If MaxLength > 0 Then
                ' After truncation Variable is a String, so with MaxLength set the alignment below
                ' leaves the control unchanged.
                Variable = VB.Left(CStr(Variable), MaxLength)
            End If

            'Adatto il Controllo sulla base del tipo di variabile
            Select Case Variable.GetType.ToString


                Case CONVSQL_INTEGER, CONVSQL_LONG, CONVSQL_INT16, CONVSQL_INT32, CONVSQL_INT64
                    Control.TextAlign = HorizontalAlignment.Right

                Case CONVSQL_DOUBLE, CONVSQL_SINGLE
                    Control.TextAlign = HorizontalAlignment.Right

            End Select


        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Bind CheckBox
    ''' </summary>
    ''' <param name="Control">Controllo oggetto</param>
    ''' <param name="MaxLength">(Opzionale) Numero max caratteri</param>
    ''' <param name="Param">(Opzionale) Parametro passato</param>
    Public Sub BindControl_CheckBox(ByVal Verso As GlobalIOMode, ByRef Variable As Boolean, ByRef Control As CheckBox, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "")
        ' Input copies the variable into the control; any other mode copies the control back into
        ' the variable.
        If Verso = GlobalIOMode.Input Then
            BindControl_CheckBox_CopyVarToControl(Variable, Control, MaxLength, Param)
        Else
            BindControl_CheckBox_CopyControlToVar(Variable, Control, MaxLength, Param)
        End If
    End Sub
    ''' <summary>
    ''' Bind CheckBox
    ''' </summary>
    ''' <param name="Control">Controllo oggetto</param>
    ''' <param name="MaxLength">(Opzionale) Numero max caratteri</param>
    ''' <param name="Param">(Opzionale) Parametro passato</param>
    Private Sub BindControl_CheckBox_CopyVarToControl(ByRef Variable As Boolean, ByRef Control As CheckBox, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "")

        Control.Checked = CBool(Conv(Variable, VariantType.Boolean, ""))

    End Sub
    ''' <summary>
    ''' Bind CheckBox
    ''' </summary>
    ''' <param name="Control">Controllo oggetto</param>
    ''' <param name="MaxLength">(Opzionale) Numero max caratteri</param>
    ''' <param name="Param">(Opzionale) Parametro passato</param>
    Private Sub BindControl_CheckBox_CopyControlToVar(ByRef Variable As Boolean, ByRef Control As CheckBox, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "")

        Variable = CBool(Conv(Control.Checked, VariantType.Boolean, ""))

    End Sub
    ''' <summary>
    ''' Bind DateTimePicker
    ''' </summary>
    ''' <param name="Control">Controllo oggetto</param>
    ''' <param name="MaxLength">(Opzionale) Numero max caratteri</param>
    ''' <param name="Param">(Opzionale) Parametro passato</param>
    Public Sub BindControl_DateTimePicker(ByVal Verso As GlobalIOMode, ByRef Variable As Date, ByRef Control As System.Windows.Forms.DateTimePicker, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "")
        If Verso = GlobalIOMode.Input Then
            BindControl_DateTimePicker_CopyVarToControl(Variable, Control, MaxLength, Param)
        Else
            BindControl_DateTimePicker_CopyControlToVar(Variable, Control, MaxLength, Param)
        End If
    End Sub
    ''' <summary>
    ''' Bind DateTimePicker
    ''' </summary>
    ''' <param name="Control">Controllo oggetto</param>
    ''' <param name="MaxLength">(Opzionale) Numero max caratteri</param>
    ''' <param name="Param">(Opzionale) Parametro passato</param>
    Private Sub BindControl_DateTimePicker_CopyVarToControl(ByRef Variable As Date, ByRef Control As System.Windows.Forms.DateTimePicker, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "")

        ' Variable must lie between Control.MinDate and MaxDate; an unset Date throws here and is
        ' not caught.
        Control.Value = CDate(Conv(Variable, VariantType.Date, ""))

    End Sub
    ''' <summary>
    ''' Bind DateTimePicker
    ''' </summary>
    ''' <param name="Control">Controllo oggetto</param>
    ''' <param name="MaxLength">(Opzionale) Numero max caratteri</param>
    ''' <param name="Param">(Opzionale) Parametro passato</param>
    Private Sub BindControl_DateTimePicker_CopyControlToVar(ByRef Variable As Date, ByRef Control As System.Windows.Forms.DateTimePicker, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "")
        'SE E' TIME
        If Control.Format = System.Windows.Forms.DateTimePickerFormat.Time Then
            'CONVERTO
            Variable = Control.Value
        Else
            'CONVERTO
            Variable = ConvDD_SoloData(Control.Value)
        End If
    End Sub
    ''' <summary>
    ''' Bind ComboBox
    ''' </summary>
    ''' <param name="Control">Controllo oggetto</param>
    ''' <param name="MaxLength">(Opzionale) Numero max caratteri</param>
    ''' <param name="Param">(Opzionale) Parametro passato</param>
    Public Sub BindControl_ComboBox(ByVal Verso As GlobalIOMode, ByRef Variable As String, ByRef Control As ComboBox, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "")
        If Verso = GlobalIOMode.Input Then
            BindControl_ComboBox_CopyVarToControl(Variable, Control, MaxLength, Param)
        Else
            BindControl_ComboBox_CopyControlToVar(Variable, Control, MaxLength, Param)
        End If
    End Sub
    ''' <summary>
    ''' Bind ComboBox
    ''' </summary>
    ''' <param name="Control">Controllo oggetto</param>
    ''' <param name="MaxLength">(Opzionale) Numero max caratteri</param>
    ''' <param name="Param">(Opzionale) Parametro passato</param>
    Private Sub BindControl_ComboBox_CopyVarToControl(ByRef Variable As String, ByRef Control As ComboBox, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "")

        'MAXLENGTH
        If MaxLength > 0 Then
            Control.MaxLength = MaxLength
        End If

        Control.Text = Conv(Variable, VariantType.String, "")

    End Sub
    ''' <summary>
    ''' Bind ComboBox
    ''' </summary>
    ''' <param name="Control">Controllo oggetto</param>
    ''' <param name="MaxLength">(Opzionale) Numero max caratteri</param>
    ''' <param name="Param">(Opzionale) Parametro passato</param>
    Private Sub BindControl_ComboBox_CopyControlToVar(ByRef Variable As String, ByRef Control As ComboBox, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "")

        'VARIABILE

        'Conversione
        Variable = Conv(Control.Text, VariantType.String, "")

        'MAXLENGTH
        If MaxLength > 0 Then
            ' The stored text is cut to MaxLength characters even if the control holds more.
            Variable = VB.Left(Variable, MaxLength)
        End If



    End Sub

#End Region

#Region "Utility Registry"

    Public Function Registry_Read(ByVal RegType As Microsoft.Win32.RegistryKey, ByVal SubKey As String, ByVal OptionName As String, Optional ByVal DefualtValue As Object = Nothing) As Object
        Dim RegValue As Object
        RegValue = Nothing
        Try
            Dim reg As Microsoft.Win32.RegistryKey
            If IsNothing(RegType) = True Then
                reg = Microsoft.Win32.Registry.CurrentUser
            Else
                reg = RegType
            End If
            ' CreateSubKey opens the key or creates it if missing, so even a read needs write
            ' access and leaves the subkey behind. reg now refers to the subkey, so the Close
            ' below never closes a base key passed in.
            reg = reg.CreateSubKey(SubKey)

            'Ritorno Valore
            RegValue = reg.GetValue(OptionName)

            'Chiudo Canale
            reg.Close()
        Catch ex1 As Exception
            'Se è local machine valuto anche Software 64Bit
            Try
                ' The fallback runs only when LocalMachine itself was passed; with Nothing or
                ' another key a failure just returns the default.
                If RegType Is Microsoft.Win32.Registry.LocalMachine Then
                    Dim RegSoftware64bis As Microsoft.Win32.RegistryKey
                    ' An empty machine name opens the local machine's hive; the subkey is opened
                    ' read-only.
                    Using RegBase As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, "")
                        RegSoftware64bis = RegBase.OpenSubKey(SubKey)
                        Using RegSoftware64bis

                            ' DirectCast throws for a non-string value, leaving RegValue Nothing so the
                            ' default is returned.
                            RegValue = DirectCast(RegSoftware64bis.GetValue(OptionName, ""), String)
                        End Using
                    End Using

                End If
            Catch ex2 As Exception

            End Try
        End Try

        'VALORE
        If RegValue = Nothing Then RegValue = DefualtValue

        ' A missing value, for which GetValue returns Nothing, also yields DefualtValue.
        Return RegValue

    End Function
    Public Function Registry_Write(ByVal RegType As Microsoft.Win32.RegistryKey, ByVal SubKey As String, ByVal OptionName As String, ByVal Value As Object) As Boolean
        Registry_Write = False
        Dim strerr As String
        Try
            Dim reg As Microsoft.Win32.RegistryKey

            If IsNothing(RegType) = True Then
                reg = Microsoft.Win32.Registry.CurrentUser
            Else
                reg = RegType
            End If

            reg = reg.CreateSubKey(SubKey)
            ' SetValue picks the registry kind from the runtime type of Value, e.g. a String is
            ' stored as REG_SZ and an Integer as REG_DWORD.
            reg.SetValue(OptionName, Value)
            reg.Close()
            ' Reached only when every step succeeded; any exception leaves the result False.
            Registry_Write = True
        Catch ex As Exception
            strerr = ""
        End Try

    End Function
    Public Function Registry_Delete(ByVal RegType As Microsoft.Win32.RegistryKey, ByVal SubKey As String, ByVal OptionName As String) As Boolean
        Registry_Delete = False
        Try
            Dim reg As Microsoft.Win32.RegistryKey
            If IsNothing(RegType) = True Then
                reg = Microsoft.Win32.Registry.CurrentUser
            Else
                reg = RegType
            End If
            reg = reg.CreateSubKey(SubKey)
            ' DeleteValue throws when the value does not exist, so deleting a missing value
            ' returns False.
            reg.DeleteValue(OptionName)
            reg.Close()
            Registry_Delete = True
        Catch ex As Exception

        End Try

    End Function
    Public Function Registry_ListValueNames(ByVal RegType As Microsoft.Win32.RegistryKey, ByVal SubKey As String) As Object
        Dim RegValue As Object
        RegValue = Nothing
        Try
            Dim reg As Microsoft.Win32.RegistryKey
            If IsNothing(RegType) = True Then
                reg = Microsoft.Win32.Registry.CurrentUser
            Else
                reg = RegType
            End If
            reg = reg.CreateSubKey(SubKey)
            Dim MyArray As String()
            MyArray = reg.GetValueNames
            ' A String array on success; Nothing if the key could not be opened or read.
            RegValue = MyArray
            reg.Close()
        Catch ex As Exception

        End Try

        Return RegValue
    End Function

#End Region

#Region "Http Utility"

    ''' <summary>
    ''' Restituisce un Url Assoluto da un Url Relativo
    ''' </summary>
    Public Function Http_GetAbsoluteUrlFromRelativeURL(ByVal sRelURL As String) As String


        'Costruisco indirizzo
        Dim sServer As String

        ' The scheme follows the current request, so this works only while HttpContext.Current is
        ' set.
        sServer = "http"

        'Se connessione sicura
        If HttpContext.Current.Request.IsSecureConnection = True Then
            sServer &= "s"
        End If

        sServer &= "://"

        'Aggiungo Host
        sServer &= HttpContext.Current.Request.Url.Host

        'Estraggo Carattere1 e lo controllo
        If VB.Mid(sRelURL, 1, 1) = "~" Then
            sRelURL = VB.Mid(sRelURL, 2)
        End If

        'Aggiungo Path
        sServer &= sRelURL

        'FIX Dev su Web Dev c'è una porta associata al Link
        If VB.InStr(sServer, "http://localhost") > 0 Then
            sServer = sServer.Replace("http://localhost", "http://localhost:54978")
        End If

        Return sServer
    End Function
    ''' <summary>
    ''' Legge pagina
    ''' </summary>
    ''' <param name="URI">costruisce una webrequest passando dei parametri</param>
    Public Function Http_GetURI(ByVal URI As String) As String
        Dim webReq As WebRequest = WebRequest.Create(URI)
        Using webRes As WebResponse = webReq.GetResponse()
            Using strRes As StreamReader = New StreamReader(webRes.GetResponseStream)
                ' HTTP error statuses raise WebException from GetResponse instead of returning text; the
                ' body is trimmed of surrounding whitespace.
                Return strRes.ReadToEnd.Trim
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Carica una pagina internet passando alcuni parametri
    ''' </summary>
    Public Function Http_PostURI(ByVal URI As String, ByVal Parameters As String) As String
        Dim webReq As WebRequest = WebRequest.Create(URI)
        webReq.ContentType = "application/x-www-form-urlencoded"
        webReq.Method = "POST"
        'encode the parameters as form data:
        Dim formData() As Byte = System.Text.Encoding.ASCII.GetBytes(Parameters)
        ' ContentLength must match the bytes written below, or the request fails.
        webReq.ContentLength = formData.Length

        'write the form values into the request message:
        Dim reqStream As Stream = webReq.GetRequestStream()
        reqStream.Write(formData, 0, formData.Length)
        ' The request stream must be closed before GetResponse sends the request.
        reqStream.Close()

        Using webRes As WebResponse = webReq.GetResponse()
            If webRes Is Nothing Then
                Return Nothing
            End If

            Using strRes As StreamReader = New StreamReader(webRes.GetResponseStream)
                Return strRes.ReadToEnd.Trim
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Carica una pagina internet passando alcuni parametri
    ''' </summary>
    Public Function Http_GetURI_PHP(ByVal URI As String, ByVal Parameters As String) As String
        ' Runs before the request is created so the relaxed parsing already applies to this
        ' response.
        SetAllowUnsafeHeaderParsing20()
        Dim webReq As WebRequest = WebRequest.Create(URI)
        webReq.ContentType = "application/x-www-form-urlencoded"
        webReq.Method = "POST"
        'encode the parameters as form data:
        Dim formData() As Byte = System.Text.Encoding.ASCII.GetBytes(Parameters)
        ' Same encoding and length rules as in Http_PostURI.
        webReq.ContentLength = formData.Length

        'write the form values into the request message:
        Dim reqStream As Stream = webReq.GetRequestStream()
        reqStream.Write(formData, 0, formData.Length)
        reqStream.Close()

        Using webRes As WebResponse = webReq.GetResponse()
            If webRes Is Nothing Then
                Return Nothing
            End If

            Using strRes As StreamReader = New StreamReader(webRes.GetResponseStream)
                Return strRes.ReadToEnd.Trim
            End Using
        End Using
    End Function

    ''' <summary>
    ''' There is no Try here: if the internal type or field cannot be found, the exception reaches
    ''' the caller of Http_GetURI_PHP before any request is created.
    ''' </summary>
    Private Sub SetAllowUnsafeHeaderParsing20()
        'Get the assembly that contains the internal class
        Dim aSettingsSection As New System.Net.Configuration.SettingsSection
        Dim aNetAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(aSettingsSection.GetType)

        'Use the assembly in order to get the internal type for the internal class
        Dim aSettingsType As Type = aNetAssembly.GetType("System.Net.Configuration.SettingsSectionInternal")

        'Use the internal static property to get an instance of the internal settings class.
        'If the static instance isn't created allready the property will create it for us.
        Dim aArgs As Object = New Object() {}
        ' Reading the non-public static Section property creates the settings instance if it does
        ' not exist yet, so the field below always has an instance to set.
        Dim anInstance As Object = aSettingsType.InvokeMember("Section", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.GetProperty, Nothing, Nothing, aArgs)

        'Locate the private bool field that tells the framework if unsafe header parsing is allowed:
        Dim aUseUnsafeHeaderParsing As System.Reflection.FieldInfo = aSettingsType.GetField("useUnsafeHeaderParsing", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)

        ' This flag lives on a shared internal settings instance, so lenient header parsing stays
        ' on for every later request in the process, not just for this call.
        aUseUnsafeHeaderParsing.SetValue(anInstance, True)
    End Sub


#End Region

#Region "Conversioni"

#Region "BYTE"

    ''' <summary>
    ''' Rende array di byte partendo da un file
    ''' </summary>
    ''' <param name="NomeFile">Nome del file</param>
    Public Function ConvFileToByteArray(ByVal NomeFile As String) As Byte()
        Dim FSFile As System.IO.FileStream
        FSFile = IO.IOGetStream(NomeFile, IOMode.Input, False)
        Using FSFile
            Return ConvStreamToByteArray(FSFile)
        End Using
    End Function
    Public Function ConvMemoryStreamToByteArray(ByVal FS As MemoryStream) As Byte()
        Return FS.ToArray
    End Function
    Public Function ConvStreamToByteArray(ByVal FS As Stream) As Byte()
        Try
            If FS Is Nothing Then
                Return Nothing
            End If

            Dim Length As Long = FS.Length
            ' An empty stream gives Bytes(0 To -1), an empty array, not Nothing.
            Dim Bytes(0 To Length - 1) As Byte
            ' Reading starts at the stream's current Position, so the stream is expected to be at
            ' its start.
            FS.Read(Bytes, 0, Length)
            Return Bytes

        Catch ex As Exception
            ' Any failure, such as a stream that cannot report its Length, returns Nothing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rende array di byte partendo da un ArrayList
    ''' Serve per il passaggio al foglio elettronico
    ''' </summary>
    ''' <param name="AL">ArrayList</param>
    Public Function ConvStringToByteArray(ByVal AL As System.Collections.ArrayList) As Byte()
        Dim bytes() As Byte
        Try

            Dim str As String
            str = ConvArrayList2String(AL)
            ' Resolves to the String overload below, so the list text is UTF-8 encoded.
            bytes = ConvStringToByteArray(str)
        Catch ex As Exception
            Return Nothing
        End Try

        Return bytes
    End Function
    Public Function ConvStringToByteArray(ByVal str As String) As Byte()
        Dim bytes() As Byte
        Try
            Dim ByteConverter As System.Text.UTF8Encoding
            ByteConverter = New System.Text.UTF8Encoding
            ' GetBytes writes no byte-order mark; a Nothing string throws and yields Nothing.
            bytes = ByteConverter.GetBytes(str)
        Catch ex As Exception
            Return Nothing
        End Try

        Return bytes
    End Function
    ''' <summary>
    ''' Crea array di byte passando una stringa
    ''' </summary>
    Public Function ConvStringToByteArray_UTF8Encoding(ByVal str As String) As Byte()
        Dim bytes() As Byte
        Try
            ' Encoding.Default is the system ANSI code page on .NET Framework, so characters
            ' outside it are lost and the bytes differ from the UTF-8 of ConvStringToByteArray;
            ' decode with the matching Default-based reader on a machine with the same code page.
            bytes = System.Text.Encoding.Default.GetBytes(str)
        Catch ex As Exception
            Return Nothing
        End Try
        Return bytes
    End Function
    ''' <summary>
    ''' Crea Stringa passando array di byte
    ''' </summary>
    Public Function ConvByteArrayToString_UTF8Encoding(ByVal btText() As Byte) As String
        Dim str As String
        str = ""
        Try
            ' A Nothing array throws inside the Try, so the result is "".
            str = System.Text.Encoding.Default.GetString(btText)
        Catch ex As Exception
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Bytes as hexadecimal text, two digits each ({1, 171} gives "01AB"); ConvStringToByteArray_Hex reads it back.
    ''' </summary>
    Public Function ConvByteArrayToString_Hex(ByVal btText() As Byte) As String
        If btText Is Nothing Then Return ""
        Return BitConverter.ToString(btText).Replace("-", "")
    End Function
    Public Function ConvStringToByteArray_Hex(ByVal str As String) As Byte()
        Dim bytes(Len(str) \ 2 - 1) As Byte
        For I As Integer = 0 To bytes.Length - 1
            bytes(I) = Convert.ToByte(str.Substring(I * 2, 2), 16)
        Next
        Return bytes
    End Function

    ''' <summary>
    ''' The content of a file as Base64 text (as for attachments inside XML).
    ''' </summary>
    Public Function ConvertFileToBase64(ByVal FileName As String) As String
        Return Convert.ToBase64String(System.IO.File.ReadAllBytes(FileName))
    End Function

    Public Function ConvStringToByteArray_Encoding(ByVal str As String) As Byte()
        Dim bytes() As Byte
        Try
            bytes = System.Text.Encoding.Default.GetBytes(str)
        Catch ex As Exception
            Return Nothing
        End Try

        Return bytes
    End Function
    Public Function ConvByteArrayToString_Encoding(ByVal btText() As Byte) As String
        Dim str As String
        str = ""
        Try

            str = System.Text.Encoding.Default.GetString(btText)

        Catch ex As Exception

        End Try
        Return str
    End Function

#End Region


#Region "Array of String"
    Public Function ConvStringArrayToString(ByVal ALL As String()) As String

        Dim sw As String
        sw = ""

        Dim drw As String
        drw = ""

        For Each drw In ALL
            ' Every element, including the last, is followed by CRLF: {"a","b"} gives "a", CRLF,
            ' "b", CRLF. An empty array gives ""; a Nothing array throws, as there is no Try here.
            sw = sw & drw & "" & vbCr & vbLf & ""
        Next
        Return sw
    End Function
#End Region


#Region "Date"

    ''' <summary>
    ''' Driver di conversione 
    ''' </summary>
    ''' <param name="DSD">Data e Ora in formato DataSet in Stringa</param>
    ''' <returns>DateTime</returns>
    Public Function ConvDataSetDateToDate(ByVal DSD As String) As DateTime
        ' Now is kept only if the date step throws; a failure in the hour or minute step keeps the
        ' date already parsed.
        ConvDataSetDateToDate = Now
        Try
            ' Fixed positions: characters 1-10 are the date, 12-13 the hour, 15-16 the minutes;
            ' seconds and anything after are ignored.
            ConvDataSetDateToDate = CDate(Conv(VB.Mid(DSD, 1, 10), VariantType.Date, ""))
            ConvDataSetDateToDate = ConvDataSetDateToDate.AddHours(CDbl(Conv(VB.Mid(DSD, 12, 2), VariantType.Integer, "")))
            ConvDataSetDateToDate = ConvDataSetDateToDate.AddMinutes(CDbl(Conv(VB.Mid(DSD, 15, 2), VariantType.Integer, "")))
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "DataSet"

    ''' <summary>
    ''' Converte un Dataset in una stringa
    ''' </summary>
    ''' <param name="TableName">In caso di serie storica con tanti dataTable (Nome della table, serve per i testi specifici)</param>
    Public Function ConvDataSetToString(ByVal Ds As DataSet, Optional ByVal cDescription As Collection = Nothing, Optional ByVal TableName As String = "") As String

        Dim strStringaDS As String
        strStringaDS = ""


        'INTEST
        Dim ii As Integer
        Dim cc As DataColumn

        Dim sw As System.Text.StringBuilder

        Try

            ' The first table is written unless TableName selects another.
            ii = 0

            If TableName <> "" Then
                ii = If(Ds.Tables.Contains(TableName), Ds.Tables.IndexOf(TableName), CInt(Conv(TableName, VariantType.Integer, "")))

            End If


            'INTEST
            For Each cc In Ds.Tables(ii).Columns

                'DESCRIZIONE
                If (cDescription Is Nothing = True) Then
                    ' Each header entry is caption, name and type, each followed by a comma, then
                    ' a tab: an Int32 column "Qty" without descriptions gives
                    ' "Qty,Qty,System.Int32," and a tab.
                    strStringaDS = strStringaDS + Conv(cc.Caption, VariantType.String, "") + ","
                Else
                    Try
                        ' A Collection lookup with a missing key throws, so columns without a
                        ' description fall back to the caption.
                        strStringaDS = strStringaDS + Conv(cDescription(cc.Caption), VariantType.String, "") + ","
                    Catch ex As Exception
                        strStringaDS = strStringaDS + Conv(cc.Caption, VariantType.String, "") + ","
                    End Try
                End If

                'NOME
                strStringaDS = strStringaDS + Conv(cc.ColumnName, VariantType.String, "") + ","
                ' The full type name is read back with Type.GetType in ConvStringToDataSet, which
                ' resolves core types such as System.Int32 or System.String but returns Nothing
                ' for types of other assemblies given only by full name.
                strStringaDS = strStringaDS + Conv(cc.DataType.FullName, VariantType.String, "") + ","
                strStringaDS = strStringaDS & vbTab
            Next
            strStringaDS = strStringaDS & vbCrLf

            'CARICO LE VARIE RIGHE
            '****************************************
            Dim str_Riga As String
            sw = New System.Text.StringBuilder
            Dim dr As DataRow
            For Each dr In Ds.Tables(ii).Rows

                'CICLO SU COLONNA
                For Each cc In Ds.Tables(ii).Columns

                    str_Riga = Conv(dr(cc.ColumnName), VariantType.String, "")
                    ' CRLF is replaced before lone CR and LF so one Windows line break becomes one
                    ' "<br>" and not two.
                    str_Riga = str_Riga.Replace(vbCrLf, "<br>")
                    str_Riga = str_Riga.Replace(vbCr, "<br>")
                    str_Riga = str_Riga.Replace(vbLf, "<br>")
                    ' Tab is the field separator of the output, so tabs inside values are escaped.
                    str_Riga = str_Riga.Replace(vbTab, "<vbtab>")

                    sw.Append(Conv(str_Riga, VariantType.String, "") + vbTab)
                Next
                sw.Append(vbCrLf)

            Next
            strStringaDS = strStringaDS & sw.ToString

        Catch ex As Exception

        End Try

        Return strStringaDS

    End Function
    ''' <summary>
    ''' Converte una stringa in un dataset
    ''' </summary>
    Public Function ConvStringToDataSet(ByVal DSS As String) As DataSet

        Dim DS As DataSet
        DS = New DataSet

        Dim strStringaDS As String
        strStringaDS = Conv(RigaCampoMemo(DSS, 1), VariantType.String, "")

        Dim DT As DataTable
        Dim TipoCampo() As VariantType
        Dim iR As Integer
        Dim ii As Integer
        Dim DC As DataColumn
        Dim numCOLONNE As Integer
        Dim strTemp As String

        'DEFINIZIONE DELLA TABELLA
        If strStringaDS <> "" Then

            Try

                DT = New DataTable
                ReDim TipoCampo(0)

                'LEGGO LE COLONNE
                ii = 0
                Do
                    ii = ii + 1

                    'Estraggo la colonna
                    strTemp = CampoMemoRigaColonna(strStringaDS, 1, ii, vbTab)

                    'NO Record, Esco
                    If Conv(strTemp, VariantType.String, "") = "" Then
                        ' The header ends with a tab, so the first empty entry marks the end and
                        ' ii is then the column count.
                        ii = ii - 1

                        Exit Do
                    End If

                    'Memo Delle Colonne
                    DC = New DataColumn(CampoMemoRigaColonna(strTemp, 1, 2, ","))
                    DC.Caption = CampoMemoRigaColonna(strTemp, 1, 1, ",")
                    DC.DataType = Type.GetType(CampoMemoRigaColonna(strTemp, 1, 3, ","))
                    DT.Columns.Add(DC)

                    'Memo il Tipo Di Dato
                    ReDim Preserve TipoCampo(ii)
                    TipoCampo(ii) = ConvDataTypeSQLToVarType(CampoMemoRigaColonna(strTemp, 1, 3, ","))

                Loop
                numCOLONNE = ii

                'LEGGO LE RIGHE
                Try

                    Dim AL As ArrayList
                    AL = ConvStringToArrayList(DSS)
                    iR = 0
                    Dim strRiga As String


                    For Each strTemp In AL

                        'Aggiungo
                        iR = iR + 1

                        If iR > 1 And strTemp <> "" Then
                            Try
                                Dim DR As DataRow
                                strRiga = CStr(strTemp)
                                DR = DT.NewRow
                                For ii = 1 To numCOLONNE
                                    Dim MyData As Object
                                    Dim strVariable As String

                                    Try
                                        strVariable = CampoMemoRigaColonna(strRiga, 1, ii, vbTab)
                                        MyData = Conv(strVariable, TipoCampo(ii), "")

                                        If MyData.GetType Is GetType(String) Then
                                            MyData = ConvSWebToString(CStr(MyData))
                                        End If
                                        ' DataRow indexes are 0-based while ii starts at 1.
                                        DR(ii - 1) = MyData

                                    Catch ex As Exception
                                        Dim strTest As String
                                        strTest = (CStr(iR) & CStr(ii))

                                        strTest = ""
                                    End Try
                                Next
                                DT.Rows.Add(DR)

                            Catch ex As Exception
                                Dim strTest As String
                                strTest = (CStr(iR) & CStr(ii))
                                strTest = ""
                            End Try

                        End If

                    Next

                    DS.Tables.Add(DT)


                Catch ex As Exception

                End Try

                DS.Tables.Add(DT)

            Catch ex As Exception

            End Try


        End If

        ' An empty header gives a DataSet with no tables; a failure while building the columns
        ' also leaves DS without any table.
        Return DS

    End Function

#End Region


#Region "Collection"
    ''' <summary>
    ''' Da quel che ho capito solo particolari liste
    ''' </summary>
    Public Function ConvCollectionToString(ByVal collIn As Collection, Optional ByVal SepCol As String = "</b>") As String

        Dim strStringaColl As String
        strStringaColl = ""

        Try

            Dim FirstTime As Boolean
            FirstTime = True

            Dim o As Object
            For Each o In collIn
                Dim itemType As Type = o.GetType()
                ' GetFields returns public fields only; properties are not written.
                Dim itemFields() As System.Reflection.FieldInfo = itemType.GetFields()

                'INTEST
                If FirstTime = True Then
                    Dim i As Integer

                    ' Header names come from the first item only; later items write their own
                    ' fields, so an item of another type misaligns the columns.
                    For i = 0 To itemFields.Length - 1
                        strStringaColl = strStringaColl + Conv(itemFields(i).Name, VariantType.String, "") + SepCol
                    Next

                    'andatore a capo
                    strStringaColl = strStringaColl & "<br>"
                    FirstTime = False
                End If

                'CARICO LE CAMPI
                Dim i2 As Integer
                Dim strValue As String

                For i2 = 0 To itemFields.Length - 1

                    'campo
                    strValue = CStr(Conv(itemFields(i2).GetValue(o), VariantType.String, ""))

                    'GESTIONE confini dentro il campo
                    strValue = SOSTSTRINGA(strValue, SepCol, "", True)


                    strStringaColl = strStringaColl + Conv(strValue, VariantType.Empty, "") + SepCol
                Next
                'andatore a capo
                strStringaColl = strStringaColl & "<br>"
            Next

        Catch ex As Exception

        End Try

        ' A Nothing item throws at GetType and the text built so far is returned.
        Return strStringaColl
    End Function

#End Region

#End Region

End Module
