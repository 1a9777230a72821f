' Handles entry and checking of the identification code and the registration e-mails tied to it.
' VerificaCodiceIdentificazione asks GeaPRM whether the stored code is valid. If it is not, it
' either offers the registration help dialog or prompts for a new code, normalises it, and on
' success saves the configuration and reimports the database structure. The e-mail routines start
' from the company data text built by VerificaCodiceIdentificazione_GetDatiAnag and pass it to
' InvioEMail_Form. AttivaPremiumPack writes the same globals, APPLICATION_CODIDENT and
' APPLICATION_OPTIONAL_FUNCTION, from a coupon that can be prefilled from COUPON.TXT.
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports LormeTo
Imports LormeTo.Gea
Imports ClsB_Base.IO
Imports ALRINO


Public Module GeaForm
    ''' <summary>
    ''' Ultimo controllo sulla licenza
    ''' </summary>
    Public GEAFORM_ORAVERIFICA_LICENZA As Date = Now

    ''' <summary>
    ''' Verifica il codice di identificazione
    ''' </summary>
    Public Sub VerificaCodiceIdentificazione(Optional ByVal ShowMsg As Boolean = False)
        Dim XX As String

        ' Nothing happens when the stored code already passes the check.
        If GeaPRM.IsValid_CodiceIdentificazione() = False Then
            ' Both code fields blank counts as never registered, so no prompt is shown; the help
            ' dialog appears only when ShowMsg is true, which keeps background checks silent.
            If (Conv(APPLICATION_CODIDENT) = "" And Conv(APPLICATION_OPTIONAL_FUNCTION) = "") Then
                If ShowMsg Then
                    VerificaCodiceIdentificazione_RichiestaAiutoPerRegistrazione()
                End If
            Else
                XX = Wpf_InputBox("Codice di Identificazione non valido" & vbCrLf & "Inserisci Codice di Identificazione", "", "", False)
                XX = CStr(Conv(XX))
                ' Only the first nine characters form the identification code, while the whole
                ' entry is kept in APPLICATION_OPTIONAL_FUNCTION.
                APPLICATION_CODIDENT = Mid(XX, 1, 9)
                ' A GN5 prefix whose fourth character is not 0 has that character replaced by 0,
                ' e.g. "GN5123456" becomes "GN50" & "23456" = "GN5023456", still nine characters.
                If Mid(APPLICATION_CODIDENT, 1, 3) = "GN5" And Mid(APPLICATION_CODIDENT, 4, 1) <> "0" Then
                    APPLICATION_CODIDENT = "GN50" & Mid(APPLICATION_CODIDENT, 5)
                End If
                APPLICATION_OPTIONAL_FUNCTION = XX

                ' The check runs again only after the new values are placed in the globals.
                If GeaPRM.IsValid_CodiceIdentificazione() Then
                    ' The module code is asked for only when one already exists, and that value
                    ' prefills the box.
                    If APPLICATION_OPTIONAL_MODULE <> "" Then
                        APPLICATION_OPTIONAL_MODULE = Wpf_InputBox("Inserisci codice Moduli", "", APPLICATION_OPTIONAL_MODULE, False)
                    End If
                    ' The new code is saved before the structure import runs, and GEA_DB_VERSION
                    ' is cleared only after that import.
                    SaveConfig()
                    FormGestioneToolsStrutturaDB("IMPORTSTRUCT")
                    GEA_DB_VERSION = ""
                Else
                    ' On this path the rejected entry stays in the globals, but SaveConfig is not
                    ' called.
                    Messaggio("Il codice inserito non è valido. Se si possiede un codice di identificazione valido, terminare il processo e ripetere l'operazione", "", True, False, False)
                    VerificaCodiceIdentificazione_RichiestaAiutoPerRegistrazione()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Restituisce la stringa con i dati anagrafici associati alla richiesta di registrazione
    ''' </summary>
    Private Function VerificaCodiceIdentificazione_GetDatiAnag() As String
        ' Builds CRLF-separated plain text: company name, address, city line, contacts and tax
        ' codes, then the current date, software name and version. Both e-mail routines start from
        ' it.
        Dim XX As String = ""

        XX &= "Alla C.A. del team di " & APPLICATION_NAME & vbCrLf
        XX &= vbCrLf
        XX &= "Ragione sociale : " & GetCOMPANY_NAME() & vbCrLf
        XX &= "   " & GetCOMPANY_ADDRESS() & vbCrLf
        XX &= "   " & GetCOMPANY_CAP() & " " & GetCOMPANY_CITY() & " (" & GetCOMPANY_PROV() & ")" & vbCrLf
        XX &= "Email : " & GetCOMPANY_EMAIL() & vbCrLf
        XX &= "Web : " & GetCOMPANY_SITE() & vbCrLf
        XX &= "Partita IVA : " & GetCOMPANY_PIVA() & vbCrLf
        XX &= "Codice Fiscale : " & GetCOMPANY_CFISC() & vbCrLf
        XX &= "Settore : " & GetCOMPANY_SETTORE() & vbCrLf
        XX &= "Telefono : " & GetCOMPANY_TEL() & vbCrLf
        XX &= "Fax : " & GetCOMPANY_FAX() & vbCrLf
        XX &= vbCrLf
        XX = XX + "Data : " + Conv(Now) + vbCrLf
        XX &= "Software : " & APPLICATION_NAME & vbCrLf
        XX &= "Versione : " & APPLICATION_NAME_VERSION & " " & APPLICATION_VERSION & APPLICATION_VERSION_INT_REVISION & vbCrLf
        XX &= vbCrLf

        Return XX
    End Function

    ''' <summary>
    ''' Esegue la registrazione attraverso l'invio di una richiesta codice
    ''' </summary>
    Public Sub VerificaCodiceIdentificazione_EseguiRegistrazione()
        Dim MSG As String


        MSG = VerificaCodiceIdentificazione_GetDatiAnag()

        ' Because Or does not short-circuit, IsPremiumVersion is always called; the purchase
        ' paragraphs are added when it returns false, when the code is empty or when it equals the
        ' listed literal.
        If Not GeaPRM.IsPremiumVersion(False, False, "VerificaCodiceIdentificazione_EseguiRegistrazione") Or APPLICATION_CODIDENT = "" Or APPLICATION_CODIDENT = "GN5099999" Then
            ' The services page is opened before the request text is written.
            ExecuteWinCmd(VENDOR_SITE_SERVICES & "#ASSANN", "", False, True)

            MSG &= "Desidero attivare il servizio PREMIUM PACK secondo modalità e costi indicati alla pagina " & VENDOR_SITE_SERVICES & "#ASSANN" & vbCrLf
            MSG &= "Visti i riferimenti bancari alla pagina " & VENDOR_SITE_PAYMENTS & " e avendo versato l'importo indicato nella pagina dei servizi, di cui allego copia ed estremi del pagamento, avrò diritto a ricevere il codice di identificazione e tutti i servizi e le agevolazioni comprese fino al 31 Dicembre c.a. " & vbCrLf
            MSG &= vbCrLf
            MSG &= "Si richiede invio fattura con ritenuta d'acconto intestata a : " & vbCrLf
            MSG &= "    STESSI DATI DI REGISTRAZIONE" & vbCrLf
            MSG &= "" & vbCrLf
        End If

        MSG &= "Desidero iscrivermi alla newsletter per ricevere informazioni e offerte relative a AlriNo. Resta inteso che in qualunque momento potrò richiederne la cancellazione." & vbCrLf
        MSG &= "" & vbCrLf
        MSG &= "Dichiaro espressamente il consenso al trattamento dei dati personali per comunicazioni commerciali relative a " & APPLICATION_NAME & " e altri prodotti collegati (l.196/2003) " & vbCrLf
        MSG &= "" & vbCrLf

        ' Encoding runs once, after every paragraph has been appended.
        MSG = HTML_MyEncode(MSG)

        InvioEMail_Form(VENDOR_EMAIL, "Registrazione", MSG, "info@vendor.example", "")

    End Sub

    ''' <summary>
    ''' Richiesta di aiuto per eseguire la registrazione
    ''' </summary>
    Private Sub VerificaCodiceIdentificazione_RichiestaAiutoPerRegistrazione()
        Dim MSG As String

        ' The clone flag or the "___" company name ends the routine before any dialog appears.
        If VENDOR_GEANETCLONE Then
            Exit Sub
        ElseIf COMPANY_NAME = "___" Then
            Exit Sub
        End If

        ' The result is discarded, and the call is made before the test database exit, so it runs
        ' in that case too.
        GeaPRM.IsTrialVersion(False)

        If VENDOR_DATABASEDITEST Then Exit Sub

        MSG = ""
        MSG &= Traduci(APPLICATION_NAME & " può essere utilizzato e ridistribuito liberamente anche senza avere eseguito la registrazione") & vbCrLf
        MSG &= "" & vbCrLf
        MSG &= Traduci("Il codice di Identificazione che abilita le funzioni PREMIUM viene rilasciato a chi ha attivato servizio Premium Pack ")
        MSG &= Traduci("oppure ha contribuito alla crescita del progetto attraverso analisi, sviluppo, beta test o personalizzazioni.") & vbCrLf
        MSG &= "" & vbCrLf
        MSG &= Traduci("Si vuole essere contattati senza impegno da personale qualificato per ricevere maggiori informazioni relative a AlriNo ?")

        ' No is the default button; only an explicit Yes sends a message.
        If Wpf_MessageBox(MSG, APPLICATION_NAME & " : Registrazione non eseguita", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.No, False, False) = System.Windows.Forms.DialogResult.Yes Then
            ' The dialog text is replaced by the company data, and the current user name is then
            ' added.
            MSG = VerificaCodiceIdentificazione_GetDatiAnag()

            MSG &= vbCrLf
            MSG &= "User : " & GBLUSER_NAME & vbCrLf
            MSG &= vbCrLf
            MSG &= Traduci("Desidero ricevere senza impegno maggiori informazioni riguardanti l'uso di " & UCase(APPLICATION_NAME)) & vbCrLf

            InvioEMail_Form(VENDOR_EMAIL, Traduci("Richiesta Informazioni"), MSG, "info@vendor.example", "")
        End If

    End Sub

    ''' <summary>
    ''' Consente di inserire il codice Premium Pack
    ''' </summary>
    Public Sub AttivaPremiumPack()
        Dim tXX As String = ""
        Dim tCoupon As String = ""
        Dim tF_NAME As String

        'Cerca file Cliente
        tF_NAME = APPLICATION_PATH & "\COUPON.TXT"

        'Carica File Cliente
        If IOExist(tF_NAME) Then
            Dim tZ() As String
            tZ = IOReadTextFile(tF_NAME, False)
            ' The first line of COUPON.TXT prefills the coupon, and a second line, if present, is
            ' placed at the top of the prompt.
            If tZ.Count > 0 Then tCoupon = Conv(tZ(0))
            If tZ.Count > 1 Then tXX = tXX + Conv(tZ(1)) + vbCrLf
        End If

        'Messaggio
        tXX &= "Inserire il codice Premium Pack" & vbCrLf
        tXX &= vbCrLf
        tXX &= "Se non si dispone del codice è possibile richiederlo" & vbCrLf & _
                "eseguendo la registrazione del software" & vbCrLf & _
                "o facendone richiesta a " & VENDOR_EMAIL
        tCoupon = Wpf_InputBox(tXX, "", tCoupon, False)
        tCoupon = CStr(Conv(tCoupon))

        ' A coupon is accepted only if it starts with "GN" and is longer than 16 characters. It
        ' gets the same nine-character cut and GN5 normalisation as VerificaCodiceIdentificazione,
        ' but no GeaPRM check is made here.
        If Mid(tCoupon, 1, 2) = "GN" And Len(tCoupon) > 16 Then
            APPLICATION_CODIDENT = Mid(tCoupon, 1, 9)
            If Mid(APPLICATION_CODIDENT, 1, 3) = "GN5" And Mid(APPLICATION_CODIDENT, 4, 1) <> "0" Then
                APPLICATION_CODIDENT = "GN50" & Mid(APPLICATION_CODIDENT, 5)
            End If
            APPLICATION_OPTIONAL_FUNCTION = tCoupon
            SaveConfig()

            ' The coupon file is deleted only after the configuration has been saved, so it does
            ' not prefill the next prompt.
            IOKill(tF_NAME, True, False)

            Messaggio("Codice Premium Pack inserito", "", True, False, False)
        Else
            ' An empty or cancelled entry exits without a message, and any other rejected entry
            ' reports that the code is invalid.
            If Conv(tCoupon) = "" Then Exit Sub

            Messaggio("Codice Premium Pack non valido", "", True, False, False)
        End If

    End Sub

End Module
