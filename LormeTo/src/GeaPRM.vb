Imports ClsB_Base
Imports ClsB_Base.Global

''' <summary>
''' Premium licence checks. A premium function is granted only by the answer of the vendor's
''' licence server for this installation (APPLICATION_CODIDENT); the granted functions are kept in
''' APPLICATION_FUNZIONI_PREMIUM and the date they are valid up to in PRM_DataValidita.
''' Without that answer every premium check refuses.
''' </summary>
Public Module GeaPRM

    Public PRM_Verificato As Boolean = False
    Public PRM_DataValidita As Date = Date.MinValue
    Public GNWebService_SERVICE_AllowConvDB_MancaTagServizio As Boolean = False

    ''' <summary>
    ''' Asks the licence server for the premium functions of this installation. The answer is
    ''' "FUNCTIONS|dd/MM/yyyy" (functions granted and the date they are valid up to); an empty or
    ''' unreadable answer grants nothing.
    ''' </summary>
    Public Sub VerifyPREMIUMLicToWebServices(Optional ByVal Forza As Boolean = False)
        If PRM_Verificato And Not Forza Then Exit Sub
        APPLICATION_FUNZIONI_PREMIUM = ""
        PRM_DataValidita = Date.MinValue
        Try
            Dim Risposta As String = LicenceServer.VerifyPremiumLicence(APPLICATION_CODIDENT, "", APPLICATION_VERSION)
            Dim Parti() As String = Split(Conv(Risposta, VariantType.String, ""), "|")
            If Parti.Length = 2 AndAlso Parti(0) <> "" AndAlso IsDate(Parti(1)) Then
                APPLICATION_FUNZIONI_PREMIUM = Parti(0)
                PRM_DataValidita = CDate(Parti(1))
            End If
        Catch ex As Exception
            APPLICATION_FUNZIONI_PREMIUM = ""
        End Try
        PRM_Verificato = True
    End Sub

    Public Function IsPremiumVersion(Optional ByVal Forza As Boolean = False, Optional ByVal MostraMessaggio As Boolean = True, Optional ByVal NomeFunzione As String = "") As Boolean
        Call VerifyPREMIUMLicToWebServices(Forza)
        If APPLICATION_FUNZIONI_PREMIUM <> "" And PRM_DataValidita >= Today Then Return True
        If MostraMessaggio Then Messaggio(GBL_MSG_FUNZIONEPREMIUM & vbNewLine & NomeFunzione, "", True, False, False)
        Return False
    End Function

    ''' <summary>An add-in module runs only when the licence lists it among the granted functions.</summary>
    Public Function IsPremiumVersion_AddInEnabled(Optional ByVal MostraMessaggio As Boolean = True, Optional ByVal NomeFunzione As String = "") As Boolean
        If IsPremiumVersion(False, False, NomeFunzione) AndAlso (InStr(UCase(APPLICATION_FUNZIONI_PREMIUM), "ALL") > 0 Or InStr(UCase(APPLICATION_FUNZIONI_PREMIUM), UCase(Split(NomeFunzione, ".")(0))) > 0) Then Return True
        If MostraMessaggio Then Messaggio(GBL_MSG_FUNZIONEPREMIUM & vbNewLine & NomeFunzione, "", True, False, False)
        Return False
    End Function

    ''' <summary>True while the installation runs without a premium licence (free version).</summary>
    Public Function IsTrialVersion(Optional ByVal MostraMessaggio As Boolean = False) As Boolean
        Return Not IsPremiumVersion(False, MostraMessaggio, "IsTrialVersion")
    End Function

    ''' <summary>A premium function works on dates up to the licence's validity date.</summary>
    Public Function IsValidDateFunction(ByVal Data As Date) As Boolean
        If Not IsPremiumVersion(False, False, "IsValidDateFunction") Then Return False
        Return Data <= PRM_DataValidita
    End Function

    Public Function IsValidDateDoc(ByVal Data As Date) As Boolean
        Return IsValidDateFunction(Data)
    End Function

    ''' <summary>The identification code is valid only once the licence server has confirmed it.</summary>
    Public Function IsValid_CodiceIdentificazione() As Boolean
        If APPLICATION_CODIDENT = "" Or APPLICATION_CODIDENT = "GN5099999" Then Return False
        Return IsPremiumVersion(False, False, "IsValid_CodiceIdentificazione")
    End Function

    ''' <summary>Granted functions that the licence server never confirmed count as a tampered key.</summary>
    Public Function IsPremiumKeyCracked() As Boolean
        Dim Funzioni As String = APPLICATION_FUNZIONI_PREMIUM
        Call VerifyPREMIUMLicToWebServices(True)
        Return Funzioni <> "" And APPLICATION_FUNZIONI_PREMIUM = ""
    End Function

    Public Function IsLANEnabled() As Boolean
        Return IsPremiumVersion(False, False, "IsLANEnabled") AndAlso (InStr(UCase(APPLICATION_FUNZIONI_PREMIUM), "LAN") > 0 Or InStr(UCase(APPLICATION_FUNZIONI_PREMIUM), "ALL") > 0)
    End Function

    ''' <summary>Only the vendor's own service machines are developer stations; none is known here.</summary>
    Public Function IsDeveloperStation() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Checks the VAT number of A through the VAT web check (a premium service). Without premium,
    ''' without a VAT number or when the service cannot be reached, the number is not refused.
    ''' </summary>
    Public Function ControllaPIVA_FromWebService_GNW(ByVal A As Anag) As Boolean
        Dim PIVA As String = Conv(A.PartitaIva, VariantType.String, "")
        If PIVA = "" Then Return True
        If Not IsPremiumVersion(False, False, "ControllaPIVA_FromWebService_GNW") Then Return True
        If ControllaPIVA_FromWebService(PIVA) Then Return True
        Return ControllaPIVA_FromWebService_NoService
    End Function

    Public Function GNWebService_GetPremiumKey(ByVal NomeForm As String, ByVal Motivo As String) As String
        Call VerifyPREMIUMLicToWebServices(True)
        Return APPLICATION_FUNZIONI_PREMIUM
    End Function

    ''' <summary>Service data of this installation as "Name:Value" lines, as the licence server holds them.</summary>
    Public Function GNWebService_SERVICE_GetData(Optional ByVal Forza As Boolean = False, Optional ByVal MostraMessaggio As Boolean = False) As String
        Dim Dati As String = ""
        Try
            Dati = Conv(LicenceServer.ReadServiceFile(APPLICATION_CODIDENT), VariantType.String, "")
        Catch ex As Exception
            Dati = ""
        End Try
        If Dati = "" And MostraMessaggio Then Messaggio("Dati del servizio non disponibili", "", True, False, False)
        Return Dati
    End Function

    ''' <summary>The database structure may be converted only when the service data allow it ("ConvDB:SI").</summary>
    Public Function GNWebService_SERVICE_AllowConvDB() As Boolean
        Dim Dati As String = GNWebService_SERVICE_GetData(False, False)
        GNWebService_SERVICE_AllowConvDB_MancaTagServizio = (InStr(UCase(Dati), "CONVDB:") = 0)
        Return InStr(UCase(Dati), "CONVDB:SI") > 0
    End Function

    Public Sub GNWebService_SERVICE_ReadFileAndSaveToLocal(ByVal CodIdent As String)
        Try
            Dim Dati As String = Conv(LicenceServer.ReadServiceFile(CodIdent), VariantType.String, "")
            If Dati <> "" Then System.IO.File.WriteAllText(System.IO.Path.Combine(APPLICATION_PATH, "SERVICE_" & CodIdent & ".TXT"), Dati)
        Catch ex As Exception
        End Try
    End Sub

    Public Function GNWebService_SERVICE_WriteFile(ByVal CodCli As String, ByVal Prefisso As String, ByVal Contenuto As String) As Boolean
        Try
            Return LicenceServer.WriteServiceFile(CodCli, Prefisso, Contenuto)
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
