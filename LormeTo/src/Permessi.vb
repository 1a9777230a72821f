Imports ClsB_Base
Imports ClsB_Base.Global
Imports DorroVo
Public Class Permessi
Inherits DBClass

#Region "Propietà Private"
	''' <summary>
	''' Key value (AN_OPER) of the user held by this instance. It is set by the constructor, Elimina
	''' or Salva, and read through Oper and in the SQL filters below.
	''' </summary>
	Private _Oper As String
#End Region

#Region "Propietà Pubbliche"
	Public Nome As String
	Public Password As String
	Public Admin As Boolean
	Public Profilo As String
	Public SiglaOperatore As String
	''' <summary>
	''' Starts True and stays True when the user has no profile. Otherwise CaricaProfilo overwrites
	''' it and the reference fields below with the profile's values.
	''' </summary>
	Public VisuaPrezzi As Boolean = True
    Public VisuaPrezziAcquisto As Boolean = True
	Public MagazzinoDiRiferimento As String = ""
	Public ClienteDiRiferimento As String = ""
	Public DALRIVIKDiRiferimento As String = ""
	Public ProgettoDiRiferimento As String = ""
	Public FamigliaDiRiferimento As String = ""
#End Region

#Region "Costanti Pubbliche"
#End Region

#Region "Costanti Private"
#End Region

