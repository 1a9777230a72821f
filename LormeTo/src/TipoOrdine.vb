''' <summary>
''' Maps one row of TA_TIPOORDINE, keyed by a two-character TA_COD, to the print module settings, a
''' one-character series, the passive-cycle flag and a causal code. It also keeps the shared
''' GetTipoOrd_List collection in step with saves and deletions. The constructor sets defaults and
''' the table name. When GBL_TABE00_GESTWND is set, it also sets the grid window settings, and it
''' reads the row when given a code. Salva and Elimina set _Codice and call AggiornaGetClsList
''' between the base start and stop calls, before the result is returned.
''' </summary>
Public Class TipoOrdine
    Inherits ClsB_Base.DBClass


    'DATABASE
    Private _Codice As String
    Public Descri As String
    Public Modulo As String
    Public ModuliAlternativi As String

    Public Serie As String      'Inserito in ABW248

    Public PASSIVI As Boolean
    Public Causale As String

    Public Sub New(Optional ByVal CodInput As String = "")
        SetPropertiesDefault()

        If Not GBL_TABE00_GESTWND Then
            'LETTURA DA RPT_PARAMETERS
        Else
            'LETTURA DA APPLICATION SETTINGS
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08TO_WPF"
            ' The grid shows code, description, series, module and the passive flag, ordered by
            ' code.
            WindowGestione_SoloCampiInGriglia = New String() {"TA_COD", "TA_DESCRI", "TA_SERIE", "TA_MODULO", "TA_PASSIVI"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If

        Me.Table = "TA_TIPOORDINE"

        _Codice = CodInput
        DescrizioneOggettoDBClass = "Tipo Ordine Codice " & _Codice
        If _Codice <> "" Then
            ' The table name and key are assigned before this read.
            Me.ReadTable()
        End If
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        '
        ' SE SI APPORTA MODIFICHE QUI DENTRO OCCORRE ITERARE LA MODIFICA ANCHE SUL PROGETTO DRATAVIO VIEW EST
        '

        TrattaCampi(TIPO, Me.ListPrimaryKeys, "TA_COD", _Codice, "", 2, "Codice" & vbCrLf & "Il codice identifica in modo univoco una registrazione" & vbCrLf & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")

        WindowGestione_PKey = _Codice
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        'Revisione PI-3900 del 20220901
        TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Descri, "", 30, "Descrizione" & vbCrLf & "La descrizione indicata può comparire sulla stampa dei documenti")
        ' Serie has size 1, so each order type carries at most a single series character.
        TrattaCampi(TIPO, Me.ListFields, "TA_SERIE", Serie, "", 1, "Serie" & vbCrLf & "Serie di numerazione associata al tipo di documento emesso" & vbCrLf & "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbCrLf & "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbCrLf & "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno")
        TrattaCampi(TIPO, Me.ListFields, "TA_MODULO", Modulo, "", 10, "Modulo" & vbCrLf & "Modulo da utilizzare per la stampa dei documenti")
        ' Alternative modules share one long column of size 32000, and the help text asks for one
        ' module name per line.
        TrattaCampi(TIPO, Me.ListFields, "TA_MODULI_ALTERNATIVI", ModuliAlternativi, "", 32000, "Elenco Moduli Alternativi" & vbCrLf & "Elenco dei Moduli (Alternativi al modulo Base) per la stampa dei documenti" & vbCrLf & "La stampa dei moduli alternativi permette di creare una serie di impostazioni di stampa diverse per lo stesso tipo di doumento" & vbCrLf & "Ogni modulo avrà l'impostazione base modificabile nelle 'impostazioni di stampa'" & vbCrLf & "Nel documento l'operatore potrà indicare se e quale modulo alternativo usare per la stampa" & vbCrLf & "Indicare un solo nome di modulo alternativo per ogni riga senza altri parametri")
        TrattaCampi(TIPO, Me.ListFields, "TA_PASSIVI", PASSIVI, False, 10, "Passivi" & vbCrLf & "Indica se il tipo di registrazione è parte del ciclo passivo")
        ' The default causal code comes from GetGBL_CAUSALI_VENDITA() rather than an empty string.
        TrattaCampi(TIPO, Me.ListFields, "TA_CAUSALE", Causale, GetGBL_CAUSALI_VENDITA(), 2, "Causale di Magazzino" & vbCrLf & "USATA SOLO IN VERSIONI PERSONALIZZATE" & vbCrLf & "Causale di Movimentazione di Magazzino (o di Contabilità)" & vbCrLf & "In base alla causale è possibile definire se deve essere movimenta il carico e/o lo scarico" & vbCrLf & "Per maggiori dettagli sull'operatività si veda come sono definite le causali in 'Gestione Tabelle'")
    End Sub

    'Revisione PI-2485 del 20170417
    Public Overloads Function Elimina(ByVal CodInput As String,
                        Optional ByVal DeleteDetails As Boolean = True,
                        Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer

        Elimina_Start(LabelValidate)

        _Codice = CodInput

        If DeleteDetails = True Then

        End If
        ' With bIns False the entry for this code is only removed from GetTipoOrd_List, and only
        ' if no error code is set at this point.
        AggiornaGetClsList(False)   '2022-10-13
        Return Elimina_Stop(DBCLASS_ULTERR)

    End Function

    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True,
                                    Optional DBM As ClsB_Base.DBMaster = Nothing,
                                    Optional ByVal LabelValidate As Object = Nothing,
                                    Optional ByVal CodInput As String = "") As Integer
        'Revisione PI-3439 del 20200615
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        Salva_Start(NoVerify, DBM, LabelValidate)

        ' Refreshes the list entry after Salva_Start and before Salva_Stop, so the refresh is
        ' skipped when an error code is already set.
        AggiornaGetClsList(True)   '2022-10-13

        'Salvo i dati (eccetto le chiavi primarial  che sono già aggiornate)

        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer
        Me.ValidateOnError = False
        Me.ValidateError = ""

        If ValidateOnError Then
            Return ClsB_Base.DBClass.SalvaValidateResult.ERROR
        Else
        End If
    End Function

    ''' <summary>
    ''' Turns _Codice into a list key with GetKeyForClsList and, when DBCLASS_ULTERR is 0, removes
    ''' any entry under that key. When bIns is True it then adds this instance. For example, saving
    ''' code "OC" replaces the "OC" entry with this object, while deleting "OC" just drops it.
    ''' </summary>
    Private Sub AggiornaGetClsList(ByVal bIns As Boolean)
        Dim str As String = ""
        Try
            str = GetKeyForClsList(_Codice)
            If DBCLASS_ULTERR = 0 Then
                ' Removing first means a re-save replaces the entry instead of adding a second one
                ' under the same key.
                If GetTipoOrd_List.Contains(str) Then
                    GetTipoOrd_List.Remove(str)
                End If
                If bIns Then
                    ' The object itself is stored, so the list holds this instance with its
                    ' current field values.
                    GetTipoOrd_List.Add(Me, str, Nothing, Nothing)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
