' Maps one row of table NO_OPTIONAL, keyed by a code of up to four characters, with description,
' cost and notes. The constructor sets up the WPF management window only when GBL_TABE00_GESTWND
' is true, then loads the row if a code is given. The key and field overrides pass each column
' with its size and label to TrattaCampi, while Salva and Elimina wrap the base Start/Stop calls
' and return the last error code.
Imports ClsB_Base
Public Class NoleggioOptionals
    Inherits DBClass
    'Definizione Variabili principali
    Private _Codice As String
    Public Descrizione As String = ""
    Public Costo As Double = 0
    Public Note As String = ""

    Public Sub New(Optional ByVal CodInput As String = "")
        MyBase.SetPropertiesDefault()
        'Definizione inizializzazione struttura valori di GESTIONE WPF
        If GBL_TABE00_GESTWND = True Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08NO_WPF"
            WindowGestione_SoloCampiInGriglia = {"OPTIONAL", "DESCRIZIONE"}
            WindowGestione_OrderByGriglia = "OPTIONAL"
        End If
        Table = "NO_OPTIONAL"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Optional Codice " & _Codice
        ' An empty code skips the read, so the fields keep their defaults.
        If _Codice <> "" Then ReadTable()
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "OPTIONAL", _Codice, "", 4, "Optional" & vbCrLf _
                                        & "Codice o nome del servizio opzionale")
        ' Keeps the window's key equal to the current code.
        WindowGestione_PKey = _Codice
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "DESCRIZIONE", Descrizione, , 50, "Descrizione" & vbCrLf _
                                        & "Descrizione del servizio opzionale")
        TrattaCampi(TIPO, ListFields, "COSTO", Costo, 0, 10, "Costo" & vbCrLf _
                                        & "Costo del servizio opzionale")
        ' Notes allow up to 32000 characters, against 50 for the description.
        TrattaCampi(TIPO, ListFields, "OP_NOTE", Note, , 32000, "Note" & vbCrLf _
                                        & "Note del servizio opzionale")
    End Sub

    'Functions
    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        Call Elimina_Start(LabelValidate)
        ' The code is set only after Elimina_Start, so the row removed is the one given here.
        _Codice = CodInput
        If DeleteDetails = True Then
        End If
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, _
                          Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer
        ' An empty CodInput keeps the code already loaded.
        If CodInput <> "" Then _Codice = CodInput
        Call Salva_Start(NoVerify, DBM, LabelValidate)
        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer
        'Funzione personale di validazione classe
        ValidateOnError = False
        ValidateError = ""
        ' ValidateOnError is forced to False just above, so this always returns 0.
        If ValidateOnError = True Then Return DBClass.SalvaValidateResult.ERROR Else Return 0
    End Function
End Class
