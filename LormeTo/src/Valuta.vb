' Maps one row of TA_VALUTA, a currency keyed by a code of up to four characters, to its
' description, its rate against the euro and its rounding step. Loading, saving and deleting go
' through the base start/stop calls. Salva_ValidaClasse checks the rate and rounding before a
' save, and Salva_SettaProprietaClasse refuses an empty code. Each successful save or delete
' refreshes the currency list in Gea so code-to-description lookups see the change.
Imports ClsB_Base.Global

Public Class Valuta
    Inherits ClsB_Base.DBClass

#Region "Proprieta' della classe"

    Private _Codice As String

    Public Descrizione As String
    ''' <summary>
    ''' Cambio is a Single, so a rate keeps about seven significant digits.
    ''' </summary>
    Public Cambio As Single
    Public Arrotondamento As Single

    Public Sub New(Optional ByVal CodInput As String = "")
        MyBase.SetPropertiesDefault()
        If GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08VA_WPF"
            WindowGestione_SoloCampiInGriglia = {"TA_COD", "TA_DESCRI", "TA_CAMBIO", "TA_ARROTBASE"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If
        Table = "TA_VALUTA"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Divisa Codice " & _Codice
        If _Codice <> "" Then
            ReadTable()
        End If
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 4, "Codice" & vbNewLine & "Il codice identifica in modo univoco una registrazione" & vbNewLine & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")
        WindowGestione_PKey = _Codice
    End Sub


    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Descrizione, "", 30, "Descrizione" & vbNewLine & "La descrizione indicata può comparire sulla stampa dei documenti")

        Dim strInfoCambio As String = "Indica il cambio applicato alla valuta di riferimento (Euro)" & VbNewLine &
            "Il cambio viene utilizzato all'atto della registrazione dei documenti per creare movimenti contabili e scadenziario" & VbNewLine &
            "Non esiste una regola predefinita con cui indicare la frequenza di aggiornamento del cambio" & VbNewLine &
            "La decisione spetta all'operatore in base al numero di documenti emessi/ricevuti e a come si muove il mercato valutario"
        ' The default rate is 1 and the default rounding below is 0.01. The validation rejects a
        ' rate of 0 or less and a rounding of 0 or above 1.
        TrattaCampi(TIPO, ListFields, "TA_CAMBIO", Cambio, 1, 10, "Cambio (Contro Euro)" & vbNewLine & strInfoCambio)

        Dim strInfoArrotond As String = "L'arrotondamento eseguito viene riportato sui documenti e ne determina il valore" & VbNewLine &
            "Le divise più utilizzate prevedono che il cambio corretto sia arrotondato al centesimo" & VbNewLine &
            "tuttavia per alcune divise potrebbe essere più adeguato un diverso sistema di arrotondamento"
        TrattaCampi(TIPO, ListFields, "TA_ARROTBASE", Arrotondamento, 0.01, 10, "Arrotondamento" & vbNewLine & strInfoArrotond)
    End Sub

    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        Call MyBase.Elimina_Start(LabelValidate)
        _Codice = CodInput
        If DeleteDetails = True Then
        End If
        ' Called after _Codice is set to the deleted code, so the key removed is that code's.
        AggiornaGetClsList(False)
        Return MyBase.Elimina_Stop(DBCLASS_ULTERR)
    End Function
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Call MyBase.Salva_Start(NoVerify, DBM, LabelValidate)
        ' Runs before Salva_Stop and replaces the list entry only if DBCLASS_ULTERR is still 0.
        AggiornaGetClsList(True)
        Return MyBase.Salva_Stop(DBCLASS_ULTERR)
    End Function
    Private Sub AggiornaGetClsList(ByVal bIns As Boolean)
        '
        ' Aggiorno le classi Liste gestite da getclslist per velocizzare le routine di conversione codice->descrizione
        ' 30-06-2011
        '
        Try
            Dim KeyAgg As String = GetKeyForClsList(_Codice)
            If MyBase.DBCLASS_ULTERR = 0 Then
                ' Removing before adding keeps one entry per key. Any exception is swallowed, so
                ' list trouble does not change the save result.
                If Gea.GetValuta_List.Contains(KeyAgg) Then Gea.GetValuta_List.Remove(KeyAgg)
                If bIns = True Then Gea.GetValuta_List.Add(Me, KeyAgg)
            End If
        Catch ex As Exception
            Dim NotUsed = ""
        End Try
    End Sub

    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""

        ' Example: Arrotondamento 0.01 with Cambio 1.1 passes. A rounding of 0 fails the first
        ' check, 1.5 fails the second, and a Cambio of 0 fails the third. All three checks run
        ' before the flag is tested.
        If Arrotondamento = 0 Then ErroreValidazione("Inserire il valore di arrotontamento (valore consigliato 0,01)")
        If Arrotondamento > 1 Then ErroreValidazione("Il valore di arrotontamento non può essere superiore a 1")
        If Cambio <= 0 Then ErroreValidazione("Inserire il valore del cambio (come comunemente comunicato, EUR/Divisa)")

        ' NoValidate is returned when the checks above have set ValidateOnError.
        If ValidateOnError = True Then Return ErrInt.NoValidate

        Return 0
    End Function

    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' An empty code is refused with DbCommandFailed; nothing else is set here.
        If _Codice = "" Then Return ErrInt.DbCommandFailed

        Return 0
    End Function

#End Region

End Class
