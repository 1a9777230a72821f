Option Strict Off
Option Explicit On

Imports System.Web

Partial Public Class WWW_Permessi
    Inherits ClsB_Base.DBClass


    ''' <summary>
    ''' _Oper holds the AN_OPER primary key; the constructor, Elimina and Salva's CodInput set it,
    ''' and Oper only reads it back.
    ''' </summary>
    Private _Oper As String 'Codice utente
    Public Nome As String       'Nome e cognome collettore
    Public Password As String
    Public Admin As Boolean
    Public Profilo As String
    Public SiglaOperatore As String
    Public IndEmail As String


    ''' <summary>
    ''' An empty CodInput gives an object with default values and reads nothing from WWW_UTENTE.
    ''' </summary>
    Public Sub New(Optional ByVal CodInput As String = "")
        ' Defaults are set first so that the window settings and Table assigned below are not
        ' overwritten.
        MyBase.SetPropertiesDefault()

        If Gea.GBL_TABE00_GESTWND = True Then
            'Load the new WPF window and specify properties

            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08UWEB_WPF"
            ' The management grid shows only these four columns, sorted by AN_NOME.
            WindowGestione_SoloCampiInGriglia = New String() {"AN_OPER", "AN_NOME", "AN_ADMIN", "AN_PROFILO"}
            WindowGestione_OrderByGriglia = "AN_NOME"
        End If

        '-----------------------------------------------
        'Classe generica tabella anagrafica
        '-----------------------------------------------
        Table = "WWW_UTENTE"
        _Oper = CodInput
        DescrizioneOggettoDBClass = "Operatore Codice " & CodInput
        ' ReadTable runs only after Table and _Oper are set, because it needs both the table and
        ' the key value.
        If _Oper <> "" Then
            MyBase.ReadTable()
        End If
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' AN_OPER is the only key passed to ListPrimaryKeys, as a string of up to 50 characters.
        MyBase.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AN_OPER", _Oper, "", 50, "Utente" & vbCrLf &
            "Il codice identifica in modo univoco una registrazione" & vbCrLf &
            "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice", "", "", False, False, "")
        ' WindowGestione_PKey is set again on every call, so it always follows the current _Oper.
        WindowGestione_PKey = _Oper
    End Sub
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' Each call maps one column to its field, with a default value, a length and the caption
        ' and help text shown to the user.
        MyBase.TrattaCampi(TIPO, Me.ListFields, "AN_NOME", Nome, "", 50, "Cognome Nome" & vbCrLf &
    "Nome e cognome o descrizione identificativa", "", "", False, False, "")
        MyBase.TrattaCampi(TIPO, Me.ListFields, "AN_PASSWORD", Password, "", 50, "Password" & vbCrLf &
            "Password con cui l'utente si collega", "", "", False, False, "")
        MyBase.TrattaCampi(TIPO, Me.ListFields, "AN_ADMIN", Admin, False, 32000, "Amministratore" & vbCrLf &
    "Definisce se l'utente è un amministratore", "", "", False, False, "")
        MyBase.TrattaCampi(TIPO, Me.ListFields, "AN_PROFILO", Profilo, "", 10, "Profilo" & vbCrLf &
            "Definisce il profilo dell'utente", "", "", False, False, "")
        MyBase.TrattaCampi(TIPO, Me.ListFields, "AN_SIGLAOPERATORE", SiglaOperatore, "", 2, "Sigla" & vbCrLf &
            "Iniziali o sigla dell'operatore che ha modificato la registrazione", "", "", False, False, "")
        MyBase.TrattaCampi(TIPO, Me.ListFields, "AN_INDIRIZZO_EMAIL", IndEmail, "", 90, "Indirizzo EMail" & vbCrLf &
            "Indirizzo EMail dell'operatore", "", "", False, False, "")
    End Sub

    ''' <summary>
    ''' TrattaListaCampi runs before LoadUserData, so the fields are handled before their values are
    ''' published to the session or to the globals; TIPO is passed as Nothing.
    ''' </summary>
    Public Sub SetLowPermission()
        Call TrattaListaCampi(Nothing)
        Call LoadUserData()
    End Sub

    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' Without a real key ("" or the "*INS*" marker) the save is refused with DbCommandFailed;
        ' otherwise the function returns 0, the Integer default.
        If _Oper = "" Or _Oper = "*INS*" Then
            Return ErrInt.DbCommandFailed
        End If

        ' The ADMIN profile forces Admin to True; other profiles leave Admin as it is and never
        ' clear it.
        If Profilo = "ADMIN" Then
            Admin = True
        End If
    End Function

    Public Function Elimina(ByVal CodInput As String) As Integer
        _Oper = CodInput
        ' Oper reads the _Oper just assigned, so code "ADMIN" is refused with NoValidate before
        ' the base Elimina runs.
        If Oper = "ADMIN" Then
            ClsB_Base.Global.Messaggio("L'utente 'ADMIN' non può essere eliminato", "", True, False, False)
            Return ErrInt.NoValidate
        End If
        Return MyBase.Elimina()
    End Function
    ReadOnly Property Oper() As String
        Get
            Return _Oper
        End Get
    End Property

    Public Sub LoadUserData()
        'OTTIENE IL PROFILO
        If ClsB_Base.Global.IsWebProject() = True Then
            ' On the web, the user data goes into the current session; otherwise the same values
            ' go into the ClsB_Base.Global user globals.
            With HttpContext.Current.Session
                .Item("USER_NAME") = ClsB_Base.Global.Conv(Me.Oper, VariantType.String, "")
                .Item("USER_DESCRIPTION") = ClsB_Base.Global.Conv(Me.Nome, VariantType.String, "")
                ' Admin is stored as text, converted by Conv like the other values.
                .Item("USER_ADMIN") = ClsB_Base.Global.Conv(Me.Admin, VariantType.String, "")
                .Item("USER_PROFILE") = ClsB_Base.Global.Conv(Me.Profilo, VariantType.String, "")
                .Item("USER_SIGLAOPERATORE") = ClsB_Base.Global.Conv(Me.SiglaOperatore, VariantType.String, "")
                .Item("USER_FORMPERMIT") = CaricaPermessi()
            End With
        Else
            'Windows
            ClsB_Base.Global.GBLUSER_NAME = ClsB_Base.Global.Conv(Me.Oper, VariantType.String, "")
            ClsB_Base.Global.GBLUSER_DESCRIPTION = ClsB_Base.Global.Conv(Me.Nome, VariantType.String, "")
            ClsB_Base.Global.GBLUSER_ADMIN = ClsB_Base.Global.Conv(Me.Admin, VariantType.String, "")
            ClsB_Base.Global.GBLUSER_PROFILE = ClsB_Base.Global.Conv(Me.Profilo, VariantType.String, "")
            ClsB_Base.Global.GBLUSER_SIGLAOPERATORE = ClsB_Base.Global.Conv(Me.SiglaOperatore, VariantType.String, "")

            '-----------------------------------------
            'CARICA I PERMESSI
            ClsB_Base.Global.GBLUSER_FORMPERMIT = CaricaPermessi()
            '------------------------------------------

        End If

    End Sub

    ''' <summary>
    ''' The result starts from the fixed web or Windows base collection, and each AN_PROFILO row for
    ''' the user's profile is then applied on top through SetFormPermitUser. If the profile has no
    ''' rows, only the base entries remain.
    ''' </summary>
    Private Function CaricaPermessi() As Microsoft.VisualBasic.Collection
        Dim rs As ClsB_Base.DBReader, TmpFilter As ClsB_Base.FormPermit

        '-----------------------------
        'CARICA I PERMESSI DEL FORM
        If ClsB_Base.Global.IsWebProject() = True Then
            CaricaPermessi = SetWebFormPermit()
        Else
            CaricaPermessi = SetWinFormPermit()
        End If
        '-----------------------------


        rs = New ClsB_Base.DBReader(Nothing, Nothing, "SELECT * FROM AN_PROFILO WHERE AN_PROFILO = " & ClsB_Base.DBFunct.ConvertSQL(Me.Profilo, "System.String", False), False, Nothing, True)

        Do While rs.Read()
            ' TmpFilter is reused on every row, and each of its fields is reassigned before it is
            ' passed on.
            TmpFilter.FormName = ClsB_Base.Global.Conv(rs.FieldValue("AN_FORMNAME"), VariantType.String, "")
            TmpFilter.FormMod = ClsB_Base.Global.Conv(rs.FieldValue("AN_FORMMOD"), VariantType.String, "")
            TmpFilter.Lettura = ClsB_Base.Global.Conv(rs.FieldValue("AN_LETTURA"), VariantType.Boolean, "")
            TmpFilter.Scrittura = ClsB_Base.Global.Conv(rs.FieldValue("AN_SCRITTURA"), VariantType.Boolean, "")
            TmpFilter.Log = ClsB_Base.Global.Conv(rs.FieldValue("AN_LOG"), VariantType.Boolean, "")
            ' Entering a form is allowed exactly when reading it is.
            TmpFilter.AllowEnter = TmpFilter.Lettura

            ClsB_Base.Form.SetFormPermitUser(CaricaPermessi, TmpFilter)
        Loop
        rs.Close()
        rs = Nothing
    End Function

    Public Function PasswordVerify(ByVal PW As String) As Boolean
        ' An empty stored password always fails, so a user code with Password "" and PW "" returns
        ' False. Otherwise the strings must match exactly.
        If ClsB_Base.Global.Conv(_Oper, VariantType.String, "") = "" Then Return False
        If ClsB_Base.Global.Conv(Me.Password, VariantType.String, "") = "" Then Return False
        If ClsB_Base.Global.Conv(PW, VariantType.String, "") = ClsB_Base.Global.Conv(Me.Password, VariantType.String, "") Then Return True
        Return False
    End Function

    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True,
                Optional ByVal DBM As ClsB_Base.DBMaster = Nothing,
                Optional ByVal LabelValidate As Object = Nothing,
                Optional ByVal CodInput As String = "") As Integer

        ' A non-empty CodInput replaces the key. An empty key only records a validation error, and
        ' Salva_Start still runs; the result comes from Salva_Stop with DBCLASS_ULTERR.
        If CodInput <> "" Then _Oper = CodInput
        If _Oper = "" Then
            ErroreValidazione("Utente obbligatorio", "")
        End If

        MyBase.Salva_Start(NoVerify, DBM, LabelValidate)
        Return MyBase.Salva_Stop(DBCLASS_ULTERR)
    End Function

    Private Function SetWebFormPermit() As Microsoft.VisualBasic.Collection
        SetWebFormPermit = New Microsoft.VisualBasic.Collection()
        ' Each entry is a form name, a sub-item ("" for the whole form) and whether access is
        ' allowed; PASSWORD allows sub-item "1" but not "2".
        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "MAIN", "", True)

        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "PASSWORD", "", True)
        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "PASSWORD", "1", True)
        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "PASSWORD", "2", False)

        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "ANAG01", "", True)
        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "ANAG11", "", False) 'ora va aperto quando si schiaccia merge
        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "ORDI01", "", True)
        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "ORDI11", "", True)
        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "FATT11", "", True)
        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "MAGA01", "", False)
        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "MAGA11", "", True)
        ClsB_Base.Form.SetFormPermitBase(SetWebFormPermit, "TABE01", "", False)
    End Function
    Private Function SetWinFormPermit() As Microsoft.VisualBasic.Collection
        SetWinFormPermit = New Microsoft.VisualBasic.Collection()
        ' Windows starts with MAIN only, and anything else comes from the profile rows in
        ' CaricaPermessi.
        ClsB_Base.Form.SetFormPermitBase(SetWinFormPermit, "MAIN", "", True)

    End Function


    '-----------------------------------------
    'X IL PRIMO AVVIO
    Public Function IsUserManaged() As Boolean
        Dim Sql As String
        Dim Myrs As ClsB_Base.DBReader
        Dim MyEr As System.Exception

        ' The result is True only if WWW_UTENTE returns at least one row. An empty table, or any
        ' error while reading it, gives False.
        IsUserManaged = True
        Try
            Sql = "SELECT * FROM " & Table
            Myrs = New ClsB_Base.DBReader(Nothing, Nothing, Sql, False, Nothing, True)
            If Not Myrs.Read() Then IsUserManaged = False
            Myrs.Close()
            Myrs = Nothing
        Catch MyEr
            IsUserManaged = False
        End Try

    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' The error state is reset so that each validation starts clean, and ErroreValidazione
        ' sets ValidateOnError again.
        ValidateOnError = False
        ValidateError = ""

        If _Oper = "" Then ErroreValidazione("Utente obbligatorio", "")
        If Password = "" Then ErroreValidazione("Password obbligatoria", "")

        ' A non-admin user can be saved only if some other user is an admin. For example,
        ' unchecking Admin on the only admin gives the error.
        If Not Admin And Not VerificaSeEsisteAdmin() Then ErroreValidazione("L'utente deve essere un amministratore", "")


        ' Any recorded error returns NoValidate; otherwise the function returns 0.
        If ValidateOnError = True Then
            Return ErrInt.NoValidate
        End If
    End Function
    Private Function VerificaSeEsisteAdmin() As Boolean
        Dim SQL As String
        Dim rs As ClsB_Base.DBReader

        VerificaSeEsisteAdmin = False
        SQL = "SELECT * FROM " & Table & " "
        SQL = SQL & " WHERE AN_ADMIN = " & ClsB_Base.DBFunct.CSQL(True, ClsB_Base.ConvSQL.Bool, False)
        ' The current user is excluded, so the check looks only for admins other than this one.
        SQL = SQL & " AND AN_OPER <> " & ClsB_Base.DBFunct.CSQL(ClsB_Base.Global.Conv(Me.Oper, VariantType.String, ""), ClsB_Base.ConvSQL.Str, False)

        rs = New ClsB_Base.DBReader(Nothing, Nothing, SQL, False, Nothing, True)
        If rs.Read() Then VerificaSeEsisteAdmin = True
        rs.Close()
        rs = Nothing
    End Function

End Class
