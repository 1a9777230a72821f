''' <summary>
''' Maps one row of the TA_PROGETTI table, keyed by TA_COD, to public fields and back through the
''' DBClass base. The constructor sets defaults and the table name. When GBL_TABE00_GESTWND is set,
''' it also sets the grid window settings. A non-empty code makes it read the row at once.
''' TrattaListaChiavi and TrattaListaCampi pass each column to TrattaCampi with its field, a
''' default, a size and help text, forwarding the caller's TIPO unchanged. Salva and Elimina set
''' _Codice and wrap the base start/stop calls, returning what the stop call gives for
''' DBCLASS_ULTERR.
''' </summary>
Public Class Progetti
    Inherits ClsB_Base.DBClass


    'DATABASE
    Private _Codice As String
    Public Descri As String
    Public Note As String
    Public PASSIVI As Boolean
    Public CHIUSO As Boolean
    Public FPA_OrdAcq_Num As String 'RIFERIMENTO ORD. ACQUISTO (FATT. ELETTRONICA)
    Public FPA_OrdAcq_Data As Date
    Public FPA_NumItem As String    'NUM.ITEM
    Public FPA_CodiceCommessaConvenzione As String
    Public FPA_CodiceCUP As String
    Public FPA_CodiceCIG As String
    Public AggiungiInElenco As Boolean
    Public E3000_CodCliFor As String
    Public E3000_DataContratto As Date
    Public E3000_NumFat_Contratto As String
    Public E3000_NumDoc As String
    Public E3000_Impon As Double
    Public E3000_Imposta As Double
    Public E3000_PercIva As Single
    Public E3000_CodEsenz As String
    Public E3000_CodPagam As String

    ''' <summary>
    ''' Builds the object and loads the matching row at once when CodInput is not empty. For
    ''' example, New("P01") sets the description to "Progetti Codice P01" and calls ReadTable, while
    ''' New() leaves an empty key, a description of "Progetti Codice " and reads nothing.
    ''' </summary>
    Public Sub New(Optional ByVal CodInput As String = "")
        ' Runs before anything else, so every later assignment in this constructor takes
        ' precedence over what it sets.
        SetPropertiesDefault()

        ' The grid window settings are filled in only when GBL_TABE00_GESTWND is set; otherwise
        ' this branch does nothing.
        If Not GBL_TABE00_GESTWND Then
            'LETTURA DA RPT_PARAMETERS
        Else
            'LETTURA DA APPLICATION SETTINGS
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08PRJ_WPF"
            ' Limits the management grid to the code, description and the two flag columns,
            ' ordered by code.
            WindowGestione_SoloCampiInGriglia = New String() {"TA_COD", "TA_DESCRI", "TA_PASSIVI", "TA_CHIUSO"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If

        Me.Table = "TA_PROGETTI"

        _Codice = CodInput
        DescrizioneOggettoDBClass = "Progetti Codice " & _Codice
        ' ReadTable runs last, after the table name and key have been assigned.
        If _Codice <> "" Then
            Me.ReadTable()
        End If
    End Sub

    ''' <summary>
    ''' TA_COD is the only primary key column, bound to _Codice with an empty default and size 10.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        TrattaCampi(TIPO, Me.ListPrimaryKeys, "TA_COD", _Codice, "", 10, "Codice" & vbCrLf & "Il codice identifica in modo univoco una registrazione" & vbCrLf & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")

        ' Assigned after the TrattaCampi call, so the window key matches _Codice as it stands once
        ' that call returns.
        WindowGestione_PKey = _Codice
    End Sub

    ''' <summary>
    ''' Every non-key column is listed once here, and the same TIPO is forwarded to each call, so a
    ''' column added here is handled for any TIPO value.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        'Revisione PI-3900 del 20220901
        TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Descri, "", 30, "Descrizione" & vbCrLf & "La descrizione indicata può comparire sulla stampa dei documenti")
        TrattaCampi(TIPO, Me.ListFields, "TA_NOTE", Note, "", 150, "Note" & vbCrLf & "Brevi note per definire la tipologia del progetto")
        ' Boolean columns here all default to False.
        TrattaCampi(TIPO, Me.ListFields, "TA_PASSIVI", PASSIVI, False, 10, "Passivi" & vbCrLf & "Indica se il tipo di registrazione è parte del ciclo passivo")
        TrattaCampi(TIPO, Me.ListFields, "TA_CHIUSO", CHIUSO, False, 10, "Chiuso" & vbCrLf & "Il progetto è terminato o non è più attivo" & vbCrLf & "Se chiuso non lo carica in su liste a video, non è selezionabile e non viene riproposto in caso di modifica di un vecchio documento.")
        TrattaCampi(TIPO, Me.ListFields, "TA_AGGIUNGIFATTURE_INELENCO", AggiungiInElenco, False, 10, "Aggiungi In Esterometro")

        ' The six FPA columns below share the same help text after their own title line.
        TrattaCampi(TIPO, Me.ListFields, "TA_PA_ORDACQ_NUM", FPA_OrdAcq_Num, "", 20, "Rif.Ord.Acquisto" & vbCrLf & "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf & "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        ' This date defaults to a fixed 1/1/2000, unlike TA_DATACONTRATTO below, which defaults to
        ' the current date.
        TrattaCampi(TIPO, Me.ListFields, "TA_PA_ORDACQ_DATA", FPA_OrdAcq_Data, #1/1/2000#, 10, "Data Ord.Acquisto" & vbCrLf & "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf & "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        TrattaCampi(TIPO, Me.ListFields, "TA_PA_ORDACQ_RIGA", FPA_NumItem, "", 20, "Num.Item" & vbCrLf & "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf & "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        TrattaCampi(TIPO, Me.ListFields, "TA_PA_CODICE_COMMESSA", FPA_CodiceCommessaConvenzione, "", 100, "Cod.Commessa/Convenzione" & vbCrLf & "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf & "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        TrattaCampi(TIPO, Me.ListFields, "TA_PA_CUP", FPA_CodiceCUP, "", 15, "CUP" & vbCrLf & "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf & "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        TrattaCampi(TIPO, Me.ListFields, "TA_PA_CIG", FPA_CodiceCIG, "", 15, "CIG" & vbCrLf & "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf & "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")

        TrattaCampi(TIPO, Me.ListFields, "TA_CLIFOR", E3000_CodCliFor, "", 5, "Cod.Cliente/Fornitore")
        ' The column name TA_CODPADRE does not follow the field name; it holds E3000_NumDoc.
        TrattaCampi(TIPO, Me.ListFields, "TA_CODPADRE", E3000_NumDoc, "", 10, "Num.Documento")

        TrattaCampi(TIPO, Me.ListFields, "TA_DATACONTRATTO", E3000_DataContratto, Now.Date, 32000, "Data Contratto")
        TrattaCampi(TIPO, Me.ListFields, "TA_NUMFAT_CONTRATTO", E3000_NumFat_Contratto, "", 15, "Rifer.Contratto")

        ' The amounts and the VAT rate default to 0 and use 32000 as their size, as the contract
        ' date does.
        TrattaCampi(TIPO, Me.ListFields, "TA_IMPON", E3000_Impon, 0, 32000, "Imponibile (in Euro)")
        TrattaCampi(TIPO, Me.ListFields, "TA_IMPOSTA", E3000_Imposta, 0, 32000, "Imposta (in Euro)")
        ' E3000_PercIva is a Single, while the two amounts above are Double.
        TrattaCampi(TIPO, Me.ListFields, "TA_PERCIVA", E3000_PercIva, 0, 32000, "% IVA")

        TrattaCampi(TIPO, Me.ListFields, "TA_ESENZ", E3000_CodEsenz, "", 3, "Cod.Esenzione")
        TrattaCampi(TIPO, Me.ListFields, "TA_PAGAM", E3000_CodPagam, "", 3, "Cod.Pagamento")
    End Sub

    'Revisione PI-2485 del 20170417
    Public Overloads Function Elimina(ByVal CodInput As String,
                        Optional ByVal DeleteDetails As Boolean = True,
                        Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer

        ' Elimina_Start runs before the key is assigned. The Integer returned is whatever
        ' Elimina_Stop makes of DBCLASS_ULTERR.
        Elimina_Start(LabelValidate)

        _Codice = CodInput

        If DeleteDetails = True Then
        End If
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' CodInput replaces the key only when it is non-empty. For example, Salva(CodInput:="P02")
    ''' saves under P02, while Salva() keeps the key already loaded or set.
    ''' </summary>
    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True,
                                    Optional DBM As ClsB_Base.DBMaster = Nothing,
                                    Optional ByVal LabelValidate As Object = Nothing,
                                    Optional ByVal CodInput As String = "") As Integer
        'Revisione PI-3439 del 20200615
        If CodInput <> "" Then
            _Codice = CodInput
        End If

        ' The save is bracketed by Salva_Start and Salva_Stop, and the result is what Salva_Stop
        ' returns for DBCLASS_ULTERR.
        Salva_Start(NoVerify, DBM, LabelValidate)

        'Salvo i dati (eccetto le chiavi primarial  che sono già aggiornate)

        Return Salva_Stop(DBCLASS_ULTERR)
    End Function


    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' Clears the validation flag and message before any check.
        Me.ValidateOnError = False
        Me.ValidateError = ""

        If ValidateOnError Then
            Return ClsB_Base.DBClass.SalvaValidateResult.ERROR
        Else
        End If
    End Function
End Class
