' Bridges the application to optional add-on DLLs kept in the application folder, loading them by
' reflection and calling their classes late bound, and adds two helpers that do cell-by-cell
' arithmetic on tab-separated quantity grids. Reflection_CreateIstance is the shared entry point:
' it checks that the DLL file exists, loads it, builds the type name from the file name and
' creates an instance, returning Nothing on any failure. The map, QR code, chart and e-invoice
' wrappers create a fresh instance through it on every call, so no library object is kept between
' calls. Failures are logged through Errore and usually shown with Messaggio, and the wrappers
' then return an empty string or simply end instead of throwing.
Imports System.IO


Public Module Reflection
    ''' <summary>
    ''' Number of columns read in every row by both grid helpers. Cells past this column are
    ''' ignored, and GEAQTA_ClsB_Base_Operazione always writes exactly this many cells per row.
    ''' </summary>
    Private TAGLIECOLORI_MAXTAGLIE As Integer = 99

    ''' <summary>
    ''' Returns a new instance of iNomeCls from iNomeDLL in APPLICATION_PATH, or Nothing if the file
    ''' is missing or loading or creating it fails. bMsgErr only controls whether the user sees a
    ''' message; the error is logged through Errore either way.
    ''' </summary>
    Public Function Reflection_CreateIstance(ByVal iNomeDLL As String, ByVal iNomeCls As String, Optional ByVal bMsgErr As Boolean = True) As Object
        If IOExist(APPLICATION_PATH & "\" & iNomeDLL) = False Then
            If bMsgErr Then
                Messaggio(iNomeDLL & "  mancante o non compatibile" & vbNewLine & _
                        "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione", "", True, False, False)
            End If
            Return Nothing
        End If


        Dim DllFullPathName As String = APPLICATION_PATH & "\" & iNomeDLL

        Try
            '--------
            Dim MyAssembly As System.Reflection.Assembly
            MyAssembly = LoadAssembly(DllFullPathName)

            Dim CompleteName As String
            ' The type name is the DLL file name without its extension, a dot, then the class. For
            ' example, "MIVALIN.DLL" with "ClsBingMaps" gives
            ' "MIVALIN.ClsBingMaps", so each class must sit in a namespace named after its
            ' file.
            CompleteName = IOFileProperty_NameWithoutExt(DllFullPathName) & "." & iNomeCls
            ' If the namespace or class name does not match, GetType returns Nothing and
            ' CreateInstance throws, so a wrong name ends in the Catch below and the method
            ' returns Nothing.
            Dim MyType As Type = MyAssembly.GetType(CompleteName)
            Dim instance As Object = Activator.CreateInstance(MyType)
            '--------
            Return instance
        Catch ex As Exception
            Dim err As New Errore
            err.UnExpectedError(ErrInt.Comm_Generic, "", Nothing, True, False)

            If bMsgErr Then
                Messaggio(Traduci("La comunicazione (Reflection) con la libreria è avvenuta in modo non corretto", GlobalLanguage.Unknown, True, True, False) & vbNewLine & iNomeDLL & vbNewLine & iNomeCls, "", True, False, False)
            End If
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Adds every cell of a multi-line, tab-separated quantity text, reading rows 1 to the row
    ''' count and columns 1 to TAGLIECOLORI_MAXTAGLIE. For example, rows "2&lt;tab&gt;3" and "5"
    ''' give 10, provided Conv turns the empty cells into 0. The sum is kept as a Double and
    ''' narrowed to Single on return.
    ''' </summary>
    Public Function GEAQTA_ClsB_Base_GetQtaFromTC(ByVal QT1 As String) As Single
        Dim Qta As Double = 0

        Try
            Dim RigheQT1 As Integer = NRigheCampoMemo(QT1)
            Dim iRiga As Integer = 0
            Dim ColMAX As Integer = TAGLIECOLORI_MAXTAGLIE
            Dim iCol As Integer = 0

            For iRiga = 1 To RigheQT1
                For iCol = 1 To ColMAX
                    Dim qtavar As Double = 0
                    qtavar = Conv(CampoMemoRigaColonna(QT1, iRiga, iCol, vbTab), VariantType.Double, "")
                    Qta += qtavar
                Next
            Next
        Catch ex As Exception

        End Try

        Return Qta
    End Function

    ''' <summary>
    ''' Combines two tab-separated grids cell by cell and returns a new grid as text. Segno "+", "-"
    ''' or "*" applies that operation to the matching cells of QT1 and QT2 and rounds the result
    ''' with Arrotonda. "SOLOPOSITIVI" ignores QT2 and turns negative QT1 cells into 0. Any other
    ''' Segno passes the QT1 values through unchanged.
    ''' </summary>
    Public Function GEAQTA_ClsB_Base_Operazione(ByVal Segno As String, ByVal QT1 As String, ByVal QT2 As String) As String
        Dim Ris As String = ""

        Try
            Dim RigheProc As Integer = 0
            ' The output has as many rows as the longer of the two inputs, so cells missing from
            ' the shorter grid are read through Conv like empty cells.
            If RigheProc < NRigheCampoMemo(QT1) Then RigheProc = NRigheCampoMemo(QT1)
            If RigheProc < NRigheCampoMemo(QT2) Then RigheProc = NRigheCampoMemo(QT2)

            Dim ColMAX As Integer = TAGLIECOLORI_MAXTAGLIE
            Dim iRiga As Integer = 0
            Dim iCol As Integer = 0

            For iRiga = 1 To RigheProc
                For iCol = 1 To ColMAX
                    Dim Stringa1 As String = Conv(CampoMemoRigaColonna(QT1, iRiga, iCol, vbTab), VariantType.String, "")
                    Dim Stringa2 As String = Conv(CampoMemoRigaColonna(QT2, iRiga, iCol, vbTab), VariantType.String, "")

                    Dim bVARIAZIONELIBERA As Boolean = False
                    Dim VariazioneLibera As Decimal = CDec(0)
                    VariazioneLibera = Conv(Stringa1, VariantType.Decimal, "")

                    Select Case Segno
                        Case "+"
                            VariazioneLibera = Arrotonda(VariazioneLibera + Conv(Stringa2, VariantType.Decimal, ""))
                        Case "-"
                            VariazioneLibera = Arrotonda(VariazioneLibera - Conv(Stringa2, VariantType.Decimal, ""))
                        Case "*"
                            VariazioneLibera = Arrotonda(VariazioneLibera * Conv(Stringa2, VariantType.Decimal, ""))
                        Case "SOLOPOSITIVI"
                            If VariazioneLibera < 0 Then VariazioneLibera = 0
                    End Select

                    ' Every cell is followed by a tab, including the last one, and every row ends
                    ' with a newline. A one-row result therefore holds TAGLIECOLORI_MAXTAGLIE
                    ' values and TAGLIECOLORI_MAXTAGLIE tabs.
                    Ris = Ris + Conv(VariazioneLibera, VariantType.String, "") + vbTab
                Next
                Ris += vbNewLine
            Next
        Catch ex As Exception
            ' Unlike the sum helper, a failure discards the whole result instead of returning a
            ' partial grid.
            Ris = ""
        End Try

        Return Ris
    End Function

    ''' <summary>
    ''' Opens an existing Word file through the MsOffice_OOXML class in IxleTro.DLL, applies the
    ''' replacements in CollReplaceText, saves, and then closes the file. A missing NomeFile makes
    ''' it return silently.
    ''' </summary>
    Public Sub Word_DocX_ReplaceTextAndSave(ByVal NomeFile As String, ByVal CollReplaceText As Collection)
        If IOExist(NomeFile) = False Then Exit Sub

        Dim MsOffice_OOXML As Object = Nothing
        Dim DllFullPathName As String = APPLICATION_PATH & "\" & "IxleTro.DLL"

        Try
            '--------
            Dim MyAssembly As System.Reflection.Assembly
            MyAssembly = LoadAssembly(DllFullPathName)

            Dim CompleteName As String
            CompleteName = IOFileProperty_NameWithoutExt(DllFullPathName)
            CompleteName = CompleteName & ".MsOffice_OOXML"

            Dim MyType As Type = MyAssembly.GetType(CompleteName)
            MsOffice_OOXML = Activator.CreateInstance(MyType)

            '--------
        Catch ex As Exception
            Messaggio("IxleTro.dll mancante o non compatibile.", "", True, False, False)
            ' Returning here is needed because the object was never created, so the Close call at
            ' the end would fail on Nothing.
            Exit Sub
        End Try

        Try
            ' OpenFile must come before Word_ReplaceTextAndSave because both calls act on the same
            ' late-bound instance.
            MsOffice_OOXML.OpenFile(NomeFile, True)
            MsOffice_OOXML.Word_ReplaceTextAndSave(CollReplaceText)
        Catch ex As Exception
            ' Errors while opening or replacing are logged and reported, and Close still runs afterwards.
            Dim ris As String = ""
            Dim err As New Errore
            err.UnExpectedError(ErrInt.Stream_Nowrite, "", Nothing, True, False)

            Messaggio(Traduci("La comunicazione (Reflection) con la libreria è avvenuta in modo non corretto", GlobalLanguage.Unknown, True, True, False) & vbNewLine & "Word_DocX_ReplaceTextAndSave", "", True, False, False)
        End Try

        MsOffice_OOXML.Close(False)
        MsOffice_OOXML = Nothing
    End Sub

    ''' <summary>
    ''' Asks the ClsBingMaps class in MIVALIN.DLL to show the address. If the instance is Nothing,
    ''' the late-bound call throws and only the log entry is made. It always returns an empty
    ''' string.
    ''' </summary>
    Public Function BingMaps_MostraMappa(ByVal IndirizzoTesto As String) As String
        Try
            Dim iogrf As Object
            iogrf = Reflection_CreateIstance("MIVALIN.DLL", "ClsBingMaps")
            iogrf.MostraMappa(IndirizzoTesto)

        Catch ex As Exception
            Dim err As New Errore
            err.UnExpectedError(ErrInt.Stream_Generico, "Mappa non caricata", Nothing, True, False)

        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Tries the ClsBingMaps class first without user messages. If anything fails, including a
    ''' Nothing instance that throws on the late-bound call, it falls back to opening a web map
    ''' query through ExecuteWinCmd.
    ''' </summary>
    Public Function BingMaps_MostraMappa_Coordinate(ByVal IndirizzoTesto As String, Optional ByVal Latitude As Double = 0, Optional ByVal Longitude As Double = 0) As String
        Dim RicorriAdAmbiente As Boolean = False
        If RicorriAdAmbiente = False Then
            Try
                Dim iogrf As Object
                iogrf = Reflection_CreateIstance("MIVALIN.DLL", "ClsBingMaps", False)
                iogrf.MostraMappa_Coordinate(IndirizzoTesto, Latitude, Longitude)

            Catch ex As Exception
                Dim err As New Errore
                err.UnExpectedError(ErrInt.Stream_Generico, "Mappa non caricata", Nothing, True, False)
                RicorriAdAmbiente = True
            End Try
        End If

        If RicorriAdAmbiente Then
            ' Coordinates of exactly 0 and 0 are taken to mean that none were given, so the query
            ' uses the address text. For example, "Via Roma 1, Milano" becomes "Via Roma
            ' 1+Milano".
            If Latitude = 0 And Longitude = 0 Then
                Dim Stringa As String = ""
                Stringa = IndirizzoTesto
                Stringa = Stringa.Replace(", ", "+")
                Stringa = "http://maps.google.it/maps?q=" & Stringa & "&f=q&sampleq=1"
                ExecuteWinCmd(Stringa, "", False, True)
            Else
                ' The implicit Double-to-String conversion follows the current culture, so a comma
                ' decimal separator is replaced by a dot. For example, 45,4642 becomes 45.4642 in
                ' the query.
                Dim Stringa1 As String = Latitude
                Stringa1 = Stringa1.Replace(",", ".")
                Dim Stringa2 As String = Longitude
                Stringa2 = Stringa2.Replace(",", ".")

                Dim Stringa As String = ""
                Stringa = "https://maps.google.com/maps?q=" & Stringa1 & "+" & Stringa2
                ExecuteWinCmd(Stringa, "", False, True)
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' The QR library DLL must also be present in the application folder. If it is missing, the
    ''' user is told and a download page is opened instead of calling ClsQRCode.
    ''' </summary>
    Public Sub QrCode_CreaFile(ByVal Testo As String, Optional ByVal NomeFile As String = "")
        If IOExist(APPLICATION_PATH & "\" & "ThoughtWorks.QRCode.dll") = False Then
            Messaggio("ThoughtWorks.QRCode.dll mancante o non compatibile" & vbNewLine & _
                    "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione", "", True, False, False)
            ExecuteWinCmd("http://sourceforge.net/projects/qrcode/", "", False, True)
            Return
        End If

        Try
            Dim iogrf As Object
            iogrf = Reflection_CreateIstance("MIVALIN.DLL", "ClsQRCode")
            ' Reflection_CreateIstance has already shown its own message when it returns Nothing,
            ' so the call is just skipped.
            If iogrf IsNot Nothing Then
                iogrf.QrCode_CreaFile(Testo, NomeFile)
            End If
        Catch ex As Exception
            Dim err As New Errore
            err.UnExpectedError(ErrInt.Stream_Nowrite, "File non creato", Nothing, True, False)

            Messaggio(Traduci("La comunicazione (Reflection) con la libreria è avvenuta in modo non corretto", GlobalLanguage.Unknown, True, True, False) & vbNewLine & "QrCode_CreaFile", "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text decoded by ClsQRCode. The result is an empty string when the library is
    ''' missing, the instance cannot be created or the call fails, so callers cannot tell an empty
    ''' code from a failure.
    ''' </summary>
    Public Function QrCode_LeggiFile(ByVal NomeFile As String) As String
        If IOExist(APPLICATION_PATH & "\" & "ThoughtWorks.QRCode.dll") = False Then
            Messaggio("ThoughtWorks.QRCode.dll mancante o non compatibile" & vbNewLine & _
                    "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione", "", True, False, False)
            ExecuteWinCmd("http://sourceforge.net/projects/qrcode/", "", False, True)
            Return ""
        End If

        Try
            Dim iogrf As Object
            iogrf = Reflection_CreateIstance("MIVALIN.DLL", "ClsQRCode")
            If iogrf IsNot Nothing Then
                Dim Ris As String
                Ris = iogrf.QrCode_LeggiFile(NomeFile)
                Return Ris
            End If
        Catch ex As Exception
            Dim err As New Errore
            err.UnExpectedError(ErrInt.Stream_NoRead, "", Nothing, True, False)

            Messaggio(Traduci("La comunicazione (Reflection) con la libreria è avvenuta in modo non corretto", GlobalLanguage.Unknown, True, True, False) & vbNewLine & "QrCode_CreaFile", "", True, False, False)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Passes the string matrix and the list of non-numeric columns unchanged to ClsGRAFICI and
    ''' returns its string result. The charting DLL must be present, and on any failure the result
    ''' is an empty string.
    ''' </summary>
    Public Function GRAFICI_CaricaGrafico(ByVal Matrix As String(,), ByVal NonNumColumn As String()) As String
        If IOExist(APPLICATION_PATH & "\" & "ZedGraph.dll") = False Then
            Messaggio("ZedGraph.dll mancante o non compatibile" & vbNewLine & _
                    "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione", "", True, False, False)
            ExecuteWinCmd("http://sourceforge.net/projects/zedgraph/", "", False, True)
            Return ""
        End If

        Try
            Dim iogrf As Object
            iogrf = Reflection_CreateIstance("MIVALIN.DLL", "ClsGRAFICI")
            If iogrf IsNot Nothing Then
                Dim Ris As String
                Ris = iogrf.GRAFICI_CaricaGrafico(Matrix, NonNumColumn)
                Return Ris
            End If
        Catch ex As Exception
            Dim err As New Errore
            err.UnExpectedError(ErrInt.Comm_Generic, "", Nothing, True, False)

            Messaggio(Traduci("La comunicazione (Reflection) con la libreria è avvenuta in modo non corretto", GlobalLanguage.Unknown, True, True, False) & vbNewLine & "GRAFICI_CaricaGrafico", "", True, False, False)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Each call creates a new ClsEFattura instance, so Auth must run on it before InviaFileXML.
    ''' The credentials are therefore passed on every call. The late-bound result is returned as a
    ''' String, and an empty string is returned on failure.
    ''' </summary>
    Public Function EFatturaToSDI_InviaFileXML(ByVal NomeFile As String, ByVal iCodDest As String, ByVal iUser As String, ByVal iPwd As String) As String
        Try
            Dim iogrf As Object
            iogrf = Reflection_CreateIstance("MIVALIN.DLL", "ClsEFattura")
            If iogrf IsNot Nothing Then
                iogrf.Auth(iCodDest, iUser, iPwd)
                Return iogrf.InviaFileXML(NomeFile)
            End If
        Catch ex As Exception
            Dim err As New Errore
            err.UnExpectedError(ErrInt.Comm_Generic, "", Nothing, True, False)

            Messaggio(Traduci("La comunicazione (Reflection) con la libreria è avvenuta in modo non corretto", GlobalLanguage.Unknown, True, True, False) & vbNewLine & "EFattura_InviaFileXML", "", True, False, False)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Same order as the send method: Auth on a fresh instance, then VerificaEsito on the file
    ''' name. The result is an empty string when the instance is missing or any call throws.
    ''' </summary>
    Public Function EFatturaToSDI_VerificaEsito(ByVal NomeFile As String, ByVal iCodDest As String, ByVal iUser As String, ByVal iPwd As String) As String
        Try
            Dim iogrf As Object
            iogrf = Reflection_CreateIstance("MIVALIN.DLL", "ClsEFattura")
            If iogrf IsNot Nothing Then
                iogrf.Auth(iCodDest, iUser, iPwd)
                Return iogrf.VerificaEsito(NomeFile)
            End If
        Catch ex As Exception
            Dim err As New Errore
            err.UnExpectedError(ErrInt.Comm_Generic, "", Nothing, True, False)

            Messaggio(Traduci("La comunicazione (Reflection) con la libreria è avvenuta in modo non corretto", GlobalLanguage.Unknown, True, True, False) & vbNewLine & "VerificaEsito", "", True, False, False)
        End Try

        Return ""
    End Function

End Module
