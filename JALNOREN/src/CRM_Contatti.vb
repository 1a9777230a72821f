' Maps one row of CRM_CONTATTI, a client contact identified by client code, contact name, date and
' time, onto a DBClass object. The two TrattaLista overrides register each property against its
' column, and ComponiFromJoin adds the contact-type table and client registry that supply the
' description columns. The constructor reads the requested row at once through LeggiCRM_Contatto.
' On save, the object stamps DataUltMod and checks the email. Callers can also delete by key, move
' the appointment with a direct UPDATE, or write the contact out as a one-event ICS calendar file.
Imports ClsB_Base
Imports LormeTo

Public Class CRM_Contatti
    Inherits DBClass

    '*******************************
    ' ** Chiave primaria richiesta per la lettura
    '*******************************
    Private _Chiave As CRM_Contatti_Chiave
    ''' <summary>
    ''' Read-only from outside. Inside the class, the key is replaced by LeggiCRM_Contatto and
    ''' Elimina. SpostaAppuntamento changes its Data and Ora only after its UPDATE succeeds.
    ''' </summary>
    Public ReadOnly Property Chiave() As CRM_Contatti_Chiave
        Get
            Return _Chiave
        End Get
    End Property

    '*******************************
    ' ** Proprieta' normali della tabella
    '*******************************
    Private CliFor_Desc As String 'Cliente associato al contatto, default=CODCLI che clicca
    Public TipoCont As String
    ''' <summary>
    ''' Description of TipoCont taken from TA_CRM_TIPOCONTATTO. It is filled through the joined
    ''' column in TrattaListaCampi and read again directly in InserisciSuCalendario.
    ''' </summary>
    Public TipoCont_Desc As String
    Public Dipendente As String 'addetto alla trattazione
    Public Tel As String
    Public TelCell As String
    Public Email As String
    Public Sede As String
    Public Note_Pre As String 'Eventuali note di inizio trattativa
    Public Note_Post As String 'Eventuali note di fine trattativa
    Public Ricontattare As Boolean 'Da ricontattare

    '**************************************************************************************************************************************
    ' ** Costruttore
    '**************************************************************************************************************************************
    Public Sub New(Key As CRM_Contatti_Chiave, Optional ByVal ClsFather As DBClass = Nothing)

        ' The steps run in a fixed order: base construction, the optional link to the creating
        ' object's transaction, then the table name and description, then defaults. The read by
        ' key comes last, once the object is fully configured.
        Call MyBase.New()

        '** Valorizza eventuale riferimento alla classe che ha creato l'istanza
        If Not ClsFather Is Nothing Then Call MyBase.SetTransactionObject(ClsFather)

        '** Nome della tabella
        Me.Table = "CRM_CONTATTI"

        '** Descrizione dell'oggetto DBClass
        Me.DescrizioneOggettoDBClass = "Appuntamenti"

        '** Inizializza proprieta' della classe
        Call MyBase.SetPropertiesDefault()

        '** Legge la riga del contatto richiesto
        Call LeggiCRM_Contatto(Key)

    End Sub

    '**************************************************************************************************************************************
    ' ** Routine che tratta la decodifica delle chiavi
    '**************************************************************************************************************************************
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' Client code, contact name, date and time make up the composite key. The client name from
        ' AN_ANAG is registered in the same key list.
        Dim Descrizione As String

        '** Cod Cliente
        Call MyBase.TrattaCampi(TIPO, Me.ListPrimaryKeys, "CRM_CODCLI", Me._Chiave.CliFor, Me._Chiave.CliFor, 5, _
                                "Cod.Cliente" & vbCrLf & "Azienda cliente che ha eseguito la chiamata o richiesto di essere contattata" _
                                , , , False, False)
        ' AN_RAGSOC belongs to AN_ANAG, which ComponiFromJoin joins on CRM_CODCLI = AN_COD. That
        ' join is what gives this column a source.
        Call MyBase.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AN_RAGSOC", Me.CliFor_Desc, , 30, "Cliente", "AN_ANAG", , True, False)
        Call MyBase.TrattaCampi(TIPO, Me.ListPrimaryKeys, "CRM_NOMECONTATTO", Me._Chiave.NomeContatto, Me._Chiave.NomeContatto, 30, _
                                "Nome Contatto" & vbCrLf & "Nome della persona di riferimento operante presso l'azienda cliente" _
                                , , , False, False)

        '** Data, Ora
        Descrizione = "Data e Ora in cui è avvenuto il contatto"
        ' Date and time share one description text, so only their captions differ.
        Call MyBase.TrattaCampi(TIPO, Me.ListPrimaryKeys, "CRM_DATA", Me._Chiave.Data, Me._Chiave.Data, 10, "Data" & vbCrLf & Descrizione, , , False, False)
        Call MyBase.TrattaCampi(TIPO, Me.ListPrimaryKeys, "CRM_ORA", Me._Chiave.Ora, Me._Chiave.Ora, 5, "Ora" & vbCrLf & Descrizione, , , False, False)

    End Sub

    '**************************************************************************************************************************************
    ' ** Routine che tratta la lista dei campi
    '**************************************************************************************************************************************
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        '** Addetto alla trattazione
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "CRM_DIPENDENTE", Me.Dipendente, , 20, "Addetto" & vbCrLf & "Addetto che ha eseguito/ricevuto il contatto", , , False, False)
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "CRM_TIPOCONT", Me.TipoCont, , 5, "Tipo Contatto" & vbCrLf & "Canale di comunicazione utilizzato", , , False, False)
        ' TA_DESCRI belongs to TA_CRM_TIPOCONTATTO, which ComponiFromJoin joins on CRM_TIPOCONT =
        ' TA_COD.
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.TipoCont_Desc, , 30, "Descr.Tipo", "TA_CRM_TIPOCONTATTO", , True, False)

        '** Contatto, ref. personali ecc
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "CRM_TEL", Me.Tel, , 30, "Telefono" & vbCrLf & "Riferimento telefono fisso", , , False, False)
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "CRM_TELCELL", Me.TelCell, , 30, "Cellulare" & vbCrLf & "Riferimento telefono mobile", , , False, False)
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "CRM_EMAIL", Me.Email, , 90, "Email" & vbCrLf & "Indirizzo email o altro riferimento", , , False, False)

        '** Campo LUOGO (solo per appuntamenti fisici)
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "CRM_SEDE", Me.Sede, , 32000, "Sede incontro" & vbCrLf & "Sede in cui avvenuto l'incontro fisico o altri riferimenti di luogo", , , False, False)

        '** NoteGeneriche
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "CRM_NOTE_PRE", Me.Note_Pre, , 32000, "Note Prima" & vbCrLf & "Note preliminari emersi all'inizio del contatto", , , False, False)
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "CRM_NOTE_POST", Me.Note_Post, , 32000, "Note Dopo" & vbCrLf & "Disposizioni finali o altre note con cui si è terminato il contatto", , , False, False)
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "CRM_RICONTATTARE", Me.Ricontattare, True, 10, "Da Contattare" & vbCrLf & "Il cliente ha chiesto di essere ricontattato", , , False, False)
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "CRM_OPERATORE", Me.Operatore, , 2, "", , , False, False)
        ' DATAULTMOD is also set to Now in Salva_SettaProprietaClasse, so a save records the
        ' current moment.
        Call MyBase.TrattaCampi(TIPO, Me.ListFields, "DATAULTMOD", Me.DataUltMod, Now, 10, "Data Ult.Mod.", , , False, False)

    End Sub

    '**************************************************************************************************************************************
    ' ** Costruisce INNER CLAUSE   [facoltativo - solo in caso serva la clausola ]
    '**************************************************************************************************************************************
    Public Overrides Function ComponiFromJoin() As String
        ' Builds the FROM clause step by step. It starts from CRM_CONTATTI and passes the growing
        ' text through the base helper twice, once for the contact-type table and once for the
        ' client registry, each with its join condition. Only after both calls is "FROM " placed
        ' in front.
        Dim Temp As String

        Temp = Me.Table
        Temp = MyBase.ComponiFromJoin_TestLinkTable_Master(Temp, "TA_CRM_TIPOCONTATTO", Me.Table & ".CRM_TIPOCONT = TA_CRM_TIPOCONTATTO.TA_COD")
        Temp = MyBase.ComponiFromJoin_TestLinkTable_Master(Temp, "AN_ANAG", Me.Table & ".CRM_CODCLI = AN_ANAG.AN_COD")
        Temp = "FROM " & Temp

        Return Temp

    End Function

    '**************************************************************************************************************************************
    ' ** Routine di lettura
    '**************************************************************************************************************************************
    Public Sub LeggiCRM_Contatto(Key As CRM_Contatti_Chiave)

        ' Each key part is converted to its expected type before it is stored. Data becomes a
        ' Date, and the other parts become strings.
        Key.CliFor = Conv(Key.CliFor, VariantType.String)
        Key.NomeContatto = Conv(Key.NomeContatto, VariantType.String)
        Key.Data = Conv(Key.Data, VariantType.Date)
        Key.Ora = Conv(Key.Ora, VariantType.String)

        ' The key is stored first so that ReadTable runs on the normalized values just assigned.
        Me._Chiave = Key
        Call MyBase.ReadTable()

    End Sub

    '**************************************************************************************************************************************
    ' ** Routine che setta le proprieta' CALCOLATE della classe
    '**************************************************************************************************************************************
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        ' Only the modification timestamp is computed here. The function has no Return, so Visual
        ' Basic yields 0.
        Me.DataUltMod = Now

    End Function

    '**************************************************************************************************************************************
    ' ** Routine che valida la classe
    '**************************************************************************************************************************************
    Protected Overrides Function Salva_ValidaClasse() As Integer

        ' ValidateOnError is tested at the end of this function, so it and the message are cleared
        ' first. Otherwise a result left over from an earlier save could carry into this one.
        Me.ValidateOnError = False
        Me.ValidateError = ""

        If ControllaEmail(Me.Email) = False Then
            '** Errore di validazione
            Call Me.ErroreValidazione("Indirizzo EMail non corretto (non deve contenere spazi)")
        End If

        ' If any check flagged an error, the function returns ErrInt.NoValidate. Otherwise it ends
        ' without a Return and yields 0.
        If Me.ValidateOnError Then
            Return ErrInt.NoValidate
        Else
        End If

    End Function

    Public Overloads Function Elimina(Key As CRM_Contatti_Chiave) As Integer
        ' The given key replaces the current one before the base deletion runs, so the delete acts
        ' on that key.
        Me._Chiave = Key
        Return MyBase.Elimina()
    End Function

    Public Function SpostaAppuntamento(ByVal DataNew As Date, ByVal OraNew As String) As Boolean
        Dim Note As String
        Dim Temp As String

        ' The note records the old date, plus the old time only when one is set. For example, an
        ' old time of "10:30" yields "Spostato dal <old date> ore 10:30" followed by CRLF.
        Note = "Spostato dal " + Conv(Me._Chiave.Data, VariantType.String)
        If Conv(Me._Chiave.Ora, VariantType.String) <> "" Then Note = Note + " ore " + Conv(Me._Chiave.Ora, VariantType.String)
        Note = Note & vbCrLf
        ' One UPDATE sets the new date and time and puts the note in front of the existing
        ' CRM_NOTE_POST text. It uses CONCAT on MySQL-like databases and + elsewhere. The WHERE
        ' clause comes from GeneraWherePK while the object still holds the old date and time.
        Temp = "UPDATE " & Me.Table & " SET CRM_DATA = " & DBFunct.CSQL(DataNew, ConvSQL.Data) & ", CRM_ORA = " & DBFunct.CSQL(OraNew) & _
            ", CRM_NOTE_POST = " & If(DBFunct.GetTipo_IsMySqlLike, "CONCAT(" & DBFunct.CSQL(Note) & ", CRM_NOTE_POST) ", DBFunct.CSQL(Note) & " + CRM_NOTE_POST ") & Me.GeneraWherePK(False)

        ' A result of 0 from ExecuteSQL counts as success. Only then do the in-memory key and
        ' Note_Post change, so a failed update leaves the object exactly as it was.
        If DBFunct.ExecuteSQL(Temp) = 0 Then
            Me._Chiave.Data = DataNew
            Me._Chiave.Ora = OraNew
            Me.Note_Post = Note & Me.Note_Post
            Return True
        Else
            Return False
        End If

    End Function

    Public Sub InserisciSuCalendario(ByVal IntEst As String)

        Dim Titolo As String
        Dim Descrizione As String
        Dim Luogo As String
        Dim COMPANY_EMAIL As String
        Dim Date_Event As Date
        Dim Arr() As Calendar_WriteEvent

        ' The title is the translated word for contact followed by the contact-type description,
        ' which is read fresh from TA_CRM_TIPOCONTATTO for the current TipoCont.
        Titolo = Traduci("Contatto", GlobalLanguage.ITA)
        Descrizione = ""
        Luogo = ""
        Me.TipoCont_Desc = Conv(DBFunct.LeggiTabella("TA_CRM_TIPOCONTATTO", "WHERE TA_COD = " & DBFunct.CSQL(Me.TipoCont, ConvSQL.Stringa), "TA_DESCRI"), VariantType.String)
        Titolo = Titolo + " " + Conv(Me.TipoCont_Desc, VariantType.String)
        Descrizione = Titolo + " -> " + Conv(Me.Chiave.NomeContatto, VariantType.String)
        ' With IntEst "E", the description names the employee instead of the contact person. If no
        ' employee is set, it falls back to the bare title.
        If IntEst = "E" Then
            If Conv(Me.Dipendente, VariantType.String) <> "" Then
                Descrizione = Titolo + " -> " + Conv(Me.Dipendente, VariantType.String)
            Else
                Descrizione = Titolo
            End If
        End If
        Luogo = Conv(Me.Sede, VariantType.String)

        ' The company email is the default recipient. With "E", the contact's own Email wins; if
        ' that is empty, the client registry email is used when present. Otherwise the employee's
        ' registry email is used, when found.
        COMPANY_EMAIL = GetCOMPANY_EMAIL()
        If IntEst = "E" Then
            'Cerca l'email dell'anagrafica, se è già associata usa quella
            If Me.Email <> "" Then
                COMPANY_EMAIL = Me.Email
            Else
                Dim A As AnagRead
                A = Gea.GetAnagRead(Me.Chiave.CliFor)
                If A.Exist Then
                    If A.DatiAnag.EMail <> "" Then COMPANY_EMAIL = A.DatiAnag.EMail
                End If
            End If
        Else
            'Una persona all'interno dell'azienda, si prende l'indirizzo di quest'ultima
            If Me.Dipendente <> "" Then
                Dim CodDipen As String
                ' The employee code is found by matching the stored Dipendente text against
                ' AN_COGNOME in CA_ANAG. The registry is then loaded with that code.
                CodDipen = Conv(DBFunct.LeggiTabella("CA_ANAG", "WHERE AN_COGNOME = " & DBFunct.CSQL(Me.Dipendente), "AN_COD"), VariantType.String)
                Dim D As LormeTo.Dipendente
                D = New LormeTo.Dipendente(CodDipen, False)
                If D.Exist Then
                    If D.DatiAnag.EMail <> "" Then COMPANY_EMAIL = D.DatiAnag.EMail
                End If
            End If
        End If

        ' The event start combines the key's date and time into a single Date.
        Date_Event = ConvDataOra_D(Me.Chiave.Data, Me.Chiave.Ora)

        ' A one-element array is built because Calendar_WriteFileICS takes an array of events, and
        ' this call writes just this contact.
        ReDim Arr(0)
        Call Arr(0).SetDefault(Date_Event, 0, 0, Titolo, Descrizione, Luogo)

        Call Calendar_WriteFileICS(Arr, COMPANY_EMAIL)

    End Sub

End Class

Public Structure CRM_Lavorazioni_Chiave
    Public CliFor As String
    Public DataOraIn As Date

    ''' <summary>
    ''' Returns a fresh key with an empty client code and the current time. It ignores the fields of
    ''' the instance it is called on.
    ''' </summary>
    Public Function GetKeyDefaultValue() As CRM_Lavorazioni_Chiave
        Dim Key As CRM_Lavorazioni_Chiave
        Key.CliFor = ""
        Key.DataOraIn = Now
        Return Key
    End Function

End Structure
