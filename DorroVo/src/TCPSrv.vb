' Runs a TCP command server on loopback port 8005 that passes text commands to a shared
' serial-port object held in cRS232. StartServer runs Idle on a separate thread. Idle accepts one
' client at a time, reads ASCII messages, hands each one to ProcessClientMessage and writes the
' reply back. The listener and the current client stream are kept in shared fields, so StopServer,
' called from another thread, can stop listening, optionally send a last message, and abort the
' thread. Settings parsed from an open command are kept in the m_ fields and copied onto cRS232.
Imports System.Threading
Imports System.Net.Sockets
Imports System.Text

Friend Class TCPSrv
    'Variable para gestionar el puerto serie
    Private Shared cRS232 = New Object
    ''' <summary>
    ''' Replaced on every pass of Idle's outer loop. StopServer stops whichever instance is current,
    ''' which makes a pending AcceptTcpClient throw.
    ''' </summary>
    Private Shared tcpListener As TcpListener
    Private Shared networkStream As NetworkStream
    Private Shared tServer As Thread
    Private Shared m_Idle As Boolean
    Private Shared m_Port As Integer
    Private Shared m_BaudRate As Integer
    Private Shared m_StopBit
    Private Shared m_DataBit
    Private Shared m_Parity

    ''' <summary>
    ''' A parity letter is mapped to its position in this string, so N gives 0 and E gives 2. A
    ''' letter that is not found gives -1.
    ''' </summary>
    Private Const sParity As String = "NOEM"

    ''' <summary>
    ''' The Nothing check keeps at most one server thread. StopServer clears the field so the server
    ''' can be started again.
    ''' </summary>
    Public Shared Sub StartServer()
        If tServer Is Nothing Then
            tServer = New Thread(AddressOf TCPSrv.Idle)
            tServer.Start()
        End If
    End Sub

    Public Shared Sub StopServer()
        tcpListener.Stop()
        tServer.Abort()
        tServer = Nothing
    End Sub

    ''' <summary>
    ''' Sends messageToSend to the last connected client before shutting down. A failed write is
    ''' swallowed, so the listener is still stopped and the thread aborted.
    ''' </summary>
    Public Shared Sub StopServer(ByVal messageToSend As String)

        Try
            Dim byteToSend As Byte() = System.Text.Encoding.ASCII.GetBytes(messageToSend)
            networkStream.Write(byteToSend, 0, byteToSend.Length)
        Catch
        Finally
            tcpListener.Stop()
            tServer.Abort()
            tServer = Nothing
        End Try
    End Sub

    Private Shared Sub Idle()
        m_Idle = True
        Do
            ' The listener is rebuilt on each pass, after the previous one was stopped in Finally.
            ' It binds only to the loopback address.
            Dim ip As Byte() = {127, 0, 0, 1}
            Dim ipAddress As Net.IPAddress = New Net.IPAddress(ip)
            tcpListener = New TcpListener(ipAddress, 8005)
            tcpListener.Start()
            Console.WriteLine("Waiting for connection...")
            Dim tcpClient As TcpClient = Nothing
            Try
                tcpClient = tcpListener.AcceptTcpClient()
                networkStream = tcpClient.GetStream
                Console.WriteLine("Connection accepted.")
                While (True)
                    ' VB array bounds are inclusive, so this buffer holds ReceiveBufferSize + 1
                    ' bytes. The unused tail stays zero and its null characters are stripped
                    ' below, which trims the text without using Read's byte count.
                    Dim bytes(tcpClient.ReceiveBufferSize) As Byte
                    networkStream.Read(bytes, 0, CInt(tcpClient.ReceiveBufferSize))
                    Dim clientMessage As String = Encoding.ASCII.GetString(bytes).Replace(ControlChars.NullChar, String.Empty)
                    Console.WriteLine("Client sent: " + clientMessage)
                    Dim messageToSend As String = ProcessClientMessage(clientMessage)
                    Dim byteToSend As Byte() = Encoding.ASCII.GetBytes(messageToSend)
                    networkStream.Write(byteToSend, 0, byteToSend.Length)
                    ' The reply Bye has already been written. Throwing here leaves the read loop
                    ' through the general Catch, and Finally closes the client so the outer loop
                    ' waits for a new connection.
                    If clientMessage.StartsWith("disconnect") Then
                        Throw New Exception("Client disconnected")
                    End If
                End While
            Catch ex As SocketException
                ' Socket and IO errors end only this connection. The outer Do loop keeps
                ' listening.
                Console.WriteLine("Client disconnected")
            Catch ex As IO.IOException
                Console.WriteLine("Client disconnected")
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            Finally
                If tcpClient IsNot Nothing Then tcpClient.Close()
                tcpListener.Stop()
            End Try

        Loop
    End Sub

    Private Shared Function ProcessClientMessage(message As String) As String
        Dim ReturnMessage As String
        Dim i As Integer
        Dim Settings() As String
        Dim Portlist As String = New String(CType(String.Empty, Char()))

        Try
            ' Commands are matched by prefix in this order, so a longer prefix must come before a
            ' shorter one it contains, as commtimeout= does before commtimeout.
            If message.StartsWith("open=") Then
                Settings = message.Replace("open=", String.Empty).Split(";"c)

                ' For open=1;9600;8;N;1 the split yields five fields, so this branch parses port,
                ' baud rate, data bits, parity letter and stop bits. Exactly four fields returns
                ' the error text. Fewer fields fail at an index, and the outer Catch returns that
                ' message.
                If Not Settings.Length.Equals(4) Then
                    ' A port that is already open is closed first, so the new settings apply to a
                    ' fresh Open call.
                    If cRS232.IsOpen Then cRS232.Close()

                    m_Port = Int32.Parse(Settings(0))
                    m_BaudRate = Int32.Parse(Settings(1))
                    m_DataBit = Int32.Parse(Settings(2))
                    m_Parity = sParity.IndexOf(Settings(3))
                    m_StopBit = Int32.Parse(Settings(4))

                    With cRS232
                        .BaudRate = m_BaudRate
                        .Port = m_Port
                        .StopBit = m_StopBit
                        .DataBit = m_DataBit
                        .Parity = m_Parity
                        .Timeout = 500
                    End With

                    cRS232.Open()

                    ReturnMessage = "Port " & m_Port & " open at " & m_BaudRate & " baud"
                Else
                    ReturnMessage = "Error trying open port..."
                End If
                Return ReturnMessage
            ElseIf message.StartsWith("close") Then
                cRS232.Close()
                ReturnMessage = "Port close"
                Return ReturnMessage
            ElseIf message.StartsWith("out") Then
                Dim param As String
                Try
                    ' Only the out= prefix is removed, and the rest, quotes included, is written
                    ' as it is. Errors here become the reply without reaching the outer Catch.
                    param = message.Replace("out=", String.Empty)
                    With cRS232
                        .Write(param)
                        .Read(1)
                        ReturnMessage = .InputStreamString
                    End With
                Catch ex As Exception
                    ReturnMessage = ex.Message
                End Try
                Return ReturnMessage
            ElseIf message.StartsWith("commtimeout=") Then
                ' A non-numeric value throws in Int32.Parse, and the outer Catch returns the
                ' exception text with the timeout unchanged.
                cRS232.Timeout = Int32.Parse(message.Replace("commtimeout=", String.Empty))
                ReturnMessage = "CommTimeOut changed. New timeout = " & cRS232.Timeout & "ms"
                Return ReturnMessage
            ElseIf message.StartsWith("commtimeout") Then
                ReturnMessage = "CommTimeOut = " & cRS232.Timeout & "ms"
                Return ReturnMessage
            ElseIf message.StartsWith("isopen") Then
                ReturnMessage = "COM Port is " & IIf(cRS232.IsOpen, "OPEN", "CLOSED")
                Return ReturnMessage
            ElseIf message.Equals("getcurrentsetting") Then
                With cRS232
                    ReturnMessage = "COM" & _
                                    .Port.ToString & ";" & _
                                    .BaudRate.ToString & ";" & _
                                    .DataBit.ToString & ";" & _
                                    .Parity & ";" & _
                                    .StopBit
                End With
                Return ReturnMessage
            ElseIf message.StartsWith("disconnect") Then
                'cerrar puerto asignado por importante, alguna vez se ha quedado abierto
                If cRS232.IsOpen Then cRS232.Close()
                Return "Bye"
            ElseIf message.Equals("enumcomport") Then
                ' Probes ports 1 to 32 and builds a semicolon list such as 1;3. While a port is
                ' open, that port is left out, and a probe that throws skips that number.
                For i = 1 To 32
                    Try
                        If cRS232.IsPortAvailable(i) Then
                            If cRS232.IsOpen AndAlso Not i.Equals(cRS232.Port) Then
                                Portlist = Portlist & IIf(Portlist.Length = 0, String.Empty, ";")
                                Portlist = Portlist + i.ToString
                            ElseIf Not cRS232.IsOpen Then
                                Portlist = Portlist & IIf(Portlist.Length = 0, String.Empty, ";")
                                Portlist = Portlist + i.ToString
                            End If
                        End If
                    Catch
                    End Try
                Next

                ReturnMessage = Portlist
                Return ReturnMessage
            ElseIf message.StartsWith("help") Then
                ReturnMessage = "enumport (no parameters) : Return a list of all COM port installed on remote computer (ex: 1;2)" & vbNewLine
                ReturnMessage = ReturnMessage & "open (ex: open=1;9600;8;N;1) : Open a specified COM port. Return a string value" & vbNewLine
                ReturnMessage = ReturnMessage & "close (no parameters) : close the COM port open by open method. Return a string value" & vbNewLine
                ReturnMessage = ReturnMessage & "out (ex: out='string') : write a specified string on the COM port. Return a string value" & vbNewLine
                Return ReturnMessage
            Else
                ReturnMessage = "unknown command"
                Return ReturnMessage
            End If
        Catch ex As Exception
            ' Any failure in a command becomes the reply text, so the server loop keeps running
            ' and the client sees the exception message.
            ReturnMessage = ex.Message
            Return ReturnMessage
        End Try
    End Function

End Class
