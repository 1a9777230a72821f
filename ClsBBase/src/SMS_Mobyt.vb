' Sends one SMS through an HTTP gateway: the caller fills in the sender, recipient, text,
' credentials and gateway URLs, then calls Send. Send returns either a local "KO ..." message or
' the trimmed body of the gateway's reply. Send checks the required values and builds a
' form-encoded body through AppendParameter. It signs that body with an MD5 ticket from Md5Hash
' and posts it with HttpPost, to URLtest when isTest is set and to URLgw otherwise. The
' constructor fills the message fields, operation and quality with defaults, so the caller must
' still set the credentials, the parties, the text and the URLs.
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Imports System.Net

Public Class Sms_Mobyt
    Private _mittente As String
    Private _destinatario As String
    Private _testoSMS As String
    Private _userid As String
    Private _password As String
    Private _URLgw As String
    Private _URLtest As String
    Public operation As String '-- Type of message. Possible values are: TEXT, FLASH, VCARD, UCS2, WAPPUSH
    Public quality As String '-- Delivery option for the message posting. Allowed values are: n = Standard SMS delivery / l = Low Cost SMS Delivery / a = Advanced SMS Delivery
    ''' <summary>
    ''' Picks URLtest instead of URLgw in Send, and only when it is True does Send require URLtest
    ''' to be filled.
    ''' </summary>
    Private _isTest As Boolean
    ''' <summary>
    ''' This setter and the other string setters below turn Nothing into an empty string, so any
    ''' value assigned through them can be trimmed in Send without first testing for Nothing.
    ''' </summary>
    Public Property userid() As String
        Get
            Return _userid
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _userid = ""
            Else
                _userid = value
            End If
        End Set
    End Property
    Public Property password() As String
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _password = ""
            Else
                _password = value
            End If
        End Set
    End Property
    Public Property mittente() As String
        Get
            Return _mittente
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _mittente = ""
            Else
                _mittente = value
            End If
        End Set
    End Property
    Public Property destinatario() As String
        Get
            Return _destinatario
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _destinatario = ""
            Else
                _destinatario = value
            End If
        End Set
    End Property
    Public Property testoSMS() As String
        Get
            Return _testoSMS
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _testoSMS = ""
            Else
                _testoSMS = value
            End If
        End Set
    End Property
    Public Property isTest() As Boolean
        Get
            Return _isTest
        End Get
        Set(ByVal value As Boolean)
            _isTest = value
        End Set
    End Property
    Public Property URLgw() As String
        Get
            Return _URLgw
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _URLgw = ""
            Else
                _URLgw = value
            End If
        End Set
    End Property
    Public Property URLtest() As String
        Get
            Return _URLtest
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _URLtest = ""
            Else
                _URLtest = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Assigning through the properties keeps the message fields non-Nothing; operation starts as a
    ''' plain text message and quality as "a", while the two URLs are left for the caller to set.
    ''' </summary>
    Public Sub New()
        mittente = ""
        destinatario = ""
        testoSMS = ""
        userid = ""
        password = ""
        operation = "TEXT"
        quality = "a"
        _isTest = False
    End Sub
    ''' <summary>
    ''' Returns a "KO ..." text when a required value is blank, otherwise whatever HttpPost returns,
    ''' so callers have to tell local errors from gateway answers by the "KO " prefix of the local
    ''' ones.
    ''' </summary>
    Public Function Send() As String
        Dim retVal As String = ""
        Dim sMD5 As String = ""

        ' The checks run in this order and the first blank value ends Send before any request is
        ' made; for example, a sender of "  " trims to length 0 and returns the Mittente message
        ' even if later values are blank too.
        If mittente.Trim.Length = 0 Then
            retVal = "KO Parametro Mittente mancante."
            Return retVal
        End If
        If destinatario.Trim.Length = 0 Then
            retVal = "KO Parametro Destinatario mancante."
            Return retVal
        End If
        If testoSMS.Trim.Length = 0 Then
            retVal = "KO Parametro testoSMS mancante."
            Return retVal
        End If
        If userid.Trim.Length = 0 Then
            retVal = "KO Parametro userid mancante."
            Return retVal
        End If
        If password.Trim.Length = 0 Then
            retVal = "KO Parametro password mancante."
            Return retVal
        End If
        If URLgw.Trim.Length = 0 Then
            retVal = "KO Parametro URLgw mancante."
            Return retVal
        End If
        ' URLtest is tested for Nothing here as well as for blanks, and it is needed only in test
        ' mode.
        If isTest = True AndAlso (URLtest Is Nothing OrElse URLtest.Trim.Length = 0) Then
            retVal = "KO Parametro URLtest mancante."
            Return retVal
        End If

        Dim request As New StringBuilder()

        ' The calls below produce a body such as "operation=TEXT&qty=a&act=&id=..." in this exact
        ' order; act and password always go out empty, so the password reaches the gateway only
        ' inside the ticket.
        AppendParameter(request, "operation", operation)
        AppendParameter(request, "qty", quality)
        AppendParameter(request, "act", "")
        AppendParameter(request, "id", userid)
        AppendParameter(request, "password", "")
        AppendParameter(request, "from", mittente)
        AppendParameter(request, "rcpt", destinatario)
        AppendParameter(request, "data", testoSMS)
        '--->>> per la parte di authentication vedi documentazione allegata
        sMD5 = Md5Hash(userid + operation + destinatario + mittente + testoSMS + password)
        ' The ticket hashes userid, operation, recipient, sender, text and password joined with no
        ' separators, in an order that differs from the parameter order above; changing either
        ' order or any of those values gives a different ticket.
        AppendParameter(request, "ticket", sMD5)
        '--<<< per la parte di authentication vedi documentazione allegata
        If isTest = True Then
            retVal = HttpPost(URLtest, request.ToString())
        Else
            retVal = HttpPost(URLgw, request.ToString())
        End If
        Return retVal
    End Function
    ''' <summary>
    ''' Posts Parameters as a form-encoded body to URI and returns the response text trimmed of
    ''' surrounding whitespace.
    ''' </summary>
    Private Function HttpPost(ByVal URI As String, ByVal Parameters As String) As String


        Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(URI)
        ' Add headers
        req.ContentType = "application/x-www-form-urlencoded"

        ' Add parameters
        req.Method = "POST"
        ' ASCII is enough because every value has already been URL-encoded by AppendParameter;
        ' ContentLength has to be set from this byte count before GetRequestStream, since it
        ' cannot be changed once the stream is open.
        Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(Parameters)
        req.ContentLength = bytes.Length
        Dim os As System.IO.Stream = req.GetRequestStream()
        os.Write(bytes, 0, bytes.Length)
        ' Closing the stream completes the body before GetResponse is called.
        os.Close()

        ' Read response if exists
        Using resp As WebResponse = req.GetResponse()
            ' GetResponse raises a WebException for connection failures and HTTP error statuses,
            ' so those reach the caller of Send as exceptions rather than as a returned string.
            If resp Is Nothing Then
                Return Nothing
            End If
            Using sr As System.IO.StreamReader = New System.IO.StreamReader(resp.GetResponseStream())
                Return sr.ReadToEnd().Trim()
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Adds one key=value pair, creating the builder if it is Nothing; ByRef lets that new builder
    ''' reach the caller.
    ''' </summary>
    Private Sub AppendParameter(ByRef baseRequest As StringBuilder, ByVal key As String, ByVal dataItem As String)
        If baseRequest Is Nothing Then
            baseRequest = New StringBuilder()
        End If
        ' An ampersand goes before every pair except the first, so "operation=TEXT" followed by
        ' qty gives "operation=TEXT&qty=a".
        If baseRequest.Length <> 0 Then
            baseRequest.Append("&")
        End If
        baseRequest.Append(key)
        baseRequest.Append("=")
        ' UrlEncode turns spaces into "+" and escapes reserved characters, e.g. "a b&c" becomes
        ' "a+b%26c"; an empty value leaves just "key=".
        baseRequest.Append(System.Web.HttpUtility.UrlEncode(dataItem))

    End Sub
    ''' <summary>
    ''' Hashes the text's bytes in Encoding.Default, the system code page on the .NET Framework, so
    ''' the ticket for non-ASCII text depends on the machine; each of the 16 hash bytes becomes two
    ''' lowercase hex digits, e.g. 10 gives "0a", for 32 characters in all.
    ''' </summary>
    Private Function Md5Hash(ByVal pass As String) As String
        Dim md5Hasher As MD5 = MD5.Create()
        Dim hash As Byte() = md5Hasher.ComputeHash(Encoding.Default.GetBytes(pass))
        Dim sb As New StringBuilder()

        For i As Integer = 0 To hash.Length - 1
            sb.AppendFormat("{0:x2}", hash(i))
        Next i

        Return sb.ToString()
    End Function
End Class
