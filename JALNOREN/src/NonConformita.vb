Imports System.Net.Mail
Imports ClsB_Base
Imports LormeTo


Public Class NonConformita
    Inherits DBClass
    Private CollSconti As Collection = Nothing
    ''' <summary>
    ''' Key of the record, stored in CA_CODICE and exposed read-only through IdNonConf. It is set by
    ''' the constructor, by Salva (explicit id, or a progressive when empty or "*INS*") and by
    ''' Elimina before deleting.
    ''' </summary>
    Private _IdNonConf As String
    ''' <summary>
    ''' Name of the reporting person, up to 50 characters (width of CA_OPER).
    ''' GetMittenteFromUtenteWindows fills it from the Windows user and then replaces it with the
    ''' collaborator's name once a code is found.
    ''' </summary>
    Public Oper As String
    Public Mittente As String
    Public DataSegn As Date

    Public TipoNC As String
    Public TipoNC_Desc As String

    Public Destinatario As String
    Public Destinatario_Desc As String

    Public CliFor As String
    Public DescFor As String

    Public Art As String
    Public ArtDesc As String

    Public Matricola As String

    Public RifCliente As String

    ''' <summary>
    ''' Until a solution is recorded, this and DataRiapert hold the default #1/1/1901# given in
    ''' TrattaListaCampi.
    ''' </summary>
    Public DataSoluz As Date
    Public NoteSoluz As String
    ''' <summary>
    ''' Despite its name, this maps to CA_CHIUSO, labelled as a partial closure. Full closure is
    ''' ChiusuraVerificata, and only that flag stops SpedisciEmail from sending mail.
    ''' </summary>
    Public Chiuso As Boolean

    Public DataRiapert As Date
    Public NoteRiapert As String
    Public ChiusuraVerificata As Boolean

    Public Ore As Single
    Public Mattina_Pomeriggio As Integer
    ''' <summary>
    ''' Snapshot of the three note fields. SpedisciEmail compares against it to decide whether
    ''' anything changed and whether the record is new. The constructor takes it after loading, and
    ''' Salva refreshes it after a successful save.
    ''' </summary>
    Public Read_RifCliente As String
    Public Read_NoteSoluz As String
    Public Read_NoteRiapert As String
    ''' <summary>
    ''' Column captions used in TrattaListaCampi. The constructor swaps in alternative wording for
    ''' one specific company, so these values must stay set before the field list is processed.
    ''' </summary>
    Public LblMatricola As String = "Matricola"
    Public LblNoteSoluz As String = "Note Risoluzione Problema"
    Public LblNoteRiapert As String = "Note Riapertura Problema"

    Public Sub New(Optional IdNonConf As String = "", Optional ClsFather As DBClass = Nothing)
        MyBase.New()
        If ClsFather IsNot Nothing Then
            ' The parent's transaction is attached before ReadTable, so the load runs inside that
            ' transaction.
            Call Me.SetTransactionObject(ClsFather)
        End If
        MyBase.SetPropertiesDefault()
        Table = "CRM_DIFETTI"
        _IdNonConf = IdNonConf
        If _IdNonConf <> "" Then
            ' No read happens when no id is given. The snapshot below then copies whatever the
            ' fields hold, so a new record starts with an unchanged-notes baseline.
            Call ReadTable()
        End If
        Read_RifCliente = RifCliente
        Read_NoteSoluz = NoteSoluz
        Read_NoteRiapert = NoteRiapert
        '---------------------------
        If UCase(Mid(GetCOMPANY_NAME(), 1, 15)) = "MORETTI LUCIANO" Then
            LblMatricola = "Window/Versione"
            LblNoteSoluz = "Soluz.Operativa"
            LblNoteRiapert = "Soluzione"
        End If
        '---------------------------
        DescrizioneOggettoDBClass = "Difetti di Produzione" & _IdNonConf
    End Sub

    Protected Overrides Sub TrattaListaChiavi(TIPO As TipoTrattaCampi)
        ' Each TrattaCampi call binds one column to one field. It passes the default value, a
        ' width and a caption, where the text before VbCrLf is the short label and the rest is the
        ' description. The same calls serve every TipoTrattaCampi mode, so the order and binding
        ' here define both reading and writing.
        Call Me.TrattaCampi(TIPO, ListPrimaryKeys, "CA_CODICE", _IdNonConf, "", 10, _
                            "Cod.Difetto" & VbCrLf & _
                            "Codice di riferimento interno del Difetto" & VbCrLf & _
                            "Se non inserito assume un codice progressivo" _
                            )
    End Sub

    Protected Overrides Sub TrattaListaCampi(TIPO As TipoTrattaCampi)
        ' A new record's report date defaults to Now, which already satisfies the later-than-2001
        ' check in Salva_ValidaClasse.
        Call Me.TrattaCampi(TIPO, ListFields, "CA_DATA_SEGN", DataSegn, Now, 10, _
                            "Data Segnalazione" & VbCrLf & _
                            "Data in cui è stato riscontrato e segnalato il difetto o la non conformità" _
                            )
        Dim strx As String = "Addetto che ha riscontrato il difetto o la non conformità" & VbCrLf & _
                            "Se l'operatore non viene riconosciuto occorre valorizzare la cella 'Utente Windows' nella tabella 'Collaboratori'"
        Call Me.TrattaCampi(TIPO, ListFields, "CA_MITTENTE", Mittente, "", 7, _
                            "Cod.Mittente" & VbCrLf & strx _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "CA_OPER", Oper, "", 50, _
                            "Mittente" & VbCrLf & strx _
                            )
        Dim stry As String = "Addetto preposto alla risoluzione del problema"
        Call Me.TrattaCampi(TIPO, ListFields, "CA_DESTINATARIO", Destinatario, "", 7, _
                            "Cod.Destinatario" & VbCrLf & stry _
                            )
        ' The three description columns (AN_COGNOME, TA_DESCRI, MA_DESCRI) name their source
        ' tables and pass True. Those table names must match the joins built in ComponiFromJoin,
        ' or the columns cannot be resolved.
        Call Me.TrattaCampi(TIPO, ListFields, "AN_COGNOME", Destinatario_Desc, "", 20, _
                            "Collaboratore Destinatario" & VbCrLf & stry, _
                            "CA_ANAG", , True _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "CA_TIPO", TipoNC, "", 2, _
                            "Cod.Tipo Difetto" & VbCrLf & _
                            "Tipo del difetto o della non conformità riscontrata" _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "TA_DESCRI", TipoNC_Desc, "", 13, "Tipo Difetto", "TA_CRM_TIPODIFETTO", , True)
        Dim strz As String = "Azienda cliente presso la quale è stato riscontrato il problema"
        Call Me.TrattaCampi(TIPO, ListFields, "CA_CODCLI", CliFor, "", 10, _
                            "Cod.Cliente" & VbCrLf & strz _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "CA_DESCCLI", DescFor, "", 50, _
                            "Cliente" & VbCrLf & strz _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "CA_ART", Art, "", 18, _
                            "Cod.Articolo" & VbCrLf & _
                            "Prodotto sul quale è stato riscontrato il problema" _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "MA_DESCRI", ArtDesc, "", 20, "Articolo", "MA_ANAG", , True)
        Call Me.TrattaCampi(TIPO, ListFields, "CA_MATRICOLA", Matricola, "", 50, _
                            LblMatricola & VbCrLf & _
                            "Matricola sulla quale è stato riscontrato il problema" _
                            )
        ' The declared width is 32000, but Salva_ValidaClasse rejects more than 2000 characters
        ' for this field and both other note fields.
        Call Me.TrattaCampi(TIPO, ListFields, "CA_RIFCLIENTE", RifCliente, "", 32000, _
                            "Note Difetto" & VbCrLf &
                            "Segnalazione delle non conformità riscontrate dal cliente o dall'addetto mittente" _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "CA_DATA_SOLUZ", DataSoluz, #1/1/1901#, 10, _
                            "Data Chiusura Difetto" & VbCrLf & _
                            "Data in cui il difetto è stato risolto" _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "CA_NOTE_SOLUZ", NoteSoluz, "", 32000, _
                            LblNoteSoluz & VbCrLf &
                            "Soluzioni adottate o Note relative alla chiusura del difetto" _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "CA_CHIUSO", Chiuso, False, 5, _
                            "Parziamente Chiuso" & VbCrLf &
                            "Indica che è stata trovata una soluzione solo parziale" _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "CA_DATA_RIAP", DataRiapert, #1/1/1901#, 10, _
                            "Data Riapertura Difetto" & VbCrLf & _
                            "Data in cui il difetto è emerso nuovamente o non ne è stata riscontrata la chiusura definitiva" _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "CA_NOTE_RIAP", NoteRiapert, "", 32000, _
                            LblNoteRiapert & VbCrLf & _
                            "Note associate alla riapertura o al riverificarsi del problema" _
                            )
        Call Me.TrattaCampi(TIPO, ListFields, "CA_CHIUSURA_VERIFICATA", ChiusuraVerificata, False, 5, _
                            "Chiuso" & VbCrLf &
                            "Indica che è stata trovata una soluzione definitiva e una piena risoluzione" _
                            )

    End Sub

    ''' <summary>
    ''' Builds the FROM clause by feeding each join back into the running string. It starts from
    ''' CRM_DIFETTI and adds the type table on CA_TIPO, then collaborators on CA_DESTINATARIO, then
    ''' articles on CA_ART, and finally prefixes "FROM ".
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim ris As String
        ris = MyBase.Table
        ris = MyBase.ComponiFromJoin_TestLinkTable_Master(ris, "TA_CRM_TIPODIFETTO", MyBase.Table & ".CA_TIPO = TA_CRM_TIPODIFETTO.TA_COD")
        ris = MyBase.ComponiFromJoin_TestLinkTable_Master(ris, "CA_ANAG", MyBase.Table & ".CA_DESTINATARIO = CA_ANAG.AN_COD")
        ris = MyBase.ComponiFromJoin_TestLinkTable_Master(ris, "MA_ANAG", MyBase.Table & ".CA_ART = MA_ANAG.MA_COD")
        Return "FROM " & ris
    End Function

    ''' <summary>
    ''' Every check runs, so several messages can accumulate through ErroreValidazione. NoValidate
    ''' is returned only when ValidateOnError is set at the end; otherwise the function ends without
    ''' a Return and yields 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        '--------------------------------------
        If DataSegn < Conv("01/01/2001", VariantType.Date) Then
            Call MyBase.ErroreValidazione("Inserire una data valida")
        End If
        ' Salva always assigns an id before saving, so this check only fails if that step was
        ' bypassed.
        If _IdNonConf = "" Then
            Call MyBase.ErroreValidazione("ID mancante")
        End If
        If TipoNC = "" Then
            Call MyBase.ErroreValidazione("Tipo mancante")
        End If
        If RifCliente.Length > 2000 Then
            Call MyBase.ErroreValidazione("Campo note Difetto troppo lungo")
        End If
        If NoteSoluz.Length > 2000 Then
            Call MyBase.ErroreValidazione("Campo note soluzione cliente troppo lungo")
        End If
        If NoteRiapert.Length > 2000 Then
            Call MyBase.ErroreValidazione("Campo note riapertura troppo lungo")
        End If
        '--------------------------------------
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function

    ''' <summary>
    ''' Has no body, so it always returns 0 and adds no extra rule before saving.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
    End Function

    ''' <summary>
    ''' If the Windows user maps to no collaborator code, Mittente becomes empty and Oper keeps the
    ''' raw user name. SpedisciEmail then sends nothing, because it requires a Mittente.
    ''' </summary>
    Public Sub GetMittenteFromUtenteWindows()
        If Oper = "" Then
            Oper = GBLUSER_NAME
        End If
        Mittente = Gea.GetCodDipeFromUtenteWindows(Oper)
        '--------------------------------
        If Mittente <> "" Then
            Dim clsD As New Dipendente(Mittente, False)
            If clsD.Exist Then
                ' Company name and second name are joined with a space and cut to 50 characters to
                ' fit CA_OPER.
                Oper = Mid((Conv(clsD.DatiAnag.RagSoc, VariantType.String) & " " & Conv(clsD.DatiAnag.RagSoc2, VariantType.String)), 1, 50)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The order matters here. The id is resolved first, then the record is saved, then the mail is
    ''' sent, and only then is the note snapshot refreshed. Refreshing before SpedisciEmail would
    ''' make every note look unchanged and suppress the mail.
    ''' </summary>
    Public Function Salva(Optional NoVerify As Boolean = True, Optional DBM As DBMaster = Nothing, _
                          Optional LabelValidate As Object = Nothing, Optional iIdNonConf As String = "") As Integer
        If iIdNonConf <> "" Then
            Me._IdNonConf = iIdNonConf
        End If
        ' "*INS*" is treated like an empty id and replaced by the next progressive.
        If _IdNonConf = "" Or _IdNonConf = "*INS*" Then
            Me._IdNonConf = AssegnaProgr()
        End If
        ' If the progressive table yields nothing, the save is abandoned before Salva_Start, so
        ' nothing reaches the database.
        If _IdNonConf = "" Or _IdNonConf = "*INS*" Then
            Return ErrInt.DbCommandFailed
        End If
        Call MyBase.Salva_Start(NoVerify, DBM, LabelValidate)
        If MyBase.DBCLASS_ULTERR = 0 Then
            ' Mail is attempted only when Salva_Start left no error. The result code returned to
            ' the caller comes from Salva_Stop, not from the mail step.
            SpedisciEmail()
            Read_RifCliente = RifCliente
            Read_NoteSoluz = NoteSoluz
            Read_NoteRiapert = NoteRiapert
        End If
        Return MyBase.Salva_Stop(MyBase.DBCLASS_ULTERR)
    End Function

    Public Sub SpedisciEmail()
        ' Both a sender and a recipient code are needed. Without either, no lookups are made and
        ' no message is shown.
        If Conv(Mittente, VariantType.String) = "" Or Conv(Destinatario, VariantType.String) = "" Then
            Exit Sub
        End If
        ' No mail is sent unless at least one of the three note fields differs from the snapshot
        ' taken when the record was loaded or last saved.
        If Conv(RifCliente, VariantType.String) = Conv(Read_RifCliente, VariantType.String) Then
            If Conv(NoteSoluz, VariantType.String) = Conv(Read_NoteSoluz, VariantType.String) Then
                If Conv(NoteRiapert, VariantType.String) = Conv(Read_NoteRiapert, VariantType.String) Then
                    Exit Sub
                End If
            End If
        End If
        '---------------------------------------------------------------
        If Me.ChiusuraVerificata = False Then
            Dim msgMittentiDestinatari As String = "Per attivare comunicazione interna per email, l'indirizzo email deve essere indicato nella scheda Collaboratore"
            '-------------
            Dim CodUtente As String = Gea.GetCodDipeFromUtenteWindows("")
            ' "??" acts as a value no real code should equal. Users without the RespDALRIVIK flag
            ' can then only reach the sender branch by being the recipient themselves.
            Dim DALRIVIK As String = "??"
            Dim clsD As New Dipendente(CodUtente, False)
            ' Each failure below shows a message and returns. Salva has already stored the record,
            ' so only the mail is lost.
            If clsD.Exist = False Then
                Call Messaggio(GBLUSER_NAME & " non registrato." & vbCrLf & _
                               "Per attivare comunicazione interna per email occorre associare l'Utente Windows " & _
                               GBLUSER_NAME & " alla scheda Collaboratore.")
                Exit Sub
            End If
            If clsD.RespDALRIVIK Then
                DALRIVIK = clsD.DALRIVIK
            End If
            Dim FROMEMAIL As String = clsD.DatiAnag.EMail
            If FROMEMAIL = "" Or ControllaEmail(FROMEMAIL) = False Then
                Call Messaggio("Indirizzo EMail Utente non valido." & vbCrLf & msgMittentiDestinatari)
                Exit Sub
            End If
            '-------------
            Dim TOEMAIL As String = ""
            ' If the current user is the recipient, or is the cost-centre manager of the
            ' recipient's cost centre, the mail goes back to the sender. Otherwise it goes to the
            ' recipient. DALRIVIK stays "??" for users who do not manage a cost centre.
            If CodUtente = Destinatario Or DALRIVIK = GetDALRIVIKDest() Then
                '---------------------------------------------------------------------------------------
                Dim clsM As New Dipendente(Mittente, False)
                TOEMAIL = clsM.DatiAnag.EMail
            Else
                Dim clsD2 As New Dipendente(Destinatario, False)
                TOEMAIL = clsD2.DatiAnag.EMail
            End If
            If TOEMAIL = "" Or ControllaEmail(TOEMAIL) = False Then
                Call Messaggio("Indirizzo EMail Destinatario non valido." & vbCrLf & msgMittentiDestinatari)
                Exit Sub
            End If
            '---------------------------------------------------------------
            Dim Oggetto As String = "Difetto di produzione " & Me.IdNonConf
            ' When an article is set, the subject adds its description and code, for example
            ' "Difetto di produzione 42 su <description> (ART1)", with " (NUOVO)" appended for a
            ' new record.
            If Conv(Art, VariantType.String) <> "" Then
                Dim clsMat As New MagaRead(Art, "*")
                Oggetto = Oggetto & " su " & Conv(clsMat.Descri, VariantType.String) & " (" & Conv(Art, VariantType.String) & ")"
            End If
            '--------------------
            Dim Testo As String = "E' stata aggiornata la scheda 'Difetto di Produzione' cod."
            ' The record counts as new only when all three note snapshots were empty at load or last save.
            If Conv(Me.Read_RifCliente, VariantType.String) = "" Then
                If Conv(Me.Read_NoteSoluz, VariantType.String) = "" Then
                    If Conv(Me.Read_NoteRiapert, VariantType.String) = "" Then
                        Oggetto = Oggetto & " (NUOVO)"
                        Testo = "E' stata aperta una nuova segnalazione 'Difetto di Produzione' cod."
                    End If
                End If
            End If
            ' The body always carries the defect note, even if empty. The solution and reopening
            ' notes appear only when filled.
            Testo = Testo & Me.IdNonConf & vbCrLf & vbCrLf
            Testo = Testo & "Difetto : " & Conv(Me.RifCliente, VariantType.String) & vbCrLf
            If Conv(Me.NoteSoluz, VariantType.String) <> "" Then
                Testo = Testo & "Soluzione: " & Conv(Me.NoteSoluz, VariantType.String) & vbCrLf
            End If
            If Conv(Me.NoteRiapert, VariantType.String) <> "" Then
                Testo = Testo & "Riapertura: " & Conv(Me.NoteRiapert, VariantType.String) & vbCrLf
            End If
            Testo = Testo & vbCrLf & "Si prega di non rispondere a questo messaggio ma modificare direttamente la scheda"
            Call InvioEMail(FROMEMAIL, TOEMAIL, Oggetto, Testo)
        End If
    End Sub

    ''' <summary>
    ''' Reads and advances the "NC" counter in TA_PRGEST. It stores the result in _IdNonConf as well
    ''' as returning it, so calling it alone also changes the record's key.
    ''' </summary>
    Public Function AssegnaProgr() As String
        Me._IdNonConf = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "NC", True)
        Return _IdNonConf
    End Function

    Public Function Elimina(IdNonConf As String, Optional DBM As DBMaster = Nothing, Optional LabelValidate As Object = Nothing) As Integer
        ' The key is set before Elimina_Start so the delete targets this id rather than the one
        ' loaded at construction.
        _IdNonConf = IdNonConf
        Call MyBase.Elimina_Start(LabelValidate)
        Return MyBase.Elimina_Stop(MyBase.DBCLASS_ULTERR)
    End Function

    Public ReadOnly Property IdNonConf As String
        Get
            Return _IdNonConf
        End Get
    End Property

    ''' <summary>
    ''' Any failure while loading the collaborator is swallowed and yields an empty string. Callers
    ''' cannot tell "not found" from "no value".
    ''' </summary>
    Public Function GetDALRIVIKMitt() As String
        Dim ris As String = ""
        Try
            Dim clsD As New Dipendente(Mittente, False)
            ris = clsD.DALRIVIK
        Catch ex As Exception
        End Try
        Return ris
    End Function

    Public Function GetDALRIVIKDest() As String
        Dim ris As String = ""
        Try
            Dim clsD As New Dipendente(Destinatario, False)
            ris = clsD.DALRIVIK
        Catch ex As Exception
        End Try
        Return ris
    End Function

