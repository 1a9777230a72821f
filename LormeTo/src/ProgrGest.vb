''' <summary>
''' Works the same way as ProgrCont, but on table TA_PRGEST with window TABE08PG_WPF: one row keyed
''' by TA_COD, plus description and value columns. The constructor applies defaults, sets up the
''' grid window only when GBL_TABE00_GESTWND is True, and reads the row only when a code is given.
''' The key and field overrides bind _Codice, Descri and Valore to the base lists, with TIPO
''' choosing the operation. Salva and Elimina set the code before the base start call and return the
''' result of the base stop call.
''' </summary>
Public Class ProgrGest
    Inherits DBClass
#Region "Dichiarazione campi"
    Private _Codice As String
    Public Descri As String
    Public Valore As String
#End Region
    Public Sub New(Optional ByVal CodInput As String = "")
        ' ********************************************************************************
        ' Inizializzazione dati
        ' ********************************************************************************
        SetPropertiesDefault()
        ' The window DLL, name, grid columns and sort order are filled in only when the global
        ' flag is on.
        If GBL_TABE00_GESTWND = True Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08PG_WPF"
            WindowGestione_SoloCampiInGriglia = {"TA_COD", "TA_DESCRI", "TA_VALORE"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If
        ' The table name must be in place before ReadTable runs, because the row is looked up
        ' there by TA_COD.
        Table = "TA_PRGEST"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Progr. Codice " & _Codice
        ' An empty code skips the read, leaving a blank record that can be filled in and written
        ' with Salva.
        If _Codice <> "" Then
            ReadTable()
        End If
    End Sub
#Region "Override procedure"
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' ********************************************************************************
        'Tratta lista campi chiavi
        ' ********************************************************************************
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 2, "Codice" & vbCrLf &
                    "Il codice identifica in modo univoco una registrazione" & vbCrLf &
                    "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")
        ' The code is copied into WindowGestione_PKey each time keys are processed.
        WindowGestione_PKey = _Codice
    End Sub
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        ' ********************************************************************************
        'Tratta lista campi
        ' ********************************************************************************
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Descri, "", 30, "Descrizione" & vbCrLf &
                    "La descrizione indicata può comparire sulla stampa dei documenti")
        ' The progressive value is stored as text. The help lists three formats, a plain number,
        ' AAAA_NNN or GG/MM/AAAA, and none of them is checked here.
        TrattaCampi(TIPO, ListFields, "TA_VALORE", Valore, "", 20, "Valore" & vbCrLf &
                    "Valore del progressivo espresso in Numero Progressivo, in Anno+Numero Progressivo (AAAA_NNN) oppure in data (GG/MM/AAAA)")
    End Sub
#End Region
#Region "Funzioni generali"
    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        ' ********************************************************************************
        'Routine eliminazione
        ' ********************************************************************************
        Elimina_Start(LabelValidate)
        ' The code passed in takes the place of the one held, so the deletion works on CodInput.
        _Codice = CodInput
        If DeleteDetails = True Then
        End If
        ' DBCLASS_ULTERR is given to Elimina_Stop, and its result becomes the function's return
        ' value.
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function
    Public Function Salva(Optional ByVal NoVerify As Boolean = True,
    Optional ByVal DBM As DBMaster = Nothing,
    Optional ByVal LabelValidate As Object = Nothing,
    Optional ByVal CodInput As String = "") As Integer
        ' ********************************************************************************
        'Routine salvataggio stato della classe (inserimento o modifica)
        ' ********************************************************************************
        If CodInput <> "" Then
            _Codice = CodInput
        End If
        ' The verify flag, the optional DBMaster and the label go to the base start routine, and
        ' the stop routine turns the last error into the result.
        Salva_Start(NoVerify, DBM, LabelValidate)
        Return Salva_Stop(DBCLASS_ULTERR)
    End Function
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' ********************************************************************************
        'Valida la classe primo di scrivere
        ' ********************************************************************************
        ValidateOnError = False
        ValidateError = ""
        If ValidateOnError = True Then
            Return ErrInt.NoValidate
        End If
    End Function
#End Region
End Class
