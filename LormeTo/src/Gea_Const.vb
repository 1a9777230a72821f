' Works out the current user's reference project and family, sets the configuration flags, and
' loads and saves configuration values. In a web project the user comes from the HTTP session, and
' otherwise from the global GEA_CURRENTUSER. On load, values from table TA_CONFIG are collected by
' field name and gaps are filled from the default collections before
' SetProjectVarList_OnDB_Elements applies them. SaveConfig writes global and project variables to
' the database and then serializes the configuration to APPLICATION_CONFIG.
Imports System.Web
Imports ClsB_Base
Imports ClsB_Base.Global
'
Partial Public Module Gea
'
    Public Function Profili_ProgettoDiRiferimento() As String
        Try
            '
            If IsWebProject() Then
                ' In web mode each request reads the user stored in the session under the key
                ' "GEA_CURRENTUSER".
                Dim currentProfili As Permessi = HttpContext.Current.Session.Item("GEA_CURRENTUSER")
                '                
                If Not currentProfili Is Nothing Then
                    Return currentProfili.ProgettoDiRiferimento
                End If
            Else
                If Not GEA_CURRENTUSER Is Nothing Then
                    Return GEA_CURRENTUSER.ProgettoDiRiferimento
                End If
            End If
        Catch ex As Exception

        End Try
        ' An empty string is returned when there is no current user and also when any exception is
        ' swallowed above.
        Return ""
    End Function
'
    Public Function Profili_FamigliaDiRiferimento() As String
        Try
            '
            If IsWebProject() Then
                Dim currentProfili As Permessi = HttpContext.Current.Session.Item("GEA_CURRENTUSER")
                '                
                If Not currentProfili Is Nothing Then
                    Return currentProfili.FamigliaDiRiferimento
                End If
            Else
                If Not GEA_CURRENTUSER Is Nothing Then
                    Return GEA_CURRENTUSER.FamigliaDiRiferimento
                End If
            End If
        Catch ex As Exception
            '
        End Try
        Return ""
    End Function
'
    Private Sub InizializeConst()
        '
    End Sub
'
''SEZIONE CONFIG
    'DICHIARAZIONI
'
'
'
'
#Region "VAR AZIENDA BASE"
#End Region
    'PROCEDURE AZIENDA BASE
    Private Sub InizializeConfig()
        VENDOR_DATABASEDITEST = False
        System.Windows.Forms.Application.EnableVisualStyles()
        'imposta la config da database
        SetProjectVarList_OnDB(GlobalIOMode.FromDb)
        '
        '
        GBL_GRANDE_DISTRIBUZIONE = False
        ' Either condition alone turns the flag on: the DLL file exists in the application path,
        ' or the base configuration matches the sector constant.
        If IOExist(APPLICATION_PATH & "\DRATAVIO_GRDIS.DLL") Then
            GBL_GRANDE_DISTRIBUZIONE = True
        End If
        If GBL_CONFIGBASE = GEA_SETTORE_GRANDEDISTRIBUZIONE Then
            GBL_GRANDE_DISTRIBUZIONE = True
        End If

        'AUTOFFICINE
        GBL_AUTOFFICINE = False
        ' The same two-way rule as above applies here, with its own DLL and sector constant.
        If IOExist(APPLICATION_PATH & "\DRATAVIO_AUTOFF.DLL") Then
            GBL_AUTOFFICINE = True
        End If
        If GBL_CONFIGBASE = GEA_SETTORE_AUTORIPARAZIONI Then
            GBL_AUTOFFICINE = True
        End If
        '
    End Sub
    'ASSEGNA LE VAR DI SISTEMA ALLE VAR GLOBALI
    Public Sub SaveConfig()
        '
        XMLConfSet_Index = -1
        ' Global variables are written first and project variables second, and only then is the
        ' configuration file serialized.
        SetGlobalVarList(GlobalIOMode.ToDb)
        SetProjectVarList_OnDB(GlobalIOMode.ToDb)
        XMLSerialize(APPLICATION_CONFIG, Nothing)
        '
    End Sub
