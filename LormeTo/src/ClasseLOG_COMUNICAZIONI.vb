' Logs one communication in table LOG_COMUNICAZIONI. Each row is identified by channel, recipient
' address or number, subject and date. The constructor normalises the key, sets the table name and
' loads the row with ReadTable. TrattaListaChiavi and TrattaListaCampi pass each key part and each
' field to TrattaCampi with its column name, and ComponiFromJoin builds the FROM clause that links
' AN_ANAG and MA_ANAG. Before a save, Salva_SettaProprietaClasse stamps the operator and time, and
' Salva_ValidaClasse reports blank key parts. GetCodiceCliente separately looks up a customer code
' by email or mobile number.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct

''' <summary>
''' DataCom is part of the key, so two communications with the same channel, address and subject are
''' told apart only by their date value.
''' </summary>
Public Structure Comunicazioni_Chiave
    Public Canale As String
    Public IndirizzoDest As String
    Public Oggetto As String
    Public DataCom As Date

    ''' <summary>
    ''' Ignores the fields of the instance it is called on and returns a new key: channel "EM",
    ''' empty address and subject, and DataCom set to Now, time of day included.
    ''' </summary>
    Public Function GetKeyDefaultValue() As Comunicazioni_Chiave
        Dim k As Comunicazioni_Chiave

        k.Canale = "EM"
        k.IndirizzoDest = ""
        k.Oggetto = ""
        k.DataCom = Now

        GetKeyDefaultValue = k
    End Function
End Structure

