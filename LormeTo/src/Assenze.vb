''' <summary>
''' Absence type record in TA_ASSENZE, cached in the shared absences list. Unlike the other classes
''' here, it sets no management window.
''' </summary>
Public Class Assenze
    Inherits ClsB_Base.DBClass

    Public LungCodice As Integer = 5
    Private _Codice As String
    Public Descri As String
    Public PLUSORARIO As Boolean
    Public PROGCONG As Boolean

    Sub New(Optional ByVal CodInput As String = "")
        'Inizializzo le proprietà
        SetPropertiesDefault()

        Table = "TA_ASSENZE"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Assenza Codice " & _Codice

        'Se richiesta lettura iniziale
        If _Codice <> "" Then
            ReadTable()
        End If
    End Sub


    'Metodo che tratta le chiavi logiche e fisiche
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' The key column is sized 4 here.
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 4, "Codice")
    End Sub

    'Metodo che tratta tutti gli altri campi
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Descri, "", 30, "Descrizione")
        ' RIDSTIP is a Single declared further down near Salva, and it defaults to 0.
        TrattaCampi(TIPO, ListFields, "TA_RIDSTIP", RIDSTIP, 0, 10, "% Riduzione Stipendio")
        TrattaCampi(TIPO, ListFields, "TA_PLUSORARIO", PLUSORARIO, False, 10, "Plus Orario")
        TrattaCampi(TIPO, ListFields, "TA_PROGCONG", PROGCONG, False, 10, "Progr.Cong.")
    End Sub

    'Metodo che valida i dati della classe
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' No checks are defined. ValidateOnError stays False, so this always returns 0.
        ValidateOnError = False
        ValidateError = ""

        'Ritorno positivo dell'esito della validazione
        If ValidateOnError = True Then Return ErrInt.NoValidate 'Ci sono errori di validazione
    End Function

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

        ' Removes the cached entry only when DBCLASS_ULTERR is 0. This runs before Elimina_Stop.
        AggiornaGetClsList(False)

        Return Elimina_Stop(DBCLASS_ULTERR) 'Ritorna il Codice di Errore
    End Function

    ''' <summary>
    ''' Percentage stored in TA_RIDSTIP, mapped in TrattaListaCampi with the other fields.
    ''' </summary>
    Public RIDSTIP As Single
    'Metodo per salvare l'oggetto sulla tabella
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer
        'Assegno il codice
        If CodInput <> "" Then _Codice = CodInput

        'Inizializzo le proprietà
        Salva_Start(NoVerify, DBM, LabelValidate)

        ' Runs after Salva_Start and replaces the cached entry only when DBCLASS_ULTERR is 0.
        AggiornaGetClsList(True)

        Return Salva_Stop(DBCLASS_ULTERR) 'Ritorna il Codice di Errore
    End Function

    'metodo che aggiorna la GetClsList
    Private Sub AggiornaGetClsList(ByVal bIns As Boolean)
        'Aggiorno l'elenco in memoria di tutti gli oggetti appartenenti a questa classe
        Try
            ' Lookups must use the same key function. List errors are swallowed below, so the
            ' returned code is unaffected.
            Dim nKey As String = LormeTo.Gea.GetKeyForClsList(_Codice)
            If DBCLASS_ULTERR = 0 Then
                'Rimuove l'elemento dalla Lista
                If LormeTo.Gea.GetAssenze_List.Contains(nKey) Then
                    LormeTo.Gea.GetAssenze_List.Remove(nKey)
                End If

                'Lo reinserisce
                If bIns Then
                    LormeTo.Gea.GetAssenze_List.Add(Me, nKey)
                End If

            End If
        Catch ex As Exception
            Dim a As String = ""
        End Try
    End Sub
End Class