'
    Public Sub SetProjectVarList_OnDB(ByVal TIPO As GlobalIOMode)
        '
        If TIPO = GlobalIOMode.FromDb Then
            '
            cCONFIGDATA = New Collection
            ' Each load starts from an empty collection, so no values are carried over from an
            ' earlier load.
            ClearCollection(cCONFIGDATA)
            ' The default collections are rebuilt, and the Elements routine runs with
            ' cCONFIGDATA_SettingDefault True, only while cCONFIGDATA_DEFAULTVALUE is empty, so
            ' later loads reuse the same defaults.
            If cCONFIGDATA_DEFAULTVALUE.Count = 0 Then
                cCONFIGDATA_SettingDefault = True
                cCONFIGDATA_DEFAULTVALUE = New Collection
                ClearCollection(cCONFIGDATA_DEFAULTVALUE)
                cCONFIGDATA_DEFAULTVALUE_ListKey = New Collection
                ClearCollection(cCONFIGDATA_DEFAULTVALUE_ListKey)
                SetProjectVarList_OnDB_Elements(GlobalIOMode.FromDb)
                cCONFIGDATA_SettingDefault = False
            End If
            '
            Try
                'CARICA IMPOSTAZIONI DA DB
                Dim myReader As New DBReader(Nothing, Nothing, "", False, Nothing, True)
                ' Each TA_CONFIG row adds its VALORE keyed by FIELDNAME.
                myReader.Open("", Nothing, "SELECT * FROM TA_CONFIG", False, Nothing)
                While myReader.Read
                    ' A second row with the same FIELDNAME makes Collection.Add throw, so that row
                    ' is skipped and the first value is kept. For example, rows (X,"1") and
                    ' (X,"2") leave X = "1".
                    Try
                        Dim CONFIG_FIELDNAME As String = Conv(myReader.FieldValue("FIELDNAME"), VariantType.String, "")
                        Dim CONFIG_VALORE As String = Conv(myReader.FieldValue("VALORE"), VariantType.String, "")
                        '
                        cCONFIGDATA.Add(CONFIG_VALORE, CONFIG_FIELDNAME)
                        '            
                    Catch ex As Exception
                        Dim NomeCampo As String = Conv(myReader.FieldValue("FIELDNAME"), VariantType.String, "")
                    End Try
                End While
                myReader.Close()
                myReader = Nothing
            Catch ex As Exception
                ' On failure a message is shown, and any rows already read stay in cCONFIGDATA.
                Messaggio("Impostazioni : Valori non caricati", "", True, False, False)
            End Try
            '
            '
            If cCONFIGDATA.Count > 0 Then
                ' When no row was loaded, the fill-in and the Elements pass below are both
                ' skipped.
                Try
                    'AGGIUNGE I VALORI PREDEFINITI MANCANTI
                    If cCONFIGDATA.Count > 0 Then
                        Dim sKey As String = ""
                        ' If the default keys are A and B and the database holds only A, then B is
                        ' added with its default value.
                        For Each sKey In cCONFIGDATA_DEFAULTVALUE_ListKey
                            If Not cCONFIGDATA.Contains(sKey) Then
                                Dim CONFIG_VALORE As String = Conv(cCONFIGDATA_DEFAULTVALUE(sKey), VariantType.String, "")
                                cCONFIGDATA.Add(CONFIG_VALORE, sKey)
                            End If
                        Next
                    End If

                Catch ex As Exception
                    Dim sKey As String = ""
                End Try
                SetProjectVarList_OnDB_Elements(GlobalIOMode.FromDb)
            Else
                '
            End If
            '
        End If
        '
        If TIPO = GlobalIOMode.ToDb Then
            ' Saving delegates entirely to the Elements routine.
            SetProjectVarList_OnDB_Elements(GlobalIOMode.ToDb)
        End If
        '
    End Sub
''FINE SEZIONE CONFIG
'
End Module
