' Helpers for extracting the n-th email address from free text and its domain part, reading the
' local host's first IP address, probing Internet access, looking up tooltip text and binding a
' variable to a control in either direction. The functions do not call each other. IsWebAvailable
' keeps state between calls through the module-level IsWebAvailable_DateLastTry timestamp. Most of
' them swallow exceptions and return an empty or False result instead.
Imports System.Net.NetworkInformation
Imports system.web.HttpContext
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports System.Net

Partial Module [Global]

    ''' <summary>
    ''' Legge e restituisce da una stringa il numero indicato di email
    ''' </summary>
    ''' <param name="Riga">Stringa contentente le email</param>
    ''' <param name="NumIndEmail">Numero dell'indirizzo da estrarre</param>
    Public Function GetEmailFromString(ByVal Riga As String, ByVal NumIndEmail As Integer) As String
        Dim Email As String = ""
        Dim Conta As Integer = 0
        Dim Start As Integer = 1
        Dim PosArr As Integer
        Dim Ind_testa As Integer
        Dim Ind_coda As Integer
        Dim Ch As String
        Dim Email_temp As String
        Dim I1 As Integer
        Dim I2 As Integer

        ' Each pass finds the next "@" from Start and widens it to the nearest spaces on both
        ' sides. NumIndEmail of zero or less skips the loop and returns "".
        For Conta = 1 To NumIndEmail
            PosArr = InStr(Start, Riga, "@")
            If PosArr = 0 Then
                Exit For
            End If
            Ind_testa = 1
            ' Ind_testa lands on the space before the "@", or stays 1 when there is none; the Trim
            ' below drops that space.
            For I1 = PosArr To 1 Step -1
                Ch = 0
                If Mid(Riga, I1, 1) = " " Then Ch = I1
                If Ch > 0 Then
                    Ind_testa = Ch
                    Exit For
                End If
            Next
            Ind_coda = Len(Riga)
            ' Ind_coda lands on the first space after the "@", or stays at the last character when
            ' the address ends the string.
            For I1 = PosArr To Len(Riga)
                Ch = 0
                If Mid(Riga, I1, 1) = " " Then Ch = I1
                If Ch > 0 Then
                    Ind_coda = Ch
                    Exit For
                End If
            Next
            Email_temp = Mid(Riga, Ind_testa, Ind_coda - Ind_testa + 1).Trim
            I1 = InStr(Email_temp, "@")
            I2 = InStr(I1, Email_temp, ".")
            ' Accepts a candidate only if the "@" is not first, a "." follows it and at least one
            ' character follows that ".".
            If I1 > 1 And I2 > I1 And Email_temp.Length > I2 Then
                If Conta = NumIndEmail Then
                    Email = Email_temp
                    Exit For
                Else
                    Start = Ind_coda
                End If
            Else
                ' A malformed candidate ends the search, so later addresses are never reached and
                ' the result stays "".
                Exit For
            End If
        Next
        Return Email
    End Function

    Public Function GetDomainFromEmail(ByVal IndEmail As String) As String
        Dim strTemp As String = ""
        Dim Pos As Integer
        Pos = InStr(IndEmail, "@")
        If Pos = 0 Then
            Return ""
        End If
        If Pos = 1 Then
            strTemp = IndEmail
        End If
        If Pos > 1 Then strTemp = Conv(Mid(IndEmail, Pos), VariantType.String, "")
        Return strTemp
    End Function


    Function GetIPAddress() As String
        Dim IPAddress As String = ""
        Dim LocalIpByDNS As String
        Try
            LocalIpByDNS = System.Net.Dns.GetHostName()
            Dim allAddresses() As System.Net.IPAddress = System.Net.Dns.GetHostEntry(LocalIpByDNS).AddressList
            ' Only the first entry in the resolver's list is used, whichever address family it is.
            ' Any failure, such as an empty list, leaves "".
            IPAddress = Conv(allAddresses(0).ToString, VariantType.String, "")
        Catch ex As Exception

        End Try
        Return IPAddress
    End Function

    ''' <summary>
    ''' For 60 seconds after IsWebAvailable_DateLastTry is set, the function returns False without
    ''' probing. It then pings a public site, then the vendor site, and only when both fail does it
    ''' decide whether to warn the user.
    ''' </summary>
    Function IsWebAvailable() As Boolean

        ' Restituisce la disponibilità dell'accesso al Web

        ' ribuca www.google.it
        ' Se non accessibile allora prova con il sito VENDOR_SITE

        ' se il sito VENDOR_SITE non è accessibile ed è un caso in cui il database può essere a disposizione anche
        ' in caso di mancanza di rete allora dà un messaggio e asppetta una risposta.

        If Now < IsWebAvailable_DateLastTry.AddSeconds(60) Then Return False

        Try
            If My.Computer.Network.IsAvailable Then
                If My.Computer.Network.Ping("www.google.it") Then
                    Return True
                End If
            End If
        Catch ex As Exception
            ' A failed ping raises an exception here and is swallowed, so the vendor site is still
            ' tried.
            Dim Msg As String = ""
        End Try


        Try
            If My.Computer.Network.IsAvailable Then
                Dim vendor_Site_WWW As String = VENDOR_SITE
                ' Ping takes a host name, not a URL, so the scheme prefix is removed first.
                vendor_Site_WWW = vendor_Site_WWW.Replace("http://", "")
                If My.Computer.Network.Ping(vendor_Site_WWW) Then
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try

        ' Web projects get no message and fall through to False.
        If IsWebProject() Then
            ' NON GESTITO
        Else

            Dim MsgToDisplay As String = ""
            MsgToDisplay = MsgToDisplay & "Attenzione !! " & Traduci("L'accesso a Internet sembra non essere disponibile", GlobalLanguage.Unknown, True, True, False) & vbNewLine
            MsgToDisplay = MsgToDisplay & Traduci("Verificare le connessioni di rete e procedere solo quando sono state riattivate", GlobalLanguage.Unknown, True, True, False) & vbNewLine
            MsgToDisplay = MsgToDisplay & vbNewLine
            MsgToDisplay = MsgToDisplay & Traduci("Se non è possibile ripristinarle e se il database è in configurazione locale", GlobalLanguage.Unknown, True, True, False) & vbNewLine
            MsgToDisplay = MsgToDisplay & Traduci(APPLICATION_NAME & " può essere usato ugualmente ma tutti i servizi esterni risulteranno inaccessibili", GlobalLanguage.Unknown, True, True, False) & vbNewLine
            MsgToDisplay = MsgToDisplay & vbNewLine
            MsgToDisplay = MsgToDisplay & Traduci("L'accesso a Internet è ora disponibile ?", GlobalLanguage.Unknown, True, True, False) & vbNewLine
            Dim RispostaUtente As DialogResult = Wpf_MessageBox(MsgToDisplay, Traduci(GBL_MSG_NO_INTERNET, GlobalLanguage.Unknown, True, True, False),
                                                                MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question,
                                                                MessageBoxDefaultButton.Button2, False, False)
            ' Every answer returns False. Only "No" starts the 60-second pause; "Yes" leaves the
            ' timestamp alone, so the next call probes again at once.
            If RispostaUtente = System.Windows.Forms.DialogResult.No Then
                IsWebAvailable_DateLastTry = Now
                Return False
            Else
                Return False
            End If
        End If
        Return False
    End Function


    Public Function GetToolTipDesc(ByVal KeyToolTip_FIELDNAME As String) As String
        Dim TmpStr As String = ""
        Try
            ' Returns "" when tooltips are turned off or the key is empty.
            If GetGBL_MSG_TOOLTIP_SHOW() Then
                ' Recupera dalla collection la descrizione/messaggio
                If KeyToolTip_FIELDNAME = "" Then
                Else
                    If GBL_MSG_TOOLTIP_NOMECAMPO.Contains(KeyToolTip_FIELDNAME) Then
                        TmpStr = GBL_MSG_TOOLTIP_NOMECAMPO.Item(KeyToolTip_FIELDNAME)
                    Else
                        ' A key missing from the collection is returned as its own description.
                        TmpStr = KeyToolTip_FIELDNAME
                    End If
                End If
            End If
        Catch ex As Exception
            Dim X As String = "NON DEVE PASSARE DA QUI"
        End Try
        Return TmpStr
    End Function


    Public Sub BindControl(ByVal Verso As GlobalIOMode, ByRef Variable As Object, ByRef Control As Object,
                           Optional ByVal MaxLength As Integer = 0, Optional ByVal Param As String = "",
                           Optional ByVal KeyToolTip_FIELDNAME As String = "")
        Try
            ' Input copies Variable into Control and passes the tooltip key. Every other mode
            ' copies Control back into Variable. Exceptions from either direction are swallowed,
            ' so the caller gets no sign of failure.
            If Verso = GlobalIOMode.Input Then
                BindControl_CopyVarToControl(Variable, Control, MaxLength, Param, KeyToolTip_FIELDNAME)
            Else
                BindControl_CopyControlToVar(Variable, Control, MaxLength, Param)
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