#Region "Metodi Privati"
	' Funzione che legge il record e crea l'oggetto 
	Public Sub New(Optional ByVal CodInput As String = "")
		' Inizializza l'oggetto
     
		MyBase.SetPropertiesDefault()

		' Tabella principale dell'oggetto 
		Table = "AN_UTENTE"

		' Eventuale valore di ricerca
        _Oper = CodInput

		' Imposta la descrizione dell'oggetto
        DescrizioneOggettoDBClass = "Operatore Codice " & CodInput

        ' Se definita la chiave primaria carica le proprietà 
        If _Oper <> "" Then
            ' Legge i dati da DB
            ReadTable()

            ' Runs only after ReadTable, because it needs Profilo filled from the AN_PROFILO
            ' column. With an empty key neither step runs and every field keeps its default.
            CaricaProfilo()
        End If

    End Sub

    Private Sub CaricaProfilo()

        ' With no profile, price visibility is forced on and the other reference fields keep their
        ' defaults, so no profile record is loaded.
        If Profilo = "" Then
            VisuaPrezzi = True

            Exit Sub
        End If

        ' Loads the profile record keyed by this user's profile code, passing False and Nothing
        ' for the remaining arguments.
        Dim oProf As New LormeTo.ProfiliUtente(Profilo, False, Nothing, Nothing)

        VisuaPrezzi = oProf.VISUAPREZZI
        VisuaPrezziAcquisto = oProf.VisuaPrezziAcquisto
        MagazzinoDiRiferimento = oProf.MagazzinoDiRiferimento
        ClienteDiRiferimento = oProf.ClienteDiRiferimento
        DALRIVIKDiRiferimento = oProf.DALRIVIKDiRiferimento
        ProgettoDiRiferimento = oProf.ProgettoDiRiferimento
        FamigliaDiRiferimento = oProf.FamigliaDiRiferimento

    End Sub

	''' <summary>
	''' Maps the single key column AN_OPER (length 50) onto _Oper. The TIPO mode decides whether the
	''' value is read, written or described.
	''' </summary>
	Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)

		' Lista delle chiavi primarie

		TrattaCampi(TIPO, ListPrimaryKeys, "AN_OPER", _Oper, "", 50, "Utente" & vbNewLine & _
																  "Il codice identifica in modo univoco una registrazione" & vbNewLine & _
																  "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")

	End Sub

	''' <summary>
	''' Maps each non-key column onto its public field with a default and maximum length, driven by
	''' the same TIPO mode. VisuaPrezzi and the reference fields are not mapped here, so they come
	''' only from the profile.
	''' </summary>
	Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

		' Lista dei campi "non" chiave

		TrattaCampi(TIPO, ListFields, "AN_NOME", Nome, "", 50, "Cognome Nome" & vbNewLine & _
															   "Nome e cognome o descrizione identificativa")

		TrattaCampi(TIPO, ListFields, "AN_PASSWORD", Password, "", 50, "Password" & vbNewLine & _
																	   "Password con cui l'utente si collega")

		TrattaCampi(TIPO, ListFields, "AN_ADMIN", Admin, False, 32000, "Amministratore" & vbNewLine & _
																	   "Definisce se l'utente è un amministratore")

		TrattaCampi(TIPO, ListFields, "AN_PROFILO", Profilo, "", 10, "Profilo" & vbNewLine & _
																	 "Definisce il profilo dell'utente")

		TrattaCampi(TIPO, ListFields, "AN_SIGLAOPERATORE", SiglaOperatore, "", 2, "Sigla" & vbNewLine & _
																				  "Iniziali o sigla dell'operatore che ha modificato la registrazione")
	End Sub

#End Region

#Region "Metodi Pubblici"
	''' <summary>
	''' Re-applies the field mapping in SETPROPERTIES mode, then publishes the resulting values
	''' through LoadUserData.
	''' </summary>
	Public Sub SetLowPermission()
		TrattaListaCampi(TipoTrattaCampi.SETPROPERTIES)
		LoadUserData()
	End Sub

	''' <summary>
	''' Rejects the save with DbCommandFailed when the key is empty or the "*INS*" marker. A profile
	''' named exactly ADMIN forces the Admin flag on.
	''' </summary>
	Protected Overrides Function Salva_SettaProprietaClasse() As Integer
		'verifica gea/personal che l'utente non sia ADMIN
		If _Oper = "" Or _Oper = "*INS*" Then
			' Chiave Primaria
			Return ErrInt.DbCommandFailed
		ElseIf Profilo = "ADMIN" Then
			Admin = True
		End If
	End Function

	''' <summary>
	''' Counts all rows in AN_UTENTE. If exactly one user exists, Admin is cleared so the check
	''' below lets the delete through. Otherwise Admin keeps the value already held by this
	''' instance, since the record for CodInput is not reread. A failing count query is swallowed
	''' and leaves Admin unchanged.
	''' </summary>
	Public Function Elimina(ByVal CodInput As String) As Integer


		Dim RecordTotali As Integer = 0

		_Oper = CodInput

		Try
			Dim RS As New DBReader(Nothing, Nothing, "SELECT COUNT(*) AS TOTROWS FROM AN_UTENTE", False, Nothing, True)

			If RS.Read Then
				' The count passes through a string conversion before CInt, e.g. a count of 3
				' becomes "3" and then 3.
				RecordTotali = CInt(Conv(RS.FieldValue("TOTROWS"), VariantType.String, ""))

				If RecordTotali = 1 Then Admin = False
			End If

			RS.Close()
			RS = Nothing
        Catch ex As Exception
        End Try


		' An administrator is not deleted: a message is shown and NoValidate is returned without
		' calling the base delete.
		If Admin Then
			Messaggio("L'utente amministratore non può essere eliminato", "", True, False, False)
			Return ErrInt.NoValidate
		End If

		Return MyBase.Elimina()

	End Function

#End Region

#Region "Properties"
	Public ReadOnly Property Oper() As String
		Get
			Return _Oper
		End Get
	End Property
#End Region

    ''' <summary>
    ''' Publishes the user to the web session in a web project, otherwise to the global variables.
    ''' Both paths store the same values, including the permission collection from CaricaPermessi
    ''' and this object itself.
    ''' </summary>
    Public Sub LoadUserData()
        'carica le variabili di Sessione con i valori del profilo utente
        If IsWebProject() Then
            With System.Web.HttpContext.Current.Session
                .Item("USER_NAME") = Conv(Oper, VariantType.String, "")
                .Item("USER_DESCRIPTION") = Conv(Nome, VariantType.String, "")
                .Item("USER_ADMIN") = Conv(Admin, VariantType.String, "")
                .Item("USER_PROFILE") = Conv(Profilo, VariantType.String, "")
                .Item("USER_SIGLAOPERATORE") = Conv(SiglaOperatore, VariantType.String, "")
                .Item("USER_FORMPERMIT") = CaricaPermessi()
                .Item("GEA_CURRENTUSER") = Me
            End With
        Else
            GBLUSER_NAME = Conv(Oper, VariantType.String, "")
            GBLUSER_DESCRIPTION = Conv(Nome, VariantType.String, "")
            GBLUSER_ADMIN = Conv(Admin, VariantType.String, "")
            GBLUSER_PROFILE = Conv(Profilo, VariantType.String, "")
            GBLUSER_SIGLAOPERATORE = Conv(SiglaOperatore, VariantType.String, "")
            GBLUSER_FORMPERMIT = CaricaPermessi()
            Gea.GEA_CURRENTUSER = Me
        End If

    End Sub

    ''' <summary>
    ''' Starts from the default set, where MAIN is granted. It then adds one FormPermit for each
    ''' AN_PROFILO row matching this user's profile.
    ''' </summary>
    Private Function CaricaPermessi() As Collection
        Dim FP As Collection

        ' Costruisce una lista orizzontale delle formpermission
        ' i valori sono già impostati dentro FP
        If IsWebProject() Then
            FP = SetWebFormPermit()
        Else
            FP = SetWinFormPermit()
        End If

        'carica il profilo utente per settarne permessi speciali
        Dim RS As New DBReader(Nothing, Nothing, "SELECT * FROM AN_PROFILO WHERE " & _
                                     "AN_PROFILO = " & ConvertSQL(Profilo, "System.String", False), False, Nothing, True)

        ' Reused across rows: each field is overwritten on every iteration before being handed to
        ' SetFormPermitUser.
        Dim FPU As FormPermit

        While RS.Read
            ' Nuova form permission
            FPU.FormName = Conv(RS.FieldValue("AN_FORMNAME"), VariantType.String, "")
            FPU.FormMod = Conv(RS.FieldValue("AN_FORMMOD"), VariantType.String, "")
            FPU.Lettura = Conv(RS.FieldValue("AN_LETTURA"), VariantType.Boolean, "")
            FPU.Scrittura = Conv(RS.FieldValue("AN_SCRITTURA"), VariantType.Boolean, "")
            FPU.Log = Conv(RS.FieldValue("AN_LOG"), VariantType.Boolean, "")
            ' Entering a form is allowed exactly when reading it is, so a readable form can also
            ' be opened.
            FPU.AllowEnter = FPU.Lettura


            ' Aggiunge l'elemento formpermission ai permessi dell'utente
            Call Form.SetFormPermitUser(FP, FPU)
        End While
        ' Chiude e Rilascia le istanze
        RS.Close()
        RS = Nothing

        Return FP
    End Function

    ''' <summary>
    ''' Returns False when there is no user key, the stored password is empty or it holds the
    ''' WINDAUTH marker, so such accounts never pass this check. Otherwise the result is a plain
    ''' string equality between PW and the stored password.
    ''' </summary>
    Public Function PasswordVerify(ByVal PW As String) As Boolean

        ' Verifica la password dell'utente
        If Conv(_Oper, VariantType.String, "") = "" Then Return False
        If Conv(Password, VariantType.String, "") = "" Then Return False
        If Conv(Password, VariantType.String, "") = "WINDAUTH" Then Return False

        If Conv(PW, VariantType.String, "") = Conv(Password, VariantType.String, "") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A non-empty CodInput replaces the key first. An empty key registers a validation error, then
    ''' Salva_Start runs and Salva_Stop receives the last error code to produce the result.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer
		If CodInput <> "" Then _Oper = CodInput
		If _Oper = "" Then ErroreValidazione("Utente obbligatorio", "")

        Salva_Start(NoVerify, DBM, LabelValidate)

		Return Salva_Stop(DBCLASS_ULTERR)
	End Function


    Private Function SetWebFormPermit() As Collection
		' Questo metodo assegna tutte le form di default
        ' poi le limitazioni saranno definite nei permessi utente
		Dim FP As New Collection

		'Non sono presenti form limitate per il web
		Form.SetFormPermitBase(FP, "MAIN", "", True)
		SetWebFormPermit = FP
	End Function

	''' <summary>
	''' Builds the same base set as the web version: only MAIN, granted, before profile rows
	''' restrict it.
	''' </summary>
	Private Function SetWinFormPermit() As Collection
		' Questo metodo assegna tutte le form di default
        ' poi le limitazioni saranno definite nei permessi utente
		Dim FP As New Collection

		Form.SetFormPermitBase(FP, "MAIN", "", True)
		SetWinFormPermit = FP
	End Function

	''' <summary>
	''' Returns True only when the user table can be read and holds at least one row. An empty table
	''' or any error while reading gives False.
	''' </summary>
	Public Function IsUserManaged() As Boolean
		IsUserManaged = True
		Try
			Dim RS As New DBReader(Nothing, Nothing, "SELECT * FROM " & Table, False, Nothing, True)

			If Not RS.Read Then
				IsUserManaged = False
			End If

			RS.Close()
			RS = Nothing
		Catch ex As Exception
			IsUserManaged = False
		End Try
	End Function

    ''' <summary>
    ''' Each failing rule is recorded through ErroreValidazione before the decision, so several
    ''' messages can accumulate. NoValidate is returned if any rule failed.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer

        ' Inizializza
        ValidateOnError = False
        ValidateError = ""

        ' Validazione campi

        ' Utente obbligatorio
        If _Oper = "" Then ErroreValidazione("Utente obbligatorio", "")

        ' Password obbligatoria
        If Password = "" Then ErroreValidazione("Password obbligatoria", "")

        ' Almeno un user deve essere ammin
        If Not Admin And Not VerificaSeEsisteAdmin() Then ErroreValidazione("L'utente deve essere un amministratore", "")

        ' Termina, se esce con 0 le validazioni sono superate
        If ValidateOnError Then Return ErrInt.NoValidate

    End Function

    ''' <summary>
    ''' Searches for another row with AN_ADMIN true and a key different from this user's. For
    ''' example, if this user is the only admin and is saved with Admin False, no row is found and
    ''' validation fails.
    ''' </summary>
    Private Function VerificaSeEsisteAdmin() As Boolean

        VerificaSeEsisteAdmin = False
        Dim SQL As String
        SQL = "SELECT * FROM " & Table & " "
        SQL = SQL & " WHERE AN_ADMIN = " & CSQL(True, ConvSQL.Number, False)
        SQL = SQL & " AND AN_OPER <> " & CSQL(Conv(Oper, VariantType.String, ""), ConvSQL.Text, False)

        Dim RS As New DBReader(Nothing, Nothing, SQL, False, Nothing, True)

        If RS.Read Then VerificaSeEsisteAdmin = True

        RS.Close()
        RS = Nothing

    End Function

End Class
