''' <summary>
''' Cost centre record in AN_DALRIVIK, also cached in the shared DALRIVIK list under the key from
''' GetKeyForClsList.
''' </summary>
Public Class DALRIVIK
    Inherits ClsB_Base.DBClass

    Private _Codice As String
    Public Descri As String
    Public CostoMinuto As Double
    Public FileProject As String

    Sub New(Optional ByVal CodInput As String = "")
        'Inizializzo le proprietà
        SetPropertiesDefault()

        'Parametri specifici
        If GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08DALRIVIK_WPF"
            WindowGestione_SoloCampiInGriglia = {"AN_COD", "AN_DESCRI", "AN_COSTOMINUTO"}
            WindowGestione_OrderByGriglia = "AN_COD"
        End If

        Table = "AN_DALRIVIK"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "DALRIVIK Codice " & _Codice

        'Se richiesta lettura iniziale
        If _Codice <> "" Then
            ReadTable()
        End If
    End Sub


    'Metodo che tratta le chiavi logiche e fisiche
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        'Aggiunge campo chiave
        TrattaCampi(TIPO, ListPrimaryKeys, "AN_COD", _Codice, "", 5, "Codice" & vbLf & _
                    "Il codice identifica in modo univoco una registrazione" & vbLf & _
                    "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")

        'WindowGestione
        WindowGestione_PKey = _Codice
    End Sub

    'Metodo che tratta tutti gli altri campi
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "AN_DESCRI", Descri, "", 30, "Descrizione" & vbLf & "La descrizione indicata può comparire sulla stampa dei documenti")
        ' Per the help text, this per-minute cost, with the cost centre and time on cycle
        ' operations, is used to value production.
        TrattaCampi(TIPO, ListFields, "AN_COSTOMINUTO", CostoMinuto, 0, 10, "Costo al Minuto" & vbLf & "Il costo al minuto serve per calcolare il valore di una produzione" & vbLf & _
                    "Infatti sulle lavorazioni dei cicli viene riportato il DALRIVIK e il tempo necessario alla realizzazione")
        TrattaCampi(TIPO, ListFields, "AN_FILEPROJECT", FileProject, "", 50, "Nome File Project")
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

        ' Passing False only removes the cache entry. This runs before Elimina_Stop.
        AggiornaGetClsList(False)

        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    'Metodo per salvare l'oggetto sulla tabella
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer
        'Assegno il codice
        If CodInput <> "" Then _Codice = CodInput

        'Inizializzo le proprietà
        Salva_Start(NoVerify, DBM, LabelValidate)

        ' Runs after Salva_Start. It replaces this object's cache entry only when DBCLASS_ULTERR
        ' is 0, so a failed save leaves the cache as it was.
        AggiornaGetClsList(True)

        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

    'metodo che aggiorna la GetClsList
    Private Sub AggiornaGetClsList(ByVal bIns As Boolean)
        'Aggiorno l'elenco in memoria di tutti gli oggetti appartenenti a questa classe
        Try
            ' The key comes from GetKeyForClsList rather than the raw code, so lookups must build
            ' it the same way.
            Dim nKey As String = LormeTo.Gea.GetKeyForClsList(_Codice)
            If DBCLASS_ULTERR = 0 Then
                'Rimuove l'elemento dalla Lista
                If LormeTo.Gea.GetDALRIVIK_List.Contains(nKey) Then
                    ' Removing first keeps the re-insert from meeting an existing key.
                    LormeTo.Gea.GetDALRIVIK_List.Remove(nKey)
                End If

                'Lo reinserisce
                If bIns Then
                    LormeTo.Gea.GetDALRIVIK_List.Add(Me, nKey)
                End If

            End If
        Catch ex As Exception
            ' Cache errors are swallowed, so they never change the code returned by Salva or
            ' Elimina.
            Dim a As String = ""
        End Try
    End Sub

    'Metodo che valida i dati della classe
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' No cost-centre checks exist. ValidateOnError is never set after this reset, so the
        ' function returns 0.
        ValidateOnError = False
        ValidateError = ""

        'Ritorno positivo dell'esito della validazione
        If ValidateOnError = True Then Return ErrInt.NoValidate 'Ci sono errori di validazione
    End Function

End Class