Public Class Comunicazioni
    Inherits ClsB_Base.DBClass

    Private _Chiave As Comunicazioni_Chiave

    ''' <summary>
    ''' These descriptions are not assigned in this class; they go to TrattaCampi with MA_ANAG and
    ''' AN_ANAG, the tables that ComponiFromJoin links in.
    ''' </summary>
    Private DescCodArt As String
    Private DescClifor As String
    Private _NumLis As Integer

    Public CliFor As String
    Public CodArt As String
    Public Note As String


    ''' <summary>
    ''' When ClsFather is given, it is handed to SetTransactionObject first, ahead of the table
    ''' setup and the read.
    ''' </summary>
    Sub New(ByVal Key As Comunicazioni_Chiave, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing)
        If Not ClsFather Is Nothing Then SetTransactionObject(ClsFather)

        Table = "LOG_COMUNICAZIONI"
        DescrizioneOggettoDBClass = "Comunicazioni"

        ' Runs before _Chiave is assigned, so the caller's key is the one in place when ReadTable
        ' runs.
        SetPropertiesDefault()

        ' The whole key is copied first. Each part is then replaced by its Conv result, so the
        ' stored parts are held as String and Date before the read.
        _Chiave = Key
        _Chiave.Canale = Conv(Key.Canale, VariantType.String)
        _Chiave.IndirizzoDest = Conv(Key.IndirizzoDest, VariantType.String)
        _Chiave.Oggetto = Conv(Key.Oggetto, VariantType.String)
        _Chiave.DataCom = Conv(Key.DataCom, VariantType.Date)

        ' Loads the row for this key as soon as the object is built.
        LeggiComunicazioni()
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' For the text parts the second value is their own current value, while DataCom gets Now
        ' there. The channel column is given length 3, which fits the default "EM".
        TrattaCampi(TIPO, ListPrimaryKeys, "LG_CANALE", _Chiave.Canale, _Chiave.Canale, 3, _
                    "Canale" & vbCrLf & _
                    "Canale di comunicazione", "", "", False, False, "")
        TrattaCampi(TIPO, ListPrimaryKeys, "LG_DATACOM", _Chiave.DataCom, Now, 10, _
                    "Data" & vbCrLf & _
                    "Data della comunicazione", "", "", False, False, "")
        TrattaCampi(TIPO, ListPrimaryKeys, "LG_INDIRIZZODEST", _Chiave.IndirizzoDest, _Chiave.IndirizzoDest, 50, _
                    "Indirizzo/Numero Destinatario" & vbCrLf & _
                    "Indirizzo Email o Numero Telefonico del Destinatario", "", "", False, False, "")
        TrattaCampi(TIPO, ListPrimaryKeys, "LG_OGGETTO", _Chiave.Oggetto, _Chiave.Oggetto, 50, _
                    "Oggetto" & vbCrLf & _
                    "Oggetto della comunicazione", "", "", False, False, "")
    End Sub
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' AN_RAGSOC and MA_DESCRI name AN_ANAG and MA_ANAG and take True where the other columns
        ' take False, matching the two links made in ComponiFromJoin.
        TrattaCampi(TIPO, ListFields, "LG_CLIFOR", CliFor, "", 5, "Cod.Cliente" & vbCrLf & _
                        "Stakeholder cun cui è avvenuta la comunicazione", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", DescClifor, "", 20, "Cliente", "AN_ANAG", "", True, False, "")

        TrattaCampi(TIPO, ListFields, "LG_CODART", CodArt, "", 18, "Codice Articolo" & vbCrLf & _
                        "Articolo o Prodotto oggetto della comunicazione", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "MA_DESCRI", DescCodArt, "", 20, "Articolo", "MA_ANAG", "", True, False, "")

        TrattaCampi(TIPO, ListFields, "LG_NOTE", Note, "", 32000, "Note" & vbCrLf & _
                        "Note e altre informazioni comunicate o ricevute", "", "", False, False, "")
        ' Operatore and DataUltMod are filled by Salva_SettaProprietaClasse before a save.
        TrattaCampi(TIPO, ListFields, "LG_OPERATORE", Operatore, "", 32000, "", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "LG_DATAULTMOD", DataUltMod, Now, 32000, "", "", "", False, False, "")

    End Sub

    ''' <summary>
    ''' Starts from the table name and adds one link per lookup table through
    ''' ComponiFromJoin_TestLinkTable_Master: AN_ANAG on LG_CLIFOR = AN_COD and MA_ANAG on LG_CODART
    ''' = MA_COD. The result is prefixed with "FROM ".
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim TabBody As String

        TabBody = Table

        TabBody = ComponiFromJoin_TestLinkTable_Master(TabBody, "AN_ANAG", Table & ".LG_CLIFOR = AN_ANAG.AN_COD")
        TabBody = ComponiFromJoin_TestLinkTable_Master(TabBody, "MA_ANAG", Table & ".LG_CODART = MA_ANAG.MA_COD")

        Return "FROM " & TabBody
    End Function

    Private Sub LeggiComunicazioni()
        ReadTable()
    End Sub

#Region "Salva e cancella"
    ''' <summary>
    ''' No return value is set, so this returns 0, the Integer default.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        Operatore = GetSiglaOperatore()
        DataUltMod = Now
    End Function
    ''' <summary>
    ''' Clears the error state, then reports each blank text key part through ErroreValidazione;
    ''' DataCom is not checked. For example, Canale "EM" with an empty IndirizzoDest reports
    ''' "Indirizzo destinatario mancante".
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If _Chiave.Canale = "" Then
            ErroreValidazione("Canale mancante", "")
        End If
        If _Chiave.IndirizzoDest = "" Then
            ErroreValidazione("Indirizzo destinatario mancante", "")
        End If
        If _Chiave.Oggetto = "" Then
            ErroreValidazione("Oggetto mancante", "")
        End If

        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Email takes precedence: when it is non-empty, Cellulare is ignored. When both are empty, ""
    ''' is returned without any query.
    ''' </summary>
    Public Function GetCodiceCliente(Optional ByVal Email As String = "", Optional ByVal Cellulare As String = "") As String
        Dim q As DBReader, SQLQuery As String = ""

        GetCodiceCliente = ""
        If Email <> "" Then
            SQLQuery = "select AN_COD from AN_ANAG where AN_EMAIL = " & CSQL(Email)

        ElseIf Cellulare <> "" Then
            SQLQuery = "select AN_COD from AN_ANAG where AN_CELLULARE = " & CSQL(Cellulare)
        Else
            Return ""
        End If

        ' Only the first row read is used, so if several customers share the value, the first one
        ' returned wins. With no match the result stays "".
        q = New DBReader(, , SQLQuery)
        If q.Read Then
            GetCodiceCliente = Conv(q.FieldValue("AN_COD"), VariantType.String)
        End If
        ' The reader is closed on both the found and the not-found path.
        q.Close()
        q = Nothing
    End Function

    ''' <summary>
    ''' Returns the result of Elimina_Stop, which runs after Elimina_Start with the optional label.
    ''' </summary>
    Function Elimina(Optional ByVal LabelValidate As Object = Nothing) As Integer
        Elimina_Start(LabelValidate)
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function
#End Region
End Class
