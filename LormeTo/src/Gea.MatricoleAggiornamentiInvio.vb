Imports ClsB_Base
Imports ClsB_Base.Global
Imports DorroVo
Imports DorroVo.Global
Imports System.Data.SqlClient

Partial Public Module Gea

#Region "Produzione"

#Region "Funzioni Produzione"
    ''' <summary>
    ''' Adds a finished quantity to the order rows of one product and can change the order state.
    ''' RifOrd is first tried as an external order number (order type series, year) and otherwise
    ''' used directly as the order key. Nothing happens when RifOrd is zero or negative.
    ''' </summary>
    Private Sub Produzione_CreaLavorazione_ModificaOrdine(ByVal RifOrd As Long, ByVal StatoOrd As String, ByVal IsCliente As Boolean, ByVal TipoLav As String, ByVal CodProd As String, ByVal Qta As Single, ByVal Qta_TC As String, ByVal IsPronto As Boolean)

        If RifOrd > 0 Then

            Dim OrdC As New OrdineClienti
            Dim CodOrd As Long

            'imposta come default il cod. ordine passato
            CodOrd = RifOrd

            'verifica se esiste un ordine valido con il Rif.Ord. passato
            Dim i As Integer
            ' Tries the current year and the three before it, newest first, so a number reused in
            ' several years resolves to the most recent order that has it.
            For i = Now.Year To Now.Year - 3 Step -1
                Dim TipoOrd As String = GBL_TIPOORDINE_ORDINE
                If IsCliente = False Then TipoOrd = GBL_TIPOORDINE_ORDFOR
                Dim OrdNumeroEsterno As New GEA_Numero_Esterno
                With GetTipoOrd(TipoOrd)
                    OrdNumeroEsterno.Serie = Conv(.Serie, VariantType.String)
                End With
                OrdNumeroEsterno.Numero = Conv(RifOrd, VariantType.Long)
                OrdNumeroEsterno.Anno = Conv(i, VariantType.Integer)
                Dim wkey As Long
                wkey = OrdC.GetPK(OrdNumeroEsterno)
                ' The first year with a match wins. If no year matches, CodOrd keeps RifOrd and
                ' the order is loaded by that value as its key.
                If wkey > 0 Then
                    CodOrd = Conv(wkey, VariantType.String)
                    Exit For
                End If
            Next

            'carica ordine
            OrdC = New OrdineClienti(CodOrd, True)
            With OrdC
                ' When no order exists for CodOrd, nothing is changed or saved.
                If .Exist = True Then
                    '
                    Dim ListaOrdinerighe As Collection
                    ListaOrdinerighe = New Collection
                    '
                    Dim Riga As OrdiniCliente_Riga
                    ' Product codes are compared case-insensitively. Quantity is added, not
                    ' replaced, and only when IsPronto is True.
                    For Each Riga In .OrdiniCliente_Righe
                        'verifica riga da aggiornare
                        If UCase(Conv(Riga.Prodotto.Art, VariantType.String)) = UCase(Conv(CodProd, VariantType.String)) Then
                            'verifica se prodotto finito a pronto
                            If IsPronto = True Then
                                '
                                'all'Ordine (di prodotto) viene assegnata la quantità prodotta.
                                Dim wQtaPro As New GEA_Quantita
                                wQtaPro = GEAQTA_SetQta(wQtaPro, Qta, Qta_TC)
                                Riga.QtaPro = GEAQTA_Somma(Riga.QtaPro, wQtaPro)
                            End If
                        End If
                        ' Every row is re-added, matching or not, so the rebuilt collection keeps
                        ' all rows in their original order before it replaces
                        ' .OrdiniCliente_Righe.
                        ListaOrdinerighe.Add(Riga)
                    Next
                    .OrdiniCliente_Righe = ListaOrdinerighe
                    '
                    'se è stato fornito il nuovo stato ordine, lo imposta
                    If StatoOrd <> "" Then .Stato = StatoOrd
                    ' A single save writes both the changed rows and the optional new state.
                    .Salva(True, Nothing, Nothing, 0, True)
                End If
            End With
        End If
    End Sub

#End Region

#Region "Matricole"
    ''' <summary>
    ''' Increments a serial code while keeping its layout. Letters and digits are split into two
    ''' runs, and ELAB records the kind of each position (S letter, P digit, space for anything
    ''' else). In Modo 0 the digit run is read as one number, incremented and written back at its
    ''' old width, so the carry crosses letter groups: "A1B9" gives digits "19", then "20", then
    ''' "A2B0". Modo 1 leaves the code unchanged apart from turning other characters into spaces.
    ''' </summary>
    Function Matricole_IncrementaProgressivo(ByVal PRG As String, Optional ByVal Modo As Integer = 0) As String
        'SA='SALDATURA - SZ=COLORE
        'Modo 0=Incrementa progressivo numerico
        Dim AlphaPRG As String = ""
        Dim NumPRG As String = ""
        Dim ELAB As String = ""
        Dim Mode As String = "" '(S) = lettera (P) numero
        ' A code with no digits gives an empty NumPRG, which Conv turns into a number before the
        ' increment.
        For i As Long = 1 To Len(PRG)
            Select Case UCase(Mid(PRG, i, 1))
                Case "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"
                    Mode = "S"
                    AlphaPRG = AlphaPRG & Mid(PRG, i, 1)
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0"
                    Mode = "P"
                    NumPRG = NumPRG & Mid(PRG, i, 1)
                Case Else
                    Mode = " "
            End Select
            ELAB = ELAB & Mode
        Next
        '
        Dim RESPRG As String = ""
        '
        'incrementa progressivo modo 0
        Select Case Modo
            Case 0
                Dim LNumPRG As Long
                Dim StrNumPRG As String
                LNumPRG = Conv(NumPRG, VariantType.Long)
                LNumPRG = LNumPRG + 1
                NumPRG = ConvNSConZero(LNumPRG, Len(NumPRG))
                ' The widening branch below is reached only when PRG is made of digits alone.
                If Len(PRG) <> Len(NumPRG) Then Exit Select
                StrNumPRG = Conv(LNumPRG, VariantType.String)
                ' When the new number has more digits than the old run, the run takes the longer
                ' text and one P is appended to ELAB for each of its digits, so the rebuild has a
                ' position for every digit.
                If Len(StrNumPRG) <= Len(NumPRG) Then Exit Select
                NumPRG = StrNumPRG
                '
                For i As Integer = 1 To Len(NumPRG)
                    ELAB = ELAB & "P"
                Next i
            Case 1
        End Select
        '
        Dim idxA As Long = 0
        Dim idxN As Long = 0
        ' Rebuilds the code by walking ELAB: each S takes the next letter, each P the next digit,
        ' and any other position becomes a space. "AB-12" has ELAB "SS PP" and becomes "AB 13".
        For i As Long = 1 To Len(ELAB)
            Dim Carattere As String
            Carattere = Mid(ELAB, i, 1)
            Select Case Carattere
                Case "S"
                    'lettera
                    idxA = idxA + 1
                    Carattere = Mid(AlphaPRG, idxA, 1)
                Case "P"
                    'numero
                    idxN = idxN + 1
                    Carattere = Mid(NumPRG, idxN, 1)
                Case " "
                    'altro
                    Carattere = " "
            End Select
            RESPRG = RESPRG & Carattere
        Next i
        Matricole_IncrementaProgressivo = RESPRG
    End Function

    ''' <summary>
    ''' Returns the serials from MATRINIZ to MATRFIN, one per line and each ending in vbCrLf.
    ''' Without MATRFIN the last serial is found by incrementing QTA-1 times. An empty MATRINIZ
    ''' gives "".
    ''' </summary>
    Function Matricole_GeneraStringaMatricole(ByVal QTA As Single, ByVal MATRINIZ As String, Optional ByVal MATRFIN As String = "") As String
        If MATRINIZ = "" Then Return ""
        '
        Dim myMTR As String = ""
        Dim listaMTR As String = ""
        '
        If MATRFIN = "" Then
            listaMTR = ""
            myMTR = MATRINIZ
            MATRFIN = MATRINIZ
            '
            'calcola matrice finale
            Dim i As Integer
            ' QTA 3 from "A08" steps to "A09" and then "A10", so MATRFIN becomes "A10".
            For i = 1 To QTA - 1
                myMTR = Matricole_IncrementaProgressivo(myMTR)
                ' This is a string comparison. When an increment does not sort above the previous
                ' serial, a warning is shown and MATRFIN stays at the last serial that did.
                If myMTR > MATRFIN Then
                    MATRFIN = myMTR
                Else
                    Messaggio("Le matricole indicate non sono tutte disponibili !")
                    Exit For
                End If
            Next i
        End If
        listaMTR = listaMTR & MATRINIZ & vbCrLf
        myMTR = MATRINIZ
        Dim idx As Long = 0
        ' MATRINIZ is already in the list. The loop adds increments until one reaches or passes
        ' MATRFIN, so the "A08" example lists A08, A09, A10.
        Do
            idx = idx + 1
            If myMTR >= MATRFIN Then Exit Do
            myMTR = Matricole_IncrementaProgressivo(myMTR)
            listaMTR = listaMTR & myMTR & vbCrLf
        Loop
        Dim Mess As String
        Mess = "Da Mt." & MATRINIZ & " a Mt." & MATRFIN
        '
        Matricole_GeneraStringaMatricole = listaMTR
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Builds the VAT label: the exemption description, with fixed texts for "*C" and "*S" and
    ''' "Esente" when the description is empty. Any error is swallowed and the text built so far is
    ''' returned.
    ''' </summary>
    Function GetDescrizioneIVA(ByVal CodEsenz As String, Optional ByVal PercInded As Single = 0) As String
        Dim RESP As String = ""
        Try
            If Conv(CodEsenz, VariantType.String) <> "" Then
                Dim Ese As Esenzione = GetEsenz(CodEsenz)
                RESP = Ese.Descrizione
                If CodEsenz = "*C" Then RESP = "IVA per cassa"
                If CodEsenz = "*S" Then RESP = "Split Payment"
                If Conv(RESP, VariantType.String) = "" Then RESP = "Esente"
            End If
            ' A non-zero non-deductible percentage replaces the whole label, so 50 gives
            ' "Indetr.50%" even when an exemption code was passed.
            If PercInded <> 0 Then RESP = "Indetr." & Conv(PercInded, VariantType.String) + "%"
        Catch ex As Exception
        End Try
        Return RESP
    End Function

    ''' <summary>
    ''' Fills a Global_DatiAnag from the text read out of a QR code image file. When nothing is
    ''' read, the defaults from SetDefault are returned unchanged.
    ''' </summary>
    Function GetDatiAnagFromQRCode(ByVal NomeFile As String) As Global_DatiAnag
        'prende i dati dall'indirizzo email e dati aggiuntivi al'occorrenza

        Dim ritorno As New Global_DatiAnag

        ritorno.SetDefault()

        Dim wQRStr As String = QrCode_LeggiFile(NomeFile)

        If wQRStr <> "" Then
            'estrae e imposta i parametri in base al Nome
            'campi def. da : https://www.gamma-quanta.com/size-standard-qr-code/
            'e https://web.archive.org/web/20080225153439id_/http://www.anacap.it/doc/standardEVCARD.pdf
            'formato ricevuto es.:
            '{"ver":"3","formatVersion":"1","contentLength":126,"codice":"00A1A14D"
            '"denom":"ROSSI MARIO & FIGLI SNC","ind":"VIA STAZIONE 14","cap":"17054"
            '"com":"PIEVE DI TECO","prov":"IM","pec":"","cod":"0","cf":"","piva":"X01234567890"}DA37=
            ritorno.RagSoc = GetDatiAnagFromQRCode_GetValue(wQRStr, "denom")
            ' Names and addresses longer than 30 characters are split: the first 30 stay in the
            ' main field and the rest go to the second field.
            If Len(ritorno.RagSoc) > 30 Then ritorno.RagSoc2 = Mid(ritorno.RagSoc, 31) : ritorno.RagSoc = Mid(ritorno.RagSoc, 1, 30)
            ritorno.Indi = GetDatiAnagFromQRCode_GetValue(wQRStr, "ind")
            If Len(ritorno.Indi) > 30 Then ritorno.Indi2 = Mid(ritorno.Indi, 31) : ritorno.Indi = Mid(ritorno.Indi, 1, 30)
            ritorno.Zip = GetDatiAnagFromQRCode_GetValue(wQRStr, "cap")
            ritorno.Com = GetDatiAnagFromQRCode_GetValue(wQRStr, "com")
            ritorno.Prov = GetDatiAnagFromQRCode_GetValue(wQRStr, "prov")
            ritorno.Naz = "IT"
            ritorno.EMail = GetDatiAnagFromQRCode_GetValue(wQRStr, "pec")
            ritorno.Fax = GetDatiAnagFromQRCode_GetValue(wQRStr, "cod")
            ritorno.Telefono = GetDatiAnagFromQRCode_GetValue(wQRStr, "cf")
            ritorno.Cell = GetDatiAnagFromQRCode_GetValue(wQRStr, "piva")
        End If

        Return ritorno

    End Function

    ''' <summary>
    ''' Pulls a quoted value for Tag out of JSON-like text with plain string search. Values without
    ''' quotes, such as numbers, are not found and give "".
    ''' </summary>
    Private Function GetDatiAnagFromQRCode_GetValue(ByVal wQRStr As String, ByVal Tag As String) As String
        Dim ritorno As String = ""
        Try
            Dim Dc As String = Chr(34)
            Dim wIniPos As Integer = InStr(wQRStr, Dc & Tag & Dc & ":" & Dc)
            If wIniPos > 0 Then 'cerca TAG : "
                ' The search pattern is a quote, the tag, a quote, a colon and a quote, which is
                ' Len(Tag)+4 characters, so this points at the first character of the value.
                wIniPos = wIniPos + 4 + Len(Tag)
                Dim wEndPos As Integer = InStr(Mid(wQRStr, wIniPos), Dc & ",") 'cerca finale : ",
                Dim wEndPos1 As Integer = InStr(Mid(wQRStr, wIniPos), Dc & "}") 'cerca finale "}
                If wEndPos = 0 Then wEndPos = wEndPos1
                ' The value ends at the nearer of a quote plus comma or a quote plus brace. For
                ' "cap":"17054", this gives 17054. An empty value such as "pec":"" has its end at
                ' offset 1, giving length 0 and "".
                If wEndPos1 > 0 And wEndPos1 < wEndPos Then wEndPos = wEndPos1
                If wEndPos > 0 Then
                    wEndPos = wEndPos - 1
                    ritorno = Mid(wQRStr, wIniPos, wEndPos)
                End If
            End If
        Catch ex As Exception
        End Try
        GetDatiAnagFromQRCode_GetValue = ritorno
    End Function

    ''' <summary>
    ''' Reads the database version from TA_CONFIG once and keeps it in GEA_DB_VERSION. If the read
    ''' fails or finds no row, the value stays "" and the next call tries again.
    ''' </summary>
    Public Function GetDBVersion() As String
        If GEA_DB_VERSION = "" Then
            Try
                Dim R As New DBReader(Nothing, Nothing, "select VALORE from TA_CONFIG WHERE FIELDNAME = 'COMPANY_VDB'")
                If R.Read Then
                    GEA_DB_VERSION = Conv(R.FieldValue("VALORE"), VariantType.String)
                End If
                R.Close()
                R = Nothing
            Catch ex As Exception
            End Try
        End If
        Return GEA_DB_VERSION
    End Function

    ''' <summary>
    ''' Downloads the update package and prepares to run the updater. The result has two elements.
    ''' On success the first is the path of the updater copied into UPDATE and the second its
    ''' argument line (package path, application path, and AUTOSTART(7) when bAUTOSTART is set).
    ''' After any failure both are "".
    ''' </summary>
    Function AlriNo_Update(ByVal bAUTOSTART As Boolean, ByVal showErrorMsg As Boolean) As String()

        Dim wRes(1) As String
        wRes(0) = ""
        wRes(1) = ""

        Dim URL As String = VENDOR_SITE & "/GN_Update.zip"

        'LOCAL UDPADEF FOLDER
        Dim UpdatePath As String = GetAPPLICATION_PATH() & "\UPDATE"
        Dim UpdateFile As String = UpdatePath & "\GN_Update.zip"
        '
        IOPathDelete(UpdatePath)
        Wait(1)
        IOPathCreate(UpdatePath)
        Wait(1)

        If WebDownloadFile(URL, UpdateFile, "Download Aggiornamenti ...") = True Then
            If IOExist(UpdateFile) = True Then
            Else
                'errore : non scaricato
                If showErrorMsg = True Then
                    Messaggio("Operazione fallita" & vbCrLf & UpdateFile & " : " & Traduci("File non trovato"))
                End If
                Return wRes
            End If
        Else
            'errore : non scaricato
            If showErrorMsg = True Then
                Messaggio("Operazione fallita" & vbCrLf & VENDOR_SITE & "/GN_Update.zip non disponibile")
            End If
            Return wRes
        End If

        '
        'verifica presenza GN_Update.exe corretto
        Dim UpdateFilename As String = GetAPPLICATION_PATH() & "\GN_Update.exe"
        If IOExist(UpdateFilename) = True Then
        Else
            'errore : file non presente
            Messaggio("Operazione fallita" & vbCrLf & UpdateFilename & " : " & Traduci("File non trovato"))
            Return wRes
        End If
        '
        'copia GN_Update.exe nella dir. degli aggiornamenti
        Dim NewUpdateFilename As String = UpdatePath & "\GN_Update.exe"
        Call IOFileCopy(UpdateFilename, NewUpdateFilename, True)
        If IOExist(NewUpdateFilename) = True Then
        Else
            'errore : non copiato
            Messaggio("Operazione fallita" & vbCrLf & NewUpdateFilename & " : " & Traduci("File non trovato"))
            Return wRes
        End If
        ' The argument line is built with single spaces, so it depends on neither path containing
        ' spaces.
        wRes(0) = NewUpdateFilename
        wRes(1) = UpdateFile & " " & GetAPPLICATION_PATH()
        If bAUTOSTART = True Then
            wRes(1) = wRes(1) & " AUTOSTART(7)"
        End If

        Return wRes

    End Function

    ''' <summary>
    ''' Replaces GN_Update.exe in the application folder with the online copy, keeping a backup next
    ''' to it.
    ''' </summary>
    Public Function AlriNo_Update_VerificaDisponibilitaNuovaVersioneExe() As Boolean
        Dim URL As String = VENDOR_SITE & "/GN_Update.exe"
        'LOCAL UDPADEF FOLDER
        Dim DirApp As String = GetAPPLICATION_PATH()
        Dim FILEAPP As String = DirApp & "\GN_Update.exe"
        '
        'verifica presenza nuovo file
        Dim NewVEREXE_ONLINE As String
        Dim NewVEREXE_SIZE As Long
        Try
            NewVEREXE_ONLINE = IOFileProperties_FileVersion(FILEAPP)
        Catch ex As Exception
        End Try
        NewVEREXE_SIZE = WebDownloadFile_GetDownloadSize(URL)
        Dim SizeDiff As Long = 0
        Dim OLD_FILE_SIZE As Boolean = True
        If OLD_FILE_SIZE = True Then
            SizeDiff = IOFileProperty_Length(FILEAPP)
        End If

        Dim FILEAPP_OLD As String

        'BACKUP
        FILEAPP_OLD = UCase(FILEAPP)
        ' The backup name comes from the upper-cased path with ".EXE" replaced by "_OLD.EXE".
        FILEAPP_OLD = FILEAPP_OLD.Replace(".EXE", "_OLD.EXE")
        Call IOFileCopy(FILEAPP, FILEAPP_OLD, True)

        ' When the download fails, the backup is copied back over the application's GN_Update.exe.
        If WebDownloadFile(URL, FILEAPP, "Download GN_Update ...") Then
        Else
            'errore operazione fallita
            Call IOFileCopy(FILEAPP_OLD, FILEAPP, True)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Reports new updates by size alone. It returns False only when a local package exists and its
    ''' size equals the online size. A missing local package always gives True.
    ''' </summary>
    Public Function AlriNo_Update_VerificaDisponibilitaNuoviAggiornamenti() As Boolean
        Dim URL As String = VENDOR_SITE & "/GN_Update.zip"
        'LOCAL UDPADEF FOLDER
        Dim UpdatePath As String = GetAPPLICATION_PATH() & "\UPDATE"
        Dim UpdateFile As String = UpdatePath & "\GN_Update.zip"
        '
        'confronta dimensione reale con quella locale
        Dim DownloadSize As Long = WebDownloadFile_GetDownloadSize(URL)
        Dim FileLocSize As Long = 0
        If IOExist(UpdateFile) = True Then
            FileLocSize = IOFileProperty_Length(UpdateFile)
            If DownloadSize = FileLocSize Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Starts from the customer's VAT rate and exemption. The article overrides each one on its
    ''' own: a non-zero rate replaces the rate and a non-empty exemption replaces the exemption, so
    ''' both may come from different sources.
    ''' </summary>
    Public Function GetIVA(ByVal CodCli As String, ByVal CodArt As String, ByVal Controp As String) As GEA_IVA

        'carica articolo
        Dim ART As New Maga(CodArt)

        'carica cliente
        Dim ANG As New Anag(CodCli)

        Dim RITORNO As New GEA_IVA
        With RITORNO
            .PercIVA = ANG.PercIva
            .Esenz = ANG.Esenz
            .PercINDED = 0
            .Omaggio = False

            'verifica se esiste codice iva o esenzione in articolo
            If ART.IVA <> 0 Then .PercIVA = ART.IVA
            If ART.Esenz <> "" Then .Esenz = ART.Esenz

        End With

        GetIVA = RITORNO

    End Function

    ''' <summary>
    ''' On a correct password the user data is loaded before the welcome message, so the message
    ''' reads GBLUSER_DESCRIPTION as it stands after loading.
    ''' </summary>
    Function CaricaUtenteWindows(ByVal User As String, ByVal PWD As String) As Boolean
        Dim Perm As New Permessi(Conv(User, VariantType.String))
        If Perm.PasswordVerify(Conv(PWD, VariantType.String)) = True Then
            Perm.LoadUserData()
            Messaggio(Traduci("Benvenuto") & vbCrLf & GBLUSER_DESCRIPTION)
            Return True
        Else
            Messaggio("Utente non riconosciuto o password errata")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sends the e-mail, then records it among the communications under channel "EM". The record is
    ''' written whatever the send did, because the send's outcome is not checked.
    ''' </summary>
    Function InvioEMail_e_LogComunicazione(ByVal From As String, _
                                           ByVal SendTo As String, _
                                           ByVal Subject As String, _
                                           ByVal Body As String, _
                                           Optional ByVal SMTP As String = "", _
                                           Optional ByVal UserName As String = "", _
                                           Optional ByVal Password As String = "", _
                                           Optional ByVal AttachedFileName As String = "", _
                                           Optional ByVal AutoReceiveInBCC As Boolean = False, _
                                           Optional ByVal ReqMsgConf As Boolean = False, _
                                           Optional ByVal ReqFormPrimaInvio As Boolean = False, _
                                           Optional ByVal BodyFormatHTML As Boolean = False) As Long

        'invia E-Mail di default
        Call InvioEMail(From, _
                        SendTo, _
                        Subject, _
                        Body, _
                        SMTP, _
                        UserName, _
                        Password, _
                        AttachedFileName, _
                        AutoReceiveInBCC, _
                        ReqMsgConf, _
                        ReqFormPrimaInvio, _
                        BodyFormatHTML)

        Dim Rit As Long

        'registra in comunicazioni
        Dim CKey As New Comunicazioni_Chiave
        ' The key takes its defaults first, and then its channel, subject, recipient and today's
        ' date are set.
        CKey.GetKeyDefaultValue()
        CKey.Canale = "EM"
        CKey.Oggetto = Subject
        CKey.IndirizzoDest = SendTo
        CKey.DataCom = Now.Date
        Dim cCOm As New Comunicazioni(CKey)
        ' The customer or supplier is looked up from the recipient address. The SMS version passes
        ' the phone number in the second argument instead.
        cCOm.CliFor = cCOm.GetCodiceCliente(SendTo, "")
        cCOm.CodArt = ""
        Dim Nota As String = ""
        Nota = Nota & "Body : " & Body & vbCrLf
        Nota = Nota & "File Allegati : " & AttachedFileName & vbCrLf
        cCOm.Note = Nota
        cCOm.Salva()

        InvioEMail_e_LogComunicazione = Rit

    End Function

    ''' <summary>
    ''' Sends an SMS (InvioSMS) and records it among the communications, channel "SM", as
    ''' InvioEMail_e_LogComunicazione does for an e-mail. Returns 0.
    ''' </summary>
    Function InvioSMS_e_LogComunicazione(ByVal SMSNumber As String, ByVal Body As String, Optional ByVal Operation As String = "", Optional ByVal Quality As String = "") As Long
        Call InvioSMS(SMSNumber, Body, Operation, Quality)

        Dim CKey As New Comunicazioni_Chiave
        CKey.GetKeyDefaultValue()
        CKey.Canale = "SM"
        CKey.Oggetto = "SMS"
        CKey.IndirizzoDest = SMSNumber
        CKey.DataCom = Now.Date
        Dim cCOm As New Comunicazioni(CKey)
        ' The lookup uses the phone number alone, with an empty address.
        cCOm.CliFor = cCOm.GetCodiceCliente("", SMSNumber)
        cCOm.CodArt = ""
        cCOm.Note = "Body : " & Body & vbCrLf
        cCOm.Salva()

        Return 0
    End Function

End Module
