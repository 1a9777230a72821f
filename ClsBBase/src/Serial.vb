''' <summary>
''' Sends a command string over a serial port set up from shared global settings and returns one
''' reply line read up to a carriage return. The port is opened once, then the write-then-read
''' exchange repeats up to the configured attempt count until a reply longer than three characters
''' arrives, and the port is then closed; a failure while setting up or opening the port is logged
''' and leaves the result empty.
''' </summary>
Public Module Serial

    Public GBL_SERIAL_PARITY As System.IO.Ports.Parity = System.IO.Ports.Parity.None
    Public GBL_SERIAL_STOPBIT As System.IO.Ports.StopBits = System.IO.Ports.StopBits.One


    'Uso generico della porta seriale per Bilancia e Termosecchezza 
    'è usato per recuperare il peso sulla bilancia e 
    'per recuperare la percentuale umidità dalla termosecchezza


    Public Function ComunicazioneSeriale(ByVal StrOut As String) As String

        Dim Txt As String = ""

        Try

            Dim SerialPort1 As System.IO.Ports.SerialPort = New System.IO.Ports.SerialPort

            SerialPort1.PortName = GBL_SERIAL_PORTNAME
            SerialPort1.BaudRate = GBL_SERIAL_BAUDRATE
            SerialPort1.Parity = GBL_SERIAL_PARITY
            SerialPort1.DataBits = GBL_SERIAL_DATABITS
            SerialPort1.StopBits = GBL_SERIAL_STOPBIT

            ' Half-second timeouts turn a silent device into a caught read timeout that ends the
            ' attempt instead of blocking.
            SerialPort1.ReadTimeout = 500
            SerialPort1.WriteTimeout = 500

            SerialPort1.Open()

            For I = 1 To GBL_SERIAL_TENTATIVI

                Dim ret As String

                Try
                    SerialPort1.Write(StrOut)
                Catch ex As Exception

                End Try

                Try
                    Txt = ""
                    Do
                        Dim CH As Integer = CInt(SerialPort1.ReadChar())
                        ' Carriage return (13) ends the line and is not kept in Txt.
                        If (CH = 13) Then Exit Do
                        Txt = Txt & Chr(CH)
                    Loop
                    ' Four or more characters end the retries; a shorter reply such as "OK"
                    ' received on the last attempt is still returned.
                    If Txt.Length > 3 Then
                        Exit For
                    End If
                Catch ex As Exception
                    ' A timeout drops any partial reply, so that attempt contributes an empty
                    ' string.
                    Txt = ""
                End Try

                ret = ""

            Next

            SerialPort1.Close()

        Catch ex As Exception
            Dim objErr As New Errore
            objErr.ManagedInternalError("", "ComunicazioneSeriale", ErrInt.Comm_Generic, "Operazione fallita : " + StrOut + " (" + GBL_SERIAL_PORTNAME + "," + Conv(GBL_SERIAL_BAUDRATE, VariantType.String, "") + ")", Nothing, False)
        End Try

        ComunicazioneSeriale = Txt

    End Function


End Module
