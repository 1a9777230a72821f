' Reads, saves and deletes the stock movement reasons kept in table TA_CAUSALE, keyed by the
' two-character code TA_COD, on top of the shared DBClass base. The constructor sets up the
' management grid and the table, then reads the record at once when it is given a code.
' TrattaListaChiavi and TrattaListaCampi bind the columns to the public members through
' TrattaCampi, and the TIPO argument selects the operation the base is carrying out. Salva and
' Elimina wrap the base start and stop calls, and after a run with no error they update the
' Gea.GetCausaleMagazzino_List collection, which is keyed by the same code.
Imports ClsB_Base
Imports ClsB_BaseUC

Public Class CausaleMagazzino
    Inherits ClsB_Base.DBClass
    ' Dati associati alla classe
    Private _Codice As String   ' 2
    Public Descri As String   ' 18
    Public Carico As Boolean    ' 1
    Public Scarico As Boolean   ' 1
    Public VENDITA As Boolean
    Public VALORIZZAZIONE As Boolean
    Public TIPOFATTURA_GENERATA As String   ' 2
    Public SERIE As String   ' 1
    Public TipoDocumento As String  ' 15
    Public Modulo As String  ' 10
    Public ModuliAlternativi As String  ' 32000
    '
    Public PREZZOCOSTO As Boolean   ' 1
    Public ACQLAV As Boolean   ' 1
    Public ACQMONT As Boolean   ' 1
    Public ESPLCAR As Boolean   ' 1
    Public ESPLSCAR As Boolean   ' 1
    Public ESPLANNULLA As Boolean   ' 1
    ' ************************************************************* Costruttore
    Public Sub New(Optional ByVal CodInput As String = "")
        SetPropertiesDefault()   ' + ImpostaPath Automatico se inizia con $
        If Gea.GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08CAUM_WPF"
            ' ReDim with an upper bound of 7 gives eight slots, indexes 0 to 7, one for each
            ' column assigned below. A new grid column needs a higher bound as well as its own
            ' assignment.
            ReDim WindowGestione_SoloCampiInGriglia(7)
            WindowGestione_SoloCampiInGriglia(0) = "TA_COD"
            WindowGestione_SoloCampiInGriglia(1) = "TA_DESCRI"
            WindowGestione_SoloCampiInGriglia(2) = "TA_CARICO"
            WindowGestione_SoloCampiInGriglia(3) = "TA_SCARICO"
            WindowGestione_SoloCampiInGriglia(4) = "TA_VENDITA"
            WindowGestione_SoloCampiInGriglia(5) = "TA_VALORIZZAZIONE"
            WindowGestione_SoloCampiInGriglia(6) = "TA_TIPOFATTURA_GENERATA"
            WindowGestione_SoloCampiInGriglia(7) = "TA_SERIE"
            ' The grid lists reasons in code order, using the same column as the primary key.
            WindowGestione_OrderByGriglia = "TA_COD"
        End If
        Table = "TA_CAUSALE"
        ' Vero Database o coll. alternativa oppure ricerca con altra chiave
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Causale Magazzino Codice " & _Codice
        ' Only a non-empty code triggers the read. With the default empty argument, the instance
        ' keeps the values set by SetPropertiesDefault, ready to be filled in and saved.
        If _Codice <> "" Then ReadTable()   ' auto-lettura
    End Sub
    ' ******************************************** indica chiavi primarie
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' The same call serves every operation the base passes in TIPO. It ties column TA_COD to
        ' _Codice, with an empty default and a width of 2, and the help text states that the code
        ' must be unique.
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 2,
            "Codice" & vbCrLf &
            "Il codice identifica in modo univoco una registrazione" & vbCrLf &
            "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")
        ' Each time the keys are processed, the window key is refreshed, so the management window
        ' follows the record currently loaded.
        WindowGestione_PKey = _Codice
    End Sub
    ' ******************************************** indica campi
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        ' Every call passes the column, the bound member, a default, a width and the help text, in
        ' that order. Carico, Scarico and VENDITA default to True, while the other flags default
        ' to False.
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Descri, "", 30,
            "Descrizione" & vbCrLf &
            "La descrizione indicata può comparire sulla stampa dei documenti")
        TrattaCampi(TIPO, ListFields, "TA_CARICO", Carico, True, 10,
            "Carico" & vbCrLf &
            "Il movimento genera un carico per le quantità indicate nel documento")
        TrattaCampi(TIPO, ListFields, "TA_SCARICO", Scarico, True, 10,
            "Scarico" & vbCrLf &
            "Il movimento genera uno scarico per le quantità indicate nel documento")
        TrattaCampi(TIPO, ListFields, "TA_VENDITA", VENDITA, True, 10,
            "Vendita" & vbCrLf &
            "Identifica un movimento di vendita a cui seguirà fattura")
        TrattaCampi(TIPO, ListFields, "TA_VALORIZZAZIONE", VALORIZZAZIONE, False, 15,
            "Valorizzazione" & vbCrLf &
            "Identifica un tipo di movimento il cui importo determina il valore di magazzino degli articoli" & vbCrLf &
            "Utilizzato solo per valorizzazioni LIFO, FIFO e Costo Medio")
        TrattaCampi(TIPO, ListFields, "TA_TIPOFATTURA_GENERATA", TIPOFATTURA_GENERATA, "", 2,
            "Tipo Fattura da Generare" & vbCrLf &
            "Se rappresenta un movimento di vendita, identifica il tipo da utilizzare nel documento generato")
        TrattaCampi(TIPO, ListFields, "TA_SERIE", SERIE, "", 1,
            "Serie DDT" & vbCrLf &
            "Serie di numerazione associata al tipo di documento emesso" & vbCrLf &
            "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbCrLf &
            "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbCrLf &
            "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno")
        TrattaCampi(TIPO, ListFields, "TA_TIPODOCUMENTO", TipoDocumento, "", 20,
            "Tipo Documento" & vbCrLf &
            "Il tipo del documento viene riportato sulla stampa del DDT" & vbCrLf &
            "Se non indicato assume 'Doc.Di Trasp.' in sede di stampa")
        TrattaCampi(TIPO, ListFields, "TA_MODULO", Modulo, "", 10,
            "Modulo" & vbCrLf &
            "Modulo da utilizzare per la stampa dei documenti")
        ' The width of 32000 holds a multi-line list. According to the help text, each line
        ' carries exactly one alternative module name and nothing else.
        TrattaCampi(TIPO, ListFields, "TA_MODULI_ALTERNATIVI", ModuliAlternativi, "", 32000,
                    "Elenco Moduli Alternativi" & vbCrLf &
                    "Elenco dei Moduli (Alternativi al modulo Base) per la stampa dei documenti" & vbCrLf &
                    "La stampa dei moduli alternativi permette di creare una serie di impostazioni di stampa diverse per lo stesso tipo di doumento" & vbCrLf &
                    "Ogni modulo avrà l'impostazione base modificabile nelle 'impostazioni di stampa'" & vbCrLf &
                    "Nel documento l'operatore potrà indicare se e quale modulo alternativo usare per la stampa" & vbCrLf &
                    "Indicare un solo nome di modulo alternativo per ogni riga senza altri parametri")

        '
        TrattaCampi(TIPO, ListFields, "TA_PREZZOCOSTO", PREZZOCOSTO, False, 15,
            "** Prezzo di Costo (non usato)")
        ' This flag and the ones after it are labelled as not used in their help text, but they
        ' are still mapped, so their columns stay in the field list.
        TrattaCampi(TIPO, ListFields, "TA_ACQLAV", ACQLAV, False, 15,
            "** Acq.C/Lav. (non usato)")
        TrattaCampi(TIPO, ListFields, "TA_ACQMONT", ACQMONT, False, 15,
            "** Acq.C/Mont. (non usato)")
        TrattaCampi(TIPO, ListFields, "TA_ESPLCAR", ESPLCAR, False, 15,
            "** Espl.Carico (non usato)")
        TrattaCampi(TIPO, ListFields, "TA_ESPLSCAR", ESPLSCAR, False, 15,
            "** Espl.Scarico (non usato)")
        TrattaCampi(TIPO, ListFields, "TA_ESPLANNULLA", ESPLANNULLA, False, 15,
            "** Annulla Espl. (non usato)")
    End Sub
    ' ******************************** Elimina la registrazione in gestione
    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        ' The start call comes before the key is set from CodInput. The code passed here, not the
        ' loaded one, then decides which collection entry is dropped.
        Elimina_Start(LabelValidate)
        _Codice = CodInput
        If DeleteDetails Then
            ' Eliminazione in catena degli eventuali dettagli
        End If

        Try
            If DBCLASS_ULTERR = 0 Then
                ' Checking Contains first means that a code missing from the collection causes no
                ' Remove call.
                If Gea.GetCausaleMagazzino_List.Contains(_Codice) Then
                    Gea.GetCausaleMagazzino_List.Remove(_Codice)
                End If
            End If
        Catch ex As Exception
            Dim ERR As String = ""
        End Try
        ' The result comes from Elimina_Stop with the base error code, whatever happened during
        ' the collection cleanup.
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function
    ' ************************************************************************
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer
        ' A non-empty CodInput replaces the key before the save starts, so the record is stored
        ' under that code. An empty value keeps the current key.
        If CodInput <> "" Then _Codice = CodInput
        Me.Salva_Start(NoVerify, DBM, LabelValidate)
        Try
            If DBCLASS_ULTERR = 0 Then ' Dopo salvataggio senza errori
                ' Maintain della collection
                '      - Oggetto in gestione
                '      - Indice Chiave Ricerca
                '      - Numero ID Univoco dentro il ND
                '      - Eventuale IDBase
                If Gea.GetCausaleMagazzino_List.Contains(_Codice) Then Gea.GetCausaleMagazzino_List.Remove(_Codice)
                ' Removing first and then adding leaves a single entry per code, holding this
                ' instance. A later lookup by code therefore sees the values just saved.
                Gea.GetCausaleMagazzino_List.Add(Me, _Codice, Nothing, Nothing)
            End If
        Catch ex As Exception
            Dim ERR As String = ""
        End Try
        ' As in Elimina, the returned value is the base error code passed through Salva_Stop.
        Return Me.Salva_Stop(DBCLASS_ULTERR)
    End Function
    ' ******************************************************** validazione
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ' Both flags are cleared on each validation, so an error from an earlier save cannot block
        ' this one.
        ValidateOnError = False
        ValidateError = ""
        ' Normalizzazione codici inseriti
        ' Verifica Coerenza ed Abbinati
        ' Verifica Obbligatorietà
        Dim ERR As String = ""
        If Not Normalizza(ERR) Then ErroreValidazione(ERR)
        If ValidateOnError Then
            ' ErrInt.NoValidate is returned only when ValidateOnError is set at this point;
            ' otherwise the method returns 0.
            Return ErrInt.NoValidate ' Errore Bloccante
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' The result starts as True. It becomes False only when an exception is caught, and in that
    ''' case a line is appended to MsgErr without replacing any text already there.
    ''' </summary>
    Private Function Normalizza(Optional ByRef MsgErr As String = "", Optional VerIBAN As Boolean = False) As Boolean
        Normalizza = True
        Try

        Catch ex As Exception
            MsgErr = MsgErr & "Verifica Causale non superata" & vbCrLf
            Return False
        End Try
    End Function
End Class
