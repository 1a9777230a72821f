''' <summary>
''' Bank account record in TA_CONTOCORRENTE. Saving it also writes two chart-of-accounts entries
''' whose codes end with this record's code.
''' </summary>
Public Class ContoCorrente
    Inherits ClsB_Base.DBClass

    Private _Codice As String
    Public CC As ClsB_Base.Global.Global_ContiCorrente

    'Costi delle commissioni applicati dalla banca
    Public Comm_RIBA_Att As Double 'RIBA ATT
    Public Comm_Bon_Att As Double 'B.B.  ATT
    Public Comm_RID_Att As Double 'RID   ATT
    Public Comm_RIBA_Pass As Double 'RIBA PASS
    Public Comm_Bon_Pass As Double 'B.B.   PASS
    Public Comm_RID_Pass As Double 'RID    PASS


    ''' <summary>
    ''' An empty code gives a blank record without reading the table.
    ''' </summary>
    Sub New(Optional ByVal CodInput As String = "")
        'Inizializzo le proprietà
        SetPropertiesDefault()

        'Parametri specifici
        If GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08CC_WPF"
            WindowGestione_SoloCampiInGriglia = {"TA_COD", "TA_BANCA", "TA_SPORTELLO", "TA_IBAN"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If

        Table = "TA_CONTOCORRENTE"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "ContoCorrente Codice " & _Codice

        'Se richiesta lettura iniziale
        If _Codice <> "" Then
            ReadTable()
        End If

        ' The IBAN is built from ABI, CAB and account number only when it is empty. A 27-character
        ' IBAN is then read back into those fields, so the IBAN prevails when both are filled.
        If CC.IBAN = "" Then
            CC.GetIban_FromAbiCabCC()
        End If

        ' 27 characters is the Italian IBAN length: country, check digits, CIN, 5-digit ABI,
        ' 5-digit CAB and 12-character account, matching the field sizes below.
        If Len(CC.IBAN) = 27 Then
            CC.GetAbiCabCC_FromIBAN()
        End If
    End Sub


    'Metodo che tratta le chiavi logiche e fisiche
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        'Aggiunge campo chiave
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 5, "Codice")

        'WindowGestione
        WindowGestione_PKey = _Codice
    End Sub

    'Metodo che tratta tutti gli altri campi
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        Dim DescrCoord As String = "Coordinate del conto corrente" & vbCrLf & "Compaiono anche sul flusso CBI"
        TrattaCampi(TIPO, ListFields, "TA_IBAN", CC.IBAN, "", 50, "Codice IBAN" & vbCrLf & DescrCoord)
        TrattaCampi(TIPO, ListFields, "TA_BIC", CC.BIC, "", 16, "Codice BIC/Swift" & vbCrLf & DescrCoord)
        TrattaCampi(TIPO, ListFields, "TA_ABI", CC.Abi, "", 5, "ABI" & vbCrLf & DescrCoord)
        TrattaCampi(TIPO, ListFields, "TA_CAB", CC.Cab, "", 5, "CAB" & vbCrLf & DescrCoord)
        TrattaCampi(TIPO, ListFields, "TA_NUMCC", CC.NumCC, "", 12, "Conto Corrente" & vbCrLf & DescrCoord)
        TrattaCampi(TIPO, ListFields, "TA_BANCA", CC.Banca, "", 30, "Banca" & vbCrLf & DescrCoord)
        TrattaCampi(TIPO, ListFields, "TA_SPORTELLO", CC.Sportello, "", 50, "Sportello" & vbCrLf & DescrCoord)

        Dim DescrComm As String = "Costi delle commissione applicati dalla banca"
        TrattaCampi(TIPO, ListFields, "TA_COMM_RIBA_ATT", Comm_RIBA_Att, 0, 11, "RIBA Att. (Commissioni)" & vbCrLf & DescrComm)
        TrattaCampi(TIPO, ListFields, "TA_COMM_BON_ATT", Comm_Bon_Att, 0, 11, "BB Att. (Commissioni)" & vbCrLf & DescrComm)
        TrattaCampi(TIPO, ListFields, "TA_COMM_RID_ATT", Comm_RID_Att, 0, 11, "RID Att. (Commissioni)" & vbCrLf & DescrComm)
        TrattaCampi(TIPO, ListFields, "TA_COMM_RIBA_PASS", Comm_RIBA_Pass, 0, 11, "RIBA Pass. (Commissioni)" & vbCrLf & DescrComm)
        TrattaCampi(TIPO, ListFields, "TA_COMM_BON_PASS", Comm_Bon_Pass, 0, 11, "BB Pass. (Commissioni)" & vbCrLf & DescrComm)
        TrattaCampi(TIPO, ListFields, "TA_COMM_RID_PASS", Comm_RID_Pass, 0, 11, "RID Pass. (Commissioni)" & vbCrLf & DescrComm)
    End Sub

    'Metodo per eliminare l'oggetto dalla tabella
    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        'Inizializzo le proprietà
        Elimina_Start(LabelValidate)

        'Assegno il codice
        _Codice = CodInput

        'Se richiesta la cancellazione delle dipendenze
        If DeleteDetails Then
            'Non è definita in questo oggetto
        End If

        'Aggiorno l'elenco in memoria di tutti gli oggetti appartenenti a questa classe
        Try
            ' The cached entry is dropped only while DBCLASS_ULTERR is 0. List exceptions are
            ' swallowed, so the returned code comes from Elimina_Stop alone.
            If DBCLASS_ULTERR = 0 Then
                If GetContoCorrente_List.Contains(_Codice) Then GetContoCorrente_List.Remove(_Codice)
            End If
        Catch ex As Exception
            Dim a As String = ""
        End Try

        Return Elimina_Stop(DBCLASS_ULTERR) 'Ritorna il Codice di Errore
    End Function

    'Metodo per salvare l'oggetto sulla tabella
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer
        'Assegno il codice
        If CodInput <> "" Then _Codice = CodInput

        'Inizializzo le proprietà
        Salva_Start(NoVerify, DBM, LabelValidate)

        'Aggiorno l'elenco in memoria di tutti gli oggetti appartenenti a questa classe
        Try
            ' This runs after Salva_Start, so the cache is updated only when this save succeeded.
            If DBCLASS_ULTERR = 0 Then
                ' Removing any existing entry first keeps Add from meeting the same key twice. The
                ' cached item is this object itself.
                If GetContoCorrente_List.Contains(_Codice) Then GetContoCorrente_List.Remove(_Codice)
                GetContoCorrente_List.Add(Me, _Codice)
            End If
        Catch ex As Exception
            Dim a As String = ""
        End Try

        Return Salva_Stop(DBCLASS_ULTERR) 'Ritorna il Codice di Errore
    End Function

    'Metodo che valida i dati della classe
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' The function returns 3 when any message was recorded. Otherwise it falls through and
        ' returns 0.
        ValidateOnError = False
        ValidateError = ""

        'Banca
        If CC.Banca = "" Then ErroreValidazione("Banca mancante")

        'Sportello
        If CC.Sportello = "" Then ErroreValidazione("Sportello Banca mancante")

        'IBan
        If CC.IBAN = "" Then ErroreValidazione("IBAN mancante")
        If ClsB_Base.Global.ControllaIBAN(CC.IBAN) = False Then ErroreValidazione("Cod.IBAN non corretto (non deve contenere spazi)")

        'Ritorno positivo dell'esito della validazione
        If ValidateOnError = True Then Return ErrInt.NoValidate 'Ci sono errori di validazione
    End Function

    'Metodo base che setta alcune proprietà specifiche della classe (eseguito dopo la validazione degli ulteriori dati)
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer 'Comandi da inserire nella classe
        ' An empty code returns 210 before anything is written, because both chart-of-accounts
        ' codes are built from it.
        Dim Conti As LormeTo.Conti

        'Se viene ripristinata un Contro Corrente, il codice può anche essere vuoto
        If _Codice = "" Then
            'Se non ho indicato il codice
            Return ErrInt.DbCommandFailed
        End If

        'Se non ho indicato IBAN, provo a calcolarlo
        If CC.IBAN = "" Then CC.GetIban_FromAbiCabCC()

        'Devono essere sempre compilati e con il formato corretto
        If Len(CC.Abi) <> 5 Then CC.Abi = ClsB_Base.Global.ConvNSConZero(ClsB_Base.Global.Conv(CC.Abi, VariantType.Long), 5)
        ' ABI above and CAB here are rebuilt only when not exactly 5 characters long. A
        ' 5-character value is kept as entered, even if it is not numeric.
        If Len(CC.Cab) <> 5 Then CC.Cab = ClsB_Base.Global.ConvNSConZero(ClsB_Base.Global.Conv(CC.Cab, VariantType.Long), 5)

        'Inizializzo salvataggio del piano dei conti per Banca
        Conti = New Conti(GetGBL_MASTROBANCHE() & _Codice)
        ' The chart entry takes this record's page name and validation setting, with bank and
        ' branch as its descriptions.
        Conti.NomePagina = Me.NomePagina
        Conti.Validate = Me.Validate
        Conti.Descr = CC.Banca
        Conti.DescrAgg = CC.Sportello
        DBCLASS_ULTERR = Conti.Salva()
        ' Code 3 means validation failed, and the entry's message replaces ValidateError under a
        ' heading. Any other positive code is a database error and is returned unchanged.
        If DBCLASS_ULTERR = 3 Then
            'Errore di validazione
            ValidateError = "VALIDAZIONE PIANO DEI CONTI" & ClsB_Base.Global.CRLF
            ValidateError &= "   " & Conti.ValidateError & ClsB_Base.Global.CRLF
            Return DBCLASS_ULTERR
        Else
            If DBCLASS_ULTERR > 0 Then
                'Errore del db
                Return DBCLASS_ULTERR
            End If
        End If

        'Inizializzo salvataggio del piano dei conti Portafogli effetti per Banca
        Conti = New Conti(GetGBL_MASTROPORTAFOGLIOEFFETTI() & _Codice)
        ' The portfolio entry is saved only after the bank entry returned 0.
        Conti.NomePagina = Me.NomePagina
        Conti.Validate = Me.Validate
        Conti.Descr = "PORTAFOGLIO " & CC.Banca
        Conti.DescrAgg = CC.Sportello
        ' Same error handling as above. When both saves return 0, the function ends returning 0.
        DBCLASS_ULTERR = Conti.Salva() 'Salva
        If DBCLASS_ULTERR = 3 Then
            'Errore di validazione
            ValidateError = "VALIDAZIONE PIANO DEI CONTI" & ClsB_Base.Global.CRLF
            ValidateError &= "   " & Conti.ValidateError & ClsB_Base.Global.CRLF
            Return DBCLASS_ULTERR
        Else
            If DBCLASS_ULTERR > 0 Then
                'Errore del db
                Return DBCLASS_ULTERR
            End If
        End If
    End Function
End Class