End Class

''' <summary>
''' Lookup table of defect types. Its two-character TA_COD matches the width of CA_TIPO, and its
''' TA_DESCRI is read through the join in NonConformita.ComponiFromJoin.
''' </summary>
Public Class TipoNonConformita
    Inherits DBClass
    Private _Codice As String
    Public Descri As String
    Public Referente As String

    Public Sub New(Optional CodInput As String = "")
        MyBase.New()
        MyBase.SetPropertiesDefault()
        Table = "TA_CRM_TIPODIFETTO"
        _Codice = CodInput
        ' Unlike NonConformita, the description is set before ReadTable, so it holds the requested
        ' code even if no row is found.
        DescrizioneOggettoDBClass = "Attivita' Codice " & _Codice
        If _Codice <> "" Then
            Call ReadTable()
        End If
    End Sub

    Protected Overrides Sub TrattaListaChiavi(TIPO As TipoTrattaCampi)
        ' Width 2 must stay aligned with CA_TIPO in NonConformita, or stored types could not join
        ' back to this table.
        Call Me.TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 2, "Tipo", "")
    End Sub

    Protected Overrides Sub TrattaListaCampi(TIPO As TipoTrattaCampi)
        Call Me.TrattaCampi(TIPO, ListFields, "TA_DESCRI", Descri, "", 50, "Codice", "")
        Call Me.TrattaCampi(TIPO, ListFields, "TA_REFERENTE", Referente, "", 7, "Cod.Referente", "")
    End Sub

    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        '--------------------------------------
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function

    ''' <summary>
    ''' There is no progressive for this table, so a save without a code is refused with
    ''' DbCommandFailed. A non-empty code falls through and returns 0.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If _Codice = "" Then
            Return ErrInt.DbCommandFailed
        End If
    End Function

End Class
