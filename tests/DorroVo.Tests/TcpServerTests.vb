Imports System.Net.Sockets
Imports System.Reflection

''' <summary>
''' The TCP server of the serial port (TCPSrv), through a client on the local machine.
''' </summary>
Public Class TcpServerTests

    <Fact>
    Public Sub Disconnect_EndsTheClientsConnection()
        ' The client sends "disconnect" with a line ending: after the reply, the server closes the
        ' connection, so the client reads the end of the stream
        Dim Srv As Type = GetType(DorroVo.Zip).Assembly.GetType("DorroVo.TCPSrv")
        Dim Flags As BindingFlags = BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic
        Srv.GetMethod("StartServer", Flags).Invoke(Nothing, Nothing)
        CType(Srv.GetField("tServer", Flags).GetValue(Nothing), Threading.Thread).IsBackground = True
        ' A second client stays connected while the server is stopped: once it is accepted, the
        ' server no longer builds the listener for the next client, which the stop would race
        Dim Again As New TcpClient()
        Try
            Using Client As New TcpClient()
                For i As Integer = 1 To 50
                    Try
                        Client.Connect("127.0.0.1", 8005)
                        Exit For
                    Catch ex As SocketException
                        Threading.Thread.Sleep(100)
                    End Try
                Next
                Dim S As NetworkStream = Client.GetStream()
                S.ReadTimeout = 3000
                Dim Cmd As Byte() = Text.Encoding.ASCII.GetBytes("disconnect" & vbCrLf)
                S.Write(Cmd, 0, Cmd.Length)
                Dim Buf(1023) As Byte
                Assert.True(S.Read(Buf, 0, Buf.Length) > 0)
                Assert.Equal(0, S.Read(Buf, 0, Buf.Length))
            End Using
            For i As Integer = 1 To 50
                Try
                    Again.Connect("127.0.0.1", 8005)
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
        Finally
            Srv.GetMethod("StopServer", Flags, Nothing, Type.EmptyTypes, Nothing).Invoke(Nothing, Nothing)
            Again.Close()
        End Try
    End Sub

End Class
